' Restarts a Windows service by name, or starts or resumes it when it is stopped or paused,
' checking its status about once a second. All errors are ignored, and a blank name does nothing.
Imports System.ServiceProcess
Module service
    Public Sub RestartService(ByVal ServiceName As String)
        On Error Resume Next
        Dim StopTry As Int32 = 0
        Dim StartTry As Int32 = 0
        If Trim(ServiceName) <> "" Then
            Dim s As ServiceController = New ServiceController(ServiceName)
            s.Refresh()
            ' A service that cannot accept a stop request is only sent Start.
            If s.CanStop Then
                s.Refresh()

                If s.Status = ServiceControllerStatus.Stopped Then
                    s.Start()
                Else
                    s.Refresh()
                    If s.Status = ServiceControllerStatus.Paused Then
                        s.Continue()
                    Else
                        s.Refresh()
                        If s.Status = ServiceControllerStatus.Running Then
                            s.Stop()
                            ' Up to 30 polls wait for Stopped, then up to 30 more wait for
                            ' Running, so the caller can be blocked for about a minute; if the
                            ' service never reaches Stopped, Start is not sent.
                            For StopTry = 1 To 30
                                s.Refresh()
                                If s.Status = ServiceControllerStatus.Stopped Then
                                    s.Start()
                                    For StartTry = 1 To 30
                                        s.Refresh()
                                        If s.Status = ServiceControllerStatus.Running Then Exit For
                                        System.Threading.Thread.Sleep(999)
                                    Next
                                    Exit For
                                End If
                                System.Threading.Thread.Sleep(999)
                            Next
                        End If

                    End If
                End If
            Else
                s.Start()
            End If
            s.Dispose()
        End If
        Err.Clear()
    End Sub
End Module
