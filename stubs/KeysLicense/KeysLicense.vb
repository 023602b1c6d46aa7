' Stand-in for the maker's licence-key generator (AutoprovLibs.v1.KeysLicense), whose algorithm is
' not re-created here: it makes no key.
Namespace AutoprovLibs.v1

    Public Class KeysLicense

        ''' <summary>The generator of a licensing installation (its trial days, seed and tables).</summary>
        Public Sub New(ByVal trialDays As Integer, ByVal seed As String, ByVal licensingTable As String, ByVal paramsTable As String, ByVal credentialsTable As String)
        End Sub

        ''' <summary>Makes no key: returns "".</summary>
        Public Function GenerateLicenseKey(ByVal isBrand As Boolean, ByVal licenseDate As Date, ByVal isTestKey As Boolean) As String
            Return ""
        End Function

        ''' <summary>The price factor of a key with that counter: 1, the generator's factors being unknown here.</summary>
        Public Shared Function GetFactor(ByVal isTestKey As Boolean, ByVal licenseCounter As Integer) As Double
            Return 1
        End Function

    End Class

End Namespace
