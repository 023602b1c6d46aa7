Namespace HelpersAutoprov.Enums

    ''' <summary>Why a phone's licence registration changed.</summary>
    Public Enum RegUnregReason
        Registered = 0
        Unregistered = 1
        Deleted = 2
    End Enum

    ''' <summary>The kinds of the requests of the licence requests' history.</summary>
    Public Enum ServiceRequestType
        Create = 0
        Update = 1
        Cancel = 2
    End Enum

End Namespace
