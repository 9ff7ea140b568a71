' Reads one news item by id into a NewsDS and wraps any failure in a BOException, in the caller's
' transaction when one is passed.
Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>The news of the program. Pattern: ManagerBO.vb.</summary>
    Public NotInheritable Class NewsBO

        Private Sub New()
        End Sub

        Public Shared Function GetById(ByVal newsId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As NewsDS
            Try
                Dim ds As New NewsDS()
                DataAccess.Fill(ds.News, "SELECT * FROM News WHERE news_id = @p0", trans, newsId)
                ' The set is returned even when no row matched, so callers test ds.News.Count.
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении новости", ex)
            End Try
        End Function

    End Class

End Namespace
