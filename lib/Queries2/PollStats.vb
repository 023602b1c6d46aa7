Imports HelpersObnorelPublic

Namespace Queries2

    Partial Public Class Schemes

        ''' <summary>The scheme's licence limit (maxLicences), 0 where it has none.</summary>
        Public Shared Function GetMaxLicenses(ByVal schemeGUID As String) As Integer
            Return CInt(If(SQL2.ExecuteScalar("SELECT maxLicences FROM schemes WHERE GUID = @p0", schemeGUID), 0))
        End Function

        ''' <summary>The scheme's poll timer in seconds, 0 where it has none.</summary>
        Public Shared Function GetPollTimer(ByVal schemeGUID As String) As Integer
            Return CInt(If(SQL2.ExecuteScalar("SELECT pollTimer FROM schemes WHERE GUID = @p0", schemeGUID), 0))
        End Function

        ''' <summary>The longest poll timer of the schemes in use, in seconds.</summary>
        Public Shared Function GetMaxPollTimer() As Integer
            Dim o As Object = SQL2.ExecuteScalar("SELECT MAX(pollTimer) FROM schemes WHERE Deleted = 0")
            Return If(o Is Nothing OrElse IsDBNull(o), 0, CInt(o))
        End Function

    End Class

    ''' <summary>The poll counts of the poll_counter table, as columns CreatedDate and PollCount.</summary>
    Public Class PollStats

        ''' <summary>The poll counts of a scheme since the date.</summary>
        Public Shared Function GetPollStats(ByVal schemeGUID As String, ByVal fromDate As DateTime) As DataTable
            Return SQL2.GetDataTable("SELECT CreatedDate, PollCount FROM poll_counter WHERE SchemeGUID = @p0 AND CreatedDate >= @p1 ORDER BY CreatedDate", schemeGUID, fromDate)
        End Function

        ''' <summary>The poll counts of all schemes since the date, added up in intervals of the given seconds.</summary>
        Public Shared Function GetPollStats(ByVal fromDate As DateTime, ByVal interval As Integer) As DataTable
            Return SQL2.GetDataTable("SELECT FROM_UNIXTIME(FLOOR(UNIX_TIMESTAMP(CreatedDate) / @p1) * @p1) AS CreatedDate, CAST(SUM(PollCount) AS SIGNED) AS PollCount " &
                                     "FROM poll_counter WHERE CreatedDate >= @p0 GROUP BY 1 ORDER BY 1", fromDate, Math.Max(1, interval))
        End Function

    End Class

    Namespace Stats

        Public Class Polling

            ''' <summary>
            ''' The poll counts of a scheme (of every scheme where schemeGUID is "") since the start,
            ''' added up per scheme in intervals of the given seconds.
            ''' </summary>
            Public Shared Function GetStats(ByVal schemeGUID As String, ByVal startDate As DateTime, ByVal interval As Integer) As List(Of AutoprovLibs.v2.Structures.DB.poll_counter)
                Dim dt As DataTable = SQL2.GetDataTable("SELECT SchemeGUID, FROM_UNIXTIME(FLOOR(UNIX_TIMESTAMP(CreatedDate) / @p2) * @p2) AS CreatedDate, CAST(SUM(PollCount) AS SIGNED) AS PollCount " &
                                                        "FROM poll_counter WHERE (SchemeGUID = @p0 OR @p0 = '') AND CreatedDate >= @p1 GROUP BY SchemeGUID, 2 ORDER BY 2, SchemeGUID",
                                                        schemeGUID, startDate, Math.Max(1, interval))
                Return dt.Rows.Cast(Of DataRow).Select(Function(r) New AutoprovLibs.v2.Structures.DB.poll_counter With {
                    .SchemeGUID = CStr(r("SchemeGUID")), .CreatedDate = CDate(r("CreatedDate")), .PollCount = CInt(r("PollCount"))}).ToList
            End Function

        End Class

    End Namespace

End Namespace
