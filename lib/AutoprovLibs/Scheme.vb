Imports HelpersObnorelPublic

Namespace AutoprovLibs.v2

    Namespace Structures.DB

        ''' <summary>A row of the schemes table.</summary>
        Public Class Scheme
            Public GUID As String = ""
            Public pollTimer As Integer
            Public brandId As Integer
            Public isBrand As Boolean
            Public ACSActive As Boolean
            Public setupTemplate As String = ""
            Public fetchUrlSequence As Integer
        End Class

        ''' <summary>A row of the poll_counter table: how many phones of a scheme polled in an interval.</summary>
        Public Class poll_counter
            Public SchemeGUID As String = ""
            Public CreatedDate As DateTime
            Public PollCount As Integer
        End Class

    End Namespace

    Namespace Queries

        Public Class Scheme

            ''' <summary>The scheme of that GUID; a scheme with GUID "" where there is none.</summary>
            Public Shared Function GetScheme(ByVal schemeGUID As String, ByVal includeDeleted As Boolean, ByVal includeInactive As Boolean) As Structures.DB.Scheme
                Dim s As New Structures.DB.Scheme
                Dim dt As DataTable = SQL2.GetDataTable("SELECT * FROM schemes WHERE GUID = @p0 AND (Deleted = 0 OR @p1) AND (active = 1 OR @p2)", schemeGUID, includeDeleted, includeInactive)
                If dt.Rows.Count = 0 Then Return s
                Dim r As DataRow = dt.Rows(0)
                s.GUID = CStr(r("GUID"))
                s.pollTimer = CInt(r("pollTimer"))
                s.brandId = CInt(r("brandId"))
                s.isBrand = CBool(r("isBrand"))
                s.ACSActive = CBool(r("ACSActive"))
                s.setupTemplate = CStr(r("SetupTemplate"))
                s.fetchUrlSequence = CInt(r("fetchUrlSequence"))
                Return s
            End Function

        End Class

    End Namespace

End Namespace
