Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography.Xml
Imports System.Xml

''' <summary>
''' Signature XAdES enveloppée du fichier PES avec le certificat du signataire, pris dans le
''' magasin personnel de l'utilisateur.
''' </summary>
Module Signature

    ' Certificat dont le sujet contient la clé et qui a sa clé privée, ou Nothing.
    Private Function Certificat(ByVal key As String) As X509Certificate2
        ' The store is opened read-only, and the Finally closes it even when Return leaves from
        ' inside the loop. The first certificate in enumeration order that has a private key and
        ' whose Subject contains key as a case-sensitive substring is the one returned.
        Dim store As New X509Store(StoreName.My, StoreLocation.CurrentUser)
        store.Open(OpenFlags.ReadOnly)
        Try
            For Each cert As X509Certificate2 In store.Certificates
                If cert.Subject.Contains(key) AndAlso cert.HasPrivateKey Then Return cert
            Next
        Finally
            store.Close()
        End Try
        Return Nothing
    End Function

    Public Function SignXmlFile(ByVal source As String, ByVal target As String, ByVal key As String) As Boolean
        Dim cert As X509Certificate2 = Certificat(key)
        ' Without a matching certificate, False is returned before the source is read and no
        ' target is written.
        If cert Is Nothing Then Return False

        ' Whitespace is kept so that the digest covers the text exactly as written; VerifyXmlFile
        ' loads the file the same way so the digests match.
        Dim doc As New XmlDocument With {.PreserveWhitespace = True}
        doc.Load(source)
        Dim signe As New SignedXml(doc) With {.SigningKey = cert.GetRSAPrivateKey()}
        signe.SignedInfo.SignatureMethod = SignedXml.XmlDsigRSASHA256Url
        signe.Signature.Id = startRct.IdSignature

        ' The empty URI references the whole document. The enveloped transform removes the
        ' Signature element from it, so appending the signature afterwards does not change the
        ' digest.
        Dim document As New Reference("") With {.DigestMethod = SignedXml.XmlDsigSHA256Url}
        document.AddTransform(New XmlDsigEnvelopedSignatureTransform())
        signe.AddReference(document)

        ' Propriétés signées du signataire : lieu de signature et rôle.
        Dim props As New XmlDocument
        ' Target is "#" plus the Signature Id set above, e.g. "#ID123", which ties these
        ' properties to this signature.
        props.LoadXml((<xad:QualifyingProperties xmlns:xad="http://uri.etsi.org/01903/v1.1.1#" Target=<%= "#" & startRct.IdSignature %>>
                           <xad:SignedProperties>
                               <xad:SignedSignatureProperties>
                                   <xad:SignatureProductionPlace>
                                       <xad:City><%= startRct.Ville %></xad:City>
                                       <xad:PostalCode><%= startRct.CodPost %></xad:PostalCode>
                                   </xad:SignatureProductionPlace>
                                   <xad:SignerRole>
                                       <xad:ClaimedRoles>
                                           <xad:ClaimedRole><%= startRct.Role %></xad:ClaimedRole>
                                       </xad:ClaimedRoles>
                                   </xad:SignerRole>
                               </xad:SignedSignatureProperties>
                           </xad:SignedProperties>
                       </xad:QualifyingProperties>).ToString())
        ' The properties travel in an Object whose Id is IdSignature & "-XAdES", e.g.
        ' "ID123-XAdES". The second reference points to that Id, so the properties are part of
        ' what is signed.
        Dim objet As New DataObject With {.Id = startRct.IdSignature & "-XAdES", .Data = props.ChildNodes}
        signe.AddObject(objet)
        signe.AddReference(New Reference("#" & objet.Id) With {.DigestMethod = SignedXml.XmlDsigSHA256Url})

        signe.KeyInfo.AddClause(New KeyInfoX509Data(cert))
        signe.ComputeSignature()
        ' The signature becomes the last child of the root element, which is where the export test
        ' looks for it.
        doc.DocumentElement.AppendChild(doc.ImportNode(signe.GetXml(), True))
        doc.Save(target)
        Return True
    End Function

    Public Function VerifyXmlFile(ByVal file As String, ByVal key As String) As Boolean
        Dim cert As X509Certificate2 = Certificat(key)
        If cert Is Nothing Then Return False

        Dim doc As New XmlDocument With {.PreserveWhitespace = True}
        doc.Load(file)
        Dim noeuds As XmlNodeList = doc.GetElementsByTagName("Signature", SignedXml.XmlDsigNamespaceUrl)
        If noeuds.Count = 0 Then Return False
        Dim signe As New SignedXml(doc)
        signe.LoadXml(noeuds(0))
        ' Only the first Signature element is checked, against the certificate found by key.
        ' Passing True verifies the signature alone, not the certificate chain or its validity.
        Return signe.CheckSignature(cert, True)
    End Function
End Module
