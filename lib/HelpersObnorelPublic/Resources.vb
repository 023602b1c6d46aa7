Imports System.Web.UI

Namespace HelpersObnorelPublic

    ''' <summary>
    ''' The texts of the pages, from the resource file Strings.resx: the key of a text is the page's
    ''' name, the prefix and the text's number or the control's ID, joined by "_".
    ''' </summary>
    Partial Public Class Resources

        Private Shared ReadOnly pManager As New System.Resources.ResourceManager("HelpersObnorelPublic.Strings", GetType(Resources).Assembly)

        ''' <summary>The texts in the agent's language (where a text has no translation, the English one).</summary>
        Public Shared Function GetResourceManager(ByVal language As Enums.Language) As System.Resources.ResourceManager
            Threading.Thread.CurrentThread.CurrentUICulture = Globalization.CultureInfo.GetCultureInfo(If(language = Enums.Language.German, "de", "en"))
            Return pManager
        End Function

        Friend Shared Function Lookup(ByVal rm As System.Resources.ResourceManager, ByVal key As String, ByVal htmlEncode As Boolean) As String
            Dim text As String = If(rm.GetString(key), "")
            Return If(htmlEncode, HttpUtility.HtmlEncode(text), text)
        End Function

        ''' <summary>The text number index of the page; "" where there is none.</summary>
        Public Shared Function GetString(ByVal rm As System.Resources.ResourceManager, ByVal page As String, ByVal prefix As String, ByVal index As Integer, ByVal htmlEncode As Boolean) As String
            Return Lookup(rm, String.Join("_", New String() {page, prefix, CStr(index)}.Where(Function(s) s > "")), htmlEncode)
        End Function

        ''' <summary>Sets the text of a label, button or other control from the text named after its ID.</summary>
        Public Shared Sub GetControlString(ByVal rm As System.Resources.ResourceManager, ByVal page As String, ByVal prefix As String, ByVal htmlEncode As Boolean, ByVal control As Control)
            Dim text As String = Lookup(rm, String.Join("_", New String() {page, prefix, control.ID}.Where(Function(s) s > "")), htmlEncode)
            Dim p As Reflection.PropertyInfo = control.GetType.GetProperty("Text")
            If p IsNot Nothing AndAlso p.CanWrite Then p.SetValue(control, text, Nothing)
        End Sub

    End Class

End Namespace
