Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>The links of budget line types to the accounting categories (BudgetSettings).</summary>
    Public NotInheritable Class BudgetSettingsBO

        Private Sub New()
        End Sub

        Public Shared Function GetByCategoryID(ByVal categoryId As Guid) As BudgetSettingsDS
            Dim ds As New BudgetSettingsDS()
            DataAccess.Fill(ds.BudgetSettings, "SELECT S.*, T.name AS _name, T.is_total AS _is_total FROM BudgetSettings S " &
                            "LEFT JOIN BudgetItemType T ON T.itemtype_id = S.itemtype_id WHERE S.category_id = @p0 ORDER BY T.sort_order", Nothing, categoryId)
            Return ds
        End Function

        ''' <summary>The names of the linked line types, one a line.</summary>
        Public Shared Function GetMessageForDel(ByVal ds As BudgetSettingsDS) As String
            Return String.Join(vbCrLf, ds.BudgetSettings.Where(Function(s) Not s.IsNull("_name")).Select(Function(s) s._name))
        End Function

    End Class

End Namespace
