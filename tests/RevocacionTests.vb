Imports System.IO
Imports System.Net
Imports Org.BouncyCastle.Asn1.X509
Imports Org.BouncyCastle.Crypto
Imports Org.BouncyCastle.Crypto.Generators
Imports Org.BouncyCastle.Crypto.Operators
Imports Org.BouncyCastle.Math
Imports Org.BouncyCastle.Ocsp
Imports Org.BouncyCastle.Security
Imports Org.BouncyCastle.X509
Imports Xunit

''' <summary>
''' Revocation checks of clsPrinoniaPDF run against a local HTTP server that plays the authority. It
''' serves the authority's certificate, OCSP answers and CRLs, all built with BouncyCastle during
''' the test.
''' </summary>
Public Class RevocacionTests

    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so each test gets its own
    ''' clsPrinoniaPDF.
    ''' </summary>
    Private ReadOnly pdf As New Global.ZENLARO.clsPrinoniaPDF

    ' A certification authority of the test's own: its key pair and self-signed certificate.
    Private Shared Function Entidad(ByRef certificado As X509Certificate) As AsymmetricCipherKeyPair
        Dim generador As New RsaKeyPairGenerator()
        generador.Init(New KeyGenerationParameters(New SecureRandom(), 2048))
        Dim claves As AsymmetricCipherKeyPair = generador.GenerateKeyPair()
        Dim datos As New X509V3CertificateGenerator()
        ' Every call gives the same subject, issuer and serial number, so two authorities made
        ' here differ only in their keys.
        datos.SetSerialNumber(BigInteger.One)
        datos.SetIssuerDN(New X509Name("CN=Entidad de Prueba"))
        datos.SetSubjectDN(New X509Name("CN=Entidad de Prueba"))
        datos.SetNotBefore(DateTime.UtcNow.AddDays(-1))
        ' Valid from a day before now until 30 days after, so the certificate is current whenever
        ' the test runs.
        datos.SetNotAfter(DateTime.UtcNow.AddDays(30))
        datos.SetPublicKey(claves.Public)
        certificado = datos.Generate(New Asn1SignatureFactory("SHA256WITHRSA", claves.Private))
        Return claves
    End Function

    ' Answers each request on a free loopback port with responder(path, body), and hands the URL to the test.
    Private Shared Sub ConServidor(ByVal responder As Func(Of String, Byte(), Byte()), ByVal prueba As Action(Of String))
        ' The URL ends in a slash, as HttpListener prefixes must, and paths such as ocsp or ca.pem
        ' are appended to it.
        Dim url As String = MacTspTests.UrlLibre("/")
        Dim servidor As New HttpListener()
        servidor.Prefixes.Add(url)
        servidor.Start()
        ' Requests are served one at a time. Closing the listener makes GetContext throw, and the
        ' empty Catch ends the thread quietly.
        Dim hilo As New Threading.Thread(Sub()
                                             Try
                                                 While True
                                                     Dim contexto As HttpListenerContext = servidor.GetContext()
                                                     Dim cuerpo As New MemoryStream()
                                                     contexto.Request.InputStream.CopyTo(cuerpo)
                                                     ' The responder sees only the path, not the query,
                                                     ' plus the whole request body.
                                                     Dim respuesta As Byte() = responder(contexto.Request.Url.AbsolutePath, cuerpo.ToArray())
                                                     contexto.Response.OutputStream.Write(respuesta, 0, respuesta.Length)
                                                     contexto.Response.Close()
                                                 End While
                                             Catch
                                             End Try
                                         End Sub)
        ' As a background thread, it cannot keep the test process alive while it is still waiting.
        hilo.IsBackground = True
        hilo.Start()
        Try
            prueba(url)
        Finally
            ' Closed in Finally, so a failed assertion still frees the port and stops the thread.
            servidor.Close()
        End Try
    End Sub

    ' /ca.pem gives the authority's certificate; /ocsp answers with estado, signed with firma, echoing
    ' the request's nonce when conNonce is set.
    Private Shared Sub ConOcsp(ByVal ca As X509Certificate, ByVal firma As AsymmetricCipherKeyPair, ByVal estado As CertificateStatus, ByVal conNonce As Boolean, ByVal prueba As Action(Of String))
        ConServidor(Function(ruta, cuerpo)
                        ' Any other path is taken as an OCSP request. A body that is not one makes
                        ' OcspReq throw, which also ends the serving thread.
                        If ruta = "/ca.pem" Then
                            Dim pem As New StringWriter()
                            Dim escritor As New Org.BouncyCastle.OpenSsl.PemWriter(pem)
                            escritor.WriteObject(ca)
                            escritor.Writer.Flush()
                            Return Text.Encoding.ASCII.GetBytes(pem.ToString())
                        End If
                        ' Only the first certificate ID in the request gets an answer.
                        Dim peticion As New OcspReq(cuerpo)
                        ' The responder is identified by firma's public key, so a response signed
                        ' with a foreign key also names that foreign key.
                        Dim generador As New BasicOcspRespGenerator(firma.Public)
                        generador.AddResponse(peticion.GetRequestList()(0).GetCertID(), estado)
                        ' Copying the request extensions echoes the request's nonce. Without them,
                        ' the response carries no nonce.
                        If conNonce Then generador.SetResponseExtensions(peticion.RequestExtensions)
                        ' No certificates are embedded in the response, so its signature must be
                        ' checked with a key from outside it.
                        Dim basica As BasicOcspResp = generador.Generate(New Asn1SignatureFactory("SHA256WITHRSA", firma.Private), Nothing, DateTime.UtcNow)
                        Return New OcspRespGenerator().Generate(OcspRespGenerator.Successful, basica).GetEncoded()
                    End Function, prueba)
    End Sub

    ' A PDF signed invisibly with the store's certificate, as the program signs.
    Private Function PdfFirmado() As String
        Dim carpeta As String = Nothing
        Dim origen As String = FirmaTests.PdfDePrueba(carpeta)
        ' Signed without protection, so strOCSP and strCRL can open the file. Its signature field
        ' is the one read back as Signature1.
        pdf.FirmarInvisible(origen, Path.Combine(carpeta, "firmado.pdf"), "Prueba", False)
        Return Path.Combine(carpeta, "firmado.pdf")
    End Function

    <Fact>
    Public Sub OcspSoloCreeLaRespuestaFirmadaPorLaEntidadConElNonceDeLaPeticion()
        Dim ca As X509Certificate = Nothing, ajena As X509Certificate = Nothing
        Dim claves As AsymmetricCipherKeyPair = Entidad(ca)
        Dim otras As AsymmetricCipherKeyPair = Entidad(ajena)
        ' Only the first call is answered as valid. The second response is signed by an authority
        ' with the same name but another key, and the third lacks the nonce.
        ConOcsp(ca, claves, CertificateStatus.Good, True, Sub(url) Assert.Equal("Está OK", pdf.strOCSP(url & "ocsp", url & "ca.pem", ca)))
        ConOcsp(ca, otras, CertificateStatus.Good, True, Sub(url) Assert.Contains("La respuesta OCSP no es válida.", pdf.strOCSP(url & "ocsp", url & "ca.pem", ca)))
        ConOcsp(ca, claves, CertificateStatus.Good, False, Sub(url) Assert.Contains("La respuesta OCSP no es válida.", pdf.strOCSP(url & "ocsp", url & "ca.pem", ca)))
    End Sub

    <Fact>
    Public Sub UnaFirmaRevocadaAntesDeFirmarSeDaPorRevocada()
        Dim ca As X509Certificate = Nothing
        Dim claves As AsymmetricCipherKeyPair = Entidad(ca)
        Dim firmado As String = PdfFirmado()
        ' Revoked a day ago, which is before the signature the PDF got a moment earlier.
        Dim revocado As New RevokedStatus(DateTime.Now.AddDays(-1), CrlReason.KeyCompromise)
        ConOcsp(ca, claves, revocado, True,
                Sub(url)
                    ' Checked at signing time, and afterwards on the signed document.
                    Assert.Contains("El documento ha sido firmado con una firma REVOCADA", pdf.strOCSP(url & "ocsp", url & "ca.pem", ca))
                    ' This overload reads the certificate from the Signature1 field of the signed
                    ' PDF instead of taking it as an argument.
                    Assert.Contains("El documento ha sido firmado con una firma REVOCADA", pdf.strOCSP(firmado, "Signature1", url & "ocsp", url & "ca.pem"))
                End Sub)
    End Sub

    <Fact>
    Public Sub UnaCrlIlegibleQuedaAnotadaYUnaQueNoListaElCertificadoNo()
        Dim ca As X509Certificate = Nothing
        Dim claves As AsymmetricCipherKeyPair = Entidad(ca)
        Dim firmado As String = PdfFirmado()
        Dim observaciones As String = ""
        ' Every path gets text that is not a CRL. strCRL must note the failure in observaciones,
        ' which it fills by reference, instead of throwing.
        ConServidor(Function(ruta, cuerpo) Text.Encoding.ASCII.GetBytes("no es una CRL"),
                    Sub(url) pdf.strCRL(firmado, "Signature1", url & "crl", observaciones))
        Assert.StartsWith("No se ha podido leer la CRL", observaciones)

        ' An empty CRL from the test authority lists no certificate, so the check passes and
        ' nothing is noted.
        Dim lista As New X509V2CrlGenerator()
        lista.SetIssuerDN(ca.SubjectDN)
        lista.SetThisUpdate(DateTime.UtcNow)
        lista.SetNextUpdate(DateTime.UtcNow.AddDays(1))
        Dim crl As Byte() = lista.Generate(New Asn1SignatureFactory("SHA256WITHRSA", claves.Private)).GetEncoded()
        ' Reset so the second check sees only what this call adds.
        observaciones = ""
        ConServidor(Function(ruta, cuerpo) crl, Sub(url) pdf.strCRL(firmado, "Signature1", url & "crl", observaciones))
        Assert.Equal("", observaciones)
    End Sub

End Class
