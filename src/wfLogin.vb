Imports System.Windows.Forms

Public Class wfLogin

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Application.Exit()
    End Sub

    Private Sub wfLogin_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub btnLogin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLogin.Click
        Dim dsConfig As New DataSet
        Dim rwUsuario As DataRow = Nothing
        ' ReadXml throws if the file is missing, so Configuracion.xml must sit beside the
        ' executable.
        dsConfig.ReadXml(New IO.FileInfo(Application.ExecutablePath).DirectoryName & "\Configuracion.xml")
        ' The user and key are checked against Configuracion.xml as frmUsuarios stores them. While
        ' it keeps no user, access stays open so that the first one can be added.
        If IsNothing(dsConfig.Tables("tblUsuarios")) = False AndAlso dsConfig.Tables("tblUsuarios").Rows.Count > 0 Then
            For Each rw As DataRow In dsConfig.Tables("tblUsuarios").Rows
                ' The user name is compared upper-cased and trimmed, and the key by its
                ' CalcularHash value with single quotes doubled; the loop does not stop at a
                ' match, so the last matching row wins.
                If rw.Item("Usuario").ToString = txtUsuario.Text.ToUpper.Trim AndAlso rw.Item("Clave").ToString = macFunciones.CalcularHash(txtclave.Text.Trim).Replace("'", "''") Then rwUsuario = rw
            Next
            If IsNothing(rwUsuario) Then
                MsgBox("Usuario o clave incorrectos.", MsgBoxStyle.Critical)
                Exit Sub
            End If
            strUsuario = rwUsuario.Item("Usuario")
            strNombre = rwUsuario.Item("Nombre").ToString
            ' Admin rights follow from the eMail field alone: any value containing @ sets
            ' bolAdmin.
            bolAdmin = InStr(rwUsuario.Item("eMail").ToString, "@") > 0
        End If
        Dim f As New ZENLARO

        f.Show()
        Me.Close()

    End Sub

    Private Sub txtclave_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtclave.KeyDown
        If e.KeyData = Keys.Enter Then
            btnLogin_Click(btnLogin, Nothing)
        End If

    End Sub

End Class
