' Provides a form that signs a chosen PDF and writes the result to a chosen or identical path.
' Firmar writes the embedded itextsharp library beside the executable and runs two clsPrinoniaPDF
' calls through an intermediate ".SELLADO" file. bolLimpia then removes that library and any
' "*.ADATEMP" leftovers, and it also runs on load, on dispose and after failures. A shared module
' holds the file-extraction, hashing and cleanup helpers.
Imports System.Security
Imports System.Security.Cryptography
Imports System.IO

Public Class ZENLARO

    Private Sub ELNERIA_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        bolLimpia()
    End Sub

    Private Sub ELNERIA_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        bolLimpia()
        ' Each deletion is wrapped on its own, so one locked file does not stop the remaining
        ' files from being removed.
        Dim arrayArchivos As String() = Directory.GetFiles(New FileInfo(Application.ExecutablePath).DirectoryName, "*.ADATEMP")
        For i As Integer = 0 To arrayArchivos.Length - 1
            Try
                File.Delete(arrayArchivos(i))
            Catch ex As Exception
            End Try
        Next
    End Sub

    Private Sub btnExaminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExaminar.Click

        dlgOpen.ShowDialog()
        If dlgOpen.FileName <> "" Then
            txtFicheroOrigen.Text = dlgOpen.FileName
        End If

    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click

        dlgSave.ShowDialog()
        If dlgSave.FileName <> "" Then
            txtSave.Text = dlgSave.FileName
        End If

    End Sub

    ''' <summary>
    ''' While chkOrigen is ticked, the destination follows the source path, so the signed output
    ''' replaces the original file.
    ''' </summary>
    Private Sub txtFicheroOrigen_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSave.TabIndexChanged, txtFicheroOrigen.TextChanged
        If chkOrigen.Checked Then
            txtSave.Text = sender.text
        End If
    End Sub

    Private Sub UsuariosToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UsuariosToolStripMenuItem.Click
        Dim f As New frmUsuarios
        f.ShowDialog()
    End Sub

    Private Sub chkOrigen_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkOrigen.CheckedChanged
        ' The destination controls are enabled only while the box is unticked; for example,
        ' ticking it disables both and copies the source path across.
        btnSave.Enabled = sender.checked = False
        txtSave.Enabled = sender.checked = False
        If sender.checked Then
            txtSave.Text = txtFicheroOrigen.Text
        End If
    End Sub

    Private Sub BFirmar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BFirmar.Click
        Firmar()
    End Sub

    Private Sub Firmar()
        Try
            ' The library bytes are written out again on every signing, because bolLimpia removes
            ' the file after each success or failure.
            bolExtreuFitxer(My.Resources.itextsharp, New FileInfo(Application.ExecutablePath).DirectoryName & "\itextsharp.dll")
            Dim objImportPDF As New clsPrinoniaPDF

            ' Securizar writes to the destination path plus ".SELLADO". FirmarInvisible then reads
            ' that intermediate file and writes the final destination, so the order of the two
            ' calls matters.
            Dim ret As String = objImportPDF.Securizar(txtFicheroOrigen.Text, txtSave.Text & ".SELLADO", "firmante@colegio.example", False)
            ret = objImportPDF.FirmarInvisible(txtSave.Text & ".SELLADO", txtSave.Text, "Colegio Profesional de Ejemplo", False)
            GC.SuppressFinalize(objImportPDF)
            objImportPDF = Nothing
            bolLimpia()
            File.Delete(txtSave.Text & ".SELLADO")

            MsgBox("El documento se ha firmado correctamente en : " & txtSave.Text, MsgBoxStyle.Information)
        Catch ex As Exception
            bolLimpia()
            ' The intermediate file may not exist if the failure happened before Securizar wrote
            ' it, hence the existence check before deleting.
            If File.Exists(txtSave.Text & ".SELLADO") Then
                File.Delete(txtSave.Text & ".SELLADO")
            End If
            MsgBox("Error en la operación: " & vbCrLf & ex.Message, MsgBoxStyle.Critical)
        End Try
        GC.Collect()
    End Sub
End Class

Module macFunciones
    Public strUsuario As String
    Public bolAdmin As Boolean
    Public strNombre As String

    ''' <summary>
    ''' Returns True once the bytes are written. Any exception leaves the Boolean at its default, so
    ''' the function returns False.
    ''' </summary>
    Public Function bolExtreuFitxer(ByVal byNombreRecurso() As Byte, ByVal strDestino As String) As Boolean
        Try
            ' An existing file must be removed first, because FileMode.CreateNew throws when the
            ' target already exists.
            If File.Exists(strDestino) Then
                File.Delete(strDestino)
            End If
            Dim fichero As FileStream = New FileStream(strDestino, FileMode.CreateNew, FileAccess.ReadWrite)
            fichero.Write(byNombreRecurso, 0, byNombreRecurso.Length)
            fichero.Close()
            fichero.Dispose()
            GC.SuppressFinalize(fichero)
            fichero = Nothing
            Return True
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Hashes the UTF-8 bytes with MD5 and decodes the 16 result bytes back as UTF-8 text. Empty
    ''' input skips hashing and returns "".
    ''' </summary>
    Public Function CalcularHash(ByVal Texto As String) As String
        Dim md5 As New System.Security.Cryptography.MD5CryptoServiceProvider
        Dim byTextoUnicode() As Byte, byResultado() As Byte
        CalcularHash = ""
        If Texto <> "" Then
            byTextoUnicode = System.Text.Encoding.UTF8.GetBytes(Texto)
            byResultado = md5.ComputeHash(byTextoUnicode)
            CalcularHash = System.Text.Encoding.UTF8.GetString(byResultado)
        End If
    End Function

    ''' <summary>
    ''' Every step swallows its own exceptions, so cleanup never raises to the caller.
    ''' </summary>
    Public Sub bolLimpia()
        Try
            Dim strArchivoOriginalSinImagen As String
            ' A fresh GUID gives the fallback move a target name in the Temp folder that will not
            ' collide with an existing file.
            strArchivoOriginalSinImagen = Guid.NewGuid.ToString
            Try
                Dim arrayArchivos As String() = Directory.GetFiles(New FileInfo(Application.ExecutablePath).DirectoryName, "*.ADATEMP")
                For i As Integer = 0 To arrayArchivos.Length - 1
                    Try
                        If Not New FileInfo(arrayArchivos(i)).Name = "Configuracion.xml" And Not New FileInfo(arrayArchivos(i)).Name = "ELNERIA.exe" Then File.Delete(arrayArchivos(i))
                    Catch ex As Exception
                    End Try
                Next
                File.Delete(New FileInfo(Application.ExecutablePath).DirectoryName & "\itextsharp.dll")
            Catch ex As Exception
            End Try
            ' This runs even when the direct delete above succeeded; in that case MoveTo throws on
            ' the missing file and the error is ignored. If the direct delete failed, the library
            ' is moved into Temp and deleted there.
            Try
                Dim fileIp As New FileInfo(New FileInfo(Application.ExecutablePath).DirectoryName & "\itextsharp.dll")
                fileIp.MoveTo(Environment.GetEnvironmentVariable("Temp") & "\" & strArchivoOriginalSinImagen & ".XML")
                File.Delete(Environment.GetEnvironmentVariable("Temp") & "\" & strArchivoOriginalSinImagen & ".XML")
            Catch ex As Exception
            End Try
        Catch ex As Exception
        End Try
    End Sub
End Module
