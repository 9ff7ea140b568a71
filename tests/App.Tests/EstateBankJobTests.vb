Imports System.Windows.Forms
Imports CreditorClaims
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Interop

' The debtor's bank accounts and money in the estate (the account card, the cash item's card, the
' 1C money import) and the financial analyses' refinancing rate, through the program's own forms.
Public Class EstateBankJobTests
    Implements IClassFixture(Of DatabaseFixture)

    Private ReadOnly _view As New GALRIRIX.Common.UI.Base.BaseView()
    Private ReadOnly _manProcId As Guid = Guid.NewGuid()
    Private ReadOnly _deptorId As Guid = Guid.NewGuid()
    Private ReadOnly _mark As String = Guid.NewGuid().ToString("N").Substring(0, 8)

    Public Sub New(ByVal fixture As DatabaseFixture)
        EstateAccountingJobTests.ChosenProcedure(_view, _manProcId, _deptorId)
    End Sub

    ' The item's card reopened (the estate's "Открыть", ItemController.EditItem): its sum, and
    ' whether OK can be pressed.
    Private Function Reopened(ByVal item As ItemListDS.ItemListRow) As Tuple(Of Double, Boolean)
        Using card As New ItemEditForm(item.item_id, item.group_id, _manProcId)
            ProcedureJobTests.ClosingWindows(Sub() card.Show())
            Return Tuple.Create(Double.Parse(LookupImportJobTests.Find(Of TextBox)(card, "txtSum").Text), LookupImportJobTests.Find(Of Button)(card, "btnOk").Enabled)
        End Using
    End Function

    ' A new account of the debtor (the banks' list's new account, FormDebtorAccount) gets a new bank
    ' typed in the bank's card its "..." opens, and is stored with it; cash entered in the group of
    ' cash desk and accounts, which lists that account, is reopened with its sum and OK enabled.
    <Fact>
    Public Sub AccountIsStoredWithTheBankChosenAndCashReopens()
        Dim bankName = "Банк " & _mark
        CardJobTests.AsLoggedIn(
            Sub()
                Dim banks As New BankGrid(), failure As Exception = Nothing
                banks.LoadData()
                Using card = banks.CreateDialogNewObject()
                    EstateGroupJobTests.Acting(Sub() card.ShowDialog(),
                                               Sub(f)
                                                   Dim fields = f.Controls(0).Controls
                                                   If TypeOf f Is CreditorContactDialog Then
                                                       fields.OfType(Of TextBox)().First().Text = bankName
                                                       f.AcceptButton.PerformClick()
                                                   Else
                                                       ' The bank's card is modal over the account's: pressed after the timer's turn.
                                                       fields.OfType(Of TextBox)().First().Text = "40702810900000000001"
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
                    Assert.Equal(DialogResult.OK, card.DialogResult)
                End Using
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
                Assert.Equal(Tuple.Create(25000.0, True), Reopened(ItemListBO.GetList(_manProcId).ItemList.Single()))
            End Sub)
    End Sub

    ' The 1C money import (Km_Import_1c, "Денежные средства" in its dialog) of an infobase with the
    ' cash desk's balance and a bank account in its bank: the cash is stored in the import's money
    ' group, which the dialog offers, listed under it and reopened with its sum.
    <Fact>
    Public Sub MoneyFrom1CIsStoredInItsGroup()
        Dim folder = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(folder)
        Dim infobase As New DataSet("ИнформационнаяБаза")
        infobase.Tables.Add("Перечисление.ГруппыОС").Columns.Add("Имя")
        infobase.Tables(0).Rows.Add("Здания")
        infobase.Tables.Add("Справочник.Банки").Columns.AddRange({New DataColumn("Код"), New DataColumn("Наименование"), New DataColumn("Адрес"), New DataColumn("Телефоны"), New DataColumn("КоррСчет")})
        infobase.Tables(1).Rows.Add("044525225", "Банк " & _mark, "г. Москва", "", "30101810400000000225")
        infobase.Tables.Add("Справочник.БанковскиеСчета").Columns.AddRange({New DataColumn("Код"), New DataColumn("Наименование"), New DataColumn("Банк"), New DataColumn("НомерСчета")})
        infobase.Tables(2).Rows.Add("000001", "Расчетный счет", "Справочник.Банки:044525225", "40702810900000000001")
        infobase.Tables.Add("БухИтоги").Columns.AddRange({New DataColumn("Счет"), New DataColumn("Субконто"), New DataColumn("Дата"), New DataColumn("Сумма")})
        infobase.Tables(3).Rows.Add("50", "", "2024-01-10", "25000")
        infobase.Tables(3).Rows.Add("51", "Справочник.БанковскиеСчета:000001", "2024-01-10", "900000")
        infobase.WriteXml(IO.Path.Combine(folder, "infobase.xml"), XmlWriteMode.WriteSchema)
        Environment.SetEnvironmentVariable("V1CENTERPRISE_INFOBASE", folder)

        Dim groupName = ItemGroupBO.GetById(DBCommon.GetGuid(DBCommon.SystemItemGroups.daValuta)).ItemGroup.Single().name
        CardJobTests.AsLoggedIn(
            Sub()
                EstateGroupJobTests.Acting(Sub() Call New Km_Import_1c(Nothing, _manProcId).Import(),
                                           Sub(f)
                                               If Not TypeOf f Is FormMassaImport1C Then Return
                                               LookupImportJobTests.Find(Of ComboBox)(f, "ComboBoxKmImport").SelectedItem = "Денежные средства"
                                               Dim group = LookupImportJobTests.Find(Of ComboBox)(f, "ComboBoxAssetGroup")
                                               group.SelectedIndex = group.Items.Cast(Of DataRowView)().ToList().FindIndex(Function(r) CStr(r("name")) = groupName)
                                               LookupImportJobTests.Find(Of TextBox)(f, "txtDate").Text = "31.01.2024"
                                               LookupImportJobTests.Find(Of Button)(f, "btnOk").PerformClick()
                                           End Sub)

                Dim item = ItemListBO.GetByGroup(_manProcId, DBCommon.GetGuid(DBCommon.SystemItemGroups.daValuta)).ItemList.Single()
                Assert.Equal({CObj("Касса"), 25000.0, 0}, {item.name, item.item_sum, item.type6})
                Dim rows = New ItemListState(New GALRIRIX.Common.UI.Base.BaseView()).DataSource.Rows.Cast(Of DataRow)()
                Assert.Equal({"Касса " & groupName}, rows.Select(Function(r) r("name") & " " & r("g_name")))
                Assert.Equal(Tuple.Create(25000.0, True), Reopened(item))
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
