Namespace HelpersObnorelPublic

    Partial Public Class SQL2

        Public Enum OrderBY
            NONE
            ASC
            DESC
        End Enum

        ''' <summary>A field's name and value, for SaveRow.</summary>
        Public Class FieldValue
            Public ReadOnly Name As String
            Public ReadOnly Value As Object
            Public Sub New(ByVal name As String, ByVal value As Object)
                Me.Name = name
                Me.Value = value
            End Sub
        End Class

        ''' <summary>The rows of a table that match the condition (all where it is ""), in the order given.</summary>
        Public Shared Function SELECT_FROM_TABLE(ByVal table As String, ByVal where As String, ByVal orderBy As String) As DataTable
            Return GetDataTable(String.Format("SELECT * FROM `{0}`{1}{2}", table, If(where > "", " WHERE " & where, ""), If(orderBy > "", " ORDER BY " & orderBy, "")))
        End Function

        ''' <summary>The fields (all where "") of the rows that match the condition, ordered by a field, at most limit rows (all where 0).</summary>
        Public Shared Function SELECT_FROM_TABLE(ByVal table As String, ByVal fields As String, ByVal orderField As String, ByVal order As OrderBY,
                                                 ByVal where As String, ByVal limit As Integer) As DataTable
            Return GetDataTable(String.Format("SELECT {0} FROM `{1}`{2}{3}{4}", If(fields > "", fields, "*"), table, If(where > "", " WHERE " & where, ""),
                                              If(orderField > "" AndAlso order <> OrderBY.NONE, " ORDER BY " & orderField & " " & order.ToString, ""),
                                              If(limit > 0, " LIMIT " & limit, "")))
        End Function

        ''' <summary>
        ''' The field of the first row that matches the condition; where there is none, the type's
        ''' empty value (1899-12-31 for a date, an empty array for bytes).
        ''' </summary>
        Public Shared Function SELECT_SCALAR_FROM_TABLE(ByVal table As String, ByVal field As String, ByVal where As String, ByVal type As Type) As Object
            Dim o As Object = ExecuteScalar(String.Format("SELECT {0} FROM `{1}`{2}{3}", field, table, If(where > "", " WHERE " & where, ""),
                                                          If(If(where, "").ToUpper.Contains(" LIMIT "), "", " LIMIT 1")))
            If o IsNot Nothing AndAlso Not IsDBNull(o) Then Return o
            If type Is GetType(DateTime) Then Return New DateTime(1899, 12, 31)
            If type Is GetType(Byte) Then Return New Byte() {}
            If type Is GetType(String) Then Return ""
            Return Activator.CreateInstance(type)
        End Function

        ''' <summary>The first column of the query's rows.</summary>
        Public Shared Function GetArrayList(ByVal sql As Object) As ArrayList
            Dim list As New ArrayList
            For Each r As DataRow In GetDataTable(sql.ToString).Rows
                list.Add(r(0))
            Next
            Return list
        End Function

        ''' <summary>
        ''' Saves a row: inserted, or updated where the key exists; with newKey the key is a new GUID.
        ''' </summary>
        Public Shared Function SaveRow(ByVal table As String, ByVal fields As List(Of FieldValue), ByVal keyField As String, ByVal keyValue As String, ByVal newKey As Boolean) As Boolean
            If newKey Then keyValue = Common.NewGUID(32)
            Dim all As New List(Of FieldValue)(fields)
            all.Insert(0, New FieldValue(keyField, keyValue))
            Dim sql As String = String.Format("INSERT INTO `{0}` ({1}) VALUES ({2}) ON DUPLICATE KEY UPDATE {3}", table,
                                              String.Join(", ", all.Select(Function(f) "`" & f.Name & "`")), String.Join(", ", all.Select(Function(f, i) "@p" & i)),
                                              String.Join(", ", fields.Select(Function(f, i) String.Format("`{0}` = @p{1}", f.Name, i + 1))))
            Return ExecuteNonQuery(sql, all.Select(Function(f) f.Value).ToArray) > 0
        End Function

        ''' <summary>Deletes the row whose key field holds the value.</summary>
        Public Shared Function DELETE_FROM_TABLE(ByVal table As String, ByVal keyValue As String, ByVal keyField As String) As Boolean
            Return ExecuteNonQuery(String.Format("DELETE FROM `{0}` WHERE `{1}` = @p0", table, keyField), keyValue) > 0
        End Function

        ''' <summary>Deletes the rows that match the condition.</summary>
        Public Shared Function DELETE_FROM_TABLE(ByVal table As String, ByVal where As Text.StringBuilder) As Boolean
            Return ExecuteNonQuery(String.Format("DELETE FROM `{0}` WHERE {1}", table, where)) > 0
        End Function

    End Class

End Namespace
