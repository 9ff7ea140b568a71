' Gives data access to outgoing letters and to the registries kept in the same MailOut table. Each
' Get method builds a WHERE text and passes it to Load, which fills a new MailOutDS and wraps
' failures in BOException. FillFiltered, JoinWhere and MaxNumber are shared with MailOtherBO and
' MailRegistryBO for grid filters and for numbering. Writes go through Update, which Create,
' UpdateAll and Update396_3991 all reach. The single-column updates for the post service
' identifiers and the pinned-file flag call DataAccess.Execute directly, without wrapping.
Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>
    ''' The outgoing letters of a procedure (MailOut). A row with is_list set is a registry of
    ''' letters; the letters in it point to it with parent_id. Pattern: ManagerBO.vb.
    ''' </summary>
    Public NotInheritable Class MailOutBO

        ''' <summary>What an outgoing letter asks for (type_request).</summary>
        Public Enum TypeRequestEnum
            Sended = 0
            InitialRequest = 1
            RepeatedRequest = 2
        End Enum

        ' An answer to a letter is an incoming letter whose reply_id names it.
        Private Const NoReplySql As String = " AND NOT EXISTS (SELECT 1 FROM MailIn I WHERE I.reply_id = MailOut.mail_id)"

        Private Sub New()
        End Sub

        ''' <summary>
        ''' trans may be Nothing, which the callers pass to read outside any transaction.
        ''' </summary>
        Private Shared Function Load(ByVal where As String, ByVal trans As IDbTransaction, ByVal ParamArray args() As Object) As MailOutDS
            Try
                Dim ds As New MailOutDS()
                DataAccess.Fill(ds.MailOut, "SELECT * FROM MailOut " & where, trans, args)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении исходящей корреспонденции", ex)
            End Try
        End Function

        ''' <summary>Fills the table with the query and the filter's own named parameters (a screen's filter).</summary>
        Friend Shared Function FillFiltered(Of T As DataTable)(ByVal table As T, ByVal sql As String, ByVal filterParams As IEnumerable, ByVal ParamArray args() As Object) As T
            ' The command is built with the positional args, and each filter parameter is then
            ' copied into a new parameter of this command by name and value instead of being added
            ' as it is.
            Using command = DataAccess.CreateCommand(sql, Nothing, args)
                If filterParams IsNot Nothing Then
                    For Each p As IDataParameter In filterParams
                        Dim parameter = command.CreateParameter()
                        parameter.ParameterName = p.ParameterName
                        ' A Nothing value becomes DBNull.Value, because a parameter whose Value is
                        ' Nothing would not be sent as SQL NULL.
                        parameter.Value = If(p.Value, DBNull.Value)
                        command.Parameters.Add(parameter)
                    Next
                End If
                ' The adapter comes from the provider factory of the command's own connection, so
                ' it matches whatever provider DataAccess uses.
                Dim adapter = DbProviderFactories.GetFactory(command.Connection).CreateDataAdapter()
                adapter.SelectCommand = command
                adapter.Fill(table)
            End Using
            Return table
        End Function

        ''' <summary>The filter's WHERE clause (may be empty) joined with the procedure's condition.</summary>
        Friend Shared Function JoinWhere(ByVal filterWhere As String, ByVal condition As String) As String
            ' An empty filter gives " WHERE " plus the condition; a filter " WHERE status = @s"
            ' gives " WHERE status = @s AND manproc_id = @p0 …".
            If String.IsNullOrWhiteSpace(filterWhere) Then Return " WHERE " & condition
            Return filterWhere & " AND " & condition
        End Function

        ''' <summary>The largest numeric mail_number of the procedure's rows in the table (0 if none).</summary>
        Friend Shared Function MaxNumber(ByVal table As String, ByVal manProcId As Guid, ByVal trans As IDbTransaction, Optional ByVal extra As String = "") As Long
            ' The PostgreSQL regex keeps only strings of 1 to 18 digits, which always fit bigint,
            ' so the CAST cannot fail; "3", "10" and "10a" give MAX 10. extra is appended after
            ' the regex and must start with " AND".
            Dim value = DataAccess.ExecuteScalar("SELECT MAX(CAST(mail_number AS bigint)) FROM " & table &
                                                 " WHERE manproc_id = @p0 AND mail_number ~ '^[0-9]{1,18}$'" & extra, trans, manProcId)
            ' MAX over no matching rows is NULL, so the result is 0 and the first number handed
            ' out is 1.
            Return If(IsDBNull(value) OrElse value Is Nothing, 0L, CLng(value))
        End Function

        Public Shared Function GetAll(Optional ByVal trans As IDbTransaction = Nothing) As MailOutDS
            ' The empty condition reads every letter and registry of every procedure, with no
            ' order.
            Return Load("", trans)
        End Function

        Public Shared Function GetById(ByVal mailId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As MailOutDS
            Return Load("WHERE mail_id = @p0", trans, mailId)
        End Function

        Public Shared Function GetByManProcId(ByVal manProcId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As MailOutDS
            Return Load("WHERE manproc_id = @p0 ORDER BY send_date", trans, manProcId)
        End Function

        ''' <summary>The letters of the procedure, and the letter mailId wherever it stands.</summary>
        Public Shared Function GetByManProcIdAndMailId(ByVal manProcId As Guid, ByVal mailId As Guid) As MailOutDS
            ' The OR brings in the letter mailId even when it belongs to another procedure, so the
            ' current letter is in the list.
            Return Load("WHERE manproc_id = @p0 OR mail_id = @p1 ORDER BY send_date", Nothing, manProcId, mailId)
        End Function

        Public Shared Function GetWithoutReplyByManProcIdAndMailId(ByVal manProcId As Guid, ByVal mailId As Guid) As MailOutDS
            ' The no-reply condition sits inside the parentheses with the procedure, so the letter
            ' mailId comes back even when it has been answered.
            Return Load("WHERE (manproc_id = @p0" & NoReplySql & ") OR mail_id = @p1 ORDER BY send_date", Nothing, manProcId, mailId)
        End Function

        ''' <summary>The letters of the procedure sent since sendDate (or without a date).</summary>
        Public Shared Function GetByManProcIdAndSendDate(ByVal manProcId As Guid, ByVal sendDate As DateTime) As MailOutDS
            ' Letters without a send date are kept; PostgreSQL sorts their NULL dates last in
            ' ascending order.
            Return Load("WHERE manproc_id = @p0 AND (send_date >= @p1 OR send_date IS NULL) ORDER BY send_date", Nothing, manProcId, sendDate)
        End Function

        Public Shared Function GetWithoutReplyByManProcIdAndSendDate(ByVal manProcId As Guid, ByVal sendDate As DateTime) As MailOutDS
            Return Load("WHERE manproc_id = @p0 AND (send_date >= @p1 OR send_date IS NULL)" & NoReplySql & " ORDER BY send_date", Nothing, manProcId, sendDate)
        End Function

        Public Shared Function GetByManProcIdAndSendDateOrMailId(ByVal manProcId As Guid, ByVal sendDate As DateTime, ByVal mailId As Guid) As MailOutDS
            Return Load("WHERE (manproc_id = @p0 AND (send_date >= @p1 OR send_date IS NULL)) OR mail_id = @p2 ORDER BY send_date", Nothing, manProcId, sendDate, mailId)
        End Function

        Public Shared Function GetWithoutReplyByManProcIdAndSendDateOrMailId(ByVal manProcId As Guid, ByVal sendDate As DateTime, ByVal mailId As Guid) As MailOutDS
            Return Load("WHERE (manproc_id = @p0 AND (send_date >= @p1 OR send_date IS NULL)" & NoReplySql & ") OR mail_id = @p2 ORDER BY send_date", Nothing, manProcId, sendDate, mailId)
        End Function

        Public Shared Function GetByManProcIdAndSendDatesPeriod(ByVal manProcId As Guid, ByVal startDate As DateTime, ByVal endDate As DateTime) As MailOutDS
            ' BETWEEN includes both ends, and letters without a send date drop out, unlike in the
            ' other date queries.
            Return Load("WHERE manproc_id = @p0 AND send_date BETWEEN @p1 AND @p2 ORDER BY send_date", Nothing, manProcId, startDate, endDate)
        End Function

        ''' <summary>The letters (isList False) or registries (isList True) of the procedure; filter is SQL the caller builds.</summary>
        Public Shared Function GetFiltered(ByVal manProcId As Guid, ByVal filter As String, ByVal isList As Boolean) As MailOutDS
            ' COALESCE counts a NULL is_list as a plain letter; filter is pasted into the SQL
            ' inside parentheses, so it must be SQL text and not a value.
            Return Load("WHERE manproc_id = @p0 AND COALESCE(is_list, false) = @p1" &
                        If(String.IsNullOrWhiteSpace(filter), "", " AND (" & filter & ")") & " ORDER BY send_date", Nothing, manProcId, isList)
        End Function

        Public Shared Function GetByFilter(ByVal manProcId As Guid, ByVal isList As Boolean, ByVal filterWhere As String, ByVal filterParams As IEnumerable) As MailOutDS
            Try
                Dim ds As New MailOutDS()
                ' Works like GetFiltered, but the filter brings its own WHERE and named parameters
                ' through FillFiltered.
                FillFiltered(ds.MailOut, "SELECT * FROM MailOut" & JoinWhere(filterWhere, "manproc_id = @p0 AND COALESCE(is_list, false) = @p1") &
                             " ORDER BY send_date", filterParams, manProcId, isList)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении исходящей корреспонденции", ex)
            End Try
        End Function

        ''' <summary>The letters in the registry row reestrId (parent_id).</summary>
        Public Shared Function GetReestr(ByVal reestrId As Guid) As MailOutDS
            ' There is no procedure condition; the registry id alone selects the letters.
            Return Load("WHERE parent_id = @p0 ORDER BY send_date", Nothing, reestrId)
        End Function

        Public Shared Function GetMailByMailRegistryID(ByVal manProcId As Guid, ByVal registryId As Guid) As MailOutDS
            Return Load("WHERE manproc_id = @p0 AND mail_registry_id = @p1 ORDER BY send_date", Nothing, manProcId, registryId)
        End Function

        ''' <summary>The outgoing letter made from the generated document, Guid.Empty if none.</summary>
        Public Shared Function FindDocument(ByVal originalDocumentId As Guid) As Guid
            ' Unlike MailOtherBO.FindDocument there is no type condition; LIMIT 1 returns any one
            ' match.
            Dim value = DataAccess.ExecuteScalar("SELECT mail_id FROM MailOut WHERE original_document_id = @p0 LIMIT 1", Nothing, originalDocumentId)
            Return If(value Is Nothing OrElse IsDBNull(value), Guid.Empty, CType(value, Guid))
        End Function

        ''' <summary>A new letter with its own id, not yet added to the table.</summary>
        Public Shared Function NewMailOutRow(ByVal ds As MailOutDS) As MailOutDS.MailOutRow
            Dim row = ds.MailOut.NewMailOutRow()
            ' The caller sets the fields and adds the row to ds.MailOut before calling Create.
            row.mail_id = Guid.NewGuid()
            Return row
        End Function

        ''' <summary>The next free number of the procedure's outgoing letters.</summary>
        Public Shared Function GetNextMailNumberSimply(ByVal manProcId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As Long
            ' Registry rows are left out, so their mail_number never moves the letters' sequence;
            ' a highest letter number of 41 gives 42.
            Return MaxNumber("MailOut", manProcId, trans, " AND NOT COALESCE(is_list, false)") + 1
        End Function

        Public Shared Function GetNextMailNumber(ByVal manProcId As Guid, ByVal trans As IDbTransaction) As String
            Try
                Return GetNextMailNumberSimply(manProcId, trans).ToString()
            Catch ex As Exception
                Throw New BOException("Ошибка при получении номера исходящего письма", ex)
            End Try
        End Function

        Public Shared Function GetCountMail(ByVal manProcId As Guid) As Long
            ' Counts letters only, not registries.
            Return CLng(DataAccess.ExecuteScalar("SELECT COUNT(*) FROM MailOut WHERE manproc_id = @p0 AND NOT COALESCE(is_list, false)", Nothing, manProcId))
        End Function

        ''' <summary>The letters sent in the current year of the time provider (an object with Now).</summary>
        Public Shared Function GetCountMailInYear(ByVal manProcId As Guid, ByVal timeProvider As Object) As Long
            ' timeProvider is typed Object, so Now is found by late binding at run time, and an
            ' object without it fails there.
            Dim now As DateTime = timeProvider.Now
            ' The window runs from 1 January of the current year up to, but not including, 1
            ' January of the next year; letters without a send date are not counted.
            Return CLng(DataAccess.ExecuteScalar("SELECT COUNT(*) FROM MailOut WHERE manproc_id = @p0 AND NOT COALESCE(is_list, false) " &
                                                 "AND send_date >= @p1 AND send_date < @p2", Nothing, manProcId, New DateTime(now.Year, 1, 1), New DateTime(now.Year + 1, 1, 1)))
        End Function

        ''' <summary>Writes the new letters and returns the id of the first.</summary>
        Public Shared Function Create(ByVal ds As MailOutDS, Optional ByVal trans As IDbTransaction = Nothing) As Guid
            ' ToList takes a snapshot of the added rows before Update, while they still carry the
            ' Added state.
            Dim added = ds.MailOut.Where(Function(r) r.RowState = DataRowState.Added).ToList()
            Update(ds, trans)
            Return If(added.Count > 0, added(0).mail_id, Guid.Empty)
        End Function

        Public Shared Sub Update(ByVal ds As MailOutDS, ByVal trans As IDbTransaction)
            Try
                DataAccess.Update(ds.MailOut, trans)
            Catch ex As Exception
                Throw New BOException("Ошибка при сохранении исходящей корреспонденции", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Same as Update.
        ''' </summary>
        Public Shared Sub UpdateAll(ByVal ds As MailOutDS, ByVal trans As IDbTransaction)
            Update(ds, trans)
        End Sub

        Public Shared Sub Update396_3991(ByVal ds As MailOutDS)
            ' Same as Update, with no transaction.
            Update(ds, Nothing)
        End Sub

        Public Shared Sub Delete(ByVal mailId As Guid, Optional ByVal trans As IDbTransaction = Nothing)
            Try
                ' Deletes the one row by id; letters whose parent_id names it are not touched
                ' here.
                DataAccess.Execute("DELETE FROM MailOut WHERE mail_id = @p0", trans, mailId)
            Catch ex As Exception
                Throw New BOException("Ошибка при удалении исходящего письма", ex)
            End Try
        End Sub

        ''' <summary>Writes the letters' changes, then takes off the registry those no longer in the table.</summary>
        Public Shared Sub RemoveFromMailRegistry(ByVal ds As MailOutDS, ByVal manProcId As Guid, ByVal registryId As Guid)
            Try
                ' Ids of the rows still present count as kept; every row marked Deleted leaves the
                ' registry.
                Dim kept = ds.MailOut.Where(Function(r) r.RowState <> DataRowState.Deleted).Select(Function(r) r.mail_id).ToArray()
                For Each row In ds.MailOut.Where(Function(r) r.RowState = DataRowState.Deleted).ToList()
                    ' Restoring the deleted rows keeps DataAccess.Update from deleting those
                    ' letters from MailOut; they only lose their registry link below.
                    row.RejectChanges()
                Next
                DataAccess.Update(ds.MailOut, Nothing)
                ' The kept ids go as an array to PostgreSQL ANY. For example, with A, B and C in
                ' the registry and B deleted in the grid, only B's mail_registry_id is set to
                ' NULL.
                DataAccess.Execute("UPDATE MailOut SET mail_registry_id = NULL WHERE manproc_id = @p0 AND mail_registry_id = @p1 AND NOT (mail_id = ANY(@p2))",
                                   Nothing, manProcId, registryId, kept)
                ' The restored rows are then dropped from the in-memory table, so the caller sees
                ' only the letters that stay in the registry.
                For Each row In ds.MailOut.Where(Function(r) Not kept.Contains(r.mail_id)).ToList()
                    ds.MailOut.Rows.Remove(row)
                Next
            Catch ex As Exception
                Throw New BOException("Ошибка при исключении писем из реестра", ex)
            End Try
        End Sub

        Public Shared Sub UpdateHasPinnedFile(ByVal mailId As Guid, ByVal hasPinnedFile As Boolean, ByVal trans As IDbTransaction)
            ' Not wrapped in BOException, and it runs inside trans when one is given.
            DataAccess.Execute("UPDATE MailOut SET has_pinned_file = @p0 WHERE mail_id = @p1", trans, hasPinnedFile, mailId)
        End Sub

        Public Shared Sub UpdateRussianPostIdByMailId(ByVal russianPostId As String, ByVal mailId As Guid)
            DataAccess.Execute("UPDATE MailOut SET russian_post_id = @p0 WHERE mail_id = @p1", Nothing, russianPostId, mailId)
        End Sub

        ''' <summary>The track number and the cost of the shipment russianPostId, as the post reports them.</summary>
        Public Shared Sub UpdateRussianPostInfoByRussianPostId(ByVal trackNumber As String, ByVal amount As Double, ByVal russianPostId As String)
            ' CDec turns the Double into a Decimal for the column, and every row with that
            ' russian_post_id is updated.
            DataAccess.Execute("UPDATE MailOut SET post_track_number = @p0, russian_post_shipment_amount = @p1 WHERE russian_post_id = @p2",
                               Nothing, trackNumber, CDec(amount), russianPostId)
        End Sub

        ''' <summary>Fills _reply of each letter with the number of the incoming letter its reply_id names.</summary>
        Public Shared Sub SetReplyForMailOut(ByVal manProcId As Guid, ByVal ds As MailOutDS)
            ' All incoming letters of the procedure are loaded once and looked up by primary key
            ' for each outgoing letter.
            Dim letters = Mail.MailInBO.GetByManProcId(manProcId)
            For Each row In ds.MailOut.Where(Function(r) Not r.Isreply_idNull())
                Dim letter = letters.MailIn.FindBymail_id(row.reply_id)
                ' Letters whose reply is missing or has no number keep their current _reply.
                If letter IsNot Nothing AndAlso Not letter.Ismail_numberNull() Then row._reply = letter.mail_number
            Next
            ' AcceptChanges stops _reply from counting as an edit, but it also accepts any other
            ' pending changes in ds.MailOut, so those are never written; call this only on freshly
            ' loaded data.
            ds.MailOut.AcceptChanges()
        End Sub

    End Class

End Namespace
