' Shows every manager in a read-only grid inside a small form placed at the parent control's top
' edge, with a toolbar search box above the grid. The Load handler builds the column settings
' before the grid is bound and the search box is filled, because both read them. Whenever the
' grid's current row changes, it is copied into the shared ManagerEditState, and ManagerID is read
' back from that state. Typing in the search box highlights each row whose displayed text in the
' chosen column contains the typed text, and moves the current row to the first match.
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.Common.USettings
Imports GALRIRIX.GARTARO.Common.CS
Imports GALRIRIX.Common.UI.Helpers
Imports Xceed.SmartUI.Controls.ToolBar
Imports Xceed.Grid

Namespace CreditorClaims
Public Class ManagerLookupForm
    Implements IView

    ''' <summary>
    ''' m_controller and m_state are created in OnFormLoad, and the IView Controller and State
    ''' setters can replace them.
    ''' </summary>
    Private m_controller As ManagerEditController
    Private m_state As ManagerEditState
    Private m_parentControl As Control
    Private m_managers As GALRIRIX.GARTARO.Data.ManagerDS = Nothing
    Private gridSettings As GridSettings
    Private m_search As GALRIRIX.GARTARO.UIBase.SearchControl

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'Вызов требуется для конструктора форм Windows Forms.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
        GALRIRIX.GARTARO.Analytics.GoogleAnalytics.Instance().SendScreen(Me.Text)
    End Sub

    ''' <summary>
    ''' m_parentControl is read unguarded when the form loads, so a form built with the
    ''' parameterless constructor fails in OnFormLoad.
    ''' </summary>
    Public Sub New(ByVal parentControl As Control)
        Me.New()
        m_parentControl = parentControl
    End Sub

#End Region

    ''' <summary>
    ''' Reads through m_state, so it throws if read before the form has loaded.
    ''' </summary>
    Public ReadOnly Property ManagerID() As Guid
        Get
            Return m_state.ManagerID
        End Get
    End Property

    Private ReadOnly Property AppState() As GartaroState
        Get
            Return CType(GARTAROBaseController.Instance, MainMenuController).GARTAROState
        End Get
    End Property

#Region " События формы "
    Private Sub OnFormLoad(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' m_state must exist before LoadGrid, which attaches the CurrentRowChanged handler that
        ' writes to it.
        m_controller = New ManagerEditController(Me)
        m_state = New ManagerEditState(Me)
        m_managers = ManagerBO.GetAll(Nothing)
        Me.LoadGrid()

        ManagerSelectorGrid.DataLoad(gridSettings, Controller, m_managers.Manager, False)
        Me.InitSearch()
        ManagerSelectorGrid.RefreshView()

        ' AdjustFormSize calls m_search, so it must run after InitSearch has created it.
        Me.AdjustFormSize()
        Me.SelectCurrentManager()
        ' Aligns the form's top-left with the parent's top edge, 400 pixels left of its right
        ' edge: a parent 1000 wide gives parent point (600, 0), converted to screen coordinates.
        DesktopLocation = m_parentControl.PointToScreen(New Point(m_parentControl.Width - 400, 0))

    End Sub

#Region " Поиск "
    Private Sub InitSearch()
        m_search = New GALRIRIX.GARTARO.UIBase.SearchControl
        ManagerSelectorToolbar.Items.Add(m_search)

        For Each The_columnsettings As ColumnSettings In gridSettings.GetVisibleColumns()
            m_search.AddItem(The_columnsettings.Title, The_columnsettings.Name)
        Next

        ' The DirectCast relies on SearchControl being a TextBoxTool; the handler re-runs the
        ' search on every keystroke.
        AddHandler DirectCast(m_search, Xceed.SmartUI.Controls.ToolBar.TextBoxTool).VirtualTextBox.TextChanged, AddressOf OnSearchFieldTextChanged

    End Sub

    Private Sub LoadGrid()
        ManagerSelectorGrid.StartLoading()
        CreateGridSettings()
        SetupGrid()
        ManagerSelectorGrid.EndLoading()
    End Sub

    Private Sub AdjustFormSize()

        ' Sizes the client area at 18 pixels per data row: 10 managers give 180 plus the toolbar
        ' height plus 8.
        Dim The_rowscount As Integer = 18 * ManagerSelectorGrid.Grid.DataRows.Count
        Me.ClientSize = New Size(Me.ClientSize.Width, ManagerSelectorToolbar.Height + The_rowscount + 8)


        ' Narrows the second column by 15 pixels each call, so this method must run only once per
        ' form.
        ManagerSelectorGrid.Grid.Columns(1).Width = ManagerSelectorGrid.Grid.Columns(1).Width - 15

        m_search.SetWidth(ManagerSelectorToolbar.Width - 8)

    End Sub
    Private Sub SelectCurrentManager()
        For Each The_datarow As Xceed.Grid.DataRow In ManagerSelectorGrid.Grid.DataRows
            Dim The_managerid As Guid = CType(The_datarow.Cells("manager_id").Value, Guid)

            ' Compares against GartaroState.Manager_ID, not the AppState property, and stops at
            ' the first match; with no match, the selection stays as the grid left it.
            If The_managerid = GartaroState.Manager_ID Then
                ManagerSelectorGrid.Grid.SelectedRows.Clear()
                ManagerSelectorGrid.Grid.SelectedRows.Add(The_datarow)
                ManagerSelectorGrid.Grid.CurrentRow = The_datarow
                The_datarow.BringIntoView()
                Exit For
            End If
        Next
    End Sub

    Private Sub OnSearchFieldTextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Clears earlier highlights first, so emptying the box leaves no rows coloured.
        ResetRowColors()

        Dim the_matchingrows As System.Collections.ArrayList

        ' The blank check uses trimmed text, but the match below uses the text untrimmed, so
        ' spaces the user types take part in the match.
        If m_search.IsSearch AndAlso DirectCast(m_search, Xceed.SmartUI.Controls.ToolBar.TextBoxTool).VirtualTextBox.Text.Trim() <> String.Empty Then

            the_matchingrows = New System.Collections.ArrayList()

            For Each The_datarow As Xceed.Grid.DataRow In ManagerSelectorGrid.Grid.DataRows
                ' Case-insensitive substring match on the cell's displayed text in the chosen
                ' column: "иван" matches "Иванов".
                If The_datarow.Cells(m_search.SelectItemName).GetTextToPaint().ToUpper.IndexOf(DirectCast(m_search, Xceed.SmartUI.Controls.ToolBar.TextBoxTool).VirtualTextBox.Text.ToUpper()) <> -1 Then
                    The_datarow.BackColor = System.Drawing.SystemColors.Highlight
                    The_datarow.ForeColor = System.Drawing.SystemColors.ActiveCaptionText

                    the_matchingrows.Add(The_datarow)
                End If
            Next

            CommonSearchCallback(the_matchingrows)

        End If

    End Sub

    Private Sub ResetRowColors()
        For Each The_datarow As Xceed.Grid.DataRow In ManagerSelectorGrid.Grid.DataRows
            The_datarow.BackColor = System.Drawing.SystemColors.Window
            The_datarow.ForeColor = System.Drawing.SystemColors.ControlText
        Next
    End Sub

#End Region

    Private Sub CreateGridSettings()
        gridSettings = New GridSettings("Manager Selector", "", "", True)

        ' The arguments after the caption are width and two flags; manager_id has width 0 but must
        ' stay, because SelectCurrentManager reads that cell by name.
        GridHelper.MakeColumn(gridSettings, "lastname", "Фамилия", 150, False, True)
        GridHelper.MakeColumn(gridSettings, "firstname", "Имя", 100, False, True)
        GridHelper.MakeColumn(gridSettings, "middlename", "Отчество", 150, True, True)
        GridHelper.MakeColumn(gridSettings, "manager_id", "Индекс управляющего", 0, True, False)

        ' Rows start sorted by last name, so the first search match is the first alphabetically
        ' among the matches.
        gridSettings.GetColumnSettings("lastname").SortDirection = Xceed.Grid.SortDirection.Ascending
        gridSettings.GetColumnSettings("lastname").SortIndex = 0
    End Sub

    Private Sub SetupGrid()

        ManagerSelectorGrid.Grid.AllowCellNavigation = False
        ManagerSelectorGrid.Grid.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        ManagerSelectorGrid.Grid.GridLineBackColor = System.Drawing.Color.WhiteSmoke
        ManagerSelectorGrid.Grid.GridLineColor = System.Drawing.Color.WhiteSmoke
        ManagerSelectorGrid.Grid.ReadOnly = True
        ManagerSelectorGrid.Grid.RowSelectorPane.Visible = False
        ManagerSelectorGrid.Grid.RowSelectorPane.Width = 0
        ManagerSelectorGrid.Grid.SelectionMode = System.Windows.Forms.SelectionMode.One
        ManagerSelectorGrid.Grid.ShowTreeLines = False
        ManagerSelectorGrid.Grid.BorderStyle = System.Windows.Forms.BorderStyle.None

        ' Clearing the fixed header rows leaves no column header, so the height formula in
        ' AdjustFormSize counts only data rows.
        ManagerSelectorGrid.Grid.FixedHeaderRows.Clear()

        AddHandler ManagerSelectorGrid.Grid.CurrentRowChanged, AddressOf CurrentRowChanged
    End Sub

    ''' <summary>
    ''' Keeps m_state.CurrentRow in step with the grid, including Nothing when no row is current.
    ''' </summary>
    Private Sub CurrentRowChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If ManagerSelectorGrid.Grid.CurrentRow Is Nothing Then
            m_state.CurrentRow = Nothing
        Else
            m_state.CurrentRow = DirectCast(ManagerSelectorGrid.Grid.CurrentRow, Xceed.Grid.DataRow)
        End If
    End Sub

    ''' <summary>
    ''' With no matches, nothing changes; otherwise the first match becomes current, the only
    ''' selected row and the top visible row.
    ''' </summary>
    Private Sub CommonSearchCallback(ByVal results As System.Collections.ArrayList)
        If results.Count <> 0 Then
            ManagerSelectorGrid.Grid.CurrentRow = DirectCast(results(0), Xceed.Grid.DataRow)
            ManagerSelectorGrid.Grid.SelectedRows.Clear()
            ManagerSelectorGrid.Grid.SelectedRows.Add(ManagerSelectorGrid.Grid.CurrentRow)
            ManagerSelectorGrid.Grid.FirstVisibleRow = ManagerSelectorGrid.Grid.CurrentRow
        End If
    End Sub
#End Region

#Region " Интерфейс IView "
    Public Property Controller() As GALRIRIX.Common.UI.Base.IController Implements GALRIRIX.Common.UI.Base.IView.Controller
        Get
            Return m_controller
        End Get
        Set(ByVal value As GALRIRIX.Common.UI.Base.IController)
            ' CType throws if the assigned controller is not a ManagerEditController.
            m_controller = CType(value, ManagerEditController)
        End Set
    End Property

    Public Property State() As GALRIRIX.Common.UI.Base.IState Implements GALRIRIX.Common.UI.Base.IView.State
        Get
            Return m_state
        End Get
        Set(ByVal value As GALRIRIX.Common.UI.Base.IState)
            ' The same cast rule applies: any other IState type throws here.
            m_state = CType(value, ManagerEditState)
        End Set
    End Property
#End Region

End Class
End Namespace
