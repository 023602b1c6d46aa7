Imports MySqlConnector

Namespace HelpersObnorelPublic

    ''' <summary>The database access of the application: a MySQL/MariaDB database named in config.ini.</summary>
    Partial Public Class SQL2

        ''' <summary>
        ''' MySQL stands for both MySQL and MariaDB, as GetDbType maps both names to it.
        ''' </summary>
        Public Enum DataBaseType
            NotDefined = 0
            MySQL = 1
        End Enum

        ''' <summary>One database connection definition.</summary>
        Public Class DB_Connection
            Public DbType As DataBaseType
            Public ConnectionString As String
        End Class

        ''' <summary>The database type from config.ini, NotDefined where none is set.</summary>
        Public Shared Function GetDbType() As DataBaseType
            ' The type matches case-insensitively. "MySQL" and "MariaDB" both give MySQL, while a
            ' missing or any other value gives NotDefined.
            Dim t As String = ConfigIni.ReadValue("Database", "Type")
            If String.Equals(t, "MySQL", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(t, "MariaDB", StringComparison.OrdinalIgnoreCase) Then Return DataBaseType.MySQL
            Return DataBaseType.NotDefined
        End Function

        Friend Shared Function GetConnectionDefinition() As DB_Connection
            Dim b As New MySqlConnectionStringBuilder()
            b.Server = ConfigIni.ReadValue("Database", "Server", "127.0.0.1")
            ' Val reads the leading number, so "3307x" gives 3307 and non-numeric text gives 0. A
            ' negative port makes CUInt throw.
            b.Port = CUInt(Val(ConfigIni.ReadValue("Database", "Port", "3306")))
            b.Database = ConfigIni.ReadValue("Database", "Database")
            b.UserID = ConfigIni.ReadValue("Database", "User")
            b.Password = ConfigIni.ReadValue("Database", "Password")
            ' AllowUserVariables lets the SQL use @name variables that are not command parameters.
            ' ConvertZeroDateTime reads zero dates as DateTime.MinValue instead of failing.
            ' utf8mb4 carries full Unicode.
            b.AllowUserVariables = True
            b.ConvertZeroDateTime = True
            ' The 5-second connect timeout lets DbIsAccessible fail fast when the server is
            ' unreachable.
            b.ConnectionTimeout = 5
            b.CharacterSet = "utf8mb4"
            Return New DB_Connection With {.DbType = GetDbType(), .ConnectionString = b.ConnectionString}
        End Function

        ''' <summary>
        ''' The caller owns the returned open connection and must dispose it. Each helper below
        ''' opens its own, so no connection or transaction spans two calls.
        ''' </summary>
        Friend Shared Function OpenConnection() As MySqlConnection
            Dim cn As New MySqlConnection(GetConnectionDefinition().ConnectionString)
            cn.Open()
            Return cn
        End Function

        ''' <summary>True when a connection to the configured database opens.</summary>
        Public Shared Function DbIsAccessible() As Boolean
            ' Any exception, including one from reading the settings, gives False.
            Try
                Using cn As MySqlConnection = OpenConnection()
                    Return cn.State = ConnectionState.Open
                End Using
            Catch
                Return False
            End Try
        End Function

        Private Shared Function NewCommand(ByVal cn As MySqlConnection, ByVal sql As String, ByVal values() As Object) As MySqlCommand
            Dim cmd As New MySqlCommand(sql, cn)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, If(values(i), DBNull.Value))
            Next
            Return cmd
        End Function

        ''' <summary>Runs a query; values fill the parameters @p0, @p1, ...</summary>
        Public Shared Function GetDataTable(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
            Using cn As MySqlConnection = OpenConnection(), cmd As MySqlCommand = NewCommand(cn, sql, values), da As New MySqlDataAdapter(cmd)
                Dim dt As New DataTable
                da.Fill(dt)
                Return dt
            End Using
        End Function

        Public Shared Function ExecuteScalar(ByVal sql As String, ByVal ParamArray values() As Object) As Object
            Using cn As MySqlConnection = OpenConnection(), cmd As MySqlCommand = NewCommand(cn, sql, values)
                ' This returns the first column of the first row: Nothing when there are no rows
                ' and DBNull when the value is NULL.
                Return cmd.ExecuteScalar()
            End Using
        End Function

        ''' <summary>Inserts the rows of the table into the database table of that name.</summary>
        Friend Shared Sub InsertRows(ByVal table As String, ByVal rows As DataTable)
            ' One INSERT is built from the DataTable's column names with placeholders @p0, @p1,
            ' and so on. Each row then runs separately on its own connection with no transaction,
            ' so a failing row leaves the earlier rows inserted. A table with no rows runs
            ' nothing.
            Dim cols As List(Of DataColumn) = rows.Columns.Cast(Of DataColumn).ToList
            Dim sql As String = String.Format("INSERT INTO `{0}` ({1}) VALUES ({2})", table, String.Join(", ", cols.Select(Function(c) "`" & c.ColumnName & "`")),
                                              String.Join(", ", cols.Select(Function(c, i) "@p" & i)))
            For Each r As DataRow In rows.Rows
                ExecuteNonQuery(sql, cols.Select(Function(c) r(c)).ToArray)
            Next
        End Sub

        Public Shared Function ExecuteNonQuery(ByVal sql As String, ByVal ParamArray values() As Object) As Integer
            Using cn As MySqlConnection = OpenConnection(), cmd As MySqlCommand = NewCommand(cn, sql, values)
                ' This returns the number of rows affected.
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

    End Class

End Namespace
