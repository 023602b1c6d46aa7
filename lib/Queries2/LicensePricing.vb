Imports AutoprovLibs.v2.Structures
Imports HelpersObnorelPublic

Namespace Queries2

    Partial Public Class Licensing

        ''' <summary>The customers' schemes that have licence requests, by customer; the error in err.</summary>
        Public Shared Function GetLicensePricingSchemes(ByRef err As String) As List(Of LicensePricingScheme)
            ' Any exception from the query or the mapping is caught, its message put in err and an
            ' empty list returned. err is written only on failure, so callers must test err, not
            ' the list's count, to tell a failure from no requests.
            Try
                ' DISTINCT leaves one row per customer and scheme pair of the request history. The
                ' left joins keep pairs whose customer or scheme has no row, and IFNULL then shows
                ' the bare GUID as the description, which also decides where that row sorts.
                Dim dt As DataTable = SQL2.GetDataTable("SELECT DISTINCT h.CustomerGUID, IFNULL(c.Company, h.CustomerGUID) AS CustomerDesc, h.SchemeGUID, IFNULL(s.Description, h.SchemeGUID) AS SchemeDesc " &
                    "FROM ninja_keys_request_license_history h LEFT JOIN ninja_keys_request_license_security_client_crm c ON c.GUID = h.CustomerGUID " &
                    "LEFT JOIN schemes s ON s.GUID = h.SchemeGUID ORDER BY CustomerDesc, SchemeDesc")
                Return Data.DataTableToList(Of LicensePricingScheme)(dt)
            Catch ex As Exception
                err = ex.Message
                Return New List(Of LicensePricingScheme)
            End Try
        End Function

        ''' <summary>The prices of a scheme, the latest start first.</summary>
        Public Shared Function GetLicensePricing(ByVal schemeGUID As String) As List(Of LicensePricing)
            ' Sorted by CalculationStart descending, so row 0 is the price with the latest start.
            Return Data.DataTableToList(Of LicensePricing)(SQL2.GetDataTable("SELECT GUID, CustomerGUID, SchemeGUID, CalculationStart, UnitPrice FROM licensing_prices WHERE SchemeGUID = @p0 ORDER BY CalculationStart DESC", schemeGUID))
        End Function

        ''' <summary>Saves a price (a new one where guid is "").</summary>
        Public Shared Function SaveLicensePricing(ByVal guid As String, ByVal customerGUID As String, ByVal schemeGUID As String, ByVal description As String,
                                                  ByVal calculationStart As Date, ByVal unitPrice As Double) As Boolean
            ' The last argument is True exactly when guid is "", so SaveRow is told to add a new
            ' row rather than update the row whose GUID matches.
            Return SQL2.SaveRow("licensing_prices", New List(Of SQL2.FieldValue) From {New SQL2.FieldValue("CustomerGUID", customerGUID), New SQL2.FieldValue("SchemeGUID", schemeGUID),
                New SQL2.FieldValue("CalculationStart", calculationStart), New SQL2.FieldValue("UnitPrice", unitPrice)}, "GUID", guid, guid = "")
        End Function

        Public Class Stats

            ''' <summary>The schemes that have licence keys (SchemeGUID, Description).</summary>
            Public Shared Function GetSchemes() As DataTable
                ' Keys whose scheme has no row in schemes still appear, with their SchemeGUID as
                ' the description.
                Return SQL2.GetDataTable("SELECT DISTINCT k.SchemeGUID, IFNULL(s.Description, k.SchemeGUID) AS Description FROM licensekeys k LEFT JOIN schemes s ON s.GUID = k.SchemeGUID ORDER BY Description")
            End Function

            ''' <summary>The licences of the schemes (GUIDs joined by ";") per day between the dates.</summary>
            Public Shared Function GetLicensesPerDay(ByVal schemeGUIDs As String, ByVal dateStart As Date, ByVal dateEnd As Date) As DataTable
                ' The list is wrapped in ";" so that INSTR matches whole GUIDs only: "a;b" becomes
                ' ";a;b;", which contains ";a;" but not ";ab;". The end is the day after dateEnd
                ' at midnight and is excluded, so days 1 to 3 take LicenseDate from day 1 00:00 up
                ' to, but not including, day 4 00:00. CAST turns the sum into an integer column.
                Return SQL2.GetDataTable("SELECT SchemeGUID, DATE(LicenseDate) AS LicenseDay, CAST(SUM(LicenseCounter) AS SIGNED) AS LicenseCounter FROM licensekeys " &
                    "WHERE INSTR(@p0, CONCAT(';', SchemeGUID, ';')) > 0 AND LicenseDate >= @p1 AND LicenseDate < @p2 GROUP BY SchemeGUID, DATE(LicenseDate) ORDER BY LicenseDay",
                    ";" & schemeGUIDs & ";", dateStart.Date, dateEnd.Date.AddDays(1))
            End Function

        End Class

    End Class

End Namespace
