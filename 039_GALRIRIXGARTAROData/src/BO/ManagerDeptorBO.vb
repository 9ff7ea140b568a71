' Records and checks which debtors each manager is linked to in ManagerDeptor. Each member runs a
' single SQL statement, on the given transaction when there is one.
Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>Which managers see which debtors (ManagerDeptor, filled by 013's database update from 3.24 to 3.25, ManagerDeptorUpdate3240__3250).</summary>
    Public NotInheritable Class ManagerDeptorBO

        Private Sub New()
        End Sub

        Public Shared Function IsExist(ByVal managerId As Guid, ByVal deptorId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As Boolean
            ' Counts the rows instead of fetching one, so the result is True for any count above
            ' zero, including when the pair was somehow stored more than once.
            Return CInt(DataAccess.ExecuteScalar("SELECT COUNT(*) FROM ManagerDeptor WHERE manager_id = @p0 AND deptor_id = @p1", trans, managerId, deptorId)) > 0
        End Function

        Public Shared Sub Create(ByVal managerId As Guid, ByVal deptorId As Guid, Optional ByVal trans As IDbTransaction = Nothing)
            Try
                ' Without a conflict target, ON CONFLICT DO NOTHING turns any unique-constraint
                ' violation into a silent no-op in PostgreSQL, so Create can be called for a pair
                ' that may already exist without first calling IsExist.
                DataAccess.Execute("INSERT INTO ManagerDeptor (manager_id, deptor_id) VALUES (@p0, @p1) ON CONFLICT DO NOTHING", trans, managerId, deptorId)
            Catch ex As Exception
                Throw New BOException("Ошибка при привязке предприятия к управляющему", ex)
            End Try
        End Sub

    End Class

End Namespace
