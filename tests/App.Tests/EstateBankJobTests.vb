Imports System.Windows.Forms
Imports CreditorClaims
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Interop
Imports GALRIRIX.GARTARO.UIBase
Imports GARTARO.Data.CS.Debtor.Forms
Imports GARTARO.Data.CS.Debtor.Model

' The debtor's bank accounts and money in the estate (the account card, the cash item's card, the
' 1C money import) and the financial analyses' refinancing rate, through the program's own forms.
Public Class EstateBankJobTests
    Implements IClassFixture(Of DatabaseFixture), IDisposable

    Private ReadOnly _view As New GALRIRIX.Common.UI.Base.BaseView()
    Private ReadOnly _manProcId As Guid = Guid.NewGuid()
    Private ReadOnly _deptorId As Guid = Guid.NewGuid()
    Private ReadOnly _mark As String = Guid.NewGuid().ToString("N").Substring(0, 8)

    Public Sub New(ByVal fixture As DatabaseFixture)
        EstateAccountingJobTests.ChosenProcedure(_view, _manProcId, _deptorId)
        RegistryJobTests.Joined(Of MainMenuController)(New RegistryJobTests.MainView() With {.State = _view.State})
    End Sub

    ' The controller a test joined leaves the program's shared state as it found it.
    Public Sub Dispose() Implements IDisposable.Dispose
        RegistryJobTests.Unjoined()
    End Sub

    ' The item's card reopened (the estate's "Открыть", ItemController.EditItem) with no window (an
    ' error) over it, then saved unchanged (OK): its sum, the account chosen, whether OK can be pressed.
    Private Function Reopened(ByVal item As ItemListDS.ItemListRow) As String
        Dim seen As New List(Of String)
        Using card As New ItemEditForm(item.item_id, item.group_id, _manProcId)
            ProcedureJobTests.ClosingWindows(Sub() card.Show(), Sub(f) seen.Add(f.Text))
            Assert.Empty(seen)
            Reopened = String.Join(" ", Double.Parse(LookupImportJobTests.Find(Of TextBox)(card, "txtSum").Text), LookupImportJobTests.Find(Of ListBox)(card, "lstAccount").Text, LookupImportJobTests.Find(Of Button)(card, "btnOk").Enabled)
            LookupImportJobTests.Find(Of Button)(card, "btnOk").PerformClick()
        End Using
    End Function

    ' Runs the work while the debtor's account card it opens (FormDebtorAccount) gets the number
    ' typed and a new bank chosen, typed in the bank's card its "..." opens (name, then the BIC and
    ' correspondent account in the fields the 1C import reads), and is confirmed.
    Friend Shared Sub TypingAccount(ByVal work As System.Action, ByVal number As String, ByVal ParamArray bank As String())
        Dim failure As Exception = Nothing
        EstateGroupJobTests.Acting(work,
                                   Sub(f)
                                       Dim fields = f.Controls(0).Controls
                                       If TypeOf f Is CreditorContactDialog Then
                                           For i = 0 To bank.Length - 1
                                               fields.OfType(Of TextBox)().ElementAt(i).Text = bank(i)
                                           Next
                                           f.AcceptButton.PerformClick()
                                       ElseIf TypeOf f Is FormDebtorAccount Then
                                           ' The bank's card is modal over the account's: pressed after the timer's turn.
                                           fields.OfType(Of TextBox)().First().Text = number
                                           f.BeginInvoke(Sub()
                                                             Try
                                                                 fields.OfType(Of FlowLayoutPanel)().First().Controls.OfType(Of Button)().Single().PerformClick()
                                                                 f.AcceptButton.PerformClick()
                                                             Catch ex As Exception
                                                                 failure = ex
                                                                 f.Close()
                                                             End Try
                                                         End Sub)
                                       End If
                                   End Sub)
        If failure IsNot Nothing Then Throw New Exception("The account's card failed", failure)
    End Sub

    ' A new account of the debtor as the banks' list registers it (its new account, FormDebtorAccount).
    Private Shared Sub RegisterAccount(ByVal number As String, ByVal ParamArray bank As String())
        Dim banks As New BankGrid()
        banks.LoadData()
        Using card = banks.CreateDialogNewObject()
            TypingAccount(Sub() card.ShowDialog(), number, bank)
            Assert.Equal(DialogResult.OK, card.DialogResult)
        End Using
    End Sub

    ' A new account of the debtor (the banks' list's new account) is stored with the bank chosen;
    ' cash entered in the group of cash desk and accounts, which lists that account, is reopened
    ' with its sum and OK enabled.
    <Fact>
    Public Sub AccountIsStoredWithTheBankChosenAndCashReopens()
        Dim bankName = "Банк " & _mark
        CardJobTests.AsLoggedIn(
            Sub()
                RegisterAccount("40702810900000000001", bankName)
                Dim account = DeptorAccountBO.GetByDeptorId(_deptorId).DeptorAccount.Single()
                Assert.Equal({"40702810900000000001", bankName}, {account.account, account.bank_fullname})
                Assert.Equal(DBCommon.GetGuid(DBCommon.ContactType.Bank), ContactBO.GetById(account.account_contact_id).Contact.Single().type_id)

                Using card As New ItemEditForm(Guid.Empty, Guid.Empty, _manProcId)
                    ProcedureJobTests.ClosingWindows(Sub() card.Show())
                    Dim groups = LookupImportJobTests.Find(Of ComboBox)(card, "comboGroups")
                    groups.SelectedIndex = groups.Items.IndexOf("Денежные средства в кассе и на счетах")
                    LookupImportJobTests.Find(Of ComboBox)(card, "comboType6Types").SelectedIndex = 0
                    LookupImportJobTests.Find(Of TextBox)(card, "txtName").Text = "Касса"
                    LookupImportJobTests.Find(Of TextBox)(card, "txtSum").Text = "25000"
                    LookupImportJobTests.Find(Of Button)(card, "btnOk").PerformClick()
                End Using
                Assert.Equal("25000  True", Reopened(ItemListBO.GetList(_manProcId).ItemList.Single()))
            End Sub)
    End Sub

    ' A new account registered from a money item's card ("Зарегистрировать новый счёт...",
    ' FormDebtorAccount) is stored with its number and bank; the item saved with it reopens showing
    ' that account, with OK enabled.
    <Fact>
    Public Sub AccountRegisteredFromTheItemIsStored()
        Dim bankName = "Банк " & _mark
        CardJobTests.AsLoggedIn(
            Sub()
                Using card As New ItemEditForm(Guid.Empty, Guid.Empty, _manProcId)
                    ProcedureJobTests.ClosingWindows(Sub() card.Show())
                    Dim groups = LookupImportJobTests.Find(Of ComboBox)(card, "comboGroups")
                    groups.SelectedIndex = groups.Items.IndexOf("Денежные средства в кассе и на счетах")
                    LookupImportJobTests.Find(Of ComboBox)(card, "comboType6Types").SelectedIndex = 1
                    TypingAccount(Sub() LookupImportJobTests.Find(Of ListBox)(card, "lstAccount").SelectedIndex = 0, "40702810900000000003", bankName)
                    LookupImportJobTests.Find(Of TextBox)(card, "txtSum").Text = "7000"
                    LookupImportJobTests.Find(Of Button)(card, "btnOk").PerformClick()
                End Using
                Dim account = DeptorAccountBO.GetByDeptorId(_deptorId).DeptorAccount.Single()
                Assert.Equal({"40702810900000000003", bankName}, {account.account, account.bank_fullname})
                Dim item = ItemListBO.GetList(_manProcId).ItemList.Single()
                Using card As New ItemEditForm(item.item_id, item.group_id, _manProcId)
                    ProcedureJobTests.ClosingWindows(Sub() card.Show())
                    Assert.Equal({"40702810900000000003 - " & bankName, "True"},
                                 {LookupImportJobTests.Find(Of ListBox)(card, "lstAccount").Text, CStr(LookupImportJobTests.Find(Of Button)(card, "btnOk").Enabled)})
                End Using
            End Sub)
    End Sub

    ' A new account chosen in a transaction's card ("Создать..." among the debtor's accounts) is
    ' stored when confirmed. The card holds WPF: the lines of its handler (TransactionEditForm's
    ' OnAccountComboChanged) that open the account's card run here as written, on the set the card loads.
    <Fact>
    Public Sub AccountMadeForATransactionIsStored()
        Dim _managerProcId = _manProcId, _debtorAccountData = DeptorAccountBO.GetByManprocId(_manProcId)
        CardJobTests.AsLoggedIn(
            Sub()
                Dim debtorAccountForm As FormDebtorAccount
                Dim debtorAccountRow As DeptorAccountDS.DeptorAccountRow
                Dim bridge As New DebtorAccountBridge

                debtorAccountRow = DirectCast(_debtorAccountData.DeptorAccount.NewRow(), DeptorAccountDS.DeptorAccountRow)
                Dim manProcId As Guid = CType(GARTAROBaseController.Instance, MainMenuController).GARTAROState.ManProcId
                Dim manProc As ManagerProcedureDS.ManagerProcedureRow = BO.ManagerProcedureBO.GetByManProcId(_managerProcId).ManagerProcedure(0)
                debtorAccountForm = New FormDebtorAccount(LicenseService.License.license_id, GartaroState.MaxSupportDate, bridge, _debtorAccountData, manProcId, manProc.deptor_id, False)
                ' GetAccountType: no category chosen in the paired combo.
                debtorAccountRow.account_type = 0

                debtorAccountForm.DebtorBankAccount = DebtorAccountHelper.GetDebtorBankAccount(debtorAccountRow)
                Dim result As DialogResult
                TypingAccount(Sub() result = debtorAccountForm.ShowDialog(), "40702810900000000004", "Банк " & _mark)

                If result = Windows.Forms.DialogResult.OK Then
                    Dim createdRow = _debtorAccountData.DeptorAccount.FirstOrDefault(Function(row) row.deptor_account_id.ToString() = debtorAccountForm.DebtorBankAccount.DebtorBankAccountId)
                    debtorAccountRow = createdRow
                End If

                Dim stored = DeptorAccountBO.GetByDeptorId(_deptorId).DeptorAccount.Single()
                Assert.Equal({debtorAccountRow.deptor_account_id.ToString(), "40702810900000000004"}, {stored.deptor_account_id.ToString(), stored.account})
            End Sub)
    End Sub

    ' The 1C money import (Km_Import_1c, "Денежные средства" in its dialog) of an infobase with the
    ' cash desk's balance and the balances of two settlement accounts the debtor registered at his
    ' bank (its BIC and correspondent account typed in the bank's card for each): all three are
    ' stored in the import's money group, which the dialog offers, each account item with its account,
    ' and listed with their sums; each reopens in its card with its sum (and account) and OK enabled,
    ' and saved unchanged keeps its account. A second import stores nothing new.
    <Fact>
    Public Sub MoneyFrom1CIsStoredInItsGroup()
        Dim folder = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(folder)
        Dim infobase As New DataSet("ИнформационнаяБаза")
        infobase.Tables.Add("Перечисление.ГруппыОС").Columns.Add("Имя")
        infobase.Tables(0).Rows.Add("Здания")
        infobase.Tables.Add("Справочник.Банки").Columns.AddRange({New DataColumn("Код"), New DataColumn("Наименование"), New DataColumn("Адрес"), New DataColumn("Телефоны"), New DataColumn("КоррСчет")})
        infobase.Tables(1).Rows.Add("044525225", "Банк А " & _mark, "г. Москва", "", "30101810400000000225")
        infobase.Tables.Add("Справочник.БанковскиеСчета").Columns.AddRange({New DataColumn("Код"), New DataColumn("Наименование"), New DataColumn("Банк"), New DataColumn("НомерСчета")})
        infobase.Tables(2).Rows.Add("000001", "Расчетный счет", "Справочник.Банки:044525225", "40702810900000000001")
        infobase.Tables(2).Rows.Add("000002", "Счет для задатков", "Справочник.Банки:044525225", "40702810500000000002")
        infobase.Tables.Add("БухИтоги").Columns.AddRange({New DataColumn("Счет"), New DataColumn("Субконто"), New DataColumn("Дата"), New DataColumn("Сумма")})
        infobase.Tables(3).Rows.Add("50", "", "2024-01-10", "25000")
        infobase.Tables(3).Rows.Add("51", "Справочник.БанковскиеСчета:000001", "2024-01-10", "900000")
        infobase.Tables(3).Rows.Add("51", "Справочник.БанковскиеСчета:000002", "2024-01-10", "150000")
        infobase.WriteXml(IO.Path.Combine(folder, "infobase.xml"), XmlWriteMode.WriteSchema)
        Environment.SetEnvironmentVariable("V1CENTERPRISE_INFOBASE", folder)

        Dim groupName = ItemGroupBO.GetById(DBCommon.GetGuid(DBCommon.SystemItemGroups.daValuta)).ItemGroup.Single().name
        Dim import = Sub() EstateGroupJobTests.Acting(Sub() Call New Km_Import_1c(Nothing, _manProcId).Import(),
                                                      Sub(f)
                                                          If Not TypeOf f Is FormMassaImport1C Then Return
                                                          LookupImportJobTests.Find(Of ComboBox)(f, "ComboBoxKmImport").SelectedItem = "Денежные средства"
                                                          Dim group = LookupImportJobTests.Find(Of ComboBox)(f, "ComboBoxAssetGroup")
                                                          group.SelectedIndex = group.Items.Cast(Of DataRowView)().ToList().FindIndex(Function(r) CStr(r("name")) = groupName)
                                                          LookupImportJobTests.Find(Of TextBox)(f, "txtDate").Text = "31.01.2024"
                                                          LookupImportJobTests.Find(Of Button)(f, "btnOk").PerformClick()
                                                      End Sub)
        CardJobTests.AsLoggedIn(
            Sub()
                RegisterAccount("40702810900000000001", "Банк А " & _mark, "044525225", "30101810400000000225")
                RegisterAccount("40702810500000000002", "Банк А " & _mark, "044525225", "30101810400000000225")
                import()

                Dim accounts = DeptorAccountBO.GetByDeptorId(_deptorId).DeptorAccount
                Dim stored = Function() ItemListBO.GetByGroup(_manProcId, DBCommon.GetGuid(DBCommon.SystemItemGroups.daValuta)).ItemList.OrderBy(Function(i) i.name).ToList()
                Dim expected = {"Касса 25000 0 ", "Расчетный счет 900000 1 40702810900000000001", "Счет для задатков 150000 1 40702810500000000002"}
                Dim held = Function() stored().Select(Function(i) String.Join(" ", i.name, i.item_sum, i.type6, accounts.FirstOrDefault(Function(a) Not i.IsbankNull AndAlso a.deptor_account_id = i.bank)?.account))
                Assert.Equal(expected, held())
                Dim rows = New ItemListState(New GALRIRIX.Common.UI.Base.BaseView()).DataSource.Rows.Cast(Of DataRow)()
                Assert.Equal({"Касса 25000 ", "Расчетный счет 900000 ", "Счет для задатков 150000 "}.Select(Function(r) r & groupName),
                             rows.Select(Function(r) String.Join(" ", r("name"), r("item_sum"), r("g_name"))).OrderBy(Function(r) r))
                Dim bank = " - " & accounts(0).bank_fullname & " True"
                Assert.Equal({"25000  True", "900000 40702810900000000001" & bank, "150000 40702810500000000002" & bank}, stored().Select(AddressOf Reopened))
                Assert.Equal(expected, held())

                import()
                Assert.Equal(3, ItemListBO.GetList(_manProcId).ItemList.Count)
            End Sub)
    End Sub

    ' A new analysis (the section's "Новый анализ", FinanalizDialog) with no refinancing rate is
    ' refused as one with a rate that is no number: the dialog stays open, nothing is stored.
    <Fact>
    Public Sub EmptyRateIsRefused()
        For Each typed In {"семь", ""}
            Using dialog As New MailIn.FinanalizDialog(Guid.Empty, _manProcId, Guid.Empty)
                dialog.Show()
                LookupImportJobTests.Find(Of TextBox)(dialog, "txtRate").Text = typed
                LookupImportJobTests.Find(Of Button)(dialog, "btnOk").PerformClick()
                Assert.Equal(DialogResult.None, dialog.DialogResult)
            End Using
        Next
        Assert.Empty(FinanalizBO.GetList(_manProcId).Finanaliz)
    End Sub

    ' The analyses' list (the section's grid, FinancialAnalysisControl, over FinanalizState) shows
    ' the refinancing rate of an analysis as it was typed in its dialog: 7,5.
    <Fact>
    Public Sub AnalysesListShowsTheRateTyped()
        CardJobTests.AsLoggedIn(
            Sub()
                Using dialog As New MailIn.FinanalizDialog(Guid.Empty, _manProcId, Guid.Empty)
                    dialog.Show()
                    LookupImportJobTests.Find(Of TextBox)(dialog, "txtRate").Text = "7,5"
                    LookupImportJobTests.Find(Of Button)(dialog, "btnOk").PerformClick()
                End Using
                Dim listed = New FinanalizState(New GALRIRIX.Common.UI.Base.BaseView()).DataSource.Rows.Cast(Of DataRow)().Single()
                Assert.Equal("7,5", CStr(listed("rate_percent")))
            End Sub)
    End Sub

End Class
