Imports System.Text

Namespace Klassen.Verschlüsselung

    ''' <summary>
    ''' MD5 hash of a text (UTF-8) as lower-case hex; XMLErweiterung.GenerateHash makes every licence key
    ''' and identification hash with it.
    ''' </summary>
    Public Class MD5

        Public Shared Function GETMD5Hash(ByVal Wert As String) As String
            Using Md5 As System.Security.Cryptography.MD5 = System.Security.Cryptography.MD5.Create()
                Dim sb As New StringBuilder
                For Each b As Byte In Md5.ComputeHash(Encoding.UTF8.GetBytes(Wert))
                    sb.Append(b.ToString("x2"))
                Next
                Return sb.ToString()
            End Using
        End Function

    End Class

End Namespace
