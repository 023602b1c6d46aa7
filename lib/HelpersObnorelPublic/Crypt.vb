Namespace HelpersObnorelPublic.Crypt

    Public Class MD5

        ''' <summary>The MD5 hash of a text (UTF-8) as 32 lower-case hex digits.</summary>
        Public Shared Function MD5Hash(ByVal value As String) As String
            Using h As Security.Cryptography.MD5 = Security.Cryptography.MD5.Create
                Return String.Concat(h.ComputeHash(Text.Encoding.UTF8.GetBytes(If(value, ""))).Select(Function(b) b.ToString("x2")))
            End Using
        End Function

    End Class

End Namespace
