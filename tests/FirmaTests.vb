Imports System.IO
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports iTextSharp.text.pdf
Imports Xunit

''' <summary>
''' Every PDF here comes from PdfDePrueba in its own temporary folder. Each signature is expected to
''' carry the first certificate of the current user's store, as MacTspTests.Certificado returns it.
''' </summary>
Public Class FirmaTests

    ''' <summary>
    ''' Owner password given to Securizar. The tests open the protected result with it, and any
    ''' other password must be refused with BadPasswordException.
    ''' </summary>
    Private Const ClavePropietario As String = "firmante@colegio.example"

    ' Securizar and FirmarInvisible as ZENLARO.Firmar joins them.
    Private Shared Sub Firmar(ByVal origen As String, ByVal destino As String)
        Dim pdf As New Global.ZENLARO.clsPrinoniaPDF
        ' Securizar writes the protected copy to destino.SELLADO, and FirmarInvisible signs that
        ' copy into destino. The signature is made last and covers the protected file the test
        ' reads back.
        pdf.Securizar(origen, destino & ".SELLADO", ClavePropietario, False)
        pdf.FirmarInvisible(destino & ".SELLADO", destino, "Colegio Profesional de Ejemplo", False)
        Global.ZENLARO.macFunciones.bolLimpia()
        ' Removing the intermediate file leaves only destino. If Securizar throws, this line is
        ' never reached.
        File.Delete(destino & ".SELLADO")
        ' Collecting and waiting for finalizers lets any stream left unclosed by the calls above
        ' be finalized, which releases its file handle.
        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub

    ' A one-page PDF 1.7 in a fresh folder.
    Friend Shared Function PdfDePrueba(ByRef carpeta As String) As String
        ' A new GUID-named folder keeps tests from sharing files. ByRef hands the folder back so
        ' callers can put their outputs beside origen.
        carpeta = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString)).FullName
        Dim origen As String = Path.Combine(carpeta, "origen.pdf")
        Dim documento As New iTextSharp.text.Document()
        ' Version 1.7 fixes the header as %PDF-1.7, the 8 bytes that
        ' TextoEnPdfConservaLaVersionDelOrigen compares.
        PdfWriter.GetInstance(documento, New FileStream(origen, FileMode.Create)).PdfVersion = PdfWriter.VERSION_1_7
        documento.Open()
        documento.Add(New iTextSharp.text.Paragraph("Documento de prueba"))
        documento.Close()
        Return origen
    End Function

    <Fact>
    Public Sub FirmarAseguraElPdfYLoFirmaConElCertificadoDelAlmacen()
        Dim carpeta As String = Nothing
        Dim origen As String = PdfDePrueba(carpeta)

        Firmar(origen, Path.Combine(carpeta, "destino.pdf"))

        Assert.False(File.Exists(Path.Combine(carpeta, "destino.pdf.SELLADO")))
        Dim certificado As X509Certificate2 = MacTspTests.Certificado()
        Using lector As New PdfReader(Path.Combine(carpeta, "destino.pdf"), Encoding.ASCII.GetBytes(ClavePropietario))
            Assert.True(lector.IsEncrypted())
            Assert.Equal(-1052, lector.Permissions)
            ' Single fails unless the signed file has exactly one signature field.
            Dim nombre As String = lector.AcroFields.GetSignatureNames().Single()
            Dim firma As PdfPKCS7 = lector.AcroFields.VerifySignature(nombre)
            Assert.True(firma.Verify())
            ' Comparing the raw encodings shows the signature was made with the store's first
            ' certificate.
            Assert.Equal(certificado.RawData, firma.SigningCertificate.GetEncoded())
            Assert.Equal("Colegio Profesional de Ejemplo", firma.Reason)
        End Using
        Assert.Throws(Of BadPasswordException)(Sub() Call New PdfReader(Path.Combine(carpeta, "destino.pdf"), Encoding.ASCII.GetBytes("otra")).Close())
    End Sub

    <Fact>
    Public Sub LasOtrasVariantesInvisiblesTambienFirmanElPdf()
        Dim carpeta As String = Nothing
        Dim origen As String = PdfDePrueba(carpeta)
        Dim pdf As New Global.ZENLARO.clsPrinoniaPDF
        ' Both variants sign origen directly, without Securizar, so their outputs open with no
        ' password.
        pdf.FirmarInvisibleAlbert(origen, Path.Combine(carpeta, "albert.pdf"), "Prueba", False)
        pdf.FirmarInvisibleAntDeAlbert(origen, Path.Combine(carpeta, "anterior.pdf"), "Prueba", False)
        For Each firmado As String In {"albert.pdf", "anterior.pdf"}
            Using lector As New PdfReader(Path.Combine(carpeta, firmado))
                Assert.True(lector.AcroFields.VerifySignature(lector.AcroFields.GetSignatureNames().Single()).Verify())
            End Using
        Next
    End Sub

    <Fact>
    Public Sub GetCertificateSinClienteDevuelveElCertificadoElegido()
        ' GetCertificate(False) must pick the same certificate the store lists first.
        Assert.Equal(MacTspTests.Certificado().Thumbprint, Global.ZENLARO.clsPrinoniaPDF.GetCertificate(False).Thumbprint)
    End Sub

    <Fact>
    Public Sub CodPuntosSinTamanoDejaElCodigoASuTamano()
        Dim carpeta As String = Nothing
        Dim origen As String = PdfDePrueba(carpeta)
        Dim codigo As iTextSharp.text.Image = New Global.ZENLARO.clsPrinoniaPDF().codPuntos(origen, "Código de prueba", Path.Combine(carpeta, "codigo.pdf"))
        ' With no size given, the image keeps the code's own size, which must be non-zero.
        Assert.True(codigo.ScaledWidth > 0 AndAlso codigo.ScaledHeight > 0)
    End Sub

    <Fact>
    Public Sub TextoEnPdfConservaLaVersionDelOrigen()
        Dim carpeta As String = Nothing
        Dim origen As String = PdfDePrueba(carpeta)
        Dim destino As String = Path.Combine(carpeta, "texto.pdf")
        ' Nothing is the success result. The first 8 bytes of the output, %PDF-1.7, must match
        ' those of origen.
        Assert.Null(New Global.ZENLARO.clsPrinoniaPDF().strTextoEnPDF("Texto", origen, destino, 8, "Helvetica", 0, "1"))
        Assert.Equal(File.ReadAllBytes(origen).Take(8), File.ReadAllBytes(destino).Take(8))
    End Sub

    <Fact>
    Public Sub SinOrigenFallaYNoDejaFicheroSellado()
        Dim destino As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString & ".pdf")
        ' An empty source path must make Firmar fail with IOException and leave no .SELLADO file
        ' behind.
        Assert.Throws(Of IOException)(Sub() Firmar("", destino))
        Assert.False(File.Exists(destino & ".SELLADO"))
    End Sub

End Class
