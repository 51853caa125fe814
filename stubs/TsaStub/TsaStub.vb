' Stand-in for a time-stamping authority (RFC 3161), a server that can't be had here.
' TsaStub.exe PREFIX [USER PASSWORD], e.g. mono TsaStub.exe http://127.0.0.1:8318/tsa/
' It answers POSTs of application/timestamp-query with a real time-stamp response made from the
' request it received, signed with a key and certificate it makes when it starts. Given a user and a
' password, it asks for Basic authentication and refuses other credentials.
Imports System.IO
Imports System.Net
Imports Org.BouncyCastle.Asn1.X509
Imports Org.BouncyCastle.Crypto
Imports Org.BouncyCastle.Crypto.Generators
Imports Org.BouncyCastle.Crypto.Operators
Imports Org.BouncyCastle.Math
Imports Org.BouncyCastle.Security
Imports Org.BouncyCastle.Tsp
Imports Org.BouncyCastle.Utilities.Collections
Imports Org.BouncyCastle.X509

Module TsaStub

    Sub Main(ByVal args As String())
        Dim usuario As String = If(args.Length > 2, args(1), Nothing)
        Dim clave As String = If(args.Length > 2, args(2), Nothing)

        Dim generadorClaves As New RsaKeyPairGenerator()
        generadorClaves.Init(New KeyGenerationParameters(New SecureRandom(), 2048))
        Dim claves As AsymmetricCipherKeyPair = generadorClaves.GenerateKeyPair()
        Dim nombre As New X509Name("CN=TSA de pruebas")
        Dim generadorCert As New X509V3CertificateGenerator()
        generadorCert.SetSerialNumber(BigInteger.One)
        generadorCert.SetIssuerDN(nombre)
        generadorCert.SetSubjectDN(nombre)
        generadorCert.SetNotBefore(DateTime.UtcNow.AddDays(-1))
        generadorCert.SetNotAfter(DateTime.UtcNow.AddYears(1))
        generadorCert.SetPublicKey(claves.Public)
        generadorCert.AddExtension(X509Extensions.ExtendedKeyUsage, True, New ExtendedKeyUsage(KeyPurposeID.id_kp_timeStamping))
        ' Unlike a real time-stamping authority, whose certificate is issued by a certification
        ' authority, this stub signs its own certificate. It makes a new one at each start, so a
        ' token can only be checked against the certificate it carries.
        Dim certificado As X509Certificate = generadorCert.Generate(New Asn1SignatureFactory("SHA256WithRSA", claves.Private))

        Dim generadorSello As New TimeStampTokenGenerator(claves.Private, certificado, TspAlgorithms.Sha1, "1.2.3.4.1")
        generadorSello.SetCertificates(CollectionUtilities.CreateStore(New List(Of X509Certificate) From {certificado}))
        Dim generadorRespuesta As New TimeStampResponseGenerator(generadorSello, TspAlgorithms.Allowed)

        Dim servidor As New HttpListener()
        servidor.Prefixes.Add(args(0))
        If usuario IsNot Nothing Then servidor.AuthenticationSchemes = AuthenticationSchemes.Basic
        servidor.Start()
        Console.WriteLine("TSA escuchando en " & args(0))

        Dim numeroSerie As Long = 0
        Do
            Dim contexto As HttpListenerContext = servidor.GetContext()
            Dim respuesta As HttpListenerResponse = contexto.Response
            Try
                Dim identidad As HttpListenerBasicIdentity = Nothing
                If contexto.User IsNot Nothing Then identidad = TryCast(contexto.User.Identity, HttpListenerBasicIdentity)
                If usuario IsNot Nothing AndAlso (identidad Is Nothing OrElse identidad.Name <> usuario OrElse identidad.Password <> clave) Then
                    respuesta.StatusCode = 401
                    respuesta.AddHeader("WWW-Authenticate", "Basic realm=""TSA""")
                ElseIf contexto.Request.HttpMethod <> "POST" OrElse contexto.Request.ContentType <> "application/timestamp-query" Then
                    respuesta.StatusCode = 400
                Else
                    Dim cuerpo As New MemoryStream()
                    contexto.Request.InputStream.CopyTo(cuerpo)
                    numeroSerie += 1
                    Dim peticion As New TimeStampRequest(cuerpo.ToArray())
                    Dim sello As Byte() = generadorRespuesta.Generate(peticion, BigInteger.ValueOf(numeroSerie), DateTime.UtcNow).GetEncoded()
                    respuesta.ContentType = "application/timestamp-reply"
                    respuesta.ContentLength64 = sello.Length
                    respuesta.OutputStream.Write(sello, 0, sello.Length)
                End If
            Catch ex As Exception
                Console.Error.WriteLine(ex.Message)
                respuesta.StatusCode = 400
            End Try
            respuesta.Close()
        Loop
    End Sub

End Module
