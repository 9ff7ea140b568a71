' Defines the calls that the sales page of the bankruptcy estate makes back into the program.
' These calls add a transaction, open an account transaction and show the linked message.
Namespace GALRIRIX.GARTARO.Data.CS
''' <summary>What the page of the bankruptcy estate's sales asks of the program (SaleObjectKMBridge).</summary>
Public Interface ISaleObjectKMBridge
    ''' <summary>
    ''' createdAutomatically is False unless the caller sets it.
    ''' </summary>
    Function AddTransactionForObjectKM(manProcId As Guid, accountId As Guid, correctedAccountingIdForPayofInstructment As Guid, isNotRepayment As Boolean,
                                       transactionKMdescription As String, orderNum As String, orderDate As String, incomeTransactionSum As Double,
                                       Optional createdAutomatically As Boolean = False) As Boolean
    Sub OpenAccountTransactionForm(manProcId As Guid, transactionRow As AccountDS.AccountTransactionRow)
    Function OpenMessageboxWithLink() As Boolean
End Interface
End Namespace
