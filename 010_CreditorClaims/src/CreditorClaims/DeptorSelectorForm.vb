' A pop-up list for choosing a debtor. On load it takes the manager's debtor dataset from the
' application state and builds a toolbar with a search box. It also builds a grid with a name
' column sorted ascending and two zero-width id columns, sizes itself to at most seven rows, and
' selects the row of the application's current debtor. Typing in the search box highlights rows
' whose shown name contains the text and makes the first match current. The grid's current row is
' mirrored into the selector state, and OK records the chosen name, runs the controller's "BEnter"
' command and closes.
Option Strict On
Option Explicit On

Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.Common.UI.Helpers
Imports GALRIRIX.Common.USettings
Imports Xceed.Grid
Imports Xceed.SmartUI
Imports Xceed.SmartUI.Controls.ToolBar
Imports GALRIRIX.GARTARO.Data

Namespace CreditorClaims
Public Class DeptorSelectorForm
	Implements IView

    Sub New()
        MyBase.New()
        InitializeComponent()
        GALRIRIX.GARTARO.Analytics.GoogleAnalytics.Instance.SendScreen(Me.Text)
    End Sub
    ''' <summary>
    ''' The stored control is used in Load to place the form at 44 pixels right of the control's
    ''' top-left corner, in screen coordinates.
    ''' </summary>
    Public Sub New(ByVal ownerControl As Control)
        MyClass.New()
        _ownerControl = ownerControl
    End Sub

    Public Property Controller() As IController Implements IView.Controller
        Get
            Return _controller
        End Get
        Set(ByVal Value As IController)
            ' CType throws InvalidCastException if the value is not a SelectorController.
            _controller = CType(Value, SelectorController)
        End Set
    End Property

    Public Property State() As IState Implements IView.State
        Get
            Return _state
        End Get
        Set(ByVal Value As IState)
            ' CType throws InvalidCastException if the value is not a SelectorState.
            _state = CType(Value, SelectorState)
        End Set
    End Property

    ''' <summary>
    ''' Reads through _state, which Load creates, so this is only usable after the form has loaded.
    ''' </summary>
    Public ReadOnly Property DebtorID() As Guid
        Get
            Return _state.DebtorID
        End Get
    End Property

    Public ReadOnly Property ProcedureID() As Guid
        Get
            Return _state.ProcedureID
        End Get
    End Property

	Private ReadOnly Property ApplicationState() As GartaroState
		Get
			Return CType(GARTAROBaseController.Instance, MainMenuController).GARTAROState
		End Get
	End Property

    Private _controller As SelectorController
    Private _state As SelectorState
	Private _ownerControl As Control
	''' <summary>
	''' Set only by OnOkClick to the chosen row's displayed name; stays empty if the form is
	''' cancelled or closed without a current row.
	''' </summary>
	Public _selectedName As String = ""

	Private _deptors As DeptorDS = Nothing
	Private _gridSettings As GridSettings
	Private _searchTextBox As TextBoxTool

	Private Sub DeptorSelectorForm_Load(ByVal sender As Object, ByVal e As EventArgs) _
		Handles MyBase.Load

		' Controller and state must exist before SetUpToolBars, which reads the controller's
		' ToolbarActions, and before DataLoad, which is passed the controller.
		_controller = New SelectorController(Me)
		_state = New SelectorState(Me)
		GetDeptors()
		SetUpToolBars()
		SetUpGridSettings()
		' Needs _deptors from GetDeptors and _gridSettings from SetUpGridSettings, so those calls
		' must come first.
		Me.DeptorSelectorGrid.DataLoad(_gridSettings, Me.Controller, _deptors.Deptor, False)
		' Sizing counts the grid's data rows, so it must follow DataLoad.
		SetupForm()
		Me.DeptorSelectorGrid.RefreshView()
		GoToCurrent()
		Me.DesktopLocation = Me._ownerControl.PointToScreen(New Point(44, 0))
	End Sub

	Private Sub GoToCurrent()
		' A linear scan that stops at the first row whose hidden deptor_id equals the
		' application's DebtorID; if no row matches, the selection is left as it was.
		For Each row As DataRow In Me.DeptorSelectorGrid.Grid.DataRows
			If CType(CType(row, CellRow).Cells("deptor_id").Value, Guid) = Me.ApplicationState.DebtorID Then
				Me.DeptorSelectorGrid.Grid.SelectedRows.Clear()
				Me.DeptorSelectorGrid.Grid.SelectedRows.Add(row)
				Me.DeptorSelectorGrid.Grid.CurrentRow = row
				row.BringIntoView()
				Exit Sub
			End If
		Next
	End Sub

	Private Sub GetDeptors()
		_deptors = Me.ApplicationState.ManagerDeptors
	End Sub

	Private Sub SetupForm()
		' Height is one 18-pixel row more than the shown rows, capped at seven. For example, 3
		' rows give 18*4=72, and 20 rows are capped to 7, giving 144. The client height is then
		' toolbar height plus that, less 2.
		Dim visibleRows As Int32 = Me.DeptorSelectorGrid.Grid.DataRows.Count
		If visibleRows > 7 Then visibleRows = 7
		Dim gridHeight As Int32 = 18 * (visibleRows + 1)
		Me.ClientSize = New Size(ClientSize.Width, DeptorSelectorToolbar.Height + gridHeight - 2)
		' With more than 30 rows, the first column is narrowed by 17 pixels.
		If Me.DeptorSelectorGrid.Grid.DataRows.Count > 30 Then
			Me.DeptorSelectorGrid.Grid.Columns(0).Width -= 17
		End If
	End Sub

	Private Sub SetUpGridColumns()
		_gridSettings = New GridSettings("Deptor Selector", "", "", True)
		GridHelper.MakeColumn(_gridSettings, "name", "Предприятие", 375, True, True)
		GridHelper.MakeColumn(_gridSettings, "procedure_id", "Индекс процедуры", 0, True, False)
		GridHelper.MakeColumn(_gridSettings, "deptor_id", "Индекс должника", 0, True, False)
		' The name column is the primary sort key, so rows appear alphabetically regardless of
		' dataset order.
		_gridSettings.GetColumnSettings("name").SortDirection = Xceed.Grid.SortDirection.Ascending
		_gridSettings.GetColumnSettings("name").SortIndex = 0
	End Sub

    Private Sub TextBoxChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Colours are reset first, so earlier matches lose their highlight even when the new text
        ' is empty or whitespace.
        Me.ClearSearch()
        If _searchTextBox.VirtualTextBox.Text.Trim <> String.Empty Then
            Dim foundRows As ArrayList = New ArrayList
            For Each row As DataRow In Me.DeptorSelectorGrid.Grid.DataRows
                ' Matches against the text as painted, both sides upper-cased, so "ооо" finds "ООО
                ' Ромашка". The search text itself is not trimmed, so leading or trailing spaces
                ' take part in matching.
                If CType(row, CellRow).Cells("name").GetTextToPaint.ToUpper.IndexOf(_searchTextBox.VirtualTextBox.Text.ToUpper) <> -1 Then
                    row.BackColor = SystemColors.HotTrack
                    row.ForeColor = SystemColors.ActiveCaptionText
                    foundRows.Add(row)
                End If
            Next
            Me.RefreshSearch(foundRows)
        End If
    End Sub

    Private Sub RefreshSearch(ByVal results As ArrayList)
        If results.Count <> 0 Then
            ' The first match in grid order becomes current and selected, and is scrolled to the
            ' top of the view.
            Me.DeptorSelectorGrid.Grid.CurrentRow = CType(results(0), DataRow)
            Me.DeptorSelectorGrid.Grid.SelectedRows.Clear()
            Me.DeptorSelectorGrid.Grid.SelectedRows.Add(Me.DeptorSelectorGrid.Grid.CurrentRow)
            Me.DeptorSelectorGrid.Grid.FirstVisibleRow = Me.DeptorSelectorGrid.Grid.CurrentRow
        End If
    End Sub

    Private Sub ClearSearch()
        For Each row As DataRow In Me.DeptorSelectorGrid.Grid.DataRows
            row.BackColor = SystemColors.Window
            row.ForeColor = SystemColors.ControlText
        Next
    End Sub

    ''' <summary>
    ''' Keeps the state's CurrentRow on the grid's current row, or Nothing when there is none.
    ''' </summary>
    Private Sub CurrentRowChanged(ByVal sender As Object, ByVal e As EventArgs)
        If (Me.DeptorSelectorGrid.Grid.CurrentRow Is Nothing) Then
            _state.CurrentRow = Nothing
        Else
            _state.CurrentRow = CType(Me.DeptorSelectorGrid.Grid.CurrentRow, DataRow)
        End If
    End Sub

    Private Sub SetUpGrid()
        Me.DeptorSelectorGrid.Grid.AllowCellNavigation = False
        Me.DeptorSelectorGrid.Grid.Font = New Font("Tahoma", CSng(9.75), FontStyle.Regular, GraphicsUnit.Point, CType(204, Byte))
        Me.DeptorSelectorGrid.Grid.GridLineBackColor = System.Drawing.Color.WhiteSmoke
        Me.DeptorSelectorGrid.Grid.GridLineColor = System.Drawing.Color.WhiteSmoke
        Me.DeptorSelectorGrid.Grid.ReadOnly = True
        Me.DeptorSelectorGrid.Grid.RowSelectorPane.Visible = False
        Me.DeptorSelectorGrid.Grid.RowSelectorPane.Width = 0
        Me.DeptorSelectorGrid.Grid.SelectionMode = System.Windows.Forms.SelectionMode.One
        Me.DeptorSelectorGrid.Grid.ShowTreeLines = False
        Me.DeptorSelectorGrid.Grid.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DeptorSelectorGrid.Grid.FixedHeaderRows.Clear()
        ' After this, every change of current row is copied into _state by CurrentRowChanged.
        AddHandler Me.DeptorSelectorGrid.Grid.CurrentRowChanged, AddressOf CurrentRowChanged
    End Sub

    Private Sub SetUpGridSettings()
        Me.DeptorSelectorGrid.StartLoading()
        Me.SetUpGridColumns()
        Me.SetUpGrid()
        Me.DeptorSelectorGrid.EndLoading()
    End Sub

    Private Sub SetUpToolBars()
        ToolBarHelper.SetUpToolBar(Me.DeptorSelectorToolbar, Me._controller.ToolbarActions, Me, New GALRIRIX.GARTARO.UIBase.IconList().GetType())
        ' The "Search" item created from the controller's toolbar actions must be a TextBoxTool,
        ' or CType throws.
        _searchTextBox = CType(Me.DeptorSelectorToolbar.Items.Item("Search"), TextBoxTool)
        _searchTextBox.Width = Me.DeptorSelectorToolbar.Width - 4
        AddHandler _searchTextBox.VirtualTextBox.TextChanged, New EventHandler(AddressOf Me.TextBoxChanged)
    End Sub

    Private Sub CancelClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Public Sub OnOkClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        Dim currentRow As DataRow = CType(Me.DeptorSelectorGrid.Grid.CurrentRow, DataRow)
        ' With no current row nothing happens and the form stays open.
        If currentRow Is Nothing Then Exit Sub
        Me._selectedName = CType(currentRow, CellRow).Cells("name").GetTextToPaint
        ' _selectedName is already set when the command runs.
        Me._controller.DoCommand("BEnter")
        Me.Close()
    End Sub

End Class

''' <summary>
''' Adds nothing to AdapterDataView and only passes the view to its constructor.
''' </summary>
Public Class ArbitrMenuView
	Inherits AdapterDataView
	Public Sub New(ByVal view As IView)
        MyBase.New(view)
    End Sub
End Class

End Namespace
