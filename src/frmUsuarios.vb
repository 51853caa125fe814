' Keeps the user list in the tblUsuarios table of Configuracion.xml, beside the executable, and
' shows it in grUsuarios. Selecting a grid row loads that user into the text boxes. OK creates or
' updates the user whose name matches txtUsuario, Button1 deletes it and Button2 clears the form.
' Each save or delete rewrites the whole file, then CargaGrid rereads it and replaces the shared
' dsConfig.
Imports System.IO
Public Class frmUsuarios

    ''' <summary>
    ''' Replaced on every read. Button1 and the selection handler see whatever the last CargaGrid
    ''' loaded.
    ''' </summary>
    Dim dsConfig As New DataSet

    Private Sub frmUsuarios_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        CargaGrid()
    End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Dim rwUsuario As DataRow
        Dim Tbl As DataTable
        Button1.Enabled = True
        dsConfig = New DataSet
        dsConfig.ReadXml(New FileInfo(Application.ExecutablePath).DirectoryName & "\Configuracion.xml")
        If IsNothing(dsConfig.Tables("tblUsuarios")) = False Then
            Tbl = dsConfig.Tables("tblUsuarios")
        Else
            ' With no user table in the file, one is built with five untyped columns, so the first
            ' save creates it.
            Tbl = New DataTable("tblUsuarios")
            Tbl.Columns.Add("Usuario")
            Tbl.Columns.Add("Clave")
            Tbl.Columns.Add("Nombre")
            Tbl.Columns.Add("FechaAlta")
            Tbl.Columns.Add("eMail")
            dsConfig.Tables.Add(Tbl)
        End If
        ' Matching ignores case and trims only the typed name, so "ana " matches a stored "ANA".
        ' If several rows match, the last one is used.
        For i = 0 To Tbl.Rows.Count - 1
            If Tbl.Rows(i).Item("Usuario").ToString.ToUpper = txtUsuario.Text.ToUpper.Trim Then rwUsuario = Tbl.Rows(i)
        Next
        If IsNothing(rwUsuario) Then rwUsuario = Tbl.NewRow
        rwUsuario.Item("Usuario") = txtUsuario.Text.ToUpper.Trim
        ' The hash is taken from the trimmed text, and any single quote in it is doubled before
        ' storing; an empty key is stored as "", so the file keeps its Clave column. A key left as
        ' the selected row showed it is that row's stored hash and is kept.
        If rwUsuario.RowState = DataRowState.Detached OrElse txtClave.Text <> rwUsuario.Item("Clave").ToString Then rwUsuario.Item("Clave") = macFunciones.CalcularHash(txtClave.Text.Trim).Replace("'", "''")
        rwUsuario.Item("Nombre") = txtNombre.Text
        ' Text that IsDate accepts is stored as typed; anything else stores the current date and
        ' time.
        rwUsuario.Item("FechaAlta") = IIf(IsDate(txtFecha.Text), txtFecha.Text, Now())
        ' The eMail column only carries the administrator flag. The selection handler sets the
        ' checkbox when the value contains "@".
        rwUsuario.Item("eMail") = IIf(chkAdministrador.Checked, "@", "")

        ' A Detached row is new and gets added before writing. A row found in the file is written
        ' whatever its state.
        If rwUsuario.RowState = DataRowState.Detached Then Tbl.Rows.Add(rwUsuario)
        dsConfig.WriteXml(New FileInfo(Application.ExecutablePath).DirectoryName & "\Configuracion.xml")
        CargaGrid()
    End Sub

    ''' <summary>
    ''' Button1 stays disabled after clearing until the next OK click enables it again.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        txtUsuario.Text = ""
        txtClave.Text = ""
        txtNombre.Text = ""
        txtFecha.Text = Now.ToShortDateString
        chkAdministrador.Checked = False
        chkAdministrador.Text = "Usuario"
        txtUsuario.Focus()
        Button1.Enabled = False
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If IsNothing(dsConfig.Tables("tblUsuarios")) Then Exit Sub
        For i = 0 To dsConfig.Tables("tblUsuarios").Rows.Count - 1
            ' Exit For is needed: CargaGrid has replaced dsConfig, so the loop index no longer
            ' refers to the table being walked.
            Try : If dsConfig.Tables("tblUsuarios").Rows(i).Item("Usuario").ToString.ToUpper = txtUsuario.Text.ToUpper.Trim Then
                    dsConfig.Tables("tblUsuarios").Rows(i).Delete()
                    dsConfig.WriteXml(New FileInfo(Application.ExecutablePath).DirectoryName & "\Configuracion.xml")
                    CargaGrid()
                    Exit For
                End If : Catch ex As Exception : MsgBox("Error en la operación: " & vbCrLf & ex.Message, MsgBoxStyle.Critical) : End Try
        Next
    End Sub

    Sub CargaGrid()
        dsConfig = New DataSet
        dsConfig.ReadXml(New FileInfo(Application.ExecutablePath).DirectoryName & "\Configuracion.xml")
        ' Only the designer's columns are shown, and Clave is never displayed. The loop below
        ' copies values by index, so grid row i must be table row i.
        grUsuarios.AutoGenerateColumns = False
        ' With no tblUsuarios table, the Rows access throws and the error is silently dropped.
        Try
            grUsuarios.DataSource = dsConfig
            grUsuarios.DataMember = "tblUsuarios"
            For i = 0 To dsConfig.Tables("tblUsuarios").Rows.Count - 1
                grUsuarios.Rows(i).Cells("Usuario").Value = dsConfig.Tables("tblUsuarios").Rows(i).Item("Usuario")
                grUsuarios.Rows(i).Cells("Nombre").Value = dsConfig.Tables("tblUsuarios").Rows(i).Item("Nombre")
                grUsuarios.Rows(i).Cells("FechaAlta").Value = dsConfig.Tables("tblUsuarios").Rows(i).Item("FechaAlta")
            Next
        Catch ex As Exception
        End Try
    End Sub

    Private Sub grUsuarios_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles grUsuarios.SelectionChanged
        Try
            ' Cells 0, 1 and 2 of the selection are read as user, name and date, so the columns
            ' must be in that order.
            If grUsuarios.SelectedCells.Count > 0 AndAlso IsNothing(grUsuarios.SelectedCells(0).Value) = False Then
                For i = 0 To dsConfig.Tables("tblUsuarios").Rows.Count - 1
                    If dsConfig.Tables("tblUsuarios").Rows(i).Item("Usuario").ToString.ToUpper = grUsuarios.SelectedCells(0).Value.ToUpper.Trim Then
                        txtUsuario.Text = grUsuarios.SelectedCells(0).Value
                        txtNombre.Text = grUsuarios.SelectedCells(1).Value
                        txtFecha.Text = grUsuarios.SelectedCells(2).Value
                        ' The stored hash goes into txtClave. OK compares the box against it to
                        ' decide whether to rehash.
                        txtClave.Text = dsConfig.Tables("tblUsuarios").Rows(i).Item("Clave")
                        chkAdministrador.Checked = InStr(dsConfig.Tables("tblUsuarios").Rows(i).Item("eMail"), "@") > 0
                    End If
                Next
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub chkAdministrador_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAdministrador.CheckedChanged
        ' The handler is late-bound through sender, so the label always follows the check state.
        sender.Text = IIf(sender.checked, "Administrador", "Usuario")
    End Sub

End Class
