' Edits one accounting group of a procedure in a modal form whose controls are all built in code.
' The constructor chooses new or existing from the id, loads the row into _accounts and fills the
' controls from it. OkClick validates the input, writes the controls back into that row and saves
' it through AccountBO. If the save fails, the dialog stays open.
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GARTARO.Domain

Namespace CreditorClaims
''' <summary>
''' The card of an accounting group (Account) of a procedure: its name, group, notes, whether it goes
''' into the reports and is the main one; a new group gets its start balance. Guid.Empty as the
''' account makes a new one. OK saves and returns DialogResult.OK.
''' </summary>
Public Class AccountDialog
    Inherits Form

    ''' <summary>
    ''' A name's position in this array is the number stored in account_group: the constructor
    ''' selects by the stored number and OkClick saves SelectedIndex. Reordering the array therefore
    ''' changes what saved groups mean.
    ''' </summary>
    Private Shared ReadOnly GroupNames As String() = {"Собственные средства управляющего", "Основной счёт должника",
        "Касса", "Залоговый счёт", "Задатки", "Специальный счёт (ЭС)", "Счёт ОЛС"}

    Private ReadOnly _accounts As AccountDS
    Private ReadOnly _account As AccountDS.AccountRow
    Private ReadOnly _isNew As Boolean
    Private ReadOnly _nameBox As New TextBox With {.Width = 300}
    Private ReadOnly _notesBox As New TextBox With {.Width = 300, .Multiline = True, .Height = 60}
    Private ReadOnly _groupBox As New ComboBox With {.Width = 300, .DropDownStyle = ComboBoxStyle.DropDownList}
    Private ReadOnly _balanceBox As New TextBox With {.Width = 120, .Text = "0"}
    Private ReadOnly _inReportBox As New CheckBox With {.Text = "Включать в отчёты", .AutoSize = True}
    Private ReadOnly _mainBox As New CheckBox With {.Text = "Основной счёт", .AutoSize = True}

    Public Sub New(ByVal accountId As Guid, ByVal manProcId As Guid)
        _isNew = accountId = Guid.Empty
        If _isNew Then
            _accounts = New AccountDS()
            ' A new row goes into the Account table only in OkClick, so cancelling leaves
            ' _accounts as it was.
            _account = AccountBO.NewAccountRow(_accounts)
            _account.manproc_id = manProcId
            _account.account_group = CInt(AccountingGroupsEnum.MainAccount)
        Else
            _accounts = AccountBO.GetById(accountId)
            _account = _accounts.Account(0)
        End If
        Text = If(_isNew, "Новая учётная группа", "Учётная группа")
        StartPosition = FormStartPosition.CenterParent
        FormBorderStyle = FormBorderStyle.FixedDialog
        MinimizeBox = False : MaximizeBox = False
        _groupBox.Items.AddRange(GroupNames)
        _nameBox.Text = DBCommon.StringDBValue(_account, "account_name", DBCommon.DBTypeEnum.Str)
        _notesBox.Text = DBCommon.StringDBValue(_account, "notes", DBCommon.DBTypeEnum.Str)
        ' A null group selects the first name, and a larger stored number is clamped to the last
        ' one: with seven names, 9 selects index 6.
        _groupBox.SelectedIndex = If(_account.Isaccount_groupNull, 0, Math.Min(_account.account_group, GroupNames.Length - 1))
        _inReportBox.Checked = _account.inreport
        _mainBox.Checked = _account.is_main
        ' Only a new group takes a start balance; for an existing one the box is disabled and
        ' OkClick never parses it, so the balance stays 0.
        _balanceBox.Enabled = _isNew

        Dim table As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2, .AutoSize = True, .Padding = New Padding(8)}
        ' With two columns the panel fills each row left to right, so a label sits in column 0 and
        ' its control beside it. After the loop, the two check boxes share one row and the two
        ' buttons the next.
        For Each pair In {New Object() {"Наименование", _nameBox}, New Object() {"Группа", _groupBox}, New Object() {"Начальный остаток", _balanceBox}, New Object() {"Примечание", _notesBox}}
            table.Controls.Add(New Label With {.Text = CStr(pair(0)), .AutoSize = True, .Anchor = AnchorStyles.Left})
            table.Controls.Add(CType(pair(1), Control))
        Next
        table.Controls.Add(_inReportBox)
        table.Controls.Add(_mainBox)
        Dim okButton As New Button With {.Text = "OK"}
        Dim cancelButton As New Button With {.Text = "Отмена", .DialogResult = DialogResult.Cancel}
        AddHandler okButton.Click, AddressOf OkClick
        table.Controls.Add(okButton)
        table.Controls.Add(cancelButton)
        Controls.Add(table)
        ' Enter runs OkClick, while Esc closes with Cancel through the button's DialogResult and
        ' saves nothing.
        AcceptButton = okButton : Me.CancelButton = cancelButton
        AutoSize = True : AutoSizeMode = AutoSizeMode.GrowAndShrink
    End Sub

    Private Sub OkClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim balance As Decimal
        If _nameBox.Text.Trim() = "" Then
            MessageBox.Show(Me, "Укажите наименование учётной группы", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        If _isNew AndAlso Not Decimal.TryParse(_balanceBox.Text, balance) Then
            MessageBox.Show(Me, "Начальный остаток должен быть числом", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        _account.account_name = _nameBox.Text.Trim()
        _account.notes = _notesBox.Text
        _account.account_group = _groupBox.SelectedIndex
        _account.inreport = _inReportBox.Checked
        _account.is_main = _mainBox.Checked
        Try
            If _isNew Then
                _accounts.Account.AddAccountRow(_account)
                AccountBO.Create(_accounts, balance)
            Else
                AccountBO.Update(_accounts)
            End If
            ' Runs only after the save succeeded, so a failed save never changes which account is
            ' main.
            If _account.is_main Then AccountBO.SetMainAccount(_account.account_id)
            ' Setting DialogResult closes the modal dialog; an exception skips this line and shows
            ' the message instead.
            DialogResult = DialogResult.OK
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
End Class
End Namespace
