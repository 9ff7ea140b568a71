' Lists a debtor's workers in a read-only grid loaded through WorkerBO and runs toolbar commands
' on them. Each grid row's Tag holds its WorkerRow. OnSelectionChanged copies the selected rows
' into the WorkerSelectionState, and DoCommand reads them from there, changes the WorkerDS, saves
' it through WorkerBO and reloads the grid. Adding and editing go through WorkerCard, a modal
' dialog that writes its fields into the row only when OK passes its last-name check. The state is
' built in the constructor from the debtor and procedure IDs, and the IView State setter can
' replace it.
Imports GALRIRIX.Common.UI.Base
Imports GALRIRIX.GARTARO.Data.BO

Namespace C
''' <summary>
''' The debtor's workers: the list of the debtor's workers (name, position, SNILS, fired), whose
''' current and selected rows its WorkerSelectionState keeps for toolBarWorker; the toolbar adds a
''' worker, opens the current one's properties, dismisses and deletes the selected ones.
''' </summary>
Public Class ArbitrMainForm
    Inherits Form
    Implements IView

    ''' <summary>
    ''' The buttons are named by WorkerNames keys, so OnSelectionChanged can look them up with
    ''' Items(key).
    ''' </summary>
    Friend ReadOnly toolBarWorker As New ToolStrip
    ''' <summary>
    ''' The grid is read-only with whole-row selection, so all editing goes through WorkerCard.
    ''' </summary>
    Private ReadOnly _grid As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}
    Private _workers As GALRIRIX.GARTARO.Data.WorkerDS
    Private _state As CreditorClaims.WorkerSelectionState
    Private _controller As IController

    Public Sub New(ByVal debtorId As Guid, ByVal manProcId As Guid)
        ' The state must exist before LoadWorkers, which reads DeptorID, and before
        ' OnSelectionChanged, which writes into it.
        _state = New CreditorClaims.WorkerSelectionState(Me) With {.DeptorID = debtorId, .ManProcID = manProcId}
        Text = "Работники должника"
        Size = New Size(760, 460)
        StartPosition = FormStartPosition.CenterParent
        _grid.Columns.Add("name", "ФИО")
        _grid.Columns.Add("position", "Должность")
        _grid.Columns.Add("snils", "СНИЛС")
        _grid.Columns.Add(New DataGridViewCheckBoxColumn With {.Name = "fired", .HeaderText = "Уволен"})
        AddHandler _grid.SelectionChanged, AddressOf OnSelectionChanged
        ' RowIndex is -1 for the header, so double-clicking the header is ignored. A cell
        ' double-click opens the current worker that the click has just selected.
        AddHandler _grid.CellDoubleClick, Sub(s, e) If e.RowIndex >= 0 Then DoCommand(CreditorClaims.WorkerNames.WorkerPropertiesKey)
        ' Each pair is a command key and a caption. Because key is declared inside the loop, each
        ' click lambda captures its own key.
        For Each command As String() In {({CreditorClaims.WorkerNames.NewWorkerKey, "Добавить"}), ({CreditorClaims.WorkerNames.WorkerPropertiesKey, "Свойства"}),
                             ({CreditorClaims.WorkerNames.FiredWorkersKey, "Уволить"}), ({CreditorClaims.WorkerNames.DeleteWorkerKey, "Удалить"})}
            Dim key = command(0)
            Dim button As New ToolStripButton(command(1)) With {.Name = key}
            AddHandler button.Click, Sub() DoCommand(key)
            toolBarWorker.Items.Add(button)
        Next
        ' This button has no key name, so the selection logic never disables it. Setting
        ' DialogResult closes the form when it is shown modally.
        toolBarWorker.Items.Add("Закрыть", Nothing, Sub() DialogResult = DialogResult.OK)
        ' The grid is added before the toolbar so that the Fill grid takes the space left after
        ' the toolbar docks.
        Controls.Add(_grid)
        Controls.Add(toolBarWorker)
        LoadWorkers()
    End Sub

    Private Sub LoadWorkers()
        ' Every load replaces _workers with a fresh dataset. Rows held in the state still belong
        ' to the old set until OnSelectionChanged runs.
        _workers = WorkerBO.GetByDeptorId(_state.DeptorID)
        _grid.Rows.Clear()
        For Each worker As GALRIRIX.GARTARO.Data.WorkerDS.WorkerRow In _workers.Worker.Rows
            Dim row As New DataGridViewRow With {.Tag = worker}
            ' The name comes from WorkerBO.GetWorkerName by ID, not from this row. A null fired
            ' value shows as unchecked.
            row.CreateCells(_grid, WorkerBO.GetWorkerName(worker.worker_id), worker("position").ToString(), worker("snils").ToString(), Not worker.IsfiredNull() AndAlso worker.fired)
            _grid.Rows.Add(row)
        Next
        ' Called explicitly so the state and buttons match the new rows, whatever events Clear and
        ' Add raised.
        OnSelectionChanged(Me, EventArgs.Empty)
    End Sub

    Private Sub OnSelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' The order follows SelectedRows, so the "current" worker is the first selected row, which
        ' is not necessarily the focused one. With no selection, the ID is Guid.Empty and the
        ' worker is Nothing.
        Dim rows = _grid.SelectedRows.Cast(Of DataGridViewRow)().Select(Function(r) CType(r.Tag, GALRIRIX.GARTARO.Data.WorkerDS.WorkerRow)).ToList()
        _state.CurrentWorkerID = If(rows.Count > 0, rows(0).worker_id, Guid.Empty)
        _state.CurrentWorker = rows.FirstOrDefault()
        _state.SelectedRows = rows
        For Each key As String In {CreditorClaims.WorkerNames.WorkerPropertiesKey, CreditorClaims.WorkerNames.FiredWorkersKey, CreditorClaims.WorkerNames.DeleteWorkerKey}
            ' Properties, Dismiss and Delete need at least one selected row. Add is always
            ' enabled.
            toolBarWorker.Items(key).Enabled = rows.Count > 0
        Next
    End Sub

    ''' <summary>The toolbar's commands (WorkerNames' keys) on the current or selected workers; the list is reloaded after each.</summary>
    Public Sub DoCommand(ByVal command As String)
        ' Copied into a list so that the loops below do not iterate the state's collection while
        ' rows change.
        Dim selected = _state.SelectedRows.Cast(Of GALRIRIX.GARTARO.Data.WorkerDS.WorkerRow)().ToList()
        Select Case command
            Case CreditorClaims.WorkerNames.NewWorkerKey
                ' The IDs and the fired flag are set before the card opens. If the card is
                ' cancelled, the row is never added and nothing is saved.
                Dim worker = _workers.Worker.NewWorkerRow()
                worker.worker_id = Guid.NewGuid()
                worker.deptor_id = _state.DeptorID
                worker.fired = False
                If Not EditWorker(worker) Then Return
                _workers.Worker.AddWorkerRow(worker)
                WorkerBO.Create(_workers)
            Case CreditorClaims.WorkerNames.WorkerPropertiesKey
                ' A cancelled card leaves the row unchanged, because only OnOk writes to it.
                If _state.CurrentWorker Is Nothing OrElse Not EditWorker(_state.CurrentWorker) Then Return
                WorkerBO.Update(_workers)
            Case CreditorClaims.WorkerNames.FiredWorkersKey
                ' Every selected worker gets today's date, which also overwrites the date of
                ' anyone already dismissed.
                If selected.Count = 0 OrElse Not GALRIRIX.GARTARO.Common.Alert.YesNo(Me, "Уволить выбранных работников?") Then Return
                For Each worker As GALRIRIX.GARTARO.Data.WorkerDS.WorkerRow In selected
                    worker.fired = True
                    worker.date_fired = Date.Today
                Next
                WorkerBO.Update(_workers)
            Case CreditorClaims.WorkerNames.DeleteWorkerKey
                If selected.Count = 0 OrElse Not GALRIRIX.GARTARO.Common.Alert.YesNo(Me, "Удалить выбранных работников?") Then Return
                For Each worker As GALRIRIX.GARTARO.Data.WorkerDS.WorkerRow In selected
                    ' Deletion goes by ID through WorkerBO and leaves _workers untouched; the
                    ' reload below shows the result.
                    WorkerBO.Delete(worker.worker_id)
                Next
            Case Else
                ' Unknown commands return without reloading.
                Return
        End Select
        ' Reloading rebuilds the grid, so the selection is reset after each command.
        LoadWorkers()
    End Sub

    ''' <summary>The worker's card: name, position, SNILS, dismissal; the row takes what is entered on OK.</summary>
    Private Function EditWorker(ByVal worker As GALRIRIX.GARTARO.Data.WorkerDS.WorkerRow) As Boolean
        ' Using disposes the card once the dialog closes. Only OK counts as success.
        Using card As New WorkerCard(worker)
            Return card.ShowDialog(Me) = DialogResult.OK
        End Using
    End Function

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
            ' A value of another IState type throws InvalidCastException here.
            _state = CType(value, CreditorClaims.WorkerSelectionState)
        End Set
    End Property
End Class

''' <summary>A worker's card in the workers window.</summary>
Friend Class WorkerCard
    Inherits Form

    Friend ReadOnly txtLastName As New TextBox With {.Width = 260}
    Friend ReadOnly txtFirstName As New TextBox With {.Width = 260}
    Friend ReadOnly txtMiddleName As New TextBox With {.Width = 260}
    Friend ReadOnly txtPosition As New TextBox With {.Width = 260}
    Friend ReadOnly txtSnils As New TextBox With {.Width = 160}
    Friend ReadOnly chkFired As New CheckBox With {.Text = "Уволен", .AutoSize = True}
    Friend ReadOnly dtpFired As New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Width = 160}
    Friend ReadOnly btnOk As New Button With {.Text = "ОК", .AutoSize = True}
    Private ReadOnly _worker As GALRIRIX.GARTARO.Data.WorkerDS.WorkerRow

    Public Sub New(ByVal worker As GALRIRIX.GARTARO.Data.WorkerDS.WorkerRow)
        _worker = worker
        ' Returns an empty string for DBNull columns, so the typed getters are never called on
        ' nulls.
        Dim text = Function(column As String) If(worker.IsNull(column), String.Empty, worker(column).ToString())
        txtLastName.Text = text("lastname")
        txtFirstName.Text = text("firstname")
        txtMiddleName.Text = text("middlename")
        txtPosition.Text = text("position")
        txtSnils.Text = text("snils")
        chkFired.Checked = Not worker.IsfiredNull() AndAlso worker.fired
        ' Without a stored date, the picker keeps its default, the current date.
        If Not worker.Isdate_firedNull() Then dtpFired.Value = worker.date_fired
        Dim fields As New TableLayoutPanel With {.ColumnCount = 2, .AutoSize = True, .Dock = DockStyle.Top}
        Dim captions = {"Фамилия", "Имя", "Отчество", "Должность", "СНИЛС", "", "Дата увольнения"}
        Dim inputs As Control() = {txtLastName, txtFirstName, txtMiddleName, txtPosition, txtSnils, chkFired, dtpFired}
        ' captions and inputs are parallel arrays: index i fills layout row i, and the checkbox
        ' gets an empty caption. Both must keep the same length.
        For i = 0 To inputs.Length - 1
            fields.Controls.Add(New Label With {.Text = captions(i), .AutoSize = True}, 0, i)
            fields.Controls.Add(inputs(i), 1, i)
        Next
        Dim btnCancel As New Button With {.Text = "Отмена", .DialogResult = DialogResult.Cancel, .AutoSize = True}
        Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True, .FlowDirection = FlowDirection.RightToLeft}
        ' With right-to-left flow, Cancel (added first) sits rightmost and OK sits to its left.
        buttons.Controls.AddRange(New Control() {btnCancel, btnOk})
        ' btnOk has no DialogResult, so OnOk can keep the dialog open when the check fails.
        AddHandler btnOk.Click, AddressOf OnOk
        Controls.AddRange(New Control() {fields, buttons})
        AcceptButton = btnOk
        CancelButton = btnCancel
        Me.Text = "Работник"
        AutoSize = True
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
    End Sub

    Private Sub OnOk(ByVal sender As Object, ByVal e As EventArgs)
        ' Only the last name is required; a value of only whitespace counts as empty.
        If String.IsNullOrWhiteSpace(txtLastName.Text) Then
            GALRIRIX.GARTARO.Common.Alert.Warning(Me, "Укажите фамилию работника.")
            Return
        End If
        _worker.lastname = txtLastName.Text.Trim()
        _worker.firstname = txtFirstName.Text.Trim()
        _worker.middlename = txtMiddleName.Text.Trim()
        _worker.position = txtPosition.Text.Trim()
        _worker.snils = txtSnils.Text.Trim()
        _worker.fired = chkFired.Checked
        ' Unchecking the box clears the stored date to null. A checked box stores the date part
        ' only.
        If chkFired.Checked Then _worker.date_fired = dtpFired.Value.Date Else _worker.Setdate_firedNull()
        ' Setting DialogResult closes the modal card, so EditWorker returns True.
        DialogResult = DialogResult.OK
    End Sub
End Class
End Namespace
