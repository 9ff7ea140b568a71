' Shows a popup lookup that lists enterprise users in a grid, placed beside the control that
' opened it, with the current user preselected. A toolbar search box highlights rows whose full
' name contains the typed text and scrolls the first match into view. Load fixes the call order.
' Controller and state are created first, because the toolbar setup reads the controller's actions
' and the row preselection reads the state's current user. Grid settings are built before the user
' table is bound, and the size and position are set last. Each change of the grid's current row is
' copied into the shared state object.
Option Strict Off
Option Explicit On

Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO.UserBO
Imports GALRIRIX.Common.UI.Base
Imports GALRIRIX.Common.USettings
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO
Imports System.Windows.Forms.Control
Imports GALRIRIX.Common.UI
Imports GALRIRIX.Common.UI.Helpers
Imports GALRIRIX.Common.Controls
Imports GALRIRIX.Common
Imports Xceed.SmartUI.Controls.ToolBar
Imports Xceed.Grid
Imports Xceed.Utils.Collections

Public Class FormUserLookup
    Implements IView

    Private _controller As UserLookupController = Nothing
    Private _state As UserLookupState = Nothing
    Private _caller As Control
    Private _ds As UserDS = Nothing
    Private _gridSettings As GridSettings
    Private _searchbox As TextBoxTool
    ''' <summary>
    ''' Reads the state's CurrentUser rather than the grid row. Before Load has run, State is
    ''' Nothing, so reading this property fails.
    ''' </summary>
    Public ReadOnly Property UserId() As Guid
        Get
            Return CType(Me.State, UserLookupState).CurrentUser.user_id
        End Get
    End Property
    Private Sub UserLookup_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Controller = New UserLookupController(Me)
        Me.State = New UserLookupState(Me)

        _ds = GetEnterpriseUsers()

        ConfigureToolbar()
        FillGrid()
        ' Binding needs _gridSettings, which FillGrid has just built, so the two calls can't be
        ' swapped.
        UserSelectorGrid.DataLoad(_gridSettings, Me.Controller, _ds.User, False)

        UserSelectorGrid.RefreshView()

        AdjustWidth()
        AdjustPosition()
        ' Places the form's left edge 400 px to the left of the caller's right edge, level with
        ' the caller's top. For example, a caller 120 px wide gives the point (-280, 0) relative
        ' to the caller. Only the constructor that takes a control sets _caller, so the
        ' parameterless one leaves it Nothing and this line fails.
        Me.DesktopLocation = _caller.PointToScreen(New Point(_caller.Width - 400, 0))

#If DEBUG Then
        Me.Text = "Выбор пользователя [CurrentUser: " + CType(Me.State, UserLookupState).CurrentUser.login + "]"
#End If


    End Sub
    Public Sub New()
        ' Этот вызов является обязательным для конструктора.
        InitializeComponent()
    End Sub
    Public Sub New(ByVal callcontrol As Control)
        Me.New()
        _caller = callcontrol
    End Sub

    Private Sub ConfigureToolbar()
        ToolBarHelper.SetUpToolBar(UserSelectorToolbar, _controller.ToolbarActions, Me, GetType(IconList))
        ' Assumes the controller's toolbar actions create an item keyed "Search". The box is then
        ' stretched to the toolbar width minus 4 px.
        _searchbox = CType(UserSelectorToolbar.Items("Search"), TextBoxTool)
        _searchbox.Width = Me.UserSelectorToolbar.Width - 4
        ' Search runs on every keystroke, not on Enter.
        AddHandler _searchbox.VirtualTextBox.TextChanged, AddressOf Search
    End Sub

    Private Sub FillGrid()
        Me.UserSelectorGrid.StartLoading()

        SetUpGridSettings()
        SetUpGrid()

        Me.UserSelectorGrid.EndLoading()
    End Sub

    Private Sub AdjustWidth()
        ' Sizes the window height to fit all rows with no scrolling: 18 px per row, plus the
        ' toolbar, plus 8 px. For example, 10 users give 180 px plus the toolbar height plus 8.
        Dim newheight As Integer = 18 * Me.UserSelectorGrid.Grid.DataRows.Count
        Me.ClientSize = New Size(Me.ClientSize.Width, Me.UserSelectorToolbar.Height + newheight + 8)

        ' Takes 15 px off the second column's width.
        Me.UserSelectorGrid.Grid.Columns(1).Width = Me.UserSelectorGrid.Grid.Columns(1).Width - 15
    End Sub

    ''' <summary>
    ''' Selects, makes current and scrolls to the first row whose user_id matches the state's
    ''' current user. If no row matches, the grid is left as it was.
    ''' </summary>
    Private Sub AdjustPosition()
        Dim userrow As DataRow
        For Each userrow In Me.UserSelectorGrid.Grid.DataRows
            If CType(userrow.Cells("user_id").Value, Guid) = CType(Me.State, UserLookupState).CurrentUser.user_id Then
                Me.UserSelectorGrid.Grid.SelectedRows.Clear()
                Me.UserSelectorGrid.Grid.SelectedRows.Add(userrow)
                Me.UserSelectorGrid.Grid.CurrentRow = userrow
                userrow.BringIntoView()
                Exit For
            End If
        Next
    End Sub

    Private Sub Search(ByVal sender As Object, ByVal e As EventArgs)
        ' Colours are reset before the empty-text check, so clearing the box also removes old
        ' highlights.
        UnDecorate()
        If _searchbox.VirtualTextBox.Text.Trim = String.Empty Then
            Exit Sub
        End If
        Dim FoundRows As New ArrayList
        For Each r As DataRow In Me.UserSelectorGrid.Grid.DataRows
            Dim curCell As Cell = CType(CType(r, CellRow).Cells("fullname"), Cell)
            Dim CurCellText As String = CStr(curCell.GetTextToPaint).ToUpper
            ' Matching is a case-insensitive substring test on the displayed full name, so "ab"
            ' matches "Xabc". Only the empty check trims the text. The search text itself is used
            ' untrimmed, so a trailing space changes the matches.
            If CurCellText.IndexOf(_searchbox.VirtualTextBox.Text.ToUpper) <> -1 Then
                r.BackColor = SystemColors.Highlight
                r.ForeColor = SystemColors.ActiveCaptionText
                FoundRows.Add(r)
            End If
        Next
        DoPostSearchAction(FoundRows)
    End Sub
    Private Sub UnDecorate()
        Dim r As DataRow
        For Each r In Me.UserSelectorGrid.Grid.DataRows
            r.BackColor = SystemColors.Window
            r.ForeColor = SystemColors.ControlText
        Next
    End Sub

#Region "Grid Configuration"

    Private Sub SetUpGridSettings()
        ' Login is the only sort column, in ascending order. The user_id column has a width of 0,
        ' but it stays in the grid so AdjustPosition can read it.
        _gridSettings = New GridSettings("EnterpriseUserList", "", "", True)

        GridHelper.MakeColumn(_gridSettings, "login", "Логин", 100, True, True)
        _gridSettings.GetColumnSettings("login").SortIndex = 0
        _gridSettings.GetColumnSettings("login").SortDirection = SortDirection.Ascending

        GridHelper.MakeColumn(_gridSettings, "fullname", "Имя пользователя", 300, True, True)
        GridHelper.MakeColumn(_gridSettings, "user_id", "Индекс пользователя", 0, True, False)
    End Sub


    Private Sub SetUpGrid()
        With Me.UserSelectorGrid.Grid
            .AllowCellNavigation = False
            .Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
            .GridLineBackColor = System.Drawing.Color.WhiteSmoke
            .GridLineColor = System.Drawing.Color.WhiteSmoke

            .ReadOnly = True
            .RowSelectorPane.Visible = False
            .RowSelectorPane.Width = 0
            .SelectionMode = System.Windows.Forms.SelectionMode.One
            .ShowTreeLines = False

            .BorderStyle = BorderStyle.None

            ' Suppress headers
            .FixedHeaderRows.Clear()
        End With
        ' FillGrid runs once per Load, so this handler is attached only once.
        AddHandler Me.UserSelectorGrid.Grid.CurrentRowChanged, AddressOf UserSelectorGrid_CurrentRowChanged
    End Sub

    ' add current row info to state
    Private Sub UserSelectorGrid_CurrentRowChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The cast assumes the grid's current row is always a data row.
        If UserSelectorGrid.Grid.CurrentRow Is Nothing Then
            _state.CurrentRow = Nothing
        Else
            _state.CurrentRow = CType(UserSelectorGrid.Grid.CurrentRow, DataRow)
        End If
    End Sub

#End Region

    ''' <summary>
    ''' The first match becomes the only selected row and is scrolled to the top. With no match, the
    ''' previous selection stays.
    ''' </summary>
    Private Sub DoPostSearchAction(ByVal foundrows As ArrayList)
        If foundrows.Count = 0 Then Exit Sub
        Me.UserSelectorGrid.Grid.CurrentRow = CType(foundrows(0), DataRow)
        Me.UserSelectorGrid.Grid.SelectedRows.Clear()
        Me.UserSelectorGrid.Grid.SelectedRows.Add(Me.UserSelectorGrid.Grid.CurrentRow)
        Me.UserSelectorGrid.Grid.FirstVisibleRow = Me.UserSelectorGrid.Grid.CurrentRow
    End Sub

#Region "Controller and State"

    Public Property Controller() As IController Implements IView.Controller
        Get
            Return _controller
        End Get
        Set(ByVal Value As IController)
            ' Nothing is accepted. Any other object that isn't a UserLookupController throws an
            ' InvalidCastException.
            _controller = CType(Value, UserLookupController)
        End Set
    End Property

    Public Property State() As IState Implements IView.State
        Get
            Return _state
        End Get
        Set(ByVal Value As IState)
            ' The same cast rule applies: the value must be a UserLookupState or Nothing.
            _state = CType(Value, UserLookupState)
        End Set
    End Property

#End Region

End Class
