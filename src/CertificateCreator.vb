Imports System.Security.Cryptography.X509Certificates
Imports Org.BouncyCastle.Asn1.X509
Imports Org.BouncyCastle.Crypto
Imports Org.BouncyCastle.Crypto.Generators
Imports Org.BouncyCastle.Crypto.Operators
Imports Org.BouncyCastle.Math
Imports Org.BouncyCastle.Security
Imports Org.BouncyCastle.X509
''' <summary>
''' Finds a certificate by subject in the My store, and makes a self-signed one where asked.
''' </summary>
Public Class CertificateCreator
    ''' <summary>
    ''' Looks in the My store (LocalMachine when MachineStore, else CurrentUser) for a certificate
    ''' whose subject is CN=Subject; OnlyValid skips those outside their validity dates. Where there
    ''' is none and CreateIfMissing is set, a self-signed RSA certificate for CN=Subject is added to
    ''' that store and returned. Otherwise the result is Nothing.
    ''' </summary>
    Public Shared Function Certificate_BySubject(ByVal OnlyValid As Boolean, ByVal Subject As String, ByVal MachineStore As Boolean, ByVal CreateIfMissing As Boolean) As X509Certificate2
        Dim store As New X509Store(StoreName.My, If(MachineStore, StoreLocation.LocalMachine, StoreLocation.CurrentUser))
        store.Open(OpenFlags.ReadWrite)
        Try
            For Each cert As X509Certificate2 In store.Certificates
                If cert.Subject = "CN=" & Subject And (Not OnlyValid Or (cert.NotBefore <= Now And cert.NotAfter >= Now)) Then Return cert
            Next
            If Not CreateIfMissing Then Return Nothing

            Dim random As New SecureRandom()
            Dim keyGenerator As New RsaKeyPairGenerator()
            keyGenerator.Init(New KeyGenerationParameters(random, 2048))
            Dim keys As AsymmetricCipherKeyPair = keyGenerator.GenerateKeyPair()
            Dim name As New X509Name("CN=" & Subject)
            Dim generator As New X509V3CertificateGenerator()
            generator.SetSerialNumber(New BigInteger(64, random))
            generator.SetIssuerDN(name)
            generator.SetSubjectDN(name)
            generator.SetNotBefore(Date.UtcNow.AddDays(-1))
            generator.SetNotAfter(Date.UtcNow.AddYears(10))
            generator.SetPublicKey(keys.Public)
            Dim created As New X509Certificate2(generator.Generate(New Asn1SignatureFactory("SHA256WITHRSA", keys.Private)).GetEncoded())
            store.Add(created)
            Return created
        Finally
            store.Close()
        End Try
    End Function
End Class
