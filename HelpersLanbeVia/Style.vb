' Builds CSS text in code for several control skins (grid, panel bar, combo box, tree, window,
' loading panel, tab strip) and hands each finished block to
' HelpersObnorelPublic.Styles.RegisterStyleBlock under a key. Each nested class keeps a Shared
' skin folder that its builder splices into image URLs as the text is built. A caller who wants
' another folder must set SkinFolder before calling the builder, and that value then holds for
' every later call in the application. Fragments are appended in a fixed order, and that order
' matters: when two CSS rules of equal specificity both match, the later one wins. The grid class
' also supplies an ITemplate that renders a single italic message row.
Imports System.Drawing

''' <summary>
''' Only a container for the nested per-control classes; it has no members of its own, so callers
''' reach everything as Style.RadGrid, Style.ComboBox and so on.
''' </summary>
Public Class Style


    ''' <summary>
    ''' Grid styling: two builders for fixed skin names, one builder that takes the skin name as a
    ''' parameter, and NoRecordsTemplate. All three builders read the same _skinFolder.
    ''' </summary>
    Public Class RadGrid

        ''' <summary>
        ''' Shared, so one value serves every page and every call; it is read each time a builder
        ''' runs, not captured earlier. It must end with a slash because file names are appended
        ''' directly: "../../skins/grid/" plus "bg_Header.png" gives
        ''' "../../skins/grid/bg_Header.png", while a folder without the trailing slash would give
        ''' "../../skins/gridbg_Header.png".
        ''' </summary>
        Shared _skinFolder As String = "../../skins/grid/"
        ''' <summary>
        ''' Folder where Theme Images are (ie grid sort images)
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public Shared WriteOnly Property SkinFolder() As String
            Set(ByVal value As String)
                ' Plain assignment with no checks. Because there is no getter, callers cannot read
                ' the current folder back. A change affects only builder calls made after it,
                ' never text already registered. A null folder formats as an empty string, which
                ' leaves bare file names such as "url(bg_Header.png)".
                _skinFolder = value
            End Set
        End Property

        ''' <summary>
        ''' Set css to custom telerik grid and make "drag and drop" workable on it
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared Sub SetStyle_HomeCockpit()
            ' Every fragment starts with a space and none adds a line break, so the whole
            ' stylesheet comes out as one long line. The leading space keeps each selector apart
            ' from the comma or brace before it. If a comma is left off mid-list, that space turns
            ' two selectors into one descendant selector.
            Dim cssStyle As New System.Text.StringBuilder

            ' This selector list runs across eight fragments and ends at the first fragment
            ' without a trailing comma. Any selector inserted in the middle needs its own comma,
            ' or it fuses with the next line as described above.
            cssStyle.Append(" .RadGrid_HomeCockpit .rgRow td,")
            cssStyle.Append(" .RadGrid_HomeCockpit .rgAltRow td,")
            cssStyle.Append(" .RadGrid_HomeCockpit .rgEditRow td,")
            cssStyle.Append(" .RadGrid_HomeCockpit .rgFooter td,")
            cssStyle.Append(" .RadGrid_HomeCockpit .rgFilterRow td,")
            cssStyle.Append(" .RadGrid_HomeCockpit .rgHeader,")
            cssStyle.Append(" .RadGrid_HomeCockpit .rgResizeCol,")
            cssStyle.Append(" .RadGrid_HomeCockpit .rgGroupHeader td")
            cssStyle.Append(" {")
            ' Narrows cell padding to 3px on each side for every cell type listed above; the
            ' vertical padding is not touched.
            cssStyle.Append("     padding-left: 3px;")
            cssStyle.Append("     padding-right: 3px;")
            cssStyle.Append(" }")

            'Header bg
            cssStyle.Append(" .RadGrid_HomeCockpit th.rgHeader {")
            cssStyle.Append("    height: 16px;")
            cssStyle.Append("    color: White;")
            ' AppendFormat replaces {0} with _skinFolder. Any literal brace in a format string
            ' must be doubled as {{ or }}, or AppendFormat throws FormatException. Keeping the
            ' rule braces in plain Append calls avoids that.
            cssStyle.AppendFormat("  background: #cbcbcb url({0}bg_Header.png) center repeat-x;", _skinFolder)
            cssStyle.Append(" }")

            'Non alt row
            cssStyle.Append(" .RadGrid_HomeCockpit .rgRow td {")
            cssStyle.Append("    color: Black;")
            cssStyle.Append("    background: #ededed")
            cssStyle.Append(" }")

            'Alt row
            cssStyle.Append(" .RadGrid_HomeCockpit .rgAltRow td {")
            cssStyle.Append("    color: Black;")
            cssStyle.Append("    background: #dcdcdc")
            cssStyle.Append(" }")

            'Edit row
            cssStyle.Append(" .RadGrid_HomeCockpit .rgEditRow td {")
            cssStyle.Append("    color: Black;")
            cssStyle.Append("    background-color: #c0c0c0;")
            cssStyle.Append("    white-space: nowrap;")
            cssStyle.Append(" }")

            'Selected Row in MasterCommandRow
            cssStyle.Append(" .RadGrid_HomeCockpit .rgSelectedRow td {")
            cssStyle.Append("    color: Black;")
            cssStyle.AppendFormat("  background: #cbcbcb url({0}bg_gridMasterCommand.png) bottom repeat-x;", _skinFolder)
            cssStyle.Append(" }")

            'Handle between column change
            cssStyle.Append(" .RadGrid_HomeCockpit .rgDrag {")
            ' The drag handle box is fixed at 31px high so the centered, non-repeated rgDrag.png
            ' has room; without a height the element would size only to its content.
            cssStyle.Append("        height:31px;")
            cssStyle.AppendFormat("  background: url({0}rgDrag.png) center no-repeat;", _skinFolder)
            cssStyle.Append(" }")

            'Handle for expand
            cssStyle.Append(" .RadGrid_HomeCockpit td.rgExpandCol {width:24px}")
            cssStyle.Append(" .RadGrid_HomeCockpit .rgExpand {")
            cssStyle.AppendFormat("  background: url({0}rgPlus.png) center no-repeat;", _skinFolder)
            cssStyle.Append(" }")
            'Handle for collapse
            cssStyle.Append(" .RadGrid_HomeCockpit .rgCollapse {")
            cssStyle.AppendFormat("  background: url({0}rgMinus.png) center no-repeat;", _skinFolder)
            cssStyle.Append(" }")
            'Handle for windows drag and drop for dek group or move colum window
            cssStyle.Append(" .GridItemDropIndicator_HomeCockpit {")
            cssStyle.Append("    border-top:2px dashed DarkGray;")
            cssStyle.Append(" }")

            'Set font to arial Master table in grid, DetailsTable, GroupPanel, Commmand Row, and other skins 
            cssStyle.Append(" .RadGrid_HomeCockpit,")
            cssStyle.Append(" .RadGrid_HomeCockpit .rgMasterTable,")
            cssStyle.Append(" .RadGrid_HomeCockpit .rgDetailTable,")
            cssStyle.Append(" .RadGrid_HomeCockpit .rgGroupPanel table,")
            cssStyle.Append(" .RadGrid_HomeCockpit .rgCommandRow table,")
            cssStyle.Append(" .RadGrid_HomeCockpit .rgEditForm table,")
            cssStyle.Append(" .RadGrid_HomeCockpit .rgPager table,")
            cssStyle.Append(" .GridToolTip_HomeCockpit")
            cssStyle.Append(" {")
            cssStyle.Append("     font:13px arial,sans-serif;")
            cssStyle.Append(" }")


            'Set background pic.  MasterTable
            cssStyle.Append(" .RadGrid_HomeCockpit .rgCommandRow table")
            cssStyle.Append(" {")
            cssStyle.AppendFormat("   background: #333 url({0}bg_gridMasterCommand.png) bottom repeat-x;", _skinFolder)
            cssStyle.Append(" }")

            'DetailTable
            'Set background pic. DeatilsTable
            cssStyle.Append(" .RadGrid_HomeCockpit .rgDetailTable .rgCommandRow table")
            cssStyle.Append(" {")
            cssStyle.Append("    color: Black;")
            cssStyle.AppendFormat("   background: #333 url({0}bg_gridMasterCommand.png) bottom repeat-x;", _skinFolder)
            cssStyle.Append(" }")
            cssStyle.Append(" .RadGrid_HomeCockpit table.rgDetailTable {padding-left:-24px; border:none 0px transparent}")

            'Header background
            cssStyle.Append(" .RadGrid_HomeCockpit .rgDetailTable .rgHeader")
            cssStyle.Append(" {")
            cssStyle.AppendFormat("  background: #cbcbcb url({0}bg_Header.png) center repeat-x;", _skinFolder)
            cssStyle.Append(" }")
            'rgRow
            cssStyle.Append(" .RadGrid_HomeCockpit .rgDetailTable .rgRow td")
            cssStyle.Append(" {background:#E7EAEE}")
            'rgAltRow
            cssStyle.Append(" .RadGrid_HomeCockpit .rgDetailTable .rgAltRow td")
            cssStyle.Append(" {background:#DDE0E5}")
            'Edit Row
            cssStyle.Append(" .RadGrid_HomeCockpit .rgDetailTable .rgEditRow td")
            cssStyle.Append(" {background:#D2D7DA}")

            'GroupHeader Rowcolor ResponsibleEntity, Source
            cssStyle.Append(" .RadGrid_HomeCockpit .rgGroupHeader {")
            cssStyle.Append("    background:#d9d9d9;")
            cssStyle.Append("    font-size:1.1em;")
            cssStyle.Append("    line-height:32px;")
            cssStyle.Append("    color:#000;")
            cssStyle.Append(" }")
            'GroupHEader Columnborder
            cssStyle.Append(" .RadGrid_HomeCockpit .rgGroupHeader td {")
            cssStyle.Append("    border-top:1px solid #828282;")
            cssStyle.Append("    border-bottom:1px solid #d9d9d9;")
            cssStyle.Append(" }")


            ' Registers the text under "RadGridCSS". SetStyle uses the same key; what happens when
            ' both run for one page depends on RegisterStyleBlock.
            HelpersObnorelPublic.Styles.RegisterStyleBlock(cssStyle, "RadGridCSS")
        End Sub


        ''' <summary>
        ''' Targets the Default-named skin classes rather than a custom skin. Every declaration
        ''' carries !important, so it beats that skin's own normal declarations whatever their
        ''' specificity.
        ''' </summary>
        Public Shared Sub SetStyle_Autoprov()
            Dim cssStyle As New System.Text.StringBuilder
            ' Each fragment is prefixed with Environment.NewLine, so the output has one selector
            ' or declaration per line; CSS treats the breaks as whitespace.
            Dim eol As String = Environment.NewLine

            cssStyle.Append(eol & ".RadGrid_Default .rgRow td,")
            cssStyle.Append(eol & ".RadGrid_Default .rgAltRow td,")
            cssStyle.Append(eol & ".RadGrid_Default .rgEditRow td,")
            cssStyle.Append(eol & ".RadGrid_Default .rgFooter td,")
            cssStyle.Append(eol & ".RadGrid_Default .rgFilterRow td,")
            ' Unlike the other grid builders, this list includes selected-row cells, so selected
            ' rows also get 11px text and 2px side padding.
            cssStyle.Append(eol & ".RadGrid_Default .rgSelectedRow td,")
            cssStyle.Append(eol & ".RadGrid_Default .rgHeader,")
            cssStyle.Append(eol & ".RadGrid_Default .rgResizeCol,")
            cssStyle.Append(eol & ".RadGrid_Default .rgGroupHeader td")
            cssStyle.Append(eol & "{")
            cssStyle.Append(eol & "   font-size:11px !important;")
            cssStyle.Append(eol & "   padding-left:2px !important;")
            cssStyle.Append(eol & "   padding-right:2px !important;")
            cssStyle.Append(eol & "}")
            ' The filter row gets silver text on gray, again marked !important.
            cssStyle.Append(eol & ".RadGrid_Default .rgFilterRow")
            cssStyle.Append(eol & "{")
            cssStyle.Append(eol & "   color:silver !important;")
            cssStyle.Append(eol & "   background-color:gray !important;")
            cssStyle.Append(eol & "}")

            ' Registers under an empty key, unlike the other builders, which pass a named key.
            HelpersObnorelPublic.Styles.RegisterStyleBlock(cssStyle, "")
        End Sub

        ''' <summary>
        ''' Builds the same kinds of rules for any skin by putting radGridSkin into every selector:
        ''' "MySkin" gives ".RadGrid_MySkin .rgRow td". The name goes in unchanged, so it must be
        ''' valid text for a CSS class name. A null name formats as empty and gives ".RadGrid_
        ''' .rgRow td". Images still come from RadGrid._skinFolder whatever the skin name.
        ''' </summary>
        Public Shared Sub SetStyle(ByVal radGridSkin As String)

            Dim cssStyle As New System.Text.StringBuilder


            ' ControlChars.Cr puts a bare carriage return before each fragment. CSS reads it as
            ' whitespace; it only breaks the output into lines.
            cssStyle.AppendFormat(ControlChars.Cr & "   .RadGrid_{0} .rgRow td,", radGridSkin)
            cssStyle.AppendFormat(ControlChars.Cr & "   .RadGrid_{0} .rgAltRow td,", radGridSkin)
            cssStyle.AppendFormat(ControlChars.Cr & "   .RadGrid_{0} .rgEditRow td,", radGridSkin)
            cssStyle.AppendFormat(ControlChars.Cr & "   .RadGrid_{0} .rgFooter td,", radGridSkin)
            cssStyle.AppendFormat(ControlChars.Cr & "   .RadGrid_{0} .rgFilterRow td,", radGridSkin)
            cssStyle.AppendFormat(ControlChars.Cr & "   .RadGrid_{0} .rgHeader,", radGridSkin)
            cssStyle.AppendFormat(ControlChars.Cr & "   .RadGrid_{0} .rgResizeCol,", radGridSkin)
            cssStyle.AppendFormat(ControlChars.Cr & "   .RadGrid_{0} .rgGroupHeader td", radGridSkin)
            ' The braces go through Append, not AppendFormat, since a single brace in a format
            ' string throws.
            cssStyle.Append(ControlChars.Cr & "         {")
            cssStyle.Append(ControlChars.Cr & "             padding-left: 2px;")
            cssStyle.Append(ControlChars.Cr & "             padding-right: 2px;")
            cssStyle.Append(ControlChars.Cr & "         }")

            ' The same font selector list as the HomeCockpit builder, but at 11px instead of 13px.
            cssStyle.AppendFormat(ControlChars.Cr & "   .RadGrid_{0},", radGridSkin)
            cssStyle.AppendFormat(ControlChars.Cr & "   .RadGrid_{0} .rgMasterTable,", radGridSkin)
            cssStyle.AppendFormat(ControlChars.Cr & "   .RadGrid_{0} .rgDetailTable,", radGridSkin)
            cssStyle.AppendFormat(ControlChars.Cr & "   .RadGrid_{0} .rgGroupPanel table,", radGridSkin)
            cssStyle.AppendFormat(ControlChars.Cr & "   .RadGrid_{0} .rgCommandRow table,", radGridSkin)
            cssStyle.AppendFormat(ControlChars.Cr & "   .RadGrid_{0} .rgEditForm table,", radGridSkin)
            cssStyle.AppendFormat(ControlChars.Cr & "   .RadGrid_{0} .rgPager table,", radGridSkin)
            cssStyle.AppendFormat(ControlChars.Cr & "   .GridToolTip_{0}", radGridSkin)
            cssStyle.Append(ControlChars.Cr & "         {")
            cssStyle.Append(ControlChars.Cr & "             font:11px arial,sans-serif;")
            cssStyle.Append(ControlChars.Cr & "         }")

            ' Detail-table command rows get #2D424D under bgDetailGridCommandRow.gif repeated
            ' across. The master command row is not styled by this builder.
            cssStyle.AppendFormat(ControlChars.Cr & "   .RadGrid_{0} .rgDetailTable .rgCommandRow table", radGridSkin)
            cssStyle.Append(ControlChars.Cr & "         {")
            cssStyle.AppendFormat(ControlChars.Cr & "       background: #2D424D url({0}bgDetailGridCommandRow.gif) repeat-x;", _skinFolder)
            cssStyle.Append(ControlChars.Cr & "         }")

            ' Detail headers get #96A0A6 under bgDetailGridHeader.gif repeated across.
            cssStyle.AppendFormat(ControlChars.Cr & "   .RadGrid_{0} .rgDetailTable .rgHeader", radGridSkin)
            cssStyle.Append(ControlChars.Cr & "         {")
            cssStyle.AppendFormat(ControlChars.Cr & "       background: #96A0A6 url({0}bgDetailGridHeader.gif) repeat-x;", _skinFolder)
            cssStyle.Append(ControlChars.Cr & "         }")

            cssStyle.AppendFormat(ControlChars.Cr & "   .RadGrid_{0} .rgDetailTable .rgRow td", radGridSkin)
            cssStyle.Append(ControlChars.Cr & "         {background:#E7EAEE}")
            cssStyle.AppendFormat(ControlChars.Cr & "   .RadGrid_{0} .rgDetailTable .rgAltRow td", radGridSkin)
            cssStyle.Append(ControlChars.Cr & "         {background:#DDE0E5}")
            cssStyle.AppendFormat(ControlChars.Cr & "   .RadGrid_{0} .rgDetailTable .rgEditRow td", radGridSkin)
            cssStyle.Append(ControlChars.Cr & "         {background:#D2D7DA}")

            ' A second rule for the same three detail-row selectors adds only a 1px bottom border.
            ' It does not replace the background rules above; both apply to each cell.
            cssStyle.AppendFormat(ControlChars.Cr & "   .RadGrid_{0} .rgDetailTable .rgRow td,", radGridSkin)
            cssStyle.AppendFormat(ControlChars.Cr & "   .RadGrid_{0} .rgDetailTable .rgAltRow td,", radGridSkin)
            cssStyle.AppendFormat(ControlChars.Cr & "   .RadGrid_{0} .rgDetailTable .rgEditRow td", radGridSkin)
            cssStyle.Append(ControlChars.Cr & "         {border-bottom: solid 1px #82878B}")

            HelpersObnorelPublic.Styles.RegisterStyleBlock(cssStyle, "RadGridCSS")
        End Sub


        ''' <summary>
        ''' An ITemplate that renders one table filling its container's width, with a single gray
        ''' italic cell holding a label. Label, height and background color are fixed when it is
        ''' constructed.
        ''' </summary>
        Public Class NoRecordsTemplate
            Implements System.Web.UI.ITemplate

            ''' <summary>
            ''' All three fields are assigned only in the constructor and read on each InstantiateIn
            ''' call.
            ''' </summary>
            Private _Label As String
            Private _templateHeight As Web.UI.WebControls.Unit
            Private _bgColor As Color

            ''' <summary>
            ''' Stores the values without checks. A height such as Unit.Pixel(60) makes the rendered
            ''' table 60px tall; the width is always 100%.
            ''' </summary>
            Public Sub New(ByVal inLabel As String, ByVal inTemplateHeight As Web.UI.WebControls.Unit, ByVal inBgColor As Color)
                _Label = inLabel
                _templateHeight = inTemplateHeight
                _bgColor = inBgColor
            End Sub

            ''' <summary>
            ''' Builds new controls on every call, so one template instance can be instantiated into
            ''' several containers without them sharing controls. The table is added after any
            ''' children the container already has.
            ''' </summary>
            Public Sub InstantiateIn(ByVal container As System.Web.UI.Control) Implements System.Web.UI.ITemplate.InstantiateIn
                Dim mainTable As New Web.UI.WebControls.Table
                Dim tRow As New Web.UI.WebControls.TableRow
                Dim tCell As New Web.UI.WebControls.TableCell
                ' The label becomes the cell's Text and is rendered as the cell's content.
                tCell.Text = _Label
                ' The text color and italic style are fixed here; only the background color comes
                ' from the caller.
                tCell.ForeColor = Color.DarkGray
                tCell.Style.Add("font-style", "italic")
                tCell.Style.Add("padding-left", "16px")
                tRow.Cells.Add(tCell)
                ' Cell padding and spacing are zero, so the 16px left padding set on the cell is
                ' the only indent; the table then fills the container's width.
                With mainTable
                    .Rows.Add(tRow)
                    .CellPadding = 0
                    .CellSpacing = 0
                    .Width = Web.UI.WebControls.Unit.Percentage(100)
                    .Height = _templateHeight
                    .BackColor = _bgColor
                End With
                container.Controls.Add(mainTable)
            End Sub
        End Class




    End Class


    ''' <summary>
    ''' Panel bar styling: one builder for the HomeCockpit skin, with images taken from its own
    ''' folder.
    ''' </summary>
    Public Class Panelbar

        ''' <summary>
        ''' Same trailing-slash rule as the grid folder: "../../skins/panelbar/" plus
        ''' "Expandable.png" gives "../../skins/panelbar/Expandable.png".
        ''' </summary>
        Shared _skinFolder As String = "../../skins/panelbar/"
        ''' <summary>
        ''' Folder where Theme Images are (ie grid sort images)
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public Shared WriteOnly Property SkinFolder() As String
            Set(ByVal value As String)
                _skinFolder = value
            End Set
        End Property

        ''' <summary>
        ''' Fragments here carry no separating spaces. CSS needs none between a closing brace and
        ''' the next selector, or after a comma, but the spaces inside each fragment are descendant
        ''' combinators and must stay. Tab characters inside the strings pass through unchanged.
        ''' </summary>
        Public Shared Sub SetStyle_HomeCockpit()
        
            Dim cssStyle As New System.Text.StringBuilder

            cssStyle.Append(".RadPanelBar_HomeCockpit")
            cssStyle.Append("{")
            ' Dark #4f4f4f root background. overflow-x: hidden clips anything wider than the bar
            ' instead of showing a horizontal scrollbar.
            cssStyle.Append("	background: #4f4f4f;")
            cssStyle.Append("    overflow-x: hidden;")
            cssStyle.Append("}")
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpRootGroup")
            cssStyle.Append("{")
            cssStyle.Append("	text-align:left;")
            cssStyle.Append("	border: none 0px transparent;")
            cssStyle.Append("}")
            ' The font shorthand 12px/24px sets a 12px font size with a 24px line height, which
            ' sets the height of each one-line item.
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpLink,")
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpTemplate")
            cssStyle.Append("{")
            cssStyle.Append("	color: #fff;")
            cssStyle.Append("	font: normal 12px/24px ""Segoe UI"", Arial, sans-serif;")
            cssStyle.Append("}")
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpLink")
            cssStyle.Append("{")
            cssStyle.Append("	background-color: #1b1b1b;")
            cssStyle.Append("	background-repeat: repeat-x;")
            cssStyle.Append("	border-color: #4f4f4f;")
            cssStyle.Append("}")
            ' Root links turn #ff3300 on hover; group links get the same hover color further down.
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpLink:hover")
            cssStyle.Append("{")
            cssStyle.Append("	color: #ff3300;")
            cssStyle.Append("}")
            ' Focused, expanded and selected items share the darker #2d2d2d background and a black
            ' border.
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpFocused,")
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpExpanded,")
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpSelected,")
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpSelected:hover")
            cssStyle.Append("{")
            cssStyle.Append("	background-color: #2d2d2d;")
            cssStyle.Append("	border-color: #000;")
            cssStyle.Append("}")
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpOut")
            cssStyle.Append("{")
            cssStyle.Append("	border-color: #000;")
            cssStyle.Append("}")
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpDisabled,")
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpDisabled:hover")
            cssStyle.Append("{")
            cssStyle.Append("	color: #777;")
            cssStyle.Append("}")
            ' The expand arrow image is placed on the text span of expandable or expanded items. A
            ' transparent color lets the item's own background show around it.
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpExpandable .rpText,")
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpExpanded .rpText")
            cssStyle.Append("{")
            cssStyle.Append("	background-color: transparent;")
            cssStyle.AppendFormat("	background-image: url('{0}Expandable.png');", _skinFolder)
            cssStyle.Append("}")
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpGroup")
            cssStyle.Append("{")
            cssStyle.Append("	background-color: #4f4f4f;")
            cssStyle.Append("}")
            ' Sets group links to gray text with no image. The later rule with the same
            ' three-class specificity gives .rpGroup .rpLink the SubItemStates sprite and wins, so
            ' only group templates keep no image.
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpGroup .rpLink,")
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpGroup .rpTemplate")
            cssStyle.Append("{")
            cssStyle.Append("	color: #a9a9a9;")
            cssStyle.Append("	background-image: none;")
            cssStyle.Append("	background-color: transparent;")
            cssStyle.Append("}")
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpGroup .rpLink:hover")
            cssStyle.Append("{")
            cssStyle.Append("	color: #ff3300;")
            cssStyle.Append("}")
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpGroup .rpLink,")
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpGroup .rpLink .rpOut")
            cssStyle.Append("{")
            cssStyle.Append("	background-color: transparent;")
            cssStyle.AppendFormat("	background-image: url('{0}SubItemStates.png');", _skinFolder)
            cssStyle.Append("	background-repeat: no-repeat;")
            cssStyle.Append("}")
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpGroup .rpSelected,")
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpGroup .rpSelected:hover")
            cssStyle.Append("{")
            cssStyle.Append("	color: #fff;")
            cssStyle.Append("}")
            ' For an item that is both a group link and disabled, this rule ties the sprite rule
            ' on specificity and comes later, so disabled group items lose the image.
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpGroup .rpDisabled,")
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpGroup .rpDisabled:hover,")
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpGroup .rpDisabled .rpOut")
            cssStyle.Append("{")
            cssStyle.Append("	background-image: none;")
            cssStyle.Append("}")
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpGroup .rpDisabled,")
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpGroup .rpDisabled:hover")
            cssStyle.Append("{")
            cssStyle.Append("	color: #777;")
            cssStyle.Append("}")
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpLink,")
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpExpanded")
            cssStyle.Append("{")
            ' Panel bar sprite rows are 200px apart: normal at 0, hover and focus at -200,
            ' selected at -400.
            cssStyle.Append("	background-position: 0 0;")
            cssStyle.Append("}")
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpFocused,")
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpLink:hover,")
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpExpanded:hover")
            cssStyle.Append("{")
            cssStyle.Append("	background-position: 0 -200px;")
            cssStyle.Append("}")
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpSelected,")
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpSelected:hover")
            cssStyle.Append("{")
            cssStyle.Append("	background-position: 0 -400px;")
            cssStyle.Append("}")
            ' The first item uses each sprite row shifted 1px further: 0 becomes -1, -200 becomes
            ' -201, -400 becomes -401. With the extra .rpFirst class these rules win over the
            ' plain ones above.
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpFirst .rpLink,")
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpFirst .rpExpanded")
            cssStyle.Append("{")
            cssStyle.Append("	background-position: 0 -1px;")
            cssStyle.Append("}")
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpFirst .rpFocused,")
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpFirst .rpLink:hover")
            cssStyle.Append("{")
            cssStyle.Append("	background-position: 0 -201px;")
            cssStyle.Append("}")
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpFirst .rpSelected,")
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpFirst .rpSelected:hover")
            cssStyle.Append("{")
            cssStyle.Append("	background-position: 0 -401px;")
            cssStyle.Append("}")
            ' Disabled items keep the default cursor on hover.
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpDisabled:hover")
            cssStyle.Append("{")
            cssStyle.Append("	cursor: default;")
            cssStyle.Append("}")
            ' ".rpDisabled:hover" ties ".rpLink:hover" on specificity and comes later, so a
            ' hovered disabled item stays on the 0 0 row instead of moving to -200.
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpDisabled,")
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpDisabled:hover,")
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpDisabled:hover .rpOut")
            cssStyle.Append("{")
            cssStyle.Append("	background-position: 0 0;")
            cssStyle.Append("}")
            ' The 20px right padding leaves room for the arrow, which the rules below place at the
            ' right edge (x 100%). The rtl rules move the padding to the left side.
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpExpandable .rpText,")
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpExpanded .rpText")
            cssStyle.Append("{")
            cssStyle.Append("	padding-right: 20px;")
            cssStyle.Append("	background-repeat: no-repeat;")
            cssStyle.Append("}")
            cssStyle.Append(".RadPanelBar_HomeCockpit_rtl .rpExpandable .rpText,")
            cssStyle.Append(".RadPanelBar_HomeCockpit_rtl .rpExpanded .rpText")
            cssStyle.Append("{")
            cssStyle.Append("	padding-left: 20px;")
            cssStyle.Append("}")
            cssStyle.Append(".RadPanelBar_HomeCockpit_rtl .rpGroup .rpText")
            cssStyle.Append("{")
            cssStyle.Append("	padding: 0 5px;")
            cssStyle.Append("}")
            ' LTR and rtl rules come in pairs with the same y offset: LTR anchors the arrow at the
            ' right edge (x 100%), rtl at the left (x 0). Expanded is -176 in both. Change the two
            ' together.
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpExpandable .rpText { background-position: 100% 0; }")
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpExpanded .rpText { background-position: 100% -176px; }")
            cssStyle.Append(".RadPanelBar_HomeCockpit_rtl .rpExpandable .rpText { background-position: 0 0; }")
            cssStyle.Append(".RadPanelBar_HomeCockpit_rtl .rpExpanded .rpText { background-position: 0 -176px; }")
            ' ".rpExpandable.rpSelected" matches only items carrying both classes. With four
            ' classes it beats the three-class expandable and expanded rules above whatever the
            ' order, so selected items use -337 and -476.
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpExpandable.rpSelected .rpText,")
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpExpandable.rpSelected:hover .rpText")
            cssStyle.Append("{")
            cssStyle.Append("	background-position: 100% -337px;")
            cssStyle.Append("}")
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpExpanded.rpSelected .rpText,")
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpExpanded.rpSelected:hover .rpText")
            cssStyle.Append("{")
            cssStyle.Append("	background-position: 100% -476px;")
            cssStyle.Append("}")
            cssStyle.Append(".RadPanelBar_HomeCockpit_rtl .rpExpandable.rpSelected .rpText,")
            cssStyle.Append(".RadPanelBar_HomeCockpit_rtl .rpExpandable.rpSelected:hover .rpText")
            cssStyle.Append("{")
            cssStyle.Append("	background-position: 0 -337px;")
            cssStyle.Append("}")
            cssStyle.Append(".RadPanelBar_HomeCockpit_rtl .rpExpanded.rpSelected .rpText,")
            cssStyle.Append(".RadPanelBar_HomeCockpit_rtl .rpExpanded.rpSelected:hover .rpText")
            cssStyle.Append("{")
            cssStyle.Append("	background-position: 0 -476px;")
            cssStyle.Append("}")
            ' Inside groups, a link and its inner rpOut are positioned separately: the link
            ' anchors at x 100% and the rpOut at x 0. Hover moves the link to -22, and selected
            ' uses -222, which is -22 one 200px row further down. Any change must keep link and
            ' rpOut in step.
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpGroup .rpLink,")
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpGroup .rpLink .rpOut { background-position: 0 200px; }")
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpGroup .rpLink:hover,")
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpGroup .rpFocused { background-position: 100% -22px; }")
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpGroup .rpLink:hover .rpOut,")
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpGroup .rpFocused .rpOut { background-position: 0 0; }")
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpGroup .rpSelected,")
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpGroup .rpSelected:hover { background-position: 100% -222px; background-color: transparent; }")
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpGroup .rpSelected .rpOut,")
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpGroup .rpSelected:hover .rpOut { background-position: 0 -200px; }")
            ' The extra .rpGroup class lets nested expand arrows use -938 and -1078 instead of the
            ' root offsets 0 and -176. The same LTR and rtl pairing applies.
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpGroup .rpExpandable .rpText,")
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpGroup .rpExpandable:hover .rpText { background-position: 100% -938px; }")
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpGroup .rpExpanded .rpText,")
            cssStyle.Append(".RadPanelBar_HomeCockpit .rpGroup .rpExpanded:hover .rpText { background-position: 100% -1078px; }")
            cssStyle.Append(".RadPanelBar_HomeCockpit_rtl .rpGroup .rpExpandable .rpText,")
            cssStyle.Append(".RadPanelBar_HomeCockpit_rtl .rpGroup .rpExpandable:hover .rpText { background-position: 0 -938px; }")
            cssStyle.Append(".RadPanelBar_HomeCockpit_rtl .rpGroup .rpExpanded .rpText,")
            cssStyle.Append(".RadPanelBar_HomeCockpit_rtl .rpGroup .rpExpanded:hover .rpText { background-position: 0 -1078px; }")

            ' Registered under the key "RadPanebarCSS", spelled as it stands; any code that relies
            ' on the key must use this spelling.
            HelpersObnorelPublic.Styles.RegisterStyleBlock(cssStyle, "RadPanebarCSS")

        End Sub


    End Class


    ''' <summary>
    ''' Combo box styling: one long builder covering the input box, the arrow button and the
    ''' drop-down list.
    ''' </summary>
    Public Class ComboBox

        ''' <summary>
        ''' Same trailing-slash rule: "../../skins/combobox/" plus "rcbSprite.png" gives
        ''' "../../skins/combobox/rcbSprite.png".
        ''' </summary>
        Shared _skinFolder As String = "../../skins/combobox/"
        ''' <summary>
        ''' Folder where Theme Images are (ie grid sort images)
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public Shared WriteOnly Property SkinFolder() As String
            Set(ByVal value As String)
                _skinFolder = value
            End Set
        End Property

        ''' <summary>
        ''' Builds rules for the closed box (input cell, arrow cell) and then for the drop-down
        ''' list. Sprite offsets are tied to the image layout, so a changed sprite image needs every
        ''' matching offset changed with it.
        ''' </summary>
        Public Shared Sub SetStyle_HomeCockpit()
            Dim cssStyle As New System.Text.StringBuilder

            ' Resets margin and padding on every descendant, so only the spacing set by later
            ' rules applies.
            cssStyle.Append(".RadComboBox_HomeCockpit *")
            cssStyle.Append("{")
            cssStyle.Append(" margin: 0;")
            cssStyle.Append(" padding: 0;")
            cssStyle.Append("}")
            cssStyle.Append(".RadComboBox_HomeCockpit,")
            cssStyle.Append(".RadComboBox_HomeCockpit .rcbInput,")
            cssStyle.Append(".RadComboBoxDropDown_HomeCockpit")
            cssStyle.Append("{")
            cssStyle.Append(" font: 12px ""Segoe UI"", Arial, sans-serif;")
            cssStyle.Append(" color: #333;")
            cssStyle.Append(" text-align: left;")
            cssStyle.Append("}")
            ' The rtl variants flip only the text alignment here; the padding flips come further
            ' down.
            cssStyle.Append(".RadComboBox_HomeCockpit_rtl,")
            cssStyle.Append(".RadComboBox_HomeCockpit_rtl .rcbInput,")
            cssStyle.Append(".RadComboBoxDropDown_HomeCockpit_rtl")
            cssStyle.Append("{")
            cssStyle.Append(" text-align: right;")
            cssStyle.Append("}")
            cssStyle.Append(".RadComboBox_HomeCockpit")
            cssStyle.Append("{")
            cssStyle.Append(" vertical-align: middle;")
            cssStyle.Append("}")
            ' "* html" is the well-known hack that only old Internet Explorer matches, because
            ' html has no parent in other browsers. Every "* html" rule in this builder is an
            ' adjustment for those versions only.
            cssStyle.Append("* html .RadComboBox_HomeCockpit { vertical-align: top; }")
            cssStyle.Append(".RadComboBox_HomeCockpit table")
            cssStyle.Append("{")
            cssStyle.Append(" border: 0;")
            cssStyle.Append(" border-collapse: collapse;")
            cssStyle.Append("}")
            ' The input cell is 20px high with a matching line height, which centers a single line
            ' of text. Old Internet Explorer gets 24px in the next rule.
            cssStyle.Append(".RadComboBox_HomeCockpit table td.rcbInputCell")
            cssStyle.Append("{")
            cssStyle.Append(" width: 100%;")
            cssStyle.Append(" height: 20px;")
            cssStyle.Append(" line-height: 20px;")
            cssStyle.Append(" vertical-align: middle;")
            cssStyle.Append(" padding: 0;")
            cssStyle.Append(" border: 0;")
            cssStyle.Append("}")
            cssStyle.Append("* html .RadComboBox_HomeCockpit td.rcbInputCell")
            cssStyle.Append("{")
            cssStyle.Append(" height /**/: 24px;")
            cssStyle.Append(" line-height /**/: 24px;")
            cssStyle.Append("}")
            ' The two input edge cells and the two arrow cells share rcbSprite.png and differ only
            ' in background-position. Old Internet Explorer gets rcbSpriteIE6.png through the next
            ' rule.
            cssStyle.Append(".RadComboBox_HomeCockpit .rcbInputCellLeft,")
            cssStyle.Append(".RadComboBox_HomeCockpit .rcbInputCellRight,")
            cssStyle.Append(".RadComboBox_HomeCockpit .rcbArrowCellLeft,")
            cssStyle.Append(".RadComboBox_HomeCockpit .rcbArrowCellRight")
            cssStyle.Append("{")
            cssStyle.AppendFormat(" background: url('{0}rcbSprite.png') no-repeat;", _skinFolder)
            cssStyle.Append("}")
            cssStyle.Append("* html .RadComboBox_HomeCockpit .rcbInputCellLeft,")
            cssStyle.Append("* html .RadComboBox_HomeCockpit .rcbInputCellRight,")
            cssStyle.Append("* html .RadComboBox_HomeCockpit .rcbArrowCellLeft,")
            cssStyle.Append("* html .RadComboBox_HomeCockpit .rcbArrowCellRight")
            cssStyle.Append("{")
            cssStyle.AppendFormat(" background: url('{0}rcbSpriteIE6.png') no-repeat;", _skinFolder)
            cssStyle.Append("}")
            ' Input cell rows in rcbSprite.png are 24px apart: 0 normal, hovered and focused; -24
            ' hovered read-only; -48 focused read-only; -72 disabled.
            cssStyle.Append(".RadComboBox_HomeCockpit td.rcbInputCellLeft { background-position: 0 0; }")
            cssStyle.Append(".RadComboBox_HomeCockpit td.rcbInputCellRight { background-position: 100% 0; }")
            ' Hovered and focused boxes repeat the normal 0 offsets, so an editable box does not
            ' change its input sprite on hover or focus; only read-only boxes do.
            cssStyle.Append(".RadComboBox_HomeCockpit .rcbHovered .rcbInputCellLeft { background-position: 0 0; }")
            cssStyle.Append(".RadComboBox_HomeCockpit .rcbHovered .rcbInputCellRight { background-position: 100% 0; }")
            cssStyle.Append(".RadComboBox_HomeCockpit .rcbFocused .rcbInputCellLeft { background-position: 0 0; }")
            cssStyle.Append(".RadComboBox_HomeCockpit .rcbFocused .rcbInputCellRight { background-position: 100% 0; }")
            ' Read-only rules add .rcbReadOnly and a td, which is more specific than the hovered
            ' and focused rules above, so they win for read-only boxes.
            cssStyle.Append(".RadComboBox_HomeCockpit .rcbHovered .rcbReadOnly td.rcbInputCellLeft { background-position: 0 -24px; }")
            cssStyle.Append(".RadComboBox_HomeCockpit .rcbHovered .rcbReadOnly td.rcbInputCellRight { background-position: 100% -24px; }")
            cssStyle.Append(".RadComboBox_HomeCockpit .rcbFocused .rcbReadOnly td.rcbInputCellLeft { background-position: 0 -48px; }")
            cssStyle.Append(".RadComboBox_HomeCockpit .rcbFocused .rcbReadOnly td.rcbInputCellRight { background-position: 100% -48px; }")
            ' The input is transparent and borderless so the sprite cells behind it show through.
            ' Padding is 2px on top and 1px below.
            cssStyle.Append(".RadComboBox_HomeCockpit .rcbInputCell .rcbInput")
            cssStyle.Append("{")
            cssStyle.Append(" width: 100%;")
            cssStyle.Append(" background: transparent;")
            cssStyle.Append(" border: 0;")
            cssStyle.Append(" vertical-align: middle;")
            cssStyle.Append(" padding: 2px 0 1px;")
            cssStyle.Append(" outline: 0;")
            cssStyle.Append("}")
            cssStyle.Append("* html .RadComboBox_HomeCockpit .rcbInputCell .rcbInput")
            cssStyle.Append("{")
            cssStyle.Append(" height /**/: 18px;")
            cssStyle.Append("}")
            cssStyle.Append(".RadComboBox_HomeCockpit .rcbInputCell .rcbEmptyMessage")
            cssStyle.Append("{")
            cssStyle.Append(" color: #666;")
            cssStyle.Append(" font-style: italic;")
            cssStyle.Append("}")
            cssStyle.Append(".RadComboBox_HomeCockpit .rcbReadOnly .rcbInput")
            cssStyle.Append("{")
            cssStyle.Append(" cursor: default;")
            cssStyle.Append("}")
            ' Adds 2px of left padding to the cell and the input. The rtl rule swaps it to the
            ' right and zeroes the left.
            cssStyle.Append(".RadComboBox_HomeCockpit table td.rcbInputCell,")
            cssStyle.Append(".RadComboBox_HomeCockpit .rcbInputCell .rcbInput")
            cssStyle.Append("{")
            cssStyle.Append(" padding-left: 2px;")
            cssStyle.Append("}")
            cssStyle.Append(".RadComboBox_HomeCockpit_rtl table td.rcbInputCell,")
            cssStyle.Append(".RadComboBox_HomeCockpit_rtl .rcbInputCell .rcbInput")
            cssStyle.Append("{")
            cssStyle.Append(" padding-right: 2px;")
            cssStyle.Append(" padding-left: 0;")
            cssStyle.Append("}")
            cssStyle.Append(".RadComboBox_HomeCockpit .rcbHovered .rcbInputCell .rcbInput")
            cssStyle.Append("{")
            cssStyle.Append(" color: #b52904;")
            cssStyle.Append("}")
            ' 18px matches the width of one arrow tile in the sprite.
            cssStyle.Append(".RadComboBox_HomeCockpit table td.rcbArrowCell")
            cssStyle.Append("{")
            cssStyle.Append(" width: 18px;")
            cssStyle.Append(" padding: 0;")
            cssStyle.Append(" border: 0;")
            cssStyle.Append("}")
            ' The arrow row starts 96px down and each tile is 18px wide. Right and left tiles for
            ' each state: normal 0 and -18, hovered -36 and -54, focused -72 and -90, disabled
            ' -108 and -126. Each state pair takes 36px.
            cssStyle.Append(".RadComboBox_HomeCockpit td.rcbArrowCellLeft { background-position: -18px -96px; }")
            cssStyle.Append(".RadComboBox_HomeCockpit td.rcbArrowCellRight { background-position: 0 -96px; }")
            cssStyle.Append(".RadComboBox_HomeCockpit .rcbHovered .rcbArrowCellLeft { background-position: -54px -96px; }")
            cssStyle.Append(".RadComboBox_HomeCockpit .rcbHovered .rcbArrowCellRight { background-position: -36px -96px; }")
            cssStyle.Append(".RadComboBox_HomeCockpit .rcbFocused .rcbArrowCellLeft { background-position: -90px -96px; }")
            cssStyle.Append(".RadComboBox_HomeCockpit .rcbFocused .rcbArrowCellRight { background-position: -72px -96px; }")
            ' Three selectors share one declaration: a normal, hovered or focused hidden arrow all
            ' show -15, the last 3px of the normal tile, on editable boxes.
            cssStyle.Append(".RadComboBox_HomeCockpit td.rcbArrowCellHidden,")
            cssStyle.Append(".RadComboBox_HomeCockpit .rcbHovered td.rcbArrowCellHidden,")
            ' A hidden arrow is 3px wide. Offset -15 shows pixels 15 to 18 of the normal tile, its
            ' last 3px. Hovered -51, focused -87 and disabled -123 each take the last 3px of
            ' their own tile.
            cssStyle.Append(".RadComboBox_HomeCockpit .rcbFocused td.rcbArrowCellHidden { background-position: -15px -96px; }")
            cssStyle.Append(".RadComboBox_HomeCockpit table.rcbDisabled td.rcbArrowCellHidden { background-position: -123px -96px; }")
            cssStyle.Append(".RadComboBox_HomeCockpit .rcbHovered .rcbReadOnly td.rcbArrowCellHidden { background-position: -51px -96px; }")
            cssStyle.Append(".RadComboBox_HomeCockpit .rcbFocused .rcbReadOnly td.rcbArrowCellHidden { background-position: -87px -96px; }")
            ' text-indent: -9999px with a 1px font pushes any link text out of view, so only the
            ' background tile shows. The 18 by 24 block matches one tile.
            cssStyle.Append(".RadComboBox_HomeCockpit .rcbArrowCell a")
            cssStyle.Append("{")
            cssStyle.Append(" position: relative;")
            cssStyle.Append(" outline: 0;")
            cssStyle.Append(" overflow: hidden;")
            cssStyle.Append(" display: block;")
            cssStyle.Append(" width: 18px;")
            cssStyle.Append(" height: 24px;")
            cssStyle.Append(" text-decoration: none;")
            cssStyle.Append(" text-indent: -9999px;")
            cssStyle.Append(" font-size: 1px;")
            cssStyle.Append("}")
            ' "div.RadComboBox_HomeCockpit ... a" has one more element selector than
            ' ".RadComboBox_HomeCockpit .rcbArrowCell a", so it wins and a hidden arrow's link is
            ' 3px wide rather than 18px.
            cssStyle.Append("div.RadComboBox_HomeCockpit td.rcbArrowCellHidden,")
            cssStyle.Append("div.RadComboBox_HomeCockpit .rcbArrowCellHidden a")
            cssStyle.Append("{")
            cssStyle.Append(" width: 3px;")
            cssStyle.Append("}")
            ' Read-only arrows are 16px wide. Right tiles use the normal offsets minus 2 (0, -36,
            ' -72 become -2, -38, -74), so the 16px window shows tile pixels 2 to 18, the last
            ' 16px. Left tiles keep -18, -54 and -90.
            cssStyle.Append(".RadComboBox_HomeCockpit .rcbReadOnly td.rcbArrowCell { width: 16px; }")
            cssStyle.Append(".RadComboBox_HomeCockpit .rcbReadOnly td.rcbArrowCell a { width: 16px; }")
            cssStyle.Append(".RadComboBox_HomeCockpit .rcbReadOnly td.rcbArrowCellLeft { background-position: -18px -96px; }")
            cssStyle.Append(".RadComboBox_HomeCockpit .rcbReadOnly td.rcbArrowCellRight { background-position: -2px -96px; }")
            cssStyle.Append(".RadComboBox_HomeCockpit .rcbHovered .rcbReadOnly .rcbArrowCellLeft { background-position: -54px -96px; }")
            cssStyle.Append(".RadComboBox_HomeCockpit .rcbHovered .rcbReadOnly .rcbArrowCellRight { background-position: -38px -96px; }")
            cssStyle.Append(".RadComboBox_HomeCockpit .rcbFocused .rcbReadOnly .rcbArrowCellLeft { background-position: -90px -96px; }")
            cssStyle.Append(".RadComboBox_HomeCockpit .rcbFocused .rcbReadOnly .rcbArrowCellRight { background-position: -74px -96px; }")
            cssStyle.Append(".RadComboBox_HomeCockpit .rcbReadOnly td.rcbArrowCellHidden,")
            ' Read-only hidden arrows stay 3px wide and use the same -15, -51 and -87 offsets as
            ' the hidden-arrow rules above.
            cssStyle.Append(".RadComboBox_HomeCockpit .rcbReadOnly td.rcbArrowCellHidden a { width: 3px; } ")
            cssStyle.Append(".RadComboBox_HomeCockpit .rcbReadOnly td.rcbArrowCellHidden { background-position: -15px -96px; }")
            cssStyle.Append(".RadComboBox_HomeCockpit .rcbHovered .rcbReadOnly td.rcbArrowCellHidden { background-position: -51px -96px; }")
            cssStyle.Append(".RadComboBox_HomeCockpit .rcbFocused .rcbReadOnly td.rcbArrowCellHidden { background-position: -87px -96px; }")
            ' Not scoped to the skin, so it matches any element with this class. "_height" uses
            ' the underscore hack, read only by old Internet Explorer.
            cssStyle.Append(".rcbSlide")
            cssStyle.Append("{")
            cssStyle.Append(" position: absolute;")
            cssStyle.Append(" overflow: hidden;")
            cssStyle.Append(" display: none;")
            cssStyle.Append(" _height: 1px;")
            cssStyle.Append(" float: left;")
            cssStyle.Append("}")
            ' The drop-down header, footer and "more results" link share the sprite; old Internet
            ' Explorer again gets the IE6 image.
            cssStyle.Append(".RadComboBoxDropDown_HomeCockpit .rcbHeader,")
            cssStyle.Append(".RadComboBoxDropDown_HomeCockpit .rcbFooter,")
            cssStyle.Append(".RadComboBoxDropDown_HomeCockpit .rcbMoreResults a")
            cssStyle.Append("{")
            cssStyle.AppendFormat(" background-image: url('{0}rcbSprite.png');", _skinFolder)
            cssStyle.Append(" background-repeat: no-repeat;")
            cssStyle.Append("}")
            cssStyle.Append("* html .RadComboBoxDropDown_HomeCockpit .rcbHeader,")
            cssStyle.Append("* html .RadComboBoxDropDown_HomeCockpit .rcbFooter,")
            cssStyle.Append("* html .RadComboBoxDropDown_HomeCockpit .rcbMoreResults a")
            cssStyle.Append("{")
            cssStyle.AppendFormat(" background-image: url('{0}rcbSpriteIE6.png');", _skinFolder)
            cssStyle.Append(" background-repeat: no-repeat;")
            cssStyle.Append("}")
            ' The drop-down is absolutely positioned with #e2e2e2 and a #5B5B5B border; only the
            ' top edge uses #83868d.
            cssStyle.Append(".RadComboBoxDropDown_HomeCockpit")
            cssStyle.Append("{")
            cssStyle.Append(" position: absolute;")
            cssStyle.Append(" background: #e2e2e2;")
            cssStyle.Append(" border: 1px solid #5B5B5B;")
            cssStyle.Append(" border-top-color: #83868d;")
            cssStyle.Append(" cursor: default;")
            cssStyle.Append(" font-size: 12px;")
            cssStyle.Append("}")
            cssStyle.Append(".RadComboBoxDropDown_HomeCockpit_rtl")
            cssStyle.Append("{")
            cssStyle.Append(" text-align: right;")
            cssStyle.Append(" direction: rtl;")
            cssStyle.Append("}")
            ' position: relative on the scroll area makes it the reference box for any absolutely
            ' positioned content inside it.
            cssStyle.Append(".RadComboBoxDropDown_HomeCockpit .rcbScroll")
            cssStyle.Append("{")
            cssStyle.Append(" overflow: auto;")
            cssStyle.Append(" position: relative;")
            cssStyle.Append("}")
            cssStyle.Append(".RadComboBoxDropDown_HomeCockpit .rcbList")
            cssStyle.Append("{")
            cssStyle.Append(" list-style: none;")
            cssStyle.Append(" position: relative;")
            cssStyle.Append(" margin: 0;")
            cssStyle.Append(" padding: 0;")
            cssStyle.Append("}")
            ' Header and footer take the sprite row at -110, repeated across over #f1f2f4.
            cssStyle.Append(".RadComboBoxDropDown_HomeCockpit .rcbHeader,")
            cssStyle.Append(".RadComboBoxDropDown_HomeCockpit .rcbFooter")
            cssStyle.Append("{")
            cssStyle.Append(" background-repeat: repeat-x;")
            cssStyle.Append(" background-color: #f1f2f4;")
            cssStyle.Append(" background-position: 0 -110px;")
            cssStyle.Append(" padding: 5px 7px 4px;")
            cssStyle.Append("}")
            cssStyle.Append(".RadComboBoxDropDown_HomeCockpit .rcbHeader")
            cssStyle.Append("{")
            cssStyle.Append(" border-bottom: 1px solid #d5d5d5;")
            cssStyle.Append(" margin-bottom: 1px;")
            cssStyle.Append("}")
            cssStyle.Append(".RadComboBoxDropDown_HomeCockpit .rcbFooter")
            cssStyle.Append("{")
            cssStyle.Append(" border-top: 1px solid #d5d5d5;")
            cssStyle.Append(" margin-top: 1px;")
            cssStyle.Append("}")
            cssStyle.Append(".RadComboBoxDropDown_HomeCockpit .rcbNoWrap .rcbItem,")
            cssStyle.Append(".RadComboBoxDropDown_HomeCockpit .rcbNoWrap .rcbHovered,")
            cssStyle.Append(".RadComboBoxDropDown_HomeCockpit .rcbNoWrap .rcbDisabled,")
            cssStyle.Append(".RadComboBoxDropDown_HomeCockpit .rcbNoWrap .rcbLoading")
            cssStyle.Append("{")
            cssStyle.Append(" white-space: nowrap;")
            cssStyle.Append("}")
            ' Item padding is 5px top, 19px right, 5px bottom and 6px left, with 1px side margins.
            ' The rcbNoWrap variant above only stops wrapping.
            cssStyle.Append(".RadComboBoxDropDown_HomeCockpit .rcbItem,")
            cssStyle.Append(".RadComboBoxDropDown_HomeCockpit .rcbHovered,")
            cssStyle.Append(".RadComboBoxDropDown_HomeCockpit .rcbDisabled,")
            cssStyle.Append(".RadComboBoxDropDown_HomeCockpit .rcbLoading")
            cssStyle.Append("{")
            cssStyle.Append(" padding: 5px 19px 5px 6px;")
            cssStyle.Append(" margin: 0 1px;")
            cssStyle.Append("}")
            cssStyle.Append("html>/**/body .RadComboBoxDropDown_HomeCockpit .rcbItem,")
            cssStyle.Append("html>/**/body .RadComboBoxDropDown_HomeCockpit .rcbHovered,")
            cssStyle.Append("html>/**/body .RadComboBoxDropDown_HomeCockpit .rcbDisabled,")
            cssStyle.Append("html>/**/body .RadComboBoxDropDown_HomeCockpit .rcbLoading")
            cssStyle.Append("{")
            cssStyle.Append(" min-height: 13px;")
            cssStyle.Append("}")
            cssStyle.Append("* html .RadComboBoxDropDown_HomeCockpit .rcbItem,")
            cssStyle.Append("* html .RadComboBoxDropDown_HomeCockpit .rcbHovered,")
            cssStyle.Append("* html .RadComboBoxDropDown_HomeCockpit .rcbDisabled,")
            cssStyle.Append("* html .RadComboBoxDropDown_HomeCockpit .rcbLoading")
            cssStyle.Append("{")
            cssStyle.Append(" height: 13px;")
            cssStyle.Append(" word-break: break-all;")
            cssStyle.Append("}")
            cssStyle.Append("*+html .RadComboBoxDropDown_HomeCockpit .rcbItem,")
            cssStyle.Append("*+html .RadComboBoxDropDown_HomeCockpit .rcbHovered,")
            cssStyle.Append("*+html .RadComboBoxDropDown_HomeCockpit .rcbDisabled,")
            cssStyle.Append("*+html .RadComboBoxDropDown_HomeCockpit .rcbLoading")
            cssStyle.Append("{")
            cssStyle.Append(" height: auto;")
            cssStyle.Append(" word-break: break-all;")
            cssStyle.Append("}")
            ' The rtl items repeat the LTR padding exactly; the media rule at the end changes it
            ' on wider screens.
            cssStyle.Append(".RadComboBoxDropDown_HomeCockpit_rtl .rcbItem,")
            cssStyle.Append(".RadComboBoxDropDown_HomeCockpit_rtl .rcbHovered,")
            cssStyle.Append(".RadComboBoxDropDown_HomeCockpit_rtl .rcbDisabled,")
            cssStyle.Append(".RadComboBoxDropDown_HomeCockpit_rtl .rcbLoading")
            cssStyle.Append("{")
            cssStyle.Append(" padding: 5px 19px 5px 6px;")
            cssStyle.Append("}")
            cssStyle.Append(".RadComboBoxDropDown_HomeCockpit .rcbImage")
            cssStyle.Append("{")
            cssStyle.Append(" vertical-align: middle;")
            cssStyle.Append(" margin: 0 6px 2px 0;")
            cssStyle.Append("}")
            cssStyle.Append(".RadComboBoxDropDown_HomeCockpit_rtl .rcbImage")
            cssStyle.Append("{")
            cssStyle.Append(" margin: 0 0 2px 6px;")
            cssStyle.Append("}")
            ' Any em in the drop-down is bold and upright; inside items it also gets a #e5e5e5
            ' background.
            cssStyle.Append(".RadComboBoxDropDown_HomeCockpit em")
            cssStyle.Append("{")
            cssStyle.Append(" font-style: normal;")
            cssStyle.Append(" font-weight: bold;")
            cssStyle.Append("}")
            cssStyle.Append(".RadComboBoxDropDown_HomeCockpit .rcbItem em")
            cssStyle.Append("{")
            cssStyle.Append(" background: #e5e5e5;")
            cssStyle.Append("}")
            ' Hovered items show the sprite at 0 -144 over #8b8b8b.
            cssStyle.Append(".RadComboBoxDropDown_HomeCockpit .rcbHovered")
            cssStyle.Append("{")
            cssStyle.Append(" color: #333;")
            cssStyle.AppendFormat(" background: #8b8b8b url('{0}rcbSprite.png') 0px -144px no-repeat;", _skinFolder)
            cssStyle.Append("}")
            ' The separator is 24px high and its image sits at -168, exactly one 24px row below
            ' the hover image at -144.
            cssStyle.Append(".RadComboBoxDropDown_HomeCockpit .rcbSeparator")
            cssStyle.Append("{")
            cssStyle.Append(" color: #90330F;")
            cssStyle.Append(" height: 24px;")
            cssStyle.AppendFormat(" background: #8b8b8b url('{0}rcbSprite.png') 0px -168px no-repeat;", _skinFolder)
            cssStyle.Append("}")
            ' Disabled input text and disabled list items are #999 with the default cursor.
            cssStyle.Append(".RadComboBox_HomeCockpit .rcbDisabled .rcbInputCell .rcbInput,")
            cssStyle.Append(".RadComboBoxDropDown_HomeCockpit .rcbDisabled")
            cssStyle.Append("{")
            cssStyle.Append(" color: #999;")
            cssStyle.Append(" cursor: default;")
            cssStyle.Append("}")
            ' Disabled boxes use the -72 input row and the last arrow pair: right -108, left -126.
            cssStyle.Append(".RadComboBox_HomeCockpit .rcbDisabled td.rcbInputCellLeft { background-position: 0 -72px; }")
            cssStyle.Append(".RadComboBox_HomeCockpit .rcbDisabled td.rcbInputCellRight { background-position: 100% -72px; }")
            cssStyle.Append(".RadComboBox_HomeCockpit .rcbDisabled td.rcbArrowCellLeft { background-position: -126px -96px; }")
            cssStyle.Append(".RadComboBox_HomeCockpit .rcbDisabled td.rcbArrowCellRight { background-position: -108px -96px; }")
            ' A disabled read-only right tile uses -110, the disabled -108 minus the same 2px
            ' applied to other read-only tiles.
            cssStyle.Append(".RadComboBox_HomeCockpit .rcbDisabled .rcbReadOnly td.rcbArrowCellRight { background-position: -110px -96px; }")
            ' Four classes plus a td beat the three-class "table.rcbDisabled" hidden-arrow rule,
            ' so a disabled read-only hidden arrow shows -15 rather than -123.
            cssStyle.Append(".RadComboBox_HomeCockpit .rcbDisabled .rcbReadOnly td.rcbArrowCellHidden { background-position: -15px -96px; }")
            cssStyle.Append(".RadComboBoxDropDown_HomeCockpit .rcbLoading")
            cssStyle.Append("{")
            cssStyle.Append(" background: #f0f0f0;")
            cssStyle.Append(" text-align: center;")
            cssStyle.Append("}")
            ' The "more results" bar is centered on white, with a #c6c7d2 top border separating it
            ' from the list.
            cssStyle.Append(".RadComboBoxDropDown_HomeCockpit .rcbMoreResults")
            cssStyle.Append("{")
            cssStyle.Append(" clear: both;")
            cssStyle.Append(" border-top: 1px solid #c6c7d2;")
            cssStyle.Append(" background: #fff;")
            cssStyle.Append(" position: relative;")
            cssStyle.Append(" padding: 0 6px 0;")
            cssStyle.Append(" text-align: center;")
            cssStyle.Append(" margin-top: 1px;")
            cssStyle.Append("}")
            cssStyle.Append(".RadComboBoxDropDown_HomeCockpit .rcbMoreResults a")
            cssStyle.Append("{")
            cssStyle.Append(" display: inline-block;")
            cssStyle.Append(" width: 15px;")
            cssStyle.Append(" height: 9px;")
            ' The "more results" arrow is a 15 by 9 tile at -157 -103; on hover it moves to -188
            ' -103.
            cssStyle.Append(" background-position: -157px -103px;")
            cssStyle.Append(" text-indent: -9999px;")
            cssStyle.Append(" overflow: hidden;")
            cssStyle.Append(" text-decoration: none;")
            cssStyle.Append(" cursor: pointer;")
            cssStyle.Append(" vertical-align: middle;")
            cssStyle.Append("}")
            ' In old Internet Explorer the link's text is hidden with a zero font size and line
            ' height instead of the -9999px indent.
            cssStyle.Append("* html .RadComboBoxDropDown_HomeCockpit .rcbMoreResults a")
            cssStyle.Append("{")
            cssStyle.Append(" font-size: 0;")
            cssStyle.Append(" line-height: 0;")
            cssStyle.Append(" text-indent: 0;")
            cssStyle.Append("}")
            cssStyle.Append("*+html .RadComboBoxDropDown_HomeCockpit .rcbMoreResults a")
            cssStyle.Append("{")
            cssStyle.Append(" font-size: 0;")
            cssStyle.Append(" line-height: 0;")
            cssStyle.Append(" text-indent: 0;")
            cssStyle.Append("}")
            cssStyle.Append(".RadComboBoxDropDown_HomeCockpit .rcbMoreResults a:hover")
            cssStyle.Append("{")
            cssStyle.Append(" background-position: -188px -103px;")
            cssStyle.Append("}")
            ' Height and line height are both 19px, so the label text sits vertically centered in
            ' its line.
            cssStyle.Append(".RadComboBoxDropDown_HomeCockpit .rcbMoreResults span")
            cssStyle.Append("{")
            cssStyle.Append(" vertical-align: middle;")
            cssStyle.Append(" height: 19px;")
            cssStyle.Append(" line-height: 19px;")
            cssStyle.Append(" display: inline-block;")
            cssStyle.Append("}")
            ' In separated lists, items are indented 12px and separators 6px, so items sit further
            ' in than the separator above them.
            cssStyle.Append(".RadComboBoxDropDown_HomeCockpit .rcbSeparatedList .rcbItem,")
            cssStyle.Append(".RadComboBoxDropDown_HomeCockpit .rcbSeparatedList .rcbHovered,")
            cssStyle.Append(".RadComboBoxDropDown_HomeCockpit .rcbSeparatedList .rcbDisabled,")
            cssStyle.Append(".RadComboBoxDropDown_HomeCockpit .rcbSeparatedList .rcbLoading")
            cssStyle.Append("{")
            cssStyle.Append(" padding-left: 12px;")
            cssStyle.Append("}")
            cssStyle.Append(".RadComboBoxDropDown_HomeCockpit .rcbSeparatedList .rcbSeparator")
            cssStyle.Append("{")
            cssStyle.Append(" padding-left: 6px;")
            cssStyle.Append("}")
            ' On screens at least 550px wide, rtl items get 2px 6px 2px 19px, moving the 19px to
            ' the left side. The rule has the same specificity as the earlier rtl rule and comes
            ' last, so it wins whenever the media query matches.
            cssStyle.Append("@media screen and (min-width: 550px)")
            cssStyle.Append("{")
            cssStyle.Append(" .RadComboBoxDropDown_HomeCockpit_rtl .rcbItem,")
            cssStyle.Append(" .RadComboBoxDropDown_HomeCockpit_rtl .rcbHovered,")
            cssStyle.Append(" .RadComboBoxDropDown_HomeCockpit_rtl .rcbDisabled,")
            cssStyle.Append(" .RadComboBoxDropDown_HomeCockpit_rtl .rcbLoading")
            cssStyle.Append(" {")
            cssStyle.Append("    padding: 2px 6px 2px 19px;")
            cssStyle.Append(" }")
            cssStyle.Append("}")

            ' Registered under "RadComboBoxCSS".
            HelpersObnorelPublic.Styles.RegisterStyleBlock(cssStyle, "RadComboBoxCSS")
        End Sub

    End Class


    ''' <summary>
    ''' Tree view styling: colors and fonts for nodes in their various states.
    ''' </summary>
    Public Class Tree

        Shared _skinFolder As String = "../../skins/tree/"
        ''' <summary>
        ''' Folder where Theme Images are (ie grid sort images)
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public Shared WriteOnly Property SkinFolder() As String
            Set(ByVal value As String)
                _skinFolder = value
            End Set
        End Property

        ''' <summary>
        ''' Sets node text, hover, selected, editing and disabled looks; none of its rules uses an
        ''' image URL.
        ''' </summary>
        Public Shared Sub SetStyle_HomeCockpit()
            Dim cssStyle As New System.Text.StringBuilder

            ' Base font is 11px with a 16px line height for the tree, its node links and the edit
            ' input.
            cssStyle.Append(" .RadTreeView_HomeCockpit,")
            cssStyle.Append(" .RadTreeView_HomeCockpit a.rtIn,")
            cssStyle.Append(" .RadTreeView_HomeCockpit .rtEdit .rtIn input")
            cssStyle.Append(" {")
            cssStyle.Append(" 	color: #000;")
            cssStyle.Append(" 	font: 11px/16px ""Segoe UI"", Arial, sans-serif;")
            cssStyle.Append(" }")
            ' Hovered and selected nodes share #882501 text and differ only in border and
            ' background (#ffe79c with #c98400, or #ffa517 with #ca4b0c).
            cssStyle.Append(" .RadTreeView_HomeCockpit .rtHover .rtIn")
            cssStyle.Append(" {")
            cssStyle.Append(" 	color: #882501;")
            cssStyle.Append(" 	border-color: #c98400;")
            cssStyle.Append(" 	background-color: #ffe79c;")
            cssStyle.Append(" }")
            cssStyle.Append(" .RadTreeView_HomeCockpit .rtSelected .rtIn")
            cssStyle.Append(" {")
            cssStyle.Append(" 	color: #882501;")
            cssStyle.Append(" 	border-color: #ca4b0c;")
            cssStyle.Append(" 	background-color: #ffa517;")
            cssStyle.Append(" }")
            ' Loading indicators shown on a selected node use #333 text, not the selected node's
            ' text color.
            cssStyle.Append(" .RadTreeView_HomeCockpit .rtSelected .rtLoadingBefore,")
            cssStyle.Append(" .RadTreeView_HomeCockpit .rtSelected .rtLoadingAfter,")
            cssStyle.Append(" .RadTreeView_HomeCockpit .rtSelected .rtLoadingBelow")
            cssStyle.Append(" {")
            cssStyle.Append(" 	color: #333;")
            cssStyle.Append(" }")
            ' A node being edited gets a white background and a #6c6c6c border.
            cssStyle.Append(" .RadTreeView_HomeCockpit .rtLI .rtEdit .rtIn")
            cssStyle.Append(" {")
            cssStyle.Append(" 	border-color: #6c6c6c;")
            cssStyle.Append(" 	background: #fff;")
            cssStyle.Append(" }")
            ' Two selectors: the _disabled root class grays out every node, while .rtDisabled
            ' grays out a single node.
            cssStyle.Append(" .RadTreeView_HomeCockpit_disabled .rtIn,")
            cssStyle.Append(" .RadTreeView_HomeCockpit .rtDisabled .rtIn")
            cssStyle.Append(" {")
            cssStyle.Append(" 	color: #ccc;")
            cssStyle.Append(" }")

            HelpersObnorelPublic.Styles.RegisterStyleBlock(cssStyle, "RadTreeCSS")
        End Sub

    End Class


    ''' <summary>
    ''' Window styling: sprite images for the frame and buttons plus colors for content, inputs and
    ''' popup buttons.
    ''' </summary>
    Public Class Window

        ''' <summary>
        ''' Same trailing-slash rule: "../../skins/window/" plus "loading.gif" gives
        ''' "../../skins/window/loading.gif".
        ''' </summary>
        Shared _skinFolder As String = "../../skins/window/"
        ''' <summary>
        ''' Folder where Theme Images are (ie grid sort images)
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public Shared WriteOnly Property SkinFolder() As String
            Set(ByVal value As String)
                _skinFolder = value
            End Set
        End Property

        ''' <summary>
        ''' Assigns sprite files to the window frame parts, then sets fonts and colors; the later
        ''' loading rules add images on top of those colors.
        ''' </summary>
        Public Shared Sub SetStyle_HomeCockpit()

            Dim cssStyle As New System.Text.StringBuilder

            ' Frame pieces laid out side by side (title bar, top corners, footer, status bar,
            ' popup buttons, dialog input) take WindowHorizontalSprites.png. Only the image is set
            ' here, not its offsets, except for the dialog input below.
            cssStyle.Append(".RadWindow_HomeCockpit .rwTopLeft,")
            cssStyle.Append(".RadWindow_HomeCockpit .rwTopRight,")
            cssStyle.Append(".RadWindow_HomeCockpit .rwTitlebar,")
            cssStyle.Append(".RadWindow_HomeCockpit .rwFooterLeft,")
            cssStyle.Append(".RadWindow_HomeCockpit .rwFooterRight,")
            cssStyle.Append(".RadWindow_HomeCockpit .rwFooterCenter,")
            cssStyle.Append(".RadWindow_HomeCockpit .rwTopResize,")
            cssStyle.Append(".RadWindow_HomeCockpit .rwStatusbar div,")
            cssStyle.Append(".RadWindow_HomeCockpit .rwStatusbar,")
            cssStyle.Append(".RadWindow_HomeCockpit .rwPopupButton,")
            cssStyle.Append(".RadWindow_HomeCockpit .rwPopupButton span,")
            cssStyle.Append(".RadWindow_HomeCockpit.rwMinimizedWindow .rwCorner,")
            cssStyle.Append(".RadWindow_HomeCockpit .rwDialogInput")
            cssStyle.Append("{")
            cssStyle.AppendFormat(" background-image: url('{0}WindowHorizontalSprites.png');", _skinFolder)
            cssStyle.Append("}")

            ' The left and right body edges and the status bar corner take
            ' WindowVerticalSprites.png instead.
            cssStyle.Append(".RadWindow_HomeCockpit .rwBodyLeft,")
            cssStyle.Append(".RadWindow_HomeCockpit .rwBodyRight,")
            cssStyle.Append(".RadWindow_HomeCockpit .rwStatusbarRow .rwCorner")
            cssStyle.Append("{")
            cssStyle.AppendFormat(" background-image: url('{0}WindowVerticalSprites.png');", _skinFolder)
            cssStyle.Append("}")

            ' This rule is scoped to .RadWindow, not the HomeCockpit class, so it matches title
            ' bars of RadWindow elements whatever their skin.
            cssStyle.Append(" .RadWindow .rwTitlebar{")
            cssStyle.Append(" font:bold 14px tahoma;")
            cssStyle.Append(" }")

            cssStyle.Append(".RadWindow_HomeCockpit .rwStatusbar input")
            cssStyle.Append("{")
            cssStyle.Append(" color: #d7d7d7;")
            cssStyle.Append("}")

            ' Command buttons are moved down 1px and take their own CommandButtonSprites.png.
            cssStyle.Append(".RadWindow_HomeCockpit .rwControlButtons")
            cssStyle.Append("{")
            cssStyle.Append(" margin-top: 1px;")
            cssStyle.Append("}")
            cssStyle.Append(".RadWindow_HomeCockpit .rwControlButtons a")
            cssStyle.Append("{")
            cssStyle.AppendFormat(" background-image: url('{0}CommandButtonSprites.png');", _skinFolder)
            cssStyle.Append("}")

            ' Matches every td in any table under the window root, setting bold 16px Arial in
            ' green.
            cssStyle.Append(".RadWindow_HomeCockpit table td")
            cssStyle.Append("{")
            cssStyle.Append(" font: bold 16px arial;")
            cssStyle.Append(" color: Green;")
            cssStyle.Append("}")

            ' ".RadWindow_HomeCockpit td.rwWindowContent" further down adds an element selector
            ' and wins, so a td content cell gets #080808; this White applies only when the
            ' content element is not a td.
            cssStyle.Append(".RadWindow_HomeCockpit .rwWindowContent")
            cssStyle.Append("{")
            cssStyle.Append(" background-color: White;")
            cssStyle.Append("}")

            ' The window icon reuses the horizontal sprite.
            cssStyle.Append(".RadWindow_HomeCockpit a.rwIcon")
            cssStyle.Append("{")
            cssStyle.AppendFormat(" background-image: url('{0}WindowHorizontalSprites.png');", _skinFolder)

            cssStyle.Append("}")
            cssStyle.Append("div.RadWindow_HomeCockpit .rwTitlebarControls em")
            cssStyle.Append("{")
            cssStyle.Append(" color: #d7d7d7;")
            cssStyle.Append("}")
            ' The dialog input uses the horizontal sprite at 0 -322 on #454545; on hover the
            ' sprite moves 38px further, to -360, and the border lightens to #5c5c5c.
            cssStyle.Append("div.RadWindow_HomeCockpit .rwDialogInput")
            cssStyle.Append("{")
            cssStyle.Append(" border: solid 1px #080808;")
            cssStyle.Append(" background-color: #454545;")
            cssStyle.Append(" background-position: 0 -322px;")
            cssStyle.Append(" background-repeat: repeat-x;")
            cssStyle.Append(" color: white;")
            cssStyle.Append("}")
            cssStyle.Append("div.RadWindow_HomeCockpit .rwDialogInput:hover")
            cssStyle.Append("{")
            cssStyle.Append(" border: solid 1px #5c5c5c;")
            cssStyle.Append(" background-position: 0 -360px;")
            cssStyle.Append(" background-color: #444;")
            cssStyle.Append(" background-repeat: repeat-x;")
            cssStyle.Append("}")
            ' Popup button labels are white and turn #9eda29 on hover.
            cssStyle.Append(".RadWindow_HomeCockpit .rwPopupButton span")
            cssStyle.Append("{")
            cssStyle.Append(" color: #fff;")
            cssStyle.Append("}")
            cssStyle.Append(".RadWindow_HomeCockpit .rwPopupButton:hover span")
            cssStyle.Append("{")
            cssStyle.Append(" color: #9eda29;")
            cssStyle.Append("}")
            cssStyle.Append(".RadWindow_HomeCockpit td.rwWindowContent")
            cssStyle.Append("{")
            cssStyle.Append(" background-color: #080808;")
            cssStyle.Append("}")
            ' When rwLoading is added, the content cell and the input show loading.gif. Only the
            ' image is set, so the #080808 color from the rule above remains.
            cssStyle.Append(".RadWindow_HomeCockpit td.rwWindowContent.rwLoading")
            cssStyle.Append("{")
            cssStyle.AppendFormat(" background-image: url('{0}loading.gif');", _skinFolder)
            cssStyle.Append("}")
            cssStyle.Append(".RadWindow_HomeCockpit input.rwLoading")
            cssStyle.Append("{")
            cssStyle.AppendFormat(" background-image: url('{0}loading.gif');", _skinFolder)
            cssStyle.Append("}")

            ' Registered under "RadWindowCSS".
            HelpersObnorelPublic.Styles.RegisterStyleBlock(cssStyle, "RadWindowCSS")

        End Sub

    End Class


    ''' <summary>
    ''' Loading-panel styling: one image, one color and a transparency rule, with both the folder
    ''' and the image file name settable.
    ''' </summary>
    Public Class Ajax

        ''' <summary>
        ''' Same trailing-slash rule as the other folders: "../../skins/ajax/" plus "loading.gif"
        ''' gives "../../skins/ajax/loading.gif".
        ''' </summary>
        Shared _skinFolder As String = "../../skins/ajax/"
        ''' <summary>
        ''' Folder where Theme Images are (ie grid sort images)
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public Shared WriteOnly Property SkinFolder() As String
            Set(ByVal value As String)
                _skinFolder = value
            End Set
        End Property

        ''' <summary>
        ''' A file name only; it is joined straight onto _skinFolder with nothing in between, so
        ''' "spinner.gif" gives "../../skins/ajax/spinner.gif".
        ''' </summary>
        Shared _imgLoading As String = "loading.gif"
        ''' <summary>
        ''' File name of the loading image in the skin folder
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public Shared WriteOnly Property ImgLoading() As String
            Set(ByVal value As String)
                ' Like SkinFolder, this takes effect only for SetStyle_HomeCockpit calls made
                ' after it is set.
                _imgLoading = value
            End Set
        End Property

        Public Shared Sub SetStyle_HomeCockpit()
            Dim cssStyle As New System.Text.StringBuilder

            cssStyle.Append(".RadAjax_HomeCockpit .raDiv")
            cssStyle.Append("{")
            ' Folder and file name are placed inside single quotes, so a single quote in either
            ' ends the CSS string early.
            cssStyle.AppendFormat("  background-image:url('{0}{1}');", _skinFolder, _imgLoading)
            cssStyle.Append("}")

            ' #202020 is the dark color that the transparency rule below lets the page partly show
            ' through.
            cssStyle.Append(".RadAjax_HomeCockpit .raColor")
            cssStyle.Append("{")
            cssStyle.Append("    background-color:#202020;")
            cssStyle.Append("}")

            ' The same opacity is given three ways: the standard property, the old Mozilla
            ' property and the old Internet Explorer filter, which uses a 0 to 100 scale, so 0.6
            ' appears as opacity=60. The 25px top padding pushes the panel's content down.
            cssStyle.Append(".RadAjax_HomeCockpit .raTransp")
            cssStyle.Append("{")
            cssStyle.Append("    padding-top:25px;")
            cssStyle.Append("    opacity:0.6;")
            cssStyle.Append("    -moz-opacity:0.6;")
            cssStyle.Append("    filter:alpha(opacity=60);")
            cssStyle.Append("}")

            ' Registered under "RadAjaxCSS".
            HelpersObnorelPublic.Styles.RegisterStyleBlock(cssStyle, "RadAjaxCSS")
        End Sub

    End Class

    ''' <summary>
    ''' Tab strip styling: text colors, hover underlines and the sprite images for tabs and scroll
    ''' arrows.
    ''' </summary>
    Public Class TabStrip

        ''' <summary>
        ''' Same trailing-slash rule: "../../skins/tabstrip/" plus "TabStripStates.png" gives
        ''' "../../skins/tabstrip/TabStripStates.png".
        ''' </summary>
        Shared _skinFolder As String = "../../skins/tabstrip/"
        ''' <summary>
        ''' Folder where Theme Images are 
        ''' </summary>
        Public Shared WriteOnly Property SkinFolder() As String
            Set(ByVal value As String)
                _skinFolder = value
            End Set
        End Property

        Public Shared Sub SetStyle_HomeCockpit()
            Dim cssStyle As New System.Text.StringBuilder

            ' Tabs and their links get #d7d7d7 text, 12px with a 26px line height.
            cssStyle.Append(" .RadTabStrip_HomeCockpit .rtsLI,")
            cssStyle.Append(" .RadTabStrip_HomeCockpit .rtsLink")
            cssStyle.Append(" {")
            cssStyle.Append(" 	color: #d7d7d7;")
            cssStyle.Append(" 	font: 12px/26px ""Segoe UI"", Arial, sans-serif;")
            cssStyle.Append(" }")
            ' Hovered and selected tabs at rtsLevel are underlined. The rtsLevel1 rule comes next
            ' with the same specificity, so on elements matched by both, the later "none" wins.
            cssStyle.Append(" .RadTabStrip_HomeCockpit .rtsLevel .rtsLink:hover,")
            cssStyle.Append(" .RadTabStrip_HomeCockpit .rtsLevel .rtsSelected,")
            cssStyle.Append(" .RadTabStrip_HomeCockpit .rtsLevel .rtsSelected:hover")
            cssStyle.Append(" {")
            cssStyle.Append(" 	text-decoration: underline;")
            cssStyle.Append(" }")
            cssStyle.Append(" .RadTabStrip_HomeCockpit .rtsLevel1 .rtsLink:hover,")
            cssStyle.Append(" .RadTabStrip_HomeCockpit .rtsLevel1 .rtsSelected,")
            cssStyle.Append(" .RadTabStrip_HomeCockpit .rtsLevel1 .rtsSelected:hover")
            cssStyle.Append(" {")
            cssStyle.Append(" 	text-decoration: none;")
            cssStyle.Append(" }")
            ' Selected tabs take #f3722c text.
            cssStyle.Append(" .RadTabStrip_HomeCockpit .rtsSelected")
            cssStyle.Append(" {")
            cssStyle.Append(" 	color: #f3722c;")
            cssStyle.Append(" }")
            cssStyle.Append(" .RadTabStripLeft_HomeCockpit .rtsSeparator,")
            cssStyle.Append(" .RadTabStripRight_HomeCockpit .rtsSeparator")
            cssStyle.Append(" {")
            cssStyle.Append(" 	background: #000;")
            cssStyle.Append(" }")
            cssStyle.Append(" /* <disabled tabs> */")
            cssStyle.Append(" .RadTabStrip_HomeCockpit .rtsDisabled")
            cssStyle.Append(" {")
            cssStyle.Append(" 	color: #777;")
            cssStyle.Append(" }")
            cssStyle.Append(" /* </disabled tabs> */")
            cssStyle.Append(" /* <scrolling arrows> */")
            ' All four scroll arrow states share TabStripStates.png; only the image is set here.
            cssStyle.Append(" .RadTabStrip_HomeCockpit .rtsNextArrow,")
            cssStyle.Append(" .RadTabStrip_HomeCockpit .rtsPrevArrow,")
            cssStyle.Append(" .RadTabStrip_HomeCockpit .rtsPrevArrowDisabled,")
            cssStyle.Append(" .RadTabStrip_HomeCockpit .rtsNextArrowDisabled")
            cssStyle.Append(" {")
            cssStyle.AppendFormat(" background-image: url({0}TabStripStates.png);", _skinFolder)
            cssStyle.Append(" }")
            cssStyle.Append(" /* </scrolling arrows> */")
            cssStyle.Append(" /* <tab backgrounds> */")
            ' The top strip's rtsLevel gets #202020 and no tab images, while rtsLevel1 is
            ' transparent. Where an element matches both the rtsLevel and rtsLevel1 link rules,
            ' the rtsLevel1 image rule comes later with equal specificity and wins.
            cssStyle.Append(" .RadTabStripTop_HomeCockpit .rtsLevel { background: #202020; }")
            cssStyle.Append(" .RadTabStripTop_HomeCockpit .rtsLevel1 { background-color: transparent; }")
            cssStyle.Append(" .RadTabStripTop_HomeCockpit .rtsLevel .rtsLink,")
            cssStyle.Append(" .RadTabStripTop_HomeCockpit .rtsLevel .rtsOut { background-image: none; }")
            cssStyle.Append(" .RadTabStripTop_HomeCockpit .rtsLevel1 .rtsLink,")
            cssStyle.Append(" .RadTabStripTop_HomeCockpit .rtsLevel1 .rtsOut,")
            cssStyle.Append(" .RadTabStripBottom_HomeCockpit .rtsLevel1 .rtsLink,")
            cssStyle.Append(" .RadTabStripBottom_HomeCockpit .rtsLevel1 .rtsOut,")
            cssStyle.Append(" .RadTabStripTop_HomeCockpit_Baseline .rtsLevel1,")
            ' Doubled braces are AppendFormat's escape: this fragment outputs "{ background-image:
            ' url(../../skins/tabstrip/TabStripStates.png); }" with the default folder.
            cssStyle.AppendFormat(" .RadTabStripBottom_HomeCockpit_Baseline .rtsLevel1 {{ background-image: url({0}TabStripStates.png); }}", _skinFolder)
            cssStyle.Append(" .RadTabStripLeft_HomeCockpit .rtsLink,")
            ' Left and right (vertical) strips use TabStripVStates.png for their links instead.
            cssStyle.AppendFormat(" .RadTabStripRight_HomeCockpit .rtsLink {{ background-image: url({0}TabStripVStates.png); }}", _skinFolder)
            ' The last tab in a vertical strip gets a 1px #090909 bottom border.
            cssStyle.Append(" .RadTabStripLeft_HomeCockpit .rtsLast .rtsLink,")
            cssStyle.Append(" .RadTabStripRight_HomeCockpit .rtsLast .rtsLink")
            cssStyle.Append(" {")
            cssStyle.Append(" 	border-bottom: 1px solid #090909;")
            cssStyle.Append(" }")
            cssStyle.Append(" /* </tab backgrounds> */")
            cssStyle.Append(" /* <background positioning: overlapping tabs> */")

            ' Registered under "RadTabStripCSS".
            HelpersObnorelPublic.Styles.RegisterStyleBlock(cssStyle, "RadTabStripCSS")
        End Sub

    End Class


End Class
