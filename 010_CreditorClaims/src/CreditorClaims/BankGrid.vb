' Grid page listing the contacts that ContactBO.GetContactByAccountContactID returns for the
' current DeptorID, sorted by lastname. Creating a new entry opens FormDebtorAccount, which is
' given the licence, GartaroState.MaxSupportDate, the account rows for DeptorID and ManProcId.
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.Common.UI.Grids

Namespace CreditorClaims
Public Class BankGrid
    Inherits GridPageBase

    Public Sub New()
        IsCreateNewObject = True
        Title = "Банки"
        ' The contact_id column travels with each row but has an empty header and zero width.
        Columns = {
                    New ColumnInfo("lastname", "Банк", 350, True, True, GridColumnTypes.Text, Xceed.Grid.SortDirection.Ascending, 0),
                    New ColumnInfo("contact_id", "", 0, True, False, GridColumnTypes.Text, Xceed.Grid.SortDirection.Ascending, 0)
                 }
    End Sub

    Public Overrides Function LoadData() As DataTable
        ' The state check runs on every load, before the query is issued.
        CheckGARTAROState()
        Return ContactBO.GetContactByAccountContactID(DeptorID).Contact
    End Function


    Public Overrides Function CreateDialogNewObject() As System.Windows.Forms.Form
        Return New Global.GARTARO.Data.CS.Debtor.Forms.FormDebtorAccount(LicenseService.License.license_id, GartaroState.MaxSupportDate, New DebtorAccountBridge(), DeptorAccountBO.GetByDeptorId(DeptorID), ManProcId, DeptorID, True)
    End Function
End Class
End Namespace
