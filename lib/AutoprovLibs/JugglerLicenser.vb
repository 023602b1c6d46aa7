Namespace AutoprovLibs.v1

    ''' <summary>The licence keys' text and the activation states of the phones.</summary>
    Public Class JugglerLicenser

        Public Enum PhoneActivationStatus
            Ok = 0
            Unregistered = 1
            Blocked = 2
        End Enum

        ''' <summary>A key's characters without separators and spaces, in upper case.</summary>
        Public Shared Function GetClearCode(ByVal code As String) As String
            Return String.Concat(If(code, "").Where(Function(c) Char.IsLetterOrDigit(c))).ToUpper
        End Function

        Public Class Formating

            ''' <summary>A key as groups of four characters joined by "-", e.g. ABCD-EFGH-IJ.</summary>
            Public Shared Function FormatCode(ByVal code As String) As String
                Dim clear As String = GetClearCode(code)
                Return String.Join("-", Enumerable.Range(0, (clear.Length + 3) \ 4).Select(Function(i) clear.Substring(i * 4, Math.Min(4, clear.Length - i * 4))))
            End Function

        End Class

    End Class

End Namespace
