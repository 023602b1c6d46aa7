' Defines the Rights enumeration of permission codes, with a Show member and usually a paired Edit
' or Delete member for each area; as a module member, it can be used without naming the module.
Imports Microsoft.VisualBasic

Public Module Enums

    Public Enum Rights
        ''' <summary>
        ''' Zero is the default value of an unassigned Rights variable, so such a variable reads as
        ''' NotSet.
        ''' </summary>
        NotSet = 0
        ''' <summary>
        ''' Within each pair the Edit or Delete code is one above the Show code, as 11 and 12 here;
        ''' PollStatsShow and ImportExportEdit have no partner.
        ''' </summary>
        AgentsShow = 11
        AgentsEdit = 12
        SchemesShow = 21
        SchemesEdit = 22
        ContactsShow = 25
        ContactsEdit = 26
        AccountsShow = 31
        AccountsEdit = 32
        GroupsShow = 33
        GroupsEdit = 34
        GroupParamsShow = 35
        GroupParamsEdit = 36
        ParamsShow = 41
        ParamsEdit = 42
        ParamsEditorShow = 43
        ParamsEditorEdit = 44
        ParamsErrorsShow = 45
        ParamsErrorsEdit = 46
        MessagesShow = 51
        MessagesEdit = 52
        FormsShow = 55
        FormsEdit = 56
        LogsShow = 61
        LogsDelete = 62
        AllLogsShow = 65
        AllLogsDelete = 66
        PollStatsShow = 67
        ImportExportEdit = 72
        SoftwareShow = 81
        SoftwareEdit = 82
        ConfigurationShow = 91
        ConfigurationEdit = 92
        LicenseShow = 95
        LicenseEdit = 96
        LicenseKeysShow = 121
        LicenseKeysEdit = 122
        LicenseCalculationShow = 131
        LicenseCalculationEdit = 132
        LicensePricingShow = 135
        LicensePricingEdit = 136
    End Enum

End Module
