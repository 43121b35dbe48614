Option Strict Off
Option Explicit On

Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography.Xml
Imports System.Xml

Namespace AssinaXML

    ''' <summary>
    ''' Finds the company's signing certificate in the CurrentUser My store.
    ''' </summary>
    Public Class Certificado

        ''' <summary>
        ''' Returns the certificate whose Subject is vNome, or, for an empty name, the first one
        ''' holding a private key. When none fits, vErro gets the reason and Nothing is returned.
        ''' </summary>
        Public Function BuscaNome(ByVal vNome As String, ByRef vErro As String) As X509Certificate2
            Dim oStore As New X509Store(StoreName.My, StoreLocation.CurrentUser)
            vErro = ""
            oStore.Open(OpenFlags.ReadOnly)
            Try
                For Each oCert As X509Certificate2 In oStore.Certificates
                    If (Trim(vNome) = "" AndAlso ChavePrivada(oCert) IsNot Nothing) OrElse oCert.Subject = Trim(vNome) Then
                        Return oCert
                    End If
                Next
            Finally
                oStore.Close()
            End Try
            If Trim(vNome) = "" Then
                vErro = "Nenhum certificado com chave privada encontrado."
            Else
                vErro = "Certificado não encontrado: " & vNome
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' The certificate's private key. Mono's X509Store hands out its certificates without it and
        ''' keeps each one's key pair in a key container named after the SHA-256 hash (in hex) of the
        ''' certificate's to-be-signed part; it is taken from there.
        ''' </summary>
        Friend Shared Function ChavePrivada(ByVal vCert As X509Certificate2) As AsymmetricAlgorithm
            If vCert Is Nothing Then Return Nothing
            If vCert.HasPrivateKey Then Return vCert.PrivateKey
            Dim b() As Byte = vCert.RawData
            Dim p As Integer = 1
            If b(p) > &H80 Then p += b(p) And &H7F
            p += 1
            Dim ini As Integer = p, n As Integer = b(p + 1), q As Integer = p + 2
            If n > &H80 Then
                Dim k As Integer = n And &H7F
                n = 0
                For i As Integer = 1 To k
                    n = n * 256 + b(q)
                    q += 1
                Next
            End If
            Dim tbs(q - ini + n - 1) As Byte
            Array.Copy(b, ini, tbs, 0, tbs.Length)
            Dim sNome As String = BitConverter.ToString(SHA256.Create().ComputeHash(tbs)).Replace("-", "")
            Try
                Return New RSACryptoServiceProvider(New CspParameters With {.KeyContainerName = sNome, .Flags = CspProviderFlags.UseExistingKey})
            Catch ex As CryptographicException
                Return Nothing
            End Try
        End Function
    End Class

    ''' <summary>
    ''' Signs one element of an NF-e message with an enveloped XML signature (RSA-SHA1, SHA1
    ''' digest, C14N), as the NF-e layout asks.
    ''' </summary>
    Public Class AssinaturaDigital

        Private msXMLStringAssinado As String

        ''' <summary>
        ''' The signed XML, without an XML declaration; set when Assinar returns 0.
        ''' </summary>
        Public ReadOnly Property XMLStringAssinado() As String
            Get
                Return msXMLStringAssinado
            End Get
        End Property

        ''' <summary>
        ''' Signs the first element named vTag (reference "#" + its Id); the Signature goes after
        ''' it, inside its parent. Returns 0 when signed, 1 when the element is missing, 2 when the
        ''' certificate has no private key, 3 on any other error.
        ''' </summary>
        Public Function Assinar(ByVal vXML As String, ByVal vTag As String, ByVal vCert As X509Certificate2) As Integer
            Try
                Dim oDoc As New XmlDocument
                oDoc.PreserveWhitespace = False
                oDoc.LoadXml(vXML)
                Dim oNos As XmlNodeList = oDoc.GetElementsByTagName(vTag)
                If oNos.Count = 0 Then Return 1
                Dim oChave As AsymmetricAlgorithm = Certificado.ChavePrivada(vCert)
                If oChave Is Nothing Then Return 2
                Dim oElem As XmlElement = oNos(0)

                Dim oSigned As New SignedXml(oDoc)
                oSigned.SigningKey = oChave
                oSigned.SignedInfo.SignatureMethod = SignedXml.XmlDsigRSASHA1Url
                oSigned.SignedInfo.CanonicalizationMethod = SignedXml.XmlDsigC14NTransformUrl
                Dim oRef As New Reference("#" & oElem.GetAttribute("Id"))
                oRef.DigestMethod = SignedXml.XmlDsigSHA1Url
                oRef.AddTransform(New XmlDsigEnvelopedSignatureTransform())
                oRef.AddTransform(New XmlDsigC14NTransform())
                oSigned.AddReference(oRef)
                Dim oKey As New KeyInfo
                oKey.AddClause(New KeyInfoX509Data(vCert))
                oSigned.KeyInfo = oKey
                oSigned.ComputeSignature()

                oElem.ParentNode.AppendChild(oDoc.ImportNode(oSigned.GetXml(), True))
                If TypeOf oDoc.FirstChild Is XmlDeclaration Then oDoc.RemoveChild(oDoc.FirstChild)
                msXMLStringAssinado = oDoc.OuterXml
                Return 0
            Catch ex As Exception
                msXMLStringAssinado = ""
                Return 3
            End Try
        End Function
    End Class
End Namespace
