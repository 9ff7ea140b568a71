' Grid page showing the debtors of the current process, with their name and INN, sorted ascending
' by name.
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.DBCommon
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.Common.UI.Grids

Imports GALRIRIX.GARTARO.UIBase

Namespace CreditorClaims
    Public Class DebtorsGrid
        Inherits GridPageBase
        Public Sub New()
            Title = "Дебиторы"
            Columns = {New ColumnInfo("DebitorName", "Наименование", isSortBy:=Xceed.Grid.SortDirection.Ascending),
                       New ColumnInfo("inn")}
        End Sub

        Public Overrides Function LoadData() As DataTable
            CheckGARTAROState()
            ' The state check runs before ManProcId is read; the grid shows the DeptorsDebt table
            ' of the result.
            Return DeptorDebtsBO.GetFiltered(ManProcId, "").DeptorsDebt
        End Function
    End Class
End Namespace
