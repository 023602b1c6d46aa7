''' <summary>The session of a signed-in agent, kept in Session("SessionVariables").</summary>
<Serializable>
Public Class SessionVars
    Public agent As HelpersObnorelPublic.Structures.Agent
    Public Language As HelpersObnorelPublic.Enums.Language
    Public Brands As Boolean
    Public sys_recordsetCountSchemes As Integer = 20
    Public sys_softwareFolderPath As String = ""
End Class
