Imports System.Security.Cryptography

Namespace HelpersNinjaTools

    Public Module NinjaTools

        ''' <summary>
        ''' Encrypts a value of the phone software's fetch URL with the licence's salt key (AES, the key
        ''' the SHA-256 of the salt key, a zero IV), as URL-safe Base64.
        ''' </summary>
        Public Function EncryptString(ByVal value As String, ByVal saltKey As String) As String
            Using aes As Aes = Aes.Create, sha As SHA256 = SHA256.Create
                aes.Key = sha.ComputeHash(Text.Encoding.UTF8.GetBytes(If(saltKey, "")))
                aes.IV = New Byte(15) {}
                Dim plain() As Byte = Text.Encoding.UTF8.GetBytes(If(value, ""))
                Dim cipher() As Byte = aes.CreateEncryptor.TransformFinalBlock(plain, 0, plain.Length)
                Return Convert.ToBase64String(cipher).Replace("+", "-").Replace("/", "_").TrimEnd("="c)
            End Using
        End Function

    End Module

End Namespace
