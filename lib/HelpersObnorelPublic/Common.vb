Imports System.Web.Script.Serialization
Imports System.Web.UI

Namespace HelpersObnorelPublic

    Public Class Common

        ''' <summary>A date as the editor shows it: dd.MM.yyyy, with the time HH:mm:ss; no date (Date.MinValue) as empty.</summary>
        Public Shared Function FormatDate(ByVal value As Date, ByVal withTime As Boolean) As String
            If value = Date.MinValue Then Return ""
            Return value.ToString(If(withTime, "dd.MM.yyyy HH:mm:ss", "dd.MM.yyyy"))
        End Function

        ''' <summary>A size in bytes as its number of bytes; grouped in thousands (1,434) where asked.</summary>
        Public Shared Function GetFileSize(ByVal bytes As Long, ByVal grouped As Boolean) As String
            Return bytes.ToString(If(grouped, "#,0", "0"), Globalization.CultureInfo.InvariantCulture)
        End Function

        ''' <summary>A date as MySQL writes it: yyyy-MM-dd, with the time HH:mm:ss.</summary>
        Public Shared Function MySqlDate(ByVal value As Date, ByVal withTime As Boolean) As String
            Return value.ToString(If(withTime, "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd"), Globalization.CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' A date from its text: yyyy-MM-dd (with the time, or as yyyy-M-d), dd.MM.yyyy or dd.MM.yy (as 20yy); 1899-12-31 where the text is
        ''' no date.
        ''' </summary>
        Public Shared Function StringToDate(ByVal text As String) As Date
            Dim d As Date
            Dim culture As Globalization.CultureInfo = CType(Globalization.CultureInfo.InvariantCulture.Clone, Globalization.CultureInfo)
            culture.DateTimeFormat.Calendar.TwoDigitYearMax = 2099
            If Date.TryParseExact(If(text, "").Trim, New String() {"yyyy-MM-dd HH:mm:ss", "yyyy-M-d", "dd.MM.yyyy", "d.M.yyyy", "dd.MM.yyyy HH:mm:ss", "d.M.yy"},
                                  culture, Globalization.DateTimeStyles.None, d) Then Return d
            Return New Date(1899, 12, 31)
        End Function

        ''' <summary>A number from its text, with "." or "," as the decimal point; 0 where it is none.</summary>
        Public Shared Function StringToDouble(ByVal text As String) As Double
            Dim d As Double
            Double.TryParse(If(text, "").Trim.Replace(",", "."), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, d)
            Return d
        End Function

        ''' <summary>The items joined by the separator.</summary>
        Public Shared Function ArrayToString(ByVal items As IEnumerable, ByVal separator As String) As String
            Return String.Join(separator, items.Cast(Of Object))
        End Function

        ''' <summary>Whether the text contains the search text, ignoring case.</summary>
        Public Shared Function StringsContains(ByVal text As String, ByVal search As String) As Boolean
            Return If(text, "").IndexOf(If(search, ""), StringComparison.OrdinalIgnoreCase) >= 0
        End Function

        ''' <summary>A new GUID as hex digits, at most length of them.</summary>
        Public Shared Function NewGUID(ByVal length As Integer) As String
            Dim g As String = Guid.NewGuid.ToString("N")
            Return g.Substring(0, Math.Min(length, g.Length))
        End Function

    End Class

    ''' <summary>The rights of the signed-in agent on the pages.</summary>
    Public Class PageRights

        ''' <summary>
        ''' Whether the agent has the right (Enums.Rights): the owner and super admins have all rights,
        ''' other agents those listed in their Rights.
        ''' </summary>
        Public Shared Function HasRight(ByVal agent As Structures.Agent, ByVal right As Integer) As Boolean
            If agent Is Nothing Then Return False
            If agent.AgentType <= Enums.AgentType.SuperAdmin Then Return True
            Dim rights As Object = SQL2.ExecuteScalar("SELECT Rights FROM agents WHERE GUID = @p0", agent.GUID)
            Return rights IsNot Nothing AndAlso Not IsDBNull(rights) AndAlso CStr(rights).Split(";"c).Contains(CStr(right))
        End Function

        ''' <summary>
        ''' Ends the request with the message where the agent may not see the page; edit holds only
        ''' where show does.
        ''' </summary>
        Public Shared Sub HasPageRights(ByVal agent As Structures.Agent, ByRef show As Boolean, ByRef edit As Boolean, ByVal message As String)
            edit = edit AndAlso show
            If show Then Exit Sub
            Dim r As HttpResponse = HttpContext.Current.Response
            r.Clear()
            r.Write(message)
            r.End()
        End Sub

        ''' <summary>Empties the page's content (its content placeholders, else its form) and shows the message there.</summary>
        Public Shared Sub ClearPageControls(ByVal message As String)
            Dim p As Page = Scripts.CurrentPage
            Dim holders As New List(Of Control)
            If p.Master IsNot Nothing Then FindHolders(p.Master, holders)
            If holders.Count = 0 Then holders.Add(p.Form)
            For Each h As Control In holders
                h.Controls.Clear()
                h.Controls.Add(New LiteralControl(message))
            Next
        End Sub

        Private Shared Sub FindHolders(ByVal c As Control, ByVal holders As List(Of Control))
            For Each child As Control In c.Controls
                If TypeOf child Is WebControls.ContentPlaceHolder Then holders.Add(child) Else FindHolders(child, holders)
            Next
        End Sub

    End Class

    Public Class json

        ''' <summary>Writes the object as JSON to the response.</summary>
        Public Shared Sub ResponseJSonObject(ByVal value As Object)
            Dim r As HttpResponse = HttpContext.Current.Response
            r.ContentType = "application/json"
            r.Write(New JavaScriptSerializer With {.MaxJsonLength = Integer.MaxValue}.Serialize(value))
        End Sub

    End Class

End Namespace
