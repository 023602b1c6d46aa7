Namespace AutoprovConsts

    ''' <summary>The tables of the database (HelpersAutoprov.DB.GetTableName gives their names).</summary>
    Public Enum dbTables
        agents
        accounts
        accountsAuth2
        accountsSrvSubscribers
        langs
        licenses
        maillists
        maillistsDetailNumbers
        messages
        params
        problemsType
        Schemes
        LicenseKeys
        PhoneIds
        Licensing
        LicensingParams
        Licensing_Prices
        WebServerCredentials
        TblLicensingRequestHistory
        TblLicenseRequestCalculation
        TblLicenseRequestCalculationHardcopy
        TblLicenseRequestCalculationUpdatesTMP
        TblLicenseRequestCalculationCancellationsTMP
        TblLicenseRequestHistoryDistinctCustomerTMP
        ninjaKeysRequestLicenseHistory
        ninjaKeysRequestLicenseCalculation
        ninjaKeysRequestLicenseCalculationHardcopy
        ninjaKeysRequestLicenseCalculationUpdates
        ninjaKeysRequestLicenseCalculationCancellations
        ninjaKeysRequestLicenseSecurityClientCRM
        ninja_keys_request_license_calculation_hardcopy
    End Enum

    ''' <summary>The kinds of a scheme's parameters (params.ParamType); ALL for every kind.</summary>
    Public Enum ParamsTypes
        ALL = -1
        PARAMS = 0
        VARS = 1
    End Enum

    ''' <summary>The poll indexes of a scheme.</summary>
    Public Enum Polls
        Poll1 = 0
        Poll2 = 1
        Poll3 = 2
        Poll4 = 3
    End Enum

    ''' <summary>The order in which the phone software tries the fetch URLs.</summary>
    Public Enum fetchUrlSequence
        PrimaryFallback = 0
        FallbackPrimary = 1
        PrimaryOnly = 2
        FallbackOnly = 3
    End Enum

    Public Class Software
        ''' <summary>The query string of the phone software's fetch URL: the parameter names and their placeholders, in pairs.</summary>
        Public Class FetchURL
            Public Class Names
                Public Shared ReadOnly Base As String() = {"wu", "ww", "wd", "wc", "wi", "li", "lc"}
                Public Shared ReadOnly SipUserData As String() = {"iu", "ip", "ui", "au", "dn"}
                Public Shared ReadOnly SipUserPwd As String() = {"pw", "ts"}
            End Class
            Public Class Values
                Public Shared ReadOnly Base As String() = {"%%winuser%%", "%%winworkgroup%%", "%%windomain%%", "%%wincomputername%%", "%%winlocalip%%", "%%license_id%%", "%%lcid%%"}
                Public Shared ReadOnly SipUserData As String() = {"%%intusername%%", "%%intpassword%%", "%%userid%%", "%%authusername%%", "%%displayname%%"}
                Public Shared ReadOnly SipUserPwd As String() = {"%%password%%", "%%tagstr%%"}
            End Class
        End Class
    End Class

End Namespace
