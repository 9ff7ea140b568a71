Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>The procedure's budget (Budget). Pattern: ManagerBO.vb.</summary>
    Public NotInheritable Class BudgetBO

        Private Sub New()
        End Sub

        Public Shared Function GetByManProcId(ByVal manprocId As Guid) As BudgetDS
            Dim ds As New BudgetDS()
            DataAccess.Fill(ds.Budget, "SELECT * FROM Budget WHERE manproc_id = @p0", Nothing, manprocId)
            Return ds
        End Function

        ''' <summary>A new budget with its own id, not yet added to the table.</summary>
        Public Shared Function NewBudgetRow(ByVal ds As BudgetDS) As BudgetDS.BudgetRow
            Dim row = ds.Budget.NewBudgetRow()
            row.budget_id = Guid.NewGuid()
            Return row
        End Function

    End Class

End Namespace
