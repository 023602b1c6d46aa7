Imports System.Text
Imports HelpersObnorelPublic

Namespace HelpersAutoprov

    Public Module Common

        ''' <summary>
        ''' Whether the agent is a super admin of a licensed installation: the licence names a customer
        ''' and the agent is the owner or a super admin.
        ''' </summary>
        Public Function IsMelvaRexSuperAdmin(ByVal customerGUID As String, ByVal agentType As HelpersObnorelPublic.Enums.AgentType) As Boolean
            Return customerGUID > "" AndAlso agentType <= HelpersObnorelPublic.Enums.AgentType.SuperAdmin
        End Function

    End Module

    Public Class DB

        ''' <summary>The name of a table of the database.</summary>
        Public Shared Function GetTableName(ByVal table As AutoprovConsts.dbTables) As String
            Select Case table
                Case AutoprovConsts.dbTables.Licensing : Return "licensekeys"
                Case AutoprovConsts.dbTables.TblLicensingRequestHistory, AutoprovConsts.dbTables.ninjaKeysRequestLicenseHistory
                    Return "ninja_keys_request_license_history"
                Case AutoprovConsts.dbTables.TblLicenseRequestHistoryDistinctCustomerTMP, AutoprovConsts.dbTables.ninjaKeysRequestLicenseSecurityClientCRM
                    Return "ninja_keys_request_license_security_client_crm"
                Case AutoprovConsts.dbTables.TblLicenseRequestCalculation, AutoprovConsts.dbTables.ninjaKeysRequestLicenseCalculation
                    Return "ninja_keys_request_license_calculation"
                Case AutoprovConsts.dbTables.TblLicenseRequestCalculationHardcopy, AutoprovConsts.dbTables.ninjaKeysRequestLicenseCalculationHardcopy,
                     AutoprovConsts.dbTables.ninja_keys_request_license_calculation_hardcopy
                    Return "ninja_keys_request_license_calculation_hardcopy"
                Case AutoprovConsts.dbTables.TblLicenseRequestCalculationUpdatesTMP, AutoprovConsts.dbTables.ninjaKeysRequestLicenseCalculationUpdates
                    Return "ninja_keys_request_license_calculation_updates"
                Case AutoprovConsts.dbTables.TblLicenseRequestCalculationCancellationsTMP, AutoprovConsts.dbTables.ninjaKeysRequestLicenseCalculationCancellations
                    Return "ninja_keys_request_license_calculation_cancellations"
                Case Else : Return table.ToString.ToLower
            End Select
        End Function

    End Class

    Partial Public Class Software

        ''' <summary>Appends the name=value pairs to a fetch URL's query string ("?" before the first).</summary>
        Public Shared Sub BuildFetchUrlQS(ByVal sb As StringBuilder, ByVal names As String(), ByVal values As String())
            For i As Integer = 0 To names.Length - 1
                sb.Append(If(sb.Length = 0, "?", "&")).Append(names(i)).Append("=").Append(values(i))
            Next
        End Sub

    End Class

    Partial Public Class Services

        ''' <summary>The URL of a service of the autoprovisioning application at baseURL (service.ashx?service=...).</summary>
        Public Shared Function BuildServiceURL(ByVal baseURL As String, ByVal service As Service, ByVal action As String, ByVal serverGUID As String, ByVal data As String) As String
            Dim sb As New StringBuilder(baseURL)
            If Not baseURL.EndsWith("/") Then sb.Append("/")
            sb.Append("service.ashx?service=").Append(service.ToString)
            If action > "" Then sb.Append("&action=").Append(HttpUtility.UrlEncode(action))
            If serverGUID > "" Then sb.Append("&server=").Append(HttpUtility.UrlEncode(serverGUID))
            If data > "" Then sb.Append("&data=").Append(HttpUtility.UrlEncode(data))
            Return sb.ToString
        End Function

    End Class

    Partial Public Class Application

        Public Class v2

            ''' <summary>
            ''' Asks the autoprovisioning application (the licence's autoprovURL) to reload the data of a
            ''' service; False where there is none or it does not answer.
            ''' </summary>
            Public Shared Function ReloadAutoprovAppicationData(ByVal service As Services.Service) As Boolean
                Dim lic As XLicense.Lic = CType(HttpContext.Current.Application("AppVarName_License"), XLicense.Lic)
                If lic Is Nothing OrElse lic.autoprovURL = "" Then Return False
                Try
                    Using wc As New Net.WebClient
                        wc.DownloadString(Services.BuildServiceURL(lic.autoprovURL, service, "reload", lic.serverGUID, ""))
                    End Using
                    Return True
                Catch
                    Return False
                End Try
            End Function

        End Class

    End Class

End Namespace
