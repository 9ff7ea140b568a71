' Lists every procedure in a read-only grid, marks the one that is current for the application and
' lets the user search one chosen column. On load the form creates its controller and state,
' fetches procedures through ProcedureBO.GetAll, configures the columns and the grid's look, binds
' the data, and then adds a search box offering the visible columns. After that it sizes its
' height to the row count, selects the current procedure and places itself beside the parent
' control. Grid row changes feed the state's SelectedRow, and typing in the search box recolours
' matching rows and jumps to the first one.
Imports System.Windows.Forms
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.Common.USettings
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.Common.UI.Helpers
Imports Xceed.Grid
Imports GALRIRIX.GARTARO.Analytics
Imports GALRIRIX.GARTARO.Model


Namespace CreditorClaims
Partial Public Class ProcedureListLookupForm : Implements IView

    Private m_controller As ProcedureListLookupController
    Private m_state As ProcedureListLookupState
    Private m_parentControl As Control

    Private m_procedures As ProcedureDS = Nothing
    Private m_gridSettings As GridSettings
    Private m_searchControl As SearchControl

    Public Sub New()

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        GoogleAnalytics.Instance().SendScreen(Me.Text)
    End Sub

    ''' <summary>
    ''' Load reads the stored control to place the form; the parameterless constructor leaves it
    ''' Nothing.
    ''' </summary>
    Public Sub New(ByVal parentControl As Control)
        Me.New()
        Me.m_parentControl = parentControl
    End Sub

#Region " IView Implementation "

    Public Property Controller As IController Implements IView.Controller
        Get
            Return Me.m_controller
        End Get
        Set(ByVal value As IController)
            Me.m_controller = value
        End Set
    End Property

    Public Property State As IState Implements IView.State
        Get
            Return Me.m_state
        End Get
        Set(ByVal value As IState)
            Me.m_state = value
        End Set
    End Property

    ''' <summary>
    ''' Reads m_state, which is only created in Load, so it has no value before the form has loaded.
    ''' </summary>
    Public ReadOnly Property ProcedureID() As Guid
        Get
            Return Me.m_state.ProcedureID
        End Get
    End Property

    ''' <summary>
    ''' Casts the shared controller to MainMenuController to reach the application-wide state;
    ''' SetProcedureID compares each row's procedure_id against that state.
    ''' </summary>
    Private ReadOnly Property CurrentState() As GartaroState
        Get
            Return CType(GARTAROBaseController.Instance, MainMenuController).GARTAROState
        End Get
    End Property

#End Region

    Private Sub ProcedureSelectorForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Controller and state are created here rather than in the constructor, so anything
        ' assigned through the IView properties before Load is replaced.
        m_controller = New ProcedureListLookupController(Me)
        m_state = New ProcedureListLookupState(Me)

        'Load procedures
        m_procedures = ProcedureBO.GetAll()

        'Initialize grid
        GridInitialize()
        'Load data
        Me.ProcedureSelectorGrid.DataLoad(m_gridSettings, Controller, m_procedures.Procedure, False)

        'Initialize search control
        Call Me.InitSearchControl()
        ' DrawGrid runs after this refresh because it sizes the form from the grid's DataRows
        ' count.
        Me.ProcedureSelectorGrid.RefreshView()

        'Fit form height to the rows
        Me.DrawGrid()

        'Get current ProcedureID
        SetProcedureID()

        'Set form position
        Me.DesktopLocation = Me.m_parentControl.PointToScreen(New System.Drawing.Point(Me.m_parentControl.Width - 460, 0))
    End Sub

#Region "Grid event handler"

    'Search control initialization
    Private Sub InitSearchControl()
        ' SearchControl is later cast to TextBoxTool, so CType throws InvalidCastException unless
        ' it derives from that type.
        m_searchControl = New SearchControl
        Me.ProcedureSelectorToolbar.Items.Add(m_searchControl)
        ' The search choices come from the same settings that define the grid columns, so
        ' ConfigureGridSettings must have run first.
        For Each pair As ColumnSettings In m_gridSettings.GetVisibleColumns
            m_searchControl.AddItem(pair.Title, pair.Name)
        Next

        ' Search runs again on every keystroke in the box.
        AddHandler CType(m_searchControl, Xceed.SmartUI.Controls.ToolBar.TextBoxTool).VirtualTextBox.TextChanged, AddressOf Me.Search
    End Sub

    ''' <summary>
    ''' Column settings are built inside this block, and DataLoad and InitSearchControl both depend
    ''' on m_gridSettings being filled here.
    ''' </summary>
    Private Sub GridInitialize()
        Me.ProcedureSelectorGrid.StartLoading()
        Me.ConfigureGridSettings()
        Me.ConfigureDataView()
        Me.ProcedureSelectorGrid.EndLoading()
    End Sub

    Private Sub DrawGrid()
        'Set grid row number(for dataview size)
        Dim rowsHeight As Integer = (18) * ProcedureSelectorGrid.Grid.DataRows.Count
        ' The height uses a fixed 18 pixels per row plus a 14-pixel margin. For example, 10 rows
        ' under a 25-pixel toolbar give 25 + 180 + 14 = 219. The width is kept.
        Me.ClientSize = New System.Drawing.Size(Me.ClientSize.Width, Me.ProcedureSelectorToolbar.Height + rowsHeight + 14)
        Me.m_searchControl.SetWidth(Me.ProcedureSelectorToolbar.Width - 8)
    End Sub

    Private Sub SetProcedureID()
        'Select current procedure
        For Each _row As Xceed.Grid.DataRow In ProcedureSelectorGrid.Grid.DataRows
            Dim rowProcedureId As System.Guid = CType( _
            _row.Cells.Item("procedure_id").Value, System.Guid)
            ' The first matching row becomes the only selected row and the current row, and
            ' setting CurrentRow fires CurrentRowChanged, which updates m_state.SelectedRow. If no
            ' row matches, the selection is left as it is.
            If rowProcedureId = CurrentState.ProcedureID Then
                Me.ProcedureSelectorGrid.Grid.SelectedRows.Clear()
                Me.ProcedureSelectorGrid.Grid.SelectedRows.Add(_row)
                Me.ProcedureSelectorGrid.Grid.CurrentRow = _row
                _row.BringIntoView()
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Colours are reset before any checks, so old highlights are cleared even when the text is
    ''' blank or IsSearch is false.
    ''' </summary>
    Private Sub Search(ByVal sender As Object, ByVal e As System.EventArgs)
        'Reset all item color
        Me.ResetWhiteColor()

        'Change item color
        If Me.m_searchControl.IsSearch Then
            If Me.m_searchControl.VirtualTextBox.Text.Trim <> String.Empty Then
                Dim _lstResult As ArrayList = New ArrayList
                For Each _row As Xceed.Grid.DataRow In ProcedureSelectorGrid.Grid.DataRows
                    ' Compares painted cell text of the chosen column and the search text, both
                    ' upper-cased, as a substring. The search text is not trimmed here, so any
                    ' surrounding spaces must also match.
                    If _row.Cells.Item(Me.m_searchControl.SelectItemName).GetTextToPaint.ToUpper.IndexOf(Me.m_searchControl.VirtualTextBox.Text.ToUpper) <> -1 Then
                        _row.BackColor = System.Drawing.SystemColors.Highlight
                        _row.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
                        _lstResult.Add(_row)
                    End If
                Next

                'Move to first row of result
                Me.MoveToResultRow(_lstResult)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Restores the system default row colours that Search overrides.
    ''' </summary>
    Private Sub ResetWhiteColor()
        For Each _row As Xceed.Grid.DataRow In ProcedureSelectorGrid.Grid.DataRows
            _row.BackColor = System.Drawing.SystemColors.Window
            _row.ForeColor = System.Drawing.SystemColors.ControlText
        Next
    End Sub

    Private Sub ConfigureGridSettings()
        m_gridSettings = New GridSettings("Procedure Selector", "", "", True)

        GridHelper.MakeColumn(m_gridSettings, "procedure_id", "id", 0, True, False)
        GridHelper.MakeColumn(m_gridSettings, "readablename", "Наименование", 370, False, True)
        GridHelper.MakeColumn(m_gridSettings, "shortname", "Сокращенное наименование", 65, False, True)
    End Sub

    Private Sub ConfigureDataView()
        Me.ProcedureSelectorGrid.Grid.AllowCellNavigation = False
        Me.ProcedureSelectorGrid.Grid.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.ProcedureSelectorGrid.Grid.GridLineBackColor = System.Drawing.Color.WhiteSmoke
        Me.ProcedureSelectorGrid.Grid.GridLineColor = System.Drawing.Color.WhiteSmoke
        Me.ProcedureSelectorGrid.Grid.ReadOnly = True
        Me.ProcedureSelectorGrid.Grid.RowSelectorPane.Visible = False
        Me.ProcedureSelectorGrid.Grid.RowSelectorPane.Width = 0
        Me.ProcedureSelectorGrid.Grid.SelectionMode = System.Windows.Forms.SelectionMode.One
        Me.ProcedureSelectorGrid.Grid.ShowTreeLines = False
        Me.ProcedureSelectorGrid.Grid.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ProcedureSelectorGrid.Grid.FixedHeaderRows.Clear()
        ' Row changes are handled only after this line, so selecting the current procedure in Load
        ' already updates the state.
        AddHandler Me.ProcedureSelectorGrid.Grid.CurrentRowChanged, AddressOf Me.ProcedureSelectorGrid_CurrentRowChanged
    End Sub

#End Region

    'Selection change event handler 
    Private Sub ProcedureSelectorGrid_CurrentRowChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' With no current row, the state's SelectedRow is cleared rather than left pointing at an
        ' old row.
        If Me.ProcedureSelectorGrid.Grid.CurrentRow Is Nothing Then
            Me.m_state.SelectedRow = Nothing
            Return
        End If
        Me.m_state.SelectedRow = CType(Me.ProcedureSelectorGrid.Grid.CurrentRow, Xceed.Grid.DataRow)
    End Sub

    ''' <summary>
    ''' An empty result list leaves the current row unchanged. Otherwise the first match becomes the
    ''' current and only selected row, and it is scrolled to the top through FirstVisibleRow.
    ''' </summary>
    Private Sub MoveToResultRow(ByVal results As ArrayList)
        If results.Count <> 0 Then
            Me.ProcedureSelectorGrid.Grid.CurrentRow = CType(results(0), Xceed.Grid.DataRow)
            Me.ProcedureSelectorGrid.Grid.SelectedRows.Clear()
            Me.ProcedureSelectorGrid.Grid.SelectedRows.Add(Me.ProcedureSelectorGrid.Grid.CurrentRow)
            Me.ProcedureSelectorGrid.Grid.FirstVisibleRow = Me.ProcedureSelectorGrid.Grid.CurrentRow
        End If
    End Sub

End Class
End Namespace
