' Reads and saves the prosecutions of a procedure (Prosecution) and the violations attached to
' each one (ProsecutionViolation), all in the caller's optional transaction. Prosecution ids are
' integers, not Guids, so violations are read by that integer id. AddProsecution and
' AddProsecutionViolation save their table as it stands, with no wrapping of errors.
Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>The prosecutions of controlling persons in a procedure, and the violations each is for. Pattern: ManagerBO.vb.</summary>
    Public NotInheritable Class ProsecutionBO

        Private Sub New()
        End Sub

        Public Shared Function GetAllProsecutions(ByVal manprocId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As ProsecutionDS
            Try
                Dim ds As New ProsecutionDS()
                ' Sorting by prosecution_id lists the prosecutions in id order.
                DataAccess.Fill(ds.Prosecution, "SELECT * FROM Prosecution WHERE manproc_id = @p0 ORDER BY prosecution_id", trans, manprocId)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении привлечений к ответственности", ex)
            End Try
        End Function

        ''' <summary>The largest id in use, 0 when there is none (new rows number on from it).</summary>
        Public Shared Function GetLastId(Optional ByVal trans As IDbTransaction = Nothing) As Integer
            ' COALESCE turns the NULL that MAX gives on an empty table into 0, which CInt can
            ' convert; for example, ids 3 and 7 give 7.
            Return CInt(DataAccess.ExecuteScalar("SELECT COALESCE(MAX(prosecution_id), 0) FROM Prosecution", trans))
        End Function

        Public Shared Sub AddProsecution(ByVal ds As ProsecutionDS, Optional ByVal trans As IDbTransaction = Nothing)
            DataAccess.Update(ds.Prosecution, trans)
        End Sub

        Public Shared Function GetViolationsByProsecutionId(ByVal prosecutionId As Integer, Optional ByVal trans As IDbTransaction = Nothing) As ProsecutionViolationDS
            Dim ds As New ProsecutionViolationDS()
            DataAccess.Fill(ds.ProsecutionViolation, "SELECT * FROM ProsecutionViolation WHERE prosecution_id = @p0", trans, prosecutionId)
            Return ds
        End Function

        Public Shared Sub AddProsecutionViolation(ByVal ds As ProsecutionViolationDS, Optional ByVal trans As IDbTransaction = Nothing)
            DataAccess.Update(ds.ProsecutionViolation, trans)
        End Sub

    End Class

End Namespace
