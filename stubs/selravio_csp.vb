' Stand-in for the maker's cryptographic service provider (aloahacsp), a host program that is
' not rebuilt here. It says that it is there, keeps no licence key, and shows a plain window in
' place of its TSA test window.

Namespace aloahacsp
    Public Class selravio_csp
        ''' <summary>
        ''' A positive number: the provider is there.
        ''' </summary>
        Public ReadOnly Property info As Integer
            Get
                Return 1
            End Get
        End Property

        ''' <summary>
        ''' Keeps nothing: the licensing stand-ins always refuse.
        ''' </summary>
        Public Sub SaveLicense(ByVal key As String)
        End Sub

        ''' <summary>
        ''' Opens, not modal, a plain window in place of the provider's TSA test window.
        ''' </summary>
        Public Sub show_TSAConfig(ByVal show As Boolean)
            Dim window As New Form With {.Text = "TSA Server Test", .Name = "TSATestStandIn", .Width = 400, .Height = 120}
            window.Controls.Add(New Label With {.Dock = DockStyle.Fill, .Text = "This window stands in for the cryptographic service provider's TSA test window, which is not available here."})
            window.Show()
        End Sub
    End Class
End Namespace
