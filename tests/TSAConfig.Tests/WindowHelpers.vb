Imports Microsoft.Win32

''' <summary>
''' Opens the settings window as the program does, answers its modal dialogs from a timer, and
''' reads and clears the settings it keeps in the registry.
''' </summary>
Module WindowHelpers
    Public Const WebServerKey As String = "Software\Selravio\WebServer"
    Public Const TSAKey As String = "Software\Selravio\TSA"

    ''' <summary>
    ''' Removes every setting of the program from both hives, as on a new machine.
    ''' </summary>
    Public Sub ClearSettings()
        Registry.LocalMachine.DeleteSubKeyTree("Software\Selravio", False)
        Registry.CurrentUser.DeleteSubKeyTree("Software\Selravio", False)
    End Sub

    Public Function MachineValue(ByVal key As String, ByVal name As String) As String
        Return CStr(Registry.GetValue("HKEY_LOCAL_MACHINE\" & key, name, Nothing))
    End Function

    Public Sub SetMachineValue(ByVal key As String, ByVal name As String, ByVal value As String)
        Registry.SetValue("HKEY_LOCAL_MACHINE\" & key, name, value)
    End Sub

    ''' <summary>
    ''' Shows a new settings window, which runs its Load, and lets it settle.
    ''' </summary>
    Public Function OpenWindow() As Global.TSAConfig.TSAConfig
        Dim window As New Global.TSAConfig.TSAConfig
        window.Show()
        Application.DoEvents()
        Return window
    End Function

    ''' <summary>
    ''' Runs the action, and answer on the dialog that the action opens once it is shown.
    ''' </summary>
    Public Sub WithDialog(ByVal window As Form, ByVal action As Action, ByVal answer As Action(Of Form))
        Dim timer As New Timer With {.Interval = 300}
        AddHandler timer.Tick, Sub()
                                   Dim dialog As Form = Application.OpenForms(Application.OpenForms.Count - 1)
                                   If dialog IsNot window Then
                                       timer.Stop()
                                       answer(dialog)
                                   End If
                               End Sub
        timer.Start()
        action()
        timer.Dispose()
    End Sub

    ''' <summary>
    ''' The first control of type T inside parent whose text is text, or any text when text is
    ''' Nothing.
    ''' </summary>
    Public Function FindControl(Of T As Control)(ByVal parent As Control, Optional ByVal text As String = Nothing) As T
        For Each child As Control In parent.Controls
            If TypeOf child Is T AndAlso (text Is Nothing OrElse child.Text = text) Then Return CType(child, T)
            Dim inner As T = FindControl(Of T)(child, text)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' What the action writes to standard output.
    ''' </summary>
    Public Function ConsoleOutput(ByVal action As Action) As String
        Dim before As IO.TextWriter = Console.Out
        Dim captured As New IO.StringWriter
        Console.SetOut(captured)
        Try
            action()
        Finally
            Console.SetOut(before)
        End Try
        Return captured.ToString()
    End Function
End Module
