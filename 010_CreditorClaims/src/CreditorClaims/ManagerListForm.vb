' Shows the full list of managers in a grid and lets the user search one column of it from the
' toolbar, highlighting matching rows. Form_Load builds everything in a fixed order: the state,
' then the grid columns, then the controller, then the toolbar and search box, then the data.
' Toolbar commands and the group-by combo go to the controller. The search and the grid's current
' row are reported back to the shared ManagerState. RefreshManagers reloads the list and reselects
' the manager whose id the state last recorded as saved.
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.Common.UI.Helpers
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.Common.USettings
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Common.CS.Collections
Imports GALRIRIX.GARTARO.Common.CS.Entity
Imports GALRIRIX.GARTARO.Analytics

Namespace CreditorClaims
Public Class ManagerListForm
    Implements IView

#Region "Variables"
    '---------------------------------------------------------------------------------------------
    Private m_SearchControl As SearchControl
    Private ComboBox_GroupBy As Xceed.SmartUI.Controls.ToolBar.ComboBoxTool
#End Region

    ''' <summary>
    ''' The setter casts to ManagerController, so assigning a controller of any other class throws
    ''' InvalidCastException; the getter returns the instance created in Form_Load.
    ''' </summary>
    Public Property Controller() As GALRIRIX.Common.UI.Base.IController Implements GALRIRIX.Common.UI.Base.IView.Controller
        Get
            Return m_Controller
        End Get
        Set(ByVal value As GALRIRIX.Common.UI.Base.IController)
            m_Controller = CType(value, ManagerController)
        End Set
    End Property

    ''' <summary>
    ''' Only a ManagerState can be stored here, because the setter casts to it the same way the
    ''' Controller setter does.
    ''' </summary>
    Public Property State() As GALRIRIX.Common.UI.Base.IState Implements GALRIRIX.Common.UI.Base.IView.State
        Get
            Return m_State
        End Get
        Set(ByVal value As GALRIRIX.Common.UI.Base.IState)
            m_State = CType(value, ManagerState)
        End Set
    End Property


#Region "Dispose"


    ''' <summary>
    ''' The flag is only stored here; the NewManager command it triggers runs at the end of
    ''' Form_Load, once the grid, controller and data exist.
    ''' </summary>
    Public Sub New(Optional ByVal startWithNewManager As Boolean = False)

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        m_startWithNewManager = startWithNewManager

        GoogleAnalytics.Instance.SendScreen(Me.Text)
    End Sub


#End Region

#Region " Code to add to the designer generated code "

#End Region


#Region "Controller"
    '-----------------------------

    Dim m_Controller As ManagerController
    Dim m_State As ManagerState

    '-----------------------------

#End Region


    ''' <summary>
    ''' This field is public so that SetupSearchComboBox can reach it through the controller's
    ''' ParentControl.
    ''' </summary>
    Public _managerGridSettings As GridSettings
    Dim m_Managers As ManagerDS

    Dim m_startWithNewManager As Boolean = False

#Region "Load"
    '-----------------------------------------------------------------------------------

    Private Sub Form_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The state is created first because grid_CurrentRowChanged, attached in SetUpGrid, writes
        ' to it as soon as loading moves the current row.
        m_State = New ManagerState(Me)
        ManagerList.StartLoading()
        ' SetUpGrid must precede SetUpToolBar, since the search box offers the visible columns of
        ' _managerGridSettings. The controller must also exist before the toolbar, which takes its
        ' actions from it.
        SetUpGrid()
        Me.m_Controller = New ManagerController(Me)
        SetUpToolBar()
        LoadData()
        ManagerList.EndLoading()

        ' This runs after EndLoading, so the new-manager command starts with a fully loaded list.
        If m_startWithNewManager Then
            Controller.DoCommand("NewManager")
        End If

    End Sub

    Private Sub LoadData()
        ' Every call replaces the whole dataset with a fresh GetAll result, so edits made since
        ' the last load are picked up by reloading everything.
        m_Managers = GALRIRIX.GARTARO.Data.BO.ManagerBO.GetAll(Nothing)

        ManagerList.DataLoad(_managerGridSettings, Me.m_Controller, m_Managers.Manager, True)
    End Sub


    Private Sub SetUpGrid()

        AddHandler Me.ManagerList.Grid.CurrentRowChanged, AddressOf Me.grid_CurrentRowChanged

        _managerGridSettings = New GridSettings("EnterpriseManagerList", "", "", True)

        GridHelper.MakeColumn(Me._managerGridSettings, "lastname", "Фамилия", 100, True, True)
        ' The list is sorted by last name, ascending, by default.
        Me._managerGridSettings.GetColumnSettings("lastname").SortIndex = 0
        Me._managerGridSettings.GetColumnSettings("lastname").SortDirection = Xceed.Grid.SortDirection.Ascending

        GridHelper.MakeColumn(Me._managerGridSettings, "firstname", "Имя", 100, True, True)
        GridHelper.MakeColumn(Me._managerGridSettings, "middlename", "Отчество", 100, True, True)
        GridHelper.MakeColumn(Me._managerGridSettings, "memberof", "СРО", 150, True, True)
        GridHelper.MakeColumn(Me._managerGridSettings, "full_address", "Адрес", 320, True, True)


    End Sub

    '-----------------------------------------------------------------------------------
#End Region

#Region "ToolBar"
    '-----------------------------------------------------------------------------------

    Private Sub SetUpToolBar()
        ToolBarHelper.SetUpToolBar(Me.toolbarMain, Me.m_Controller.ToolbarActions, Me, New IconList().GetType)
        'настраиваем Combobox
        SetupSearchComboBox()
    End Sub

    '-----------------------------------------------------------------------------
#End Region

#Region "Search combobox"

    Private Sub SetupSearchComboBox()
        m_SearchControl = New SearchControl

        m_SearchControl.SetWidth(250)

        Me.toolbarMain.Items.Add(m_SearchControl)

        ' Add puts the search control at the end of the toolbar, and this moves it three places
        ' back. For example, if it lands at index 7, it ends up at 4.
        m_SearchControl.SetIndex(m_SearchControl.Index - 3)

        AddHandler m_SearchControl.VirtualTextBox.TextChanged, AddressOf Me.textBox_TextChanged
        AddHandler m_SearchControl.SelectItemEvent, AddressOf Me.comboBox_SelectItemEvent


        ' Only visible columns become search choices. The title is what the user sees, and the
        ' column name is the key that Search later uses to read cells.
        Dim visible_cols As ArrayList = Me.m_Controller.ParentControl._managerGridSettings.GetVisibleColumns

        For Each setting As ColumnSettings In visible_cols

            m_SearchControl.AddItem(setting.Title, setting.Name)

        Next


        '-------------------------------------------------------------------------------

        ComboBox_GroupBy = CType(Me.toolbarMain.Items.Item("GroupBy"), Xceed.SmartUI.Controls.ToolBar.ComboBoxTool)
        ComboBox_GroupBy.Width = 220

        ComboBox_GroupBy.EnsureVisible()
        ' The handler is attached before the initial item is chosen below.
        AddHandler ComboBox_GroupBy.SelectedItemChanged, AddressOf Me.comboBox_GroupBy_SelectedItemChanged

        If ComboBox_GroupBy.Items.Count > 0 Then
            ComboBox_GroupBy.SelectedItem = ComboBox_GroupBy.Items.Item(1)
        End If

    End Sub


    Private Sub comboBox_GroupBy_SelectedItemChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Each group-by item carries an Action in its Tag, and only that action's Command string
        ' is passed to the controller.
        Dim action As GALRIRIX.Common.UI.Base.Action = CType(CType(sender, Xceed.SmartUI.Controls.ToolBar.ComboBoxTool).SelectedItem.Tag, GALRIRIX.Common.UI.Base.Action)

        Me.m_Controller.DoCommand(action.Command)

    End Sub

    Private Sub textBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Search()
    End Sub

    Private Sub comboBox_SelectItemEvent()
        Search()
    End Sub

    ''' <summary>
    ''' The old highlights are cleared first so that a new search never leaves earlier matches
    ''' coloured. If searching is off, the text is blank, or no column is chosen, the found count is
    ''' reset to 0 and nothing is selected.
    ''' </summary>
    Private Sub Search()
        UnHighLightAllRows()

        ' Both sides are upper-cased, so the match ignores case. For example, the input " tro "
        ' becomes "TRO", which matches a cell showing "Petrov" as "PETROV".
        Dim search_string As String = m_SearchControl.VirtualTextBox.Text.Trim.ToUpper
        If Not m_SearchControl.IsSearch OrElse search_string = String.Empty OrElse m_SearchControl.SelectItemIndex = -1 Then
            m_State.FoundRowsCount = 0
            Return
        End If
        Dim founded_rows As New ArrayList

        For Each gridRow As Xceed.Grid.DataRow In ManagerList.Grid.DataRows
            Dim gridCell As Xceed.Grid.Cell = gridRow.Cells(m_SearchControl.SelectItemName)

            Dim cell_text As String

            ' Boolean cells are matched as the words ДА or НЕТ rather than True or False.
            If TypeOf gridCell.Value Is Boolean Then

                If CBool(gridCell.Value) Then
                    cell_text = "ДА"
                Else
                    cell_text = "НЕТ"
                End If

            Else

                ' GetTextToPaint gives the text as displayed, so formatted values are matched as
                ' the user sees them.
                cell_text = gridCell.GetTextToPaint.ToUpper

            End If

            If cell_text.IndexOf(search_string) <> -1 Then
                gridRow.BackColor = System.Drawing.SystemColors.Highlight

                founded_rows.Add(gridRow)
            End If

        Next

        ' Every match stays highlighted, but SelectRows makes only one of them current.
        SelectRows(found_rows:=founded_rows)

        m_State.FoundRowsCount = founded_rows.Count

    End Sub

    Private Sub UnHighLightAllRows()
        For Each gridRow As Xceed.Grid.DataRow In ManagerList.Grid.DataRows
            gridRow.BackColor = System.Drawing.SystemColors.Window
        Next
    End Sub

#End Region

    Private Sub grid_CurrentRowChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' When the grid has no current row, the state is cleared rather than left pointing at a
        ' stale row.
        If ManagerList.Grid.CurrentRow Is Nothing Then
            m_State.CurrentRow = Nothing
        Else
            m_State.CurrentRow = CType(ManagerList.Grid.CurrentRow, Xceed.Grid.DataRow)
        End If
    End Sub

    ''' <summary>
    ''' An empty Guid means nothing has been recorded as saved, so only the reload happens.
    ''' </summary>
    Public Sub RefreshManagers()
        LoadData()

        'отмечаем только что записанный
        If m_State.LastSavedManagerId <> System.Guid.Empty Then
            SelectSpecifiedRow_ById(m_State.LastSavedManagerId)
        End If
    End Sub


#Region "Select Row method"
    ''' <summary>
    ''' Rows inside a collapsed group are skipped. The first match that is either ungrouped or in an
    ''' expanded group becomes the current row, is the only selected row, and is scrolled to the
    ''' top. If no match qualifies, the selection is left unchanged.
    ''' </summary>
    Private Sub SelectRows(ByVal found_rows As ArrayList)
        For Each gridRow As Xceed.Grid.DataRow In found_rows
            If gridRow.ParentGroup Is Nothing OrElse Not gridRow.ParentGroup.Collapsed Then

                ManagerList.Grid.CurrentRow = gridRow

                ManagerList.Grid.SelectedRows.Clear()
                ManagerList.Grid.SelectedRows.Add(ManagerList.Grid.CurrentRow)

                ManagerList.Grid.FirstVisibleRow = ManagerList.Grid.CurrentRow

                Return
            End If
        Next
    End Sub

    ''' <summary>
    ''' Unlike SelectRows, this ignores collapsed groups and does not scroll. It stops at the first
    ''' row whose id matches and changes nothing if the id is absent.
    ''' </summary>
    Private Sub SelectSpecifiedRow_ById(ByVal manager_id As System.Guid)

        For Each gridRow As Xceed.Grid.DataRow In ManagerList.Grid.DataRows


            ' The manager id comes from the table row that the grid row is bound to, so the grid's
            ' sort order does not matter.
            If CType(CType(gridRow.SourceObject, System.Data.DataRowView).Row, ManagerDS.ManagerRow).manager_id = manager_id Then
                ManagerList.Grid.CurrentRow = gridRow

                ManagerList.Grid.SelectedRows.Clear()
                ManagerList.Grid.SelectedRows.Add(gridRow)

                Return
            End If
        Next

    End Sub

#End Region


End Class
End Namespace
