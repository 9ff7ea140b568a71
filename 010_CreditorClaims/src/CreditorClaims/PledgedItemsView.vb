' Shows a creditor's pledged items in a grid, with one "Итого" footer per group and a fixed
' grand-total footer over all rows, plus a bottom hint bar with a link to the instruction page.
' LoadInterface assigns a cell viewer to each column and builds the hint bar. OnAfterDataLoad then
' recomputes totals through GetValueRowsGroup, SetTotal and SetValue. Custom groups get a
' clickable info header in ContentViewGrid_GroupAdded, which hands the group's first row to the
' ItemController. PinnedFileViewer and PriceRowViewer draw the attachment icon and the numeric
' columns.
Imports Xceed.Grid
Imports Xceed.Grid.Collections
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.Common.UI.Grids
Imports Interop.Instruction
Imports log4net

Namespace CreditorClaims
Public Class PledgedItemsView
    Inherits GridSectionControl

    Shared _logger As ILog = log4net.LogManager.GetLogger(GetType(PledgedItemsView))

    ''' <summary>
    ''' Default layout of the grid columns. Only "name" is given a sort direction argument. The
    ''' money columns and "quantity" here are the same ones that are listed in TotalColumns and that
    ''' PriceRowViewer centers.
    ''' </summary>
    Private Shared s_DefaultFieldStructure As ColumnInfo() = New ColumnInfo() _
    {
        New ColumnInfo("item_number",   "№",             50, True, True),
        New ColumnInfo("inventory_number",   "Инв. №",             50, True, False),
        New ColumnInfo("name",   "Наименование",             250, True, True, SortDirection.Ascending, 0),
        New ColumnInfo("quantity",          "Единиц",            100, True, True),
        New ColumnInfo("price_balance",          "Первонач. стоим.",            120, True, True, GridColumnTypes.Money),
        New ColumnInfo("price_permanent",          "Остат. стоимость",            120, True, True, GridColumnTypes.Money),
         New ColumnInfo("price_estimation",          "Рыночная стоимость",            120, True, True, GridColumnTypes.Money),
         New ColumnInfo("price_sold",          "Цена продажи",            120, True, True, GridColumnTypes.Money),
        New ColumnInfo("item_exclude",          "Не вкл. в КМ",             90, True, True, GridColumnTypes.Bool),
         New ColumnInfo("item_deposit",          "Залог",             50, True, True, GridColumnTypes.Bool),
        New ColumnInfo("is_available",          "В наличии",             80, True, True, GridColumnTypes.Bool),
         New ColumnInfo("is_write_off",          "Списано",             70, True, True, GridColumnTypes.Bool),
        New ColumnInfo("at_balance",          "На балансе",             80, True, True, GridColumnTypes.Bool),
        New ColumnInfo("at_dm_for_bidding",          "*",             30, True, True, GridColumnTypes.Bool),
        New ColumnInfo("g_name",   "Группа",             100, True, False),
         New ColumnInfo("has_pinned_file",   "Файл",             50, True, True, GridColumnTypes.Bool),
            New ColumnInfo("comment",   "Примечание",             250, True, False, GridColumnTypes.String),
            New ColumnInfo("owned_by_mortgagee",   "Оставлено за залоговым кредитором",             100, True, True, GridColumnTypes.Bool)
    }

    ''' <summary>
    ''' Field names that are summed into group footers and the fixed footer. It is a public field,
    ''' so callers can change which columns get totals before data loads.
    ''' </summary>
    Public TotalColumns As String() = { "quantity",
        "price_balance",
        "price_permanent",
        "price_estimation",
        "price_sold"}

    ''' <summary>
    ''' The getter returns the shared ItemController.MassaAllControllerInstance rather than the
    ''' value last assigned. The setter still hands the value to the base class.
    ''' </summary>
    Public Overloads Overrides Property Controller() As IController
        Get
            Return ItemController.MassaAllControllerInstance
        End Get

        Set(ByVal value As IController)
            MyBase.Controller = value
        End Set
    End Property

    ''' <summary>
    ''' Builds a fresh ContentState around this view on every read.
    ''' </summary>
    Protected Overloads Overrides ReadOnly Property CurrentState() As GridViewState
        Get
            Return New ContentState(Me)
        End Get
    End Property

    ''' <summary>
    ''' The cast needs the Controller getter to return an ItemController, which it does by returning
    ''' MassaAllControllerInstance.
    ''' </summary>
    Protected ReadOnly Property CurrentController() As ItemController
        Get
            Return DirectCast(Me.Controller, ItemController)
        End Get
    End Property


    Public Overloads Overrides ReadOnly Property ContentViewState() As GridViewState
        Get
            Return DirectCast(State, ContentState)
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultColumns() As IList
        Get
            Return s_DefaultFieldStructure
        End Get
    End Property

    ''' <summary>
    ''' Subscribes to group creation so that custom groups can get their info header as the grid
    ''' builds them.
    ''' </summary>
    Protected Overrides Sub InitView()
        MyBase.InitView()

        AddHandler ContentViewGrid.Grid.GroupAdded, AddressOf ContentViewGrid_GroupAdded

    End Sub

    Private WithEvents tblBottomHint As System.Windows.Forms.TableLayoutPanel
    Private WithEvents lblStar As System.Windows.Forms.Label
    Private WithEvents lblTblMarkers As System.Windows.Forms.Label
    Private WithEvents linkLabelInstruction As System.Windows.Forms.LinkLabel

    Public Overrides Sub LoadInterface(sort_standart As Boolean)
        MyBase.LoadInterface(sort_standart)

        ' The "name" column shows the "Добавить объект" placeholder text. OnAfterDataLoad compares
        ' against this same string to tell placeholder rows from real items.
        ContentViewGrid.Grid.Columns("name").CellViewer = New AddNewRowViewer("Добавить объект")

        'справочно рисуем линии границ
        ContentViewGrid.Grid.GridLineColor = Color.FromArgb(225, 225, 225)
        ContentViewGrid.Grid.GridLineStyle = System.Drawing.Drawing2D.DashStyle.Solid

        ' Every column except "name" gets a viewer in this loop. "name" keeps the viewer set
        ' above.
        For Each column As Column In ContentViewGrid.Grid.Columns
            ' The check on DataType means any Boolean column other than has_pinned_file gets a
            ' BooleanSimpleViewer. All other non-Boolean columns, for example "comment" or
            ' "g_name", fall through to PriceRowViewer.
            If column.FieldName = "name" Then
                Continue For
            End If
            If column.FieldName = "has_pinned_file" Then
                column.CellViewer = New PinnedFileViewer()
            ElseIf column.DataType Is GetType(Boolean) Then
                column.CellViewer = New BooleanSimpleViewer
            Else
                column.CellViewer = New PriceRowViewer
            End If
        Next

        ' инициализация tblBottomHint
        Dim tagFont = New Font(ContentViewGrid.Font.FontFamily, 10)

        ' The hint bar is built in code here, not in a designer. The controls are WithEvents
        ' fields so that Dispose can detach the link handler later.
        Me.tblBottomHint = New System.Windows.Forms.TableLayoutPanel()
        Me.lblStar = New System.Windows.Forms.Label()
        Me.lblTblMarkers = New System.Windows.Forms.Label()
        Me.linkLabelInstruction = New System.Windows.Forms.LinkLabel()

        ' The table has three columns for the star, the marker text and the instruction link, but
        ' only one ColumnStyle is added for them.
        tblBottomHint.ColumnCount = 3
        tblBottomHint.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())

        Me.tblBottomHint.Controls.Add(Me.lblStar, 0, 0)
        Me.tblBottomHint.Controls.Add(Me.lblTblMarkers, 1, 0)
        Me.tblBottomHint.Controls.Add(Me.linkLabelInstruction, 2, 0)
        Me.tblBottomHint.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblBottomHint.Location = New System.Drawing.Point(0, 0)
        Me.tblBottomHint.Margin = New System.Windows.Forms.Padding(0)
        Me.tblBottomHint.Name = "tblBottomHint"
        Me.tblBottomHint.RowCount = 1
        Me.tblBottomHint.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblBottomHint.Size = New System.Drawing.Size(1305, 40)
        Me.tblBottomHint.TabIndex = 0
        'lblStar
        Me.lblStar.AutoSize = True
        Me.lblStar.Font = tagFont
        Me.lblStar.Location = New System.Drawing.Point(10, 5)
        ' The top margin of 13 is 3 pixels more than the margins of the other two labels. This
        ' lowers the "*" slightly against the text next to it.
        Me.lblStar.Margin = New System.Windows.Forms.Padding(3, 13, 0, 0)
        Me.lblStar.Name = "lblStar"
        Me.lblStar.TabIndex = 0
        Me.lblStar.Text = "*"
        'lblTblMarkers
        Me.lblTblMarkers.AutoSize = True
        Me.lblTblMarkers.Font = tagFont
        Me.lblTblMarkers.Location = New System.Drawing.Point(33, 5)
        Me.lblTblMarkers.Margin = New System.Windows.Forms.Padding(3, 10, 0, 0)
        Me.lblTblMarkers.Name = "lblTblMarkers"
        Me.lblTblMarkers.Size = New System.Drawing.Size(460, 16)
        Me.lblTblMarkers.TabIndex = 1
        Me.lblTblMarkers.Text = "- объекты переданы на Витрину данных ПАУ для подготовки к торгам"

        'инструкция
        linkLabelInstruction.AutoSize = True
        linkLabelInstruction.Font = tagFont
        linkLabelInstruction.Name = "linkLabelInstruction"

        linkLabelInstruction.Text = "Инструкция"
        linkLabelInstruction.Margin = New System.Windows.Forms.Padding(30, 10, 0, 0)
        linkLabelInstruction.Cursor = Cursors.Hand
        AddHandler linkLabelInstruction.LinkClicked, AddressOf linkLabelInstruction_LinkClicked

        ' pnlBodyBottom's height of 40 matches the hint table. OnAfterDataLoad copies this height
        ' and the panel's back color into the fixed footer row.
        Me.pnlBodyBottom.Size = New System.Drawing.Size(100, 40)
        Me.pnlBodyBottom.Dock = DockStyle.Bottom
        Me.pnlBodyBottom.Controls.Add(tblBottomHint)
        Me.pnlBodyBottom.Visible = True

    End Sub

    Private Sub linkLabelInstruction_LinkClicked(sender As Object, e As EventArgs)

        ' The address comes from InstructionUrlHelper under the ItemList id, not from a literal in
        ' this view.
        Dim urlOpen As String = InstructionUrlHelper.GetUrl(InstructionUrlIds.ItemList)

        Call OpenUrlInstruction(urlOpen)
    End Sub

    ''' <summary>
    ''' If ShellExecute throws, the error is logged with the URL and the exception message, and the
    ''' same URL is then passed to iexplore.exe through Process.Start. An exception from that second
    ''' call is not caught here.
    ''' </summary>
    Private Sub OpenUrlInstruction(urlOpen As String)

        Try
            WinAPIWrapper.ShellExecute(urlOpen)
        Catch ex As Exception
            _logger.ErrorFormat("Ошибка при открытии сайта URL: {0}, Сообщение об ошибке: {1}", urlOpen, ex.Message)
            'если запустить таким образом не удалось, то запуск api
            System.Diagnostics.Process.Start("iexplore.exe", urlOpen)
        End Try

    End Sub


    Private Sub ContentViewGrid_GroupAdded(sender As Object, e As Xceed.Grid.GroupAddedEventArgs)
        ' The item is the row the grid row is bound to, whatever the grid's sorting or grouping.
        Dim item As ItemListDS.ItemListRow = DirectCast(e.DataRow.SourceObject, DataRowView).Row
        ' A group counts as user-defined only when g_iscustom is non-null and True; a null value
        ' is checked first so the typed accessor is not read. The first header row must be a
        ' CustomGroupManagerRow, or DirectCast throws.
        If Not item.Isg_iscustomNull AndAlso item.g_iscustom Then 'пользовательская группа
            Dim headerRow As CustomGroupManagerRow = DirectCast(e.Group.HeaderRows(0), CustomGroupManagerRow)
            headerRow.IsInfoVisible = True
            headerRow.TextInfo = "– свойства группы"
            AddHandler headerRow.ClickInfo, AddressOf CustomGroupManagerRow_ClickInfo
        End If
    End Sub

    Private Sub CustomGroupManagerRow_ClickInfo(sender As CustomGroupManagerRow)
        ' The group's item is taken from its first sorted data row. Its underlying DataRow is
        ' passed to the controller only if it is an ItemListRow.
        Dim groupRow As DataRow = sender.ParentGroup.GetSortedDataRows(True)(0)
        Dim row = DirectCast(groupRow.SourceObject, DataRowView).Row
        If TypeOf row Is ItemListDS.ItemListRow Then
            CurrentController.EditCustomGroupManager(row)
        End If
    End Sub

    ''' <summary>
    ''' Обновление итогов
    ''' </summary>
    Protected Overrides Sub OnAfterDataLoad()
        ' The grid's data rows are read once and reused for each group filter and for the grand
        ' total.
        Dim gridRows = ContentViewGrid.Grid.DataRows.Cast(Of DataRow).ToList()

        For Each group As Xceed.Grid.Group In ContentViewGrid.Grid.Groups.Cast(Of Xceed.Grid.Group)()
            ' This check does not depend on the group, so either every group is considered for a
            ' footer or none is.
            If ContentViewGrid.Grid.Columns.Cast(Of Xceed.Grid.Column).LongCount(Function(c) c.FieldName = "name") > 0 Then
                Dim filteredRows = GetValueRowsGroup(gridRows, group)
                ' A footer is added only if the group holds at least one row whose name is not the
                ' "Добавить объект" placeholder. Groups with only placeholder rows get no totals.
                If filteredRows.LongCount(Function(r) Not "Добавить объект".Equals(r.Cells("name").Value)) > 0 Then
                    Dim footerRow = New ValueRow()
                    group.FooterRows.Add(footerRow)
                    SetValue(footerRow, "name", "Итого")
                    For Each style In TotalColumns
                        SetTotal(filteredRows, footerRow, style)
                    Next
                End If
            End If
        Next


        Dim value_rowC As ValueRow = New ValueRow

        value_rowC.BackColor = pnlBodyBottom.BackColor
        value_rowC.Height = pnlBodyBottom.Height
        value_rowC.VerticalAlignment = VerticalAlignment.Center

        ' The fixed footers are cleared before the new one is added, so repeated loads keep a
        ' single grand-total row. It sums all rows in gridRows, not just those in groups.
        ContentViewGrid.Grid.FixedFooterRows.Clear()

        ContentViewGrid.Grid.FixedFooterRows.Add(value_rowC)
        SetValue(value_rowC, "name", "Итого")

        For Each style In TotalColumns
            SetTotal(gridRows, value_rowC, style)
        Next
    End Sub

    ''' <summary>
    ''' Получить объекты выделенной группы
    ''' </summary>
    Private Function GetValueRowsGroup(itemRows As IList(Of DataRow), group1 As Group) As IList(Of DataRow)
        ' Rows are matched on the text of their cell in the group's GroupBy field against the
        ' group's Title. For example, a group on g_name titled "A" keeps the rows whose g_name
        ' cell reads "A".
        Dim field As String = group1.GroupBy
        Dim val As String = group1.Title
        Return itemRows.Where(Function(r) DirectCast(r, Xceed.Grid.CellRow).Cells(field).Value.ToString() = val).ToList()

    End Function

    ''' <summary>
    ''' Adds up every cell in the field whose text parses as a Double in the current culture. Null
    ''' and non-numeric cells are skipped. If the column is absent, the total stays 0. For example,
    ''' cells "2", "3.5" and empty give 5.5, which is written with the "n" format as two decimals
    ''' with group separators.
    ''' </summary>
    Private Sub SetTotal(ByVal value As IList(Of DataRow), target As ValueRow, field As String)
        Dim total As Double = 0
        If ContentViewGrid.Grid.Columns.IndexOf(field) >= 0 Then
            Dim col = ContentViewGrid.Grid.Columns(field)
            For Each row As DataRow In value
                Dim cell As Cell = DirectCast(row, CellRow).Cells(field)
                If cell.Value IsNot Nothing Then
                    Dim cVal As Double
                    If Double.TryParse(cell.Value.ToString, cVal) Then
                        total += cVal
                    End If
                End If

            Next

        End If
        SetValue(target, field, total.ToString("n"))
    End Sub

    ''' <summary>
    ''' Writes the value in bold, and does nothing if the target row has no cell for the field.
    ''' </summary>
    Private Sub SetValue(target As ValueRow, field As String, value As Object)
        Dim cell = target.Cells(field)
        If cell IsNot Nothing Then
            cell.Font = New Font(cell.Font, FontStyle.Bold)
            cell.Value = value
        End If

    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        ' Detaches the LinkClicked handler that LoadInterface attached. The null check covers a
        ' view disposed before LoadInterface ran.
        If linkLabelInstruction IsNot Nothing Then
            RemoveHandler linkLabelInstruction.LinkClicked, AddressOf Me.linkLabelInstruction_LinkClicked
        End If

        MyBase.Dispose(disposing)
    End Sub

End Class


''' <summary>
''' Draws the attachment icon in a cell that holds True, and leaves it blank for False.
''' </summary>
Public Class PinnedFileViewer
    Implements ICellViewer

    Private _imgLinked As Image = Nothing

    ''' <summary>
    ''' The icon is loaded from IconList on first use and then reused for every cell this viewer
    ''' paints.
    ''' </summary>
    Public ReadOnly Property ImgLinked As Image
        Get
            If _imgLinked Is Nothing Then
                _imgLinked = IconList.GetImage("attached.png")
            End If
            Return _imgLinked
        End Get
    End Property

    ''' <summary>
    ''' Fitted width and height are always the icon's size, whatever the cell content.
    ''' </summary>
    Public Function GetFittedHeight(cell As Cell, mode As AutoHeightMode) As Integer Implements ICellViewer.GetFittedHeight
        Return ImgLinked.Height
    End Function

    Public Function GetFittedWidth(cell As Cell) As Integer Implements ICellViewer.GetFittedWidth
        Return ImgLinked.Width
    End Function


    Public Function PaintCellValue(e As Xceed.Grid.GridPaintEventArgs, cell As Cell) As Boolean Implements ICellViewer.PaintCellValue
        ' Returns False for non-Boolean values, so this viewer does not paint them.
        If Not TypeOf cell.Value Is Boolean Then
            Return False
        End If

        If cell.Value Then
            ' The icon is centered with integer division. For a 50×20 client rectangle and a 16×16
            ' icon, it is drawn at (17, 2).
            e.Graphics.DrawImage(ImgLinked, (e.ClientRectangle.Width - ImgLinked.Width) \ 2, (e.ClientRectangle.Height - ImgLinked.Height) \ 2)
        End If

        Return True
    End Function
End Class

End Namespace

Namespace CreditorClaims

''' <summary>
''' Paints text cells for the pledged-items grid: the total columns are centered, and other columns
''' are left-aligned.
''' </summary>
Public Class PriceRowViewer
    Inherits ViewRowBase

    ''' <summary>
    ''' Left inset in pixels, used only for the first cell of a row.
    ''' </summary>
    Public Const FirstCellPadding As Integer = 4

    Public Sub New()
        MyBase.New()

    End Sub


    Protected Overrides Sub Paint(e As GridPaintEventArgs, cell As Cell)
        ' The first cell of a row gets a 4-pixel inset; every other cell gets 0.
        Dim VisibleStartCoord As Integer = IIf(MyBase.IsFirst(cell), FirstCellPadding, 0)


        ' These five fields are exactly the entries in TotalColumns. They are centered with a
        ' fixed offset of 12, and the first-cell inset is ignored for them.
        If cell.FieldName = "price_balance" Or cell.FieldName = "price_permanent" Or cell.FieldName = "price_estimation" Or cell.FieldName = "price_sold" Or cell.FieldName = "quantity" Then
            Call MyBase.PaintString(e, cell, 12, HorizontalAlignment.Center, 0, False, "")
        Else
            MyBase.PaintString(e, cell, VisibleStartCoord, HorizontalAlignment.Left, 0, False, "")
        End If
    End Sub

End Class

End Namespace
