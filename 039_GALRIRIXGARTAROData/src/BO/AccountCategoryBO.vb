Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>The categories of transactions by type: I income, E outcome, D purpose, P payer document. Pattern: ManagerBO.vb.</summary>
    Public NotInheritable Class AccountCategoryBO

        Private Sub New()
        End Sub

        ''' <summary>The category of the passport among the documents of a person.</summary>
        Public Shared ReadOnly PassportID As Guid = New Guid("d1b7c9a0-3f4e-4c1a-9a57-000000000001")

        Public Shared Function GetByType(ByVal categoryType As String) As AccountDS
            Try
                Dim ds As New AccountDS()
                DataAccess.Fill(ds.AccountCategory, "SELECT * FROM AccountCategory WHERE category_type = @p0 ORDER BY category_name", Nothing, categoryType)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении категорий", ex)
            End Try
        End Function

        ''' <summary>Adds the category unless one of the name and type is there; returns its id.</summary>
        Public Shared Function Create(ByVal name As String, ByVal categoryType As String) As Guid
            Dim existing = DataAccess.ExecuteScalar("SELECT category_id FROM AccountCategory WHERE category_name = @p0 AND category_type = @p1", Nothing, name, categoryType)
            If existing IsNot Nothing AndAlso Not IsDBNull(existing) Then Return CType(existing, Guid)
            Dim id = Guid.NewGuid()
            DataAccess.Execute("INSERT INTO AccountCategory (category_id, category_name, category_type) VALUES (@p0, @p1, @p2)", Nothing, id, name, categoryType)
            Return id
        End Function

        Public Shared Sub Update(ByVal categoryId As Guid, ByVal name As String)
            DataAccess.Execute("UPDATE AccountCategory SET category_name = @p1 WHERE category_id = @p0", Nothing, categoryId, name)
        End Sub

        Public Shared Sub Delete(ByVal categoryId As Guid)
            DataAccess.Execute("DELETE FROM AccountCategory WHERE category_id = @p0", Nothing, categoryId)
        End Sub

    End Class

End Namespace
