Imports System.ComponentModel
Imports GALRIRIX.GARTARO.Domain.Debtor

Namespace GARTARO.Data.CS.Debtor.Forms
''' <summary>
''' The citizen debtor's incomes in a table: payer, total, monthly average, months, year and their
''' sources. AddedIncome is raised for each row the user adds; after OK GetFormData gives the list.
''' licenseId and maxSupportDate are those of the income import service, not reached from here.
''' </summary>
Public Class PhysicIncomeWindow
    Inherits Form

    Private ReadOnly _incomes As BindingList(Of PhysicIncomes)

    Public Event AddedIncome()
    Public Event ImportIncome()

    Public Sub New(ByVal debtorId As Guid, ByVal incomes As List(Of PhysicIncomes), ByVal licenseId As String, ByVal isReadOnly As Boolean, ByVal maxSupportDate As Date)
        _incomes = New BindingList(Of PhysicIncomes)(New List(Of PhysicIncomes)(If(incomes, New List(Of PhysicIncomes))))
        Text = "Доходы должника"
        Size = New Size(900, 400)
        MinimizeBox = False
        Dim grid As New DataGridView With {.Dock = DockStyle.Fill, .AutoGenerateColumns = False, .ReadOnly = isReadOnly, .AllowUserToAddRows = Not isReadOnly, .AllowUserToDeleteRows = Not isReadOnly}
        For Each column In {Tuple.Create("JobOwner", "Источник выплаты"), Tuple.Create("IncomeAll", "Сумма дохода"), Tuple.Create("AverageIncome", "Среднемесячный доход"),
                            Tuple.Create("StartMonth", "С месяца"), Tuple.Create("EndMonth", "По месяц"), Tuple.Create("Year", "Год"),
                            Tuple.Create("InfoSource", "Источник сведений"), Tuple.Create("IncomeSource", "Вид дохода")}
            grid.Columns.Add(New DataGridViewTextBoxColumn With {.DataPropertyName = column.Item1, .HeaderText = column.Item2, .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill})
        Next
        grid.DataSource = _incomes
        AddHandler grid.UserAddedRow, Sub() RaiseEvent AddedIncome()
        Dim okButton As New Button With {.Text = "ОК", .DialogResult = DialogResult.OK}
        Global.CreditorClaims.DialogLayout.AddButtons(Me, okButton, grid)
    End Sub

    Public Function GetFormData() As List(Of PhysicIncomes)
        Return _incomes.ToList()
    End Function
End Class
End Namespace
