Namespace HelpersObnorelPublic

    Namespace Enums

        ''' <summary>Agent types, from the owner of the installation down to the operators.</summary>
        Public Enum AgentType
            ''' <summary>
            ''' Each agent type is given an explicit number, from 0 for the owner up to 5 for the
            ''' country operator. Renumbering one changes the integer that the name converts to.
            ''' </summary>
            Owner = 0
            SuperAdmin = 1
            Queries = 2
            Sales = 3
            operatorSuperAdmin = 4
            operatorCountry = 5
        End Enum

        Public Enum Language
            English = 0
            German = 1
        End Enum

    End Namespace

    Namespace Structures

        ''' <summary>The signed-in agent.</summary>
        <Serializable>
        Public Class Agent
            Public GUID As String
            Public AgentType As Enums.AgentType
            Public Firstname As String
            Public Lastname As String
            ''' <summary>
            ''' Schemes starts as an empty list and the constructor never fills it, so it stays
            ''' empty until other code adds scheme GUIDs to it.
            ''' </summary>
            Public Schemes As New List(Of String)

            ''' <summary>
            ''' Each assignment below uses Me because the parameter of the same name hides the field
            ''' inside the constructor.
            ''' </summary>
            Public Sub New(ByVal guid As String, ByVal agentType As Enums.AgentType, ByVal login As String, ByVal email As String,
                           ByVal firstname As String, ByVal lastname As String, ByVal phone As String, ByVal lastLogin As DateTime)
                Me.GUID = guid
                Me.AgentType = agentType
                Me.Firstname = firstname
                Me.Lastname = lastname
            End Sub
        End Class

    End Namespace

End Namespace
