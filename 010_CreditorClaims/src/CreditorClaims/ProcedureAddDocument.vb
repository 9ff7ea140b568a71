Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data.BO

Namespace CreditorClaims
''' <summary>
''' Makes an action of the user's own for the procedure: its name and, when ticked, the deadline.
''' The action is planned for the current manager's procedure of the debtor only.
''' </summary>
Public Class ProcedureAddDocument
    Inherits Form

    Private ReadOnly _procedureId As Guid
    Private ReadOnly _debtorId As Guid
    Private ReadOnly _name As New TextBox() With {.Location = New Point(120, 12), .Width = 330}
    Private ReadOnly _deadline As New DateTimePicker() With {.Format = DateTimePickerFormat.Short, .ShowCheckBox = True, .Checked = False, .Location = New Point(120, 42), .Width = 130}

    ''' <summary>section: the section it is made from; actionId/isNew: a new action (Guid.Empty, True) is the only kind made here.</summary>
    Public Sub New(ByVal section As String, ByVal procedureId As Guid, ByVal debtorId As Guid, ByVal actionId As Guid, ByVal isNew As Boolean)
        _procedureId = procedureId
        _debtorId = debtorId
        Dim btnOk As New Button() With {.Text = "OK", .Location = New Point(294, 80)}
        Dim btnCancel As New Button() With {.Text = "Отмена", .DialogResult = DialogResult.Cancel, .Location = New Point(375, 80)}
        AddHandler btnOk.Click, AddressOf OkClick
        Controls.AddRange(New Control() {New Label() With {.Text = "Мероприятие:", .Location = New Point(12, 15), .AutoSize = True}, _name,
                                         New Label() With {.Text = "Срок:", .Location = New Point(12, 45), .AutoSize = True}, _deadline, btnOk, btnCancel})
        AcceptButton = btnOk
        CancelButton = btnCancel
        Text = "Создать мероприятие"
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ClientSize = New Size(464, 115)
        StartPosition = FormStartPosition.CenterParent
    End Sub

    Private Sub OkClick(sender As Object, e As EventArgs)
        If String.IsNullOrWhiteSpace(_name.Text) Then
            Alert.Warning(Me, "Укажите название мероприятия.")
            Return
        End If
        Dim manProcId As Guid = ManagerProcedureBO.GetManProcID(GartaroState.Manager_ID, _procedureId, _debtorId)
        Dim actionId = ActionBO.InsertCustom(_procedureId, manProcId, _name.Text.Trim(), If(_deadline.Checked, _deadline.Value.Date, CType(Nothing, Date?)))
        ' A deadline puts the action into the scheduler, as the action's card does when it sets one.
        If _deadline.Checked Then AppointmentBO.UpdateAppointmentByAction(manProcId, actionId, ActionStatusBO.GetByID(manProcId, actionId).ActionStatus(0), GartaroState.CurrentUser)
        DialogResult = DialogResult.OK
    End Sub
End Class
End Namespace
