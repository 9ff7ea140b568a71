' Reads and writes the post registries of a procedure in MailRegistry, reusing MailOutBO's
' FillFiltered and JoinWhere for the grid query. It also stores the identifier, cost, batch name
' and notes that the post service returns for a registry. Reads and table saves come back as
' BOException, while the single-column updates let errors pass unwrapped.
Namespace GALRIRIX.GARTARO.Data.BO.Mail

    ''' <summary>The registries of outgoing letters handed to the post (MailRegistry). Pattern: ManagerBO.vb.</summary>
    Public NotInheritable Class MailRegistryBO

        Private Sub New()
        End Sub

        Public Shared Function GetById(ByVal manProcId As Guid, ByVal registryId As Guid) As MailRegistryDS
            Try
                Dim ds As New MailRegistryDS()
                ' Both the procedure and the registry id must match, so a registry of another
                ' procedure yields an empty table.
                DataAccess.Fill(ds.MailRegistry, "SELECT * FROM MailRegistry WHERE manproc_id = @p0 AND registry_id = @p1", Nothing, manProcId, registryId)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении реестра почтовых отправлений", ex)
            End Try
        End Function

        Public Shared Function GetByFilter(ByVal manProcId As Guid, ByVal filterWhere As String, ByVal filterParams As IEnumerable) As MailRegistryDS
            Try
                Dim ds As New MailRegistryDS()
                ' A non-empty filterWhere brings its own WHERE and named parameters; the procedure
                ' condition is then joined with AND.
                MailOutBO.FillFiltered(ds.MailRegistry, "SELECT * FROM MailRegistry" & MailOutBO.JoinWhere(filterWhere, "manproc_id = @p0") &
                                       " ORDER BY send_date", filterParams, manProcId)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении реестров почтовых отправлений", ex)
            End Try
        End Function

        Public Shared Sub Update(ByVal ds As MailRegistryDS)
            ' Writes without a transaction.
            UpdateAll(ds, Nothing)
        End Sub

        Public Shared Sub UpdateAll(ByVal ds As MailRegistryDS, ByVal trans As IDbTransaction)
            Try
                DataAccess.Update(ds.MailRegistry, trans)
            Catch ex As Exception
                Throw New BOException("Ошибка при сохранении реестра почтовых отправлений", ex)
            End Try
        End Sub

        Public Shared Sub UpdateRussianPostIdByRegistryId(ByVal russianPostId As String, ByVal registryId As Guid)
            ' Not wrapped in BOException.
            DataAccess.Execute("UPDATE MailRegistry SET russian_post_id = @p0 WHERE registry_id = @p1", Nothing, russianPostId, registryId)
        End Sub

        ''' <summary>The batch's cost and header as the post reports them; the card ids and comments go to the notes.</summary>
        Public Shared Sub UpdateRussianPostInfoByRegistryId(ByVal amount As Double, ByVal batchName As String, ByVal registryCardIds As String,
                                                            ByVal comments As String, ByVal registryId As Guid)
            ' notes is overwritten, not appended to; the card ids and comments are joined with
            ' CRLF and empty or Nothing parts are skipped, so card ids "12,13" with no comments
            ' give just "12,13", and with neither part notes is left with no text.
            DataAccess.Execute("UPDATE MailRegistry SET russian_post_batch_amount = @p0, russian_post_batch_name = @p1, notes = @p2 WHERE registry_id = @p3",
                               Nothing, CDec(amount), batchName,
                               String.Join(vbCrLf, {registryCardIds, comments}.Where(Function(s) Not String.IsNullOrEmpty(s))), registryId)
        End Sub

    End Class

End Namespace
