Namespace CourtRecords
''' <summary>The bank page's content of a task: the debtor, the manager, the procedure, the debtor's accounts and the task's index (serialised to JSON for the page).</summary>
Public Class DebtorOperation(Of TDeptor, TManager, TProcedure, TAccounts, TIndex)
    Public Property Deptor As TDeptor
    Public Property Manager As TManager
    Public Property ManagerProcedure As TProcedure
    Public Property Accounts As TAccounts
    Public Property Index As TIndex

    Public Sub New(ByVal deptor As TDeptor, ByVal manager As TManager, ByVal managerProcedure As TProcedure, ByVal accounts As TAccounts, ByVal index As TIndex)
        Me.Deptor = deptor
        Me.Manager = manager
        Me.ManagerProcedure = managerProcedure
        Me.Accounts = accounts
        Me.Index = index
    End Sub
End Class
End Namespace
