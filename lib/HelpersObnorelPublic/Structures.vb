Namespace HelpersObnorelPublic

    Namespace Enums

        ''' <summary>Agent types, from the owner of the installation down to the operators.</summary>
        Public Enum AgentType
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
            Public Schemes As New List(Of String)

            Public Sub New(ByVal guid As String, ByVal agentType As Enums.AgentType, ByVal login As String, ByVal email As String,
                           ByVal firstname As String, ByVal lastname As String, ByVal phone As String, ByVal lastLogin As DateTime)
                Me.GUID = guid
                Me.AgentType = agentType
                Me.Firstname = firstname
                Me.Lastname = lastname
            End Sub
        End Class

        Public Class Licensing

            ''' <summary>The filter of the licence keys' list, with its page.</summary>
            Public Class Filter
                Public SchemeGUID As String = ""
                Public CustomerNumber As String = ""
                Public InvoiceNumber As String = ""
                Public LicenseKey As String = ""
                Public PhoneID As String = ""
                ''' <summary>0 or 1; -1 for keys of both kinds.</summary>
                Public IsTestKey As Integer = -1
                Public PageIndex As Integer
                Public PageSize As Integer

                ''' <summary>No filter: the first page.</summary>
                Public Sub New(ByVal pageSize As Integer)
                    Me.PageSize = pageSize
                End Sub

                Public Sub New(ByVal schemeGUID As String, ByVal customerNumber As String, ByVal invoiceNumber As String, ByVal licenseKey As String,
                               ByVal phoneID As String, ByVal isTestKey As Integer, ByVal pageIndex As Integer, ByVal pageSize As Integer)
                    Me.SchemeGUID = If(schemeGUID, "")
                    Me.CustomerNumber = If(customerNumber, "")
                    Me.InvoiceNumber = If(invoiceNumber, "")
                    Me.LicenseKey = If(licenseKey, "")
                    Me.PhoneID = If(phoneID, "")
                    Me.IsTestKey = isTestKey
                    Me.PageIndex = pageIndex
                    Me.PageSize = pageSize
                End Sub
            End Class

        End Class

    End Namespace

End Namespace
