' Fills a single-select list with one row per debt, keeping each debt's ID in the row's Tag and
' showing empty cells for null fields. A double-click on a row or the OK button closes with OK.
' SelectedId is read from the selected row only as the form closes.
Imports GALRIRIX.GARTARO.Data

Namespace CreditorClaims
''' <summary>
''' Lets the user choose which of the payer's debtor debts an income repays (when the payer has
''' several); SelectedId is the chosen debt's id, empty without a choice.
''' </summary>
Public Class FormListDebtorsDebtForIncome
    Inherits Form

    Private ReadOnly _list As New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True, .MultiSelect = False, .HideSelection = False}

    Public Property SelectedId As String = String.Empty

    Public Sub New(ByVal manProcId As Guid, ByVal payer As String, ByVal debts As DeptorsDebtDS)
        Text = "Дебиторская задолженность: " & payer
        StartPosition = FormStartPosition.CenterParent
        MinimizeBox = False : MaximizeBox = False
        ClientSize = New Size(560, 300)
        _list.Columns.Add("№", 60)
        _list.Columns.Add("Дебитор", 260)
        _list.Columns.Add("Сумма, руб.", 120, HorizontalAlignment.Right)
        _list.Columns.Add("Дата", 100)
        For Each debt In debts.DeptorsDebt
            Dim item As New ListViewItem(If(debt.IsDebtNumberNull(), "", debt.DebtNumber.ToString())) With {.Tag = debt.ID}
            item.SubItems.Add(If(debt.IsDebitorNameNull(), "", debt.DebitorName))
            item.SubItems.Add(If(debt.IsSummNull(), "", debt.Summ.ToString("n2")))
            item.SubItems.Add(If(debt.IsDebtDateNull(), "", debt.DebtDate.ToShortDateString()))
            _list.Items.Add(item)
        Next
        Dim ok As New Button With {.Text = "Выбрать", .DialogResult = DialogResult.OK}
        DialogLayout.AddButtons(Me, ok, _list)
        ' A double-click with no row selected does not close the form.
        AddHandler _list.DoubleClick, Sub() If _list.SelectedItems.Count > 0 Then DialogResult = DialogResult.OK
    End Sub

    Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
        ' Closing with OK but no row selected leaves SelectedId empty, as does any other result.
        If DialogResult = DialogResult.OK AndAlso _list.SelectedItems.Count > 0 Then SelectedId = _list.SelectedItems(0).Tag.ToString()
        MyBase.OnFormClosing(e)
    End Sub

End Class
End Namespace
