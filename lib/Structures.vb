''' <summary>The structures of the editor's pages: the licence keys' filter, the setup templates.</summary>
Namespace Structures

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

    ''' <summary>A setup template of a brand: its software version and build.</summary>
    Public Class SetupTemplate
        Public BrandID As Integer
        Public Version As String = ""
        Public Build As String = ""
    End Class

End Namespace
