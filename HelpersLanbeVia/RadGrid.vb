' Builds and configures Telerik RadGrid columns from a simple description. Callers create
' GridColumn values through constructors for each column type. They pass a list of them to
' RenderTableView, which adds real Telerik columns to a GridTableView, and later pass the same
' list to RenderColumnCreated, which finds the created columns by unique name and applies
' visibility, widths and alignment. The shared image and header-wrap settings are read when each
' GridColumn is constructed and when a command row is built, so they must be set first. Other
' helpers set general grid options, read data-key values from a row, build a command row with an
' insert link, and manage an active/inactive image button or an edit-mode check box.
Imports Telerik.Web.UI
Imports System.Web.UI.WebControls
Imports ObnorelPublic.PublicEnums

''' <summary>
''' Holds only shared members. Every helper works on grid objects passed in, and the shared fields
''' below are application-wide defaults.
''' </summary>
Public Class RadGrid

    Private Shared _wrapHeaderText As Boolean = False
    ''' <summary>
    ''' Relative folder put in front of every icon name, both in GridColumn defaults and in the
    ''' command-row templates. The name is joined by plain concatenation, so the folder must end
    ''' with a slash.
    ''' </summary>
    Private Shared _imgFolder As String = "../../_images/"
    ''' <summary>
    ''' File names only. SetDefaultValues uses them when a column's own image field is empty, and
    ''' then adds the folder in front.
    ''' </summary>
    Private Shared _imgURLEdit As String = "ico16_edit.gif"
    Private Shared _imgURLUpdate As String = "ico16_update.gif"
    Private Shared _imgURLCancel As String = "ico16_cancel.gif"

    ''' <summary>
    ''' Enthält die Einstellungen der Spalten der RadGrid
    ''' </summary>
    Enum ColumnType
        ''' <summary>
        ''' Chooses which constructor built the GridColumn and which Render method RenderTableView
        ''' calls. No constructor in GridColumn sets DragAndDropColumn, so that value has to be
        ''' assigned to the public field directly.
        ''' </summary>
        EditColumn = 0
        ButtonColumn = 1
        BoundColumn = 2
        CheckBoxColumn = 3
        DropDownListColumn = 4
        DragAndDropColumn = 5
        DateTimeColumn = 6
    End Enum

    ''' <summary>
    ''' Speichert die Einstellungen einer Spalte der RadGrid
    ''' </summary>
    Structure GridColumn
        ''' <summary>
        ''' The fields are public, so callers may change them after construction. SetDefaultValues
        ''' has already run by then, so an image URL assigned later must include the folder itself.
        ''' </summary>
        Public ColumnType As ColumnType
        Public ColumnName As String
        Public CommandName As String
        Public Visible As Boolean
        Public HeaderText As String
        ''' <summary>
        ''' Stored as text although the constructors take an Integer. VB converts 150 to "150", and
        ''' RenderColumnCreated compares the text numerically and converts it back with CInt.
        ''' </summary>
        Public Width As String
        Public ButtonType As Telerik.Web.UI.GridButtonColumnType
        Public ImageURL As String
        Public ImageURLUpdate As String
        Public ImageURLCancel As String
        Public ButtonText As String
        Public ButtonConfirmText As String
        Public DataMember As String
        Public DataValueField As String
        Public DataTextField As String
        Public HAlignHeader As HorizontalAlign
        Public HAlignItem As HorizontalAlign
        Public DataField As String
        Public DataFormatString As String

        ''' <summary>
        ''' Runs last in every constructor, after the arguments are stored, and fills blanks and
        ''' normalises values. Running it a second time on the same value would add the folder to
        ''' the image URLs twice.
        ''' </summary>
        Private Sub SetDefaultValues()
            ' An empty or Nothing header becomes a non-breaking space, so the header cell still
            ' renders with content.
            If IsDBNull(HeaderText) Or HeaderText = "" Then HeaderText = "&nbsp;"
            ' Shared fields apply to every GridColumn built afterwards in the whole application,
            ' not just the current page, because the wrap setting is read at construction time.
            ' Set WrapHeaderText before building columns. Without wrapping, "First name" becomes
            ' "First&nbsp;name" and cannot break.
            If _wrapHeaderText = False Then HeaderText = Replace(HeaderText, " ", "&nbsp;")      ' nicht umbrechen
            ' A file name the caller supplied is kept; only an empty one falls back to the shared
            ' default name. A button column without an image therefore gets the edit icon.
            If IsDBNull(ImageURL) Or ImageURL = "" Then ImageURL = _imgURLEdit
            If IsDBNull(ImageURLUpdate) Or ImageURLUpdate = "" Then ImageURLUpdate = _imgURLUpdate
            If IsDBNull(ImageURLCancel) Or ImageURLCancel = "" Then ImageURLCancel = _imgURLCancel
            ' The folder is added in front of whatever name is present, including a caller's own.
            ' With the default folder, "x.gif" becomes "../../_images/x.gif", and an empty
            ' ImageURL ends as "../../_images/ico16_edit.gif".
            ImageURL = _imgFolder & ImageURL
            ImageURLUpdate = _imgFolder & ImageURLUpdate
            ImageURLCancel = _imgFolder & ImageURLCancel
            ' NotSet means the caller gave no alignment, and it is turned into Left. Constructed
            ' columns therefore always hand RenderColumnCreated an explicit alignment.
            If HAlignHeader = HorizontalAlign.NotSet Then HAlignHeader = HorizontalAlign.Left
            If HAlignItem = HorizontalAlign.NotSet Then HAlignItem = HorizontalAlign.Left
        End Sub

        '------------------------GridEditCommandColumn --------------------------------------------------------------
        Sub New(_columnName As String, _visible As Boolean, _width As Integer, _buttonType As GridButtonColumnType, _buttonText As String)
            ' Edit column: no header text is taken, so SetDefaultValues gives it &nbsp;.
            ' Visibility is applied only later, by RenderColumnCreated.
            ColumnType = ColumnType.EditColumn
            ColumnName = _columnName
            Visible = _visible
            Width = _width
            ButtonType = _buttonType
            ButtonText = _buttonText
            SetDefaultValues()
        End Sub

        '------------------------GridButtonColumn --------------------------------------------------------------
        Sub New(_columnName As String, _visible As Boolean, _headerText As String, _width As Integer, _buttonType As GridButtonColumnType, _buttonText As String, _buttonConfirmText As String, _imageURL As String)
            ' Button column: the column name is also the command name, so the grid's item command
            ' for this button carries the column name. Items are centred unless changed later.
            ColumnType = ColumnType.ButtonColumn
            ColumnName = _columnName
            CommandName = _columnName
            Visible = _visible
            HeaderText = _headerText
            Width = _width
            ButtonType = _buttonType
            ButtonText = _buttonText
            ButtonConfirmText = _buttonConfirmText
            ImageURL = _imageURL
            HAlignItem = System.Web.UI.WebControls.HorizontalAlign.Center
            SetDefaultValues()
        End Sub

        '------------------------GridBoundColumn --------------------------------------------------------------
        Sub New(_columnName As String, Optional _visible As Boolean = True, Optional _headerText As String = "", Optional _width As Integer = 0, Optional _hAlignHeader As HorizontalAlign = HorizontalAlign.NotSet, Optional _hAlignItem As HorizontalAlign = HorizontalAlign.NotSet)
            ' Bound column: the only constructor with optional arguments. New GridColumn("Name")
            ' gives a visible column with header &nbsp;, Width "0" (which RenderColumnCreated
            ' skips) and Left alignment for header and items.
            ColumnType = ColumnType.BoundColumn
            ColumnName = _columnName
            Visible = _visible
            HeaderText = _headerText
            Width = _width
            HAlignHeader = _hAlignHeader
            HAlignItem = _hAlignItem
            SetDefaultValues()
        End Sub

        '------------------------GridCheckBoxColumn --------------------------------------------------------------
        Sub New(_columnName As String, _visible As Boolean, _headerText As String)
            ' Check-box column with a fixed Width of 1. RenderColumnCreated then sets 1 px for
            ' header and items, so the column stays as narrow as the box, and items are centred.
            ColumnType = ColumnType.CheckBoxColumn
            ColumnName = _columnName
            Visible = _visible
            HeaderText = _headerText
            Width = 1
            HAlignItem = System.Web.UI.WebControls.HorizontalAlign.Center
            SetDefaultValues()
        End Sub

        '------------------------GridDropDownColumn --------------------------------------------------------------
        Sub New(_columnName As String, _visible As Boolean, _headerText As String, _width As Integer, _dataMember As String, _dataValueField As String, _dataTextField As String, _hAlignHeader As HorizontalAlign, _hAlignItem As HorizontalAlign)
            ' Drop-down column: DataMember, DataValueField and DataTextField describe the list
            ' source that RenderDropDownColumn passes on to the Telerik column.
            ColumnType = ColumnType.DropDownListColumn
            ColumnName = _columnName
            Visible = _visible
            HeaderText = _headerText
            Width = _width
            DataMember = _dataMember
            DataValueField = _dataValueField
            DataTextField = _dataTextField
            HAlignHeader = _hAlignHeader
            HAlignItem = _hAlignItem
            SetDefaultValues()
        End Sub

        '------------------------GridDateTimeColumn --------------------------------------------------------------
        Sub New(_columnName As String, _visible As Boolean, _headerText As String, _dataFormatString As String, _width As Integer, _hAlignHeader As HorizontalAlign, _hAlignItem As HorizontalAlign)
            ' Date column: DataField is set to the column name, and the format string goes
            ' unchanged to the Telerik column.
            ColumnType = ColumnType.DateTimeColumn
            ColumnName = _columnName
            DataField = _columnName
            DataFormatString = _dataFormatString
            Visible = _visible
            HeaderText = _headerText
            Width = _width
            HAlignHeader = System.Web.UI.WebControls.HorizontalAlign.Center
            HAlignItem = System.Web.UI.WebControls.HorizontalAlign.Center
            HAlignHeader = _hAlignHeader
            HAlignItem = _hAlignItem
            SetDefaultValues()
        End Sub
    End Structure

    ''' <summary>
    ''' Einstellung, ob die Spaltenüberschrift umgebrochen werden soll, oder nicht
    ''' </summary>
    Public Shared WriteOnly Property WrapHeaderText As Boolean
        Set(value As Boolean)
            _wrapHeaderText = value
        End Set
    End Property

    ''' <summary>
    ''' Read when each GridColumn is constructed and again each time a command-row template is
    ''' built. A change therefore affects later command rows, but not columns already constructed.
    ''' </summary>
    Public Shared WriteOnly Property ImgFolder As String
        Set(value As String)
            _imgFolder = value
        End Set
    End Property

    ''' <summary>
    ''' Default edit icon, used whenever a column gives no ImageURL.
    ''' </summary>
    Public Shared WriteOnly Property ImgURLEdit As String
        Set(value As String)
            _imgURLEdit = value
        End Set
    End Property

    ''' <summary>
    ''' Used for both the Update and the Insert button of edit columns.
    ''' </summary>
    Public Shared WriteOnly Property ImgURLUpdate As String
        Set(value As String)
            _imgURLUpdate = value
        End Set
    End Property

    Public Shared WriteOnly Property ImgURLCancel As String
        Set(value As String)
            _imgURLCancel = value
        End Set
    End Property

    ''' <summary>
    ''' Setzt die allgemeinen Einstellungen der RadGrid (Skin, Breite, Scrollbar)
    ''' </summary>
    ''' <param name="rGrid">RadGrid</param>
    ''' <param name="enableEmbeddedSkins">True: Skin bringt eigene Css. False: Skin Css muß eingebunden sein</param>
    ''' <param name="skin">Skin Name (Default)</param>
    ''' <param name="width">Width in Pixel</param>
    ''' <param name="scrollHeight">Scrollbar Höhe</param>
    Public Shared Sub SetGeneralSettings(rGrid As Telerik.Web.UI.RadGrid, enableEmbeddedSkins As Boolean, skin As String, width As Integer, scrollHeight As Integer)
        With rGrid
            ' Switched off so that only the columns added through RenderTableView appear.
            .AutoGenerateColumns = False
            .EnableEmbeddedSkins = enableEmbeddedSkins
            .Skin = skin
            ' A width of 0 means full width, 100 percent of the container. Any other value is
            ' taken as pixels, so 600 gives 600px.
            If width = 0 Then
                .MasterTableView.Width = Web.UI.WebControls.Unit.Percentage(100)
            Else : .MasterTableView.Width = Web.UI.WebControls.Unit.Pixel(width)
            End If
            ' Scrolling is configured only for a positive height; with 0 or less, the grid's
            ' existing scroll settings stay as they are. Static headers are off, so the headers
            ' scroll together with the rows.
            If scrollHeight > 0 Then
                .ClientSettings.Scrolling.AllowScroll = True
                .ClientSettings.Scrolling.SaveScrollPosition = True
                .ClientSettings.Scrolling.UseStaticHeaders = False
                .ClientSettings.Scrolling.ScrollHeight = Web.UI.WebControls.Unit.Pixel(scrollHeight)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Ermittelt aus DataKeyValues den Wert eines angegebeben Key-Feldes
    ''' </summary>
    ''' <param name="namingContainer">Edit und Datenzeile sein</param>
    ''' <param name="guidFiled">Name des Feldes, z.B. GuidFieldName</param>
    Public Shared Function GetKeyValue(namingContainer As System.Web.UI.Control, guidFiled As String) As String
        Dim guid As String = ""
        ' Edit-form items and data items are handled alike: the row index selects the entry in the
        ' owner table view's DataKeyValues, a Hashtable keyed by field name. Any other control
        ' type returns an empty string.
        If TypeOf (namingContainer) Is GridEditFormItem Then
            Dim eItem As Telerik.Web.UI.GridEditFormItem = DirectCast(namingContainer, GridEditFormItem)
            ' ItemIndex is -1 for the insert item, which has no data key, so the result stays
            ' empty. A caller that converts the result with CBool must check for this first.
            If eItem.ItemIndex > -1 Then _
            guid = CType(eItem.OwnerTableView.DataKeyValues(eItem.ItemIndex),  _
                            Collections.Hashtable).Item(guidFiled)
        ElseIf TypeOf (namingContainer) Is GridDataItem Then
            Dim dItem As Telerik.Web.UI.GridDataItem = DirectCast(namingContainer, GridDataItem)
            If dItem.ItemIndex > -1 Then _
            guid = CType(dItem.OwnerTableView.DataKeyValues(dItem.ItemIndex),  _
                            Collections.Hashtable).Item(guidFiled)
        End If
        Return guid
    End Function

    ''' <summary>
    ''' Adds one Telerik column per GridColumn in list order, so the list order becomes the column
    ''' order. A ColumnType with no Case is skipped silently. Widths and alignment for most types
    ''' are applied afterwards by RenderColumnCreated with the same list.
    ''' </summary>
    Public Shared Sub RenderTableView(tableView As GridTableView, gridColumns As List(Of GridColumn))
        For Each gridCol As GridColumn In gridColumns
            Select Case gridCol.ColumnType
                Case ColumnType.EditColumn : RenderEditColumn(tableView, gridCol)
                Case ColumnType.ButtonColumn : RenderButtonColumn(tableView, gridCol)
                Case ColumnType.BoundColumn : RenderBoundColumn(tableView, gridCol)
                Case ColumnType.CheckBoxColumn : RenderCheckBoxColumn(tableView, gridCol)
                Case ColumnType.DropDownListColumn : RenderDropDownColumn(tableView, gridCol)
                Case ColumnType.DragAndDropColumn : RenderDragDropColumn(tableView, gridCol)
                Case ColumnType.DateTimeColumn : RenderDateTimeColumn(tableView, gridCol)
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Same dispatch for an ArrayList. Each element is cast to GridColumn inside the loop, so an
    ''' element of any other type raises InvalidCastException.
    ''' </summary>
    Public Shared Sub RenderTableView(tableView As GridTableView, gridColumns As ArrayList)
        For Each gridCol As GridColumn In gridColumns
            Select Case gridCol.ColumnType
                Case ColumnType.EditColumn : RenderEditColumn(tableView, gridCol)
                Case ColumnType.ButtonColumn : RenderButtonColumn(tableView, gridCol)
                Case ColumnType.BoundColumn : RenderBoundColumn(tableView, gridCol)
                Case ColumnType.CheckBoxColumn : RenderCheckBoxColumn(tableView, gridCol)
                Case ColumnType.DropDownListColumn : RenderDropDownColumn(tableView, gridCol)
                Case ColumnType.DragAndDropColumn : RenderDragDropColumn(tableView, gridCol)
                Case ColumnType.DateTimeColumn : RenderDateTimeColumn(tableView, gridCol)
            End Select
        Next
    End Sub


    ''' <summary>
    ''' Ändert den Anzeigetext (Kosmetik, optional), fügt den Insert-Befehl unter bestimmten Bedingungen
    ''' in die Command-Zeile ein. Die Command-Zeile wird allerdings auch für die Zeile mit der Suche
    ''' im Header (für Telerik und Zebrastreifen) benötigt.
    ''' Eine Insert-Zeile unter der Kopfzeile muß mittels Programmcode erzeugt oder ausgeblendet werden.
    ''' </summary>
    ''' <param name="cmdItem">oItem2Createtd.CommandItem(s)</param>
    ''' <param name="AddNewText">Text zum Initialisieren der insert-Zeile</param>
    Public Shared Sub RenderCommandRow(cmdItem As GridCommandItem, AddNewText As String, _
                                       JsInsteadCommand As String, Optional AddNewIcon As String = "")   ' ico16_plus.gif
        ' Only a command item that already has a container is changed. The container's existing
        ' children are removed first, so repeated calls do not stack tables.
        If cmdItem.HasControls Then
            cmdItem.Controls(0).Controls.Clear()
            ' The three strings are joined and compared with the empty string, so the template is
            ' added when any one of them is non-empty. With all three empty, the command row stays
            ' blank. With only an icon given, the text falls back to "Add new ...".
            If AddNewText & JsInsteadCommand & AddNewIcon > "" Then cmdItem.Controls(0).Controls.Add(CommandRowTemplate(AddNewText, JsInsteadCommand, AddNewIcon))

            ' siehe: http://www.telerik.com/help/aspnet-ajax/grdcommandrowtemplate.html
        End If
    End Sub

    ''' <summary>
    ''' Ändert den Anzeigetext (Kosmetik, optional), fügt den Insert-Befehl unter bestimmten Bedingungen
    ''' in die Command-Zeile ein. Die Command-Zeile wird allerdings auch für die Zeile mit der Suche
    ''' im Header (für Telerik und Zebrastreifen) benötigt.
    ''' Eine Insert-Zeile unter der Kopfzeile muß mittels Programmcode erzeugt oder ausgeblendet werden.
    ''' </summary>
    ''' <param name="cmdItem">oItem2Createtd.CommandItem(s)</param>
    ''' <param name="AddInsertCommand">Command Insert immer einfügen</param>
    ''' <param name="AddNewText">Text zum Initialisieren der insert-Zeile</param>
    ''' <param name="IconURL">Bild bei JS-Commando</param>
    ''' <param name="JsInsteadCommand">JS-Commando statt lb.Command</param>
    ''' <param name="AddControl">Hinzu zu fügender border, z.B. LabelActivePage</param>
    Public Shared Sub RenderCommandRow(cmdItem As GridCommandItem, AddInsertCommand As Boolean, _
                                       AddNewText As String, IconURL As String, JsInsteadCommand As String, _
                                       AddControl As System.Web.UI.Control)
        If cmdItem.HasControls Then
            cmdItem.Controls(0).Controls.Clear()
            ' Unlike the other overload, a template is always added. With AddInsertCommand False
            ' and no AddControl, it is an empty one-row table.
            cmdItem.Controls(0).Controls.Add(CommandRowTemplate(AddInsertCommand, AddNewText, IconURL, JsInsteadCommand, AddControl))
        End If
    End Sub

    ''' <summary>
    ''' Passt die erzeugten Columns die GridColumns-Einstellungen an 
    ''' </summary>
    ''' <param name="gridColumns">Als List(Of RadGrid.GridColumn) erzeugte Spalten</param>
    ''' <param name="eColumns">Zu verändernde RadGrid.Columns</param>
    ''' <param name="ForceVerticalAlignTop">VerticalAllign Top erzwingen (z.B. für die Bildsguber)</param>
    Public Shared Sub RenderColumnCreated(gridColumns As List(Of GridColumn), eColumns As GridColumnCollection, ForceVerticalAlignTop As Boolean)
        ' Each description is matched to a created column by unique name, which the Render methods
        ' set to ColumnName. Descriptions with no matching column are skipped.
        For Each gridCol As GridColumn In gridColumns
            Dim gc As Telerik.Web.UI.GridColumn = eColumns.FindByUniqueNameSafe(gridCol.ColumnName)
            If gc IsNot Nothing Then
                gc.Visible = gridCol.Visible
                ' Width is text: "0" fails the test and leaves the widths as created, while "150"
                ' sets both header and item width to 150 pixels through the integer-to-Unit
                ' conversion.
                If gridCol.Width > 0 Then
                    gc.HeaderStyle.Width = CInt(gridCol.Width)
                    gc.ItemStyle.Width = CInt(gridCol.Width)
                End If
                gc.HeaderStyle.HorizontalAlign = gridCol.HAlignHeader
                gc.ItemStyle.HorizontalAlign = gridCol.HAlignItem

                ' Drag-and-drop columns never get a vertical alignment; other columns get Top only
                ' when ForceVerticalAlignTop is True. IIf evaluates both branches and returns an
                ' Object, which is converted back to VerticalAlign on assignment.
                gc.ItemStyle.VerticalAlign = IIf(gridCol.ColumnType = ColumnType.DragAndDropColumn, _
                                                 VerticalAlign.NotSet, _
                                                 IIf(ForceVerticalAlignTop, VerticalAlign.Top, VerticalAlign.NotSet))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Passt die erzeugten Columns die GridColumns-Einstellungen an 
    ''' </summary>
    ''' <param name="gridColumns">Als List(Of RadGrid.GridColumn) erzeugte Spalten</param>
    ''' <param name="eColumns">Zu verändernde RadGrid.Columns</param>
    Public Shared Sub RenderColumnCreated(gridColumns As ArrayList, eColumns As GridColumnCollection)
        For Each gridCol As GridColumn In gridColumns
            Dim gc As Telerik.Web.UI.GridColumn = eColumns.FindByUniqueNameSafe(gridCol.ColumnName)
            If gc IsNot Nothing Then
                gc.Visible = gridCol.Visible
                If gridCol.Width > 0 Then
                    gc.HeaderStyle.Width = CInt(gridCol.Width)
                    gc.ItemStyle.Width = CInt(gridCol.Width)
                End If
                gc.HeaderStyle.HorizontalAlign = gridCol.HAlignHeader
                gc.ItemStyle.HorizontalAlign = gridCol.HAlignItem

                ' This overload has no ForceVerticalAlignTop argument and always aligns items of
                ' non-drag-drop columns to the top, whereas the List overload does so only on
                ' request.
                gc.ItemStyle.VerticalAlign = IIf(gridCol.ColumnType = ColumnType.DragAndDropColumn, VerticalAlign.NotSet, VerticalAlign.Top)
            End If
        Next
    End Sub


    ''' <summary>
    ''' Builds a one-row table at 100 percent width with an icon cell and a text cell, and both
    ''' cells start an insert. An empty icon or text falls back to ico16_plus.gif or "Add new ...".
    ''' </summary>
    Private Shared Function CommandRowTemplate(AddNewText As String, jsCommand As String, _
                                               Optional AddNewIcon As String = "") As Table
        Dim newTable As New Table
        Dim newRow As New TableRow
        Dim newCell As TableCell

        If AddNewIcon = "" Then AddNewIcon = "ico16_plus.gif"
        If AddNewText = "" Then AddNewText = "Add new ..."

        newCell = New TableCell
        ' Without a script, the icon is an ImageButton whose command name is InitInsert, the
        ' grid's built-in command for opening the insert form, so a click posts back.
        If jsCommand = "" Then
            Dim imgBtn As New ImageButton
            imgBtn.ImageUrl = _imgFolder & AddNewIcon
            imgBtn.CommandName = "InitInsert"
            newCell.Controls.Add(imgBtn)

        Else
            ' With a script, the icon is a plain image that runs the script in the browser, and no
            ' postback happens.
            Dim img As New Image
            img.ImageUrl = _imgFolder & AddNewIcon
            img.Style.Add("cursor", "pointer")
            img.Attributes.Add("onclick", jsCommand)
            newCell.Controls.Add(img)
        End If
        ' A 1 px width keeps the icon cell to its content and leaves the table's remaining width
        ' to the text cell.
        newCell.Width = Web.UI.WebControls.Unit.Pixel(1)
        newRow.Cells.Add(newCell)

        newCell = New TableCell
        If jsCommand = "" Then
            Dim linkBtn As New LinkButton
            linkBtn.Text = AddNewText
            linkBtn.CommandName = "InitInsert"
            newCell.Controls.Add(linkBtn)
        Else
            Dim link As New HyperLink
            link.Text = AddNewText
            link.NavigateUrl = "#"
            ' The appended return false stops the browser from following "#". A script "openDlg()"
            ' becomes onclick "openDlg(); return false".
            link.Attributes.Add("onclick", jsCommand & "; return false")
            newCell.Controls.Add(link)
        End If
        newCell.Style.Add("text-align", "left")
        newRow.Cells.Add(newCell)

        newTable.Rows.Add(newRow)
        newTable.CellSpacing = 2
        newTable.Width = Web.UI.WebControls.Unit.Percentage(100)

        Return newTable
    End Function

    ''' <summary>
    ''' Variant in which the insert cells are optional and a caller's control can be appended in a
    ''' last, right-aligned cell. Adding the control here takes it out of any previous parent
    ''' control.
    ''' </summary>
    Private Shared Function CommandRowTemplate(AddInsertCommand As Boolean, AddNewText As String, _
                                               IconURL As String, JsCommand As String, _
                                               AddControl As System.Web.UI.Control) As Table

        Dim newTable As New Table
        Dim newRow As New TableRow
        Dim newCell As TableCell

        If IconURL = "" Then IconURL = "ico16_plus.gif"
        If AddNewText = "" Then AddNewText = "Add new ..."

        ' When False, no insert icon or link is built, so only AddControl, if given, appears in
        ' the row.
        If AddInsertCommand Then
            newCell = New TableCell
            If JsCommand = "" Then
                Dim imgBtn As New ImageButton
                imgBtn.ImageUrl = _imgFolder & IconURL
                imgBtn.CommandName = "InitInsert"
                newCell.Controls.Add(imgBtn)

            Else
                Dim img As New Image
                img.ImageUrl = _imgFolder & IconURL
                img.Style.Add("cursor", "pointer")
                img.Attributes.Add("onclick", JsCommand)
                newCell.Controls.Add(img)
            End If
            newCell.Width = Web.UI.WebControls.Unit.Pixel(1)
            newRow.Cells.Add(newCell)

            newCell = New TableCell
            If JsCommand = "" Then
                Dim linkBtn As New LinkButton
                linkBtn.Text = AddNewText
                linkBtn.CommandName = "InitInsert"
                newCell.Controls.Add(linkBtn)
            Else
                Dim link As New HyperLink
                link.Text = AddNewText
                link.NavigateUrl = "#"
                link.Attributes.Add("onclick", JsCommand & "; return false")
                newCell.Controls.Add(link)
            End If
            newCell.Style.Add("text-align", "left")
            newRow.Cells.Add(newCell)
        End If


        If AddControl IsNot Nothing Then
            newCell = New TableCell
            ' A 1 px width with right alignment keeps the added control compact at the far right,
            ' after the insert cells.
            newCell.Width = Web.UI.WebControls.Unit.Pixel(1)
            newCell.HorizontalAlign = Web.UI.WebControls.HorizontalAlign.Right
            newCell.Controls.Add(AddControl)
            newRow.Cells.Add(newCell)
        End If


        newTable.Rows.Add(newRow)
        newTable.CellSpacing = 2
        newTable.Width = Web.UI.WebControls.Unit.Percentage(100)

        Return newTable
    End Function

    '--------------------------------------------------------------------------------------
    Private Shared Sub RenderEditColumn(ByRef tableView As GridTableView, gridCol As GridColumn)
        Dim gc As New Telerik.Web.UI.GridEditCommandColumn
        ' The column is added to the table view before its properties are set. Columns created in
        ' code need this order for their settings to be tracked in view state; the other Render
        ' methods follow it as well.
        tableView.Columns.Add(gc)
        With gc
            .UniqueName = gridCol.ColumnName
            .ButtonType = gridCol.ButtonType
            .EditText = gridCol.ButtonText
            ' The image URLs already carry the folder from SetDefaultValues, and the insert button
            ' reuses the update image.
            .EditImageUrl = gridCol.ImageURL
            .InsertImageUrl = gridCol.ImageURLUpdate
            .UpdateImageUrl = gridCol.ImageURLUpdate
            .CancelImageUrl = gridCol.ImageURLCancel
            ' No wrapping and a 1 px header keep the column as narrow as its buttons.
            .ItemStyle.Wrap = False
            .HeaderStyle.Width = Web.UI.WebControls.Unit.Pixel(1)
        End With
    End Sub

    '--------------------------------------------------------------------------------------
    Private Shared Sub RenderButtonColumn(ByRef tableView As GridTableView, gridCol As GridColumn)
        Dim bc As New Telerik.Web.UI.GridButtonColumn
        tableView.Columns.Add(bc)
        With bc
            .HeaderText = gridCol.HeaderText
            .UniqueName = gridCol.ColumnName
            .CommandName = gridCol.CommandName
            .Text = gridCol.ButtonText
            .ButtonType = gridCol.ButtonType
            .ImageUrl = gridCol.ImageURL
            .ConfirmText = gridCol.ButtonConfirmText
            ' The confirmation appears in a RadWindow of 300 by 120 pixels, with the text taken
            ' from ButtonConfirmText.
            .ConfirmDialogType = Telerik.Web.UI.GridConfirmDialogType.RadWindow
            .ConfirmDialogHeight = Web.UI.WebControls.Unit.Pixel(120)
            .ConfirmDialogWidth = Web.UI.WebControls.Unit.Pixel(300)
            .ItemStyle.Width = Web.UI.WebControls.Unit.Pixel(1)
            .ItemStyle.HorizontalAlign = Web.UI.WebControls.HorizontalAlign.Center
        End With
    End Sub

    '--------------------------------------------------------------------------------------
    Private Shared Sub RenderBoundColumn(ByRef tableView As GridTableView, gridCol As GridColumn)
        Dim bc As New Telerik.Web.UI.GridBoundColumn
        tableView.Columns.Add(bc)
        ' Only binding, name and header are set here. Width, alignment and visibility come from
        ' RenderColumnCreated.
        With bc
            .DataField = gridCol.ColumnName
            .UniqueName = gridCol.ColumnName
            .HeaderText = gridCol.HeaderText
        End With
    End Sub

    '--------------------------------------------------------------------------------------
    Private Shared Sub RenderCheckBoxColumn(ByRef tableView As GridTableView, gridCol As GridColumn)
        Dim cb As New Telerik.Web.UI.GridCheckBoxColumn
        tableView.Columns.Add(cb)
        With cb
            .DataField = gridCol.ColumnName
            .UniqueName = gridCol.ColumnName
            .Visible = gridCol.Visible
            .HeaderText = gridCol.HeaderText
            ' The 1 px header width, together with the Width of 1 from the constructor, keeps the
            ' column to the size of the check box.
            .HeaderStyle.Width = Web.UI.WebControls.Unit.Pixel(1)
            .ItemStyle.HorizontalAlign = Web.UI.WebControls.HorizontalAlign.Center
        End With
    End Sub

    '--------------------------------------------------------------------------------------
    Private Shared Sub RenderDropDownColumn(ByRef tableView As GridTableView, gridCol As GridColumn)
        Dim bc As New Telerik.Web.UI.GridDropDownColumn
        tableView.Columns.Add(bc)
        With bc
            .DataField = gridCol.ColumnName
            .UniqueName = gridCol.ColumnName
            .Visible = gridCol.Visible
            .HeaderText = gridCol.HeaderText
            .ListDataMember = gridCol.DataMember
            .ListValueField = gridCol.DataValueField
            .ListTextField = gridCol.DataTextField
            ' In edit mode the cell shows a DropDownList filled from the list member named by
            ' DataMember, with DataValueField as item values and DataTextField as shown text.
            .DropDownControlType = Telerik.Web.UI.GridDropDownColumnControlType.DropDownList

            ' The text Width is converted to an Integer for Unit.Pixel, so "0" gives zero pixels
            ' here, while RenderColumnCreated leaves widths alone for 0.
            .ItemStyle.Width = Web.UI.WebControls.Unit.Pixel(gridCol.Width)
            .ItemStyle.HorizontalAlign = gridCol.HAlignItem
        End With
    End Sub

    '--------------------------------------------------------------------------------------
    Private Shared Sub RenderDragDropColumn(ByRef tableView As GridTableView, gridCol As GridColumn)
        Dim dd As New Telerik.Web.UI.GridDragDropColumn
        tableView.Columns.Add(dd)
        With dd
            .UniqueName = gridCol.ColumnName
            .Visible = gridCol.Visible
            ' This column binds no data and gets only its name, visibility and header width.
            .HeaderStyle.Width = Web.UI.WebControls.Unit.Pixel(gridCol.Width)
        End With
    End Sub

    '--------------------------------------------------------------------------------------
    Private Shared Sub RenderDateTimeColumn(ByRef tableView As GridTableView, gridCol As GridColumn)
        Dim dtcol As New Telerik.Web.UI.GridDateTimeColumn()
        tableView.Columns.Add(dtcol)
        With dtcol
            .DataField = gridCol.ColumnName
            .UniqueName = gridCol.ColumnName
            .Visible = gridCol.Visible
            .HeaderText = gridCol.HeaderText
            .DataField = gridCol.DataField
            .DataFormatString = gridCol.DataFormatString
            ' Editing uses a date-only picker, and displayed values follow DataFormatString, such
            ' as "{0:d}".
            .PickerType = Telerik.Web.UI.GridDateTimeColumnPickerType.DatePicker

            .ItemStyle.Width = Web.UI.WebControls.Unit.Pixel(gridCol.Width)
            .ItemStyle.HorizontalAlign = gridCol.HAlignItem
            .MinDate = New Date(1899, 12, 31)
        End With
    End Sub

    ''' <summary>
    ''' Aktivierungs-Button verwalten
    ''' </summary>
    ''' <param name="dItem">Data-Item-Row</param>
    ''' <param name="commandName">Name des der Spalte (und Datenherkunft)</param>
    ''' <param name="valueColumnName">False/True: Tool-Tip und Button-Formatierung unterscheiden sich, kommen aus der Datenquelle</param>
    ''' <param name="iconTrueFalse">Your_path_to_the_boolean_buttons/{0}.gif (true/false.gif)</param>
    ''' <param name="toolTipActivate">ToolTipText für Aktivierung</param>
    ''' <param name="toolTipDeactivate">ToolTipText für Deaktivierung</param>
    ''' <param name="rAjaxManager">RadAjaxManager</param>
    ''' <param name="rAjaxLoadPanel">rAjaxLoadingPanel</param>
    Public Shared Sub SetActivateButton(dItem As GridDataItem, commandName As String, _
                                         valueColumnName As String, _
                                         iconTrueFalse As String, _
                                         toolTipActivate As String, toolTipDeactivate As String, _
                                         rAjaxManager As Telerik.Web.UI.RadAjaxManager, _
                                         rAjaxLoadPanel As Telerik.Web.UI.RadAjaxLoadingPanel)

        ' dItem(commandName) returns the cell of the column with that unique name. The button is
        ' changed only if the cell's first control is an ImageButton, as in a button column
        ' rendered with images.
        If dItem(commandName).HasControls AndAlso _
            TypeOf (dItem(commandName).Controls(0)) Is ImageButton Then

            ' The state comes from the row's data keys, so valueColumnName must be a data key. Its
            ' text, for example "True", is converted with CBool.
            Dim bValue As Boolean = CBool(GetKeyValue(dItem, valueColumnName))

            Dim rButton As ImageButton = CType(dItem(commandName).Controls(0),  _
                           ImageButton)
            ' iconTrueFalse is a format pattern: "img/{0}.gif" becomes "img/true.gif" for an
            ' active row and "img/false.gif" otherwise.
            rButton.ImageUrl = String.Format(iconTrueFalse, bValue.ToString.ToLower)
            ' The tooltip names the action a click performs, so an active row offers deactivation.
            rButton.ToolTip = IIf(bValue, toolTipDeactivate, toolTipActivate)

            ' Registers the button as both the trigger and the updated control, so its click
            ' refreshes only the button through AJAX while the loading panel is shown.
            rAjaxManager.AjaxSettings.AddAjaxSetting(rButton, rButton, rAjaxLoadPanel)
        End If
    End Sub

    Public Shared Sub SetActivateButtonCheckBox(dItem As GridDataItem, isActive_DataKeyName As String, setIsActive_CommandName As String)
        ' The check box is added only while the row is in edit mode; in any other mode the cell
        ' keeps its normal content.
        If dItem.IsInEditMode Then
            Dim bValue As Boolean = True
            ' The insert row (index -1) has no data key and starts checked. This guard also avoids
            ' calling CBool on the empty string that GetKeyValue returns for that row.
            If dItem.ItemIndex > -1 Then _
             bValue = CBool(GetKeyValue(dItem, isActive_DataKeyName))
            ' A new CheckBox is created on each call, so the method has to run on every request
            ' for the box to exist when its value is read back.
            Dim cb As New CheckBox
            cb.Checked = bValue
            dItem(setIsActive_CommandName).Controls.Add(cb)
        End If
    End Sub

    Public Shared Function GetActivateButtonCheckBoxValue(dItem As GridDataItem, setIsActive_CommandName As String) As Integer
        Dim bValue As Integer = 0
        ' Returns 1 for a checked box and 0 otherwise, including when the cell holds no CheckBox.
        ' If several check boxes are present, the last one decides.
        If Not dItem(setIsActive_CommandName) Is Nothing Then
            For Each ctrl As WebControl In dItem(setIsActive_CommandName).Controls
                If TypeOf (ctrl) Is CheckBox Then
                    bValue = CInt(IIf(CType(ctrl, CheckBox).Checked, 1, 0))
                End If
            Next
        End If
        Return bValue
    End Function

End Class
