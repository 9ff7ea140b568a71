' Reads the procedure types from ProcedureList, either all of them sorted by name or one by id,
' and wraps each failure in a BOException. GetProcedureName uses GetById to return only the name.
Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>The procedure types (ProcedureList, seeded by 039's sql). Pattern: ManagerBO.vb.</summary>
    Public NotInheritable Class ProcedureBO

        Private Sub New()
        End Sub

        Public Shared Function GetAll(Optional ByVal trans As IDbTransaction = Nothing) As ProcedureDS
            Try
                Dim ds As New ProcedureDS()
                ' ORDER BY name gives callers a fixed alphabetical order.
                DataAccess.Fill(ds.Procedure, "SELECT * FROM ProcedureList ORDER BY name", trans)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении списка процедур", ex)
            End Try
        End Function

        Public Shared Function GetById(ByVal procedureId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As ProcedureDS
            Try
                Dim ds As New ProcedureDS()
                DataAccess.Fill(ds.Procedure, "SELECT * FROM ProcedureList WHERE procedure_id = @p0", trans, procedureId)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении процедуры", ex)
            End Try
        End Function

        Public Shared Function GetProcedureName(ByVal procedureId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As String
            Dim ds = GetById(procedureId, trans)
            ' An unknown id (no row) and a NULL name both give an empty string, so the name is
            ' never Nothing; for example, a procedure that is not found prints as blank.
            Return If(ds.Procedure.Count = 0 OrElse ds.Procedure(0).IsnameNull(), String.Empty, ds.Procedure(0).name)
        End Function

    End Class

End Namespace
