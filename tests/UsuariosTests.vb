Imports System.IO
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Each test drives a shown frmUsuarios through its controls and then reads Configuracion.xml from
''' disk. The assertions therefore check what the form saved, not what it holds in memory.
''' </summary>
Public Class UsuariosTests
    Implements IDisposable

    ' The program keeps Configuracion.xml beside its executable: here, the test host.
    Friend Shared ReadOnly fichero As String = Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), "Configuracion.xml")
    Private ReadOnly ventana As New Global.ZENLARO.frmUsuarios

    Public Sub New()
        ' xUnit runs the constructor before every test, so each test starts from the template
        ' copied over any earlier file.
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Configuracion.xml"), fichero, True)
        ' Showing the form raises its Load event before the test touches the controls.
        ventana.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ventana.Dispose()
        ' Deleting the file after each test keeps one test's users out of the next.
        File.Delete(fichero)
    End Sub

    Private Sub Guardar(ByVal usuario As String, ByVal clave As String, ByVal nombre As String, ByVal administrador As Boolean)
        ventana.Button2.PerformClick()
        ventana.txtUsuario.Text = usuario
        ventana.txtClave.Text = clave
        ventana.txtNombre.Text = nombre
        ventana.chkAdministrador.Checked = administrador
        ventana.btnOk.PerformClick()
    End Sub

    Private Function Usuarios() As DataTable
        Dim ds As New DataSet
        ' A fresh DataSet is read each time, so every assertion reflects the saved file.
        ds.ReadXml(fichero)
        Return ds.Tables("tblUsuarios")
    End Function

    <Fact>
    Public Sub GuardaActualizaYEliminaUsuariosEnConfiguracion()
        ' Names and keys are trimmed and names are upper-cased: " ana " is stored as ANA, and "
        ' clave1 " hashes like clave1.
        Guardar(" ana ", " clave1 ", "Ana Pérez", False)
        Guardar("luis", "clave2", "Luis Gil", True)

        Dim tabla As DataTable = Usuarios()
        Assert.Equal({"ANA", "LUIS"}, tabla.Rows.Cast(Of DataRow).Select(Function(r) r("Usuario").ToString()))
        Assert.Equal(Global.ZENLARO.macFunciones.CalcularHash("clave1"), tabla.Rows(0)("Clave"))
        Assert.Equal(Now.ToShortDateString, tabla.Rows(0)("FechaAlta"))
        Assert.Equal({"ANA", "LUIS"}, ventana.grUsuarios.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells("Usuario").Value.ToString()))

        ' The same name in other case updates its row.
        Guardar("Ana", "clave3", "Ana Gil", False)
        tabla = Usuarios()
        Assert.Equal(2, tabla.Rows.Count)
        Assert.Equal("Ana Gil", tabla.Rows(0)("Nombre"))
        Assert.Equal(Global.ZENLARO.macFunciones.CalcularHash("clave3"), tabla.Rows(0)("Clave"))

        ' Selecting a row fills the fields; Eliminar Usuario removes that user.
        ventana.grUsuarios.CurrentCell = ventana.grUsuarios.Rows(1).Cells(0)
        Assert.Equal("LUIS", ventana.txtUsuario.Text)
        Assert.Equal("Luis Gil", ventana.txtNombre.Text)
        ' Saving the selected row without retyping its key keeps the stored key.
        ventana.btnOk.PerformClick()
        Assert.Equal(Global.ZENLARO.macFunciones.CalcularHash("clave2"), Usuarios().Rows(1)("Clave"))
        ' Button1 deletes the user shown in txtUsuario, leaving only ANA in the file and one row
        ' in the grid.
        ventana.Button1.PerformClick()
        Assert.Equal({"ANA"}, Usuarios().Rows.Cast(Of DataRow).Select(Function(r) r("Usuario").ToString()))
        Assert.Equal(1, ventana.grUsuarios.Rows.Count)
    End Sub

    <Fact>
    Public Sub UnUsuarioSinClaveNoImpideGuardarOtros()
        ' An empty key is accepted for luis, and ana is still saved after him, in that order.
        Guardar("luis", "", "Luis Gil", False)
        Guardar("ana", "clave1", "Ana Pérez", False)
        Assert.Equal({"LUIS", "ANA"}, Usuarios().Rows.Cast(Of DataRow).Select(Function(r) r("Usuario").ToString()))
    End Sub

    <Fact>
    Public Sub EliminarSinTablaDeUsuariosNoFalla()
        ' A DataSet with no tblUsuarios table. Deleting must not throw.
        File.WriteAllText(fichero, "<NewDataSet />")
        Using otra As New Global.ZENLARO.frmUsuarios
            otra.Show()
            otra.txtUsuario.Text = "ana"
            otra.Button1.PerformClick()
        End Using
    End Sub

    <Fact>
    Public Sub ElAdministradorLlevaArrobaEnEMailYElConmutadorLoMuestra()
        Guardar("luis", "clave2", "Luis Gil", True)
        Assert.Equal("Administrador", ventana.chkAdministrador.Text)
        Guardar("ana", "clave1", "Ana Pérez", False)
        Assert.Equal("Usuario", ventana.chkAdministrador.Text)
        ' The administrator's eMail column holds @, and the ordinary user's is empty.
        Assert.Equal({"@", ""}, Usuarios().Rows.Cast(Of DataRow).Select(Function(r) r("eMail").ToString()))

        ' Selecting each row sets the check box from that row's @.
        ventana.grUsuarios.CurrentCell = ventana.grUsuarios.Rows(0).Cells(0)
        Assert.True(ventana.chkAdministrador.Checked)
        ventana.grUsuarios.CurrentCell = ventana.grUsuarios.Rows(1).Cells(0)
        Assert.False(ventana.chkAdministrador.Checked)
    End Sub

End Class
