Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Interop

Namespace CreditorClaims
''' <summary>
''' Imports the cash operations of a period from 1C:Enterprise's accounting: each entry on the chosen
''' 1C account becomes an income (debit) or an outcome (credit) of the program's account, tied to
''' the debtor's bank account; the log file (LogFileName) lists what was imported.
''' </summary>
Public Class AccountTransactionImporter1C

    Private ReadOnly _debtorId As Guid

    Public ReadOnly Property LogFileName As String = IO.Path.GetTempFileName()

    Public Sub New(ByVal manProcId As Guid, ByVal debtorId As Guid)
        _debtorId = debtorId
    End Sub

    ''' <summary>Reads the entries while 1C is open and writes them at once; tells over owner when the period has none.</summary>
    Public Sub Import(ByVal owner As IWin32Window, ByVal dateStart As Date, ByVal dateEnd As Date, ByVal account1CId As String, ByVal accountGARTAROId As Guid, ByVal accountBankId As Guid)
        Dim ds As New AccountDS()
        Dim log As New Text.StringBuilder()
        Using app As New App1CProvider()
            app.OpenApp1C()
            Dim operation = app.Server1C.CreateOperation()
            operation.SelectOpers(dateStart, dateEnd)
            While operation.GetOper()
                operation.SelectEntries()
                While operation.GetEntry()
                    Dim income = operation.Debit.Account.Code = account1CId
                    If Not income AndAlso operation.Credit.Account.Code <> account1CId Then Continue While
                    AddTransaction(ds, accountGARTAROId, If(income, 1S, CShort(TransactionType.Outcome)), operation.OperDate, CDec(operation.Sum), String.Empty, "Операция 1С", String.Empty, operation.Description, accountBankId, GartaroState.CurrentUser.Id)
                    log.AppendLine(String.Format("{0:dd.MM.yyyy} {1} {2:N2} {3}", operation.OperDate, If(income, "Поступление", "Списание"), operation.Sum, operation.Description))
                End While
            End While
        End Using
        If ds.AccountTransaction.Count = 0 Then GALRIRIX.GARTARO.Common.Alert.Info(owner, String.Format("За период с {0:dd.MM.yyyy} по {1:dd.MM.yyyy} операций по счету {2} в 1С нет.", dateStart, dateEnd, account1CId))
        AccountTransactionBO.Update(ds)
        log.Insert(0, String.Format("Импортировано операций из 1С: {0} (должник {1}).{2}", ds.AccountTransaction.Count, DeptorBO.GetShortDebtorInfo(_debtorId)?.ShortName, Environment.NewLine))
        IO.File.WriteAllText(LogFileName, log.ToString(), Text.Encoding.UTF8)
    End Sub

    ''' <summary>A new transaction of the account in the set (an income is type 1, an outcome TransactionType.Outcome, kept negative as the program keeps outcomes).</summary>
    Friend Shared Sub AddTransaction(ByVal ds As AccountDS, ByVal accountId As Guid, ByVal type As Short, ByVal [date] As Date, ByVal amount As Decimal, ByVal docnum As String, ByVal doctype As String,
                                     ByVal payer As String, ByVal basing As String, ByVal deptorAccountId As Guid, ByVal author As Guid)
        Dim row = AccountTransactionBO.NewAccountTransactionRow(ds)
        row("account_id") = accountId
        row("transaction_type") = type
        row("transaction_date") = [date]
        row("amount") = If(type = CShort(TransactionType.Outcome), -amount, amount)
        row("docnum") = docnum
        row("docdate") = [date]
        row("doctype") = doctype
        row("payer") = payer
        row("payment_basing") = basing
        If deptorAccountId <> Guid.Empty Then row("deptor_account_id") = deptorAccountId
        row("author") = author
        ds.AccountTransaction.Rows.Add(row)
    End Sub
End Class
End Namespace
