Imports System.Xml.Serialization
Imports HelpersObnorelPublic

Namespace AutoprovLibs.v2

    Namespace Structures

        ''' <summary>
        ''' The schemes that the licence requests' customers have on other installations
        ''' (extern_scheme_definitions.xml in the data folder).
        ''' </summary>
        Public Class ExternSchemesDefinition
            <XmlElement("customer")>
            Public Customers As New List(Of Customer)

            Public Class Customer
                <XmlAttribute("guid")>
                Public CustomerGUID As String = ""
                <XmlElement("scheme")>
                Public ExternSchemes As New List(Of ExternScheme)

                Public Class ExternScheme
                    <XmlAttribute("guid")>
                    Public SchemeGUID As String = ""
                    <XmlAttribute("description")>
                    Public Description As String = ""
                End Class
            End Class
        End Class

        ''' <summary>A price of a customer's scheme from a month on.</summary>
        Public Class LicensePricing
            Public GUID As String = ""
            Public CustomerGUID As String = ""
            Public SchemeGUID As String = ""
            Public CalculationStart As Date
            Public UnitPrice As Double
        End Class

        ''' <summary>A customer's scheme that has licence requests, with their names.</summary>
        Public Class LicensePricingScheme
            Public CustomerGUID As String = ""
            Public CustomerDesc As String = ""
            Public SchemeGUID As String = ""
            Public SchemeDesc As String = ""
        End Class

        Namespace DB
            ''' <summary>A month's calculation hard copy: its year, month and the PDF's length.</summary>
            Public Class ninja_keys_request_license_calculation_hardcopy
                Public GUID As String = ""
                Public Year As Integer
                Public Month As Integer
                Public DataLength As Long
            End Class
        End Namespace

    End Namespace

    Namespace Queries

        Public Class Licencing

            ''' <summary>The customers of the licence requests (GUID, Company).</summary>
            Public Shared Function GetRequestCustomers() As DataTable
                Return SQL2.GetDataTable("SELECT GUID, Company FROM ninja_keys_request_license_security_client_crm ORDER BY Company")
            End Function

        End Class

    End Namespace

End Namespace
