' Lets the user pick manager procedures from a list. On load, the panel fetches the procedures,
' sorts them and passes them to SelectionItems1 with a three-column layout. The two links send
' select-all and unselect-all commands to that control's controller, and SelectionRows reads the
' current picks back from its selection state.
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO

Namespace CreditorClaims
Public Class ProcedureSelectionPanel
    ''' <summary>
    ''' Holds every loaded row in display order, not just the picked ones.
    ''' </summary>
    Protected _selectionRows As ManagerProcedureDS.ManagerProcedureRow() = Nothing

    Public Sub New()

        ' Этот вызов является обязательным для конструктора.
        InitializeComponent()

        ' Добавьте все инициализирующие действия после вызова InitializeComponent().

    End Sub

    Public ReadOnly Property SelectionRows() As ManagerProcedureDS.ManagerProcedureRow()
        Get
            ' Reads the control's selection state, so it returns the current picks rather than
            ' _selectionRows.
            Return SelectionItems1._selectionState.SelectionRows.Cast(Of ManagerProcedureDS.ManagerProcedureRow).ToArray
        End Get
    End Property

    Private Sub StepSelectionProcedures_Load(sender As Object, e As EventArgs) Handles Me.Load

        Dim col_layout = New ColumnDefinition() {
        New ColumnDefinition("p_shortname", "Тип", GetType(String), 50),
        New ColumnDefinition("d_name", "Предприятие", GetType(String), 300),
        New ColumnDefinition("m_shortname", "Управляющий", GetType(String), 120)}

        Dim data = ManagerProcedureBO.GetAll(False, Nothing)

        ' Sorting by procedure_id after d_name gives rows for the same enterprise a fixed order.
        _selectionRows = (From p In data.ManagerProcedure Order By p.d_name, p.procedure_id).Cast(Of ManagerProcedureDS.ManagerProcedureRow).ToArray

        SelectionItems1.LoadItems(_selectionRows, col_layout)
    End Sub


    Private Sub linkSelectAll_Click(sender As Object, e As EventArgs) Handles linkSelectAll.Click
        Me.SelectionItems1.Controller.DoCommand("SelectAll")
    End Sub

    Private Sub linkUnselectAll_Click(sender As Object, e As EventArgs) Handles linkUnselectAll.Click
        Me.SelectionItems1.Controller.DoCommand("UnselectAll")
    End Sub


End Class
End Namespace
