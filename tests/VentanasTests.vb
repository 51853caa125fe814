Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Login and main-window tests. Each starts from the template Configuracion.xml, copied to the path
''' UsuariosTests uses.
''' </summary>
Public Class VentanasTests

    Private ReadOnly fichero As String = UsuariosTests.fichero

    Public Sub New()
        IO.File.Copy(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Configuracion.xml"), fichero, True)
    End Sub

    <Fact>
    Public Sub AccederAbreLaVentanaDeFirmaYCierraLaBienvenida()
        ' With the configuration as copied and no user or key typed, Acceder disposes the welcome
        ' form and opens exactly one ZENLARO form.
        Dim bienvenida As New Global.ZENLARO.wfLogin
        bienvenida.Show()
        bienvenida.btnLogin.PerformClick()
        Assert.True(bienvenida.IsDisposed)
        Dim firma As Global.ZENLARO.ZENLARO = Application.OpenForms.OfType(Of Global.ZENLARO.ZENLARO)().Single()
        Assert.True(firma.Visible)
        Assert.Equal("Usuarios", firma.UsuariosToolStripMenuItem.Text)
        firma.Close()
    End Sub

    <Fact>
    Public Sub ConUsuariosGuardadosAccederPideSuUsuarioYClave()
        Dim ds As New DataSet
        ds.ReadXml(fichero)
        ' Values are added in this order: user, hashed key, name, date and eMail. The @ makes ANA
        ' an administrator, as UsuariosTests shows.
        ds.Tables("tblUsuarios").Rows.Add("ANA", Global.ZENLARO.macFunciones.CalcularHash("clave1"), "Ana Pérez", Now.ToShortDateString, "@")
        ds.WriteXml(fichero)
        ' A wrong key shows a message, which the timer closes, and the welcome window stays.
        Dim bienvenida As New Global.ZENLARO.wfLogin
        bienvenida.Show()
        bienvenida.txtUsuario.Text = "ana"
        bienvenida.txtclave.Text = "otra"
        ' The WinForms timer ticks on this thread while the message box's modal loop runs. Its
        ' Enter closes the box, so PerformClick can return.
        Dim cerrarMensaje As New Timer With {.Interval = 300}
        AddHandler cerrarMensaje.Tick, Sub() SendKeys.Send("{ENTER}")
        cerrarMensaje.Start()
        bienvenida.btnLogin.PerformClick()
        cerrarMensaje.Stop()
        Assert.False(bienvenida.IsDisposed)
        Assert.Empty(Application.OpenForms.OfType(Of Global.ZENLARO.ZENLARO)())
        bienvenida.Dispose()

        bienvenida = New Global.ZENLARO.wfLogin
        bienvenida.Show()
        bienvenida.txtUsuario.Text = "ana"
        ' Spaces around the key are trimmed before hashing, so this matches the stored clave1.
        bienvenida.txtclave.Text = " clave1 "
        bienvenida.btnLogin.PerformClick()
        Assert.True(bienvenida.IsDisposed)
        Assert.Equal("ANA", Global.ZENLARO.macFunciones.strUsuario)
        Assert.True(Global.ZENLARO.macFunciones.bolAdmin)
        Application.OpenForms.OfType(Of Global.ZENLARO.ZENLARO)().Single().Close()
    End Sub

    <Fact>
    Public Sub ElBotonDeArribaALaDerechaTerminaElPrograma()
        Dim bienvenida As New Global.ZENLARO.wfLogin
        bienvenida.Show()
        ' Button1 closes every open form, not only this one.
        bienvenida.Button1.PerformClick()
        Assert.Empty(Application.OpenForms)
    End Sub

    <Fact>
    Public Sub ElDestinoSigueAlOrigenYSeBloqueaMientrasEstaMarcado()
        Using firma As New Global.ZENLARO.ZENLARO
            firma.Show()
            firma.txtSave.Text = "/tmp/otro.pdf"
            ' Checking chkOrigen empties the destination. From then on, the destination copies
            ' each new origin and stays disabled along with its button.
            firma.chkOrigen.Checked = True
            Assert.Equal("", firma.txtSave.Text)
            firma.txtFicheroOrigen.Text = "/tmp/origen.pdf"
            Assert.Equal("/tmp/origen.pdf", firma.txtSave.Text)
            Assert.False(firma.txtSave.Enabled)
            Assert.False(firma.btnSave.Enabled)
            ' Unchecked, the destination keeps its last value and no longer follows the origin.
            firma.chkOrigen.Checked = False
            firma.txtFicheroOrigen.Text = "/tmp/nuevo.pdf"
            Assert.Equal("/tmp/origen.pdf", firma.txtSave.Text)
            Assert.True(firma.txtSave.Enabled)
            Assert.True(firma.btnSave.Enabled)
        End Using
    End Sub

End Class
