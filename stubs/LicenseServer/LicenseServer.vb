' Stand-in for the maker's licence server, which is outside code and can't be had here.
' It always refuses: the program then runs with the unlicensed licence that its checks imply.
Namespace LicenseServer

    Public Class Client

        ''' <summary>Asks the licence server for this installation's licence. Always refused.</summary>
        Public Shared Function RequestLicense(ByVal serverGUID As String, ByRef refusal As String) As Boolean
            refusal = "The licence server refused the request: no licence is registered for this installation."
            Return False
        End Function

    End Class

End Namespace
