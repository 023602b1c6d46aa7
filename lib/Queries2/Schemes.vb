Imports AutoprovConsts
Imports HelpersObnorelPublic

Namespace Queries2

    Public Class Agents

        ''' <summary>The agents' GUIDs and names (Name: first and last name).</summary>
        Public Shared Function GetAgents_NamesList() As DataTable
            Return SQL2.GetDataTable("SELECT GUID, TRIM(CONCAT(Firstname, ' ', Lastname)) AS Name FROM agents WHERE Deleted = 0 ORDER BY Name")
        End Function

        ''' <summary>The agent's row, Nothing where there is none.</summary>
        Public Shared Function GetAgent(ByVal agentGUID As String) As DataRow
            Dim dt As DataTable = SQL2.GetDataTable("SELECT * FROM agents WHERE GUID = @p0", agentGUID)
            Return If(dt.Rows.Count > 0, dt.Rows(0), Nothing)
        End Function

        ''' <summary>Sets the agent's schemes (GUIDs joined by ";").</summary>
        Public Shared Function UpdateSchemes(ByVal agentGUID As String, ByVal schemes As String) As Boolean
            Return SQL2.ExecuteNonQuery("UPDATE agents SET Schemes = @p1 WHERE GUID = @p0", agentGUID, schemes) > 0
        End Function

    End Class

    Public Class Common

        Private Shared Function Table(ByVal t As dbTables) As String
            Return "`" & HelpersAutoprov.DB.GetTableName(t) & "`"
        End Function

        Private Shared Function Field(ByVal f As String) As String
            Return "`" & f.Replace("`", "") & "`"
        End Function

        Public Shared Function SetAsDeleted(ByVal t As dbTables, ByVal guid As String, ByVal keyField As String) As Boolean
            Return SQL2.ExecuteNonQuery(String.Format("UPDATE {0} SET Deleted = 1 WHERE {1} = @p0", Table(t), Field(keyField)), guid) > 0
        End Function

        Public Shared Function SetAsRestored(ByVal t As dbTables, ByVal guid As String, ByVal keyField As String) As Boolean
            Return SQL2.ExecuteNonQuery(String.Format("UPDATE {0} SET Deleted = 0 WHERE {1} = @p0", Table(t), Field(keyField)), guid) > 0
        End Function

        ''' <summary>Whether another row (GUID other than guid) holds the value in the field.</summary>
        Public Shared Function ExistingValue(ByVal guid As String, ByVal t As dbTables, ByVal fieldName As String, ByVal value As Object, ByVal valueType As Type) As Boolean
            Return CInt(SQL2.ExecuteScalar(String.Format("SELECT COUNT(*) FROM {0} WHERE {1} = @p0 AND GUID <> @p1", Table(t), Field(fieldName)), Convert.ChangeType(value, valueType), guid)) > 0
        End Function

        ''' <summary>Sets one field of the row of that GUID.</summary>
        Public Shared Function SetSingleValue(ByVal t As dbTables, ByVal guid As String, ByVal fieldName As String, ByVal value As Object) As Boolean
            Return SQL2.ExecuteNonQuery(String.Format("UPDATE {0} SET {1} = @p1 WHERE GUID = @p0", Table(t), Field(fieldName)), guid, value) > 0
        End Function

        ''' <summary>Deletes the row whose key field holds the value; caller names the page for the log.</summary>
        Public Shared Function DELETE_FROM_TABLE(ByVal caller As String, ByVal t As dbTables, ByVal keyValue As String, ByVal keyField As String) As Boolean
            Try
                Return SQL2.ExecuteNonQuery(String.Format("DELETE FROM {0} WHERE {1} = @p0", Table(t), Field(keyField)), keyValue) > 0
            Catch ex As Exception
                HelpersAutoprov.Log.WriteLog(caller, ex.Message)
                Return False
            End Try
        End Function

    End Class

    Partial Public Class Schemes

        ''' <summary>Inserts or updates a scheme.</summary>
        Public Shared Function Save(ByVal guid As String, ByVal description As String, ByVal active As Integer, ByVal isBrand As Integer, ByVal phoneId As String,
                                    ByVal disablePoll As Integer, ByVal pollTimer As Integer, ByVal priorPoll As Integer, ByVal pollIndex As Integer, ByVal brandId As Integer,
                                    ByVal setupTemplate As String, ByVal acsActive As Integer, ByVal acsServer As String, ByVal maxLicences As Integer, ByVal validUntil As Date,
                                    ByVal forceDisplayName As Integer, ByVal forceUsername As Integer, ByVal forceAuthUsername As Integer, ByVal forcePassword As Integer,
                                    ByVal sequence As fetchUrlSequence, ByVal reloadPoll As Integer, ByVal deleted As Boolean) As Boolean
            Return SQL2.ExecuteNonQuery("INSERT INTO schemes (GUID, Description, active, isBrand, phoneId, disablePoll, pollTimer, priorPoll, pollIndex, brandId, SetupTemplate, " &
                "ACSActive, ACSServer, maxLicences, validUntil, forceDisplayName, forceUsername, forceAuthUsername, forcePassword, fetchUrlSequence, reloadPoll, Deleted) " &
                "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12, @p13, @p14, @p15, @p16, @p17, @p18, @p19, @p20, @p21) ON DUPLICATE KEY UPDATE " &
                "Description = @p1, active = @p2, isBrand = @p3, phoneId = @p4, disablePoll = @p5, pollTimer = @p6, priorPoll = @p7, pollIndex = @p8, brandId = @p9, " &
                "SetupTemplate = @p10, ACSActive = @p11, ACSServer = @p12, maxLicences = @p13, validUntil = @p14, forceDisplayName = @p15, forceUsername = @p16, " &
                "forceAuthUsername = @p17, forcePassword = @p18, fetchUrlSequence = @p19, reloadPoll = @p20, Deleted = @p21",
                guid, description, active, isBrand, phoneId, disablePoll, pollTimer, priorPoll, pollIndex, brandId, If(setupTemplate, ""), acsActive, If(acsServer, ""),
                maxLicences, validUntil, forceDisplayName, forceUsername, forceAuthUsername, forcePassword, CInt(sequence), reloadPoll, deleted) > 0
        End Function

        ''' <summary>
        ''' Copies a scheme with its parameters under a new GUID (newGUID, also its phone ID), with its groups and
        ''' accounts (in the copied groups) where asked; the copy's description ends with " (copy)".
        ''' </summary>
        Public Shared Function duplicateScheme(ByVal schemeGUID As String, ByRef newGUID As String, ByVal withGroups As Boolean, ByVal withAccounts As Boolean) As Boolean
            Dim source As DataTable = SQL2.GetDataTable("SELECT * FROM schemes WHERE GUID = @p0", schemeGUID)
            If source.Rows.Count = 0 Then Return False
            newGUID = HelpersObnorelPublic.Common.NewGUID(32)
            source.Rows(0)("GUID") = newGUID
            source.Rows(0)("phoneId") = newGUID
            source.Rows(0)("Description") = CStr(source.Rows(0)("Description")) & " (copy)"
            SQL2.InsertRows("schemes", source)
            Dim copies As New List(Of String) From {"params"}
            If withGroups Then copies.Add("groups")
            If withAccounts Then copies.Add("accounts")
            Dim copied As New Dictionary(Of String, String)
            For Each t As String In copies
                Dim rows As DataTable = SQL2.GetDataTable(String.Format("SELECT * FROM {0} WHERE SchemeGUID = @p0", t), schemeGUID)
                For Each r As DataRow In rows.Rows
                    copied(CStr(r("GUID"))) = HelpersObnorelPublic.Common.NewGUID(32)
                    r("GUID") = copied(CStr(r("GUID")))
                    r("SchemeGUID") = newGUID
                    If t = "accounts" AndAlso copied.ContainsKey(CStr(r("GroupGUID"))) Then r("GroupGUID") = copied(CStr(r("GroupGUID")))
                Next
                SQL2.InsertRows(t, rows)
            Next
            Return True
        End Function

        ''' <summary>Switches a scheme between a brand scheme and an auto-provisioning scheme.</summary>
        Public Shared Function ToggleIsBrand(ByVal schemeGUID As String) As Boolean
            Return SQL2.ExecuteNonQuery("UPDATE schemes SET isBrand = 1 - isBrand WHERE GUID = @p0", schemeGUID) > 0
        End Function

        ''' <summary>Removes a deleted scheme for good, with its parameters, groups and accounts.</summary>
        Public Shared Function RemoveScheme(ByVal schemeGUID As String) As Boolean
            For Each t As String In New String() {"params", "groups", "accounts", "poll_counter"}
                SQL2.ExecuteNonQuery(String.Format("DELETE FROM {0} WHERE SchemeGUID = @p0", t), schemeGUID)
            Next
            Return SQL2.ExecuteNonQuery("DELETE FROM schemes WHERE GUID = @p0 AND Deleted = 1", schemeGUID) > 0
        End Function

    End Class

    Public Class SchemesV2

        ''' <summary>
        ''' The schemes of the list: a super admin's all of them (those of the agent, where one is
        ''' chosen), another agent's his own; brand schemes or auto-provisioning schemes; with
        ''' onlyActive only the active ones; with an alphabetical index those whose description starts
        ''' with it; hasAlternativeSetupTemplate where
        ''' the scheme is of the licence's alternative brand.
        ''' </summary>
        Public Shared Function getSchemes(ByVal isSuperAdmin As Boolean, ByVal agentSchemes As List(Of String), ByVal agentGUID As String, ByVal brands As Boolean,
                                          ByVal onlyActive As Boolean, ByVal alphaIndex As String, ByVal licensePollTimer As Integer,
                                          ByVal licenseBrands As List(Of HelpersAutoprov.XLicense.LicBrand), ByVal setupsFolder As String) As DataTable
            Dim schemes As String = ";" & String.Join(";", agentSchemes) & ";"
            If isSuperAdmin Then
                schemes = If(agentGUID > "", ";" & CStr(If(SQL2.ExecuteScalar("SELECT Schemes FROM agents WHERE GUID = @p0", agentGUID), "")) & ";", "")
            End If
            Dim alternativeBrand As Integer = If(licenseBrands.Count > 1, licenseBrands(1).BrandID, -1)
            Return SQL2.GetDataTable("SELECT *, brandId = @p4 AS hasAlternativeSetupTemplate FROM schemes " &
                                     "WHERE (@p0 = '' OR INSTR(@p0, CONCAT(';', GUID, ';')) > 0) AND isBrand = @p1 AND (active = 1 OR NOT @p2) AND Description LIKE CONCAT(@p3, '%') " &
                                     "ORDER BY Description", schemes, brands, onlyActive, If(alphaIndex, ""), alternativeBrand)
        End Function

    End Class

    Public Class Polling

        ''' <summary>Marks the scheme, so that its phones reload at their next poll.</summary>
        Public Shared Function SetReloadPoll(ByVal schemeGUID As String, ByVal phoneId As String, ByVal accountGUID As String, ByVal pollTimer As Integer) As Boolean
            Return SQL2.ExecuteNonQuery("UPDATE schemes SET reloadPoll = 1 WHERE GUID = @p0", schemeGUID) > 0
        End Function

    End Class

    Partial Public Class ImportExport

        ''' <summary>Puts the scheme's row and its parameters into the data set (tables schemes and params).</summary>
        Public Shared Sub ExportSchemes(ByVal ds As DataSet, ByVal schemeGUID As String)
            For Each t As String In New String() {"schemes", "params"}
                Dim dt As DataTable = SQL2.GetDataTable(String.Format("SELECT * FROM {0} WHERE {1} = @p0", t, If(t = "schemes", "GUID", "SchemeGUID")), schemeGUID)
                dt.TableName = t
                ds.Tables.Add(dt)
            Next
        End Sub

    End Class

End Namespace
