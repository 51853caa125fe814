' Produces CMS signatures whose signer entries carry an RFC 3161 timestamp from a remote timestamp
' authority. SignMsg first signs the message with the .NET Pkcs classes and then reopens the
' result with BouncyCastle. For each signer it hashes the signature value with SHA-1 and passes
' that hash to GetTimestampToken. GetTimestampToken builds the request, sends its bytes through
' GetTSAResponse as an HTTP POST, checks the reply and returns the encoded token. SignMsg then
' stores that token as an unsigned attribute of the signer.
Imports System.Collections
Imports System.IO
Imports System.Net
Imports Org.BouncyCastle.Math
Imports Org.BouncyCastle.Tsp
Imports Org.BouncyCastle.Cms
Imports Org.BouncyCastle.Asn1
Imports Org.BouncyCastle.Asn1.Cms
Imports Org.BouncyCastle.Asn1.X509
Imports Org.BouncyCastle.Security
Imports Org.BouncyCastle.Asn1.Cmp
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography.Pkcs

Namespace macTimeStamp.macTimeStamp
Public Class macTSP
    ''' <summary>
    ''' Attribute type under which SignMsg attaches each timestamp token; it is used both for the
    ''' Attribute itself and as the dictionary key.
    ''' </summary>
    Private Const ID_TIME_STAMP_TOKEN As String = "1.2.840.113549.1.9.16.2.14"


    'Get Timestamtoken from a tsa service
    Public Shared Function GetTimestampToken(ByVal tsaURL As String, ByVal tsaUserName As String, _
                                        ByVal tsaPassword As String, ByVal imprint As Byte(), ByVal strCodPoliza As String) As Byte()

        Dim tsq As TimeStampRequest
        Dim tsp As TimeStampResponse
        Dim imp As Byte()
        Dim tok As Byte()
        Dim tst As TimeStampToken
        Dim fi As PkiFailureInfo
        Dim state As Integer
        'Generate TSA request
        Dim tsqGenerator As TimeStampRequestGenerator = New TimeStampRequestGenerator()
        ' Asks the authority to include its certificate in the token, so the token can be checked
        ' without fetching that certificate separately.
        tsqGenerator.SetCertReq(True)
        ' Random positive nonce of up to 63 bits, so it lies between 0 and 2^63-1; Validate
        ' rejects a response that does not carry it back.
        Dim nonce As BigInteger = New BigInteger(63, New SecureRandom())
        ' The imprint is declared as SHA-1, so the caller must pass a 20-byte SHA-1 digest, as
        ' SignMsg does.
        tsq = tsqGenerator.Generate(X509ObjectIdentifiers.IdSha1.Id, imprint, nonce)
        imp = tsq.GetEncoded()
        'Get TSA response with timestamp token
        tok = GetTSAResponse(tsaURL, tsaUserName, tsaPassword, imp)
        tsp = New TimeStampResponse(tok)
        ' Throws when a returned token does not match this request, for example a different nonce
        ' or imprint, so a mismatched reply never reaches the checks below.
        tsp.Validate(tsq)

        Try
            fi = tsp.GetFailInfo()
            ' IIf evaluates both branches, so when there is no failure info fi.IntValue throws and
            ' the empty Catch falls through to the token check; only a nonzero failure value
            ' returns Nothing here.
            state = IIf(IsNothing(fi), 0, fi.IntValue)
            If state <> 0 Then
                Return Nothing
            End If
        Catch ex As Exception
        End Try

        tst = tsp.TimeStampToken
        ' A response can come without a token, for example when it is not granted; Nothing is
        ' returned and SignMsg turns that into an exception.
        If (IsNothing(tst)) Then
            Return Nothing
        End If
        Return tsp.TimeStampToken.GetEncoded()


    End Function

    Protected Shared Function GetTSAResponse(ByVal tsaURL As String, ByVal tsaUserName As String, _
                                        ByVal tsaPassword As String, ByVal requestBytes As Byte()) As Byte()

        Dim currentCred As NetworkCredential
        Dim responseBytes As Byte()
        ' A malformed address throws here, before any network call is made.
        Dim tsaUri As New Uri(tsaURL)
        ' Setting up the TSA request
        Dim myHttpWebRequest As HttpWebRequest = CType(WebRequest.Create(tsaUri), HttpWebRequest)
        ' Get network credentials
        Dim authInfo As String = tsaUserName + ":" + tsaPassword
        Dim cache As New CredentialCache()

        myHttpWebRequest.ContentType = "application/timestamp-query"
        myHttpWebRequest.ContentLength = requestBytes.Length
        myHttpWebRequest.Method = "POST"

        ' Credentials are attached only when a user name is given; otherwise the request is sent
        ' without them.
        If (Not tsaUserName Is Nothing AndAlso tsaUserName <> "") Then

            ' load DefaultNetworkCredentials with username/password/domain
            CredentialCache.DefaultNetworkCredentials.Domain = tsaUri.Host
            CredentialCache.DefaultNetworkCredentials.Password = tsaPassword
            CredentialCache.DefaultNetworkCredentials.UserName = tsaUserName
            currentCred = New NetworkCredential(tsaUserName, tsaPassword)
            ' Registered for Basic authentication on this exact address, so the credentials are
            ' offered when the server asks for Basic there.
            cache.Add(tsaUri, "Basic", currentCred)
            myHttpWebRequest.Credentials = cache
        End If
        ' ContentLength was set above, so exactly requestBytes.Length bytes must be written before
        ' the stream is closed.
        Dim dataStream As Stream = myHttpWebRequest.GetRequestStream()
        dataStream.Write(requestBytes, 0, requestBytes.Length)
        dataStream.Close()

        ' Get response

        Dim response As WebResponse = myHttpWebRequest.GetResponse()

        Dim sr As Stream = response.GetResponseStream()

        Dim outputStream As New MemoryStream
        Dim buffer As Byte() = New Byte(4095) {}
        Dim read As Integer
        Using tempStream As New MemoryStream

            read = 0
            ' Reads in 4096-byte chunks until Read returns 0; the last pass writes zero bytes,
            ' which changes nothing.
            Do
                read = sr.Read(buffer, 0, buffer.Length)
                tempStream.Write(buffer, 0, read)
            Loop While read <> 0
            responseBytes = tempStream.ToArray

        End Using

        response.Close()

        Return responseBytes


    End Function

    Public Shared Function SignMsg(ByVal msg As Byte(), ByVal signerCert As X509Certificate2, ByVal detached As Boolean, ByVal strUrl As String, ByVal strUsuario As String, ByVal strPass As String, ByVal strCodPoliza As String) As Byte()


        Dim contentInfo As New System.Security.Cryptography.Pkcs.ContentInfo(msg)


        ' With detached True the message is left out of the encoding, so a verifier needs msg
        ' separately.
        Dim signedCms As New SignedCms(contentInfo, detached)


        Dim cmsSigner As New CmsSigner(signerCert)


        ' Only the signer certificate is embedded, not its chain.
        cmsSigner.IncludeOption = X509IncludeOption.EndCertOnly


        signedCms.ComputeSignature(cmsSigner, False)


        Dim cmsBytes As Byte() = signedCms.Encode()

        ' Reparsed with BouncyCastle so the unsigned attributes of each signer can be replaced
        ' below.
        Dim signedCms2 As CmsSignedData = New CmsSignedData(cmsBytes)
        Dim signerInfos As List(Of SignerInformation) = New List(Of SignerInformation)()


        For Each signer As SignerInformation In signedCms2.GetSignerInfos().GetSigners()

            Dim signature As Byte() = signer.GetSignature()

            ' get TST from signature

            Dim sha1 As SHA1 = New SHA1CryptoServiceProvider()

            ' The token stamps the signature value itself: the SHA-1 digest of the raw signature
            ' bytes becomes the imprint.
            Dim hash As Byte() = sha1.ComputeHash(signature)

            ' hash TimeStamp
            Dim timestampToken As Byte() = GetTimestampToken(strUrl, strUsuario, strPass, hash, strCodPoliza)
            ' A missing token aborts the whole signing, so no partly stamped result is returned.
            If IsNothing(timestampToken) Then Throw New Exception("The TSA granted no timestamp token.")

            Dim unsignedAttributes As New Dictionary(Of DerObjectIdentifier, Object)()

            Dim unsignedAttribute As Org.BouncyCastle.Asn1.Cms.Attribute

            Dim unsignedAttributeValues As Asn1Set


            ' Add timestamp-token

            Dim derObject As Asn1Object = (New Asn1InputStream(timestampToken)).ReadObject()

            ' The decoded token, a ContentInfo, becomes the single value of the attribute.
            unsignedAttributeValues = New DerSet(derObject)

            ' timestamp-token ::= ContentInfo

            unsignedAttribute = New Org.BouncyCastle.Asn1.Cms.Attribute(New DerObjectIdentifier(ID_TIME_STAMP_TOKEN), unsignedAttributeValues)

            unsignedAttributes.Add(New DerObjectIdentifier(ID_TIME_STAMP_TOKEN), unsignedAttribute)


            Dim attrTable As Org.BouncyCastle.Asn1.Cms.AttributeTable


            Dim newSignerInfos As Org.BouncyCastle.Cms.SignerInformation


            attrTable = New Org.BouncyCastle.Asn1.Cms.AttributeTable(unsignedAttributes)


            ' Replaces all unsigned attributes of this signer with the table; the signature does
            ' not cover them, so the signature value stays valid.
            newSignerInfos = SignerInformation.ReplaceUnsignedAttributes(signer, attrTable)


            'Join to old signerInfos


            signerInfos.Add(newSignerInfos)


        Next


        Dim collectionSignerInfos As SignerInformationStore = New SignerInformationStore(signerInfos)


        ' Keeps the content and certificates of the first encoding but swaps in the timestamped
        ' signers; its encoding is what the caller receives.
        Dim signedData As CmsSignedData = CmsSignedData.ReplaceSigners(signedCms2, collectionSignerInfos)

        Return signedData.GetEncoded()

    End Function


End Class

End Namespace
