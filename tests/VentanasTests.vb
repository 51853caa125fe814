Imports System.Windows.Forms
Imports Xunit

Public Class VentanasTests

    <Fact>
    Public Sub AccederAbreLaVentanaDeFirmaYCierraLaBienvenida()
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
    Public Sub ElBotonDeArribaALaDerechaTerminaElPrograma()
        Dim bienvenida As New Global.ZENLARO.wfLogin
        bienvenida.Show()
        bienvenida.Button1.PerformClick()
        Assert.Empty(Application.OpenForms)
    End Sub

    <Fact>
    Public Sub ElDestinoSigueAlOrigenYSeBloqueaMientrasEstaMarcado()
        Using firma As New Global.ZENLARO.ZENLARO
            firma.Show()
            firma.txtSave.Text = "/tmp/otro.pdf"
            firma.chkOrigen.Checked = True
            Assert.Equal("", firma.txtSave.Text)
            firma.txtFicheroOrigen.Text = "/tmp/origen.pdf"
            Assert.Equal("/tmp/origen.pdf", firma.txtSave.Text)
            Assert.False(firma.txtSave.Enabled)
            Assert.False(firma.btnSave.Enabled)
            firma.chkOrigen.Checked = False
            firma.txtFicheroOrigen.Text = "/tmp/nuevo.pdf"
            Assert.Equal("/tmp/origen.pdf", firma.txtSave.Text)
            Assert.True(firma.txtSave.Enabled)
            Assert.True(firma.btnSave.Enabled)
        End Using
    End Sub

End Class
