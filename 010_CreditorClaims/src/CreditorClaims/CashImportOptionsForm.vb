' Collects the options of a cash import in a fixed dialog and hands them back through read-only
' properties once it closes. The constructor fills two combo boxes, one with the procedure's
' accounts and one with the debtor's bank accounts, and preselects the first item of each. The OK
' button closes the dialog only when a procedure account is chosen. After ShowDialog returns OK,
' the caller reads the period, the 1C account code and the two ids. The end date is widened to the
' last tick of its day.
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO

Namespace CreditorClaims
''' <summary>
''' The options of the cash import from 1C: the period, the 1C account whose entries are read (its
''' code, "51" by default), the program's account they go to and the debtor's bank account.
''' </summary>
Public Class CashImportOptionsForm
    Inherits Form

    ''' <summary>
    ''' Unless changed, the period starts on 1 January of the current year and ends today.
    ''' </summary>
    Private ReadOnly _start As New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Value = New Date(Date.Today.Year, 1, 1)}
    Private ReadOnly _end As New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Value = Date.Today}
    Private ReadOnly _account1C As New TextBox With {.Text = "51", .Width = 80}
    Private ReadOnly _account As New ComboBox With {.Width = 300, .DropDownStyle = ComboBoxStyle.DropDownList, .DisplayMember = "account_name"}
    Private ReadOnly _bankAccount As New ComboBox With {.Width = 300, .DropDownStyle = ComboBoxStyle.DropDownList, .DisplayMember = "account"}

    Public Sub New(ByVal manProcId As Guid)
        Text = "Импорт движения денежных средств из 1С"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        AutoSize = True
        AutoSizeMode = AutoSizeMode.GrowAndShrink
        _account.Items.AddRange(AccountBO.GetAll(manProcId).Account.Cast(Of Object)().ToArray())
        _bankAccount.Items.AddRange(DeptorAccountBO.GetByManprocId(manProcId).DeptorAccount.Cast(Of Object)().ToArray())
        ' Preselecting the first item lets OK pass at once whenever the procedure has any account.
        If _account.Items.Count > 0 Then _account.SelectedIndex = 0
        If _bankAccount.Items.Count > 0 Then _bankAccount.SelectedIndex = 0
        Dim ok As New Button With {.Text = "Импортировать", .AutoSize = True}
        AddHandler ok.Click, Sub()
                                 ' Without a procedure account there is nowhere to load the
                                 ' operations, so the dialog stays open and shows a warning.
                                 If _account.SelectedItem Is Nothing Then
                                     GALRIRIX.GARTARO.Common.Alert.Warning(Me, "Создайте счет процедуры, на который будут загружены операции.")
                                 Else
                                     DialogResult = DialogResult.OK
                                 End If
                             End Sub
        Dim cancel As New Button With {.Text = "Отмена", .AutoSize = True, .DialogResult = DialogResult.Cancel}
        Dim layout As New TableLayoutPanel With {.ColumnCount = 2, .AutoSize = True, .Padding = New Padding(8)}
        layout.Controls.AddRange({New Label With {.Text = "Начало периода", .AutoSize = True}, _start,
                                  New Label With {.Text = "Конец периода", .AutoSize = True}, _end,
                                  New Label With {.Text = "Счет 1С", .AutoSize = True}, _account1C,
                                  New Label With {.Text = "Счет процедуры", .AutoSize = True}, _account,
                                  New Label With {.Text = "Расчетный счет должника", .AutoSize = True}, _bankAccount, ok, cancel})
        Controls.Add(layout)
        CancelButton = cancel
    End Sub

    Public ReadOnly Property DateStart As Date
        Get
            Return _start.Value.Date
        End Get
    End Property

    Public ReadOnly Property DateEnd As Date
        Get
            ' Takes the end of the chosen day so that the period includes it: 15.03 becomes 15.03
            ' 23:59:59.9999999.
            Return _end.Value.Date.AddDays(1).AddTicks(-1)
        End Get
    End Property

    Public ReadOnly Property Account1CId As String
        Get
            Return _account1C.Text.Trim()
        End Get
    End Property

    Public ReadOnly Property AccountGARTAROId As Guid
        Get
            ' This is read after OK, when the check in the button handler has made sure an account
            ' is selected.
            Return CType(_account.SelectedItem, AccountDS.AccountRow).account_id
        End Get
    End Property

    Public ReadOnly Property AccountBankId As Guid
        Get
            ' When the procedure has no bank accounts, nothing is selected and Guid.Empty is
            ' returned.
            Return If(_bankAccount.SelectedItem Is Nothing, Guid.Empty, CType(_bankAccount.SelectedItem, DeptorAccountDS.DeptorAccountRow).deptor_account_id)
        End Get
    End Property
End Class
End Namespace
