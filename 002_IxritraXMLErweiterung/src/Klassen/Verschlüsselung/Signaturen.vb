' Signs arbitrary bytes with an RSA private key given as an XML key string and checks them against
' a public key held in constants. getAlsGSSignatur packs the Base64 value and its Base64 signature
' as "Wert=" and "Signatur=" lines in UTF-8. getWertMitSignaturÜberprüfung parses exactly that
' layout back and returns the value only when the signature verifies. Both directions hash with
' SHA-1 and use PKCS#1 v1.5 signatures, so a package verifies only if it was signed by the private
' key that matches the embedded modulus and exponent.
Imports System.Security.Cryptography
Imports System.Text

Namespace Klassen.Verschlüsselung

    Public Class Signaturen

        ''' <summary>
        ''' Base64 modulus and exponent of the public key that istGültigeSignatur imports; changing
        ''' either makes every package signed with the current private key fail verification.
        ''' </summary>
        Private Const rsa_Modulus = "1TIrLAAPB8hv82xlGvPA9viEguO68Gwqt8s5IwBNee8pLdCOyNqz2yWhJSi0HVG86OSKqKD15J6V6B7uvVd9vsqnAq3Qv1ZtBSPRLVjBRW09R89wfNehs+Itzlgdn2STVFPxkmvxJpLMh71b8UPBIVeipYVCS+RfbYDqNTTVO0E="
        Private Const  rsa_Exponent = "AQAB"

        Private Shared Function getSignaturAlsBase64(ByVal privateKey As String, ByVal b As Byte()) As String
            Return System.Convert.ToBase64String(getSignatur(privateKey, b))
        End Function

        ''' <summary>
        ''' Output is UTF-8 text of two CRLF-terminated lines, value first and then signature. Both
        ''' are Base64, so neither can contain a line break that would confuse the parser.
        ''' </summary>
        Public Shared Function getAlsGSSignatur(ByVal privateKey As String, ByVal b() As Byte) As Byte()
            Dim sb As New System.Text.StringBuilder
            sb.Append("Wert=" & System.Convert.ToBase64String(b) & vbCrLf)
            sb.Append("Signatur=" & getSignaturAlsBase64(privateKey, b) & vbCrLf)
            Return Encoding.UTF8.GetBytes(sb.ToString())
        End Function

        ''' <summary>
        ''' Returns Nothing when either line is missing or the signature fails, while malformed
        ''' Base64 makes Convert.FromBase64String throw. Prefix matching ignores case, and a
        ''' repeated key keeps its last occurrence because the loops overwrite.
        ''' </summary>
        Public Shared Function getWertMitSignaturÜberprüfung(ByVal signValue() As Byte) As Byte()
            Dim l As String() = Encoding.UTF8.GetString(signValue).Split(vbCrLf)

            Dim wert As Byte() = Nothing
            Dim signatur As Byte() = Nothing

            For Each x As String In l
                If x.Trim.ToLower.StartsWith("wert=") Then
                    wert = Convert.FromBase64String(x.Remove(0, 5).Trim())
                End If
            Next
            For Each x As String In l
                If x.Trim.ToLower.StartsWith("signatur=") Then
                    signatur = Convert.FromBase64String(x.Trim.Remove(0, 9).Trim())
                End If
            Next

            If wert IsNot Nothing AndAlso signatur IsNot Nothing Then
                If istGültigeSignatur(wert, signatur) Then
                    Return wert
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If

        End Function

        ''' <summary>
        ''' The key string must be RSA XML that includes the private parameters. The formatter signs
        ''' the SHA-1 hash of the raw bytes, not the bytes themselves.
        ''' </summary>
        Private Shared Function getSignatur(ByVal privateKey As String, ByVal b() As Byte) As Byte()
            Dim rsa As New RSACryptoServiceProvider()
            Dim f As New RSAPKCS1SignatureFormatter(rsa)
            Dim x As RSA = RSA.Create()
            Dim bytConverter As New UTF8Encoding()
            Dim sha As New SHA1Managed()

            f.SetHashAlgorithm("SHA1")
            x.FromXmlString(privateKey)

            f.SetKey(x)
            Dim data() As Byte = sha.ComputeHash(b)

            Dim sig As Byte() = f.CreateSignature(data)
            Return sig
        End Function

        Private Shared Function istGültigeSignatur(ByVal ZuÜberpüfenderWert() As Byte, ByVal Signatur() As Byte) As Boolean
            Dim rsa As New RSACryptoServiceProvider
            Dim f As New RSAPKCS1SignatureDeformatter(rsa)

            Dim x As RSA = RSA.Create()
            Dim bytConverter As New UTF8Encoding()
            Dim sha As New SHA1Managed()

            f.SetHashAlgorithm("SHA1")

            Dim RSAPara As New RSAParameters
            RSAPara.Modulus = Convert.FromBase64String(rsa_Modulus)
            RSAPara.Exponent = Convert.FromBase64String(rsa_Exponent)

            x.ImportParameters(RSAPara)

            f.SetKey(x)

            Dim data() As Byte = ZuÜberpüfenderWert
            Dim sig() As Byte = Signatur

            ' VerifySignature takes the hash, so this must be the same SHA-1 step that getSignatur
            ' applies.
            If (f.VerifySignature(sha.ComputeHash(data), sig)) Then
                Return True
            Else
                Return False
            End If

        End Function
    End Class

End Namespace

Public Enum eSoftware
    GEORG
    GEO
End Enum
