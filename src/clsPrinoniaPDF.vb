Imports System.security
Imports System.security.cryptography
Imports iTextSharp.text.pdf
Imports System
Imports System.Data
Imports System.Text.ASCIIEncoding
Imports System.IO
Imports System.Text
Imports System.Xml.XPath
Imports System.Xml.Xsl
Imports iTextSharp.text
Imports System.Drawing.Imaging
Imports Org.BouncyCastle.X509
Imports Org.BouncyCastle.Pkcs
Imports Org.BouncyCastle.Crypto
Imports System.Collections


''' <summary>
''' Groups the program's PDF work around iTextSharp and BouncyCastle. It reads page geometry and
''' stamps templates, page numbers and PDF417 barcodes onto pages. It signs with a PKCS#12 file or
''' with a certificate from the Windows store, checks a signer's certificate against a CRL or an
''' OCSP responder, and builds small stamp PDFs from an image and text. strDamePosicion is the
''' shared placement routine: SellarPagina, the first Firmar and codPuntos all turn a 1 to 9 grid
''' code into page coordinates through it. The class has no fields, so each method works only on its
''' arguments and the files they name.
''' </summary>
Friend Class clsPrinoniaPDF
    ''' <summary>
    ''' Returns a date and writes a Spanish remark into strObservaciones. The date is the revocation
    ''' date when the signer's serial number is listed in the CRL at strHttpCRL. It is replaced by
    ''' the certificate's expiry date when the certificate has expired by now. When neither applies,
    ''' the result stays the default Date and strObservaciones keeps the value the caller passed in.
    ''' </summary>
    Function strCRL(ByVal strFichero As String, ByVal strCampoFirma As String, strHttpCRL As String, ByRef strObservaciones As String) As Date
        Dim reader As New PdfReader(strFichero)


        ' Saco el Nombre del Certificado con que he firmado.
        Dim pk As PdfPKCS7
        ' VerifySignature parses the signature stored in the field named strCampoFirma, so the
        ' name has to match one of the document's signature fields.
        pk = reader.AcroFields.VerifySignature(strCampoFirma)

        ' Saco el certificado del firmante.
        Dim certificado As Org.BouncyCastle.X509.X509Certificate
        ' The last entry of the certificate array is taken as the signer's certificate, and its
        ' serial number is the one looked up in the CRL.
        certificado = pk.Certificates(pk.Certificates.Length - 1)

        ' Saco la CRL
        Dim crlLista As Org.BouncyCastle.X509.X509CrlParser
        Dim crlDocumento As Org.BouncyCastle.X509.X509Crl
        Dim respuesta As System.Net.HttpWebResponse
        Dim lista As IList(Of Org.BouncyCastle.X509.X509Crl)
        crlLista = New Org.BouncyCastle.X509.X509CrlParser

        ' The CRL is fetched before the Try, so an unreachable address or an HTTP error is raised
        ' out of this function without any remark being written.
        respuesta = DirectCast(System.Net.WebRequest.Create(strHttpCRL).GetResponse, System.Net.HttpWebResponse)
        Try
            ' ReadCrls can return several CRLs from the stream, but only the first is consulted.
            ' An empty list throws on the index and is reported as an unread CRL, because
            ' crlDocumento is still Nothing at that point.
            lista = crlLista.ReadCrls(respuesta.GetResponseStream)
            crlDocumento = lista(0)

            ' The lookup uses the serial number alone, and the revocation date found becomes the
            ' function result before it is compared with the signing date.
            strCRL = crlDocumento.GetRevokedCertificate(certificado.SerialNumber).RevocationDate
            ' The default Date value (year 1, midnight) means no revocation date was found, so a
            ' remark is written only for a real date.
            If Not strCRL = CDate("01/01/0001 0:00:00") Then
                ' A signature made before the revocation instant was still valid when it was made
                ' and gets the milder message; one made at or after that instant gets the REVOCADA
                ' message.
                If (pk.SignDate < strCRL) Then
                    strObservaciones = "La firma ha sido revocada, pero el documento se firmo cuando aun era válida."
                Else
                    strObservaciones = "El documento ha sido firmado con una firma REVOCADA."
                End If
            End If

        Catch ex As Exception
            ' A certificate missing from the CRL also lands here; only an unread CRL is remarked.
            If IsNothing(crlDocumento) Then strObservaciones = "No se ha podido leer la CRL: " & ex.Message
        End Try
        ' The response is closed only after its stream has been parsed, whether parsing succeeded
        ' or failed.
        respuesta.Close()

        Try
            ' The expiry check runs after the CRL check and overwrites both the remark and the
            ' result. An expired certificate therefore reports its expiry date even when it was
            ' also found revoked.
            If Now() > certificado.NotAfter Then
                ' CERTIFICADO CADUCADO.
                If (pk.SignDate > certificado.NotAfter) Then
                    ' Signing after NotAfter means the certificate had already expired when it was
                    ' used.
                    strObservaciones = "El documento ha sido firmado con una firma CADUCADA."
                Else
                    strObservaciones = "La firma ha caducado, pero el documento se firmo cuando aun era válida."
                End If
                ' The result becomes the expiry date in both expiry branches.
                strCRL = certificado.NotAfter
            End If
        Catch ex As Exception

        End Try

    End Function


    ' Devuelve una tabla con el número de páginas que contiene un documento PDF.
    Function tblPaginasPDF(ByVal strFichero As String) As DataTable
        ' The file is opened once and every page is read from this same reader.
        Dim reader As New PdfReader(strFichero)

        ' Columns are added by name only, which makes them String columns, so the numeric sizes
        ' below are stored in text form.
        Dim tblPaginas As New DataTable("Paginas")
        tblPaginas.Columns.Add("Número")
        tblPaginas.Columns.Add("Ancho")
        tblPaginas.Columns.Add("Alto")
        tblPaginas.Columns.Add("GradosRotado")
        tblPaginas.Columns.Add("AltoRecortado")
        tblPaginas.Columns.Add("AnchoRecortado")
        ' iTextSharp numbers pages from 1, so the loop runs from 1 to NumberOfPages and an empty
        ' document yields an empty table.
        Dim intPaginas As Integer = reader.NumberOfPages
        Dim oFila As DataRow

        For i As Integer = 1 To intPaginas
            oFila = tblPaginas.NewRow
            oFila("Número") = i
            ' GetPageSize gives the unrotated page box and the rotation has its own column, so
            ' Ancho and Alto are not swapped for a page rotated 90 degrees.
            oFila("Ancho") = reader.GetPageSize(i).Width
            oFila("Alto") = reader.GetPageSize(i).Height
            oFila("GradosRotado") = reader.GetPageRotation(i)
            ' The crop box can be smaller than the page box; these two columns hold its size,
            ' which is the area a viewer shows.
            oFila("AltoRecortado") = reader.GetCropBox(i).Height
            oFila("AnchoRecortado") = reader.GetCropBox(i).Width
            tblPaginas.Rows.Add(oFila)
            ' DoEvents lets the Windows Forms message loop run between pages, so a long document
            ' does not freeze the interface.
            System.Windows.Forms.Application.DoEvents()
        Next

        ' AcceptChanges marks every added row as unchanged, so the caller receives the table with
        ' no pending additions.
        tblPaginas.AcceptChanges()

        tblPaginasPDF = tblPaginas
        ' The reader is closed once all page data has been copied into rows.
        reader.Close()
        reader = Nothing
        tblPaginas.Dispose()
        GC.Collect()
    End Function

    ' Actua sobre las páginas de un documento pdf sellándolas
    Function SellarPagina(ByVal strFichero As String, ByVal intPaginas() As String, ByVal strDocumentoDestino As String,
                   Optional ByVal strClaveSAVE As String = "", _
                    Optional ByVal lngMargenSuperior As Long = 0, Optional ByVal lngMargenInferior As Long = 0, Optional ByVal lngMargenIzquierod As Long = 0, Optional ByVal lngMargenDerecho As Long = 0, _
                              Optional ByVal bolAceptaProteccion As Boolean = False, _
                              Optional ByVal lngNumPaginaInicial As Long = -1, Optional lngApartirPagina As Long = -1, _
                              Optional ByVal strTexto As String = "Página PI# de PF#", _
                              Optional ByVal intTamLetra As Integer = 8, Optional intPosicionPag As Integer = 9) As String
        ' Stamps one-page PDFs onto selected pages and can then add numbering fields. Each
        ' intPaginas entry has the form "page|position|stampFile": "3|9|sello.pdf" puts the first
        ' page of sello.pdf in the bottom-right corner of page 3, while a position with slashes
        ' such as "/100/50" gives the coordinates directly. The result collects one line per
        ' failed entry, or a single "ERROR : " text when the whole operation fails, and stays
        ' Nothing when everything succeeds.
        Dim reader As PdfReader
        Dim stamper As PdfStamper
        Dim sFirmas As Object
        Dim encoding As System.Text.ASCIIEncoding

        Dim x As Single
        Dim y As Single
        Dim i As Long
        Dim j As Long
        Dim sello As iTextSharp.text.pdf.PdfImportedPage
        Dim selloReader As PdfReader
        Dim strSello As String
        Dim strPos As String

        Dim recCropBox As iTextSharp.text.Rectangle
        Dim recTamaño As iTextSharp.text.Rectangle

        Try
            encoding = New ASCIIEncoding
            reader = New PdfReader(strFichero)

            If Not bolAceptaProteccion Then
                ' When protection handling is not requested, a document that already carries
                ' signatures switches it on anyway, so signed files are always written in append
                ' mode.
                sFirmas = reader.AcroFields.GetSignatureNames()

                ' sFirmas is typed Object, so Count is resolved at run time on the list that
                ' GetSignatureNames returns.
                If sFirmas.Count > 0 Then
                    bolAceptaProteccion = True
                End If
            End If

            If bolAceptaProteccion Then
                ' The fourth argument is the append flag. The stamps are added as an incremental
                ' update after the original bytes, which keeps existing signatures intact.
                stamper = New PdfStamper(reader, _
                                New FileStream(strDocumentoDestino, _
                                FileMode.Create), reader.PdfVersion, bolAceptaProteccion)
            Else
                stamper = New PdfStamper(reader, _
                    New FileStream(strDocumentoDestino, _
                    FileMode.Create))
            End If

            reader.Close()

            ' Encryption is applied only in the non-append branch, so a signed file, or one
            ' processed with bolAceptaProteccion, is not encrypted here. The password is passed as
            ' the owner password through ASCII encoding, which turns any non-ASCII character into
            ' '?'.
            If strClaveSAVE <> "" And Not bolAceptaProteccion Then
                stamper.SetEncryption(Nothing, encoding.GetBytes(strClaveSAVE), -1052, True)
            End If

            ' FILA NUMERO DE PAGINA.
            For i = 0 To intPaginas.Length - 1
                Try

                    ' Entries that are Nothing are skipped without a message.
                    If Not IsNothing(intPaginas.GetValue(i)) Then
                        ' The entry is split three times. An entry with fewer than three "|" parts
                        ' throws IndexOutOfRangeException, which the per-entry Catch turns into a
                        ' message before moving on to the next entry.
                        j = CLng(intPaginas.GetValue(i).split("|")(0))
                        strSello = intPaginas.GetValue(i).split("|")(1)
                        strPos = intPaginas.GetValue(i).split("|")(2)
                        ' Page numbers above the document's page count are skipped without a
                        ' message.
                        If j <= reader.NumberOfPages Then
                            selloReader = New PdfReader(strPos)
                            ' Only page 1 of the stamp file is imported, as a template that can be
                            ' drawn at any position.
                            sello = stamper.Writer.GetImportedPage(selloReader, 1)
                            recCropBox = reader.GetCropBox(j)
                            recTamaño = reader.GetPageSize(j)

                            'coor.
                            If InStr(strSello, "/") > 0 Then
                                ' With "/100/50" the split yields "", "100" and "50", so x = 100
                                ' and y = -50. CDec parses with the current culture's decimal
                                ' separator.
                                x = System.Convert.ToSingle(CDec(strSello.Split("/").GetValue(1)))
                                y = System.Convert.ToSingle(Decimal.Negate(CDec(strSello.Split("/").GetValue(2))))
                            Else
                                ' The grid position text is converted to the Integer parameter, so
                                ' a non-numeric value throws into the Catch. x and y are Single
                                ' but the parameters are ByRef Long, so Visual Basic copies them
                                ' in and back with conversion and the coordinates return rounded
                                ' to whole points. The stamp's own page size is passed so that
                                ' right and top placements can subtract its width and height.
                                Call strDamePosicion(x, y, j, strSello, reader, selloReader.GetPageSize(1), lngMargenIzquierod, lngMargenDerecho, lngMargenSuperior, lngMargenInferior)
                            End If

                            ' AÑADIR EL SELLO A LA PÁGINA.
                            stamper.GetOverContent(CInt(j)).AddTemplate(sello, x, y)
                            ' The template was drawn just above on the over content, the layer
                            ' painted after the page's own content, so the stamp appears on top of
                            ' the page.
                            stamper.GetOverContent(CInt(j)).FillStroke()

                            ' Each stamp file gets its own reader, which is closed after its
                            ' template has been placed.
                            selloReader.Close()
                        End If
                    End If
                Catch ex As Exception
                    ' Concatenating onto the result while it is still Nothing turns it into text.
                    ' The first failure starts the string and later failures are appended line by
                    ' line.
                    SellarPagina = SellarPagina & "Se sello pero falló : " & ex.Message & vbNewLine
                End Try
                System.Windows.Forms.Application.DoEvents()
            Next

            ' From here on, j is the printed page number, starting at lngNumPaginaInicial, while i
            ' walks the physical pages.
            j = lngNumPaginaInicial
            ' Both values must be positive; their default of -1 leaves the document without
            ' numbering.
            If lngNumPaginaInicial > 0 And lngApartirPagina > 0 Then
                ' FILA NUMERO DE PAGINA.
                For i = lngApartirPagina To reader.NumberOfPages
                    x = 0
                    y = 0

                    ' The field width is estimated as half the font size per character. The
                    ' default text "Página PI# de PF#" has 17 characters, so at size 8 the box
                    ' runs from x 1 to x 68: 67 points wide with zero height. With the default
                    ' position 9, an unrotated A4 crop box (595 by 842) and zero margins, the
                    ' helper gives X = 595 - 67 = 528 and Y = 0.
                    Call strDamePosicion(x, y, i, intPosicionPag, reader, New iTextSharp.text.Rectangle(1, 1, intTamLetra / 2 * Len(strTexto), 1), lngMargenIzquierod, lngMargenDerecho, lngMargenSuperior, lngMargenInferior)
                    strSello = strTexto.Replace("PI#", j)
                    ' Each field is named "macNumPag" plus its printed number, so every numbered
                    ' page holds its own field. The box is twice the font size tall, which is 16
                    ' points at size 8.
                    Dim cajatextoIzq As New TextField(stamper.Writer, _
                                            New iTextSharp.text.Rectangle(x, y, x + intTamLetra / 2 * Len(strTexto), y + intTamLetra * 2), _
                                                "macNumPag" & j)
                    ' PF# becomes the number of pages from lngApartirPagina to the end. A 10-page
                    ' document numbered from page 3 gives 10 - 2 = 8, so with lngNumPaginaInicial
                    ' 1 the pages read "Página 1 de 8" up to "Página 8 de 8".
                    strSello = strSello.Replace("PF#", reader.NumberOfPages - (lngApartirPagina - 1))
                    cajatextoIzq.Text = strSello
                    cajatextoIzq.FontSize = intTamLetra
                    cajatextoIzq.TextColor = iTextSharp.text.BaseColor.BLUE
                    cajatextoIzq.Options = PdfFormField.Q_CENTER
                    ' The text alignment follows the grid column of the position: 1, 4 and 7 align
                    ' left; 2, 5 and 8 centre; 3, 6 and 9 align right.
                    Select Case intPosicionPag
                        Case 1, 4, 7
                            cajatextoIzq.Alignment = PdfFormField.Q_LEFT
                        Case 2, 5, 8
                            cajatextoIzq.Alignment = PdfFormField.Q_CENTER
                        Case 3, 6, 9
                            cajatextoIzq.Alignment = PdfFormField.Q_RIGHT
                    End Select

                    ' Giving the field the page's rotation keeps its text upright as the page is
                    ' displayed.
                    cajatextoIzq.Rotation = reader.GetPageRotation(i)
                    ' The number is added as a form-field annotation on page i, not drawn into the
                    ' page content.
                    stamper.AddAnnotation(cajatextoIzq.GetTextField, i)
                    j += 1
                Next
            End If

            ' Closing the stamper writes the output file and closes its FileStream.
            stamper.Close()

            'CERRAR ARCHIVOS.
            System.GC.SuppressFinalize(reader)
            System.GC.SuppressFinalize(stamper)
            intPaginas = Nothing
            reader = Nothing
            stamper = Nothing

            GC.Collect()
        Catch ex As Exception
            ' An error outside the per-entry handler replaces any messages collected so far with a
            ' single "ERROR : " line.
            SellarPagina = "ERROR : " & ex.Message
        End Try
    End Function


#Region "CreaPNGRegistro"
    ' Ahora esto es para generar automáticamente el sello de registro pero cambiaremos la llamada.

    Function bolPDFaPNG(ByVal strFicheroPDF As String, ByVal strRutaDestino As String, ByVal strCampoOrigen As String) As Boolean

        Dim reader As PdfReader

        'Figura del PosFirma
        Dim FiguraPosFirmaBytes As Byte()

        reader = New PdfReader(strFicheroPDF)


        ' Se obtiene la primera página del documento PDF
        FiguraPosFirmaBytes = reader.GetPageContent(1)

        For Idx As Integer = 0 To (reader.AcroFields.Fields.Count - 1)
        Next

    End Function
#End Region

    ''' <summary>
    ''' Turns a grid code into the lower-left corner for a box the size of recRectangulo. Codes 1, 4
    ''' and 7 place it left, 2, 5 and 8 centred, and 3, 6 and 9 right; codes 1 to 3 place it at the
    ''' top, 4 to 6 in the middle and 7 to 9 at the bottom. Coordinates are in unrotated page space,
    ''' so for pages rotated 90 or 270 degrees the visual width comes from the crop box's height and
    ''' its bottom and top edges. Codes outside 1 to 9 leave lngX and lngY as the caller set them.
    ''' </summary>
    Private Function strDamePosicion(ByRef lngX As Long, ByRef lngY As Long, ByVal lngPagina As Long, ByVal intPosicion As Integer, ByVal rdDocOriginal As PdfReader, ByVal recRectangulo As iTextSharp.text.Rectangle, _
                          ByVal lngMargenIzquierod As Long, ByVal lngMargenDerecho As Long, ByVal lngMargenSuperior As Long, ByVal lngMargenInferior As Long) As String
        Dim recCropBox As iTextSharp.text.Rectangle
        Dim recTamaño As iTextSharp.text.Rectangle
        Dim intRot As Integer

        Try

            recCropBox = rdDocOriginal.GetCropBox(lngPagina)
            recTamaño = rdDocOriginal.GetPageSize(lngPagina)

            Select Case intPosicion
                Case 1, 4, 7
                    intRot = rdDocOriginal.GetPageRotation(lngPagina)
                    If intRot = 90 Then
                        ' On a page rotated 90 degrees the visual left edge lies along the crop
                        ' box bottom, so the left margin is added to Bottom.
                        lngX = CSng(recCropBox.Bottom + lngMargenIzquierod)
                    ElseIf intRot = 270 Then
                        ' At 270 degrees the offset is the page box height minus the crop box top.
                        ' When the crop box equals the page box this term is 0, so X equals the
                        ' left margin.
                        lngX = CSng(recTamaño.Height - recCropBox.Top + lngMargenIzquierod)
                    ElseIf intRot = 180 Then
                        ' At 180 degrees the margin is used directly, without the crop box offset.
                        lngX = lngMargenIzquierod
                    Else
                        ' Unrotated case: an A4 crop box (0, 0, 595, 842) with a 15-point margin
                        ' gives X = 15. The Single result is stored into a Long, so any fraction
                        ' is rounded.
                        lngX = CSng(recCropBox.Left + lngMargenIzquierod)
                    End If
                Case 2, 5, 8
                    intRot = rdDocOriginal.GetPageRotation(lngPagina)
                    If intRot = 90 Then
                        lngX = CSng(recCropBox.Bottom + (recCropBox.Height / 2) - (recRectangulo.Width / 2))
                    ElseIf intRot = 270 Then
                        lngX = CSng(recTamaño.Height - recCropBox.Top + (recCropBox.Height / 2) - (recRectangulo.Width / 2))
                    ElseIf intRot = 180 Then
                        lngX = CSng((recCropBox.Width / 2) - (recRectangulo.Width / 2))
                    Else
                        ' Centred and unrotated: with the A4 box and a 100-point-wide stamp, 0 +
                        ' 297.5 - 50 = 247.5. This rounds to 248 when converted to Long, because
                        ' ties go to the even integer.
                        lngX = CSng(recCropBox.Left + (recCropBox.Width / 2) - (recRectangulo.Width / 2))
                    End If
                Case 3, 6, 9
                    intRot = rdDocOriginal.GetPageRotation(lngPagina)
                    If intRot = 90 Then
                        lngX = CSng(recCropBox.Bottom + recCropBox.Height - recRectangulo.Width - lngMargenDerecho)
                    ElseIf intRot = 270 Then
                        lngX = CSng(recTamaño.Height - recCropBox.Top + recCropBox.Height - recRectangulo.Width - lngMargenDerecho)
                    ElseIf intRot = 180 Then
                        lngX = CSng(recCropBox.Width - lngMargenDerecho - recRectangulo.Width)
                    Else
                        ' Right and unrotated: 595 - 100 - 15 = 480, which puts the stamp's right
                        ' edge 15 points from the crop box's right edge.
                        lngX = CSng(recCropBox.Right - recRectangulo.Width - lngMargenDerecho)
                    End If
            End Select

            ' The Y coordinate is chosen separately, from the row of the code.
            Select Case intPosicion
                Case 1, 2, 3
                    intRot = rdDocOriginal.GetPageRotation(lngPagina)
                    If intRot = 90 Then
                        ' At 90 degrees the visual top lies on the crop box's right side, so the
                        ' distance is counted across the crop box width.
                        lngY = CSng(recTamaño.Width - recCropBox.Right + recCropBox.Width - recRectangulo.Height - lngMargenSuperior)
                    ElseIf intRot = 270 Then
                        lngY = CSng(recCropBox.Left + recCropBox.Width - recRectangulo.Height - lngMargenSuperior)
                    ElseIf intRot = 180 Then
                        lngY = CSng(recCropBox.Height - lngMargenSuperior - recRectangulo.Height)
                    Else
                        ' Top and unrotated: a 50-point-high stamp with a 15-point margin gives
                        ' 842 + 0 - 15 - 50 = 777, so the stamp's top edge sits 15 points below
                        ' the crop box top.
                        lngY = CSng(recCropBox.Height + recCropBox.Bottom - lngMargenSuperior - recRectangulo.Height)
                    End If
                Case 4, 5, 6
                    intRot = rdDocOriginal.GetPageRotation(lngPagina)
                    If intRot = 90 Then
                        lngY = CSng(recTamaño.Width - recCropBox.Right + (recCropBox.Width / 2) - (recRectangulo.Height / 2))
                    ElseIf intRot = 270 Then
                        lngY = CSng((recCropBox.Width / 2) + recCropBox.Left - (recRectangulo.Height / 2))
                    ElseIf intRot = 180 Then
                        lngY = CSng((recCropBox.Height / 2) - (recRectangulo.Height / 2))
                    Else
                        ' Middle and unrotated: 842 / 2 + 0 - 25 = 396 for the same 50-point-high
                        ' stamp.
                        lngY = CSng((recCropBox.Height / 2) + recCropBox.Bottom - (recRectangulo.Height / 2))
                    End If
                Case 7, 8, 9
                    intRot = rdDocOriginal.GetPageRotation(lngPagina)
                    If intRot = 90 Then
                        lngY = CSng(recTamaño.Width - recCropBox.Right + lngMargenInferior)
                    ElseIf intRot = 270 Then
                        lngY = CSng(recCropBox.Left + lngMargenInferior)
                    ElseIf intRot = 180 Then
                        lngY = lngMargenInferior
                    Else
                        ' Bottom and unrotated: the crop box bottom plus the lower margin, which
                        ' is 15 in the A4 example.
                        lngY = CSng(recCropBox.Bottom + lngMargenInferior)
                    End If
            End Select

        Catch ex As Exception
            ' Every call to this method in the class discards the returned text. A failure
            ' therefore shows only as coordinates left as they stood when the exception was
            ' raised.
            strDamePosicion = strDamePosicion & "Se sello pero falló : " & ex.Message & vbNewLine
        End Try
    End Function


    ' Actua sobre las páginas de un documento pdf sellándolas
    Function Firmar(ByVal strFichero As String, ByVal strFirmarPFX As String, ByVal strClaveFirmas As String,
                   ByVal strDocumentoDestino As String,
                   Optional ByVal intPagina As Integer = 1, _
                   Optional ByVal strCodPuntos As String = "",
                   Optional ByVal intPosicion As Integer = 9, _
                   Optional ByVal lngMargenIzquierod As Long = 15,
                   Optional ByVal lngMargenDerecho As Long = 15, _
                   Optional ByVal lngMargenSuperior As Long = 15, _
                   Optional ByVal lngMargenInferior As Long = 15) As String
        ' Signs strFichero into strDocumentoDestino with the first private key found in the
        ' PKCS#12 file strFirmarPFX, using fixed reason and location texts. Without strCodPuntos,
        ' the visible signature is a 50 by 50 box at the page origin. With it, a PDF417 barcode of
        ' that text becomes the appearance image, placed through strDamePosicion with 15-point
        ' margins by default. No value is assigned to the result.
        Dim filereader As PdfReader
        Dim stamper As PdfStamper
        Dim appearance As PdfSignatureAppearance
        Dim chain() As X509Certificate
        Dim pk8 As Org.BouncyCastle.Crypto.AsymmetricKeyParameter
        Dim certificate As Org.BouncyCastle.Pkcs.X509CertificateEntry

        ' A new temporary file under the Temp folder lets CreateSignature buffer the document on
        ' disk instead of in memory; it is deleted at the end.
        Dim path As String = System.Environment.GetEnvironmentVariable("Temp") & "\" & Guid.NewGuid.ToString & ".PDF"

        filereader = New PdfReader(strFichero)

        ' ControlChars.NullChar as the version keeps the source file's PDF version.
        stamper = PdfStamper.CreateSignature(filereader, New FileStream(strDocumentoDestino, FileMode.Create, FileAccess.Write), ControlChars.NullChar, path)
        Dim store As Pkcs12Store = New Pkcs12StoreBuilder().Build()
        store.Load(New System.IO.FileStream(strFirmarPFX, FileMode.Open, FileAccess.Read), strClaveFirmas.ToCharArray)
        Dim en As System.Collections.IEnumerator = store.Aliases.GetEnumerator
        Dim aux As String = ""
        Dim rect As iTextSharp.text.Rectangle = New iTextSharp.text.Rectangle(50, 50)

        filereader.Close()
        ' Aliases are scanned in store order and the first one holding a private key is used. If
        ' none does, aux is left at the last alias read, or stays empty for an empty store.
        While en.MoveNext
            aux = CType(en.Current, String)
            If store.IsKeyEntry(aux) Then
                Exit While
            End If
        End While
        pk8 = store.GetKey(aux).Key
        certificate = store.GetCertificate(aux)
        ' The chain holds only the signer's own certificate, without intermediate certificates.
        chain = New X509Certificate() {certificate.Certificate}

        appearance = stamper.SignatureAppearance

        ' SetCrypto hands iTextSharp the private key, so the library computes the signature itself
        ' when the stamper is closed.
        appearance.SetCrypto(pk8, chain, Nothing, PdfSignatureAppearance.WincerSigned)
        appearance.Reason = "Factura Electrónica"
        appearance.Location = "JalvoLin S.L."

        ' A 7-point bold font is set for layer 2, but both layer texts are set empty, so the
        ' appearance shows no description.
        appearance.Layer2Font = New iTextSharp.text.Font()
        appearance.Layer2Font.Size = 7.0F
        appearance.Layer2Font.SetStyle(iTextSharp.text.Font.BOLD)
        appearance.Layer2Text = ""
        appearance.Layer4Text = ("")
        ' Acro6Layers leaves out the extra validity-status layers from the signature appearance.
        appearance.Acro6Layers = True

        If strCodPuntos <> "" Then
            Dim barCode As New BarcodePDF417
            barCode.Options = 257
            ' The barcode is built as a single macro segment (segment 0 of 1) with file id "1".
            barCode.MacroFileId = "1"
            barCode.MacroSegmentCount = 1
            barCode.MacroSegmentId = 0
            barCode.SetText(strCodPuntos)
            Dim tmplImg As iTextSharp.text.Image = barCode.GetImage()
            Dim lngX As Long, lngY As Long

            lngX = 50
            lngY = 50

            ' This first rectangle carries only the barcode's width and height, so the helper can
            ' subtract them for right and top placements.
            rect = New iTextSharp.text.Rectangle(tmplImg.Width, tmplImg.Height)
            Call strDamePosicion(lngX, lngY, intPagina, intPosicion, filereader, rect, lngMargenIzquierod, lngMargenDerecho, lngMargenSuperior, lngMargenInferior)
            ' The final box runs from the computed corner by the image size. A 100 by 50 barcode
            ' at position 9 on A4 with 15-point margins gives (480, 15) to (580, 65).
            rect = New iTextSharp.text.Rectangle(lngX, lngY, lngX + tmplImg.Width, lngY + tmplImg.Height)
            appearance.Image = iTextSharp.text.Image.GetInstance(tmplImg)
        End If
        ' A new signature field with this fixed name is created on page intPagina at rect.
        appearance.SetVisibleSignature(rect, intPagina, "prinoniaFirmaFra")
        stamper.Close()

        ' The buffer file is removed only after Close has finished writing the signed output.
        If System.IO.File.Exists(path) Then System.IO.File.Delete(path)

    End Function

    Function codPuntos(ByVal strFichero As String, ByVal strContenido As String, ByVal strDocumentoDestino As String,
                   Optional ByVal intPosicion As Integer = 9, _
                   Optional ByVal intPagina As Integer = 1, _
                   Optional ByVal lngMargenIzquierod As Long = 15,
                   Optional ByVal lngMargenDerecho As Long = 15, _
                   Optional ByVal lngMargenSuperior As Long = 15, _
                   Optional ByVal lngMargenInferior As Long = 15, _
                   Optional ByVal sinAlto As Single = 0, Optional ByVal sinAncho As Single = 0) As iTextSharp.text.Image
        Dim filereader As PdfReader
        Dim stamper As PdfStamper
        Dim lngX As Long, lngY As Long

        filereader = New PdfReader(strFichero)
        stamper = New PdfStamper(filereader, New FileStream(strDocumentoDestino, FileMode.Create), ControlChars.NullChar, True)

        Dim barCode As New BarcodePDF417
        barCode.Options = 257
        barCode.MacroFileId = "1"
        barCode.MacroSegmentCount = 1
        barCode.MacroSegmentId = 0
        barCode.SetText(strContenido)
        filereader.Close()

        Dim tmplImg As iTextSharp.text.Image = barCode.GetImage()

        lngX = 0
        lngY = 0
        Dim rect As New iTextSharp.text.Rectangle(tmplImg.Width, tmplImg.Height)
        If sinAlto <> 0 And sinAncho <> 0 Then
            rect = New iTextSharp.text.Rectangle(sinAncho, sinAlto)
        End If
        Call strDamePosicion(lngX, lngY, intPagina, intPosicion, filereader, rect, lngMargenIzquierod, lngMargenDerecho, lngMargenSuperior, lngMargenInferior)

        tmplImg.SetAbsolutePosition(lngX, lngY)
        If sinAlto <> 0 And sinAncho <> 0 Then
            tmplImg.ScaleAbsoluteHeight(sinAlto)
            tmplImg.ScaleAbsoluteWidth(sinAncho)
        End If

        stamper.GetOverContent(intPagina).AddImage(tmplImg)
        stamper.Close()

        codPuntos = tmplImg
    End Function

    ' Actua sobre las páginas de un documento pdf sellándolas
    Function Firmar(ByVal strFichero As String, ByVal strCampo As String, _
                  ByVal strFirmarPFX As String, ByVal strClaveFirmas As String, _
                   ByVal strDocumentoDestino As String, _
                   ByVal strTextoReason As String, _
                   ByVal strTextoLocation As String, _
                   Optional ByVal strRutaImagen As String = "", Optional ByVal bolCertificar As Boolean = False, _
                   Optional ByVal bolVariasFirmas As Boolean = True, _
                   Optional ByVal bolSellotiempos As Boolean = False, _
                   Optional ByVal strTSA As String = "http://tsa.camerfirma.com:15004/TSUSoftware", _
                   Optional ByVal strCodPoliza As String = "1.3.6.1.4.1.17326.10.10.2.0", _
                   Optional ByVal strUsuarioTS As String = "", _
                   Optional ByVal strClaveTS As String = "", _
                   Optional ByVal strFicheroTemp As String = "") As String
        ' Signs the existing empty signature field strCampo with the first private key in
        ' strFirmarPFX. strTextoReason and strTextoLocation go both into the signature and into
        ' its visible text. bolVariasFirmas adds the signature as an incremental update so earlier
        ' signatures stay valid, and bolCertificar makes it a certification signature. A
        ' strFicheroTemp supplied by the caller is used as the buffer file and is deleted at the
        ' end, just like a generated one.
        Dim filereader As PdfReader
        Dim stamper As PdfStamper
        Dim appearance As PdfSignatureAppearance
        Dim chain() As X509Certificate
        Dim pk8 As Org.BouncyCastle.Crypto.AsymmetricKeyParameter
        Dim certificate As Org.BouncyCastle.Pkcs.X509CertificateEntry

        ' CREAR FICHERO TEMPORAL PARA EL FIRMADO.
        If strFicheroTemp = "" Then
            ' A GUID name keeps concurrent signings from clashing in the same temporary folder.
            strFicheroTemp = System.Environment.GetEnvironmentVariable("Temp") & "\" & Guid.NewGuid.ToString() & ".PDF"
        End If

        filereader = New PdfReader(strFichero)
        If bolVariasFirmas Then
            ' The trailing True is the append flag, which is what keeps previously applied
            ' signatures valid.
            stamper = PdfStamper.CreateSignature(filereader, New FileStream(strDocumentoDestino, FileMode.Create, FileAccess.Write), filereader.PdfVersion, strFicheroTemp, True)
        Else
            ' Without append, the file is rewritten in full, so earlier signatures in the source
            ' do not survive as an untouched revision.
            stamper = PdfStamper.CreateSignature(filereader, New FileStream(strDocumentoDestino, FileMode.Create, FileAccess.Write), filereader.PdfVersion, strFicheroTemp)
        End If

        Dim store As Pkcs12Store = New Pkcs12StoreBuilder().Build()
        store.Load(New FileStream(strFirmarPFX, FileMode.Open, FileAccess.Read), strClaveFirmas.ToCharArray())
        Dim en As System.Collections.IEnumerator = store.Aliases.GetEnumerator()
        Dim aux As String = ""

        ' This is the same alias scan as in the other Firmar: the first alias holding a private
        ' key is used.
        While en.MoveNext
            aux = CStr(en.Current)
            If store.IsKeyEntry(aux) Then
                Exit While
            End If
        End While
        pk8 = store.GetKey(aux).Key
        certificate = store.GetCertificate(aux)
        chain = New X509Certificate() {certificate.Certificate}

        appearance = stamper.SignatureAppearance()
        appearance.SetCrypto(pk8, chain, Nothing, iTextSharp.text.pdf.PdfSignatureAppearance.WincerSigned)
        appearance.Reason = strTextoReason
        appearance.Location = strTextoLocation
        If bolCertificar Then
            ' With the no-changes certification level, any later modification, another signature
            ' included, breaks this signature, so it belongs on the last signature of a document.
            appearance.CertificationLevel = PdfSignatureAppearance.CERTIFIED_NO_CHANGES_ALLOWED
        End If


        If strRutaImagen <> "" Then
            ' The image at that path becomes part of the field's appearance.
            appearance.Image = iTextSharp.text.Image.GetInstance(strRutaImagen)
        End If

        appearance.Layer2Font = New iTextSharp.text.Font()
        appearance.Layer2Font.Size = 7.0F
        appearance.Layer2Font.SetStyle(iTextSharp.text.Font.BOLD)
        ' Three leading blank lines push the reason and location down inside the field, rendered
        ' in the 7-point bold font set above.
        appearance.Layer2Text = (vbNewLine & vbNewLine & vbNewLine & strTextoReason & vbNewLine & strTextoLocation)
        appearance.Layer4Text = ("")

        'Definir Apariencia
        appearance.Acro6Layers = True

        ' This overload takes an existing field by name and creates no new box, so strCampo must
        ' already exist as an empty signature field in the source.
        appearance.SetVisibleSignature(strCampo)

        stamper.Close()
        ' The buffer file is removed only after the signed output has been closed.
        If System.IO.File.Exists(strFicheroTemp) Then System.IO.File.Delete(strFicheroTemp)
    End Function

    ''' <summary>
    ''' Loads a PKCS#12 file and picks the first alias holding a key. It then looks in the current
    ''' user's Root store for a certificate whose issuer contains a value taken from that entry's
    ''' issuer DN, and prepares a CmsSigner for it that embeds only the end certificate. No value is
    ''' assigned to the result.
    ''' </summary>
    Function strFirmarFichero(ByVal strRutaLocal As String, ByVal strFirmarPFX As String) As String
        Dim store As Pkcs12Store = New Pkcs12StoreBuilder().Build()
        store.Load(New FileStream(strFirmarPFX, FileMode.Open, FileAccess.Read), "<CLAVE_PFX>".ToCharArray)
        Dim en As System.Collections.IEnumerator = store.Aliases.GetEnumerator
        Dim aux As String = ""

        While en.MoveNext
            aux = CType(en.Current, String)
            If store.IsKeyEntry(aux) Then
                Exit While
            End If
        End While

        Dim certificate As Org.BouncyCastle.Pkcs.X509CertificateEntry

        certificate = store.GetCertificate(aux)
        ' GetValueList()(3) takes the fourth attribute value of the issuer DN, so a DN with fewer
        ' than four attributes throws here. Because the search text is not empty, GetCertificate
        ' shows no dialog.
        Dim certificado As System.Security.Cryptography.X509Certificates.X509Certificate2 = GetCertificate(True, CStr(certificate.Certificate.IssuerDN.GetValueList()(3)))

        Dim signer As New System.Security.Cryptography.Pkcs.CmsSigner(certificado)
        signer.IncludeOption = System.Security.Cryptography.X509Certificates.X509IncludeOption.EndCertOnly

    End Function

    'DADO UN ARRAY DE BYTE CREA EL DOCUMENTO ENVELOPED
    Public Shared Function SignMsg(msg() As Byte, signerCert As System.Security.Cryptography.X509Certificates.X509Certificate2, detached As Boolean) As Byte()

        ' Wraps msg in a CMS SignedData signed by signerCert and returns its DER encoding. With
        ' detached set to False the message bytes are embedded in the structure. FirmarInvisible
        ' passes the 20-byte SHA-1 digest of the PDF byte ranges, so that digest is the embedded
        ' content.
        Dim contentInfo As System.Security.Cryptography.Pkcs.ContentInfo = New System.Security.Cryptography.Pkcs.ContentInfo(msg)
        Dim signedCms As System.Security.Cryptography.Pkcs.SignedCms = New System.Security.Cryptography.Pkcs.SignedCms(contentInfo, detached)
        Dim cmsSigner As System.Security.Cryptography.Pkcs.CmsSigner = New System.Security.Cryptography.Pkcs.CmsSigner(signerCert)

        ' EndCertOnly embeds only the signer's certificate, not the rest of its chain.
        cmsSigner.IncludeOption = System.Security.Cryptography.X509Certificates.X509IncludeOption.EndCertOnly
        ' Passing False for the silent flag lets Windows prompt the user when the private key is
        ' used, for example for a smart-card PIN.
        signedCms.ComputeSignature(cmsSigner, False)

        Return signedCms.Encode
    End Function

    'Solicita el certificado digital de firma del usuario mediante cryptoapi, no es necesario instalar jce.jar de IAIK.
    'strCliente : solo si se desea seleccionar el certficado de un cliente determinado, dejarlo en blanco seleccionara el til¡mo elegido desde cryptoapi.
    Public Shared Function GetCertificate(Optional ByVal bolRoot As Boolean = True, Optional ByVal strCliente As String = "") As System.Security.Cryptography.X509Certificates.X509Certificate2
        ' Create the X509Store object
        Dim store As System.Security.Cryptography.X509Certificates.X509Store
        ' Picks a certificate from the current user's Root store, or from the personal (My) store
        ' when bolRoot is False. With an empty strCliente a single-selection dialog is shown and
        ' its choice is returned, since InStr with an empty search string returns 1; cancelling
        ' leaves an empty collection and the result is Nothing. With a search text no dialog
        ' appears, and the result is the first certificate whose Issuer contains the text, or
        ' Nothing when none does.
        If bolRoot Then
            store = New System.Security.Cryptography.X509Certificates.X509Store(System.Security.Cryptography.X509Certificates.StoreName.Root, System.Security.Cryptography.X509Certificates.StoreLocation.CurrentUser)
        Else
            store = New System.Security.Cryptography.X509Certificates.X509Store(System.Security.Cryptography.X509Certificates.StoreName.My, System.Security.Cryptography.X509Certificates.StoreLocation.CurrentUser)
        End If
        store.Open(System.Security.Cryptography.X509Certificates.OpenFlags.ReadOnly)

        ' Get the certificate collection
        Dim coleccionCertificados As System.Security.Cryptography.X509Certificates.X509Certificate2Collection
        coleccionCertificados = store.Certificates

        Dim certificado As System.Security.Cryptography.X509Certificates.X509Certificate2 = Nothing

        If strCliente = "" Then
            coleccionCertificados = System.Security.Cryptography.X509Certificates.X509Certificate2UI.SelectFromCollection(coleccionCertificados, "Certificates", "Seleccione un Certificado", System.Security.Cryptography.X509Certificates.X509SelectionFlag.SingleSelection)
        End If

        Dim numCertificados As Integer = coleccionCertificados.Count
        If (numCertificados > 0) Then
            ' The enumerator is advanced once per index so that Current stays on the same
            ' certificate as Item(indice).
            Dim enumerador As System.Security.Cryptography.X509Certificates.X509Certificate2Enumerator = coleccionCertificados.GetEnumerator
            For indice As Integer = 0 To (numCertificados - 1)
                Dim Selecionado As String = coleccionCertificados.Item(indice).Issuer
                enumerador.MoveNext()
                If InStr(Selecionado, strCliente) > 0 Then
                    certificado = enumerador.Current
                    Exit For
                End If
            Next
        End If

        ' The store is closed before returning, while the chosen certificate object remains with
        ' the caller.
        store.Close()
        GetCertificate = certificado
    End Function


    ''' <summary>
    ''' Assigns value to target and returns it. This lets the hashing loops read a block and test
    ''' its byte count in a single While condition.
    ''' </summary>
    Private Shared Function InlineAssignHelper(Of T)(ByRef target As T, value As T) As T
        target = value
        Return value
    End Function


    'Solicita el certificado digital de firma del usuario mediante cryptoapi, no es necesario instalar jce.jar de IAIK.
    'strCliente : solo si se desea seleccionar el certficado de un cliente determinado, dejarlo en blanco seleccionara el til¡mo elegido desde cryptoapi.

    Private Function getIssuerX509(certificadoX509 As Org.BouncyCastle.X509.X509Certificate, Optional bolRoot As Boolean = True) As X509Certificate
        ' Finds a certificate in a Windows store whose Issuer contains the fourth value of the
        ' given certificate's issuer DN, and converts it to a BouncyCastle certificate through its
        ' DER bytes. When nothing matches, GetCertificate returns Nothing and reading RawData
        ' throws.
        Dim certificado As Security.Cryptography.X509Certificates.X509Certificate2 = GetCertificate(bolRoot, CStr(certificadoX509.IssuerDN.GetValueList()(3)))


        ' Recoger el certificado digital en BouncyCastle.
        Dim cs As New Org.BouncyCastle.X509.X509CertificateParser
        Dim chain() As X509Certificate
        chain = New X509Certificate() {cs.ReadCertificate(certificado.RawData)}
        getIssuerX509 = chain(0)
    End Function

    'ESTA FUNCION A BASE DEL CERTIFICADO X509 DE LA FIRMA CREA LA PETICION OCSP
    Private Function generateOCSPRequest(ByRef x509Certificado As Org.BouncyCastle.X509.X509Certificate, ByRef x509CertificadoEmisor As X509Certificate) As Org.BouncyCastle.Ocsp.OcspReq
        'OBTENER EL CERTIFICADO DEL EMISOR PARA MIRAR SI ES VALIDO

        Dim certificateID As Org.BouncyCastle.Ocsp.CertificateID
        ' The certificate ID carries SHA-1 hashes of the issuer's name and public key plus the
        ' serial number; this is how a responder identifies the certificate being asked about.
        ' x509CertificadoEmisor must therefore be the certificate that actually issued
        ' x509Certificado.
        certificateID = New Org.BouncyCastle.Ocsp.CertificateID(Org.BouncyCastle.Ocsp.CertificateID.HashSha1, x509CertificadoEmisor, x509Certificado.SerialNumber)

        Dim ocspReqGenerator As Org.BouncyCastle.Ocsp.OcspReqGenerator
        ocspReqGenerator = New Org.BouncyCastle.Ocsp.OcspReqGenerator()
        ocspReqGenerator.AddRequest(certificateID)

        ' An upper bound of 15 gives a 16-byte array, which is filled from the system's
        ' cryptographic random generator.
        Dim bytesNonce(15) As Byte
        Using rng As New System.Security.Cryptography.RNGCryptoServiceProvider()
            rng.GetBytes(bytesNonce)
        End Using
        ' Sign 1 makes the number positive. ToByteArray then yields 17 bytes when the top bit of
        ' the first byte is set, and fewer than 16 when the leading bytes are zero.
        Dim numero As Org.BouncyCastle.Math.BigInteger = New Org.BouncyCastle.Math.BigInteger(1, bytesNonce)
        Dim nonce_oid As List(Of Org.BouncyCastle.Asn1.DerObjectIdentifier) = New List(Of Org.BouncyCastle.Asn1.DerObjectIdentifier)()
        'numero es el numero que se utiliza para saber si la respuesta es correcta


        nonce_oid.Add(Org.BouncyCastle.Asn1.Ocsp.OcspObjectIdentifiers.PkixOcspNonce)

        Dim value As List(Of Org.BouncyCastle.Asn1.X509.X509Extension) = New List(Of Org.BouncyCastle.Asn1.X509.X509Extension)()
        ' The nonce extension is non-critical and wraps the bytes in a DER octet string.
        ' bolRespuestaOCSPValida later requires the response to echo exactly this value.
        value.Add(New Org.BouncyCastle.Asn1.X509.X509Extension(False, New Org.BouncyCastle.Asn1.DerOctetString(numero.ToByteArray())))
        ' The OID list and the value list are paired by position, so both must stay in the same
        ' order.
        ocspReqGenerator.SetRequestExtensions(New Org.BouncyCastle.Asn1.X509.X509Extensions(nonce_oid, value))

        ' Generar la petición OCSP para verificar si es valido
        generateOCSPRequest = ocspReqGenerator.Generate()
    End Function

    'LA RESPUESTA OCSP HA DE DEVOLVER EL NONCE DE LA PETICION Y VENIR FIRMADA POR LA ENTIDAD O POR UN RESPONDEDOR QUE ELLA CERTIFICA
    Private Function bolRespuestaOCSPValida(ByVal basicOcspResp As Org.BouncyCastle.Ocsp.BasicOcspResp, ByVal ocspReq As Org.BouncyCastle.Ocsp.OcspReq, ByVal caCertificado As X509Certificate) As Boolean
        ' Accepts a response only when it echoes the request's nonce and is signed either by the
        ' CA key or by a responder certificate carried in the response. Such a responder
        ' certificate must be signed by the CA, valid now, list the OCSP-signing extended key
        ' usage, and have a key that verifies the response.
        Dim nonce As Org.BouncyCastle.Asn1.Asn1OctetString = basicOcspResp.GetExtensionValue(Org.BouncyCastle.Asn1.Ocsp.OcspObjectIdentifiers.PkixOcspNonce)
        ' A missing nonce fails the check just as a different one does, so responses without a
        ' nonce are rejected.
        If IsNothing(nonce) OrElse Not nonce.Equals(ocspReq.GetExtensionValue(Org.BouncyCastle.Asn1.Ocsp.OcspObjectIdentifiers.PkixOcspNonce)) Then Return False
        If basicOcspResp.Verify(caCertificado.GetPublicKey()) Then Return True
        ' Any exception while checking a responder certificate, such as a failed signature or
        ' validity check, moves on to the next certificate.
        For Each respondedor As X509Certificate In basicOcspResp.GetCerts()
            Try
                respondedor.Verify(caCertificado.GetPublicKey())
                respondedor.CheckValidity()
                If respondedor.GetExtendedKeyUsage().Contains(Org.BouncyCastle.Asn1.X509.KeyPurposeID.id_kp_OCSPSigning) AndAlso basicOcspResp.Verify(respondedor.GetPublicKey()) Then Return True
            Catch ex As Exception
            End Try
        Next
        ' Reached when neither the CA key nor any carried certificate verifies the response.
        Return False
    End Function

    'HACE LA PETICION OCSP A LA ENTIDAD DE CERTIFICACION Y DEVUELVE EL OBJETO RESPUESTA
    Public Function strOCSP(ByVal strFichero As String, ByVal strCampoFirma As String, ByVal strHttpOCST As String, ByVal strURLPEM As String) As String
        ' Checks the signer of field strCampoFirma in strFichero. It tests expiry against the
        ' signing date first, then revocation through an OCSP request to strHttpOCST, using the CA
        ' certificate downloaded as PEM from strURLPEM. Messages are concatenated into the result,
        ' and a good OCSP status replaces everything with "Está OK". Network and parsing failures
        ' inside the main Try are absorbed, and the function returns the text built so far.
        Dim reader As PdfReader
        reader = New PdfReader(strFichero)

        ' Saco el Nombre del Certificado con que he firmado.
        Dim pk As PdfPKCS7
        pk = reader.AcroFields.VerifySignature(strCampoFirma)

        ' Certificado de GVA.
        Dim http_serv As System.Net.HttpWebResponse = DirectCast(System.Net.WebRequest.Create(strURLPEM).GetResponse(), System.Net.HttpWebResponse)

        ' Miro si el certificado del firmante es válido.
        Dim certificado As X509Certificate

        ' SigningCertificate is the certificate whose key produced this signature, unlike the last
        ' array entry that strCRL uses.
        certificado = pk.SigningCertificate


        ' When the certificate had already expired at signing time, the function returns at once
        ' with this message and no OCSP query is made.
        If certificado.NotAfter <= pk.SignDate Then
            strOCSP = "El documento ha sido firmado con una firma CADUCADA. Caducó el : " & certificado.NotAfter
            Exit Function
        ElseIf (certificado.NotAfter <= Now.Date) Then
            ' When the certificate expired only after signing, the message is started here and the
            ' OCSP check still follows.
            strOCSP = strOCSP & "El documento ha sido firmado con una firma CADUCADA. Caducó el : " & certificado.NotAfter

        End If

        Dim caCertificado As X509Certificate
        Dim pem As Org.BouncyCastle.OpenSsl.PemReader = New Org.BouncyCastle.OpenSsl.PemReader(New StreamReader(http_serv.GetResponseStream()))
        ' The first PEM object must be a certificate; anything else makes the cast throw. This
        ' happens outside the Try, so the exception reaches the caller.
        caCertificado = DirectCast(pem.ReadObject(), X509Certificate)
        ' Each response is closed once read: open ones hold the few connections allowed per host.
        http_serv.Close()

        Dim stream As System.IO.Stream
        Dim request As System.Net.HttpWebRequest
        Dim response As System.Net.HttpWebResponse
        Dim ocspResp As Org.BouncyCastle.Ocsp.OcspResp
        Dim basicOcspResp As Org.BouncyCastle.Ocsp.BasicOcspResp
        Dim ocspReq As Org.BouncyCastle.Ocsp.OcspReq


        Try
            ocspReq = generateOCSPRequest(certificado, caCertificado)

            ' Start the connection
            request = DirectCast(System.Net.WebRequest.Create(strHttpOCST), System.Net.HttpWebRequest)
            request.ContentType = "application/ocsp-request"
            request.Accept = "application/ocsp-response"
            request.Method = "POST"
            ' Get the output stream and write the request to it
            stream = request.GetRequestStream()
            ' The DER encoding of the request is written as the raw POST body, the format
            ' announced by the content type.
            stream.Write(ocspReq.GetEncoded(), 0, ocspReq.GetEncoded().Length)
            stream.Flush()
            stream.Close()

            response = DirectCast(request.GetResponse(), System.Net.HttpWebResponse)
            ocspResp = New Org.BouncyCastle.Ocsp.OcspResp(response.GetResponseStream())
            response.Close()

            ' For a successful response this object carries the individual statuses and the
            ' responder's signature.
            basicOcspResp = DirectCast(ocspResp.GetResponseObject, Org.BouncyCastle.Ocsp.BasicOcspResp)

            ' A successful but unverifiable response adds a warning and reports no certificate
            ' status. A status other than successful adds nothing.
            If ocspResp.Status = Org.BouncyCastle.Ocsp.OcspRespGenerator.Successful AndAlso Not bolRespuestaOCSPValida(basicOcspResp, ocspReq, caCertificado) Then
                strOCSP = strOCSP & vbNewLine & "La respuesta OCSP no es válida."
            ElseIf ocspResp.Status = Org.BouncyCastle.Ocsp.OcspRespGenerator.Successful Then
                ' miro si mi certificado está revocado.
                Dim respuestas() As Org.BouncyCastle.Ocsp.SingleResp = basicOcspResp.Responses
                ' BouncyCastle represents the good status as Nothing, so Nothing here means the
                ' certificate is not revoked.
                If IsNothing(respuestas(0).GetCertStatus) Then
                    strOCSP = "Está OK"
                Else
                    Try
                        ' Revocation after the signing moment gives the milder message; revocation
                        ' at or before it gives the REVOCADA message with the reason code.
                        If pk.SignDate < DirectCast(respuestas(0).GetCertStatus, Org.BouncyCastle.Ocsp.RevokedStatus).RevocationTime Then
                            strOCSP = strOCSP & vbNewLine & "La firma ha sido revocada el " & DirectCast(respuestas(0).GetCertStatus, Org.BouncyCastle.Ocsp.RevokedStatus).RevocationTime & ", pero el documento se firmo el " & pk.SignDate & "."
                        Else
                            strOCSP = strOCSP & vbNewLine & "El documento ha sido firmado con una firma REVOCADA el " & DirectCast(respuestas(0).GetCertStatus, Org.BouncyCastle.Ocsp.RevokedStatus).RevocationTime & ". " _
                                & vbNewLine & DirectCast(respuestas(0).GetCertStatus, Org.BouncyCastle.Ocsp.RevokedStatus).RevocationReason
                        End If
                    Catch ex As Exception
                        ' Falls back to a pipe-separated "status|time|reason" text and returns. A
                        ' status that is not a RevokedStatus makes this cast throw again, and the
                        ' outer Catch absorbs it.
                        strOCSP = respuestas(0).GetCertStatus.ToString & "|" & DirectCast(respuestas(0).GetCertStatus, Org.BouncyCastle.Ocsp.RevokedStatus).RevocationTime & "|" & DirectCast(respuestas(0).GetCertStatus, Org.BouncyCastle.Ocsp.RevokedStatus).RevocationReason
                        Exit Function
                    End Try
                    Try
                        ' The expiry check runs only for revoked certificates, after the
                        ' revocation text has been added.
                        If Now() > certificado.NotAfter Then
                            ' CERTIFICADO CADUCADO.
                            If (pk.SignDate > certificado.NotAfter) Then
                                strOCSP = strOCSP & vbNewLine & "El documento ha sido firmado con una firma CADUCADA. Caducó el : " & certificado.NotAfter
                            Else
                                strOCSP = strOCSP & vbNewLine & "La firma ha caducado el " & certificado.NotAfter & ", pero el documento se firmo " & pk.SignDate & "."
                            End If
                        End If
                    Catch ex As Exception
                        strOCSP = respuestas(0).GetCertStatus.ToString & "|" & DirectCast(respuestas(0).GetCertStatus, Org.BouncyCastle.Ocsp.RevokedStatus).RevocationTime & "|" & DirectCast(respuestas(0).GetCertStatus, Org.BouncyCastle.Ocsp.RevokedStatus).RevocationReason
                    End Try
                End If
            End If
        Catch
        End Try
    End Function

    ''' <summary>
    ''' Renders page intPagina of strFichero to a PNG file at strRutaFicheroDEstino by running
    ''' macPDFaIMG.exe with a PNG output device and the same number as first and last page. Shell
    ''' waits for the program to exit, and success is judged only by whether the output file exists
    ''' afterwards.
    ''' </summary>
    Public Function bolExtraerPagina(ByVal strFichero As String, ByVal intPagina As Integer, ByVal strRutaFicheroDEstino As String, Optional ByVal strExe As String = "EXE") As Boolean
        ' Esto sirve para pasar una página de un documento PDF a IMG y guardarla el disco, 
        ' para poder hacerle las OCR y pasarla a un sirat.

        If strExe = "EXE" Then
            ' "EXE" is the value meaning that the application's startup folder is the base path.
            strExe = Application.StartupPath
        End If

        ' Both file paths are wrapped in quotes, so paths with spaces reach the program as single
        ' arguments.
        Shell(strExe & "\macPDFaIMG\macPDFaIMG.exe -dSAFER -dBATCH -dNOPAUSE -sDEVICE=png16m -sOutputFile=""" & strRutaFicheroDEstino & """ -dFirstPage=" & intPagina & " -dLastPage=" & intPagina & " """ & strFichero & """", AppWinStyle.MinimizedFocus, True)

        ' A file of the same name left over from an earlier run also counts as success.
        bolExtraerPagina = System.IO.File.Exists(strRutaFicheroDEstino)

    End Function

    'Devuelve una cadena con el rango de páginas a partir de una cadena dada
    ' "2,3" == "2,3"
    ' "2-5,7" == "2,3,4,5,7"
    ' "1,5-3" = Falla.
    Function strQuitarGuiones(ByVal strCadena As String) As String

        ' Expands a page list with ranges into a comma-separated list of single numbers, one
        ' character at a time. "2-5,7" gives "2", then "2,3,4,5," after the comma, then "7", and
        ' the final pass and trim give "2,3,4,5,7". A backwards range such as "1,5-3" yields
        ' "1,5", because the expansion loop runs from 6 to 3 and adds nothing. A second "-" before
        ' a comma, a space or any other non-digit stops at once and returns the text so far:
        ' "1-2-3" gives "1" and "2, 3" gives "2,", untrimmed.
        Dim bolSalir As Boolean
        Dim intIdx As Integer
        Dim strCaracter As String
        Dim strPrimero As String
        Dim strUltimo As String

        strQuitarGuiones = ""
        strPrimero = ""
        strUltimo = ""
        strCaracter = ""
        intIdx = 0
        bolSalir = False
        Dim intLen As Integer
        intLen = Len(strCadena)
        For I = 1 To intLen
            ' Trim turns a space into an empty string, which is not numeric, so a space ends the
            ' parse.
            strCaracter = Trim(Mid(strCadena, I, 1))
            Select Case strCaracter
                Case ","
                    If Not strPrimero = "" Then
                        ' The start number is already in the result, so only the comma and the
                        ' numbers from start+1 to end are appended: "10-12" gives "10,11,12".
                        strQuitarGuiones = strQuitarGuiones & ","

                        If Not strUltimo = "" Then
                            For intIdx = Val(strPrimero) + 1 To Val(strUltimo)
                                strQuitarGuiones = strQuitarGuiones & intIdx & ","
                            Next
                        End If
                    Else
                        ' A range with no start, such as "-5", contributes only its end number.
                        If Not strUltimo = "" Then
                            strQuitarGuiones = strQuitarGuiones & strUltimo & ","
                        End If
                    End If

                    strUltimo = ""
                    strPrimero = ""
                    bolSalir = False
                Case "-"
                    'Si ya hemos metido las dos cadenas salir
                    If bolSalir Then
                        Exit Function
                    End If

                    bolSalir = True
                Case Else
                    If IsNumeric(strCaracter) Then
                        If bolSalir Then
                            strUltimo = strUltimo & strCaracter
                        Else
                            strPrimero = strPrimero & strCaracter
                            ' Digits before a "-" are copied to the result as they arrive, so a
                            ' multi-digit start such as "12" builds up character by character.
                            strQuitarGuiones = strQuitarGuiones & strCaracter
                        End If
                    Else
                        'Si no es un digito o '-' salir
                        Exit Function
                    End If
            End Select

        Next I

        ' The last item has no closing comma, so it is finished here under the same rules used
        ' inside the loop.
        If Not strPrimero = "" Then
            strQuitarGuiones = strQuitarGuiones & ","

            If Not strUltimo = "" Then
                For intIdx = Val(strPrimero) + 1 To Val(strUltimo)
                    strQuitarGuiones = strQuitarGuiones & intIdx & ","
                Next
            End If
        Else
            If Not strUltimo = "" Then
                strQuitarGuiones = strQuitarGuiones & strUltimo & ","
            End If
        End If

        strUltimo = ""
        strPrimero = ""
        bolSalir = False

        ' Each finished item leaves a trailing comma, which is removed once here.
        If Right(strQuitarGuiones, 1) = "," Then
            strQuitarGuiones = Left(strQuitarGuiones, Len(strQuitarGuiones) - 1)
        End If
    End Function
    ''' <summary>
    ''' Shows the certificate selection dialog over the current user's personal store and returns
    ''' the certificate picked. InStr with an empty search string returns 1, so the first pass of
    ''' the loop returns the first selected certificate. Before returning, it calls
    ''' macFunciones.bolExtreuFitxer with the embedded itextsharp resource and a path next to the
    ''' executable.
    ''' </summary>
    Function x509PideCertificado() As Security.Cryptography.X509Certificates.X509Certificate2
        macFunciones.bolLimpia()

        Dim coleccionCertificados As Security.Cryptography.X509Certificates.X509Certificate2Collection
        Dim enumerador As Security.Cryptography.X509Certificates.X509Certificate2Enumerator
        Dim selecciondo As System.Security.Cryptography.X509Certificates.X509Certificate2Collection = Nothing


        Dim store As New Security.Cryptography.X509Certificates.X509Store(Security.Cryptography.X509Certificates.StoreName.My, Security.Cryptography.X509Certificates.StoreLocation.CurrentUser)
        store.Open(Security.Cryptography.X509Certificates.OpenFlags.ReadOnly)
        coleccionCertificados = store.Certificates
        selecciondo = Security.Cryptography.X509Certificates.X509Certificate2UI.SelectFromCollection(coleccionCertificados, "Certificados Instalados", "Seleccione el certificado instalado para proceder al firmado del documento PDF.", System.Security.Cryptography.X509Certificates.X509SelectionFlag.SingleSelection)
        enumerador = selecciondo.GetEnumerator
        ' The loop bound is the store's count while the enumerator walks the selection; Exit For
        ' on the first pass keeps the enumerator on the selection's first item.
        For I As Integer = 0 To coleccionCertificados.Count - 1
            enumerador.MoveNext()
            If InStr(coleccionCertificados.Item(I).Issuer, "") > 0 Then
                x509PideCertificado = enumerador.Current
                Exit For
            End If
        Next

        store.Close()
        macFunciones.bolExtreuFitxer(My.Resources.itextsharp, (New IO.FileInfo(Application.ExecutablePath)).DirectoryName & "\itextsharp.dll")

    End Function
    ''' <summary>
    ''' Signs strFichero with a certificate the user picks from the Windows store, using an
    ''' externally built CMS. iTextSharp reserves a gap for /Contents, the remaining byte ranges are
    ''' hashed with SHA-1, SignMsg signs that digest with the Windows key, and the result is written
    ''' into the gap. The order PreClose, then hashing RangeStream, then Close(dic) is required. No
    ''' visible rectangle is set, and no value is assigned to the result.
    ''' </summary>
    Function FirmarInvisible(ByVal strFichero As String, ByVal strDocumentoDestino As String, _
                             Optional ByVal strReason As String = "", _
                             Optional ByVal bolOCSP As Boolean = False) As String
        '------------------------------------------------------------------------------------------------------
        '--------------------------- FIRMADO FIRMA INVISIBLE ----------------------------
        '------------------------------------------------------------------------------------------------------
        Dim sofReader As PdfReader
        Dim x509Certificado As X509Certificate()
        Dim certificado As Security.Cryptography.X509Certificates.X509Certificate2
        Dim x509Parser As Org.BouncyCastle.X509.X509CertificateParser
        Dim estimatedSize As Integer
        Dim sig As PdfSignature
        Dim dic As PdfDictionary
        Dim exc As System.util.NullValueDictionary(Of PdfName, Integer)
        Dim bufer As Byte()
        Dim bytes As Byte()
        Dim sofStamper As PdfStamper

        ' This setting is shared, so it stays on for every PdfReader created afterwards in the
        ' process and lets owner-password-protected files be opened for changes.
        PdfReader.AllowOpenWithFullPermissions = True
        sofReader = New PdfReader(strFichero)
        ' The library leaves the destination open after signing, so it is closed below.
        Dim fsDestino As New FileStream(strDocumentoDestino, FileMode.Create, FileAccess.Write)
        ' A Nothing temporary file keeps the work in memory, and the trailing True is append mode,
        ' so earlier signatures stay valid.
        sofStamper = PdfStamper.CreateSignature(sofReader, fsDestino, ControlChars.NullChar, Nothing, True)


        Dim rectangulo As iTextSharp.text.Rectangle = New iTextSharp.text.Rectangle(50, 50) ' Añado un sello vacio.
        sofReader.Close()

        ' Blocks on the selection dialog. The same certificate is used for the signature
        ' dictionary and for signing the digest.
        certificado = x509PideCertificado()
        x509Parser = New Org.BouncyCastle.X509.X509CertificateParser()

        ' iTextSharp needs the certificate in BouncyCastle form, so it is parsed here from its DER
        ' bytes.
        x509Certificado = New X509Certificate() {x509Parser.ReadCertificate(certificado.RawData)}

        Dim strOCSPRespueta As String
        If bolOCSP Then
            ' With bolOCSP set, the overload that takes the certificate directly queries a fixed
            ' responder before signing.
            strOCSPRespueta = strOCSP("http://ocsp.pki.gva.es", "http://www.jalvolin.com/cagva.pem.html", x509Certificado(0))
        End If
        ''Create an empty signature appearance.
        Dim appearance As iTextSharp.text.pdf.PdfSignatureAppearance = sofStamper.SignatureAppearance

        ' No private key is passed, so iTextSharp does not sign by itself; the signature
        ' dictionary and the contents are supplied below.
        appearance.SetCrypto(Nothing, x509Certificado, Nothing, Nothing)

        appearance.Reason = strReason
        ' This same instant is written into the dictionary's date just below.
        appearance.SignDate = Now
        appearance.Location = "Servicio de visados"

        appearance.Layer2Font = New iTextSharp.text.Font()
        appearance.Layer2Font.Size = 7.0F
        appearance.Layer2Font.SetStyle(iTextSharp.text.Font.BOLD)
        appearance.Layer2Text = ""
        appearance.Layer4Text = ("")

        appearance.Acro6Layers = True
        ' Non Image
        appearance.Render = iTextSharp.text.pdf.PdfSignatureAppearance.SignatureRender.NameAndDescription

        '-------------------------------------------------------------------
        '------Optional Method for Signature Appearance Style -------
        '-------------------------------------------------------------------

        sig = New PdfSignature(PdfName.AdobePpkms, PdfName.AdbePkcs7Sha1)
        ' The dictionary receives the date and the subject's common name, and receives reason and
        ' location only when they are set.
        sig.Date = New PdfDate(appearance.SignDate)
        sig.Name = PdfPKCS7.GetSubjectFields(x509Certificado(0)).GetField("CN")
        If Not appearance.Reason Is Nothing Then
            sig.Reason = appearance.Reason
        End If
        If Not appearance.Location Is Nothing Then
            sig.Location = appearance.Location
        End If

        ' Setting CryptoDictionary replaces the dictionary iTextSharp would otherwise build.
        appearance.CryptoDictionary = sig

        '----------Optional Set these Reserved Space as %2 value of Signature Estimation-----------------
        '----------If specified less than calculated value, pdf file get corrupted or invalid-----------

        estimatedSize = 4000
        ' The 4000 reserved bytes become 8000 hex digits plus the two angle brackets of a hex
        ' string, so /Contents is given 4000 * 2 + 2 = 8002 bytes.
        exc = New System.util.NullValueDictionary(Of PdfName, Integer)()
        exc(PdfName.CONTENTS) = estimatedSize * 2 + 2
        ' PreClose writes the document with that gap left open and exposes the bytes around the
        ' gap as RangeStream.
        appearance.PreClose(exc)

        '-------------------------------------------------
        '----Calcular el resumen del documento-----
        '-------------------------------------------------

        Dim sha As System.Security.Cryptography.HashAlgorithm

        sha = New System.Security.Cryptography.SHA1CryptoServiceProvider()
        ' RangeStream is every output byte except the /Contents gap, which is exactly what the
        ' signature must cover.
        Dim rg As System.IO.Stream = appearance.RangeStream
        Dim read As Int32 = 0

        bufer = New Byte(8191) {}
        ' Blocks of up to 8192 bytes are fed to the hash until Read returns 0; TransformFinalBlock
        ' with zero bytes then completes the digest.
        While (InlineAssignHelper(read, rg.Read(bufer, 0, 8192))) > 0
            sha.TransformBlock(bufer, 0, read, bufer, 0)
        End While
        sha.TransformFinalBlock(bufer, 0, 0)

        ' The 20-byte SHA-1 digest, not the document itself, is the content of the attached CMS.
        bytes = SignMsg(sha.Hash, certificado, False)


        '------------------------------------------------------------------------------
        '----Create a new PdfDictionary for a signature with external PKCS7 container---
        '------------------------------------------------------------------------------
        Dim outc As Byte() = New Byte(estimatedSize - 1) {}
        dic = New PdfDictionary()
        ' The CMS is copied into a zero-filled 4000-byte buffer. A CMS longer than 4000 bytes
        ' makes Array.Copy throw, and a shorter one is padded with zeros.
        Array.Copy(bytes, 0, outc, 0, bytes.Length)

        ' Hex writing makes the string exactly 8002 bytes long, matching the space reserved in
        ' PreClose.
        dic.Put(PdfName.CONTENTS, New PdfString(outc).SetHexWriting(True))
        ' Close fills the gap and finishes the file; the dictionary may hold only keys that were
        ' reserved in PreClose.
        appearance.Close(dic)
        ' The stream passed to CreateSignature is closed here.
        fsDestino.Close()
        '==========================================================
        '==================  FIRMADO FIRMA INVISIBLE ===============
        '==========================================================
    End Function
    ' Meto mano provisionalmente.
    Function FirmarInvisibleAntDeAlbert(ByVal strFichero As String, ByVal strDocumentoDestino As String, _
                             Optional ByVal strReason As String = "", _
                             Optional ByVal bolOCSP As Boolean = False) As String
        '------------------------------------------------------------------------------------------------------
        '--------------------------- FIRMADO FIRMA INVISIBLE ----------------------------
        '------------------------------------------------------------------------------------------------------
        Dim sofReader As PdfReader
        Dim x509Certificado As X509Certificate()
        Dim certificado As Security.Cryptography.X509Certificates.X509Certificate2
        Dim x509Parser As Org.BouncyCastle.X509.X509CertificateParser
        Dim estimatedSize As Integer
        Dim sig As PdfSignature
        Dim dic As PdfDictionary
        Dim exc As System.util.NullValueDictionary(Of PdfName, Integer)
        Dim bufer As Byte()
        Dim bytes As Byte()
        Dim sofStamper As PdfStamper

        ' Follows the same external-signing sequence as FirmarInvisible with two differences. The
        ' shared full-permissions flag is not set, and the stamper is created without append mode.
        sofReader = New PdfReader(strFichero)
        ' The library leaves the destination open after signing, so it is closed below.
        Dim fsDestino As New FileStream(strDocumentoDestino, FileMode.Create, FileAccess.Write)
        ' Without the append flag the whole file is rewritten, so a signature already in the
        ' source does not survive as an untouched revision.
        sofStamper = PdfStamper.CreateSignature(sofReader, fsDestino, ControlChars.NullChar, Nothing)


        Dim rectangulo As iTextSharp.text.Rectangle = New iTextSharp.text.Rectangle(50, 50) ' Añado un sello vacio.
        sofReader.Close()

        certificado = x509PideCertificado()
        x509Parser = New Org.BouncyCastle.X509.X509CertificateParser()

        x509Certificado = New X509Certificate() {x509Parser.ReadCertificate(certificado.RawData)}

        Dim strOCSPRespueta As String
        If bolOCSP Then
            strOCSPRespueta = strOCSP("http://ocsp.pki.gva.es", "http://www.jalvolin.com/cagva.pem.html", x509Certificado(0))
        End If
        ''Create an empty signature appearance.
        Dim appearance As iTextSharp.text.pdf.PdfSignatureAppearance = sofStamper.SignatureAppearance

        appearance.SetCrypto(Nothing, x509Certificado, Nothing, Nothing)

        appearance.Reason = strReason
        appearance.SignDate = Now
        appearance.Location = "JalvoLin S.L."

        appearance.Layer2Font = New iTextSharp.text.Font()
        appearance.Layer2Font.Size = 7.0F
        appearance.Layer2Font.SetStyle(iTextSharp.text.Font.BOLD)
        appearance.Layer2Text = ""
        appearance.Layer4Text = ("")

        appearance.Acro6Layers = True
        ' Non Image
        appearance.Render = iTextSharp.text.pdf.PdfSignatureAppearance.SignatureRender.NameAndDescription

        '-------------------------------------------------------------------
        '------Optional Method for Signature Appearance Style -------
        '-------------------------------------------------------------------

        sig = New PdfSignature(PdfName.AdobePpkms, PdfName.AdbePkcs7Sha1)
        sig.Date = New PdfDate(appearance.SignDate)
        sig.Name = PdfPKCS7.GetSubjectFields(x509Certificado(0)).GetField("CN")
        If Not appearance.Reason Is Nothing Then
            sig.Reason = appearance.Reason
        End If
        If Not appearance.Location Is Nothing Then
            sig.Location = appearance.Location
        End If

        appearance.CryptoDictionary = sig

        '----------Optional Set these Reserved Space as %2 value of Signature Estimation-----------------
        '----------If specified less than calculated value, pdf file get corrupted or invalid-----------

        estimatedSize = 4000
        exc = New System.util.NullValueDictionary(Of PdfName, Integer)()
        ' This is the same reservation as in FirmarInvisible: 8002 bytes for a 4000-byte buffer
        ' written as hex.
        exc(PdfName.CONTENTS) = estimatedSize * 2 + 2
        appearance.PreClose(exc)

        '-------------------------------------------------
        '----Calcular el resumen del documento-----
        '-------------------------------------------------

        Dim sha As System.Security.Cryptography.HashAlgorithm

        sha = New System.Security.Cryptography.SHA1CryptoServiceProvider()
        Dim rg As System.IO.Stream = appearance.RangeStream
        Dim read As Int32 = 0

        bufer = New Byte(8191) {}
        ' The same block-wise SHA-1 pass over the bytes outside the gap.
        While (InlineAssignHelper(read, rg.Read(bufer, 0, 8192))) > 0
            sha.TransformBlock(bufer, 0, read, bufer, 0)
        End While
        sha.TransformFinalBlock(bufer, 0, 0)

        bytes = SignMsg(sha.Hash, certificado, False)


        '------------------------------------------------------------------------------
        '----Create a new PdfDictionary for a signature with external PKCS7 container---
        '------------------------------------------------------------------------------
        Dim outc As Byte() = New Byte(estimatedSize - 1) {}
        dic = New PdfDictionary()
        ' As before, a CMS longer than 4000 bytes throws here, and a shorter one is padded with
        ' zeros.
        Array.Copy(bytes, 0, outc, 0, bytes.Length)

        dic.Put(PdfName.CONTENTS, New PdfString(outc).SetHexWriting(True))
        appearance.Close(dic)
        fsDestino.Close()
        '==========================================================
        '==================  FIRMADO FIRMA INVISIBLE ===============
        '==========================================================
    End Function

    ''' <summary>
    ''' Performs the same steps as the method above it: no full-permissions flag, no append mode,
    ''' and a fixed 4000-byte reservation. Only the place where exc is declared differs.
    ''' </summary>
    Function FirmarInvisibleAlbert(ByVal strFichero As String, ByVal strDocumentoDestino As String, _
                             Optional ByVal strReason As String = "", _
                             Optional ByVal bolOCSP As Boolean = False) As String
        '------------------------------------------------------------------------------------------------------
        '--------------------------- FIRMADO FIRMA INVISIBLE ----------------------------
        '------------------------------------------------------------------------------------------------------
        Dim sofReader As PdfReader
        Dim x509Certificado As X509Certificate()
        Dim certificado As Security.Cryptography.X509Certificates.X509Certificate2
        Dim x509Parser As Org.BouncyCastle.X509.X509CertificateParser
        Dim estimatedSize As Integer
        Dim sig As PdfSignature
        Dim dic As PdfDictionary
        Dim bufer As Byte()
        Dim bytes As Byte()
        Dim sofStamper As PdfStamper

        sofReader = New PdfReader(strFichero)
        ' The library leaves the destination open after signing, so it is closed below.
        Dim fsDestino As New FileStream(strDocumentoDestino, FileMode.Create, FileAccess.Write)
        sofStamper = PdfStamper.CreateSignature(sofReader, fsDestino, ControlChars.NullChar, Nothing)


        Dim rectangulo As iTextSharp.text.Rectangle = New iTextSharp.text.Rectangle(50, 50) ' Añado un sello vacio.
        sofReader.Close()

        certificado = x509PideCertificado()
        x509Parser = New Org.BouncyCastle.X509.X509CertificateParser()

        x509Certificado = New X509Certificate() {x509Parser.ReadCertificate(certificado.RawData)}

        Dim strOCSPRespueta As String
        If bolOCSP Then
            strOCSPRespueta = strOCSP("http://ocsp.pki.gva.es", "http://www.jalvolin.com/cagva.pem.html", x509Certificado(0))
        End If
        ''Create an empty signature appearance.
        Dim appearance As iTextSharp.text.pdf.PdfSignatureAppearance = sofStamper.SignatureAppearance

        appearance.SetCrypto(Nothing, x509Certificado, Nothing, Nothing)

        appearance.Reason = strReason
        appearance.SignDate = Now
        appearance.Location = "JalvoLin S.L."

        appearance.Layer2Font = New iTextSharp.text.Font()
        appearance.Layer2Font.Size = 7.0F
        appearance.Layer2Font.SetStyle(iTextSharp.text.Font.BOLD)
        appearance.Layer2Text = ""
        appearance.Layer4Text = ("")

        appearance.Acro6Layers = True
        ' Non Image
        appearance.Render = iTextSharp.text.pdf.PdfSignatureAppearance.SignatureRender.NameAndDescription

        '-------------------------------------------------------------------
        '------Optional Method for Signature Appearance Style -------
        '-------------------------------------------------------------------

        sig = New PdfSignature(PdfName.AdobePpkms, PdfName.AdbePkcs7Sha1)
        sig.Date = New PdfDate(appearance.SignDate)
        sig.Name = PdfPKCS7.GetSubjectFields(x509Certificado(0)).GetField("CN")
        If Not appearance.Reason Is Nothing Then
            sig.Reason = appearance.Reason
        End If
        If Not appearance.Location Is Nothing Then
            sig.Location = appearance.Location
        End If

        appearance.CryptoDictionary = sig

        estimatedSize = 4000
        Dim exc As New System.util.NullValueDictionary(Of PdfName, Integer)()
        ' Reserves 4000 * 2 + 2 = 8002 bytes for the hex-written /Contents.
        exc(PdfName.CONTENTS) = estimatedSize * 2 + 2
        appearance.PreClose(exc)

        '-------------------------------------------------
        '----Calcular el resumen del documento-----
        '-------------------------------------------------

        Dim sha As System.Security.Cryptography.HashAlgorithm

        sha = New System.Security.Cryptography.SHA1CryptoServiceProvider()
        Dim rg As System.IO.Stream = appearance.RangeStream
        Dim read As Int32 = 0

        bufer = New Byte(8191) {}
        While (InlineAssignHelper(read, rg.Read(bufer, 0, 8192))) > 0
            sha.TransformBlock(bufer, 0, read, bufer, 0)
        End While
        sha.TransformFinalBlock(bufer, 0, 0)

        bytes = SignMsg(sha.Hash, certificado, False)


        '------------------------------------------------------------------------------
        '----Create a new PdfDictionary for a signature with external PKCS7 container---
        '------------------------------------------------------------------------------
        Dim outc As Byte() = New Byte(estimatedSize - 1) {}
        dic = New PdfDictionary()
        ' A CMS longer than the 4000-byte buffer throws here; a shorter one is padded with zeros.
        Array.Copy(bytes, 0, outc, 0, bytes.Length)

        dic.Put(PdfName.CONTENTS, New PdfString(outc).SetHexWriting(True))
        appearance.Close(dic)
        fsDestino.Close()
        '==========================================================
        '==================  FIRMADO FIRMA INVISIBLE ===============
        '==========================================================
    End Function

    ''' <summary>
    ''' Checks a certificate already in hand. It downloads the CA certificate from strURLPEM, sends
    ''' one OCSP request to strHttpOCST and reports the status. There is no expiry check, and with
    ''' no signed document involved, revocation is compared with the current time instead of a
    ''' signing date.
    ''' </summary>
    Public Function strOCSP(ByVal strHttpOCST As String, ByVal strURLPEM As String, ByVal crtCertificado As X509Certificate) As String
        ' Certificado de GVA.
        Dim http_serv As System.Net.HttpWebResponse = DirectCast(System.Net.WebRequest.Create(strURLPEM).GetResponse(), System.Net.HttpWebResponse)
        ' Certificado del que firma.

        ' Miro si el certificado del firmante es válido.
        Dim certificado As X509Certificate
        certificado = crtCertificado

        Dim caCertificado As X509Certificate
        Dim pem As Org.BouncyCastle.OpenSsl.PemReader = New Org.BouncyCastle.OpenSsl.PemReader(New StreamReader(http_serv.GetResponseStream()))
        caCertificado = DirectCast(pem.ReadObject(), X509Certificate)
        ' Each response is closed once read: open ones hold the few connections allowed per host.
        http_serv.Close()

        Dim stream As System.IO.Stream
        Dim request As System.Net.HttpWebRequest
        Dim response As System.Net.HttpWebResponse
        Dim ocspResp As Org.BouncyCastle.Ocsp.OcspResp
        Dim basicOcspResp As Org.BouncyCastle.Ocsp.BasicOcspResp
        Dim ocspReq As Org.BouncyCastle.Ocsp.OcspReq


        Try
            ocspReq = generateOCSPRequest(certificado, caCertificado)

            ' Start the connection
            request = DirectCast(System.Net.WebRequest.Create(strHttpOCST), System.Net.HttpWebRequest)
            request.ContentType = "application/ocsp-request"
            request.Accept = "application/ocsp-response"
            request.Method = "POST"
            ' Get the output stream and write the request to it
            stream = request.GetRequestStream()
            stream.Write(ocspReq.GetEncoded(), 0, ocspReq.GetEncoded().Length)
            stream.Flush()
            stream.Close()

            response = DirectCast(request.GetResponse(), System.Net.HttpWebResponse)
            ocspResp = New Org.BouncyCastle.Ocsp.OcspResp(response.GetResponseStream())
            response.Close()

            basicOcspResp = DirectCast(ocspResp.GetResponseObject, Org.BouncyCastle.Ocsp.BasicOcspResp)

            If ocspResp.Status = Org.BouncyCastle.Ocsp.OcspRespGenerator.Successful AndAlso Not bolRespuestaOCSPValida(basicOcspResp, ocspReq, caCertificado) Then
                strOCSP = strOCSP & vbNewLine & "La respuesta OCSP no es válida."
            ElseIf ocspResp.Status = Org.BouncyCastle.Ocsp.OcspRespGenerator.Successful Then
                ' miro si mi certificado está revocado.
                Dim respuestas() As Org.BouncyCastle.Ocsp.SingleResp = basicOcspResp.Responses
                If IsNothing(respuestas(0).GetCertStatus) Then
                    strOCSP = "Está OK"
                Else
                    Try
                        ' A revocation time later than now gives the milder message; otherwise the
                        ' REVOCADA message with the reason code is built.
                        If Now < DirectCast(respuestas(0).GetCertStatus, Org.BouncyCastle.Ocsp.RevokedStatus).RevocationTime Then
                            strOCSP = strOCSP & vbNewLine & "La firma ha sido revocada el " & DirectCast(respuestas(0).GetCertStatus, Org.BouncyCastle.Ocsp.RevokedStatus).RevocationTime & ", pero el documento se firmo el " & Now & "."
                        Else
                            strOCSP = strOCSP & vbNewLine & "El documento ha sido firmado con una firma REVOCADA el " & DirectCast(respuestas(0).GetCertStatus, Org.BouncyCastle.Ocsp.RevokedStatus).RevocationTime & ". " _
                                & vbNewLine & DirectCast(respuestas(0).GetCertStatus, Org.BouncyCastle.Ocsp.RevokedStatus).RevocationReason
                        End If
                    Catch ex As Exception
                        ' Falls back to the same pipe-separated "status|time|reason" text as the
                        ' other overload.
                        strOCSP = respuestas(0).GetCertStatus.ToString & "|" & DirectCast(respuestas(0).GetCertStatus, Org.BouncyCastle.Ocsp.RevokedStatus).RevocationTime & "|" & DirectCast(respuestas(0).GetCertStatus, Org.BouncyCastle.Ocsp.RevokedStatus).RevocationReason
                    End Try
                End If
            End If
        Catch
        End Try
    End Function


    ''' <summary>
    ''' Builds a one-page stamp PDF of sngRectanguloAncho by sngRectanguloAlto points (68.12 by 88
    ''' by default), with the image strFichero stretched over the page and strVisado plus strFecha
    ''' in blue. A second pass writes a page 2 points larger in each direction, draws the first
    ''' result on it and adds the date again in a cell rotated 90 degrees. It writes to
    ''' strDocumentoDestino &amp; ".FECHA" and then moves that file over the destination.
    ''' </summary>
    Function strTextoEnPDF(ByVal strVisado As String, ByVal strFecha As String, ByVal strFichero As String, ByVal strDocumentoDestino As String, ByVal intTamLetra As Single, ByVal itxtFuente As String, Optional ByVal sngRectanguloAncho As Single = 68.12, Optional ByVal sngRectanguloAlto As Single = 88) As String
        Try
            Dim lngX As Long
            Dim lngY As Long

            ' Estas serían las zonas de texto.
            'SELLO DE FECHA DE CONEXIÓN DEL PORTAL - lugar de nacimiento ?????
            'SELLO DE FECHA, INICIO - FIN DEL PORAL - vigencia
            'SELLO DEL COLEGIADO CODIGO Y NOMBRE.

            lngX = 0
            lngY = 0

            'Asignamos el tamaño de página al documento
            Dim Documento As New Document(New Rectangle(sngRectanguloAncho, sngRectanguloAlto), 0, 0, 0, 0)

            ' The date chunk is appended to this paragraph, so visado and date come out as one
            ' block of text.
            Dim fuente As New iTextSharp.text.Paragraph(strVisado, FontFactory.GetFont(itxtFuente, intTamLetra, BaseColor.BLUE))
            Dim Imagen As iTextSharp.text.Image = iTextSharp.text.Image.GetInstance(strFichero)
            Dim cntFecha As New Chunk(vbNewLine & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & strFecha, FontFactory.GetFont(itxtFuente, intTamLetra, BaseColor.BLUE))
            Dim destino As iTextSharp.text.pdf.PdfWriter = iTextSharp.text.pdf.PdfWriter.GetInstance(Documento, New FileStream(strDocumentoDestino, FileMode.Create))

            Documento.Open()

            fuente.Add(cntFecha)

            ' The image is scaled to exactly the page size and pinned at (0, 0), so it fills the
            ' page.
            Imagen.ScaleAbsoluteWidth(sngRectanguloAncho)
            Imagen.ScaleAbsoluteHeight(sngRectanguloAlto)
            Imagen.SetAbsolutePosition(0, 0)

            Documento.Add(Imagen)
            Documento.Add(fuente)
            Documento.Close()
            ' PONER BIEN LA FECHA.
            Dim tbl As PdfPTable
            Dim cell As PdfPCell
            '  create a new Document
            Dim documentoFecha As New Document(New iTextSharp.text.Rectangle(sngRectanguloAncho + 2, sngRectanguloAlto + 2), 4, 0, 0, 0)
            ' The leading blank lines and tabs push the date away from the cell's corner; its font
            ' is 2 points larger than intTamLetra.
            Dim par1 As New Paragraph(vbNewLine & vbNewLine & vbNewLine & vbNewLine & vbNewLine & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & strFecha, FontFactory.GetFont(itxtFuente, (intTamLetra + 2), BaseColor.BLUE))
            ' Create a writer
            Dim writer As PdfWriter = PdfWriter.GetInstance(documentoFecha, New FileStream(strDocumentoDestino & ".FECHA", FileMode.Create))
            documentoFecha.Open()
            Dim cb As PdfContentByte = writer.DirectContent
            Dim reader As PdfReader = New PdfReader(strDocumentoDestino)

            tbl = New PdfPTable(1)
            cell = New PdfPCell(par1)
            ' A rotation of 90 makes the date run vertically.
            cell.Rotation = 90
            cell.Border = 0
            tbl.AddCell(cell)
            Dim page1 As PdfImportedPage = writer.GetImportedPage(reader, 1)
            ' The first-pass page is drawn at the origin of the direct content, and the rotated
            ' table is then added to the document.
            cb.AddTemplate(page1, 0, 0)
            documentoFecha.Add(tbl)

            documentoFecha.Close()
            System.GC.SuppressFinalize(reader)
            reader = Nothing

            ' Borramos el fic de Salida y renombramos el temp.
            If System.IO.File.Exists(strDocumentoDestino) Then
                System.IO.File.Delete(strDocumentoDestino)
            End If
            ' Delete followed by Move replaces the destination with the second-pass file.
            System.IO.File.Move(strDocumentoDestino & ".FECHA", strDocumentoDestino)
            GC.Collect()
        Catch ex As Exception
            strTextoEnPDF = "ERROR : " & ex.Message
        End Try

    End Function

    ''' <summary>
    ''' Builds a fixed 172 by 88 point stamp PDF. The image fills the page, with red text under a
    ''' "(VISADO DE PRUEBAS)" heading, followed by visado, date and colegiado, each on its own line
    ''' preceded by six tabs. There is no second pass, so the file written here is the result.
    ''' </summary>
    Function strTextoEnPDF(ByVal strVisado As String, ByVal strFecha As String, ByVal strColegiado As String, ByVal strFichero As String, ByVal strDocumentoDestino As String, ByVal intTamLetra As Single, ByVal itxtFuente As String) As String
        Try
            Dim lngX As Long
            Dim lngY As Long

            ' Estas serían las zonas de texto.
            'SELLO DE FECHA DE CONEXIÓN DEL PORTAL - lugar de nacimiento ?????
            'SELLO DE FECHA, INICIO - FIN DEL PORAL - vigencia
            'SELLO DEL COLEGIADO CODIGO Y NOMBRE.

            lngX = 0
            lngY = 0

            'Asignamos el tamaño de página al documento
            Dim Documento As New Document(New Rectangle(172, 88), 0, 0, 0, 0)

            Dim fuente As New iTextSharp.text.Paragraph((vbNewLine & vbNewLine & vbNewLine & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "(VISADO DE PRUEBAS)" & vbNewLine & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & strVisado), FontFactory.GetFont(itxtFuente, intTamLetra, BaseColor.RED))
            Dim Imagen As iTextSharp.text.Image = iTextSharp.text.Image.GetInstance(strFichero)
            Dim cntFecha As New Chunk(vbNewLine & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & strFecha, FontFactory.GetFont(itxtFuente, intTamLetra, BaseColor.RED))
            Dim cntColegiado As New Chunk(vbNewLine & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & strColegiado, FontFactory.GetFont(itxtFuente, intTamLetra, BaseColor.RED))
            Dim destino As iTextSharp.text.pdf.PdfWriter = iTextSharp.text.pdf.PdfWriter.GetInstance(Documento, New FileStream(strDocumentoDestino, FileMode.Create))

            Documento.Open()

            fuente.Add(cntFecha)
            fuente.Add(cntColegiado)

            ' The image is stretched to exactly the 172 by 88 page, whatever its own proportions.
            Imagen.ScaleAbsoluteWidth(172)
            Imagen.ScaleAbsoluteHeight(88)
            Imagen.SetAbsolutePosition(0, 0)

            Documento.Add(Imagen)
            Documento.Add(fuente)
            Documento.Close()
            GC.Collect()
        Catch ex As Exception
            strTextoEnPDF = "ERROR : " & ex.Message
        End Try

    End Function
    ''' <summary>
    ''' Uses the same layout as the 172 by 88 overload above, without the heading line; strVisado
    ''' follows four blank lines instead of three.
    ''' </summary>
    Function strTextoEnPDFAnt(ByVal strVisado As String, ByVal strFecha As String, ByVal strColegiado As String, ByVal strFichero As String, ByVal strDocumentoDestino As String, ByVal intTamLetra As Single, ByVal itxtFuente As String) As String
        Try
            Dim lngX As Long
            Dim lngY As Long

            ' Estas serían las zonas de texto.
            'SELLO DE FECHA DE CONEXIÓN DEL PORTAL - lugar de nacimiento ?????
            'SELLO DE FECHA, INICIO - FIN DEL PORAL - vigencia
            'SELLO DEL COLEGIADO CODIGO Y NOMBRE.

            lngX = 0
            lngY = 0

            'Asignamos el tamaño de página al documento
            Dim Documento As New Document(New Rectangle(172, 88), 0, 0, 0, 0)

            Dim fuente As New iTextSharp.text.Paragraph((vbNewLine & vbNewLine & vbNewLine & vbNewLine & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & strVisado), FontFactory.GetFont(itxtFuente, intTamLetra, BaseColor.RED))
            Dim Imagen As iTextSharp.text.Image = iTextSharp.text.Image.GetInstance(strFichero)
            Dim cntFecha As New Chunk(vbNewLine & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & strFecha, FontFactory.GetFont(itxtFuente, intTamLetra, BaseColor.RED))
            Dim cntColegiado As New Chunk(vbNewLine & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & strColegiado, FontFactory.GetFont(itxtFuente, intTamLetra, BaseColor.RED))
            Dim destino As iTextSharp.text.pdf.PdfWriter = iTextSharp.text.pdf.PdfWriter.GetInstance(Documento, New FileStream(strDocumentoDestino, FileMode.Create))

            Documento.Open()

            fuente.Add(cntFecha)
            fuente.Add(cntColegiado)

            Imagen.ScaleAbsoluteWidth(172)
            Imagen.ScaleAbsoluteHeight(88)
            Imagen.SetAbsolutePosition(0, 0)

            Documento.Add(Imagen)
            Documento.Add(fuente)
            Documento.Close()
            GC.Collect()
        Catch ex As Exception
            strTextoEnPDFAnt = "ERROR : " & ex.Message
        End Try

    End Function
    ''' <summary>
    ''' Adds a read-only red text field holding strTexto to every page listed in strPaginas, a
    ''' comma-separated list such as "1,3". Each entry is split and converted again on every use,
    ''' and a non-numeric entry makes CInt throw, so the method returns the "ERROR : " text.
    ''' </summary>
    Function strTextoEnPDF(ByVal strTexto As String, ByVal strFichero As String, ByVal strDocumentoDestino As String, ByVal intTamLetra As Single, ByVal itxtFuente As String, ByVal intRotacion As Integer, ByVal strPaginas As String, Optional ByVal intRetro As Integer = -60) As String
        Try
            ' GENERAR UNA CAJA TEXTO EN EL DOCUMENTO PDF ORIGINAL.

            Dim encoding As System.Text.ASCIIEncoding
            Dim reader As PdfReader
            Dim stamper As PdfStamper
            Dim cajatexto As TextField
            Dim i As Long


            encoding = New ASCIIEncoding
            reader = New PdfReader(strFichero)
            stamper = New PdfStamper(reader, New FileStream(strDocumentoDestino, FileMode.Create), ControlChars.NullChar)
            reader.Close()

            ' ANIADIR TODAS LAS PÁGINAS DE TEXTO QUE OCUPE.
            For i = 0 To (strPaginas.Split(",")).Length - 1

                ' The box is computed from the rotated page size. For an unrotated A4 page (595 by
                ' 842) and the default intRetro of -60, the x values are 595 * 2 - 60 - 32 = 1098
                ' and 0 + 32 = 32, and the y values are 0 + 32 = 32 and 842. Each field is named
                ' with a new GUID, so repeated calls never reuse a name.
                cajatexto = New TextField(stamper.Writer, _
                                    New iTextSharp.text.Rectangle(reader.GetPageSizeWithRotation(CInt((strPaginas.Split(","))(CInt(i)))).Width * 2 + intRetro - 32, _
                                                reader.GetPageSizeWithRotation(CInt((strPaginas.Split(","))(CInt(i)))).Bottom + 32, _
                                                reader.GetPageSizeWithRotation(CInt((strPaginas.Split(","))(CInt(i)))).Left + 32, _
                                                reader.GetPageSizeWithRotation(CInt((strPaginas.Split(","))(CInt(i)))).Height), System.Guid.NewGuid.ToString)

                cajatexto.Text = strTexto
                cajatexto.FontSize = intTamLetra
                cajatexto.TextColor = iTextSharp.text.BaseColor.RED
                cajatexto.Options = PdfFormField.FF_READ_ONLY
                cajatexto.Alignment = PdfFormField.Q_LEFT
                ' The field's rotation adds intRotacion to the page's own rotation: a page at 90
                ' plus an intRotacion of 90 gives 180.
                cajatexto.Rotation = reader.GetPageRotation(CInt((strPaginas.Split(","))(CInt(i)))) + intRotacion
                ' The field text uses the BaseFont of the FontFactory font named itxtFuente.
                cajatexto.Font = FontFactory.GetFont(itxtFuente, intTamLetra).BaseFont
                stamper.AddAnnotation(cajatexto.GetTextField, CInt((strPaginas.Split(","))(CInt(i))))
            Next

            stamper.Close()

            'CERRAR ARCHIVOS.
            System.GC.SuppressFinalize(reader)
            System.GC.SuppressFinalize(stamper)
            reader = Nothing
            stamper = Nothing

            GC.Collect()
        Catch ex As Exception
            strTextoEnPDF = "ERROR : " & ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Builds a 180 by 96 point stamp in which the image fills the page and three dark grey text
    ''' blocks are laid out only with line breaks and spaces. The first block holds visado and date
    ''' after eleven blank lines, the second the member's name, and the third the member code.
    ''' </summary>
    Function GenerarSello2(ByVal strVisado As String, ByVal strFecha As String, ByVal strColegiado As String, ByVal strNomColegiado As String, ByVal strFichero As String, ByVal strDocumentoDestino As String, ByVal intTamLetra As Single, ByVal itxtFuente As String) As String
        Try
            Dim lngX As Long
            Dim lngY As Long

            ' Estas serían las zonas de texto.
            'SELLO DE FECHA DE CONEXIÓN DEL PORTAL - lugar de nacimiento ?????
            'SELLO DE FECHA, INICIO - FIN DEL PORAL - vigencia
            'SELLO DEL COLEGIADO CODIGO Y NOMBRE.
            Dim G As String = ""

            ' Padding visado to 17 characters keeps the date at a fixed column: "A-123" gets 12
            ' trailing spaces before the six separating spaces.
            strVisado = strVisado.PadRight(17, " ")

            Dim sPrimeraCol As String = vbNewLine & vbNewLine & vbNewLine & vbNewLine & vbNewLine
            sPrimeraCol = sPrimeraCol & vbNewLine & vbNewLine & vbNewLine & vbNewLine & vbNewLine & vbNewLine
            sPrimeraCol = sPrimeraCol & "          "
            sPrimeraCol = sPrimeraCol & strVisado
            sPrimeraCol = sPrimeraCol & "      " & strFecha

            Dim sSegundaCol As String = vbNewLine & vbNewLine
            sSegundaCol = sSegundaCol & "           "
            sSegundaCol = sSegundaCol & strNomColegiado

            Dim sTerceraCol As String = vbNewLine & vbNewLine & vbNewLine & vbNewLine
            sTerceraCol = sTerceraCol & "             "
            sTerceraCol = sTerceraCol & strColegiado

            lngX = 0
            lngY = 0

            'Asignamos el tamaño de página al documento
            Dim Documento As New Document(New Rectangle(180, 96), 0, 0, 0, 0)

            ' The paragraph starts empty, so all visible text comes from the three chunks added to
            ' it.
            Dim fuente As New iTextSharp.text.Paragraph(G, FontFactory.GetFont(itxtFuente, 3, BaseColor.DarkGray))
            Dim Imagen As iTextSharp.text.Image = iTextSharp.text.Image.GetInstance(strFichero)
            Dim ctnPri As New Chunk(sPrimeraCol, FontFactory.GetFont(itxtFuente, intTamLetra, BaseColor.DarkGray))
            Dim cntSeg As New Chunk(sSegundaCol, FontFactory.GetFont(itxtFuente, intTamLetra, BaseColor.DarkGray))
            Dim cntTer As New Chunk(sTerceraCol, FontFactory.GetFont(itxtFuente, intTamLetra, BaseColor.DarkGray))
            Dim destino As iTextSharp.text.pdf.PdfWriter = iTextSharp.text.pdf.PdfWriter.GetInstance(Documento, New FileStream(strDocumentoDestino, FileMode.Create))

            Documento.Open()

            fuente.Add(ctnPri)
            fuente.Add(cntSeg)
            fuente.Add(cntTer)

            Imagen.ScaleAbsoluteWidth(180)
            Imagen.ScaleAbsoluteHeight(96)
            Imagen.SetAbsolutePosition(0, 0)

            Documento.Add(Imagen)
            Documento.Add(fuente)
            Documento.Close()
            GC.Collect()
        Catch ex As Exception
            GenerarSello2 = "ERROR : " & ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Builds a 180 by 124 point stamp with the image as background. The date follows fifteen blank
    ''' lines in a font 2 points larger, and the entry and exit values are centred in 7-character
    ''' slots in a second block.
    ''' </summary>
    Function GenerarSelloEntSal(ByVal strFecha As String, ByVal strENTRADA As String, ByVal strSALIDA As String, ByVal strFichero As String, ByVal strDocumentoDestino As String, ByVal intTamLetra As Single, ByVal itxtFuente As String) As String
        Try
            Dim lngX As Long
            Dim lngY As Long

            ' Estas serían las zonas de texto.
            'SELLO DE FECHA DE CONEXIÓN DEL PORTAL - lugar de nacimiento ?????
            'SELLO DE FECHA, INICIO - FIN DEL PORAL - vigencia
            'SELLO DEL COLEGIADO CODIGO Y NOMBRE.
            Dim G As String = ""
            Dim largo As Integer
            Dim intLargoTexto As Integer
            Dim vA As Integer

            Dim sPrimeraCol As String = vbNewLine & vbNewLine & vbNewLine & vbNewLine & vbNewLine & vbNewLine & vbNewLine & vbNewLine & vbNewLine

            sPrimeraCol = sPrimeraCol & vbNewLine & vbNewLine & vbNewLine & vbNewLine & vbNewLine & vbNewLine

            sPrimeraCol = sPrimeraCol & "     "
            sPrimeraCol = sPrimeraCol & strFecha


            largo = 7
            intLargoTexto = Len(strENTRADA)
            ' The left padding is half the spare room, rounded by CInt with ties going to the even
            ' integer. "AB" gives (7 - 2) / 2 = 2.5, which rounds to 2, so it becomes "  AB" and
            ' is then padded right to "  AB   ". A value longer than 7 characters gives a negative
            ' padding and is left unchanged by both pads.
            vA = CInt((largo - intLargoTexto) / 2)
            strENTRADA = strENTRADA.PadLeft(intLargoTexto + vA, " ").PadRight(largo, " ")

            intLargoTexto = Len(strSALIDA)
            vA = CInt((largo - intLargoTexto) / 2)
            ' The exit value is centred the same way: "ABC" becomes "  ABC  ".
            strSALIDA = strSALIDA.PadLeft(intLargoTexto + vA, " ").PadRight(largo, " ")

            Dim sSegundaCol As String = vbNewLine & vbNewLine & vbNewLine & vbNewLine
            sSegundaCol = sSegundaCol & vbNewLine & vbNewLine & vbNewLine & vbNewLine

            sSegundaCol = sSegundaCol & "  "
            sSegundaCol = sSegundaCol & strENTRADA
            sSegundaCol = sSegundaCol & " "
            sSegundaCol = sSegundaCol & strSALIDA

            lngX = 0
            lngY = 0

            'Asignamos el tamaño de página al documento
            Dim Documento As New Document(New Rectangle(180, 124), 0, 0, 0, 0)

            Dim fuente As New iTextSharp.text.Paragraph(G, FontFactory.GetFont(itxtFuente, 3, BaseColor.DarkGray))
            Dim Imagen As iTextSharp.text.Image = iTextSharp.text.Image.GetInstance(strFichero)
            Dim ctnPri As New Chunk(sPrimeraCol, FontFactory.GetFont(itxtFuente, intTamLetra + 2, BaseColor.DarkGray))
            Dim cntSeg As New Chunk(sSegundaCol, FontFactory.GetFont(itxtFuente, intTamLetra, BaseColor.DarkGray))

            Dim destino As iTextSharp.text.pdf.PdfWriter = iTextSharp.text.pdf.PdfWriter.GetInstance(Documento, New FileStream(strDocumentoDestino, FileMode.Create))

            Documento.Open()

            fuente.Add(ctnPri)
            fuente.Add(cntSeg)

            Imagen.ScaleAbsoluteWidth(180)
            Imagen.ScaleAbsoluteHeight(124)
            Imagen.SetAbsolutePosition(0, 0)

            Documento.Add(Imagen)
            Documento.Add(fuente)
            Documento.Close()
            GC.Collect()
        Catch ex As Exception
            GenerarSelloEntSal = "ERROR : " & ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Writes a 79 by 96 point PDF whose only content is the image strFichero stretched to fill the
    ''' page.
    ''' </summary>
    Function GenerarSelloRedondo(ByVal strFichero As String, ByVal strDocumentoDestino As String) As String
        Try
            Dim lngX As Long
            Dim lngY As Long

            ' Estas serían las zonas de texto.
            'SELLO DE FECHA DE CONEXIÓN DEL PORTAL - lugar de nacimiento ?????
            'SELLO DE FECHA, INICIO - FIN DEL PORAL - vigencia
            'SELLO DEL COLEGIADO CODIGO Y NOMBRE.

            lngX = 0
            lngY = 0

            'Asignamos el tamaño de página al documento
            Dim Documento As New Document(New Rectangle(79, 96), 0, 0, 0, 0)

            Dim Imagen As iTextSharp.text.Image = iTextSharp.text.Image.GetInstance(strFichero)
            Dim destino As iTextSharp.text.pdf.PdfWriter = iTextSharp.text.pdf.PdfWriter.GetInstance(Documento, New FileStream(strDocumentoDestino, FileMode.Create))

            Documento.Open()

            Imagen.ScaleAbsoluteWidth(79)
            Imagen.ScaleAbsoluteHeight(96)
            Imagen.SetAbsolutePosition(0, 0)

            Documento.Add(Imagen)
            Documento.Close()
            GC.Collect()
        Catch ex As Exception
            GenerarSelloRedondo = "ERROR : " & ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Rewrites strFichero to strDocumentoDestino with the same protection rule as SellarPagina. A
    ''' signed source, or one processed with bolAceptaProteccion, is copied in append mode without
    ''' encryption; otherwise a non-empty strClaveSAVE encrypts the copy with that owner password.
    ''' The result is Nothing on success and "ERROR : " plus the message on failure.
    ''' </summary>
    Function Securizar(ByVal strFichero As String, ByVal strDocumentoDestino As String, Optional ByVal strClaveSAVE As String = "", Optional ByVal bolAceptaProteccion As Boolean = False) As String
        Try
            Dim reader As PdfReader
            Dim stamper As PdfStamper
            Dim sFirmas As Object
            Dim encoding As System.Text.ASCIIEncoding


            encoding = New ASCIIEncoding
            reader = New PdfReader(strFichero)
            If Not bolAceptaProteccion Then
                sFirmas = reader.AcroFields.GetSignatureNames()

                ' sFirmas is typed Object, so Count is resolved at run time.
                If sFirmas.Count > 0 Then
                    bolAceptaProteccion = True
                End If
            End If

            If bolAceptaProteccion Then
                stamper = New PdfStamper(reader, _
                                New FileStream(strDocumentoDestino, _
                                FileMode.Create), reader.PdfVersion, bolAceptaProteccion)
            Else
                stamper = New PdfStamper(reader, _
                    New FileStream(strDocumentoDestino, _
                    FileMode.Create))
            End If

            reader.Close()

            If strClaveSAVE <> "" And Not bolAceptaProteccion Then
                ' ASCII encoding turns any non-ASCII character of the password into '?'.
                stamper.SetEncryption(Nothing, encoding.GetBytes(strClaveSAVE), -1052, True)
            End If

            stamper.Close()

            'CERRAR ARCHIVOS.
            System.GC.SuppressFinalize(reader)
            System.GC.SuppressFinalize(stamper)
            reader = Nothing
            stamper = Nothing

            GC.Collect()
        Catch ex As Exception
            Securizar = "ERROR : " & ex.Message
        End Try
    End Function

End Class
