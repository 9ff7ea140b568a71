' Reads, creates and saves a procedure's incoming letters, and links them through reply_id to the
' outgoing letters they answer. Most readers pass a WHERE text, which may end in ORDER BY, to Load
' with positional values. The "without reply" variants add NoReplySql to leave out letters that an
' outgoing letter already answers. Four readers take a mailId that is returned even when it falls
' outside their other conditions. Numbering and filtered reading go through MailOutBO's shared
' helpers, and SetReplyForMailIn reads MailOutBO's letters to fill the display column _reply.
Namespace GALRIRIX.GARTARO.Data.BO.Mail

    ''' <summary>The incoming letters of a procedure (MailDS.MailIn). Pattern: ManagerBO.vb.</summary>
    Public NotInheritable Class MailInBO

        ' An answer to an incoming letter is an outgoing letter whose reply_id names it.
        Private Const NoReplySql As String = " AND NOT EXISTS (SELECT 1 FROM MailOut O WHERE O.reply_id = MailIn.mail_id)"

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Adds nothing after the where text, so each caller supplies its own ORDER BY; GetById has
        ''' none.
        ''' </summary>
        Private Shared Function Load(ByVal where As String, ByVal trans As IDbTransaction, ByVal ParamArray args() As Object) As MailDS
            Try
                Dim ds As New MailDS()
                DataAccess.Fill(ds.MailIn, "SELECT * FROM MailIn " & where, trans, args)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении входящей корреспонденции", ex)
            End Try
        End Function

        Public Shared Function GetById(ByVal mailId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As MailDS
            Return Load("WHERE mail_id = @p0", trans, mailId)
        End Function

        Public Shared Function GetByManProcId(ByVal manProcId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As MailDS
            Return Load("WHERE manproc_id = @p0 ORDER BY receipt_date", trans, manProcId)
        End Function

        Public Shared Function GetByManProcIdAndIncludeReport(ByVal manProcId As Guid, ByVal includeReport As Boolean) As MailDS
            ' COALESCE counts a null include_report as false, so includeReport False also returns
            ' letters with no value set.
            Return Load("WHERE manproc_id = @p0 AND COALESCE(include_report, false) = @p1 ORDER BY receipt_date", Nothing, manProcId, includeReport)
        End Function

        ''' <summary>The letters of the procedure, and the letter mailId wherever it stands.</summary>
        Public Shared Function GetByManProcIdAndMailId(ByVal manProcId As Guid, ByVal mailId As Guid) As MailDS
            ' The OR brings in mailId even when that letter belongs to another procedure.
            Return Load("WHERE manproc_id = @p0 OR mail_id = @p1 ORDER BY receipt_date", Nothing, manProcId, mailId)
        End Function

        Public Shared Function GetWithoutReplyByManProcIdAndMailId(ByVal manProcId As Guid, ByVal mailId As Guid) As MailDS
            ' The brackets make the no-reply test apply only to the procedure's letters; mailId is
            ' returned even when it has been answered.
            Return Load("WHERE (manproc_id = @p0" & NoReplySql & ") OR mail_id = @p1 ORDER BY receipt_date", Nothing, manProcId, mailId)
        End Function

        ''' <summary>The letters of the procedure received since receiptDate (or without a date).</summary>
        Public Shared Function GetByManProcIdAndReceiptDate(ByVal manProcId As Guid, ByVal receiptDate As DateTime) As MailDS
            ' Letters with no receipt date are kept, whatever receiptDate is.
            Return Load("WHERE manproc_id = @p0 AND (receipt_date >= @p1 OR receipt_date IS NULL) ORDER BY receipt_date", Nothing, manProcId, receiptDate)
        End Function

        Public Shared Function GetWithoutReplyByManProcIdAndReceiptDate(ByVal manProcId As Guid, ByVal receiptDate As DateTime) As MailDS
            Return Load("WHERE manproc_id = @p0 AND (receipt_date >= @p1 OR receipt_date IS NULL)" & NoReplySql & " ORDER BY receipt_date", Nothing, manProcId, receiptDate)
        End Function

        Public Shared Function GetByManProcIdAndReceiptDateOrMailId(ByVal manProcId As Guid, ByVal receiptDate As DateTime, ByVal mailId As Guid) As MailDS
            Return Load("WHERE (manproc_id = @p0 AND (receipt_date >= @p1 OR receipt_date IS NULL)) OR mail_id = @p2 ORDER BY receipt_date", Nothing, manProcId, receiptDate, mailId)
        End Function

        Public Shared Function GetWithoutReplyByManProcIdAndReceiptDateOrMailId(ByVal manProcId As Guid, ByVal receiptDate As DateTime, ByVal mailId As Guid) As MailDS
            ' Has the same shape as GetWithoutReplyByManProcIdAndMailId, with the date condition
            ' added inside the brackets.
            Return Load("WHERE (manproc_id = @p0 AND (receipt_date >= @p1 OR receipt_date IS NULL)" & NoReplySql & ") OR mail_id = @p2 ORDER BY receipt_date", Nothing, manProcId, receiptDate, mailId)
        End Function

        Public Shared Function GetByFilter(ByVal manProcId As Guid, ByVal filterWhere As String, ByVal filterParams As IEnumerable) As MailDS
            Try
                Dim ds As New MailDS()
                ' The procedure id is the fixed value @p0; MailOutBO's helpers join the caller's
                ' clause and values to it.
                MailOutBO.FillFiltered(ds.MailIn, "SELECT * FROM MailIn" & MailOutBO.JoinWhere(filterWhere, "manproc_id = @p0") & " ORDER BY receipt_date",
                                       filterParams, manProcId)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении входящей корреспонденции", ex)
            End Try
        End Function

        ''' <summary>A new letter with its own id, not yet added to the table.</summary>
        Public Shared Function NewMailInRow(ByVal ds As MailDS) As MailDS.MailInRow
            Dim row = ds.MailIn.NewMailInRow()
            row.mail_id = Guid.NewGuid()
            Return row
        End Function

        Public Shared Function GetNextMailInNumber(ByVal manProcId As Guid, ByVal trans As IDbTransaction) As String
            Try
                ' The next number is the value MailOutBO.MaxNumber returns for MailIn in this
                ' procedure plus one, as text: 7 gives "8".
                Return (MailOutBO.MaxNumber("MailIn", manProcId, trans) + 1).ToString()
            Catch ex As Exception
                Throw New BOException("Ошибка при получении номера входящего письма", ex)
            End Try
        End Function

        ''' <summary>Writes the new letters and returns the id of the first.</summary>
        Public Shared Function Create(ByVal ds As MailDS, Optional ByVal trans As IDbTransaction = Nothing) As Guid
            ' The added rows are picked before Update, so the result does not depend on the row
            ' states after writing. With no added rows the result is Guid.Empty.
            Dim added = ds.MailIn.Where(Function(r) r.RowState = DataRowState.Added).ToList()
            Update(ds, trans)
            Return If(added.Count > 0, added(0).mail_id, Guid.Empty)
        End Function

        Public Shared Sub Update(ByVal ds As MailDS, ByVal trans As IDbTransaction)
            Try
                DataAccess.Update(ds.MailIn, trans)
            Catch ex As Exception
                Throw New BOException("Ошибка при сохранении входящей корреспонденции", ex)
            End Try
        End Sub

        Public Shared Sub Update396(ByVal ds As MailDS)
            ' The same write, with no transaction.
            Update(ds, Nothing)
        End Sub

        Public Shared Sub UpdateHasPinnedFile(ByVal mailId As Guid, ByVal hasPinnedFile As Boolean, ByVal trans As IDbTransaction)
            ' Changes one column directly in the database, without going through the dataset.
            DataAccess.Execute("UPDATE MailIn SET has_pinned_file = @p0 WHERE mail_id = @p1", trans, hasPinnedFile, mailId)
        End Sub

        ''' <summary>
        ''' The procedure's answers to its requests (the incoming letters whose reply_id names an outgoing
        ''' letter), each with its request, by the request's send date. A request whose name says it asks
        ''' about the debtor's spouse (" по супругу/супруге должника", as MailInPropsForm reads it) gets
        ''' RequestItemModel.SpouseRequestType.
        ''' </summary>
        Public Shared Function GetWithReplyWithRequestType(ByVal manProcId As Guid) As List(Of GALRIRIX.GARTARO.Domain.FA.PhysBanruptcyDoc.RequestItemModel)
            ' The inner join keeps only letters whose reply_id names an existing outgoing letter.
            ' Letters with the same send date are then ordered by receipt date.
            Dim rows = DataAccess.Fill(New DataTable(), "SELECT O.type_request, O.document_name, O.sender, O.send_date, I.receipt_date, I.notes " &
                "FROM MailIn I JOIN MailOut O ON O.mail_id = I.reply_id WHERE I.manproc_id = @p0 ORDER BY O.send_date, I.receipt_date", Nothing, manProcId)
            ' Null columns become empty text, and dates are written as day.month.year.
            Dim text = Function(value As Object) If(IsDBNull(value), String.Empty, CStr(value))
            Dim day = Function(value As Object) If(IsDBNull(value), String.Empty, CDate(value).ToString("dd.MM.yyyy"))
            ' The spouse phrase in the request's name outranks its type_request. When the name has
            ' no such phrase and type_request is null, the type is UnknownType.
            Return rows.Rows.Cast(Of DataRow)().Select(Function(row) New GALRIRIX.GARTARO.Domain.FA.PhysBanruptcyDoc.RequestItemModel With {
                .RequestType = If(text(row("document_name")).Contains(" по супругу должника") OrElse text(row("document_name")).Contains(" по супруге должника"),
                    GALRIRIX.GARTARO.Domain.FA.PhysBanruptcyDoc.RequestItemModel.SpouseRequestType,
                    If(IsDBNull(row("type_request")), GALRIRIX.GARTARO.Domain.FA.PhysBanruptcyDoc.RequestItemModel.UnknownType, CInt(row("type_request")))),
                .Title = text(row("document_name")), .Sender = text(row("sender")), .SendDate = day(row("send_date")),
                .ReceiptDate = day(row("receipt_date")), .Notes = text(row("notes"))}).ToList()
        End Function

        ''' <summary>Fills _reply of each letter with the number of the outgoing letter its reply_id names.</summary>
        Public Shared Sub SetReplyForMailIn(ByVal manProcId As Guid, ByVal ds As MailDS)
            ' All of the procedure's outgoing letters are loaded once, then looked up by id for
            ' each letter.
            Dim letters = MailOutBO.GetByManProcId(manProcId)
            For Each row In ds.MailIn.Where(Function(r) Not r.Isreply_idNull())
                Dim letter = letters.MailOut.FindBymail_id(row.reply_id)
                ' A reply_id with no matching letter, or a letter without a number, leaves _reply
                ' as it was.
                If letter IsNot Nothing AndAlso Not letter.Ismail_numberNull() Then row._reply = letter.mail_number
            Next
            ' Marks every row of the table unchanged, so the _reply values, and any other pending
            ' edits, are not seen as changes by a later save.
            ds.MailIn.AcceptChanges()
        End Sub

    End Class

End Namespace
