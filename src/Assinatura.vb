' Picks a certificate from the current user's personal store that is valid now and allows digital
' signatures, either through a selection dialog or by serial number. It then opens that
' certificate's RSA private key, optionally supplying a PIN, and signs an XmlDocument with an
' enveloped RSA-SHA256 signature that is appended to the root element. The intended order is
' EscolherCertificado, then LerDispositivo, then AssinarXmlDocument.
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography.Xml
Imports System.Xml

Friend Class Assinatura
    Public Shared Function EscolherCertificado(Optional SerialNumber As String = "") As X509Certificate2
        Dim store As X509Store = New X509Store("MY", StoreLocation.CurrentUser)
        store.Open(OpenFlags.OpenExistingOnly)
        Dim Certs As X509Certificate2Collection
        ' With validOnly True, Find also drops certificates whose chain does not validate, not
        ' just those outside their validity dates.
        Certs = store.Certificates.Find(X509FindType.FindByTimeValid, DateTime.Now, True)
        Certs = Certs.Find(X509FindType.FindByKeyUsage, X509KeyUsageFlags.DigitalSignature, True)
        If String.IsNullOrWhiteSpace(SerialNumber) Then
            Dim scollection As X509Certificate2Collection = X509Certificate2UI.SelectFromCollection(Certs, "Selecione o Certificado", "Selecione o Certificado da lista a seguir", X509SelectionFlag.SingleSelection)
            ' A cancelled dialog returns an empty collection, so the caller gets Nothing.
            If scollection.Count = 1 Then
                Return scollection(0)
            Else
                Return Nothing
            End If
        Else
            Dim scollection As X509Certificate2Collection = Certs.Find(X509FindType.FindBySerialNumber, SerialNumber, True)
            ' Zero matches, or more than one, yields Nothing rather than a guess.
            If scollection.Count = 1 Then
                Return scollection(0)
            Else
                Return Nothing
            End If
        End If
    End Function
    Public Shared Function LerDispositivo(certificado As X509Certificate2, Optional PIN As String = "") As RSACryptoServiceProvider
        If IsNothing(certificado) Then
            Return Nothing
        End If

        Dim ObjRSA As RSACryptoServiceProvider
        ObjRSA = CType(certificado.PrivateKey, RSACryptoServiceProvider)
        ' With no named key container, the key is returned as obtained and cannot be reopened with
        ' a PIN.
        If String.IsNullOrEmpty(ObjRSA.CspKeyContainerInfo.KeyContainerName) Then Return ObjRSA

        Dim CspParam As New CspParameters(ObjRSA.CspKeyContainerInfo.ProviderType, ObjRSA.CspKeyContainerInfo.ProviderName)
        If Not String.IsNullOrWhiteSpace(PIN) Then
            Dim pwd As New System.Security.SecureString()
            For Each c As Char In PIN
                pwd.AppendChar(c)
            Next
            ' Giving the PIN together with NoPrompt lets the provider open the key without showing
            ' its own PIN dialog.
            CspParam.KeyPassword = pwd
            CspParam.Flags = CspProviderFlags.NoPrompt
        End If

        CspParam.ProviderName = ObjRSA.CspKeyContainerInfo.ProviderName
        CspParam.ProviderType = ObjRSA.CspKeyContainerInfo.ProviderType
        ' Keeps the key in the same exchange or signature slot it was found in.
        CspParam.KeyNumber = If(ObjRSA.CspKeyContainerInfo.KeyNumber = KeyNumber.Exchange, KeyNumber.Exchange, KeyNumber.Signature)
        CspParam.KeyContainerName = ObjRSA.CspKeyContainerInfo.KeyContainerName
        Return New RSACryptoServiceProvider(CspParam)
    End Function
    Public Shared Sub AssinarXmlDocument(ByRef xmlDoc As XmlDocument, certificado As X509Certificate2, Key As RSACryptoServiceProvider)
        If IsNothing(certificado) Then
            Exit Sub
        End If
        Dim keyInfo As KeyInfo
        keyInfo = New KeyInfo()
        keyInfo.AddClause(New KeyInfoX509Data(certificado))

        Dim reference As Reference
        reference = New Reference()
        ' The enveloped transform leaves the Signature element out of the digest, and the empty
        ' Uri makes the reference cover the whole document.
        reference.AddTransform(New XmlDsigEnvelopedSignatureTransform())
        reference.AddTransform(New XmlDsigC14NTransform(False))
        reference.Uri = String.Empty
        reference.DigestMethod = "http://www.w3.org/2001/04/xmlenc#sha256"

        Dim signedXml As SignedXml
        Try
            signedXml = New SignedXml(xmlDoc) With {
                .SigningKey = Key
            }
            signedXml.SignedInfo.SignatureMethod = "http://www.w3.org/2001/04/xmldsig-more#rsa-sha256"
            signedXml.KeyInfo = keyInfo
            signedXml.AddReference(reference)
            signedXml.ComputeSignature()
        Catch ex As Exception
            ' If signing with the supplied key fails, for example because it is Nothing, the
            ' signature is retried with the certificate's own RSA private key.
            Try
                signedXml = New SignedXml(xmlDoc) With {
                    .SigningKey = RSACertificateExtensions.GetRSAPrivateKey(certificado)
                }
                signedXml.SignedInfo.SignatureMethod = "http://www.w3.org/2001/04/xmldsig-more#rsa-sha256"
                signedXml.KeyInfo = keyInfo
                signedXml.AddReference(reference)
                signedXml.ComputeSignature()
            Catch exx As Exception
                ' Both failure messages are reported so the cause of each attempt is kept.
                Throw New Exception("Erro 1: " & ex.Message & vbCrLf & "Erro 2: " & exx.Message)
            End Try
        End Try

        Dim xmlDigitalSignature As XmlElement
        xmlDigitalSignature = signedXml.GetXml()

        ' GetXml returns an element owned by another document, so it must be imported before
        ' appending.
        xmlDoc.DocumentElement.AppendChild(xmlDoc.ImportNode(xmlDigitalSignature, True))
    End Sub

End Class
