' Shows the document templates for the current filter in an Xceed grid, with a toolbar that
' switches grouping, searches by name and sizes itself to the form. The constructor creates the
' TemplateController and ArbitrMenuState and sets the state's filter. Load then builds the grid
' columns and toolbar, and PopulateGrid fills the grid from the template data and re-selects the
' grouping. Toolbar actions go to the controller as command strings, and changing the current grid
' row writes the chosen template row into the shared state. Closing the form saves the window
' size, form settings and grid layout.
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.Analytics
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Common.CS
Imports GALRIRIX.GARTARO.Common.CS.UI
Imports GALRIRIX.Common.UI.Helpers
Imports GALRIRIX.Common.USettings
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Data.DocumentGroupValuesDS
Imports Xceed.SmartUI
Imports Xceed.SmartUI.Controls
Imports Xceed.SmartUI.Controls.ToolBar
Imports Xceed.Grid

Namespace CreditorClaims
	''' <summary>
	''' Форма списка шаблонов
	''' </summary>
	Public Class TemplateListForm
		Implements IView

		''' <summary>
		''' The controller and state are created after InitializeComponent, and the filter is set
		''' here because CacheData reads CurrentFilter during Load.
		''' </summary>
		Public Sub New()
			MyBase.New()

			'This call is required by the Windows Form Designer.
			InitializeComponent()

			'Add any initialization after the InitializeComponent() call
			Me.m_controller = New TemplateController(Me)
			Me.m_state = New ArbitrMenuState(Me)
			Me.m_state.CurrentFilter = "UserDocumentFilter"
			SetFormSize()
			GoogleAnalytics.Instance.SendScreen(Me.Text)
		End Sub

		Private m_controller As TemplateController = Nothing
		Private m_state As ArbitrMenuState = Nothing

		' IView ================================================================================
#Region "IView"

#Region "Properties"
		''' <summary>
		''' The setters cast to the concrete controller and state types, so assigning any other
		''' IController or IState implementation throws InvalidCastException.
		''' </summary>
		Public Property Controller() As GALRIRIX.Common.UI.Base.IController Implements GALRIRIX.Common.UI.Base.IView.Controller
			Get
				Return Me.m_controller
			End Get
			Set(ByVal Value As GALRIRIX.Common.UI.Base.IController)
				Me.m_controller = CType(Value, TemplateController)
			End Set
		End Property
		Public Property State() As GALRIRIX.Common.UI.Base.IState Implements GALRIRIX.Common.UI.Base.IView.State
			Get
				Return Me.m_state
			End Get
			Set(ByVal Value As GALRIRIX.Common.UI.Base.IState)
				Me.m_state = CType(Value, ArbitrMenuState)
			End Set
		End Property
#End Region
#End Region

#Region "Declare"

#Region " Form's data "
		Private Const FORM_TEMPLATE_NAME As String = "Список шаблонов"
#End Region

#Region " Grid's data "
		Private frmFormSettings As FormSettings = Nothing
		Private m_idCurrentTemplate As Long = -1
		Public GridSettings As GALRIRIX.Common.USettings.GridSettings
		Private m_DocumentGroupValuesDb As DocumentGroupValuesDS
		Private ActionDocumentDb As ActionDocumentDS = ActionDocumentBO.GetAll()

		Private SearchTool As GALRIRIX.GARTARO.UIBase.SearchControl
		Private TemplateNameText As LabelTool
		Public GroupByBox As ComboBoxTool
#End Region
#End Region

#Region "Private methods"
		''' <summary>
		''' These are the values that SaveSettings writes back, so the form reopens at its last
		''' non-minimized size.
		''' </summary>
		Private Sub SetFormSize()
			Me.Width = Settings.Instance.ADocTplWindowWidth
			Me.Height = Settings.Instance.ADocTplWindowHeight
		End Sub

		Private Sub GridPrepare()
			' The stored layout is looked up by the key "GridTemplates", and a new one is created
			' when none exists.
			GridSettings = UserSettings.Instance.GetGridSettings("GridTemplates", "", "")
			If GridSettings Is Nothing Then
				GridSettings = New GALRIRIX.Common.USettings.GridSettings("GridTemplates", "", "", True)
			End If

			' The default columns are built only when the layout has no columns, so a layout
			' already saved with columns is used as it stands and never gets columns added here.
			If GridSettings.Columns.Count = 0 Then
				GridHelper.MakeColumn(GridSettings, "status", "Статус", 20, True)
				GridHelper.MakeColumn(GridSettings, "documentname", "Наименование", 400, True)
				GridHelper.MakeColumn(GridSettings, "extend", "Тип", 40, True)
				GridHelper.MakeBooleanColumn(GridSettings, "excluded", "Исключен", 70, True, True)
				GridHelper.MakeBooleanColumn(GridSettings, "editable", "Клонируемый", 90, True, True)
				GridHelper.MakeColumn(GridSettings, "actionname", "Мероприятие", 200, True, True)
				GridHelper.MakeColumn(GridSettings, "groupname", "Категория", 200, True, False)
				GridHelper.MakeColumn(GridSettings, "procname", "Раздел", 200, True, False)
			End If
		End Sub

		Private Sub FormPrepare()
			'--- FormSettings ---
			frmFormSettings = UserSettings.Instance.GetFormSettings(Me.Name, "")
		End Sub

		Private Sub SaveSettings()
			' A minimized form is skipped so that its minimized height and width are not stored as
			' the next opening size.
			If Me.WindowState <> FormWindowState.Minimized Then
				Settings.Instance.ADocTplWindowHeight = Me.Height
				Settings.Instance.ADocTplWindowWidth = Me.Width
			End If

			' Window size in Settings is stored unless minimized, but position, state and grid layout
			' only when form settings were loaded.
			If frmFormSettings IsNot Nothing Then
				frmFormSettings.Height = Me.Height
				frmFormSettings.Width = Me.Width
				frmFormSettings.WindowState = Me.WindowState
				frmFormSettings.XPos = Me.Location.X
				frmFormSettings.YPos = Me.Location.Y

				If GridSettings IsNot Nothing Then
					GridSettings.Save(Me.BaseXceedListControl1.Grid)
				End If

				' This runs just before Save so that the settings file at FullPath is not left
				' read-only when it is written.
				GALRIRIX.GARTARO.Common.Util.SetNotReadOnly(UserSettings.Instance.FullPath)
				UserSettings.Instance.Save()
			End If
		End Sub

		'--- Form events ---
		Private Sub TemplateListForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
			' StartLoading and EndLoading wrap the whole setup, including the first PopulateGrid
			' and the grouping command.
			Me.BaseXceedListControl1.StartLoading()
			FormPrepare()

			BaseXceedListControl1.Grid.BorderStyle = System.Windows.Forms.BorderStyle.None

			GridPrepare()
			AddHandler BaseXceedListControl1.Grid.CurrentRowChanged, AddressOf Me.Grid_CurrentRowChanged

			' The toolbar must contain an item keyed "GroupBy", otherwise GroupByBox is Nothing
			' and setting its Width throws.
			ToolBarHelper.SetUpToolBar(SmartToolBar1, m_controller.maxGroup, Me, New IconList().GetType())
			Me.GroupByBox = CType(Me.SmartToolBar1.Items("GroupBy"), ComboBoxTool)
			Me.GroupByBox.Width = 300

			Me.TemplateNameText = New LabelTool
			Me.SearchTool = New GALRIRIX.GARTARO.UIBase.SearchControl

			' The label goes in before the search control so that it sits to its left and can take
			' up the spare width that SearchToolResize computes.
			Me.SmartToolBar1.Items.Add(TemplateNameText)
			Me.SmartToolBar1.Items.Add(SearchTool)

			SearchTool.AddItem("Наименование", "documentname")

			SearchToolResize()

			AddHandler CType(SearchTool, TextBoxTool).VirtualTextBox.TextChanged, AddressOf SearchTool_TextChanged

			Me.Refresh()

			' On every load the grid is filled first and then grouped by category, whatever
			' grouping was used before.
			PopulateGrid()
			Controller.DoCommand("GroupByCategory")
			Me.BaseXceedListControl1.EndLoading()
		End Sub

		''' <summary>
		''' Resize can fire before Load has added these items, so the method does nothing until all
		''' three are on the toolbar at an index above 0.
		''' </summary>
		Private Sub SearchToolResize()
			If Not (Me.SmartToolBar1.Items.IndexOf(SearchTool) > 0 AndAlso Me.SmartToolBar1.Items.IndexOf(SearchTool.menu) > 0 AndAlso Me.SmartToolBar1.Items.IndexOf(TemplateNameText) > 0) Then
				Exit Sub
			End If

			TemplateNameText.Width = 0
			SearchTool.SetWidth(SearchTool.MinWidth)

			Dim ItAfter As SmartItem = Me.SmartToolBar1.Items.GetPreviousItem(TemplateNameText)
			' Example: with a toolbar 800 wide, nDelta is 792; if the item before the label ends
			' at 392, the free width is 400, the search gets 320 and the label gets what is left,
			' such as 80.
			Dim nDelta As Integer = Me.SmartToolBar1.Width - 8

			' When the search menu already overlaps the preceding item, the search control is
			' given the whole toolbar width.
			If CType(SearchTool.menu, SmartItem).Bounds.Left < ItAfter.Bounds.Right Then
				SearchTool.SetWidth(nDelta)
				Exit Sub
			End If

			nDelta -= ItAfter.Bounds.Right

			SearchTool.SetWidth(CInt(nDelta * 0.8))

			If nDelta - SearchTool.CalculateWidth > 0 Then
				TemplateNameText.Width = nDelta - SearchTool.CalculateWidth
			End If
		End Sub

		Public Sub PopulateGrid()

			' CacheData must run first because DataLoad binds to m_DocumentGroupValuesDb.
			CacheData()

			Me.BaseXceedListControl1.DataLoad(Me.GridSettings, Me.Controller, m_DocumentGroupValuesDb.DocumentGroupValues, False)

			' The cell viewers are set after DataLoad, which is when the "extend" and "status"
			' columns come from GridSettings.
			Me.BaseXceedListControl1.Grid.Columns("extend").CellViewer = New DocumentIconViewer(IconList.GetImage("Doc-Word.png"), IconList.GetImage("Doc-Excel.png"), IconList.GetImage("Doc-Word-Grey.png"))
			Me.BaseXceedListControl1.Grid.Columns("status").CellViewer = New TemplateStatusViewer

			' The combo is made to match whichever grouping command is currently checked.
			If Controller.CheckedCommand("GroupByAction") Then
				GroupByBox.SelectedItem = GroupByBox.Items(TemplateController.Commands.GroupByAction.Command)
			Else
				GroupByBox.SelectedItem = GroupByBox.Items(TemplateController.Commands.GroupByCategory.Command)
			End If

			RefreshGridView()
			Controller.DoCommand("Resize")
		End Sub

		''' <summary>
		''' The search text is applied again after the refresh, so an active search still filters
		''' the rebuilt view.
		''' </summary>
		Public Sub RefreshGridView()
			Me.BaseXceedListControl1.RefreshView()
			Controller.DoCommand("CheckStatus")

			SearchToolTextChanged()
		End Sub

		Private Sub CacheData()
			' Excluded templates are included or left out according to the state's ShowExcluded
			' flag.
			m_DocumentGroupValuesDb = ProcedureFilters.GetTemplatesForFilter(m_state.CurrentFilter, m_state.ShowExcluded)
			' Duplicates are removed differently depending on whether the grid is grouped by
			' action.
			DocumentGroupValuesBO.RemoveDuplicateDocuments(m_DocumentGroupValuesDb, Controller.CheckedCommand("GroupByAction"))

			For Each Row As DocumentGroupValuesDS.DocumentGroupValuesRow In m_DocumentGroupValuesDb.DocumentGroupValues
				' Example: an "excel" row with a ref_document_id is editable, while an "excel" row
				' without one is not; a "word" row is always editable, and the check on extend is
				' exact and case-sensitive.
				Row.editable = (Row.extend = "word" OrElse Not Row.Isref_document_idNull)
			Next

			SetFormCaption()
		End Sub

		Private Sub SetFormCaption()
			Dim Name As String = ProcedureFilters.GetFilterDisplayName(m_state.CurrentFilter)

			' When the filter has no display name, the caption is just the base title.
			If Name = String.Empty Then
				Me.Text = FORM_TEMPLATE_NAME
			Else
				Me.Text = FORM_TEMPLATE_NAME + " – фильтр: «" + Name + "»"
			End If
		End Sub

		Private Sub Grid_CurrentRowChanged(ByVal sender As Object, ByVal e As EventArgs)
			Dim Row As Xceed.Grid.DataRow = CType(BaseXceedListControl1.Grid.CurrentRow, Xceed.Grid.DataRow)
			' With no current row the selection in the state is cleared, so the controller sees
			' that no template is chosen.
			If Row Is Nothing Then
				m_state.CurrentTemplate = Nothing
			Else
				' The grid row's source object is the bound DataRowView, so the table row is taken
				' from it whatever the grid's grouping, sorting or filtering.
				Dim SourceView As System.Data.DataRowView = CType(Row.SourceObject, System.Data.DataRowView)
				Dim TemplateRow As DocumentGroupValuesDS.DocumentGroupValuesRow = CType(SourceView.Row, DocumentGroupValuesDS.DocumentGroupValuesRow)
				m_state.CurrentTemplate = TemplateRow
			End If
		End Sub

#End Region

#Region "Public methods"

		Public Sub UpdateAllRowStatuses()
			' Every row in the table is checked, including rows hidden by the search.
			For Each DocRow As DocumentGroupValuesDS.DocumentGroupValuesRow In m_DocumentGroupValuesDb.DocumentGroupValues.Rows
				UpdateRowStatus(DocRow)
			Next
		End Sub

		Public Sub UpdateRowStatus(ByVal templateRow As DocumentGroupValuesDS.DocumentGroupValuesRow)
			' Word and Excel templates are checked against the template folder and their blank,
			' and every other type is checked under AXsltTemplateRoot.
			If templateRow.extend.EndsWith("word") OrElse templateRow.extend.EndsWith("excel") Then
				Dim strTemplate As String = GALRIRIX.GARTARO.Reports.TemplatesFM.FullTemplateFileName(templateRow.template, templateRow.customdoc)

				Dim str As String = String.Empty
				Dim row As DocumentDS.DocumentRow = DocumentBO.GetRowById(templateRow.document_id)
				Dim onblank As Boolean

				' A blank is looked up only when the document is marked onblank and has a
				' blank_id.
				If row IsNot Nothing AndAlso row.onblank AndAlso Not row.Isblank_idNull Then
					Dim blank As DocumentDS.DocumentRow = DocumentBO.GetRowById(row.blank_id)
					If blank IsNot Nothing Then str = GALRIRIX.GARTARO.Reports.TemplatesFM.FullTemplateFileName(blank.template, blank.custom)
				End If
				' An empty path means no blank is needed, so it counts as present.
				onblank = IO.File.Exists(str) Or str = String.Empty

				' Example: the template file exists but the blank's file is missing, so the status
				' is "blankerror"; if both are missing it is "doubleerror".
				If IO.File.Exists(strTemplate) Then
					If onblank Then
						templateRow.status = "ok"
					Else
						templateRow.status = "blankerror"
					End If

				Else
					If onblank Then
						templateRow.status = "error"
					Else
						templateRow.status = "doubleerror"

					End If
				End If
			Else
				If IO.File.Exists(IO.Path.Combine(Settings.Instance.AXsltTemplateRoot, templateRow.template)) Then
					templateRow.status = "ok"
				Else
					templateRow.status = "error"
				End If
			End If
		End Sub

		Private Sub TemplateListForm_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize
			SearchToolResize()
		End Sub

		Private Sub GroupBy_SelectedItemChanged(ByVal sender As Object, ByVal e As EventArgs)
			Controller.DoCommand("ComboBoxChanged")
		End Sub

		Private Sub TemplateListForm_Closed(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Closed
			SaveSettings()
			' The navigator's reference to this window is cleared after the settings are saved.
			SectionNavigator.Instance._detailWindow = Nothing
		End Sub

		Private Sub SearchTool_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
			SearchToolTextChanged()
		End Sub

		Private Sub SearchToolTextChanged()
			' Characters are removed from the text before it is used in the search.
			CType(SearchTool, TextBoxTool).VirtualTextBox.Text = DBCommon.DisableSystemCharsInSelectText(CType(SearchTool, TextBoxTool).VirtualTextBox.Text)
			Dim findText As String = CType(SearchTool, TextBoxTool).VirtualTextBox.Text.Trim
			' Text that is empty or only spaces clears the search instead of searching.
			If String.IsNullOrEmpty(findText) Then
				BaseXceedListControl1.ClearSearchResult()
			Else
				' The search runs on the column of the selected search item, which is
				' "documentname", registered in Load.
				BaseXceedListControl1.DoSearchText(findText, SearchTool.SelectItemName)
			End If
		End Sub

		Private Sub btnEnter_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnEnter.Click
			Controller.DoCommand("EditTemplate")
		End Sub

		Private Sub btnOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOk.Click
			' Closing here raises Closed, which saves the settings.
			Me.Close()
		End Sub
#End Region

	End Class
End Namespace
