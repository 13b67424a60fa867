' Stand-in for the maker's licensing components (SelravioLic, SelravioCertinstaller and the
' licence count they publish), which cannot be had here. Like a licence server that cannot be
' reached, they always refuse: every count is 0 and no key handed to them is kept.

''' <summary>
''' The highest licence count known to this machine.
''' </summary>
Public Module LicenseState
    Public ReadOnly Property LicensedHighestCount As Integer
        Get
            Return 0
        End Get
    End Property
End Module

Namespace SelravioLic
    Public Class Licensing
        Public ReadOnly Property HighestLicenseCount As Integer
            Get
                Return 0
            End Get
        End Property
    End Class
End Namespace

Namespace SelravioCertinstaller
    Public Class icache
        ''' <summary>
        ''' Takes a setting by name ("showcsp", "savelic", "autoregister", "autoremove"). Nothing
        ''' is kept, a key given as "savelic" included.
        ''' </summary>
        Public Sub set_PIN(ByVal value As String, ByVal name As String)
        End Sub

        Public ReadOnly Property TotalLicenses As Integer
            Get
                Return 0
            End Get
        End Property
    End Class
End Namespace
