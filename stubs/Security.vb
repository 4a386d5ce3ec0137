' Stand-in for the outside RenleTro utility library's hashing of access codes.
Imports System.Security.Cryptography
Imports System.Text

Namespace RenleTro.Utility

    Public NotInheritable Class Security
        ''' <summary>The SHA-256 of the text's UTF-8 bytes as lower-case hex, as sha256sum prints it.</summary>
        Public Shared Function EncryptStringSHA256(ByVal text As String) As String
            Using sha As SHA256 = SHA256.Create()
                Return String.Concat(sha.ComputeHash(Encoding.UTF8.GetBytes(text)).Select(Function(b) b.ToString("x2")))
            End Using
        End Function
    End Class

End Namespace
