' Stand-in for the Windows service manager behind System.ServiceProcess.ServiceController, which
' Mono leaves unimplemented. It keeps a status for each service name in this process, Running for a
' name not seen before, and prints "<name>: <status>" on standard output for each change.

Namespace System.ServiceProcess
    Public Enum ServiceControllerStatus
        Stopped = 1
        Running = 4
        Paused = 7
    End Enum

    Public Class ServiceController
        Inherits ComponentModel.Component
        Private Shared ReadOnly Statuses As New Dictionary(Of String, ServiceControllerStatus)
        Private ReadOnly ServiceName As String

        Public Sub New(ByVal name As String)
            ServiceName = name
        End Sub

        ''' <summary>
        ''' Nothing to reload: Status always reads the process-wide table.
        ''' </summary>
        Public Sub Refresh()
        End Sub

        Public ReadOnly Property Status As ServiceControllerStatus
            Get
                SyncLock Statuses
                    If Statuses.ContainsKey(ServiceName) Then Return Statuses(ServiceName)
                    Return ServiceControllerStatus.Running
                End SyncLock
            End Get
        End Property

        ''' <summary>
        ''' False while Stopped, as on Windows.
        ''' </summary>
        Public ReadOnly Property CanStop As Boolean
            Get
                Return Status <> ServiceControllerStatus.Stopped
            End Get
        End Property

        Public Sub Start()
            SetStatus(ServiceControllerStatus.Running)
        End Sub

        Public Sub [Stop]()
            SetStatus(ServiceControllerStatus.Stopped)
        End Sub

        Public Sub [Continue]()
            SetStatus(ServiceControllerStatus.Running)
        End Sub

        Private Sub SetStatus(ByVal value As ServiceControllerStatus)
            SyncLock Statuses
                Statuses(ServiceName) = value
            End SyncLock
            Console.WriteLine(ServiceName & ": " & value.ToString())
        End Sub
    End Class
End Namespace
