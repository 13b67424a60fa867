' Wraps shared helpers from PlainHelper and StringModule so that callers get a default result
' instead of an exception. Most members put On Error Resume Next before delegating, so a failing
' call returns Nothing, 0 or False. Three members add behavior of their own. The event-log writers
' prefix the text with thread or process IDs, and WriteEventLog4Solar also filters by event ID.
' Logge appends lines to a text file per process and thread. The class has no fields, and any
' shared data lives behind the delegated calls.
Imports System.Runtime.InteropServices.Marshal
Imports System.IO
<Serializable()> Public Class PlainHelperThreadSafe

    Public Shared Function GenerateMD5_HEX(ByVal strSource As String) As String
        ' There is no On Error handler here, so an exception from the delegated call reaches the
        ' caller; Err.Clear only resets Err state left over from earlier calls.
        Err.Clear()
        Return PlainHelper.GenerateMD5_HEX(strSource)
    End Function
    Public Shared ReadOnly Property IsNumberChar(ByVal ToCheck As Char) As Boolean
        Get
            ' If the delegated call throws, execution resumes past the Return and the property
            ' yields False, the default Boolean.
            On Error Resume Next
            Return PlainHelper.IsNumberChar(ToCheck)
        End Get
    End Property

    Public Shared ReadOnly Property IsElevated() As Boolean
        Get
            On Error Resume Next
            Return PlainHelper.IsElevated
        End Get
    End Property
    Public Shared Sub WriteEventLog(ByVal Value As String, Optional ByVal AModule As String = "Selravio", Optional ByVal EType As System.Diagnostics.EventLogEntryType = EventLogEntryType.Information, Optional ByVal EventID As Integer = 0)
        On Error Resume Next
        ' The managed thread ID is prepended so that concurrent writers can be told apart; for
        ' example, thread 7 logging "start" writes "7: start".
        PlainHelper.WriteEventLog(System.Threading.Thread.CurrentThread.ManagedThreadId & ": " & Value, AModule, EType, EventID)
        Err.Clear()
    End Sub
    ''' <summary>
    ''' Blank text is never written. Otherwise only event IDs below 1000, 5011, 5050, 9001 and 9002
    ''' are logged, or text containing "procsessing took" in any case. Entries look like "4120:7:
    ''' text" (process ID, thread ID) under source "Selravio".
    ''' </summary>
    Public Shared Sub WriteEventLog4Solar(ByVal Value As String, Optional ByVal EventID As Integer = 0)
        On Error Resume Next
        Dim DoIt As Boolean = False

        ' Whitespace-only text is rejected before any event ID is checked, so even ID 5011 writes
        ' nothing when the text is blank.
        If Trim(Value) <> "" Then
            ' Negative IDs also pass this test; ID 1200 with ordinary text is dropped, while ID
            ' 1200 with text containing the phrase below is written.
            If EventID < 1000 Then DoIt = True
            If EventID = 5011 Then DoIt = True
            If InStr(LCase(Value), LCase("Procsessing took")) > 0 Then DoIt = True
            If EventID = 9001 Then DoIt = True
            If EventID = 9002 Then DoIt = True
            If EventID = 5050 Then DoIt = True

            If DoIt Then PlainHelper.WriteEventLog(System.Diagnostics.Process.GetCurrentProcess.Id & ":" & System.Threading.Thread.CurrentThread.ManagedThreadId & ": " & Value, "Selravio", System.Diagnostics.EventLogEntryType.Information, EventID)
        End If
        Err.Clear()
    End Sub
    ''' <summary>
    ''' Trouble is ByRef and is passed through, so the helper can report a failed parse back to the
    ''' caller; if an exception occurs, the result is 0.
    ''' </summary>
    Public Shared Function Str2Double(ByVal InputString As String, Optional ByRef Trouble As Boolean = False) As Double
        On Error Resume Next
        Return PlainHelper.Str2Double(InputString, Trouble)
    End Function
    Public Shared Function Double2Str(ByVal InputVal As Double, Optional ByVal AfterCommaDigits As Integer = 2) As String
        On Error Resume Next
        Return PlainHelper.Double2Str(InputVal, AfterCommaDigits)
    End Function
    Public Shared ReadOnly Property GUIDstr() As String
        Get
            On Error Resume Next
            Return PlainHelper.GUIDstr
        End Get
    End Property
    ''' <summary>
    ''' The getter swallows errors and returns Nothing, but the setter has no handler, so a failed
    ''' write raises an error in the caller.
    ''' </summary>
    Public Shared Property RegistryRW_STR(ByVal Hive As String, Optional ByVal Force32Bit As Boolean = False, Optional ByVal ForceAsDword As Boolean = False) As String
        Get
            On Error Resume Next
            Return PlainHelper.RegistryRW_STR(Hive, Force32Bit, ForceAsDword)
        End Get
        Set(ByVal value As String)
            PlainHelper.RegistryRW_STR(Hive, Force32Bit, ForceAsDword) = value
        End Set
    End Property

    Public Shared Function Base64ToHEX(ByVal Base64Number As String) As String
        On Error Resume Next
        Return StringModule.Base64ToHEX(Base64Number)
    End Function
    Public Shared Function Base64ToBA(ByVal Base64Number As String) As Byte()
        On Error Resume Next
        Return StringModule.Base64ToBA(Base64Number)
    End Function

    Public Shared Function Base64ToInteger(ByVal Base64Number As String) As Long
        On Error Resume Next
        Return StringModule.Base64ToInteger(Base64Number)
    End Function

    Public Shared ReadOnly Property SecondsFromMidnight() As Long
        Get
            On Error Resume Next
            Return PlainHelper.SecondsFromMidnight
        End Get
    End Property

    ''' <summary>
    ''' Returns True on every path, even when nothing was written, because errors resume through to
    ''' the final Return.
    ''' </summary>
    Public Shared Function Logge(ByVal was As String, Optional ByVal LogPath As String = "") As Boolean
        On Error Resume Next
        Dim File As String = ""
        Dim FullyLog As String = ""
        ' A LogPath that contains neither "\" nor ":" is treated as a bare name and kept in File,
        ' where it becomes part of the file name.
        If LogPath <> "" Then
            If InStr(LogPath, "\") = 0 Then
                If InStr(LogPath, ":") = 0 Then
                    File = LogPath
                    LogPath = ""
                End If
            End If
            'c:\myfile.txt
            '  myfile.txt
        End If
        ' The directory is then fixed to c:\log whatever was passed. For process 4120, thread 7
        ' and LogPath "myfile" the target is c:\log\4120_7_myfile.txt, while "d:\x\a.txt" leaves
        ' File empty and gives c:\log\4120_7.txt.
        LogPath = "c:\log"
        If LogPath <> "" And Trim(was) <> "" Then
            ' Each line starts with the seconds since midnight, read through the wrapper property
            ' above.
            was = SecondsFromMidnight & ": " & was
            If Right(LogPath, 1) <> "\" Then LogPath = LogPath & "\"
            ' Creating the directory can fail silently under On Error Resume Next, so the second
            ' Exists check decides whether anything is written.
            If Directory.Exists(LogPath) = False Then Directory.CreateDirectory(LogPath)
            If Directory.Exists(LogPath) Then
                If Right(LogPath, 1) <> "\" Then LogPath = LogPath & "\"
                If Trim(File) = "" Then
                    ' The file is named by process and thread ID, so two threads of one process do
                    ' not append to the same file here.
                    FullyLog = LogPath & System.Diagnostics.Process.GetCurrentProcess.Id & "_" & System.Threading.Thread.CurrentThread.ManagedThreadId & ".txt"
                Else
                    FullyLog = LogPath & System.Diagnostics.Process.GetCurrentProcess.Id & "_" & System.Threading.Thread.CurrentThread.ManagedThreadId & "_" & File & ".txt"
                End If

                ' A trailing CRLF is added only when missing, so each call ends as one line even
                ' when the caller already supplied the break.
                If Right(was, 2) <> vbCrLf Then was = was & vbCrLf
                System.IO.File.AppendAllText(FullyLog, was)
            End If
        End If
        Err.Clear()
        Return True
    End Function
    Public Shared ReadOnly Property RandomNumberFromTo(ByVal toVal As Integer) As Integer
        Get
            On Error Resume Next
            Return PlainHelper.RandomNumberFromTo(toVal)
        End Get
    End Property
    Public Shared ReadOnly Property CoreCount() As Integer
        Get
            On Error Resume Next
            Return PlainHelper.CoreCount
        End Get
    End Property
    Public Shared ReadOnly Property MinuteOfDay() As Integer
       Get
           On Error Resume Next
           Return PlainHelper.MinuteOfDay
       End Get
    End Property
End Class
