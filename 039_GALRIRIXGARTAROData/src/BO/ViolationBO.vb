Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>The violations found in a procedure. Pattern: ManagerBO.vb.</summary>
    Public NotInheritable Class ViolationBO

        Private Sub New()
        End Sub

        Public Shared Function GetAllByManprocId(ByVal manprocId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As ViolationDS
            Try
                Dim ds As New ViolationDS()
                DataAccess.Fill(ds.Violation, "SELECT * FROM Violation WHERE manproc_id = @p0 ORDER BY violation_id", trans, manprocId)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении нарушений", ex)
            End Try
        End Function

        ''' <summary>The largest id in use, 0 when there is none (new rows number on from it).</summary>
        Public Shared Function GetLastId(Optional ByVal trans As IDbTransaction = Nothing) As Integer
            Return CInt(DataAccess.ExecuteScalar("SELECT COALESCE(MAX(violation_id), 0) FROM Violation", trans))
        End Function

        Public Shared Sub AddViolation(ByVal ds As ViolationDS, Optional ByVal trans As IDbTransaction = Nothing)
            DataAccess.Update(ds.Violation, trans)
        End Sub

    End Class

End Namespace
