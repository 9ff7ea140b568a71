Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GARTARO.Data.CS.MassPayment.Model
Imports GARTARO.Domain

Namespace GARTARO.Data.CS
''' <summary>
''' Mass repayment of the registry's claims of a procedure: the balance of the debtor's main
''' account group ("Основной"), the claims still owed, and the repayments decided on the page, each
''' booked as a repayment of its claim and an expense of the main account group linked to it.
''' </summary>
Public Class MassPaymentBO

    Private ReadOnly _manProcId As Guid

    ''' <param name="connection">The program's connection; the data layer (DataAccess) works on it.</param>
    Public Sub New(ByVal connection As System.Data.Common.DbConnection, ByVal manProcId As Guid)
        _manProcId = manProcId
    End Sub

    Private Shared Function GroupAccounts(ByVal manProcId As Guid, ByVal group As AccountingGroupsEnum) As AccountDS.AccountDataTable
        Return AccountBO.GetByGroupAndManprocId(manProcId, CInt(group)).Account
    End Function

    ''' <summary>The money on the accounts of the debtor's main group; throws when the procedure has no such group.</summary>
    Public Function GetDebtorBalance() As Decimal
        Dim accounts = GroupAccounts(_manProcId, AccountingGroupsEnum.DeptorAccount)
        If accounts.Count = 0 Then Throw New InvalidOperationException("Нет учётной группы средств должника ""Основной""")
        Return accounts.Sum(Function(account) AccountBO.CalculateRestAmount(account.account_id, DateTime.MaxValue))
    End Function

    ''' <summary>The included claims of the registry (not current payments, not archived) with a sum still owed, by creditor.</summary>
    Public Function GetClaimsByCreditors(ByVal manProcId As Guid) As List(Of MassRepaymentClaim)
        Dim ds = CreditorClaimBO.GetFilteredList(manProcId, New CreditorRegistryDS(), 0, 0, False, False, True, Nothing)
        Dim result As New List(Of MassRepaymentClaim)
        For Each claim As CreditorRegistryDS.CreditorClaimRow In ds.CreditorClaim
            If claim.IsincludeNull() OrElse Not claim.include OrElse claim.is_archive OrElse Not claim.Isexclude_dateNull() Then Continue For
            Dim claimSum As Decimal = If(claim.Isclaim_sumNull(), 0D, claim.claim_sum)
            Dim paid As Decimal = CreditorClaimHistoryBO.GetSumPaid(claim.claim_id, DateTime.MaxValue, Guid.Empty, False)
            If claimSum - paid <= 0 Then Continue For
            result.Add(New MassRepaymentClaim With {.ClaimId = claim.claim_id, .CreditorName = claim._name, .Queue = claim._queue, .Part = claim._part,
                                                    .ClaimSum = claimSum, .PaidSum = paid, .RestSum = claimSum - paid})
        Next
        Return result.OrderBy(Function(c) c.Queue).ThenBy(Function(c) c.Part).ThenBy(Function(c) c.CreditorName).ToList()
    End Function

    ''' <summary>Whether the procedure has the manager's own funds group ("Собственные средства АУ").</summary>
    Public Function CheckIfManagerAccountGroupExists(ByVal manProcId As Guid) As Boolean
        Return GroupAccounts(manProcId, AccountingGroupsEnum.ManagerAccount).Count > 0
    End Function

    ''' <summary>Whether the procedure has the debtor's main group ("Основной").</summary>
    Public Function CheckIfDebtorAccountGroupExists(ByVal manProcId As Guid) As Boolean
        Return GroupAccounts(manProcId, AccountingGroupsEnum.DeptorAccount).Count > 0
    End Function

    ''' <summary>Whether the debtor has an open main bank account.</summary>
    Public Function HasDeptorAccount(ByVal manProcId As Guid) As Boolean
        Return DeptorAccountBO.HasMainDeptorAccount(manProcId)
    End Function

    Public Function IsBuilder(ByVal manProcId As Guid) As Boolean
        Return DeptorBO.IsBuilder(ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure(0).deptor_id)
    End Function

    ''' <summary>
    ''' Books each repayment of the decision: a line of the claim's history and an expense of the
    ''' debtor's main group linked to it. A sum above what the claim still owes, or a total above the
    ''' balance, throws InvalidOperationException and books nothing.
    ''' </summary>
    Public Sub AddClaimPayments(ByVal info As MassRepaymentInfo, ByVal manProcId As Guid)
        Dim payments = info.Payments.Where(Function(p) p.Sum > 0).ToList()
        If payments.Sum(Function(p) p.Sum) > GetDebtorBalance() Then Throw New InvalidOperationException("Сумма погашений больше остатка средств на счетах должника.")
        Dim account = GroupAccounts(manProcId, AccountingGroupsEnum.DeptorAccount)(0)
        Dim history As New CreditorRegistryDS()
        Dim expenses As New AccountDS()
        For Each payment In payments
            Dim claim = CreditorClaimBO.GetById(payment.ClaimId).CreditorClaim(0)
            Dim rest As Decimal = If(claim.Isclaim_sumNull(), 0D, claim.claim_sum) - CreditorClaimHistoryBO.GetSumPaid(claim.claim_id, DateTime.MaxValue, Guid.Empty, False)
            If payment.Sum > rest Then Throw New InvalidOperationException(String.Format("Сумма погашения требования кредитора {0} больше непогашенного остатка ({1:#,0.00} руб.).", claim._name, rest))
            Dim expense = AccountTransactionBO.NewAccountTransactionRow(expenses)
            expense.account_id = account.account_id
            expense.transaction_type = 2
            expense.transaction_date = info.RepaymentDate
            expense.payment_date = info.RepaymentDate
            expense.amount = -payment.Sum
            expense.payer = claim._name
            expense.category = "Погашение реестра требований кредиторов"
            expense.is_outcome_on_procedure = False
            expenses.AccountTransaction.AddAccountTransactionRow(expense)
            Dim line = CreditorClaimHistoryBO.NewCreditorClaimHistoryRow(history)
            line.claim_id = claim.claim_id
            line.manproc_id = manProcId
            line.date_paid = info.RepaymentDate
            line.number_line = CreditorClaimHistoryBO.GetNextNumberLineAndExclude(info.RepaymentDate, claim.claim_id, Nothing)
            line.sum_paid = payment.Sum
            line.sum_rest = rest - payment.Sum
            line.outcome_id = expense.transaction_id
            history.CreditorClaimHistory.AddCreditorClaimHistoryRow(line)
        Next
        AccountTransactionBO.Update(expenses)
        CreditorClaimHistoryBO.Update(history)
    End Sub

End Class
End Namespace
