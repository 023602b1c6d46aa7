Imports AutoprovConsts
Imports HelpersObnorelPublic

Namespace Queries2

    Partial Public Class ImportExport

        ''' <summary>
        ''' A backup of the chosen parts as an export file: agents; schemes with their parameters,
        ''' groups and accounts; the error parameters (problemsType); the messages and languages.
        ''' </summary>
        Public Shared Function ExportData(ByVal agents As Boolean, ByVal schemes As Boolean, ByVal errorParams As Boolean, ByVal messages As Boolean) As Byte()
            Dim tables As New List(Of String)
            If agents Then tables.Add("agents")
            If schemes Then tables.AddRange(New String() {"schemes", "params", "groups", "accounts"})
            If errorParams Then tables.Add("problemstype")
            If messages Then tables.AddRange(New String() {"messages", "langs"})
            Return Export(tables, Nothing)
        End Function

        ''' <summary>The tables as an export file; with schemeGUIDs only the rows of those schemes where a table has them.</summary>
        Public Shared Function ExportDatabase(ByVal tables As dbTables(), ByVal schemeGUIDs As List(Of String)) As Byte()
            Return Export(tables.Select(Function(t) HelpersAutoprov.DB.GetTableName(t)).ToList, schemeGUIDs)
        End Function

        Private Shared Function Export(ByVal tables As List(Of String), ByVal schemeGUIDs As List(Of String)) As Byte()
            Dim ds As New DataSet
            For Each t As String In tables
                Dim dt As DataTable = SQL2.GetDataTable(String.Format("SELECT * FROM `{0}`", t))
                If schemeGUIDs IsNot Nothing AndAlso dt.Columns.Contains("SchemeGUID") Then
                    For Each r As DataRow In dt.Select().Where(Function(x) Not schemeGUIDs.Contains(CStr(x("SchemeGUID"))))
                        r.Delete()
                    Next
                    dt.AcceptChanges()
                End If
                dt.TableName = t
                ds.Tables.Add(dt)
            Next
            Return HelpersObnorelPublic.Data.SerializeDataset(ds, True, ExportKey)
        End Function

        ''' <summary>The date of the last automatic backup (an import from the primary), 1899-12-31 where there is none.</summary>
        Public Shared Function GetLastAutoBackup() As DateTime
            Dim o As Object = SQL2.ExecuteScalar("SELECT MAX(CreatedDate) FROM autobackup")
            Return If(o Is Nothing OrElse IsDBNull(o), New DateTime(1899, 12, 31), CDate(o))
        End Function

        ''' <summary>Records an automatic backup: its size in bytes and the counts of its import.</summary>
        Public Shared Sub SaveAutoBackup(ByVal size As Integer, ByVal tablesCount As Integer, ByVal insertsCount As Integer, ByVal errorsCount As Integer)
            SQL2.ExecuteNonQuery("INSERT INTO autobackup (CreatedDate, Size, TablesCount, InsertsCount, ErrorsCount) VALUES (NOW(), @p0, @p1, @p2, @p3)",
                                 size, tablesCount, insertsCount, errorsCount)
        End Sub

    End Class

End Namespace
