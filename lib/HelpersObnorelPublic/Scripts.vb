Imports System.Web.UI

Namespace HelpersObnorelPublic

    ''' <summary>Registers scripts on the page that handles the current request.</summary>
    Public Class Scripts

        Friend Shared ReadOnly Property CurrentPage As Page
            Get
                Return CType(HttpContext.Current.Handler, Page)
            End Get
        End Property

        Private Shared Function KeyOf(ByVal content As String, ByVal key As String) As String
            Return If(key > "", key, "k" & content.GetHashCode.ToString("x"))
        End Function

        ''' <summary>Adds markup to the page's head once per key; where the page has no head, as a script block.</summary>
        Friend Shared Sub AddToHeader(ByVal page As Page, ByVal markup As String, ByVal key As String)
            Dim itemKey As String = "HeaderBlock_" & key
            If HttpContext.Current.Items(itemKey) IsNot Nothing Then Exit Sub
            HttpContext.Current.Items(itemKey) = True
            If page.Header IsNot Nothing Then
                page.Header.Controls.Add(New LiteralControl(markup & vbCrLf))
            Else
                page.ClientScript.RegisterClientScriptBlock(GetType(Scripts), itemKey, markup, False)
            End If
        End Sub

        ''' <summary>A script that runs when the page has loaded.</summary>
        Public Shared Sub RegStartupScript(ByVal script As String, ByVal key As String)
            CurrentPage.ClientScript.RegisterStartupScript(GetType(Scripts), KeyOf(script, key), script, True)
        End Sub

        ''' <summary>A script block at the start of the form.</summary>
        Public Shared Sub RegisterClientScriptBlock(ByVal script As String, ByVal key As String)
            CurrentPage.ClientScript.RegisterClientScriptBlock(GetType(Scripts), KeyOf(script, key), script, True)
        End Sub

        ''' <summary>A script block in the page's head.</summary>
        Public Shared Sub RegisterBlockHeader(ByVal script As String, ByVal key As String)
            AddToHeader(CurrentPage, "<script type=""text/javascript"">" & script & vbCrLf & "</script>", KeyOf(script, key))
        End Sub

        ''' <summary>A script file in the page's head.</summary>
        Public Shared Sub RegisterFileHeader(ByVal page As Page, ByVal url As String, ByVal key As String)
            AddToHeader(page, String.Format("<script type=""text/javascript"" src=""{0}""></script>", page.ResolveUrl(url)), KeyOf(url, key))
        End Sub

    End Class

    ''' <summary>Registers styles on the page that handles the current request.</summary>
    Public Class Styles

        ''' <summary>A style block in the page's head.</summary>
        Public Shared Sub RegisterStyleBlock(ByVal cssBuilder As Text.StringBuilder, ByVal key As String)
            Dim css As String = cssBuilder.ToString
            Scripts.AddToHeader(Scripts.CurrentPage, "<style type=""text/css"">" & css & "</style>", If(key > "", key, "s" & css.GetHashCode.ToString("x")))
        End Sub

        ''' <summary>A style sheet in the page's head.</summary>
        Public Shared Sub RegisterStyleFile(ByVal page As Page, ByVal url As String, ByVal key As String)
            Scripts.AddToHeader(page, String.Format("<link rel=""stylesheet"" type=""text/css"" href=""{0}"" />", page.ResolveUrl(url)), If(key > "", key, "s" & url.GetHashCode.ToString("x")))
        End Sub

    End Class

    ''' <summary>HTML markup of images and links.</summary>
    Public Class HTML

        Public Enum LinkTarget
            self
            blank
            parent
            top
        End Enum

        ''' <summary>An image; with onClick it is clickable.</summary>
        Public Shared Function ImageTag(ByVal url As String, Optional ByVal toolTip As String = "", Optional ByVal onClick As String = "", Optional ByVal cssClass As String = "") As String
            Dim sb As New Text.StringBuilder
            sb.AppendFormat("<img src=""{0}"" alt=""{1}"" title=""{1}"" border=""0""", url, HttpUtility.HtmlAttributeEncode(toolTip))
            If onClick > "" Then sb.AppendFormat(" onclick=""{0}"" style=""cursor:pointer""", HttpUtility.HtmlAttributeEncode(onClick))
            If cssClass > "" Then sb.AppendFormat(" class=""{0}""", cssClass)
            Return sb.Append(" />").ToString
        End Function

        ''' <summary>The HTML of a control.</summary>
        Public Shared Function RenderControl(ByVal control As Web.UI.Control) As String
            Using sw As New IO.StringWriter, writer As New Web.UI.HtmlTextWriter(sw)
                control.RenderControl(writer)
                Return sw.ToString
            End Using
        End Function

        ''' <summary>Adds a cell with the text to the table's last row, or to a new row.</summary>
        Public Shared Sub AddTD(ByVal table As Web.UI.WebControls.Table, ByVal newRow As Boolean, ByVal text As String, Optional ByVal cssClass As String = "", Optional ByVal colspan As Integer = 1)
            If newRow OrElse table.Rows.Count = 0 Then table.Rows.Add(New Web.UI.WebControls.TableRow)
            Dim td As New Web.UI.WebControls.TableCell With {.Text = text, .ColumnSpan = colspan}
            If cssClass > "" Then td.CssClass = cssClass
            table.Rows(table.Rows.Count - 1).Cells.Add(td)
        End Sub

        ''' <summary>A link around the given markup.</summary>
        Public Shared Function LinkTag(ByVal url As String, ByVal content As String, ByVal cssClass As String, ByVal target As LinkTarget) As String
            Return String.Format("<a href=""{0}"" target=""_{1}""{2}>{3}</a>", HttpUtility.HtmlAttributeEncode(url), target, If(cssClass > "", " class=""" & cssClass & """", ""), content)
        End Function

    End Class

End Namespace
