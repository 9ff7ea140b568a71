Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>The actions each procedure type plans (ActionList). Pattern: ManagerBO.vb.</summary>
    Public NotInheritable Class ActionBO

        Private Sub New()
        End Sub

        Private Shared Function Load(ByVal where As String, ByVal trans As IDbTransaction, ByVal ParamArray args() As Object) As ActionDS
            Try
                Dim ds As New ActionDS()
                DataAccess.Fill(ds.Action, "SELECT * FROM ActionList " & where & " ORDER BY priority", trans, args)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении мероприятий", ex)
            End Try
        End Function

        Public Shared Function GetById(ByVal actionId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As ActionDS
            Return Load("WHERE action_id = @p0", trans, actionId)
        End Function

        Public Shared Function GetByProcedureId(ByVal procedureId As Guid, ByVal trans As IDbTransaction) As ActionDS
            Return Load("WHERE procedure_id = @p0", trans, procedureId)
        End Function

        Public Shared Sub Delete(ByVal actionId As Guid, Optional ByVal trans As IDbTransaction = Nothing)
            Try
                DataAccess.Execute("DELETE FROM ActionList WHERE action_id = @p0", trans, actionId)
            Catch ex As Exception
                Throw New BOException("Ошибка при удалении мероприятия", ex)
            End Try
        End Sub

    End Class

End Namespace
