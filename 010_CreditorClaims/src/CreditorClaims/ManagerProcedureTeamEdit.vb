' Edits one team record of a manager's procedure in a modal form. The constructor either loads the
' record by id or adds a new row for the procedure, then builds the labelled controls; filling
' them waits for Load, where ShowRow runs. OnOk copies the controls back into the same row, saves
' the data set and re-reads the record into Result before closing with OK. ShowRow and OnOk mirror
' each other: each column read in one is written in the other with the same encoding.
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO

Namespace CreditorClaims
''' <summary>
''' The properties of a specialist the manager engages in a procedure (Guid.Empty: a new one): the
''' contact, the contract, its start and end, and the payment. OK saves the record; Result then
''' holds it as stored (with the contact's name).
''' </summary>
Public Class ManagerProcedureTeamEdit
    Inherits Form

    Private ReadOnly _data As ManagerProcedureTeamDS
    Private ReadOnly _row As ManagerProcedureTeamDS.ManagerProcedureTeamRow
    Private ReadOnly _contact As New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 300}
    Private ReadOnly _contract As New TextBox() With {.Width = 300}
    ''' <summary>
    ''' The check box stands for the nullable date: unchecked means the column holds no date, both
    ''' when shown and when saved.
    ''' </summary>
    Private ReadOnly _start As New DateTimePicker() With {.Format = DateTimePickerFormat.Short, .ShowCheckBox = True}
    Private ReadOnly _paymentType As New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 300}
    Private ReadOnly _amount As New NumericUpDown() With {.DecimalPlaces = 2, .Maximum = 1000000000000D, .ThousandsSeparator = True, .Width = 150}
    Private ReadOnly _expiration As New DateTimePicker() With {.Format = DateTimePickerFormat.Short, .ShowCheckBox = True}
    Private ReadOnly _expirationDesc As New TextBox() With {.Width = 300}
    Private ReadOnly _description As New TextBox() With {.Width = 300, .Multiline = True, .Height = 60}

    Public Property Result As ManagerProcedureTeamDS

    Public Sub New(manprocId As Guid, teamId As Guid)
        _data = If(teamId = Guid.Empty, New ManagerProcedureTeamDS(), ManagerProcedureTeamBO.GetById(teamId))
        ' Count is zero both for a new record and for an id that GetById finds no row for; either
        ' way a fresh row tied to manprocId is added, so _row is always set afterwards.
        If _data.ManagerProcedureTeam.Count = 0 Then
            _row = ManagerProcedureTeamBO.NewManagerProcedureTeamRow(_data)
            _row.manproc_id = manprocId
            _data.ManagerProcedureTeam.AddManagerProcedureTeamRow(_row)
        Else
            _row = _data.ManagerProcedureTeam(0)
        End If

        _contact.DataSource = ContactBO.GetAll(Nothing).Contact
        _contact.DisplayMember = "ContactFullName"
        _contact.ValueMember = "contact_id"
        ' The item order is the stored code: payment_type holds the selected index as text, so
        ' reordering or inserting items changes the meaning of saved records.
        _paymentType.Items.AddRange({"Сумма", "Почасовая ставка", "В зависимости от выполненных работ, согласно актам", "В зависимости от оказанных услуг, согласно актам"})

        Dim layout As New TableLayoutPanel() With {.Dock = DockStyle.Fill, .ColumnCount = 2, .AutoSize = True, .Padding = New Padding(8)}
        For Each pair In New List(Of KeyValuePair(Of String, Control)) From {
                New KeyValuePair(Of String, Control)("Специалист:", _contact), New KeyValuePair(Of String, Control)("Договор:", _contract),
                New KeyValuePair(Of String, Control)("Дата заключения:", _start), New KeyValuePair(Of String, Control)("Вид оплаты:", _paymentType),
                New KeyValuePair(Of String, Control)("Сумма:", _amount), New KeyValuePair(Of String, Control)("Окончание:", _expiration),
                New KeyValuePair(Of String, Control)("Окончание (текстом):", _expirationDesc), New KeyValuePair(Of String, Control)("Описание:", _description)}
            ' The two-column panel fills row by row, so each label lands in the left column with
            ' its control beside it.
            layout.Controls.Add(New Label() With {.Text = pair.Key, .AutoSize = True, .Anchor = AnchorStyles.Left})
            layout.Controls.Add(pair.Value)
        Next
        Dim btnOk As New Button() With {.Text = "OK"}
        AddHandler btnOk.Click, AddressOf OnOk
        DialogLayout.AddButtons(Me, btnOk, layout)
        Text = "Свойства привлеченного специалиста"
        ClientSize = New Size(480, 380)
        StartPosition = FormStartPosition.CenterParent
        ' A data-bound ComboBox gets its items only once it has a binding context from its form,
        ' so setting SelectedValue before Load would find no match.
        AddHandler Load, AddressOf ShowRow
    End Sub

    Private Sub ShowRow(sender As Object, e As EventArgs)
        If Not _row.Iscontact_idNull() Then _contact.SelectedValue = _row.contact_id Else _contact.SelectedIndex = -1
        _contract.Text = DBCommon.StringDBValue(_row, "contract")
        _start.Checked = Not _row.Isstarting_dateNull()
        If _start.Checked Then _start.Value = _row.starting_date
        ' A null payment type shows the first item; otherwise the stored text is turned back into
        ' an index, e.g. "2" selects the third item.
        _paymentType.SelectedIndex = If(_row.Ispayment_typeNull(), 0, CInt(_row.payment_type))
        ' A null amount leaves the control at its initial 0.
        If Not _row.IsamountNull() Then _amount.Value = CDec(_row.amount)
        _expiration.Checked = Not _row.Isexpiration_dateNull()
        If _expiration.Checked Then _expiration.Value = _row.expiration_date
        _expirationDesc.Text = DBCommon.StringDBValue(_row, "expiration_desc")
        _description.Text = DBCommon.StringDBValue(_row, "description")
    End Sub

    Private Sub OnOk(sender As Object, e As EventArgs)
        ' SelectedValue is Nothing when no contact is selected (index -1); this is the only check
        ' before saving.
        If _contact.SelectedValue Is Nothing Then
            GALRIRIX.GARTARO.Common.Alert.Warning(Me, "Выберите специалиста.")
            Return
        End If
        _row.contact_id = CType(_contact.SelectedValue, Guid)
        DBCommon.SetDbValue(_row, "contract", _contract.Text)
        ' Only the date part is stored; the time the picker carries is dropped.
        DBCommon.SetDbValue(_row, "starting_date", If(_start.Checked, CObj(_start.Value.Date), Nothing))
        _row("payment_type") = CStr(_paymentType.SelectedIndex)
        ' The amount is written unconditionally, so a record that had none gets the control's
        ' value, 0 if untouched.
        _row.amount = _amount.Value
        DBCommon.SetDbValue(_row, "expiration_date", If(_expiration.Checked, CObj(_expiration.Value.Date), Nothing))
        DBCommon.SetDbValue(_row, "expiration_desc", _expirationDesc.Text)
        DBCommon.SetDbValue(_row, "description", _description.Text)
        ManagerProcedureTeamBO.Update(_data)
        ' Re-reading by team_id after Update makes Result hold the row as stored rather than the
        ' edited copy.
        Result = ManagerProcedureTeamBO.GetById(_row.team_id)
        DialogResult = DialogResult.OK
    End Sub
End Class
End Namespace
