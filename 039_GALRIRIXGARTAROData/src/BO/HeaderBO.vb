Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>The letterhead of a manager's documents (Header). Pattern: ManagerBO.vb.</summary>
    Public NotInheritable Class HeaderBO

        Private Sub New()
        End Sub

        Public Shared Function GetByID(ByVal managerId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As HeaderDS
            Try
                Dim ds As New HeaderDS()
                DataAccess.Fill(ds.Header, "SELECT * FROM Header WHERE manager_id = @p0", trans, managerId)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении заголовка документов", ex)
            End Try
        End Function

    End Class

End Namespace
