' Stand-in for Windows' certificate chooser, which Mono does not implement: compiled into ZENLARO
' only off Windows. SelectFromCollection shows no dialog and takes the first certificate offered.
Namespace Global.System.Security.Cryptography.X509Certificates
    Public NotInheritable Class X509Certificate2UI
        Public Shared Function SelectFromCollection(ByVal certificates As X509Certificate2Collection, ByVal title As String, ByVal message As String, ByVal selectionFlag As X509SelectionFlag) As X509Certificate2Collection
            Dim seleccion As New X509Certificate2Collection
            If certificates.Count > 0 Then seleccion.Add(certificates(0))
            Return seleccion
        End Function
    End Class
End Namespace
