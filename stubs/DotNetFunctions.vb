' Stand-in for the maker's SelravioDotNET_COM library, which cannot be had here: only the
' member that the settings window calls, reading the PFX file for real.
Imports System.Security.Cryptography.X509Certificates

Namespace SelravioDotNET_COM
    Public Class DotNetFunctions
        ''' <summary>
        ''' The serial number of the certificate in the PFX file.
        ''' </summary>
        Public Shared Function PFXSerial(ByVal File As String, ByVal Password As String) As String
            Using cert As New X509Certificate2(File, Password)
                Return cert.SerialNumber
            End Using
        End Function
    End Class
End Namespace
