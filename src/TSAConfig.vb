' A settings form that keeps the signing certificate choice, the web server's ports, SSL
' certificate thumbprint, root folder, virtual path, localhost-only and SSL switches, and license
' keys in registry values. Load fills every control, fills in defaults for missing or unreadable
' values and writes those defaults back. After that, each control's event handler writes its own
' value as soon as it changes, so the form has no separate save step. The text and check handlers
' share the LockChanged flag, which stops a handler's own assignment to a control from running the
' handler again. License totals from several COM sources are cached in LicenseCount, which only
' ever grows, and are shown in the window title.
Imports System.Security.Cryptography.X509Certificates

Public Class TSAConfig


    Private ReadOnly Property GetCertificateHash_UI(Optional forceMachineStore As Boolean = False) As String
        Get
            On Error Resume Next
            Return GetCertificate_UI(forceMachineStore).Thumbprint
        End Get
    End Property
    Private ReadOnly Property GetCertificateSerial_UI(Optional forceMachineStore As Boolean = False) As String
        Get
            On Error Resume Next
            Return GetCertificate_UI(forceMachineStore).SerialNumber
        End Get
    End Property

    ''' <summary>
    ''' Shows the platform certificate picker over the Personal store and returns the chosen
    ''' certificate. A request for the machine store falls back to the current user's store unless
    ''' the process is elevated. If the user cancels, indexing the empty selection raises an error,
    ''' Resume Next skips the assignment, and the property returns Nothing.
    ''' </summary>
    Private ReadOnly Property GetCertificate_UI(Optional forceMachineStore As Boolean = False) As X509Certificate2
        Get
            On Error Resume Next
            Dim store As X509Store = Nothing
            If forceMachineStore Then
                If Not IsElevated Then
                    forceMachineStore = False
                End If
            End If

            If forceMachineStore Then
                store = New X509Store(System.Security.Cryptography.X509Certificates.StoreName.My, System.Security.Cryptography.X509Certificates.StoreLocation.LocalMachine)
            Else
                store = New X509Store(System.Security.Cryptography.X509Certificates.StoreName.My, System.Security.Cryptography.X509Certificates.StoreLocation.CurrentUser)
            End If

            Dim out As X509Certificate2 = Nothing
            store.Open(OpenFlags.ReadOnly)
            ' SingleSelection limits the result to at most one certificate, so index 0 is the only
            ' possible pick.
            out = X509Certificate2UI.SelectFromCollection(store.Certificates, "Select SSL Certificate", "Select a certificate from the following list to be used as SSL certificate", System.Security.Cryptography.X509Certificates.X509SelectionFlag.SingleSelection)(0)
            GetCertificate_UI = out
            store.Close()
            store = Nothing
        End Get
    End Property

    ''' <summary>
    ''' Raw UseCertfromStore registry text read in Load. Any value except "0", including a missing
    ''' one, selects store mode.
    ''' </summary>
    Private UseCertfromStore As String = ""
    Dim PFXFile As String = ""
    ''' <summary>
    ''' Folder part of the last PFX path, kept with its trailing backslash, used as the file
    ''' dialog's starting folder.
    ''' </summary>
    Dim LastPFXPath As String = ""
    ''' <summary>
    ''' Re-entrancy guard: while it is True, the text and check handlers skip their work, so
    ''' assigning a control's text from inside its own handler does not start a second pass.
    ''' </summary>
    Dim LockChanged As Boolean = False

    Private ToolTip As New ToolTip

    ''' <summary>
    ''' Highest license total seen so far. Every update only raises it, and Licenses returns it
    ''' directly once it is positive.
    ''' </summary>
    Private LicenseCount As Integer = 0
    ''' <summary>
    ''' True only while Load runs. Button4_Click checks it before polling for licenses.
    ''' </summary>
    Private StartingUP As Boolean = False

    Private Sub TSAConfig_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        On Error Resume Next
        Dim tmpPFXFile As String = ""
        Dim Param As String = ""
        Dim UseSSL As String = ""
        ' Text and check assignments below raise the controls' change handlers. LockChanged is
        ' False here, so those handlers also normalize and write the values they see.
        StartingUP = True
        TextBox1.Text = ""
        license.Text = ""
        Panel1.Top = 0
        Panel1.Left = 0
        Panel1.Height = TabControl1.TabPages(0).Height
        Panel1.Width = TabControl1.TabPages(0).Width

        Panel2.Top = 0
        Panel2.Left = 0
        Panel2.Height = TabControl1.TabPages(1).Height
        Panel2.Width = TabControl1.TabPages(1).Width

        Panel3.Top = 0
        Panel3.Left = 0
        Panel3.Height = TabControl1.TabPages(2).Height
        Panel3.Width = TabControl1.TabPages(2).Width

        Button1.Text = Translate(Button1.Text)
        Button2.Text = Translate(Button2.Text)
        Button3.Text = Translate(Button3.Text)
        Button4.Text = Translate(Button4.Text)
        Button5.Text = Translate(Button5.Text)
        Label1.Text = Translate(Label1.Text)
        Label2.Text = Translate(Label2.Text)
        Label3.Text = Translate(Label3.Text)
        TabPage1.Text = Translate(TabPage1.Text)
        TabPage2.Text = Translate(TabPage2.Text)
        TabPage3.Text = Translate(TabPage3.Text)
        tsa1.Text = Translate(tsa1.Text)
        Me.Text = Translate(Me.Text)
        localhostonly.Text = Translate(localhostonly.Text)
        ToolTip.SetToolTip(license, Translate("Please paste license key here"))
        ToolTip.SetToolTip(localhostonly, Translate("Allow connection only from localhost"))
        ' If the key or value is missing, the failing call is skipped and UseCertfromStore keeps
        ' "", which the check further down treats as store mode.
        UseCertfromStore = My.Computer.Registry.LocalMachine.OpenSubKey("Software\Selravio\TSA", False).GetValue("UseCertfromStore")
        TextBox1.Text = My.Computer.Registry.LocalMachine.OpenSubKey("Software\Selravio\TSA", True).GetValue("PFX_Path")
        If TextBox1.Text <> "" Then
            If IO.File.Exists(TextBox1.Text) Then
                tmpPFXFile = IO.Path.GetFileName(TextBox1.Text)
                ' The file name is cut off the end, leaving the folder with its separator.
                ' Example: "C:\certs\tsa.pfx" is 16 characters and "tsa.pfx" is 7, so Left keeps 9
                ' characters, "C:\certs\".
                LastPFXPath = Strings.Left(TextBox1.Text, Len(TextBox1.Text) - Len(tmpPFXFile))
                My.Settings.LastPFXPath = LastPFXPath
                My.Settings.Save()

            End If
        End If
        If UseCertfromStore = "0" Then
            tsa1.Checked = False
        Else
            tsa1.Checked = True
        End If
        tsa1.Capture = Translate(tsa1.Capture)
        Button1.Capture = Translate(Button1.Capture)
        Me.Capture = Translate(Me.Capture)
        ' The saved folder is used only if it still exists, so the dialog never starts in a
        ' deleted directory.
        If My.Settings.LastPFXPath <> "" Then
            If IO.Directory.Exists(My.Settings.LastPFXPath) Then
                LastPFXPath = My.Settings.LastPFXPath
            End If
        End If
        port.Text = Trim(RegistryValueHKLM_and_HKCU("Software\Selravio\WebServer", "Port", False))
        Err.Clear()
        ' Round trip through CInt to check the port. Non-numeric or empty text raises, Resume Next
        ' skips the assignment, and the Err test clears the box so the default applies. Text such
        ' as " 08081" comes back as "8081".
        port.Text = CInt(port.Text)
        If Err.Number <> 0 Then
            port.Text = ""
        End If
        If port.Text = "" Then
            port.Text = "8081"
            ' The default is written back at once, so the registry has a Port value after the
            ' first run.
            RegistryValueHKLM_and_HKCU("Software\Selravio\WebServer", "Port", False) = CInt(port.Text)
        End If

        sslport.Text = Trim(RegistryValueHKLM_and_HKCU("Software\Selravio\WebServer", "SSLPort", False))
        Err.Clear()
        sslport.Text = CInt(sslport.Text)
        If Err.Number <> 0 Then
            sslport.Text = ""
        End If
        If sslport.Text = "" Then
            sslport.Text = "443"
            RegistryValueHKLM_and_HKCU("Software\Selravio\WebServer", "SSLPort", False) = CInt(sslport.Text)
        End If

        sslcert.Text = Trim(RegistryValueHKLM_and_HKCU("Software\Selravio\WebServer", "SSLCertificate", True))
        If sslcert.Text = "" Then
            ' With no stored thumbprint, a certificate for subject "localhost" is looked up and
            ' its thumbprint stored. If that lookup yields nothing, the .Thumbprint access fails,
            ' the text stays empty and nothing is saved.
            sslcert.Text = CertificateCreator.Certificate_BySubject(True, "localhost", IsElevated, True).Thumbprint
            If sslcert.Text <> "" Then
                RegistryValueHKLM_and_HKCU("Software\Selravio\WebServer", "SSLCertificate", True) = sslcert.Text
            End If
        End If

        ' The stored path uses backslashes; they are shown as forward slashes, e.g. "\docs" is
        ' displayed as "/docs".
        virtual.Text = Trim(Replace(RegistryValueHKLM_and_HKCU("Software\Selravio\WebServer", "VirtualPath", False), "\", "/"))
        If virtual.Text = "" Then
            virtual.Text = "/"
            RegistryValueHKLM_and_HKCU("Software\Selravio\WebServer", "VirtualPath", True) = virtual.Text
        End If
        root.Text = Trim(Replace(RegistryValueHKLM_and_HKCU("Software\Selravio\WebServer", "RootPath", False), "/", "\"))
        ' With no stored root, the first non-empty install folder is taken from the WebServer,
        ' TSA, PDF and CSP keys, in that order, and "web" is appended. Example: "C:/App" becomes
        ' "C:\App", then "C:\App\", then "C:\App\web".
        If root.Text = "" Then
            If root.Text = "" Then
                root.Text = Trim(Replace(RegistryValueHKLM_and_HKCU("Software\Selravio\WebServer", "INSTALLDIR", False), "/", "\"))
            End If
            If root.Text = "" Then
                root.Text = Trim(Replace(RegistryValueHKLM_and_HKCU("Software\Selravio\TSA", "INSTALLDIR", False), "/", "\"))
            End If
            If root.Text = "" Then
                root.Text = Trim(Replace(RegistryValueHKLM_and_HKCU("Software\Selravio\PDF", "INSTALLDIR", False), "/", "\"))
            End If
            If root.Text = "" Then
                root.Text = Trim(Replace(RegistryValueHKLM_and_HKCU("Software\Selravio\CSP", "INSTALLDIR", False), "/", "\"))
            End If
            If root.Text <> "" Then
                If Strings.Right(root.Text, 1) <> "\" Then
                    root.Text = root.Text & "\"
                End If
                root.Text = root.Text & "web"
                RegistryValueHKLM_and_HKCU("Software\Selravio\WebServer", "RootPath", False) = root.Text
            End If
        End If
        Err.Clear()
        ' CInt, then Trim, turns the stored value into its text form, so only "0" and "1" are
        ' accepted. An unreadable value, or any other number such as 2, is rewritten as 0 and
        ' leaves the box unchecked.
        Param = Trim(CInt(RegistryValueHKLM_and_HKCU("Software\Selravio\WebServer", "LocalHostOnly", True)))
        If Err.Number <> 0 Then
            Param = "0"
            RegistryValueHKLM_and_HKCU("Software\Selravio\WebServer", "LocalHostOnly", True) = 0
            localhostonly.Checked = False
        ElseIf Param = "0" Then
            localhostonly.Checked = False
        ElseIf Param = "1" Then
            localhostonly.Checked = True
        Else
            Param = "0"
            RegistryValueHKLM_and_HKCU("Software\Selravio\WebServer", "LocalHostOnly", True) = 0
            localhostonly.Checked = False
        End If

        Err.Clear()
        ' Same rule as LocalHostOnly: only 0 or 1 survive, and anything else is reset to 0 in both
        ' the registry and the checkbox.
        UseSSL = Trim(CInt(RegistryValueHKLM_and_HKCU("Software\Selravio\WebServer", "EnableSSL", True)))
        If Err.Number <> 0 Then
            UseSSL = "0"
            RegistryValueHKLM_and_HKCU("Software\Selravio\WebServer", "EnableSSL", True) = 0
            EnableSSL.Checked = False
        ElseIf UseSSL = "0" Then
            EnableSSL.Checked = False
        ElseIf UseSSL = "1" Then
            EnableSSL.Checked = True
        Else
            UseSSL = "0"
            RegistryValueHKLM_and_HKCU("Software\Selravio\WebServer", "EnableSSL", True) = 0
            EnableSSL.Checked = False
        End If

        ' Every field and label takes the button's height, so each row is the same height and the
        ' centering offsets below come out as zero.
        sslport.Height = Button6.Height
        port.Height = Button6.Height
        sslcert.Height = Button6.Height
        root.Height = Button6.Height
        virtual.Height = Button6.Height
        localhostonly.Height = Button6.Height
        Label1.Height = Button6.Height
        Label2.Height = Button6.Height
        Label3.Height = Button6.Height
        Label4.Height = Button6.Height
        Label5.Height = Button6.Height

        sslport.Top = port.Top
        ' Rows are spaced 1.5 row heights apart. Example: port at Top 10 with height 20 puts
        ' sslcert at 40, root at 70, virtual at 100 and localhostonly at 130.
        sslcert.Top = CInt(port.Top + port.Height * 1.5)
        root.Top = CInt(sslcert.Top + sslcert.Height * 1.5)
        virtual.Top = CInt(root.Top + root.Height * 1.5)
        localhostonly.Top = CInt(virtual.Top + virtual.Height * 1.5)

        Button6.Top = sslcert.Top

        ' Each label sits halfway into the height difference to its field. Math.Abs keeps the
        ' offset non-negative, and integer division rounds it down.
        Label1.Top = port.Top + Math.Abs(port.Height - Label1.Height) \ 2
        Label4.Top = Label1.Top
        Label5.Top = sslcert.Top + Math.Abs(sslcert.Height - Label5.Height) \ 2
        Label2.Top = root.Top + Math.Abs(root.Height - Label2.Height) \ 2
        Label3.Top = virtual.Top + Math.Abs(virtual.Height - Label3.Height) \ 2
        Button6.Top = sslcert.Top - Math.Abs(sslcert.Height - Button6.Height) \ 2

        ' Called while StartingUP is still True, so the window title shows the license state
        ' before the form is used.
        SetLicenseCount()
        StartingUP = False
        Err.Clear()

    End Sub

    ''' <summary>
    ''' Writes the store-or-file choice and enables the PFX browse button only in file mode, so a
    ''' file can be picked only when the store is not in use.
    ''' </summary>
    Private Sub tsa1_CheckedChanged(sender As Object, e As EventArgs)
        On Error Resume Next
        If tsa1.Checked Then
            RegistryValueHKLM_and_HKCU("Software\Selravio\TSA", "UseCertfromStore", True) = 1
            Button1.Enabled = False
        Else
            RegistryValueHKLM_and_HKCU("Software\Selravio\TSA", "UseCertfromStore", True) = 0
            Button1.Enabled = True
        End If

        Err.Clear()
    End Sub
    ''' <summary>
    ''' The designer-wired handler forwards to the plain method, which does the work under its own
    ''' error trap.
    ''' </summary>
    Private Sub tsa1_CheckedChanged_1(sender As Object, e As EventArgs) Handles tsa1.CheckedChanged
        On Error Resume Next
        tsa1_CheckedChanged(sender, e)
        Err.Clear()
    End Sub

    ''' <summary>
    ''' Lets the user pick a PFX file. A valid pick switches to file mode, stores the path and the
    ''' certificate serial read from the file, and blanks the stored checksum and password. Any
    ''' other result switches back to store mode.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs)
        On Error Resume Next
        Dim PFX_Cert_Serial As String = ""
        Dim tmpPFXFile As String = ""

        OpenFileDialog1.FileName = "*.pfx"
        OpenFileDialog1.Filter = Translate("Certificate File: ") & " (*.pfx)|*.pfx"
        If LastPFXPath <> "" Then
            OpenFileDialog1.InitialDirectory = LastPFXPath
        End If
        OpenFileDialog1.DefaultExt = "pfx"
        ' The dialog result is not read. On cancel FileName stays "*.pfx", which File.Exists
        ' rejects, so PFXFile becomes "" and the else branch below goes back to store mode, in the
        ' registry and in the checkbox.
        OpenFileDialog1.ShowDialog()

        PFXFile = OpenFileDialog1.FileName

        If PFXFile <> "" Then
            If Not IO.File.Exists(PFXFile) Then
                PFXFile = ""
            End If
        End If

        If PFXFile <> "" Then
            tmpPFXFile = IO.Path.GetFileName(PFXFile)
            ' Same folder extraction as in Load. The folder is remembered in settings so the next
            ' dialog opens there.
            LastPFXPath = Strings.Left(PFXFile, Len(PFXFile) - Len(tmpPFXFile))
            My.Settings.LastPFXPath = LastPFXPath
            My.Settings.Save()
        End If

        If IO.File.Exists(PFXFile) Then
            TextBox1.Text = PFXFile
            RegistryValueHKLM_and_HKCU("Software\Selravio\TSA", "UseCertfromStore", False) = 0
            ' Clearing the checkbox also runs tsa1_CheckedChanged, which writes 0 again and
            ' enables Button1.
            tsa1.Checked = False

            ' The serial is read from the file with an empty password.
            PFX_Cert_Serial = SelravioDotNET_COM.DotNetFunctions.PFXSerial(PFXFile, "")

            RegistryValueHKLM_and_HKCU("Software\Selravio\TSA", "PFX_Path", True) = PFXFile
            RegistryValueHKLM_and_HKCU("Software\Selravio\TSA", "PFX_Checksum", True) = ""
            RegistryValueHKLM_and_HKCU("Software\Selravio\TSA", "PFX_Password", True) = ""

            RegistryValueHKLM_and_HKCU("Software\Selravio\TSA", "PFX_Serial", True) = PFX_Cert_Serial
        Else
            RegistryValueHKLM_and_HKCU("Software\Selravio\TSA", "UseCertfromStore", True) = 1
            ' Setting the checkbox also runs tsa1_CheckedChanged, which disables the browse
            ' button.
            tsa1.Checked = True
        End If
        Err.Clear()
    End Sub

    Private Sub Button1_Click_1(sender As Object, e As EventArgs) Handles Button1.Click
        On Error Resume Next
        Button1_Click(sender, e)
        Err.Clear()
    End Sub

    ''' <summary>
    ''' Mirrors the checkbox into LocalHostOnly as 1 or 0.
    ''' </summary>
    Private Sub localhostonly_CheckedChanged(sender As Object, e As EventArgs)
        On Error Resume Next
        If LockChanged = False Then
            LockChanged = True
            If localhostonly.Checked Then
                RegistryValueHKLM_and_HKCU("Software\Selravio\WebServer", "LocalHostOnly", True) = 1
            Else
                RegistryValueHKLM_and_HKCU("Software\Selravio\WebServer", "LocalHostOnly", True) = 0
            End If
            LockChanged = False
        End If
        Err.Clear()
    End Sub

    Private Sub localhostonly_CheckedChanged_1(sender As Object, e As EventArgs) Handles localhostonly.CheckedChanged
        On Error Resume Next
        localhostonly_CheckedChanged(sender, e)
        Err.Clear()
    End Sub

    ''' <summary>
    ''' Normalizes the port as the user types and saves it right away. Text that is not a number,
    ''' empty text or "0" is replaced by the default 8081. For example, typing "8a" turns the whole
    ''' box into "8081". Text with leading zeros, such as "080", is shown as "80". The lock keeps
    ''' the handler's own assignment from running it again.
    ''' </summary>
    Private Sub port_TextChanged(sender As Object, e As EventArgs)
        On Error Resume Next
        If LockChanged = False Then
            LockChanged = True
            port.Text = CInt(port.Text)
            If Err.Number <> 0 Or Trim(port.Text) = "" Or Trim(port.Text) = "0" Then
                port.Text = "8081"
            End If
            RegistryValueHKLM_and_HKCU("Software\Selravio\WebServer", "Port", True) = CInt(port.Text)
            LockChanged = False
        End If
        Err.Clear()
    End Sub

    ''' <summary>
    ''' Same rule as the HTTP port, with 443 as the default.
    ''' </summary>
    Private Sub sslport_TextChanged(sender As Object, e As EventArgs) Handles sslport.TextChanged
        On Error Resume Next
        If LockChanged = False Then
            LockChanged = True
            sslport.Text = CInt(sslport.Text)
            If Err.Number <> 0 Or Trim(sslport.Text) = "" Or Trim(sslport.Text) = "0" Then
                sslport.Text = "443"
            End If
            RegistryValueHKLM_and_HKCU("Software\Selravio\WebServer", "SSLPort", False) = CInt(sslport.Text)
            LockChanged = False
        End If
        Err.Clear()
    End Sub

    Private Sub port_TextChanged_1(sender As Object, e As EventArgs) Handles port.TextChanged
        On Error Resume Next
        port_TextChanged(sender, e)
        Err.Clear()
    End Sub

    ''' <summary>
    ''' A box the user clears is refilled with the install-folder-plus-"web" default, found the same
    ''' way as in Load. Any other text has forward slashes turned into backslashes and is stored
    ''' trimmed.
    ''' </summary>
    Private Sub root_TextChanged(sender As Object, e As EventArgs)
        On Error Resume Next
        If LockChanged = False Then
            LockChanged = True

            If root.Text = "" Then

                If root.Text = "" Then
                    root.Text = Trim(Replace(RegistryValueHKLM_and_HKCU("Software\Selravio\WebServer", "INSTALLDIR", False), "/", "\"))
                End If
                If root.Text = "" Then
                    root.Text = Trim(Replace(RegistryValueHKLM_and_HKCU("Software\Selravio\TSA", "INSTALLDIR", False), "/", "\"))
                End If
                If root.Text = "" Then
                    root.Text = Trim(Replace(RegistryValueHKLM_and_HKCU("Software\Selravio\PDF", "INSTALLDIR", False), "/", "\"))
                End If
                If root.Text = "" Then
                    root.Text = Trim(Replace(RegistryValueHKLM_and_HKCU("Software\Selravio\CSP", "INSTALLDIR", False), "/", "\"))
                End If
                If root.Text <> "" Then
                    If Strings.Right(root.Text, 1) <> "\" Then
                        root.Text = root.Text & "\"
                    End If
                    root.Text = root.Text & "web"
                    RegistryValueHKLM_and_HKCU("Software\Selravio\WebServer", "RootPath", False) = root.Text
                End If
            End If

            ' Stored with backslashes; forward slashes typed by the user are converted. Spaces are
            ' trimmed only from the stored value, so a path with a space can be typed.
            root.Text = Replace(root.Text, "/", "\")
            RegistryValueHKLM_and_HKCU("Software\Selravio\WebServer", "RootPath", True) = Trim(root.Text)

            LockChanged = False
        End If
        Err.Clear()
    End Sub

    Private Sub root_TextChanged_1(sender As Object, e As EventArgs) Handles root.TextChanged
        On Error Resume Next
        root_TextChanged(sender, e)
        Err.Clear()
    End Sub

    ''' <summary>
    ''' Empty or blank text is replaced with "/" and stored. The second block then stores the text
    ''' with backslashes, so "/docs" is stored as "\docs".
    ''' </summary>
    Private Sub virtual_TextChanged(sender As Object, e As EventArgs)
        On Error Resume Next
        If Trim(Replace(virtual.Text, "/", "\")) = "" Then
            virtual.Text = "/"
            RegistryValueHKLM_and_HKCU("Software\Selravio\WebServer", "VirtualPath", True) = virtual.Text
        End If

        ' The lock also covers the assignment in the first block: that assignment raises this
        ' handler again, and the nested pass does the slash conversion and the save.
        If LockChanged = False And Trim(Replace(virtual.Text, "/", "\")) <> "" Then
            LockChanged = True
            ' Saved with backslashes; Load turns them back into forward slashes for display. As
            ' for the root folder, spaces are trimmed only from the stored value.
            virtual.Text = Replace(virtual.Text, "/", "\")
            RegistryValueHKLM_and_HKCU("Software\Selravio\WebServer", "VirtualPath", True) = Trim(virtual.Text)
            LockChanged = False
        End If

        Err.Clear()
    End Sub

    Private Sub virtual_TextChanged_1(sender As Object, e As EventArgs) Handles virtual.TextChanged
        On Error Resume Next
        virtual_TextChanged(sender, e)
        Err.Clear()
    End Sub
    ''' <summary>
    ''' Restores the defaults: root from the install folders plus "web", virtual path "/", ports
    ''' 8081 and 443. LockChanged stays True the whole time, so the text handlers skip and each
    ''' value is written here.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs)
        On Error Resume Next
        LockChanged = True

        root.Text = Trim(Replace(RegistryValueHKLM_and_HKCU("Software\Selravio\WebServer", "INSTALLDIR", False), "/", "\"))
        If root.Text = "" Then
            root.Text = Trim(Replace(RegistryValueHKLM_and_HKCU("Software\Selravio\TSA", "INSTALLDIR", False), "/", "\"))
        End If
        If root.Text = "" Then
            root.Text = Trim(Replace(RegistryValueHKLM_and_HKCU("Software\Selravio\PDF", "INSTALLDIR", False), "/", "\"))
        End If
        If root.Text = "" Then
            root.Text = Trim(Replace(RegistryValueHKLM_and_HKCU("Software\Selravio\CSP", "INSTALLDIR", False), "/", "\"))
        End If
        If root.Text <> "" Then
            If Strings.Right(root.Text, 1) <> "\" Then
                root.Text = root.Text & "\"
            End If
            root.Text = root.Text & "web"
            RegistryValueHKLM_and_HKCU("Software\Selravio\WebServer", "RootPath", True) = root.Text
        End If

        virtual.Text = "/"
        RegistryValueHKLM_and_HKCU("Software\Selravio\WebServer", "VirtualPath", True) = virtual.Text

        port.Text = "8081"
        RegistryValueHKLM_and_HKCU("Software\Selravio\WebServer", "Port", True) = CInt(port.Text)

        sslport.Text = "443"
        RegistryValueHKLM_and_HKCU("Software\Selravio\WebServer", "SSLPort", True) = CInt(sslport.Text)

        LockChanged = False
        Err.Clear()
    End Sub

    Private Sub Button2_Click_1(sender As Object, e As EventArgs) Handles Button2.Click
        On Error Resume Next
        Button2_Click(sender, e)
        Err.Clear()
    End Sub

    ''' <summary>
    ''' Restarts the workflow engine service synchronously. The button is disabled and the wait
    ''' cursor shown until the call returns.
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        Err.Clear()
        If Button3.Enabled = True Then
            Me.Cursor = Cursors.WaitCursor
            Button3.Enabled = False
            service.RestartService("SelravioWorkflowEngine")
            Button3.Enabled = True
            Me.Cursor = Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' Installs a pasted license key, restarts the service so it takes effect, and then refreshes
    ''' the license count shown in the title.
    ''' </summary>
    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        On Error Resume Next
        Dim TotalLicenses As Integer = 0
        Dim TSAlic As Object = Nothing
        Dim Counter As Integer = 0
        ' Line breaks and spaces are removed so a key wrapped over lines still works. Example: "AB
        ' CD\r\nEF" becomes "ABCDEF".
        license.Text = Trim(Replace(Replace(Replace(license.Text, vbLf, ""), vbCr, ""), " ", ""))
        If Trim(license.Text) <> "" And Button4.Enabled = True Then
            Button4.Enabled = False
            Me.Cursor = Cursors.WaitCursor

            TSAlic = CreateObject("aloahacsp.selravio_csp")
            TSAlic.SaveLicense(license.Text)
            TSAlic = Nothing
            TSAlic = CreateObject("aloahacsp.selravio_csp")
            TSAlic.SaveLicense(license.Text)
            TSAlic = Nothing

            ' The set_PIN calls pass a value and a command name. Here they submit the key and set
            ' the showcsp, autoregister and autoremove options, then read the total, which only
            ' raises LicenseCount.
            TSAlic = CreateObject("SelravioCertinstaller.icache")
            TSAlic.set_PIN("false", "showcsp")
            TSAlic.set_PIN(license.Text, "savelic")
            TSAlic.set_PIN("0", "autoregister")
            TSAlic.set_PIN("1", "autoremove")
            TotalLicenses = TSAlic.TotalLicenses
            If TotalLicenses > LicenseCount Then
                LicenseCount = TotalLicenses
            End If
            TSAlic = Nothing

            Application.DoEvents()
            ' DoEvents lets the form repaint, then a pause of about a second comes before the
            ' service restart.
            Threading.Thread.Sleep(999)

            service.RestartService("SelravioWorkflowEngine")

            TSAlic = CreateObject("SelravioCertinstaller.icache")
            TSAlic.set_PIN("false", "showcsp")
            TSAlic = Nothing

            license.Text = ""


            SetLicenseCount()
            ' If the restart has not yet produced a positive count, the count is checked up to
            ' five more times, about a second apart, stopping at the first positive result.
            If LicenseCount < 1 And StartingUP = False Then
                For Counter = 1 To 5
                    If LicenseCount < 1 Then
                        Threading.Thread.Sleep(999)
                        SetLicenseCount()
                    Else
                        Exit For
                    End If
                Next
            End If

            Application.DoEvents()
            Me.Cursor = Cursors.Default
            Button4.Enabled = True
        End If
        Err.Clear()
    End Sub

    ''' <summary>
    ''' Puts the license state in the window title: the number itself below 25, e.g. "Licenses: 3",
    ''' and "OK" from 25 up.
    ''' </summary>
    Private Sub SetLicenseCount()
        On Error Resume Next
        Dim tmpVal As Integer = 0
        tmpVal = Licenses

        If tmpVal < 25 Then
            Me.Text = Translate("Selravio TSA Config") & " " & Translate("Licenses:") & " " & tmpVal
        Else
            Me.Text = Translate("Selravio TSA Config") & " " & Translate("Licenses:") & " " & "OK"
        End If
        Err.Clear()
    End Sub

    ''' <summary>
    ''' Returns the license count by trying sources in order until one is positive: the cached
    ''' LicenseCount, then LicensedHighestCount, then HighestLicenseCount from a licensing COM
    ''' object, and finally TotalLicenses from the cache object before and after the license box
    ''' text is submitted. Each step keeps LicenseCount at the larger of itself and the value just
    ''' read, so the cache never goes down.
    ''' </summary>
    Private ReadOnly Property Licenses As Integer
        Get
            On Error Resume Next
            Dim tmpVal As Integer = 0
            Dim cspObj As Object = Nothing
            Dim out As Integer = 0
            If LicenseCount > 0 Then
                out = LicenseCount
            Else

                tmpVal = LicensedHighestCount
                If tmpVal > 0 Then
                    If LicenseCount > tmpVal Then
                        tmpVal = LicenseCount
                    End If
                    If tmpVal > LicenseCount Then
                        LicenseCount = tmpVal
                    End If
                End If

                If LicenseCount > tmpVal Then
                    tmpVal = LicenseCount
                End If
                If tmpVal > LicenseCount Then
                    LicenseCount = tmpVal
                End If
                If LicenseCount > 0 Then
                    out = LicenseCount
                Else

                    cspObj = CreateObject("SelravioLic.Licensing")
                    Err.Clear()
                    tmpVal = cspObj.HighestLicenseCount
                    ' The licensing object's value is used only if the read did not fail; Err was
                    ' cleared just before, so only this read is tested.
                    If Err.Number = 0 Then
                        If tmpVal > LicenseCount Then
                            LicenseCount = tmpVal
                        End If
                        out = tmpVal
                        LicenseCount = tmpVal
                    End If


                    If LicenseCount > tmpVal Then
                        tmpVal = LicenseCount
                    End If
                    If tmpVal > LicenseCount Then
                        LicenseCount = tmpVal
                    End If

                    ' The cache object is queried only as a last resort, when every earlier source
                    ' still leaves the count below 1.
                    If LicenseCount < 1 Then
                        cspObj = CreateObject("SelravioCertinstaller.icache")
                        cspObj.set_PIN("false", "showcsp")
                        tmpVal = cspObj.TotalLicenses
                        cspObj.set_PIN(license.Text, "savelic")
                        cspObj.set_PIN("0", "autoregister")
                        cspObj.set_PIN("1", "autoremove")
                        tmpVal = cspObj.TotalLicenses
                        cspObj.set_PIN("false", "showcsp")
                        cspObj = Nothing
                    End If

                    If tmpVal > LicenseCount Then
                        LicenseCount = tmpVal
                    End If

                    If tmpVal > LicenseCount Then
                        LicenseCount = tmpVal
                    End If
                    out = LicenseCount
                    cspObj = Nothing
                End If
            End If
            Err.Clear()
            Return out
        End Get
    End Property
    ''' <summary>
    ''' Opens the COM component's own configuration window, but only when its info value is
    ''' positive. The button stays disabled while the window is open.
    ''' </summary>
    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click
        On Error Resume Next
        Dim TSACSP As Object = Nothing
        If Button5.Enabled = True Then
            Button5.Enabled = False
            Err.Clear()
            TSACSP = CreateObject("aloahacsp.selravio_csp")
            If TSACSP.info > 0 Then
                ' If the object could not be created, evaluating the If condition raises, and
                ' Resume Next continues inside the If body. This Err test is what keeps
                ' show_TSAConfig from running in that case.
                If Err.Number = 0 Then
                    TSACSP.show_TSAConfig(True)
                End If
            End If
            TSACSP = Nothing
            Button5.Enabled = True
        End If
        Err.Clear()
    End Sub

    ''' <summary>
    ''' Lets the user pick the SSL certificate, from the machine store when elevated and otherwise
    ''' from the user store, and stores its thumbprint. On cancel, the .Thumbprint access fails, the
    ''' assignment is skipped and the box keeps its previous thumbprint.
    ''' </summary>
    Private Sub Button6_Click(sender As Object, e As EventArgs) Handles Button6.Click
        On Error Resume Next
        ' Assigning the text also runs sslcert_TextChanged, which writes the same thumbprint.
        sslcert.Text = GetCertificate_UI(True).Thumbprint
        Err.Clear()
        If sslcert.Text <> "" Then
            If Err.Number = 0 Then
                RegistryValueHKLM_and_HKCU("Software\Selravio\WebServer", "SSLCertificate", True) = sslcert.Text
            End If
        End If
        Err.Clear()
    End Sub

    ''' <summary>
    ''' Writes any non-empty thumbprint as soon as it changes. Clearing the box leaves the stored
    ''' value as it was.
    ''' </summary>
    Private Sub sslcert_TextChanged(sender As Object, e As EventArgs) Handles sslcert.TextChanged
        On Error Resume Next
        If sslcert.Text <> "" Then
            If Err.Number = 0 Then
                RegistryValueHKLM_and_HKCU("Software\Selravio\WebServer", "SSLCertificate", True) = sslcert.Text
            End If
        End If
        Err.Clear()

    End Sub

    ''' <summary>
    ''' Mirrors the SSL checkbox into EnableSSL as 1 or 0, under the shared lock.
    ''' </summary>
    Private Sub EnableSSL_CheckedChanged(sender As Object, e As EventArgs) Handles EnableSSL.CheckedChanged
        On Error Resume Next
        If LockChanged = False Then
            LockChanged = True
            If EnableSSL.Checked Then
                RegistryValueHKLM_and_HKCU("Software\Selravio\WebServer", "EnableSSL", True) = 1
            Else
                RegistryValueHKLM_and_HKCU("Software\Selravio\WebServer", "EnableSSL", True) = 0
            End If
            LockChanged = False
        End If
        Err.Clear()
    End Sub
End Class
