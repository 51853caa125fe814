Imports System.Diagnostics
Imports System.Net
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports Org.BouncyCastle.Cms
Imports Org.BouncyCastle.Tsp
Imports Xunit
Imports macTSP = ZENLARO.macTimeStamp.macTimeStamp.macTSP

''' <summary>
''' Each test runs TsaStub.exe under mono as a separate process and calls macTSP against it over
''' loopback HTTP.
''' </summary>
Public Class MacTspTests

    ' A URL on a free loopback port, ending in ruta.
    Friend Shared Function UrlLibre(ByVal ruta As String) As String
        ' Port 0 asks the system for a free port. The listener is stopped before returning so the
        ' TSA process can bind that port.
        Dim libre As New TcpListener(IPAddress.Loopback, 0)
        libre.Start()
        UrlLibre = "http://127.0.0.1:" & CType(libre.LocalEndpoint, IPEndPoint).Port & ruta
        libre.Stop()
    End Function

    ' Starts the TSA stub on a free loopback port and hands its URL to the test.
    Private Shared Sub ConTsa(ByVal prueba As Action(Of String), ParamArray credenciales As String())
        Dim url As String = UrlLibre("/tsa/")
        ' The stub takes credentials only when both are given. With none, the command ends in a
        ' space and the stub asks for no authentication.
        Dim inicio As New ProcessStartInfo("mono", """" & IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TsaStub.exe") & """ " & url & " " & String.Join(" ", credenciales))
        inicio.UseShellExecute = False
        inicio.RedirectStandardOutput = True
        Using tsa As Process = Process.Start(inicio)
            Try
                ' The stub prints its listening line only after HttpListener.Start, so reading
                ' that line makes the test wait until requests can be served.
                tsa.StandardOutput.ReadLine()
                prueba(url)
            Finally
                ' The stub loops forever, so it is killed even when the test fails.
                tsa.Kill()
            End Try
        End Using
    End Sub

    ' The signing certificate that tests/run.sh puts in the current user's "My" store.
    Friend Shared Function Certificado() As X509Certificate2
        Dim almacen As New X509Store(StoreName.My, StoreLocation.CurrentUser)
        almacen.Open(OpenFlags.ReadOnly)
        ' Certificates(0) throws when the store is empty, and the signing tests all depend on this
        ' one certificate.
        Return almacen.Certificates(0)
    End Function

    <Fact>
    Public Sub GetTimestampTokenDevuelveUnSelloDeLaHuellaDada()
        ConTsa(Sub(url)
                   ' A SHA-1 digest is sent as the imprint. The token must return it unchanged and
                   ' validate against the single certificate the stub embeds.
                   Dim huella As Byte() = SHA1.Create().ComputeHash(New Byte() {1, 2, 3})
                   Dim sello As New TimeStampToken(New CmsSignedData(macTSP.GetTimestampToken(url, "", "", huella, "")))
                   Assert.Equal(huella, sello.TimeStampInfo.GetMessageImprintDigest())
                   sello.Validate(sello.GetCertificates().EnumerateMatches(Nothing).Single())
               End Sub)
    End Sub

    <Fact>
    Public Sub SignMsgFirmaElMensajeYSellaElValorDeLaFirma()
        ConTsa(Sub(url)
                   Dim mensaje As Byte() = Text.Encoding.UTF8.GetBytes("mensaje de prueba")
                   Dim firmanteCert As X509Certificate2 = Certificado()
                   Dim cms As New CmsSignedData(macTSP.SignMsg(mensaje, firmanteCert, False, url, "", "", ""))
                   Dim contenido As New IO.MemoryStream()
                   ' The signed content is carried inside the CMS, so it can be written back out
                   ' and compared with the message.
                   cms.SignedContent.Write(contenido)
                   Assert.Equal(mensaje, contenido.ToArray())
                   Dim firmante As SignerInformation = cms.GetSignerInfos().GetSigners().Single()
                   Assert.True(firmante.Verify(New Org.BouncyCastle.X509.X509CertificateParser().ReadCertificate(firmanteCert.RawData)))
                   ' 1.2.840.113549.1.9.16.2.14 is the signature time-stamp token attribute. Its
                   ' token must stamp the SHA-1 of the signature value, not of the message.
                   Dim atributo = firmante.UnsignedAttributes(New Org.BouncyCastle.Asn1.DerObjectIdentifier("1.2.840.113549.1.9.16.2.14"))
                   Dim sello As New TimeStampToken(New CmsSignedData(atributo.AttrValues(0).GetEncoded()))
                   Assert.Equal(SHA1.Create().ComputeHash(firmante.GetSignature()), sello.TimeStampInfo.GetMessageImprintDigest())
               End Sub)
    End Sub

    <Fact>
    Public Sub LaTsaConCuentaAceptaSusCredencialesYRechazaOtras()
        ConTsa(Sub(url)
                   Dim huella As Byte() = SHA1.Create().ComputeHash(New Byte() {4, 5, 6})
                   Assert.NotNull(macTSP.GetTimestampToken(url, "juan", "secreto", huella, ""))
                   ' A wrong password makes the stub answer 401, which reaches the caller as a
                   ' WebException carrying that response.
                   Dim rechazo As WebException = Assert.Throws(Of WebException)(Function() macTSP.GetTimestampToken(url, "juan", "otra", huella, ""))
                   Assert.Equal(HttpStatusCode.Unauthorized, CType(rechazo.Response, HttpWebResponse).StatusCode)
               End Sub, "juan", "secreto")
    End Sub

End Class
