Namespace AutoprovLibs.v2

    Namespace Structures

        ''' <summary>A software template (setup) file: its path, version and build.</summary>
        Public Class SoftwareTemplateFileInfo
            Public FilePath As String = ""
            Public Version As String = ""
            Public Build As String = ""
            ''' <summary>The version as a number: 8.5.0 gives 8005000.</summary>
            Public SoftwareVersionInt As Integer
        End Class

    End Namespace

    Partial Public Class Setup

        ''' <summary>What a setup build gives: the scheme's setups (Unknown), one EXE, one MSI, the enterprise ZIP.</summary>
        Public Enum OutputSotwareType
            Unknown = 0
            Single_EXE = 1
            Single_MSI = 2
            EnterpriseZIP = 3
        End Enum

    End Class

End Namespace
