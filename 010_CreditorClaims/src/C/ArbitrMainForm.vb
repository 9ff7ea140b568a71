Imports GALRIRIX.Common.UI.Base
Imports GALRIRIX.GARTARO.Data.BO

Namespace C
''' <summary>
''' The debtor's workers: the list of the debtor's workers (name, position, SNILS, fired), whose
''' current and selected rows its WorkerSelectionState keeps for toolBarWorker.
''' </summary>
Public Class ArbitrMainForm
    Inherits Form
    Implements IView

    Friend ReadOnly toolBarWorker As New ToolStrip
    Private ReadOnly _grid As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}
    Private ReadOnly _workers As GALRIRIX.GARTARO.Data.WorkerDS
    Private _state As CreditorClaims.WorkerSelectionState
    Private _controller As IController

    Public Sub New(ByVal debtorId As Guid, ByVal manProcId As Guid)
        _state = New CreditorClaims.WorkerSelectionState(Me) With {.DeptorID = debtorId, .ManProcID = manProcId}
        _workers = WorkerBO.GetByDeptorId(debtorId)
        Text = "Работники должника"
        Size = New Size(760, 460)
        StartPosition = FormStartPosition.CenterParent
        _grid.Columns.Add("name", "ФИО")
        _grid.Columns.Add("position", "Должность")
        _grid.Columns.Add("snils", "СНИЛС")
        _grid.Columns.Add(New DataGridViewCheckBoxColumn With {.Name = "fired", .HeaderText = "Уволен"})
        For Each worker As GALRIRIX.GARTARO.Data.WorkerDS.WorkerRow In _workers.Worker.Rows
            _grid.Rows.Add(WorkerBO.GetWorkerName(worker.worker_id), worker("position").ToString(), worker("snils").ToString(), Not worker.IsfiredNull() AndAlso worker.fired)
        Next
        AddHandler _grid.SelectionChanged, AddressOf OnSelectionChanged
        toolBarWorker.Items.Add("Закрыть", Nothing, Sub() DialogResult = DialogResult.OK)
        Controls.Add(_grid)
        Controls.Add(toolBarWorker)
    End Sub

    Private Sub OnSelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim rows = _grid.SelectedRows.Cast(Of DataGridViewRow)().Select(Function(r) _workers.Worker(r.Index)).ToList()
        _state.CurrentWorkerID = If(rows.Count > 0, rows(0).worker_id, Guid.Empty)
        _state.CurrentWorker = rows.FirstOrDefault()
        _state.SelectedRows = rows
    End Sub

    Public Property Controller As IController Implements IView.Controller
        Get
            Return _controller
        End Get
        Set(ByVal value As IController)
            _controller = value
        End Set
    End Property

    Public Property State As IState Implements IView.State
        Get
            Return _state
        End Get
        Set(ByVal value As IState)
            _state = CType(value, CreditorClaims.WorkerSelectionState)
        End Set
    End Property
End Class
End Namespace
