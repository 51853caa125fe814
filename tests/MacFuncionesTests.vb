Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class MacFuncionesTests

    <Fact>
    Public Sub CalcularHashLeeComoUtf8LosBytesMd5YDejaVacioElTextoVacio()
        ' CalcularHash decodes the 16 MD5 bytes as UTF-8, so bytes that are not valid UTF-8 become
        ' replacement characters. The expected value repeats that same decoding.
        Dim esperado As String = Encoding.UTF8.GetString(MD5.Create().ComputeHash(Encoding.UTF8.GetBytes("clave1")))
        Assert.Equal(esperado, Global.ZENLARO.macFunciones.CalcularHash("clave1"))
        ' Empty text and Nothing both give an empty string rather than a hash.
        Assert.Equal("", Global.ZENLARO.macFunciones.CalcularHash(""))
        Assert.Equal("", Global.ZENLARO.macFunciones.CalcularHash(Nothing))
    End Sub

    <Fact>
    Public Sub ExtreuFitxerEscribeSobreUnFicheroAnterior()
        Dim destino As String = Path.GetTempFileName()
        ' The old five bytes outnumber the three written, so reading back exactly three shows the
        ' file is replaced rather than overwritten in place.
        File.WriteAllBytes(destino, New Byte() {9, 9, 9, 9, 9})
        Assert.True(Global.ZENLARO.macFunciones.bolExtreuFitxer(New Byte() {1, 2, 3}, destino))
        Assert.Equal(New Byte() {1, 2, 3}, File.ReadAllBytes(destino))
        File.Delete(destino)
    End Sub

End Class
