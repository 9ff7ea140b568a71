Imports System.Reflection
Imports System.Windows.Forms
Imports CreditorClaims
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports Newtonsoft.Json.Linq

' The registry's and the accounting's jobs: the queue a new claim goes to, the current payments'
' totals, an accounting group, the mass repayment.
Public Class ClaimJobTests
    Implements IClassFixture(Of DatabaseFixture)

    Private ReadOnly _manProcId As Guid = Guid.NewGuid()

    Public Sub New(ByVal fixture As DatabaseFixture)
    End Sub

    ' A claim entered as the claim form saves it: the creditor's registry line, then the claim.
    Private Function RegisterClaim(ByVal creditor As String, ByVal queue As Byte, ByVal sum As Decimal) As Guid
        Dim contacts As New ContactDS()
        contacts.Contact.AddContactRow(ContactBO.NewContactRow(contacts))
        contacts.Contact(contacts.Contact.Count - 1).shortname = creditor
        Dim contactId = ContactBO.Create(contacts)
        Dim ds As New CreditorRegistryDS()
        Dim line = CreditorRegistryBO.NewCreditorRegistryRow(ds)
        line.manproc_id = _manProcId
        line.contact_id = contactId
        line.queue = queue
        line.part = 1
        line.creditor_no = CreditorRegistryBO.GetNextCreditorNumber(_manProcId, contactId, Nothing)
        line.number_line = CreditorRegistryBO.GetNextNumberLine(_manProcId, queue, 1, Guid.Empty, Nothing)
        ds.CreditorRegistry.AddCreditorRegistryRow(line)
        Dim claim = CreditorClaimBO.NewCreditorClaimRow(ds)
        claim.registry_id = line.registry_id
        claim.claim_no = CreditorClaimBO.GetNextNumber(_manProcId, Guid.Empty, queue, Nothing)
        claim.number_line = CreditorClaimBO.GetNextNumberLine(_manProcId, queue, 1, Guid.Empty, Nothing)
        claim.claim_sum = sum
        claim.include = True
        claim.date_in = New Date(2024, 1, 10)
        ds.CreditorClaim.AddCreditorClaimRow(claim)
        CreditorClaimBO.Create(ds, "", Nothing)
        Return claim.claim_id
    End Function

    Friend Shared Sub Click(ByVal link As LinkLabel)
        GetType(LinkLabel).GetMethod("OnLinkClicked", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(link, {New LinkLabelLinkClickedEventArgs(Nothing)})
    End Sub

    ' The registration dialog gives the queue and part of the link clicked: a builder's third
    ' queue is 10, a claim beyond the registry goes to 41..44, one before the liquidation quota
    ' to 50 (with the first queues shut); the fourth group is only a builder's.
    <Fact>
    Public Sub RegistrationDialogGivesQueueAndPart()
        Using form As New ClaimRegistrationForm(True)
            form.Show()
            Click(form.linkQ3P2)
            Assert.Equal({10, 2}, {CInt(form.GetSelectedQueue), CInt(form.GetSelectedPart)})
            form.cmbClaimType.SelectedValue = ClaimRegistrationForm.ClaimType.OutOfRegister
            Click(form.linkQ1P1)
            Assert.Equal({41, 1}, {CInt(form.GetSelectedQueue), CInt(form.GetSelectedPart)})
            form.cmbClaimType.SelectedValue = ClaimRegistrationForm.ClaimType.PriorLiquidationQuota
            Assert.False(form.linkQ1P1.Enabled)
            Assert.False(form.linkQ4P1.Enabled)
            Assert.Equal("Перед ликвидационной квотой", form.lblQueue3.Text)
            Click(form.linkQ3P1)
            Assert.Equal(50, CInt(form.GetSelectedQueue))
        End Using
        Using form As New ClaimRegistrationForm(False)
            form.Show()
            Assert.False(form.linkQ4P1.Visible)
            Click(form.linkQ3P1)
            Assert.Equal({3, 1}, {CInt(form.GetSelectedQueue), CInt(form.GetSelectedPart)})
        End Using
    End Sub

    Private Shared Function Field(Of T)(ByVal form As Form, ByVal name As String) As T
        Return CType(form.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form), T)
    End Function

    ' An accounting group opened in its card: saved with its start balance (its first income) and
    ' as the main one; edited later, it keeps that balance.
    <Fact>
    Public Sub AccountingGroupIsOpenedWithItsBalance()
        Using card As New AccountDialog(Guid.Empty, _manProcId)
            card.Show()
            Field(Of TextBox)(card, "_nameBox").Text = " Основной "
            Field(Of ComboBox)(card, "_groupBox").SelectedIndex = 1
            Field(Of TextBox)(card, "_balanceBox").Text = "1500"
            Field(Of CheckBox)(card, "_mainBox").Checked = True
            CType(card.AcceptButton, Button).PerformClick()
            Assert.Equal(DialogResult.OK, card.DialogResult)
        End Using
        Dim account = AccountBO.GetByGroupAndManprocId(_manProcId, CInt(GARTARO.Domain.AccountingGroupsEnum.DeptorAccount)).Account.Single()
        Assert.Equal("Основной", account.account_name)
        Assert.True(account.is_main)
        Assert.Equal(1500D, AccountBO.CalculateRestAmount(account.account_id, Date.MaxValue))
        Using card As New AccountDialog(account.account_id, _manProcId)
            card.Show()
            Assert.False(Field(Of TextBox)(card, "_balanceBox").Enabled)
            Field(Of TextBox)(card, "_nameBox").Text = "Основной счёт"
            CType(card.AcceptButton, Button).PerformClick()
        End Using
        Assert.Equal("Основной счёт", AccountBO.GetById(account.account_id).Account.Single().account_name)
        Assert.Equal(1500D, AccountBO.CalculateRestAmount(account.account_id, Date.MaxValue))
    End Sub

    ' The current payments are totalled queue by queue (1 to 5): the number of claims, their sum
    ' and what was paid on them.
    <Fact>
    Public Sub CurrentPaymentsAreTotalledByQueue()
        Dim light = RegisterClaim("ООО Свет", 11, 1000D)
        RegisterClaim("ООО Вода", 11, 500D)
        RegisterClaim("ИП Охрана", 13, 300D)
        Dim ds As New CreditorRegistryDS()
        Dim payment = CreditorClaimHistoryBO.NewCreditorClaimHistoryRow(ds)
        payment.claim_id = light
        payment.sum_paid = 400D
        payment.date_paid = New Date(2024, 3, 1)
        ds.CreditorClaimHistory.AddCreditorClaimHistoryRow(payment)
        CreditorClaimHistoryBO.Update(ds)

        Dim queues = New GALRIRIX.GARTARO.CaseBook.DatamartExport.Xml.ReportPreviewService.CurrentClaimsService(Guid.Empty, _manProcId).GetRegistryCurrentTable()
        Assert.Equal({1, 2, 3, 4, 5}, queues.Select(Function(q) q.Очередь))
        Assert.Equal({2D, 1500D, 400D}, {CDec(queues(0).Количество_требований), queues(0).Сумма_требований, queues(0).Погашено})
        Assert.Equal({1D, 300D, 0D}, {CDec(queues(2).Количество_требований), queues(2).Сумма_требований, queues(2).Погашено})
        Assert.Equal(0, queues(1).Количество_требований)
    End Sub

    Private Sub NewAccountGroup(ByVal group As GARTARO.Domain.AccountingGroupsEnum, ByVal balance As Decimal)
        Dim accounts As New AccountDS()
        Dim account = AccountBO.NewAccountRow(accounts)
        account.manproc_id = _manProcId
        account.account_group = CInt(group)
        accounts.Account.AddAccountRow(account)
        AccountBO.Create(accounts, balance)
    End Sub

    Private Shared Function Decision(ByVal ParamArray payments() As Object) As String
        Return "{""RepaymentDate"":""2024-05-01T00:00:00"",""Payments"":[" &
               String.Join(",", Enumerable.Range(0, payments.Length \ 2).Select(Function(i) String.Format(Globalization.CultureInfo.InvariantCulture, "{{""ClaimId"":""{0}"",""Sum"":{1}}}", payments(2 * i), payments(2 * i + 1)))) & "]}"
    End Function

    ' The mass repayment page: its form hands the page the debtor's main balance and the registry's
    ' claims still owed (not the current payments), and books the page's decision, each payment a
    ' numbered line of its claim's history and an expense of the account; a paid-off claim leaves
    ' the list. A payment above a claim's rest or above the balance is refused and books nothing.
    <Fact>
    Public Sub MassRepaymentBooksThePagesDecision()
        Dim deptorId = Guid.NewGuid()
        DataAccess.Execute("INSERT INTO ManagerProcedure (manproc_id, deptor_id) VALUES (@p0, @p1)", Nothing, _manProcId, deptorId)
        DataAccess.Execute("INSERT INTO DeptorAccount (deptor_account_id, deptor_id, account, is_active) VALUES (@p0, @p1, '40702810000000000001', TRUE)", Nothing, Guid.NewGuid(), deptorId)
        NewAccountGroup(GARTARO.Domain.AccountingGroupsEnum.ManagerAccount, 0D)
        NewAccountGroup(GARTARO.Domain.AccountingGroupsEnum.DeptorAccount, 1000D)
        Dim second = RegisterClaim("ООО Второй", 3, 800D)
        Dim first = RegisterClaim("ООО Первый", 1, 600D)
        RegisterClaim("ООО Текущий", 11, 50D)
        Using page As New MassRepaymentForm(_manProcId, Guid.Empty)
            Assert.Equal("1000", page.GetDebtorBalance())
            Assert.Equal({first, second}, JArray.Parse(page.GetClaims()).Select(Function(c) New Guid(c("ClaimId").ToString())))

            ProcedureJobTests.ClosingWindows(Sub() page.SaveClaimPayments(Decision(first, 600, second, 300)))
            Assert.Equal("100", page.GetDebtorBalance())
            Dim rest = JArray.Parse(page.GetClaims()).Single()
            Assert.Equal({second.ToString(), "500"}, {rest("ClaimId").ToString(), rest("RestSum").ToString()})
            Dim line = CreditorClaimHistoryBO.GetListByClaimID(second, Date.MaxValue).CreditorClaimHistory.Single()
            Assert.Equal(1L, line.number_line)
            Assert.Equal(-300D, AccountTransactionBO.GetById(line.outcome_id).AccountTransaction.Single().amount)

            ProcedureJobTests.ClosingWindows(Sub() page.SaveClaimPayments(Decision(second, 100.01D)))
            ProcedureJobTests.ClosingWindows(Sub() page.SaveClaimPayments(Decision(second, 50, first, 10)))
            Assert.Equal("100", page.GetDebtorBalance())
            Assert.Equal(300D, CreditorClaimHistoryBO.GetSumPaid(second, Date.MaxValue, Guid.Empty, False))
        End Using
    End Sub

End Class
