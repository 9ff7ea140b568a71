' Shows a procedure's registration data in editable fields and, on Register, writes the edits back
' into the CourtProcedureInfo given to it, which CourtProcInfo exposes. The constructor fills the
' fields from that object. It sets the manager id on the object at once and gives it an empty
' debtor when it has none. Back and Register each set NextAction before closing. Cancel closes
' with Cancel and leaves NextAction at None, so the caller reads NextAction together with
' DialogResult.
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Domain.Procedures
Imports GARTARO.Domain

Namespace CreditorClaims
''' <summary>
''' The last step of a procedure's registration (ProcedureRegistrar): the procedure's data to save,
''' as found in the list or typed in. A procedure from the list (skipChanged False) keeps the
''' debtor's identifiers and case number it came with. NextAction tells how the form ended: back to
''' the list, or register; both close with OK.
''' </summary>
Public Class ProcedureCreateForm
    Inherits Form

    Public ReadOnly Property CourtProcInfo As CourtProcedureInfo
    Public Property NextAction As FormStep = FormStep.None
    Friend ReadOnly btnRegister As New Button() With {.Text = "Зарегистрировать", .AutoSize = True}

    Friend ReadOnly cmbProcedureType As New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 320}
    Friend ReadOnly txtShortName As New TextBox() With {.Width = 320}
    Friend ReadOnly txtFullName As New TextBox() With {.Width = 320}
    Friend ReadOnly txtInn As New TextBox() With {.Width = 160}
    Friend ReadOnly txtOgrn As New TextBox() With {.Width = 160}
    Friend ReadOnly txtSnils As New TextBox() With {.Width = 160}
    Friend ReadOnly txtAddress As New TextBox() With {.Width = 320}
    Friend ReadOnly txtCaseNumber As New TextBox() With {.Width = 160}
    Friend ReadOnly txtOrderDate As New TextBox() With {.Width = 160}
    Friend ReadOnly txtCourt As New TextBox() With {.Width = 320}
    Friend ReadOnly txtJudge As New TextBox() With {.Width = 320}
    Friend ReadOnly txtNextSession As New TextBox() With {.Width = 160}

    Public Sub New(info As CourtProcedureInfo, managerId As Guid, skipChanged As Boolean, skipExchange As Boolean)
        CourtProcInfo = info
        ' This is set in the constructor, so the manager id is on the info even if the user then
        ' cancels.
        info.ManagerId = managerId
        If info.Debtor Is Nothing Then info.Debtor = New CourtDebtorInfo()
        ' Every procedure type except the one DBCommon gives for ManagerProcedureType.Temp is
        ' offered. The rows themselves are the combo items, and DisplayMember shows their name
        ' column.
        Dim types = ProcedureBO.GetAll().Procedure.Where(Function(p) p.procedure_id <> DBCommon.GetGuid(DBCommon.ManagerProcedureType.Temp)).ToList()
        cmbProcedureType.DisplayMember = "name"
        cmbProcedureType.Items.AddRange(types.ToArray())
        ' When info.ProcedureType matches none of the listed types, nothing is selected, and
        ' Register refuses until a type is picked.
        cmbProcedureType.SelectedItem = types.FirstOrDefault(Function(p) p.procedure_id = info.ProcedureType)
        txtShortName.Text = info.Debtor.ShortName
        txtFullName.Text = info.Debtor.FullName
        txtInn.Text = info.Debtor.Inn
        txtOgrn.Text = info.Debtor.Ogrn
        txtSnils.Text = info.Debtor.Snils
        If info.Debtor.Address IsNot Nothing Then txtAddress.Text = info.Debtor.Address.AddressString
        txtCaseNumber.Text = info.OrderNumber
        txtOrderDate.Text = info.OrderDate
        txtCourt.Text = info.CourtName
        txtJudge.Text = info.JudgeName
        txtNextSession.Text = info.NextSessionDate
        ' ReadOnly is Not skipChanged, so with skipChanged False these four boxes are locked.
        ' OnRegister still copies their unchanged text back.
        For Each box In {txtInn, txtOgrn, txtSnils, txtCaseNumber}
            box.ReadOnly = Not skipChanged
        Next

        Dim fields As New TableLayoutPanel() With {.ColumnCount = 2, .AutoSize = True, .Dock = DockStyle.Top}
        ' The notice takes row 0, which is why the captions and inputs start at row 1. Without
        ' skipExchange, row 0 is left unused.
        If skipExchange Then fields.Controls.Add(New Label() With {.AutoSize = True, .Text = "Данные из картотеки не загружены, заполните сведения о процедуре."}, 0, 0)
        Dim captions = {"Тип процедуры", "Должник", "Полное наименование", "ИНН", "ОГРН", "СНИЛС", "Адрес", "Номер дела", "Дата судебного акта", "Суд", "Судья", "Следующее заседание"}
        ' Captions and inputs pair by index, so both arrays must keep the same order and length.
        Dim inputs As Control() = {cmbProcedureType, txtShortName, txtFullName, txtInn, txtOgrn, txtSnils, txtAddress, txtCaseNumber, txtOrderDate, txtCourt, txtJudge, txtNextSession}
        For i = 0 To captions.Length - 1
            fields.Controls.Add(New Label() With {.AutoSize = True, .Text = captions(i)}, 0, i + 1)
            fields.Controls.Add(inputs(i), 1, i + 1)
        Next
        Dim buttons As New FlowLayoutPanel() With {.Dock = DockStyle.Bottom, .AutoSize = True, .FlowDirection = FlowDirection.RightToLeft}
        Dim btnCancel As New Button() With {.Text = "Отмена", .DialogResult = DialogResult.Cancel, .AutoSize = True}
        Dim btnBack As New Button() With {.Text = "К списку процедур", .AutoSize = True}
        AddHandler btnRegister.Click, AddressOf OnRegister
        ' Back closes with OK but copies nothing, so edits typed into the fields are not written
        ' to CourtProcInfo.
        AddHandler btnBack.Click, Sub()
                                      NextAction = FormStep.BackToSelectProcedure
                                      DialogResult = DialogResult.OK
                                  End Sub
        ' A RightToLeft flow puts the first control added, Cancel, at the right edge.
        buttons.Controls.AddRange(New Control() {btnCancel, btnRegister, btnBack})
        Controls.AddRange(New Control() {fields, buttons})
        CancelButton = btnCancel
        Text = "Регистрация процедуры"
        AutoSize = True
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
    End Sub

    ''' <summary>
    ''' Checks that a type is picked and a debtor name is typed; if either is missing it warns and
    ''' the form stays open. Otherwise it copies every field, trimmed, into CourtProcInfo and closes
    ''' with NextAction RegisterProcedure.
    ''' </summary>
    Private Sub OnRegister(sender As Object, e As EventArgs)
        Dim procedureType = TryCast(cmbProcedureType.SelectedItem, ProcedureDS.ProcedureRow)
        If procedureType Is Nothing OrElse String.IsNullOrWhiteSpace(txtShortName.Text) Then
            GALRIRIX.GARTARO.Common.Alert.Warning(Me, "Укажите тип процедуры и должника.")
            Return
        End If
        With CourtProcInfo
            .ProcedureType = procedureType.procedure_id
            .Debtor.ShortName = txtShortName.Text.Trim()
            .Debtor.FullName = txtFullName.Text.Trim()
            .Debtor.Inn = txtInn.Text.Trim()
            .Debtor.Ogrn = txtOgrn.Text.Trim()
            .Debtor.Snils = txtSnils.Text.Trim()
            ' A citizen's surname, name and patronymic are the words of the name typed in.
            If DBCommon.ProcedureForPhysical(procedureType.procedure_id) Then
                Dim fio = GALRIRIX.GARTARO.Common.StringUtils.GetFioAndType(.Debtor.ShortName)
                ' The first element of what GetFioAndType returns is skipped. For example, {t, A,
                ' B, C, D} gives last name A, first name B and middle name "C D". A result of {t,
                ' A} gives a first name of Nothing and an empty middle name.
                .Debtor.LastName = fio.ElementAtOrDefault(1)
                .Debtor.FirstName = fio.ElementAtOrDefault(2)
                .Debtor.MiddleName = String.Join(" ", fio.Skip(3))
            End If
            ' The address is parsed again only when none is set or its text was edited, so an
            ' unchanged address keeps its parsed parts.
            If .Debtor.Address Is Nothing OrElse .Debtor.Address.AddressString <> txtAddress.Text.Trim() Then
                .Debtor.Address = ProcedureSelectionForm.ParseProcedureAddress(txtAddress.Text.Trim())
            End If
            .OrderNumber = txtCaseNumber.Text.Trim()
            .OrderDate = txtOrderDate.Text.Trim()
            ' A court renamed by hand no longer matches the stored court id, so the id is cleared.
            ' The comparison must run before the new name is assigned.
            If .CourtName <> txtCourt.Text.Trim() Then .CourtID = Guid.Empty
            .CourtName = txtCourt.Text.Trim()
            .JudgeName = txtJudge.Text.Trim()
            .NextSessionDate = txtNextSession.Text.Trim()
        End With
        NextAction = FormStep.RegisterProcedure
        DialogResult = DialogResult.OK
    End Sub
End Class
End Namespace
