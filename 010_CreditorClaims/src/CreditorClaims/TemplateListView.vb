' A user control with a toolbar and a grid that lists document templates for an action or
' procedure ID in one of several modes. LoadDocuments builds the toolbar for the mode, seeds the
' state's filter and grouping, and configures the grid. It then calls RefreshDocuments, which
' fetches data in FillGroupByList, loads the grid, bolds custom documents, applies grouping and
' reruns the search. Selecting a grid row stores that row in the state, and GetSelected* and
' RaiseDocumentSelect read it from there. The controller triggers refreshes from toolbar commands.
Imports GALRIRIX.GARTARO.Common.Util
Imports GALRIRIX.GARTARO.Common.CS
Imports GALRIRIX.Common.USettings
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Data.DBCommon
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.Common.UI.Base
Imports GALRIRIX.Common.UI.Helpers

Namespace CreditorClaims
Partial Public Class TemplateListView
    Inherits Windows.Forms.UserControl
    Implements IView

    ''' <summary>
    ''' DocumentOpen and DocumentAdd take 0 and 1 implicitly, and the explicit values start at 3, so
    ''' no member has the value 2.
    ''' </summary>
    Public Enum DocumentListMode
        DocumentOpen
        DocumentAdd
        DocumentAssembly = 3
        DocumentAssemblyBuilder = 4
        DocumentOpenBuilder = 5
    End Enum

    ''' <summary>
    ''' Raised by RaiseDocumentSelect with the action and document IDs of the template stored in the
    ''' state.
    ''' </summary>
    Public Delegate Sub DocumentSelectHandler(ByVal actionID As Guid, ByVal documentID As Guid)

    ''' <summary>
    ''' Receives the filter's display name from ProcedureFilters on each refresh that takes the
    ''' filter-based data path.
    ''' </summary>
    Public Delegate Sub FilterChangeHandler(ByVal name As String)

    Public Event DocumentSelectEvent As DocumentSelectHandler

    Public Event FilterChange As FilterChangeHandler

    Private m_Controller As TemplateListController = Nothing
    Private m_State As TemplateListState = Nothing

    Public TemplateGridSettings As GridSettings
    Private mType As DocumentListMode
    ''' <summary>
    ''' While this is Guid.Empty, FillGroupByList uses the filter-based data path whatever the mode.
    ''' </summary>
    Private mID As Guid = Guid.Empty
    Private m_Data As DocumentGroupValuesDS
    Private mFormSettings As FormSettings = Nothing
    Private m_SearchControl As SearchControl
    Private PlaceHolderTool As Xceed.SmartUI.Controls.ToolBar.LabelTool
    Private GroupByBox As Xceed.SmartUI.Controls.ToolBar.ComboBoxTool

    ''' <summary>
    ''' Cleared only once the first paint finds the search box unselected and selects it; until
    ''' then, every paint retries.
    ''' </summary>
    Private isFirst As Boolean = True

#Region " Constructors "
    ''' <summary>
    ''' The controller and state are created after InitializeComponent and are bound to this
    ''' instance. The list stays empty until LoadDocuments is called, which the second constructor
    ''' does.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        InitializeComponent()

        m_Controller = New TemplateListController(Me)
        m_State = New TemplateListState(Me)

        Dim ga As GALRIRIX.GARTARO.Analytics.GoogleAnalytics = GALRIRIX.GARTARO.Analytics.GoogleAnalytics.Instance()
        ga.SendScreen(Me.Text)
    End Sub

    Public Sub New(ByVal actionID As Guid, Optional ByVal type As DocumentListMode = DocumentListMode.DocumentAdd)
        Me.New()
        Me.LoadDocuments(actionID, type)
    End Sub
#End Region

    Public Property Controller() As IController Implements IView.Controller
        Get
            Return m_Controller
        End Get
        Set(ByVal Value As IController)
            ' A value that is not a TemplateListController fails the CType cast with an
            ' InvalidCastException; the State setter behaves the same way.
            m_Controller = CType(Value, TemplateListController)
        End Set
    End Property

    Public Property State() As IState Implements IView.State
        Get
            Return m_State
        End Get
        Set(ByVal Value As IState)
            m_State = CType(Value, TemplateListState)
        End Set
    End Property

    ''' <summary>
    ''' Must run after mType is set. Open modes group by action; all others group by section, then
    ''' category. Rows are always sorted by action name ascending first. ApplyGroupBy later replaces
    ''' these groups to match the state's GroupBy.
    ''' </summary>
    Private Sub SetDefaultGridGroupBy()
        TemplateGridSettings = New GridSettings("Template list", "", "", True)
        GridHelper.MakeColumn(TemplateGridSettings, "documentname", "Наименование", 600, True)
        GridHelper.MakeColumn(TemplateGridSettings, "actionname", "Мероприятие", 0, True, False)
        GridHelper.MakeColumn(TemplateGridSettings, "groupname", "Категория", 0, True, False)
        GridHelper.MakeColumn(TemplateGridSettings, "procname", "Раздел", 0, True, False)
        If (mType = DocumentListMode.DocumentOpen) OrElse (mType = DocumentListMode.DocumentOpenBuilder) Then
            GridHelper.AddGroupGridInfo(TemplateGridSettings, "actionname")
        Else
            GridHelper.AddGroupGridInfo(TemplateGridSettings, "procname")
            GridHelper.AddGroupGridInfo(TemplateGridSettings, "groupname")
        End If
        TemplateGridSettings.GetColumnSettings("actionname").SortDirection = Xceed.Grid.SortDirection.Ascending
        TemplateGridSettings.GetColumnSettings("actionname").SortIndex = 0
    End Sub

    ''' <summary>
    ''' When ParentForm is already set, its font is copied onto the toolbar.
    ''' </summary>
    Public Sub LoadDocuments(ByVal actionID As Guid, Optional ByVal type As DocumentListMode = DocumentListMode.DocumentAdd)
        If Me.ParentForm IsNot Nothing Then
            Me.TemplateListToolBar.Font = Me.ParentForm.Font
        End If
        If type = DocumentListMode.DocumentAdd Then
            ToolBarHelper.SetUpToolBar(Me.TemplateListToolBar, m_Controller.AddActions, Me, New GALRIRIX.GARTARO.UIBase.IconList().GetType())
        Else
            ToolBarHelper.SetUpToolBar(Me.TemplateListToolBar, m_Controller.OpenActions, Me, New GALRIRIX.GARTARO.UIBase.IconList().GetType())
        End If
        ' The placeholder label goes before the search control, so SetPlaceHolderToolWidth can
        ' widen it to push the search box to the right.
        PlaceHolderTool = New Xceed.SmartUI.Controls.ToolBar.LabelTool
        m_SearchControl = New SearchControl
        Me.TemplateListToolBar.Items.Add(PlaceHolderTool)
        Me.TemplateListToolBar.Items.Add(m_SearchControl)

        ' The combo box comes from GroupByMenuAction, which both action arrays contain, so the
        ' "GroupBy" key resolves in every mode.
        GroupByBox = CType(Me.TemplateListToolBar.Items("GroupBy"), Xceed.SmartUI.Controls.ToolBar.ComboBoxTool)
        GroupByBox.Width = 300
        m_SearchControl.AddItem("Наименование", "documentname")
        ' Typing and choosing a different search field both rerun the search against the grid.
        AddHandler CType(m_SearchControl, Xceed.SmartUI.Controls.ToolBar.TextBoxTool).VirtualTextBox.TextChanged, AddressOf SearchControl_NameChanged
        AddHandler m_SearchControl.SelectItemEvent, AddressOf SelectItemEvent
        AddHandler TemplateListToolBar.Resize, AddressOf ToolBar_Resize
        SetPlaceHolderToolWidth()

        ' StartLoading and EndLoading bracket the whole setup and first data load.
        Me.gridDocuments.StartLoading()

        ' mType must be set before SetDefaultGridGroupBy and FillGroupByList, which branch on it.
        ' Setting Filter below also raises the toolbar notification.
        mID = actionID
        mType = type
        m_State.Mode = mType
        Select Case mType
            Case DocumentListMode.DocumentAdd
                m_State.Filter = "UnlinkedDocumentFilter"
                m_State.GroupBy = "GroupByCategory"
            Case DocumentListMode.DocumentOpen, DocumentListMode.DocumentAssembly, DocumentListMode.DocumentOpenBuilder
                m_State.Filter = "AllFilter"
                m_State.GroupBy = "GroupByAction"
            Case DocumentListMode.DocumentAssemblyBuilder
                m_State.Filter = "AssemblyBuilderFilter"
                m_State.GroupBy = "GroupByAction"
        End Select

        LoadFilters()
        SetDefaultGridGroupBy()
        LoadGrid()
        ' The handler is attached only after the grid is configured; from then on, the state's
        ' Template follows the current row.
        AddHandler gridDocuments.Grid.CurrentRowChanged, AddressOf grid_CurrentRowChanged

        RefreshDocuments()
        Me.gridDocuments.EndLoading()
    End Sub

    Private Sub TemplateListToolBar_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles TemplateListToolBar.Paint
        If isFirst Then
            If Not m_SearchControl.Selected Then
                m_SearchControl.Select()
                isFirst = False
            End If
        End If
    End Sub

    Private Sub ToolBar_Resize(ByVal sender As Object, ByVal e As EventArgs)
        SetPlaceHolderToolWidth()
    End Sub
    Private Sub SetPlaceHolderToolWidth()
        ' Acts only when the search control, its menu and the placeholder are all on the toolbar
        ' past index 0. Both widths are reset first so the layout is measured compactly. Example:
        ' toolbar width 508 gives 500 spaces; if the previous visible item ends at 200, 300
        ' remain. The search box gets 240, and if it measures 240, the placeholder gets 60. If the
        ' menu starts left of that item's right edge, the search box takes all 500.
        If TemplateListToolBar.Items.IndexOf(m_SearchControl) > 0 AndAlso TemplateListToolBar.Items.IndexOf(m_SearchControl.menu) > 0 AndAlso TemplateListToolBar.Items.IndexOf(PlaceHolderTool) > 0 Then
            PlaceHolderTool.Width = 0
            m_SearchControl.SetWidth(m_SearchControl.MinWidth)
            Dim tool As Xceed.SmartUI.SmartItem = TemplateListToolBar.Items.GetPreviousItem(PlaceHolderTool, Xceed.SmartUI.SmartItemState.Visible)
            Dim spaces As Integer = TemplateListToolBar.Width - 8
            If m_SearchControl.menu.Bounds.Left < tool.Bounds.Right Then
                m_SearchControl.SetWidth(spaces)
            Else
                spaces = spaces - tool.Bounds.Right
                m_SearchControl.SetWidth(CInt(spaces * 0.8))
                If spaces - m_SearchControl.CalculateWidth > 0 Then
                    PlaceHolderTool.Width = spaces - m_SearchControl.CalculateWidth
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The grid is read-only and allows one selected row with no row selector.
    ''' </summary>
    Private Sub LoadGrid()
        gridDocuments.Grid.AllowCellNavigation = False
        gridDocuments.Grid.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        gridDocuments.Grid.GridLineBackColor = System.Drawing.Color.WhiteSmoke
        gridDocuments.Grid.GridLineColor = System.Drawing.Color.WhiteSmoke
        gridDocuments.Grid.ReadOnly = True
        gridDocuments.Grid.RowSelectorPane.Visible = False
        gridDocuments.Grid.RowSelectorPane.Width = 0
        gridDocuments.Grid.SelectionMode = SelectionMode.One
        gridDocuments.Grid.ShowTreeLines = False
        gridDocuments.Grid.BorderStyle = BorderStyle.None
    End Sub

    Private Sub LoadFilters()

    End Sub


    ''' <summary>
    ''' Does nothing unless mFormSettings is set. Otherwise it saves the grid layout into
    ''' TemplateGridSettings, makes the user settings file writable and saves it.
    ''' </summary>
    Private Sub SaveSettings()
        If Not mFormSettings Is Nothing Then
            If TemplateGridSettings IsNot Nothing Then
                TemplateGridSettings.Save(gridDocuments.Grid)
            End If
            SetNotReadOnly(UserSettings.Instance.FullPath)
            UserSettings.Instance.Save()
        End If
    End Sub

    ''' <summary>
    ''' Order matters: data must be fetched before DataLoad, bolding walks the loaded rows, and
    ''' grouping comes last, followed by the search.
    ''' </summary>
    Public Sub RefreshDocuments()
        FillGroupByList()
        gridDocuments.DataLoad(TemplateGridSettings, Controller, m_Data.DocumentGroupValues, False)
        SetFontForCustomer()
        ApplyGroupBy()
    End Sub

    Public Sub ApplyGroupBy()
        ' On first refresh the combo has no selection, so the item keyed by the state's GroupBy is
        ' clicked to match it. If no item has that key, nothing is clicked.
        If (GroupByBox.SelectedItem Is Nothing) Then
            If GroupByBox.Items(m_State.GroupBy) IsNot Nothing Then
                GroupByBox.Items(m_State.GroupBy).DoClick()
            End If
        End If
        ' Add mode nests groups under the section column; other modes use a single level. Any
        ' other GroupBy value leaves the groups unchanged.
        If mType = DocumentListMode.DocumentAdd Then
            Select Case m_State.GroupBy
                Case Is = "GroupByAction"
                    GridHelper.SetGroupsGridInfo(TemplateGridSettings, New String() {"procname", "actionname"})
                Case Is = "GroupByCategory"
                    GridHelper.SetGroupsGridInfo(TemplateGridSettings, New String() {"procname", "groupname"})
            End Select
        Else
            Select Case m_State.GroupBy
                Case Is = "GroupByAction"
                    GridHelper.SetGroupsGridInfo(TemplateGridSettings, New String() {"actionname"})
                Case Is = "GroupByCategory"
                    GridHelper.SetGroupsGridInfo(TemplateGridSettings, New String() {"groupname"})
            End Select
        End If
        gridDocuments.RefreshView()
        ' Reapplies the current search text, because reloading replaces the grid rows.
        SearchNameTextBoxChanged()
    End Sub

    ''' <summary>
    ''' Each row whose customdoc flag is set gets every cell's font replaced with a bold copy of
    ''' that font.
    ''' </summary>
    Private Sub SetFontForCustomer()
        For Each cr As Xceed.Grid.DataRow In Me.gridDocuments.Grid.DataRows
            Dim item As DocumentGroupValuesDS.DocumentGroupValuesRow = DirectCast(CType(cr.SourceObject, System.Data.DataRowView).Row, DocumentGroupValuesDS.DocumentGroupValuesRow)
            If (item.customdoc) Then
                For Each cell As Xceed.Grid.Cell In CType(cr, Xceed.Grid.CellRow).Cells
                    cell.Font = New Drawing.Font(cell.Font, FontStyle.Bold)
                Next
            End If
        Next
    End Sub

    Private Sub FillGroupByList()
        ' The filter path serves add mode or a missing ID. The two assembly modes merge two group
        ' fetches for mID, and the remaining modes load by procedure, passing a builder flag for
        ' DocumentOpenBuilder. Every path removes duplicates, with the flag true when grouping by
        ' action.
        If mType = DocumentListMode.DocumentAdd Or mID = Guid.Empty Then
            m_Data = ProcedureFilters.GetTemplatesForFilter(m_State.Filter, False)
            DocumentGroupValuesBO.RemoveDuplicateDocuments(m_Data, m_State.GroupBy = "GroupByAction")
            RaiseEvent FilterChange(ProcedureFilters.GetFilterDisplayName(m_State.Filter))
        ElseIf mType = DocumentListMode.DocumentAssembly Then
            m_Data = DocumentGroupValuesBO.GetTemplatesByGroupID(mID, ConvertLongToGuid(10))
            m_Data.Merge(DocumentGroupValuesBO.GetTemplatesByGroupID(mID, ConvertLongToGuid(13)))
            DocumentGroupValuesBO.RemoveDuplicateDocuments(m_Data, m_State.GroupBy = "GroupByAction")
        ElseIf mType = DocumentListMode.DocumentAssemblyBuilder Then
            m_Data = DocumentGroupValuesBO.GetTemplatesByGroupID(mID, ConvertLongToGuid(14))
            m_Data.Merge(DocumentGroupValuesBO.GetTemplatesByGroupID(mID, ConvertLongToGuid(15)))
            DocumentGroupValuesBO.RemoveDuplicateDocuments(m_Data, m_State.GroupBy = "GroupByAction")
        Else
            m_Data = DocumentGroupValuesBO.GetTemplatesByProcedureID(mID, True, True, mType = DocumentListMode.DocumentOpenBuilder)
            DocumentGroupValuesBO.RemoveDuplicateDocuments(m_Data, m_State.GroupBy = "GroupByAction")
        End If
    End Sub

    ''' <summary>
    ''' Returns Guid.Empty until a data row has been made current; GetSelectedActionId does the
    ''' same.
    ''' </summary>
    Public Function GetSelectedDocumentId() As Guid
        If m_State.Template Is Nothing Then
            Return Guid.Empty
        End If
        Return m_State.Template.document_id
    End Function

    Public Function GetSelectedActionId() As Guid
        If m_State.Template Is Nothing Then
            Return Guid.Empty
        End If
        Return m_State.Template.action_id
    End Function

    Private Sub SearchControl_NameChanged(ByVal sender As Object, ByVal e As EventArgs)
        SearchNameTextBoxChanged()
    End Sub

    Private Sub SelectItemEvent()
        SearchNameTextBoxChanged()
    End Sub
    Private Sub SearchNameTextBoxChanged()
        ' The text box is rewritten through DisableSystemCharsInSelectText before searching. The
        ' trimmed text is then used, and whitespace-only input clears the search results.
        CType(m_SearchControl, Xceed.SmartUI.Controls.ToolBar.TextBoxTool).VirtualTextBox.Text = DisableSystemCharsInSelectText(CType(m_SearchControl, Xceed.SmartUI.Controls.ToolBar.TextBoxTool).VirtualTextBox.Text)
        Dim searchText As String = CType(m_SearchControl, Xceed.SmartUI.Controls.ToolBar.TextBoxTool).VirtualTextBox.Text.Trim()
        If String.IsNullOrEmpty(searchText) Then
            gridDocuments.ClearSearchResult()
        Else
            gridDocuments.DoSearchText(searchText, m_SearchControl.SelectItemName)
        End If
    End Sub

    Public Sub RaiseDocumentSelect()
        ' Reads both IDs from the row that grid_CurrentRowChanged last stored in the state.
        RaiseEvent DocumentSelectEvent(m_State.Template.action_id, m_State.Template.document_id)
    End Sub

    Private Sub grid_CurrentRowChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' For a current row that is not a DataRow, TryCast yields Nothing and the previously
        ' stored template stays in the state.
        Dim row As Xceed.Grid.DataRow = TryCast(Me.gridDocuments.Grid.CurrentRow, Xceed.Grid.DataRow)
        If row IsNot Nothing Then
            Dim Template As DocumentGroupValuesDS.DocumentGroupValuesRow = CType(CType(row.SourceObject, System.Data.DataRowView).Row, DocumentGroupValuesDS.DocumentGroupValuesRow)
            m_State.Template = Template
        End If

    End Sub

End Class
End Namespace
