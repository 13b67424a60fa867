Imports System.Globalization
Imports System.Security.Cryptography.X509Certificates
Imports System.ServiceProcess
Imports System.Threading

''' <summary>
''' What the settings window does, driven through its own controls on a registry emptied for each test.
''' </summary>
Public Class SettingsWindowTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so this clearing runs before every test.
    ''' </summary>
    Public Sub New()
        ClearSettings()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' ToArray copies the list first, because disposing a form removes it from OpenForms while
        ' the loop is still walking it. This also closes any non-modal windows a test leaves open.
        For Each window As Form In Application.OpenForms.Cast(Of Form)().ToArray()
            window.Dispose()
        Next
    End Sub

    <Fact>
    Public Sub Opening_OnEmptyRegistry_WritesEveryDefault()
        ' An INSTALLDIR without a trailing backslash still gives a RootPath with \web appended.
        SetMachineValue(TSAKey, "INSTALLDIR", "C:\Selravio")
        Dim window = OpenWindow()
        Assert.Equal("8081", MachineValue(WebServerKey, "Port"))
        Assert.Equal("443", MachineValue(WebServerKey, "SSLPort"))
        Assert.Equal("0", MachineValue(WebServerKey, "LocalHostOnly"))
        Assert.Equal("0", MachineValue(WebServerKey, "EnableSSL"))
        Assert.Equal("\", MachineValue(WebServerKey, "VirtualPath"))
        Assert.Equal("C:\Selravio\web", MachineValue(WebServerKey, "RootPath"))
        Assert.Equal("1", MachineValue(TSAKey, "UseCertfromStore"))
        ' The port default reaches HKEY_CURRENT_USER too, not only the machine key.
        Assert.Equal("8081", CStr(Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\" & WebServerKey, "Port", Nothing)))
    End Sub

    <Fact>
    Public Sub Opening_OnEmptyRegistry_StoresOneLocalhostCertificate()
        Dim window = OpenWindow()
        Assert.NotEqual("", window.sslcert.Text)
        Assert.Equal(window.sslcert.Text, MachineValue(WebServerKey, "SSLCertificate"))
        ' With a valid localhost certificate already present, Certificate_BySubject returns the
        ' first match instead of making one. That match must be the certificate the window stored.
        Dim again As X509Certificate2 = CertificateCreator.Certificate_BySubject(True, "localhost", PlainHelperThreadSafe.IsElevated, True)
        Assert.Equal(window.sslcert.Text, again.Thumbprint)
    End Sub

    <Fact>
    Public Sub Opening_ResetsInvalidValuesAndFallsBackToCurrentUser()
        ' Each bad value tests one rule. Text falls back to 8081, and a leading zero is dropped
        ' ("0443" becomes 443). A flag of 2 becomes 0, and a valid 1 is kept.
        SetMachineValue(WebServerKey, "Port", "abc")
        SetMachineValue(WebServerKey, "SSLPort", "0443")
        SetMachineValue(WebServerKey, "LocalHostOnly", "2")
        SetMachineValue(WebServerKey, "EnableSSL", "1")
        ' RootPath exists only under HKEY_CURRENT_USER, so the window must take it from there when
        ' the machine key has none.
        Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\" & WebServerKey, "RootPath", "E:\only\user")
        Dim window = OpenWindow()
        Assert.Equal("8081", MachineValue(WebServerKey, "Port"))
        Assert.Equal("443", window.sslport.Text)
        Assert.Equal("0", MachineValue(WebServerKey, "LocalHostOnly"))
        Assert.False(window.localhostonly.Checked)
        Assert.True(window.EnableSSL.Checked)
        Assert.Equal("E:\only\user", window.root.Text)
    End Sub

    <Fact>
    Public Sub Opening_UnderGerman_ShowsGermanCaptions()
        Dim before As CultureInfo = Thread.CurrentThread.CurrentUICulture
        ' CurrentUICulture, not CurrentCulture, picks the resource texts, so only it is switched.
        Thread.CurrentThread.CurrentUICulture = New CultureInfo("de-DE")
        Try
            Dim window = OpenWindow()
            Assert.Equal("Lizenz speichern", window.Button4.Text)
            Assert.Equal("Webserver-Konfiguration", window.TabPage2.Text)
            Assert.Equal("Selravio TSA-Konfiguration Lizenzen: 0", window.Text)
        Finally
            Thread.CurrentThread.CurrentUICulture = before
        End Try
    End Sub

    <Fact>
    Public Sub Title_ShowsLicenseCount()
        ' Every licence count in this document reads 0, so the title ends in 0.
        Assert.Equal("Selravio TSA Config Licenses: 0", OpenWindow().Text)
    End Sub

    <Fact>
    Public Sub StoreCheckbox_WritesModeAndTogglesPfxButton()
        Dim window = OpenWindow()
        Assert.False(window.Button1.Enabled)
        window.tsa1.Checked = False
        Assert.Equal("0", MachineValue(TSAKey, "UseCertfromStore"))
        Assert.True(window.Button1.Enabled)
        window.tsa1.Checked = True
        Assert.Equal("1", MachineValue(TSAKey, "UseCertfromStore"))
        Assert.False(window.Button1.Enabled)
    End Sub

    <Fact>
    Public Sub ChoosingPfx_StoresPathSerialAndFolder()
        ' The trailing slash matters, because the folder expected in LastPFXPath carries it.
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString()) & "/"
        IO.Directory.CreateDirectory(folder)
        Dim pfx As String = folder & "tsa.pfx"
        ' The certificate goes to the CurrentUser store, valid or not. It is then exported as the
        ' PFX whose serial the window reads.
        Dim cert As X509Certificate2 = CertificateCreator.Certificate_BySubject(False, "pfx-test", False, True)
        IO.File.WriteAllBytes(pfx, cert.Export(X509ContentType.Pfx, ""))
        SetMachineValue(TSAKey, "PFX_Password", "old")
        Dim window = OpenWindow()
        window.tsa1.Checked = False
        WithDialog(window, AddressOf window.Button1.PerformClick,
                   Sub(dialog)
                       FindControl(Of ComboBox)(dialog, "*.pfx").Text = pfx
                       FindControl(Of Button)(dialog, "Open").PerformClick()
                   End Sub)
        Assert.Equal(pfx, MachineValue(TSAKey, "PFX_Path"))
        Assert.Equal(cert.SerialNumber, MachineValue(TSAKey, "PFX_Serial"))
        Assert.Equal("", MachineValue(TSAKey, "PFX_Password"))
        Assert.Equal("0", MachineValue(TSAKey, "UseCertfromStore"))
        Assert.Equal(pfx, window.TextBox1.Text)
        Assert.Equal(folder, Global.TSAConfig.My.Settings.LastPFXPath)
    End Sub

    <Fact>
    Public Sub ChoosingPfx_Cancelled_KeepsStoreMode()
        Dim window = OpenWindow()
        window.tsa1.Checked = False
        ' Cancelling the file dialog is expected to switch back to store mode, recheck tsa1 and
        ' write no PFX_Path.
        WithDialog(window, AddressOf window.Button1.PerformClick, Sub(dialog) FindControl(Of Button)(dialog, "Cancel").PerformClick())
        Assert.Equal("1", MachineValue(TSAKey, "UseCertfromStore"))
        Assert.True(window.tsa1.Checked)
        Assert.False(window.Button1.Enabled)
        Assert.Null(MachineValue(TSAKey, "PFX_Path"))
    End Sub

    <Fact>
    Public Sub WebServerFields_AreWrittenAtOnce()
        Dim window = OpenWindow()
        window.TabControl1.SelectedIndex = 1
        ' Each change is expected in the registry straight away, with forward slashes turned into
        ' backslashes.
        window.sslcert.Text = "ABCDEF"
        window.root.Text = "D:/tsa/web"
        window.virtual.Text = "/tsa"
        window.localhostonly.Checked = True
        window.EnableSSL.Checked = True
        Assert.Equal("ABCDEF", MachineValue(WebServerKey, "SSLCertificate"))
        Assert.Equal("D:\tsa\web", MachineValue(WebServerKey, "RootPath"))
        Assert.Equal("\tsa", MachineValue(WebServerKey, "VirtualPath"))
        Assert.Equal("1", MachineValue(WebServerKey, "LocalHostOnly"))
        Assert.Equal("1", MachineValue(WebServerKey, "EnableSSL"))
        ' Appending after setting shows that each edit is saved, so the value ends as the whole
        ' text, space included.
        window.root.Text = "C:/Program "
        window.root.AppendText("Files")
        window.virtual.Text = "/my "
        window.virtual.AppendText("app")
        Assert.Equal("C:\Program Files", MachineValue(WebServerKey, "RootPath"))
        Assert.Equal("\my app", MachineValue(WebServerKey, "VirtualPath"))
    End Sub

    <Fact>
    Public Sub Ports_AreNormalisedOrFallBackToDefault()
        Dim window = OpenWindow()
        ' A leading zero is dropped. Text that is no number puts 8081 back in the box as well as
        ' in the registry. 0 is not taken as a port, so the SSL port falls back to 443.
        window.port.Text = "0080"
        Assert.Equal("80", MachineValue(WebServerKey, "Port"))
        window.port.Text = "abc"
        Assert.Equal("8081", window.port.Text)
        Assert.Equal("8081", MachineValue(WebServerKey, "Port"))
        window.sslport.Text = "0"
        Assert.Equal("443", MachineValue(WebServerKey, "SSLPort"))
    End Sub

    <Fact>
    Public Sub ChooseCertificate_TakesTheChosenOneAndCancelKeepsTheOld()
        ' The certificate is made in the store matching the window's (LocalMachine when elevated),
        ' so the picker lists it.
        Dim chosen As X509Certificate2 = CertificateCreator.Certificate_BySubject(True, "choose-test", PlainHelperThreadSafe.IsElevated, True)
        Dim window = OpenWindow()
        window.TabControl1.SelectedIndex = 1
        Dim before As String = window.sslcert.Text
        ' Cancel gets an empty collection back from the picker, so the old thumbprint stays.
        WithDialog(window, AddressOf window.Button6.PerformClick, Sub(dialog) FindControl(Of Button)(dialog, "Cancel").PerformClick())
        Assert.Equal(before, window.sslcert.Text)
        WithDialog(window, AddressOf window.Button6.PerformClick,
                   Sub(dialog)
                       Dim list = FindControl(Of ListBox)(dialog)
                       ' Each list entry is the subject, two spaces, then the thumbprint, so
                       ' FindString on the subject finds the entry by prefix.
                       list.SelectedIndex = list.FindString("CN=choose-test")
                       FindControl(Of Button)(dialog, "OK").PerformClick()
                   End Sub)
        Assert.Equal(chosen.Thumbprint, window.sslcert.Text)
        Assert.Equal(chosen.Thumbprint, MachineValue(WebServerKey, "SSLCertificate"))
    End Sub

    <Fact>
    Public Sub SetDefaults_PutsFoldersAndPortsBack()
        ' With a trailing backslash, RootPath must still come out with a single backslash before
        ' web.
        SetMachineValue(TSAKey, "INSTALLDIR", "C:\Selravio\")
        Dim window = OpenWindow()
        window.TabControl1.SelectedIndex = 1
        window.port.Text = "9000"
        window.sslport.Text = "9443"
        window.virtual.Text = "/other"
        window.root.Text = "D:\other"
        window.Button2.PerformClick()
        Assert.Equal("C:\Selravio\web", MachineValue(WebServerKey, "RootPath"))
        ' Set defaults is expected to write "/" for VirtualPath, while opening an empty registry
        ' writes "\".
        Assert.Equal("/", MachineValue(WebServerKey, "VirtualPath"))
        Assert.Equal("8081", MachineValue(WebServerKey, "Port"))
        Assert.Equal("443", MachineValue(WebServerKey, "SSLPort"))
        Assert.Equal("8081", window.port.Text)
    End Sub

    <Fact>
    Public Sub RestartService_StopsAndStartsARunningServiceAndStartsAStoppedOne()
        Dim window = OpenWindow()
        window.TabControl1.SelectedIndex = 1
        ' Status is kept per service name in one table for the whole process, so this controller
        ' sees what the window's controller does.
        Dim service As New ServiceController("SelravioWorkflowEngine")
        ' Wrapping Start keeps its own status line out of the output that is checked.
        ConsoleOutput(AddressOf service.Start)
        ' A running service is stopped and then started, which prints two lines. Replace drops the
        ' carriage returns that a Windows newline would add.
        Assert.Equal("SelravioWorkflowEngine: Stopped" & vbLf & "SelravioWorkflowEngine: Running" & vbLf, ConsoleOutput(AddressOf window.Button3.PerformClick).Replace(vbCr, ""))
        ConsoleOutput(AddressOf service.Stop)
        ' A stopped service is only started, so just one line is printed.
        Assert.Equal("SelravioWorkflowEngine: Running", ConsoleOutput(AddressOf window.Button3.PerformClick).Trim())
        Assert.Equal(ServiceControllerStatus.Running, service.Status)
    End Sub

    <Fact>
    Public Sub SaveLicense_PassesTheKeyOnAndRestartsTheService()
        Dim window = OpenWindow()
        window.TabControl1.SelectedIndex = 2
        ' A key with a space and a line break in it still counts as a key given.
        window.license.Text = "AB CD" & vbCrLf & "EF"
        Assert.Contains("SelravioWorkflowEngine: Running", ConsoleOutput(AddressOf window.Button4.PerformClick))
        Assert.Equal("", window.license.Text)
        ' SaveLicense keeps nothing and every count stays 0, so the title is unchanged.
        Assert.Equal("Selravio TSA Config Licenses: 0", window.Text)
        window.license.Text = " " & vbCrLf
        ' A key of only blanks restarts nothing, so no status line is printed.
        Assert.Equal("", ConsoleOutput(AddressOf window.Button4.PerformClick))
    End Sub

    <Fact>
    Public Sub TestTSAServer_OpensTheProvidersWindow()
        Dim window = OpenWindow()
        window.TabControl1.SelectedIndex = 2
        window.Button5.PerformClick()
        ' show_TSAConfig opens its window without blocking, so it can be found visible among
        ' OpenForms; Dispose closes it afterwards.
        Assert.Contains(Application.OpenForms.Cast(Of Form)(), Function(form) form.Name = "TSATestStandIn" And form.Visible)
    End Sub
End Class
