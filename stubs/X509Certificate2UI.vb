' Stand-in for the Windows certificate picker behind X509Certificate2UI, which Mono leaves
' unimplemented: a plain modal dialog that lists the certificates with OK and Cancel.

Namespace System.Security.Cryptography.X509Certificates
    Public Enum X509SelectionFlag
        SingleSelection = 0
    End Enum

    Public NotInheritable Class X509Certificate2UI
        ''' <summary>
        ''' OK returns the chosen certificate in a collection; Cancel, or OK with none chosen, an
        ''' empty collection.
        ''' </summary>
        Public Shared Function SelectFromCollection(ByVal certificates As X509Certificate2Collection, ByVal title As String, ByVal message As String, ByVal selectionFlag As X509SelectionFlag) As X509Certificate2Collection
            Dim chosen As New X509Certificate2Collection
            Using dialog As New Form With {.Text = title, .Width = 520, .Height = 320, .StartPosition = FormStartPosition.CenterParent}
                Dim list As New ListBox With {.Dock = DockStyle.Fill}
                For Each cert As X509Certificate2 In certificates
                    list.Items.Add(cert.Subject & "  " & cert.Thumbprint)
                Next
                Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Right}
                Dim cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Dock = DockStyle.Right}
                Dim buttons As New Panel With {.Dock = DockStyle.Bottom, .Height = 30}
                buttons.Controls.AddRange(New Control() {ok, cancel})
                dialog.Controls.AddRange(New Control() {list, buttons, New Label With {.Text = message, .Dock = DockStyle.Top, .Height = 30}})
                dialog.AcceptButton = ok
                dialog.CancelButton = cancel
                If dialog.ShowDialog() = DialogResult.OK And list.SelectedIndex >= 0 Then chosen.Add(certificates(list.SelectedIndex))
            End Using
            Return chosen
        End Function
    End Class
End Namespace
