' Signs a file with the certificate of a .pfx file through macTSP.SignMsg, time-stamped by a TSA,
' and writes the CMS signature beside it as FILE.p7s.
' FirmaTSP.exe FILE PFX PFX_PASSWORD TSA_URL [TSA_USER TSA_PASSWORD]
Imports System.IO
Imports System.Security.Cryptography.X509Certificates
Imports ZENLARO.macTimeStamp.macTimeStamp

Module FirmaTSP

    Sub Main(ByVal args As String())
        Dim certificado As New X509Certificate2(args(1), args(2), X509KeyStorageFlags.Exportable)
        Dim usuario As String = If(args.Length > 5, args(4), "")
        Dim clave As String = If(args.Length > 5, args(5), "")
        Dim firma As Byte() = macTSP.SignMsg(File.ReadAllBytes(args(0)), certificado, False, args(3), usuario, clave, "")
        File.WriteAllBytes(args(0) & ".p7s", firma)
        Console.WriteLine("Firmado: " & args(0) & ".p7s")
    End Sub

End Module
