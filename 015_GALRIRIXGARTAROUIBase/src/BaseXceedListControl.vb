' A user control that hosts an Xceed grid, shows a list of data and turns mouse, key and resize
' events into named commands sent to a controller. DataLoad must run first: it stores the
' settings, controller and data source, styles the grid, wires handlers to the data row template's
' cells and sets cell viewers. Most handlers then call Controller without checking it for Nothing.
' A shared helper spreads the grid's spare width over the visible columns by their share of the
' total. Quick search hides data rows whose chosen column lacks any search word, then shows only
' the groups that still hold visible rows.
Imports System.Text.RegularExpressions
Imports Xceed.Grid
Imports GALRIRIX.Common.UI.Base
Imports GALRIRIX.Common.USettings
Imports System.ComponentModel
Imports GALRIRIX.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.Common.DataMap
Imports log4net


Public Class BaseXceedListControl
    Inherits UserControl

    ''' <summary>
    ''' Fixed strings that the handlers below pass to the controller's DoCommand, one per kind of
    ''' user action.
    ''' </summary>
    Public Class Commands

        Public Const RClick As String = "RClick"

        Public Const LClick As String = "LClick"

        Public Const DClick As String = "DClick"

        Public Const BEnter As String = "BEnter"

        Public Const BInsert As String = "BInsert"

        Public Const BDelete As String = "BDelete"

        Public Const ResizeCtrl As String = "ResizeCtrl"

    End Class


    ''' <summary>
    ''' DataLoad sets this from its optional argument, which defaults to True.
    ''' </summary>
    Public m_QSearchEnabled As Boolean = True

    Private Shared logger As ILog = LogManager.GetLogger(GetType(BaseXceedListControl))

    #Region "Declarations"
    Protected GridInf As GridSettings = Nothing
    Protected DataSource As Object = Nothing
    Protected Controller As IController = Nothing
    #End Region

    Public Sub New()
        MyBase.New()

        GALRIRIX.GARTARO.Common.WeakReferences.Instance.Add(Me)

        Licenser.LicenseKey = "XXXXX-XXXXX-XXXXX-XXXX"
        Xceed.SmartUI.Licenser.LicenseKey = "XXXXX-XXXXX-XXXXX-XXXX"

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Refresh repaints at once, so the loading panel appears even if the caller keeps the UI
    ''' thread busy before returning to the message loop.
    ''' </summary>
    Public Sub StartLoading()
        PanelLoading.Visible = True
        Refresh()
    End Sub

    Public Sub EndLoading()
        PanelLoading.Visible = False
        Refresh()
    End Sub

    ''' <summary>
    ''' Settings are applied and handlers wired before SetUpGrid receives the data source, and
    ''' SetCellViewers runs last, over the columns the grid has at that point.
    ''' </summary>
    Public Overridable Sub DataLoad(ByVal gridInf As GridSettings, ByVal controller As IController, ByVal dataSource As Object, Optional ByVal QSearchEnabled As Boolean = True)
        'Установились
        Me.m_QSearchEnabled = QSearchEnabled
        Me.GridInf = gridInf
        Me.Controller = controller
        Me.DataSource = dataSource

        StyleHelper.SetGridSettings(Me.Grid, gridInf)

        SetEvents()

        StyleHelper.SetUpGrid(Me.Grid, gridInf, dataSource)

        SetCellViewers()

    End Sub

    'Деффолтные обработчики
    Protected Overridable Sub SetCellViewers()
        ' Boolean columns keep their default viewer; every other column gets a ViewRowBase.
        Dim tmpCol As Xceed.Grid.Column
        For Each tmpCol In Grid.Columns
            'Если не bool
            If tmpCol.DataType IsNot GetType(Boolean) Then
                tmpCol.CellViewer = New ViewRowBase()
            End If
        Next
    End Sub

    Protected Sub SetEvents()
        ' Handlers go on the template's cells, not on existing rows; MouseMove gets two handlers,
        ' one for drag selection and one for refreshing the group header.
        For Each cell As Cell In CType(Me.dataRowTemplate1, CellRow).Cells
            AddHandler cell.DoubleClick, AddressOf OnDoubleClick
            AddHandler cell.Click, AddressOf OnClick
            AddHandler cell.MouseMove, AddressOf OnHoverCell

            AddHandler cell.MouseMove, AddressOf OnHoverCelltoGroup
            AddHandler cell.MouseLeave, AddressOf OnHoverCelltoGroup
        Next
    End Sub

    ''' <summary>
    ''' Only a left-button double click sends DClick; event args that are not MouseEventArgs are
    ''' ignored.
    ''' </summary>
    Private Sub OnDoubleClick(ByVal sender As Object, ByVal e As EventArgs)
        If TypeOf (e) Is MouseEventArgs Then
            If DirectCast(e, MouseEventArgs).Button = Windows.Forms.MouseButtons.Left Then
                Me.Controller.DoCommand(Commands.DClick)
            End If
        End If
    End Sub

    ''' <summary>
    ''' A right click makes the row current. If the row is already selected, the multi-selection is
    ''' kept; otherwise only this row is selected. Then RClick is sent. Other buttons reach the
    ''' controller, with the cell, only when it is a GARTAROBaseController.
    ''' </summary>
    Private Sub OnClick(ByVal sender As Object, ByVal e As MouseEventArgs)
        ' A non-right click goes out with the clicked cell as the second argument, so a plain
        ' IController receives nothing for it.
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Dim dataRow As CellRow = DirectCast(sender, DataCell).ParentRow
            dataRow.GridControl.CurrentRow = dataRow
            'дедовский вариант =)
            If dataRow.GridControl.SelectedRows.IndexOf(dataRow) = -1 Then
                dataRow.GridControl.SelectedRows.Clear()
                dataRow.GridControl.SelectedRows.Add(dataRow)
            End If

            Me.Controller.DoCommand(Commands.RClick)
        Else
            Dim cntrl As GARTAROBaseController = TryCast(Me.Controller, GARTAROBaseController)
            If cntrl IsNot Nothing Then
                cntrl.DoCommand(Commands.LClick, sender)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The three checks are independent; Enter and Delete fire with any modifier, while Insert is
    ''' skipped when Shift or Control is held.
    ''' </summary>
    Private Sub OnKeyDownHandler(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Grid.KeyDown
        If e.KeyCode = Keys.Enter Then
            Me.Controller.DoCommand(Commands.BEnter)
        End If

        If e.KeyCode = Keys.Insert AndAlso Not e.Shift AndAlso Not e.Control Then
            Me.Controller.DoCommand(Commands.BInsert)
        End If

        If e.KeyCode = Keys.Delete Then
            Me.Controller.DoCommand(Commands.BDelete)
        End If

    End Sub

    ''' <summary>
    ''' Controller is checked because the grid can resize before DataLoad has set it.
    ''' </summary>
    Private Sub DoCtrlResize(ByVal sender As Object, ByVal e As EventArgs) Handles Grid.Resize
        If Me.Controller IsNot Nothing Then
            Me.Controller.DoCommand(Commands.ResizeCtrl)
        End If
    End Sub

    'Выставление размеров
    Public Shared Sub SetXceedColumnWidth(ByVal grid As GridControl, Optional ByVal differenceScrollbar As Integer = 4)

        'Только если есть ширина
        If grid.Width = 0 Then Exit Sub

        'Получаем суммарную ширину видимых колонок
        Dim cols As List(Of Xceed.Grid.Column)
        ' Worked case: visible widths 100 and 300 give sumwidth 400 and shares 0.25 and 0.75; with
        ' grid width 600 and nothing reserved, remainder is 600-(400+1)=199, so the widths become
        ' 149.75 and 449.25, rounded to 150 and 449.
        Dim sumwidth As Integer = 0

        Dim col_widths As New List(Of Decimal)

        cols = (From c As Xceed.Grid.Column In grid.Columns
                                   Where c.Visible).ToList()

        If cols.Count = 0 Then Exit Sub

        For i As Integer = 0 To cols.Count - 1
            sumwidth += cols(i).Width
        Next

        For i As Integer = 0 To cols.Count - 1
            col_widths.Add(cols(i).Width / sumwidth)
        Next

        ' ScrollBars values 0 and 2 reserve room for a vertical scroll bar; IIf then treats 1 as
        ' True and adds differenceScrollbar to the system bar width.
        Dim scroll_bar_width = If(grid.ScrollBars = CType(0, GridScrollBars) OrElse grid.ScrollBars = CType(2, GridScrollBars), 1, 0)

        Dim scrollbar_val As Integer = CInt(IIf(scroll_bar_width, SystemInformation.VerticalScrollBarWidth + differenceScrollbar, 0))
        ' Each group template takes 20 pixels of indent, and a visible row selector pane adds its
        ' own width.
        Dim group_width As Integer = grid.GroupTemplates.Count * 20

        If grid.RowSelectorPane.Visible = True Then
            group_width += grid.RowSelectorPane.Width
        End If

        Dim remainder As Integer = grid.Width - (sumwidth + group_width + scrollbar_val + 1)

        ' A negative remainder shrinks the columns by the same proportional rule.
        If remainder = 0 Then Exit Sub

        For i As Integer = 0 To cols.Count - 1
            cols(i).Width = Convert.ToInt32(cols(i).Width + (remainder * col_widths(i)))
        Next

    End Sub

#Region "version 3.7"

    ''' <summary>
    ''' Needs DataLoad first, since Controller is used without a check.
    ''' </summary>
    Public Sub RefreshView()
        StyleHelper.RefreshView(Me.Grid, Me.GridInf)
        Controller.DoCommand(Commands.ResizeCtrl)
    End Sub

    ''' <summary>
    ''' Runs on every mouse move and leave over a cell; if the row's parent group has a
    ''' CustomGroupManagerRow as its first header row, that row is updated.
    ''' </summary>
    Private Sub OnHoverCelltoGroup(ByVal Sender As Object, ByVal e As System.EventArgs)
        Dim cell As Cell = CType(Sender, Cell)
        Dim row As Xceed.Grid.DataRow = cell.ParentRow

        If row IsNot Nothing Then
            If TypeOf (row.ParentGroup) Is Xceed.Grid.Group Then
                Dim pg As Xceed.Grid.Group = (CType(row.ParentGroup, Xceed.Grid.Group))
                If pg.HeaderRows.Count > 0 Then
                    If TypeOf pg.HeaderRows(0) Is CustomGroupManagerRow Then
                        Dim cgroup As CustomGroupManagerRow = DirectCast(pg.HeaderRows(0), CustomGroupManagerRow)
                        cgroup.Update()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag selection: while the left button is held, the hovered row is added, then every row
    ''' between the first and last entries of SelectedRows in sorted order is selected; e.g.
    ''' pressing on row 2 and dragging to row 5 selects rows 2 to 5.
    ''' </summary>
    Private Sub OnHoverCell(ByVal Sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        If e.Button = Windows.Forms.MouseButtons.Left Then

            Me.Grid.SelectedRows.Add(CType(Sender, Cell).ParentRow)

            If (Me.Grid.SelectedRows.Count > 1) Then

                Dim dataRows As Xceed.Grid.Collections.ReadOnlyDataRowList

                dataRows = Me.Grid.GetSortedDataRows(True)
                Dim firstIndex As Integer = dataRows.IndexOf(CType(Me.Grid.SelectedRows(0), DataRow))
                Dim secondIndex As Integer = dataRows.IndexOf(CType(Me.Grid.SelectedRows(Me.Grid.SelectedRows.Count - 1), DataRow))
                Dim i As Integer
                If secondIndex > firstIndex Then
                    For i = firstIndex To secondIndex
                        dataRows(i).IsSelected = True
                    Next
                Else
                    For i = secondIndex To firstIndex
                        dataRows(i).IsSelected = True
                    Next
                End If
            End If

        End If
    End Sub

    Public Sub DoResize()
        BaseXceedListControl.SetXceedColumnWidth(Me.Grid)
    End Sub

    Public Sub SelectFirst()

        If Me.Grid.DataRows.Count > 0 Then

            ' The row is made visible first, because a quick search may have hidden it.
            CType(Me.Grid.DataRows(0), GridElement).Visible = True

            Me.Grid.CurrentRow = CType(Me.Grid.DataRows(0), DataRow)

        End If

    End Sub

    Public Sub SetCurrentRow(ByVal row As DataRow)
        Me.Grid.CurrentRow = row
        Me.Grid.SelectedRows.Clear()
        Me.Grid.SelectedRows.Add(row)
        ' Scrolls so that the row is the first one shown.
        Me.Grid.FirstVisibleRow = row
    End Sub

#End Region


#Region "Q_SEARCH"
    Public Overrides Function CreateObjRef(ByVal requestedType As System.Type) As System.Runtime.Remoting.ObjRef
        Dim objref As System.Runtime.Remoting.ObjRef = MyBase.CreateObjRef(requestedType)

        Return objref
    End Function
    ''' <summary>
    ''' Реализация Quick Search
    ''' </summary>
    ''' <param name="search_text">Текст для поиска</param>
    ''' <param name="column_name">Колонка в датасете в котором искать</param>
    ''' <remarks></remarks>
    Public Sub DoSearchText(ByVal search_text As String, ByVal column_name As String)
        ' Nothing text or an empty column name undoes the previous search instead of filtering.
        If search_text Is Nothing OrElse String.IsNullOrEmpty(column_name) Then
            Me.ClearSearchResult()
            Return
        End If

        ' Group visibility from an earlier search is reset first, so groups it hid can reappear.
        For Each gr As Xceed.Grid.Group In Me.Grid.Groups
            Me.SetVisibleForGroupAndSubGroups(gr)
        Next

        ' Splitting on whitespace makes each word a separate condition; "ab  cd" gives "ab" and
        ' "cd". Leading whitespace or empty text yields an empty word, which matches any text.
        Dim find_text() As String = Regex.Split(search_text, "\s+")
        For Each row As DataRow In Me.Grid.DataRows
            ' Rows without this column keep their current visibility.
            Dim cell As Cell = row.Cells(column_name)
            If cell Is Nothing Then
                Continue For
            End If

            Dim cell_text = Me.GetCellTextToSearch(cell)
            row.Visible = Me.SearchTextInText(cell_text, find_text)
        Next

        ' Each top-level group is shown only if it or a subgroup holds a visible row, and is
        ' expanded so the matches are shown.
        For Each gr As Xceed.Grid.Group In Me.Grid.Groups
            gr.Visible = Me.SetVisibleForGroup(gr, (From row As DataRow In Me.Grid.DataRows Where row.Visible).ToArray())
            gr.Expand()
        Next
    End Sub

    ''' <summary>
    ''' True only when every word occurs somewhere in the text, in any order, ignoring case under
    ''' the current culture; "Order 15" matches "15" and "ord".
    ''' </summary>
    Private Function SearchTextInText(ByVal text As String, ByVal find_text() As String) As Boolean

        For Each e As String In find_text
            If text.IndexOf(e, System.StringComparison.CurrentCultureIgnoreCase) = -1 Then
                Return False
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' When a group has visible rows of its own, its subgroups are not evaluated and keep their
    ''' reset visibility; otherwise each subgroup's Visible is set recursively and the group is
    ''' visible if any subgroup is.
    ''' </summary>
    Private Function SetVisibleForGroup(ByVal gr As GroupBase, ByVal rows_visible As DataRow()) As Boolean
        Dim has_visible_rows As Boolean = False
        Dim rows As DataRow() = (From row As DataRow In rows_visible
                                 Where row.ParentGroup.Equals(gr)).ToArray()
        If Not rows Is Nothing AndAlso rows.Length > 0 Then
            has_visible_rows = True
        Else
            For Each child_gr As GroupBase In gr.Groups
                child_gr.Visible = SetVisibleForGroup(child_gr, rows_visible)
                If child_gr.Visible = True Then
                    has_visible_rows = True
                End If
            Next
        End If
        Return has_visible_rows
    End Function
    ''' <summary>
    ''' Calls ResetVisible on the group and, recursively, on every subgroup.
    ''' </summary>
    Private Sub SetVisibleForGroupAndSubGroups(ByVal group As GroupBase)
        group.ResetVisible()
        For Each gr As GroupBase In group.Groups
            SetVisibleForGroupAndSubGroups(gr)
        Next
    End Sub

    ''' <summary>
    ''' Returns the text the user sees, so searches match the display: booleans become one of two
    ''' fixed words, and in the analytics query table the status and type codes become the
    ''' descriptions of the StatusRequest and TypeRequest values.
    ''' </summary>
    Private Function GetCellTextToSearch(ByVal cell As Cell) As String
        If TypeOf cell.Value Is Boolean Then
            Return CStr(IIf(CBool(cell.Value), "ДА", "НЕТ"))
        End If
        If TypeOf Me.DataSource Is AnalyticsQueryDS.AnalyticsQueryDataTable Then
            If cell.ParentColumn.FieldName = "status" Then
                Return CodeAndDescriptionAttribute.GetDescriptionByCode(cell.Value.ToString, GetType(GARTARO.Data.StatusRequest))
            ElseIf cell.ParentColumn.FieldName = "type" Then
                Return CodeAndDescriptionAttribute.GetDescriptionByCode(cell.Value.ToString, GetType(GARTARO.Data.TypeRequest))
            End If
        End If
        Return cell.GetTextToPaint()
    End Function

    ''' <summary>
    ''' Groups are reset and every data row shown, whatever filter came before.
    ''' </summary>
    Public Sub ClearSearchResult()
        For Each gr As Xceed.Grid.Group In Me.Grid.Groups
            SetVisibleForGroupAndSubGroups(gr)
        Next

        For Each row As DataRow In Me.Grid.DataRows
            row.Visible = True
        Next
    End Sub
#End Region
End Class
