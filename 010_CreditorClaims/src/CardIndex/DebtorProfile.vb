Namespace CardIndex
''' <summary>
''' The debtor's data for the personal-data page of the financial analysis (PersonParamsForm):
''' full name, category code, the debtor's living wage, dependents, their living wage and a
''' message; serialized to JSON.
''' </summary>
Public Class DebtorProfile(Of TFio, TCategory, TLivingWage, TDependents, TDependentLivingWage, TMessage)
    Public Sub New(ByVal fio As TFio, ByVal category As TCategory, ByVal livingWage As TLivingWage, ByVal dependents As TDependents, ByVal dependentLivingWage As TDependentLivingWage, ByVal message As TMessage)
        Me.fio = fio
        Me.category = category
        Me.livingWage = livingWage
        Me.dependents = dependents
        Me.dependentLivingWage = dependentLivingWage
        Me.message = message
    End Sub

    Public Property fio As TFio
    Public Property category As TCategory
    Public Property livingWage As TLivingWage
    Public Property dependents As TDependents
    Public Property dependentLivingWage As TDependentLivingWage
    Public Property message As TMessage
End Class
End Namespace
