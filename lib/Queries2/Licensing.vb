Imports HelpersObnorelPublic

Namespace Queries2

    Partial Public Class Schemes

        ''' <summary>The schemes (GUID, Description, IsBrand) of a super admin, else those of the agent.</summary>
        Public Shared Function getSchemesList(ByVal isSuperAdmin As Boolean, ByVal agentSchemes As List(Of String)) As DataTable
            ' When isSuperAdmin is true, @p0 alone satisfies the condition and every undeleted
            ' scheme is listed. Otherwise only GUIDs found as ";GUID;" in the wrapped list match;
            ' agent schemes {"a","b"} give ";a;b;".
            Return SQL2.GetDataTable("SELECT GUID, Description, isBrand AS IsBrand FROM schemes WHERE Deleted = 0 AND (@p0 OR INSTR(@p1, CONCAT(';', GUID, ';')) > 0) ORDER BY Description",
                                     isSuperAdmin, ";" & String.Join(";", agentSchemes) & ";")
        End Function

    End Class

    Partial Public Class Licensing

        ''' <summary>
        ''' The page of licence keys that the filter asks for (newest first), the phone IDs of those keys
        ''' and their logs, and the schemes, as the tables named by the data members; recordCount: the
        ''' number of keys that the filter finds.
        ''' </summary>
        Public Shared Function GetLicenseKeys(ByRef recordCount As Integer, ByVal keysMember As String, ByVal phonesMember As String, ByVal logsMember As String,
                                              ByVal schemesMember As String, ByVal filter As Structures.Licensing.Filter) As DataSet
            ' Each filter switches itself off on an empty or negative value. An empty SchemeGUID
            ' or PhoneID skips that test, and an empty text makes LIKE '%%', which matches any
            ' non-null value. An IsTestKey below 0 skips the test-key check. A phone ID matches
            ' either the stored ID or its MD5 hex.
            Const where As String = "WHERE (@p0 = '' OR k.SchemeGUID = @p0) AND k.CustomerNumber LIKE CONCAT('%', @p1, '%') AND k.InvoiceNumber LIKE CONCAT('%', @p2, '%') " &
                "AND k.LicenseKey LIKE CONCAT('%', @p3, '%') AND (@p5 < 0 OR k.IsTestKey = @p5) " &
                "AND (@p4 = '' OR EXISTS (SELECT 1 FROM phoneids p WHERE p.LicenseKey = k.LicenseKey AND (p.PhoneId LIKE CONCAT('%', @p4, '%') OR MD5(p.PhoneId) LIKE CONCAT('%', @p4, '%'))))"
            ' The order of this array fixes the @p numbers. @p0 to @p5 are the filter values. @p6
            ' is the offset PageIndex*PageSize and @p7 is the page size, so page 2 of 25 rows
            ' skips 50. The licence key is passed through GetClearCode before it is matched.
            Dim values() As Object = {filter.SchemeGUID, filter.CustomerNumber, filter.InvoiceNumber, AutoprovLibs.v1.JugglerLicenser.GetClearCode(filter.LicenseKey),
                                      filter.PhoneID, filter.IsTestKey, filter.PageIndex * filter.PageSize, filter.PageSize}
            ' Uses the same values but no LIMIT, so recordCount counts every matching key and can
            ' exceed the rows returned.
            recordCount = CInt(SQL2.ExecuteScalar("SELECT COUNT(*) FROM licensekeys k " & where, values))
            Dim ds As New DataSet
            ' Keys with the same LicenseDate are ordered by CustomerNumber.
            Dim keys As DataTable = SQL2.GetDataTable("SELECT k.* FROM licensekeys k " & where & " ORDER BY k.LicenseDate DESC, k.CustomerNumber LIMIT @p6, @p7", values)
            keys.TableName = keysMember
            ds.Tables.Add(keys)
            ' Only the keys on this page are listed, so the phones and logs below are limited to
            ' the page. An empty page gives ";;", which matches only a row with an empty
            ' LicenseKey.
            Dim keyList As String = ";" & String.Join(";", keys.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("LicenseKey")))) & ";"
            Dim phones As DataTable = SQL2.GetDataTable("SELECT * FROM phoneids WHERE INSTR(@p0, CONCAT(';', LicenseKey, ';')) > 0 ORDER BY CreatedDate", keyList)
            phones.TableName = phonesMember
            ds.Tables.Add(phones)
            Dim phoneList As String = ";" & String.Join(";", phones.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("PhoneId")))) & ";"
            ' Logs are chosen by PhoneId, not by key, so a log of a listed phone ID appears
            ' whatever key it was written under. The newest log comes first.
            Dim logs As DataTable = SQL2.GetDataTable("SELECT * FROM licenselogs WHERE INSTR(@p0, CONCAT(';', PhoneId, ';')) > 0 ORDER BY CreatedDate DESC", phoneList)
            logs.TableName = logsMember
            ds.Tables.Add(logs)
            ' All schemes are loaded, deleted ones included, so every key's SchemeGUID can find
            ' its description.
            Dim schemes As DataTable = SQL2.GetDataTable("SELECT GUID, Description FROM schemes")
            schemes.TableName = schemesMember
            ds.Tables.Add(schemes)
            Return ds
        End Function

        ''' <summary>The licence key's row, Nothing where there is none.</summary>
        Public Shared Function GetLicenseKey(ByVal keyGUID As String) As DataRow
            Dim dt As DataTable = SQL2.GetDataTable("SELECT * FROM licensekeys WHERE GUID = @p0", keyGUID)
            ' Only the first matching row is returned.
            Return If(dt.Rows.Count > 0, dt.Rows(0), Nothing)
        End Function

        ''' <summary>The licence key's parameters (text), "" where it has none.</summary>
        Public Shared Function GetLicenseKeyParams(ByVal keyGUID As String) As String
            ' If() turns the Nothing that ExecuteScalar gives for no row into "".
            Return CStr(If(SQL2.ExecuteScalar("SELECT Params FROM licensingparams WHERE GUID = @p0", keyGUID), ""))
        End Function

        Public Shared Function SaveLicenseParams(ByVal keyGUID As String, ByVal params As String) As Boolean
            ' REPLACE writes the row whether or not one exists for the GUID. The result is True
            ' when at least one row is reported as affected.
            Return SQL2.ExecuteNonQuery("REPLACE INTO licensingparams (GUID, Params) VALUES (@p0, @p1)", keyGUID, params) > 0
        End Function

        Public Shared Function RemoveLicenseParams(ByVal keyGUID As String) As Boolean
            ' False when the key had no parameters row to delete.
            Return SQL2.ExecuteNonQuery("DELETE FROM licensingparams WHERE GUID = @p0", keyGUID) > 0
        End Function

        ''' <summary>Sets the key, its counter, factor and date.</summary>
        Public Shared Function SetLicenseNewValues(ByVal keyGUID As String, ByVal licenseKey As String, ByVal counter As Integer, ByVal factor As Double, ByVal licenseDate As Date) As Boolean
            Return SQL2.ExecuteNonQuery("UPDATE licensekeys SET LicenseKey = @p1, LicenseCounter = @p2, Factor = @p3, LicenseDate = @p4 WHERE GUID = @p0",
                                        keyGUID, licenseKey, counter, factor, licenseDate) > 0
        End Function

        ''' <summary>Sets the date until which the key (or the keys, GUIDs joined by ";") are valid.</summary>
        Public Shared Function SetLicenseValidUntil(ByVal keyGUIDs As String, ByVal validUntil As Date) As Boolean
            ' Uses the same ";" wrapping as the other lists, so "g1;g2" updates both keys. The
            ' result is True if any key was updated.
            Return SQL2.ExecuteNonQuery("UPDATE licensekeys SET ValidUntil = @p1 WHERE INSTR(@p0, CONCAT(';', GUID, ';')) > 0", ";" & keyGUIDs & ";", validUntil) > 0
        End Function

        ''' <summary>Logs that the phone ID was deleted from the key.</summary>
        Public Shared Function SetLicensePhoneIdDelete(ByVal phoneGUID As String, ByVal licenseKey As String, ByVal phoneId As String) As Boolean
            ' This only adds a log row; the phoneids row itself is not touched here. The log gets
            ' a new GUID of length 32, and the status and reason are stored as the integers of
            ' their enums.
            Return SQL2.ExecuteNonQuery("INSERT INTO licenselogs (GUID, LicenseKey, PhoneId, CreatedDate, PhoneStatus, Reason) VALUES (@p0, @p1, @p2, NOW(), @p3, @p4)",
                                        HelpersObnorelPublic.Common.NewGUID(32), licenseKey, phoneId, CInt(AutoprovLibs.v1.JugglerLicenser.PhoneActivationStatus.Unregistered),
                                        CInt(HelpersAutoprov.Enums.RegUnregReason.Deleted)) > 0
        End Function

    End Class

End Namespace
