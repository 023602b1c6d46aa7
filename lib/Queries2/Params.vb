Imports AutoprovConsts
Imports HelpersObnorelPublic

Namespace Queries2

    Public Class Params

        ''' <summary>The scheme's parameters of the type (its variables where none is given) as "path=value" lines.</summary>
        Public Shared Function getParams(ByVal schemeGUID As String, Optional ByVal type As ParamsTypes = ParamsTypes.VARS) As String
            ' CInt(type) is compared with 0, so a negative type number drops the type filter and
            ' returns parameters of every type.
            Dim dt As DataTable = SQL2.GetDataTable("SELECT ParamPath, ParamValue FROM params WHERE SchemeGUID = @p0 AND (@p1 < 0 OR ParamType = @p1) ORDER BY ParamPath", schemeGUID, CInt(type))
            ' Every row gives "path=value" followed by CRLF, the last one included. A scheme with
            ' no matching rows gives "".
            Return String.Concat(dt.Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0)) & "=" & CStr(r(1)) & vbCrLf))
        End Function

    End Class

    Partial Public Class Schemes

        ''' <summary>The setup templates of the licence's brands, newest first.</summary>
        Public Shared Function GetSetupTemplates(ByVal brands As List(Of HelpersAutoprov.XLicense.LicBrand)) As List(Of Structures.SetupTemplate)
            ' The brand IDs are joined the same way as the other lists; brands 3 and 7 give
            ' ";3;7;".
            Dim ids As String = ";" & String.Join(";", brands.Select(Function(b) b.BrandID)) & ";"
            ' Rows are sorted by Version, then Build, both descending, and each row maps to one
            ' SetupTemplate in that order.
            Return SQL2.GetDataTable("SELECT BrandID, Version, Build FROM setuptemplates WHERE INSTR(@p0, CONCAT(';', BrandID, ';')) > 0 ORDER BY Version DESC, Build DESC", ids).
                Rows.Cast(Of DataRow).Select(Function(r) New Structures.SetupTemplate With {.BrandID = CInt(r(0)), .Version = CStr(r(1)), .Build = CStr(r(2))}).ToList
        End Function

    End Class

End Namespace
