' Registers and unregisters COM servers and type libraries, optionally into the current user's
' hive instead of the machine-wide one. MapHKCLasses2HKCU redirects HKEY_CLASSES_ROOT for the
' whole process to a key under HKEY_CURRENT_USER through RegOverridePredefKey, and the argument
' "null" removes that redirection. The redirection and the OAPERUSERTLIBREG variable set by
' SetOAPERUSERTLIBREG are process-wide state that every method here relies on. RegisterServer
' loads a DLL and calls its DllRegisterServer or DllUnregisterServer export, RegisterTLib loads a
' type library and registers or unregisters it, and QuickInvoke calls a parameterless export by
' name. The redirection must be in place before the registration call runs, so each caller maps
' first.
Imports Microsoft.Win32
Imports System.IO
<Serializable()> Public Class RegCOMServer
    <Runtime.InteropServices.DllImport("advapi32.dll", EntryPoint:="RegOverridePredefKey", SetLastError:=True)>
    Private Shared Function RegOverridePredefKey(ByVal hkey As Int32, ByVal hnewKey As Int32) As Int32
    End Function
    <Runtime.InteropServices.DllImport("oleaut32.dll", EntryPoint:="LoadTypeLibEx", CharSet:=Runtime.InteropServices.CharSet.Unicode, PreserveSig:=False)>
    Private Shared Function LoadTypeLibEx(ByVal strTypeLibName As String, ByVal kindValue As RegKind, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.Interface)> ByRef typeLib As Object) As Integer
    End Function
    Private Declare Function RegOpenKeyEx Lib "advapi32.dll" Alias "RegOpenKeyExA" (ByVal hKey As Int32, ByVal lpSubKey As String, ByVal ulOptions As Int32, ByVal samDesired As Int32, ByRef phkResult As Int32) As Int32
    Private Declare Function RegCloseKey Lib "advapi32.dll" (ByVal hKey As Int32) As Int32
    Private Delegate Function OaEnablePerUserTLibRegistration() As Integer
    Private Delegate Function DllSelfRegister() As Integer
    ''' <summary>
    ''' These are the predefined hive handles of the Win32 registry API; of the three, only
    ''' HKEY_CLASSES_ROOT and HKEY_CURRENT_USER are used below.
    ''' </summary>
    Private Const HKEY_CLASSES_ROOT = &H80000000
    Private Const HKEY_CURRENT_USER = &H80000001
    Private Const HKEY_LOCAL_MACHINE = &H80000002
    Private Const KEY_QUERY_VALUE = &H1
    Private Const KEY_READ = &H19
    Private Const KEY_ALL_ACCESS = &H3F
    Private Const ERROR_SUCCESS As Short = 0

    Private Enum RegKind
        RegKind_Default = 0
        RegKind_Register = 1
        RegKind_None = 2
    End Enum

    Private Declare Unicode Function LoadTypeLib Lib "oleaut32.dll" (ByVal szFile As String, ByRef TPpTypeLib As System.Runtime.InteropServices.ComTypes.ITypeLib) As Integer
    Private Declare Unicode Function RegisterTypeLib Lib "oleaut32.dll" (ByVal ptlib As System.Runtime.InteropServices.ComTypes.ITypeLib2, ByVal szFullPath As String, ByVal szHelpDir As String) As Integer
    Private Declare Unicode Function UnRegisterTypeLib Lib "oleaut32.dll" (ByRef LibID As Guid, ByVal nVerMajor As Short, ByVal nVerMinor As Short, ByVal lCID As Integer, ByVal tSysKind As System.Runtime.InteropServices.ComTypes.SYSKIND) As Integer
    Private Declare Function FreeLibrary Lib "kernel32" (ByVal hLibModule As Integer) As Integer
    Private Declare Function LoadLibrary Lib "kernel32" Alias "LoadLibraryA" (ByVal lpLibFileName As String) As Integer
    Private Declare Function GetProcAddress Lib "kernel32" (ByVal hModule As Integer, ByVal lpProcName As String) As Integer
    Private Declare Function CallWindowProc Lib "user32" Alias "CallWindowProcA" (ByVal lpPrevWndFunc As Integer, ByVal hWnd As Integer, ByVal Msg As UInteger, ByVal wParam As UIntPtr, ByVal lParam As IntPtr) As Integer
    ''' <summary>
    ''' Returns True only when RegOverridePredefKey reports success. An empty subkey falls back to
    ''' Software\Classes, and "null" in any letter case removes the override.
    ''' </summary>
    Public Function MapHKCLasses2HKCU(Optional ByVal HKCUSubKey As String = "Software\Classes") As Boolean
        On Error Resume Next
        Dim hKey As Int32 = Nothing
        Dim lResult As Int32 = Nothing
        Dim AnswerOK As Boolean = False
        If HKCUSubKey = "" Then HKCUSubKey = "Software\Classes"

        If LCase(HKCUSubKey) = "null" Then
            ' Passing 0 as the new key restores the default mapping of HKEY_CLASSES_ROOT for this
            ' process.
            lResult = RegOverridePredefKey(HKEY_CLASSES_ROOT, 0) 'Das rückgängig machen für alle!
            RegCloseKey(hKey)
            If lResult = ERROR_SUCCESS Then AnswerOK = True
        Else
            ' OAPERUSERTLIBREG is set to 1 first, so it is already in place for any type library
            ' registration done while the override is active.
            SetOAPERUSERTLIBREG()
            ' Full access is requested because the opened key stands in for HKEY_CLASSES_ROOT,
            ' which later registration writes into; if opening fails, no override is attempted and
            ' False is returned.
            lResult = RegOpenKeyEx(HKEY_CURRENT_USER, HKCUSubKey, 0, KEY_ALL_ACCESS, hKey)
            If hKey <> 0 And lResult = ERROR_SUCCESS Then
                lResult = RegOverridePredefKey(HKEY_CLASSES_ROOT, hKey)
                RegCloseKey(hKey)
                If lResult = ERROR_SUCCESS Then AnswerOK = True
            End If
        End If
        Err.Clear()
        Return AnswerOK
    End Function

    ''' <summary>
    ''' Returns True when the process-level value reads back as "1". An existing "1" returns True
    ''' without writing unless ForceIT is set, and ForAllProcesses also stores the value in the
    ''' user's environment.
    ''' </summary>
    Private Function SetOAPERUSERTLIBREG(Optional ByVal ForAllProcesses As Boolean = False, Optional ByVal ForceIT As Boolean = False) As Boolean
        Dim RealValue As String = ""
        Dim FinalAnswer As Boolean = False

        RealValue = System.Environment.GetEnvironmentVariable("OAPERUSERTLIBREG")
        If RealValue <> "1" Or ForceIT Then
            System.Environment.SetEnvironmentVariable("OAPERUSERTLIBREG", "1", EnvironmentVariableTarget.Process)
            If ForAllProcesses Then System.Environment.SetEnvironmentVariable("OAPERUSERTLIBREG", "1", EnvironmentVariableTarget.User)
            RealValue = ""
            RealValue = System.Environment.GetEnvironmentVariable("OAPERUSERTLIBREG")
            If RealValue = "1" Then FinalAnswer = True
        Else
            FinalAnswer = True
        End If
        Return FinalAnswer
    End Function

    ''' <summary>
    ''' Turns on per-user registration and the HKEY_CLASSES_ROOT redirection and leaves both in
    ''' place after returning. It returns False when the file is missing, when the library does not
    ''' load, or when the register or unregister call returns a nonzero HRESULT.
    ''' </summary>
    Private Function RegisterTLib(ByVal strFile As String, ByVal bRegister As Boolean) As Boolean
        Dim lErr As Integer
        Dim tTLibAttr As System.Runtime.InteropServices.ComTypes.TYPELIBATTR
        Dim itLib2 As System.Runtime.InteropServices.ComTypes.ITypeLib2 = Nothing
        Dim lpTLibAttr As IntPtr
        On Error Resume Next
        SetOAPERUSERTLIBREG()
        MapHKCLasses2HKCU("Software\Classes")

        If My.Computer.FileSystem.FileExists(strFile) = False Then Return False

        RegisterTLib = False
        lErr = LoadTypeLib(strFile, itLib2)
        Select Case lErr ' Was the load successful?
            Case 0 ' Yes
                If bRegister Then
                    ' Register the library
                    lErr = RegisterTypeLib(itLib2, strFile, Nothing)

                    ' A nonzero HRESULT converts to True in this test, so any failure code yields
                    ' False.
                    If lErr Then
                        RegisterTLib = False
                    Else
                        RegisterTLib = True
                    End If
                Else
                    ' Unregistering needs the library's GUID, version, LCID and platform, so these
                    ' are read from the loaded library and copied into a managed TYPELIBATTR.
                    itLib2.GetLibAttr(lpTLibAttr)
                    tTLibAttr = Runtime.InteropServices.Marshal.PtrToStructure(lpTLibAttr, GetType(System.Runtime.InteropServices.ComTypes.TYPELIBATTR))
                    '' Unregister the library
                    lErr = UnRegisterTypeLib(tTLibAttr.guid, tTLibAttr.wMajorVerNum, tTLibAttr.wMinorVerNum, tTLibAttr.lcid, tTLibAttr.syskind)

                    ' Free up the pointer that the Windows API got for us in the call to GetTLibAttr
                    itLib2.ReleaseTLibAttr(lpTLibAttr)
                    If lErr Then
                        RegisterTLib = False
                    Else
                        RegisterTLib = True
                    End If
                End If
            Case Else ' Unable to load the file/library
                RegisterTLib = False
        End Select
    End Function

    ''' <summary>
    ''' Calls OaEnablePerUserTLibRegistration in oleaut32.dll and returns True when its result
    ''' equals 0, and False when the library or the export is not found.
    ''' </summary>
    Public Function OaEnablePerUserRegistration() As Boolean
        On Error Resume Next
        Dim ADll As String = "oleaut32.dll"
        Dim FinalAnswer As Object = QuickInvoke(ADll, "OaEnablePerUserTLibRegistration", GetType(OaEnablePerUserTLibRegistration))
        Return FinalAnswer IsNot Nothing AndAlso CBool(FinalAnswer = 0)
    End Function

    ''' <summary>
    ''' Returns the export's result boxed, or Nothing when the library does not load, the export is
    ''' absent or the call throws; the library is freed right after the lookup whether or not the
    ''' export was found.
    ''' </summary>
    Private Function QuickInvoke(ByVal FileName As String, ByVal MethodName As String, ByVal DelegateFunctionType As Type) As Object
        On Error Resume Next
        Dim ProcAdress As Int32 = 0
        Dim LibPointer As Int32 = 0
        Dim FinalAnswer As Object = Nothing

        LibPointer = LoadLibrary(FileName)
        If LibPointer <> 0 Then
            ProcAdress = GetProcAddress(LibPointer, MethodName)
            If ProcAdress <> 0 Then
                ' The delegate type must match the export's signature, and it is invoked with an
                ' empty argument array, so only parameterless exports fit.
                FinalAnswer = Runtime.InteropServices.Marshal.GetDelegateForFunctionPointer(CType(ProcAdress, IntPtr), DelegateFunctionType).DynamicInvoke(New Object() {})
            End If
            FreeLibrary(LibPointer)
        End If
        Return FinalAnswer
    End Function
    ' True  = Register 
    ' False = Unregister
    Public Function RegisterServer(ByRef DllServerPath As String, ByRef bRegister As Boolean, Optional ByVal RegisterGlobally As Boolean = True) As Boolean
        Dim lHandle As Integer
        Dim doOriginal As Boolean = False
        Dim FinalAnswer As Boolean = False
        Dim DllRegAdress As Integer
        ' With RegisterGlobally False, the override sends the server's HKEY_CLASSES_ROOT writes
        ' under HKEY_CURRENT_USER, and doOriginal records that the override must be removed
        ' afterwards.
        If RegisterGlobally = False Then
            MapHKCLasses2HKCU("Software\Classes")
            doOriginal = True
        End If
        Try
            lHandle = LoadLibrary(DllServerPath) ' Loads the OLE server into memory.
            ' True  = Register 
            ' False = Unregister
            If bRegister Then
                DllRegAdress = GetProcAddress(lHandle, "DllRegisterServer") ' gets the address of the DllRegisterServer function contained in the .ocx file.
            Else
                DllRegAdress = GetProcAddress(lHandle, "DllUnregisterServer") ' gets the address of the DllUnRegisterServer function contained in the .ocx file.
            End If

            ' The export is called through CallWindowProc, and a result of 0 counts as success. A
            ' library that does not load, or lacks the export, gives address 0 and counts as failure.
            If DllRegAdress <> 0 AndAlso CallWindowProc(DllRegAdress, 0, 0, 0, 0) = 0 Then
                ' Registration was successful.
                FinalAnswer = True
            Else
                ' Registration failed.
                FinalAnswer = False
            End If
        Catch ex As Exception
            'Damit es immer gut geht: kein Throw, sondern "return false".
            If doOriginal Then
                ' The flag is cleared before undoing, which keeps the override from being removed
                ' a second time in Finally or after the Try block.
                doOriginal = False
                MapHKCLasses2HKCU("null")
            End If
        Finally
            Try
                ' The library is freed only after the export has run, and on the normal path the
                ' override is removed here; the flag is then cleared, so the check after the Try
                ' block does nothing.
                If lHandle <> 0 Then FreeLibrary(lHandle) ' Release the OLE server from memory.
                If doOriginal Then
                    doOriginal = False
                    MapHKCLasses2HKCU("null")
                End If
            Catch ex2 As Exception
                ' If freeing the library throws, the override is still removed, so the process
                ' stops writing HKEY_CLASSES_ROOT data to the user hive.
                If doOriginal Then
                    doOriginal = False
                    MapHKCLasses2HKCU("null")
                End If
            End Try
        End Try
        ' This is a last guard for the flag; once any block above has cleared it, this check does
        ' nothing.
        If doOriginal Then
            doOriginal = False
            MapHKCLasses2HKCU("null")
        End If
        Return FinalAnswer
    End Function
End Class
