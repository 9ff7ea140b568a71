Imports GALRIRIX.GARTARO.Data.BO

Namespace CreditorClaims
''' <summary>
''' The final report of a procedure to the Fedresurs register: the manager chooses how the
''' procedure ended (a plain completion, with the transactions found invalid, or with the manager
''' released or removed); after OK the message of that kind is prepared.
''' </summary>
Public Class FormFinalReport
    Inherits Form

    Private ReadOnly _manProcId As Guid
    Private ReadOnly _debtorId As Guid
    Private ReadOnly _procedureId As Guid
    Private ReadOnly _completion As New RadioButton With {.Text = "Завершение процедуры", .Checked = True, .AutoSize = True}
    Private ReadOnly _invalidity As New RadioButton With {.Text = "Завершение процедуры и признание сделок недействительными", .AutoSize = True}
    Private ReadOnly _release As New RadioButton With {.Text = "Освобождение арбитражного управляющего", .AutoSize = True}
    Private ReadOnly _removal As New RadioButton With {.Text = "Отстранение арбитражного управляющего", .AutoSize = True}

    Public Sub New(ByVal manProcId As Guid, ByVal debtorId As Guid, ByVal procedureId As Guid)
        _manProcId = manProcId
        _debtorId = debtorId
        _procedureId = procedureId
        Text = "Отчет о результатах процедуры"
        StartPosition = FormStartPosition.CenterParent
        AutoSize = True
        AutoSizeMode = AutoSizeMode.GrowAndShrink
        Dim panel As New FlowLayoutPanel With {.FlowDirection = FlowDirection.TopDown, .AutoSize = True, .Padding = New Padding(8)}
        Dim ok As New Button With {.Text = "Подготовить сообщение", .AutoSize = True, .DialogResult = DialogResult.OK}
        panel.Controls.AddRange({_completion, _invalidity, _release, _removal, ok})
        AcceptButton = ok
        Controls.Add(panel)
    End Sub

    Public Sub OpenHelperAndReportOnEFRSB()
        Dim managerId = ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0).manager_id
        GALRIRIX.GARTARO.Interop.Efir.DoEfirCompletionOfProceduresMessage(managerId, _procedureId, _debtorId, Owner, _invalidity.Checked, _release.Checked, _removal.Checked)
    End Sub
End Class
End Namespace
