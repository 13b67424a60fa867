Imports System.Globalization
Imports System.Security.Principal
Imports Microsoft.Win32
''' <summary>
''' The helpers behind PlainHelperThreadSafe and the settings form: text and numbers, the
''' registry, the event log, translation, and facts about the machine and the time of day.
''' </summary>
Module PlainHelper
    Private ReadOnly RandomSource As New Random

    ''' <summary>
    ''' The MD5 of the text's UTF-8 bytes as 32 uppercase hex digits.
    ''' </summary>
    Public Function GenerateMD5_HEX(ByVal strSource As String) As String
        Using md5 As Security.Cryptography.MD5 = Security.Cryptography.MD5.Create()
            Return BitConverter.ToString(md5.ComputeHash(Text.Encoding.UTF8.GetBytes(strSource))).Replace("-", "")
        End Using
    End Function

    Public Function IsNumberChar(ByVal ToCheck As Char) As Boolean
        Return ToCheck >= "0"c And ToCheck <= "9"c
    End Function

    ''' <summary>
    ''' True when the current user is in the Administrator role.
    ''' </summary>
    Public ReadOnly Property IsElevated() As Boolean
        Get
            Return New WindowsPrincipal(WindowsIdentity.GetCurrent()).IsInRole(WindowsBuiltInRole.Administrator)
        End Get
    End Property

    ''' <summary>
    ''' Writes one entry to the Application log under source AModule, creating the source first
    ''' when it is missing.
    ''' </summary>
    Public Sub WriteEventLog(ByVal Value As String, Optional ByVal AModule As String = "Selravio", Optional ByVal EType As EventLogEntryType = EventLogEntryType.Information, Optional ByVal EventID As Integer = 0)
        If Not EventLog.SourceExists(AModule) Then EventLog.CreateEventSource(AModule, "Application")
        EventLog.WriteEntry(AModule, Value, EType, EventID)
    End Sub

    ''' <summary>
    ''' Reads "1,5" and "1.5" alike as 1.5 in any culture. Text that is no number gives 0 and sets
    ''' Trouble.
    ''' </summary>
    Public Function Str2Double(ByVal InputString As String, Optional ByRef Trouble As Boolean = False) As Double
        Dim out As Double = 0
        If Not Double.TryParse(Replace(Trim(InputString), ",", "."), NumberStyles.Float, CultureInfo.InvariantCulture, out) Then Trouble = True
        Return out
    End Function

    ''' <summary>
    ''' Rounds to AfterCommaDigits decimals and writes "." as the separator in any culture.
    ''' </summary>
    Public Function Double2Str(ByVal InputVal As Double, Optional ByVal AfterCommaDigits As Integer = 2) As String
        Return Math.Round(InputVal, AfterCommaDigits).ToString(CultureInfo.InvariantCulture)
    End Function

    Public ReadOnly Property GUIDstr() As String
        Get
            Return Guid.NewGuid().ToString()
        End Get
    End Property

    ''' <summary>
    ''' Hive is a full path whose last part is the value's name, for example
    ''' HKEY_LOCAL_MACHINE\Software\Selravio\TSA\PFX_Path. Get gives "" where the key or the value
    ''' is missing. Set makes the key where needed and writes a string, or a DWORD with
    ''' ForceAsDword. Force32Bit opens the 32-bit view.
    ''' </summary>
    Public Property RegistryRW_STR(ByVal Hive As String, Optional ByVal Force32Bit As Boolean = False, Optional ByVal ForceAsDword As Boolean = False) As String
        Get
            Using key As RegistryKey = OpenRegistryBase(Hive, Force32Bit).OpenSubKey(RegistrySubKey(Hive), False)
                If key Is Nothing Then Return ""
                Return CStr(key.GetValue(RegistryValueName(Hive), ""))
            End Using
        End Get
        Set(ByVal value As String)
            Using key As RegistryKey = OpenRegistryBase(Hive, Force32Bit).CreateSubKey(RegistrySubKey(Hive))
                If ForceAsDword Then
                    key.SetValue(RegistryValueName(Hive), CInt(value), RegistryValueKind.DWord)
                Else
                    key.SetValue(RegistryValueName(Hive), value, RegistryValueKind.String)
                End If
            End Using
        End Set
    End Property

    Private Function OpenRegistryBase(ByVal Hive As String, ByVal Force32Bit As Boolean) As RegistryKey
        Dim root As RegistryHive
        Select Case UCase(Split(Hive, "\")(0))
            Case "HKEY_LOCAL_MACHINE"
                root = RegistryHive.LocalMachine
            Case "HKEY_CURRENT_USER"
                root = RegistryHive.CurrentUser
            Case "HKEY_CLASSES_ROOT"
                root = RegistryHive.ClassesRoot
            Case "HKEY_USERS"
                root = RegistryHive.Users
            Case "HKEY_CURRENT_CONFIG"
                root = RegistryHive.CurrentConfig
            Case Else
                Throw New ArgumentException("Unknown registry root in " & Hive)
        End Select
        Return RegistryKey.OpenBaseKey(root, If(Force32Bit, RegistryView.Registry32, RegistryView.Default))
    End Function

    ''' <summary>
    ''' The part of the path between the root and the value's name.
    ''' </summary>
    Private Function RegistrySubKey(ByVal Hive As String) As String
        Return Mid(Hive, InStr(Hive, "\") + 1, InStrRev(Hive, "\") - InStr(Hive, "\") - 1)
    End Function

    Private Function RegistryValueName(ByVal Hive As String) As String
        Return Mid(Hive, InStrRev(Hive, "\") + 1)
    End Function

    ''' <summary>
    ''' Get gives the value under HKEY_LOCAL_MACHINE\Key, or the one under HKEY_CURRENT_USER\Key
    ''' where HKLM has none. Set writes both; a failed write to HKLM (not elevated) still lets the
    ''' one to HKCU happen.
    ''' </summary>
    Public Property RegistryValueHKLM_and_HKCU(ByVal Key As String, ByVal ValueName As String, Optional ByVal Force32Bit As Boolean = False) As String
        Get
            Dim out As String = RegistryRW_STR("HKEY_LOCAL_MACHINE\" & Key & "\" & ValueName, Force32Bit)
            If out = "" Then out = RegistryRW_STR("HKEY_CURRENT_USER\" & Key & "\" & ValueName, Force32Bit)
            Return out
        End Get
        Set(ByVal value As String)
            Try
                RegistryRW_STR("HKEY_LOCAL_MACHINE\" & Key & "\" & ValueName, Force32Bit) = value
            Catch ex As Exception
            End Try
            RegistryRW_STR("HKEY_CURRENT_USER\" & Key & "\" & ValueName, Force32Bit) = value
        End Set
    End Property

    ''' <summary>
    ''' The text for the current UI culture from the program's resources, else the text itself.
    ''' </summary>
    Public Function Translate(ByVal Text As String) As String
        Dim out As String = My.Resources.ResourceManager.GetString(Text)
        If out = "" Then out = Text
        Return out
    End Function

    Public ReadOnly Property SecondsFromMidnight() As Long
        Get
            Return Now.TimeOfDay.Ticks \ TimeSpan.TicksPerSecond
        End Get
    End Property

    Public ReadOnly Property MinuteOfDay() As Integer
        Get
            Return Now.Hour * 60 + Now.Minute
        End Get
    End Property

    ''' <summary>
    ''' A random whole number from 1 to toVal.
    ''' </summary>
    Public ReadOnly Property RandomNumberFromTo(ByVal toVal As Integer) As Integer
        Get
            SyncLock RandomSource
                Return RandomSource.Next(1, toVal + 1)
            End SyncLock
        End Get
    End Property

    Public ReadOnly Property CoreCount() As Integer
        Get
            Return Environment.ProcessorCount
        End Get
    End Property
End Module
