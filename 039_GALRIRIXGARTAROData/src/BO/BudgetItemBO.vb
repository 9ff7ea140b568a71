Imports System.Xml

Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>
    ''' The lines of a budget (BudgetItem), each of a line type (BudgetItemType: its name, whether
    ''' it is a total, its kind of expense and whether it is paid from the proceeds).
    ''' </summary>
    Public NotInheritable Class BudgetItemBO

        Private Sub New()
        End Sub

        ''' <summary>Whether the printed budget leaves out the lines where every amount is zero.</summary>
        Public Shared Property IsHideZeroRows As Boolean

        Private Const SelectTypes As String =
            "T.name AS _name, T.is_total AS _is_total, T.type_expense, T.proceeds_expense FROM BudgetItemType T "

        ''' <summary>The budget's lines; withTypes adds, as empty lines, the line types of the procedure that the budget lacks.</summary>
        Public Shared Function GetByBudgetId(ByVal budgetId As Guid, ByVal withTypes As Boolean) As BudgetItemDS
            Dim ds As New BudgetItemDS()
            DataAccess.Fill(ds.BudgetItem, "SELECT I.*, " & SelectTypes & "RIGHT JOIN BudgetItem I ON I.itemtype_id = T.itemtype_id WHERE I.budget_id = @p0 ORDER BY T.sort_order", Nothing, budgetId)
            If withTypes Then
                DataAccess.Fill(ds.BudgetItem, "SELECT gen_random_uuid() AS budgetitem_id, T.itemtype_id, @p0 AS budget_id, 0.0 AS projected_expense, 0.0 AS real_expense, 0.0 AS total_expense, " & SelectTypes &
                    "WHERE T.parent_id = (SELECT P.procedure_id FROM Budget B JOIN ManagerProcedure P ON P.manproc_id = B.manproc_id WHERE B.budget_id = @p0) " &
                    "AND NOT EXISTS (SELECT 1 FROM BudgetItem I WHERE I.budget_id = @p0 AND I.itemtype_id = T.itemtype_id) ORDER BY T.sort_order", Nothing, budgetId)
            End If
            Return ds
        End Function

        ''' <summary>Empty lines (amounts zero) of every line type of the procedure type.</summary>
        Public Shared Function GetEmptyItemBudget(ByVal procedureTypeId As Guid) As BudgetItemDS
            Dim ds As New BudgetItemDS()
            DataAccess.Fill(ds.BudgetItem, "SELECT gen_random_uuid() AS budgetitem_id, T.itemtype_id, 0.0 AS projected_expense, 0.0 AS real_expense, 0.0 AS total_expense, " & SelectTypes &
                            "WHERE T.parent_id = @p0 ORDER BY T.sort_order", Nothing, procedureTypeId)
            Return ds
        End Function

        ''' <summary>The line as an XML element: a child element per column holding its value.</summary>
        Public Shared Function PrepareItemNode(ByVal row As BudgetItemDS.BudgetItemRow, ByVal xmldom As XmlDocument, ByVal name As String) As XmlNode
            Dim node = xmldom.CreateElement(name)
            For Each column As DataColumn In row.Table.Columns
                Dim child = xmldom.CreateElement(column.ColumnName.TrimStart("_"c))
                If Not row.IsNull(column) Then
                    child.InnerText = If(column.DataType Is GetType(Double), CDbl(row(column)).ToString("N2"), row(column).ToString())
                End If
                node.AppendChild(child)
            Next
            Return node
        End Function

    End Class

End Namespace
