Imports HelpersObnorelPublic

Namespace Queries2

    Partial Public Class ImportExport

        ''' <summary>The key of the export files (HelpersObnorelPublic.Data.SerializeDataset).</summary>
        Friend Const ExportKey As String = "YOUR_EXPORT_ENCRYPTION_KEY"

        ''' <summary>
        ''' Imports the tables of an export into the database's tables of the same names, row by row
        ''' (a row with the key of an existing one replaces it); with clearBeforeImport each table is
        ''' emptied first. Counts the tables (recMain), the emptied tables (recCleared), the rows
        ''' written (recIns) and the rows or tables that failed (cntErrors). restart: the agents were
        ''' imported, so the sessions must sign in again; reloadAgentSchemes: the schemes were imported.
        ''' False where the bytes are not an export.
        ''' </summary>
        Public Shared Function ImportData(ByVal data() As Byte, ByVal clearBeforeImport As Boolean, ByRef recMain As Integer, ByRef recCleared As Integer,
                                          ByRef recIns As Integer, ByRef cntErrors As Integer, ByRef restart As Boolean, ByRef reloadAgentSchemes As Boolean) As Boolean
            Dim ds As DataSet = HelpersObnorelPublic.Data.DeserializeDataset(data, ExportKey)
            If ds Is Nothing Then
                cntErrors += 1
                Return False
            End If
            Dim tables As New List(Of String)
            For Each r As DataRow In SQL2.GetDataTable("SHOW TABLES").Rows
                tables.Add(CStr(r(0)).ToLower)
            Next
            For Each t As DataTable In ds.Tables
                If Not tables.Contains(t.TableName.ToLower) Then
                    cntErrors += 1
                    Continue For
                End If
                Dim columns As New List(Of String)
                For Each r As DataRow In SQL2.GetDataTable(String.Format("SHOW COLUMNS FROM `{0}`", t.TableName)).Rows
                    columns.Add(CStr(r("Field")).ToLower)
                Next
                Dim cols As List(Of DataColumn) = t.Columns.Cast(Of DataColumn).Where(Function(c) columns.Contains(c.ColumnName.ToLower)).ToList
                recMain += 1
                If clearBeforeImport Then
                    SQL2.ExecuteNonQuery(String.Format("DELETE FROM `{0}`", t.TableName))
                    recCleared += 1
                End If
                Dim sql As String = String.Format("REPLACE INTO `{0}` ({1}) VALUES ({2})", t.TableName,
                                                  String.Join(", ", cols.Select(Function(c) "`" & c.ColumnName & "`")),
                                                  String.Join(", ", cols.Select(Function(c, i) "@p" & i)))
                For Each r As DataRow In t.Rows
                    Try
                        SQL2.ExecuteNonQuery(sql, cols.Select(Function(c) r(c)).ToArray)
                        recIns += 1
                    Catch ex As Exception
                        cntErrors += 1
                    End Try
                Next
                If t.TableName.ToLower = "agents" Then restart = True
                If t.TableName.ToLower = "schemes" Then reloadAgentSchemes = True
            Next
            Return True
        End Function

    End Class

End Namespace
