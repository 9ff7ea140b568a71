' Reads, saves, deletes and moves the financial analyses of procedures. The readers share Load,
' which orders rows by creation date and wraps failures in a BOException. Create fills missing
' dates from a flat list before writing. Delete removes an analysis's figures before the analysis
' itself, and MoveAll reassigns analyses from one procedure to another in bulk.
Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>The financial analyses of a procedure (Finanaliz). Pattern: ManagerBO.vb.</summary>
    Public NotInheritable Class FinanalizBO

        Private Sub New()
        End Sub

        Private Shared Function Load(ByVal where As String, ByVal ParamArray args() As Object) As FinanalizDS
            Try
                Dim ds As New FinanalizDS()
                DataAccess.Fill(ds.Finanaliz, "SELECT * FROM Finanaliz " & where & " ORDER BY date_created", Nothing, args)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении финансового анализа", ex)
            End Try
        End Function

        Public Shared Function GetAll() As FinanalizDS
            ' An empty clause reads every analysis of every procedure.
            Return Load("")
        End Function

        Public Shared Function GetById(ByVal finanalizId As Guid) As FinanalizDS
            Return Load("WHERE finanaliz_id = @p0", finanalizId)
        End Function

        Public Shared Function GetList(ByVal manprocId As Guid) As FinanalizDS
            Return Load("WHERE manproc_id = @p0", manprocId)
        End Function

        ''' <summary>Saves the analyses of the set; the dates list holds start and finish of each, in turn, for those that lack them.</summary>
        Public Shared Sub Create(ByVal ds As FinanalizDS, ByVal dates As ArrayList, Optional ByVal trans As IDbTransaction = Nothing)
            For i = 0 To ds.Finanaliz.Count - 1
                Dim row = ds.Finanaliz(i)
                ' Row i takes dates(2i) as its start and dates(2i + 1) as its finish, so row 1
                ' uses items 2 and 3. A date already set is kept, and a list too short for a row
                ' leaves that date null.
                If row.IsNull("date_start") AndAlso dates.Count > 2 * i Then row.date_start = CDate(dates(2 * i))
                If row.IsNull("date_finish") AndAlso dates.Count > 2 * i + 1 Then row.date_finish = CDate(dates(2 * i + 1))
            Next
            Try
                DataAccess.Update(ds.Finanaliz, trans)
            Catch ex As Exception
                Throw New BOException("Ошибка при сохранении финансового анализа", ex)
            End Try
        End Sub

        ''' <summary>Deletes the analysis with its figures.</summary>
        Public Shared Sub Delete(ByVal finanalizId As Guid, Optional ByVal trans As IDbTransaction = Nothing)
            ' The figures go first so no Finanaliz_data row is left pointing at a deleted
            ' analysis. Passing trans puts both deletes in one transaction.
            DataAccess.Execute("DELETE FROM Finanaliz_data WHERE finanaliz_id = @p0", trans, finanalizId)
            DataAccess.Execute("DELETE FROM Finanaliz WHERE finanaliz_id = @p0", trans, finanalizId)
        End Sub

        ''' <summary>Moves every analysis of one procedure to another.</summary>
        Public Shared Sub MoveAll(ByVal fromManprocId As Guid, ByVal toManprocId As Guid)
            ' Failures here reach the caller as DataAccess raises them.
            DataAccess.Execute("UPDATE Finanaliz SET manproc_id = @p1 WHERE manproc_id = @p0", Nothing, fromManprocId, toManprocId)
        End Sub

    End Class

End Namespace
