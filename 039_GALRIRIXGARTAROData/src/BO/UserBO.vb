Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>The users (logins) of the program; each belongs to a manager. Pattern: ManagerBO.vb.</summary>
    Public NotInheritable Class UserBO

        Private Sub New()
        End Sub

        Public Shared Function GetByManagerId(ByVal managerId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As UserDS
            Try
                Dim ds As New UserDS()
                DataAccess.Fill(ds.User, "SELECT * FROM UserList WHERE manager_id = @p0 ORDER BY login", trans, managerId)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении пользователей арбитражного управляющего", ex)
            End Try
        End Function

        Public Shared Function GetById(ByVal userId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As UserDS
            Try
                Dim ds As New UserDS()
                DataAccess.Fill(ds.User, "SELECT * FROM UserList WHERE user_id = @p0", trans, userId)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении пользователя", ex)
            End Try
        End Function

        Public Shared Sub Update(ByVal ds As UserDS, Optional ByVal trans As IDbTransaction = Nothing)
            Update(ds.User, trans)
        End Sub

        Public Shared Sub Update(ByVal table As UserDS.UserDataTable, Optional ByVal trans As IDbTransaction = Nothing)
            Try
                DataAccess.Update(table, trans)
            Catch ex As Exception
                Throw New BOException("Ошибка при сохранении пользователя", ex)
            End Try
        End Sub

    End Class

End Namespace
