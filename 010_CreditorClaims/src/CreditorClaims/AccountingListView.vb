Imports GALRIRIX.Common.UI.Grids

Namespace CreditorClaims
''' <summary>A list of the accounting section (all operations, incomes, outcomes); its controller is the section's.</summary>
Public MustInherit Class AccountingListView
    Inherits GridSectionControl

    Public Overrides Property Controller As IController
        Get
            Return AccountingSectionHost.AccountingControllerInstance
        End Get
        Set(ByVal value As IController)
            MyBase.Controller = value
        End Set
    End Property

    ''' <summary>The columns of a list of transactions with a single amount (incomes, outcomes).</summary>
    Protected Shared ReadOnly AmountColumns As ColumnInfo() = {
        New ColumnInfo("transaction_date", "Дата", 100, True, True, GridColumnTypes.DateTime, Xceed.Grid.SortDirection.Descending, 0),
        New ColumnInfo("amount", "Сумма, руб.", 120, True, True, GridColumnTypes.Money),
        New ColumnInfo("payer", "Контрагент", 250, True, True),
        New ColumnInfo("category", "Категория", 200, True, True),
        New ColumnInfo("subcategory", "Цель", 150, True, False),
        New ColumnInfo("docnum", "Номер документа", 100, True, True),
        New ColumnInfo("notes", "Примечание", 250, True, True)}
End Class
End Namespace
