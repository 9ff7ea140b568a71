Namespace Cases
''' <summary>The task page's view content: the debtor, the manager, the procedure, the declaration date, the request count,
''' whether banks are published by default, the outgoing mail mask and today's date and time (serialised to JSON for the page).</summary>
Public Class BankruptcyCase(Of TDeptor, TManager, TProcedure, TDeclarationDate, TCount, TPublishBanks, TMask, TDate, TDateTime)
    Public Property Deptor As TDeptor
    Public Property Manager As TManager
    Public Property ManagerProcedure As TProcedure
    Public Property DeclarationDate As TDeclarationDate
    Public Property Count As TCount
    Public Property IsPublishBanksByDefault As TPublishBanks
    Public Property MaskMailOut As TMask
    Public Property [Date] As TDate
    Public Property DateTime As TDateTime

    Public Sub New(ByVal deptor As TDeptor, ByVal manager As TManager, ByVal managerProcedure As TProcedure, ByVal declarationDate As TDeclarationDate, ByVal count As TCount, ByVal isPublishBanksByDefault As TPublishBanks, ByVal maskMailOut As TMask, ByVal [date] As TDate, ByVal dateTime As TDateTime)
        Me.Deptor = deptor
        Me.Manager = manager
        Me.ManagerProcedure = managerProcedure
        Me.DeclarationDate = declarationDate
        Me.Count = count
        Me.IsPublishBanksByDefault = isPublishBanksByDefault
        Me.MaskMailOut = maskMailOut
        Me.Date = [date]
        Me.DateTime = dateTime
    End Sub
End Class
End Namespace
