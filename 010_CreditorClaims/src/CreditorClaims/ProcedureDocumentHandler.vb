' Builds and opens a procedure document for one manager procedure. CreateGenerator looks up the
' procedure row, picks a document and creditor identifier by procedure type, and returns a
' prepared DocumentGenerator. GenerateAndOpenDocument then fills that generator's date,
' outgoing-mail and signature parameters, generates the document and opens it. When modification
' is enabled, an outgoing-mail record is created first through GenerateMailOut, possibly confirmed
' in a dialog, and after generation it is linked back to the new document. HasAppealAfter
' separately scans the stored appeals JSON for a hearing date later than a given outcome date.
Imports Newtonsoft.Json
Imports GALRIRIX.GARTARO.Model.Procedures
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Data.InternalDS
Imports GALRIRIX.GARTARO.Reports
Imports GALRIRIX.GARTARO.Reports.BO
Imports GALRIRIX.GARTARO.Common

Namespace CreditorClaims

    Public Class ProcedureDocumentHandler
        ''' <summary>
        ''' Procedure, user and owner form are fixed at construction; the form becomes the owner of
        ''' the mail-number dialog opened in GenerateMailOut.
        ''' </summary>
        Private ReadOnly _managerProcedureId As Guid
        Private ReadOnly _UserID As Guid
        Private ReadOnly _parentForm As Form
        ''' <summary>
        ''' Fixed template identifiers; CreateGenerator pairs them as a document id and a creditor
        ''' id for each procedure type.
        ''' </summary>
        Private ReadOnly ORIGINAL_PETITION As Guid = New Guid("{000001BC-0000-0000-0000-000000000000}")
        Private ReadOnly CERITIFATE_ACCEPT_PETITION As Guid = New Guid("{000000BA-0000-0000-0000-000000000000}")
        Private ReadOnly IMENNOY_CREDITORY_PERVOE_UVEDOMLENIE As Guid = New Guid("{000000BA-0000-0000-0000-000000000000}")
        Private ReadOnly IMENNOY_CREDITORY_TRET_UVEDOMLENIE As Guid = New Guid("{00000495-0000-0000-0000-000000000000}")
        Private ReadOnly ZAKL_ADVOKATU As Guid = New Guid("{00000466-0000-0000-0000-000000000000}")
        Private ReadOnly FINUPRAVLYAUSH As Guid = New Guid("{00000535-0000-0000-0000-000000000000}")
        ''' <summary>
        ''' Computed once in the constructor, so later changes to the manager's sign image are not
        ''' seen by an existing handler.
        ''' </summary>
        Public ReadOnly HasSignImage As Boolean
        Sub New(managerProcedureId As Guid, userID As Guid, form As Form)
            _managerProcedureId = managerProcedureId
            _UserID = userID
            _parentForm = form

            ' Uses the globally current manager from GartaroState, not the procedure's manager_id;
            ' the value is False when no manager row is found or its sign image is null.
            Dim manager = ManagerBO.GetById(GartaroState.Manager_ID).Manager.FirstOrDefault
            HasSignImage = manager IsNot Nothing AndAlso Not manager.Issign_imageNull
        End Sub

        ''' <summary>
        ''' Returns True at the first appeal whose ДатаРассмотрения parses to a day strictly later
        ''' than outcomeDate. The time of day is dropped on both sides, so an appeal on the
        ''' outcome's own day does not count. Example: outcome on day 10 and appeal on day 11 gives
        ''' True, but an appeal on day 10 at 23:00 gives False. Entries with empty or unparsable
        ''' dates are skipped, and parsing follows the current culture.
        ''' </summary>
        Public Function HasAppealAfter(outcomeDate As Date) As Boolean
            For Each myList In JsonConvert.DeserializeObject(Of List(Of AppealItem))(ManagerProcedureBO.GetAppealsJsonByManprocId(_managerProcedureId))
                Dim AppealDate As Date
                If (Not String.IsNullOrEmpty(myList.ДатаРассмотрения) AndAlso Date.TryParse(myList.ДатаРассмотрения, AppealDate) AndAlso AppealDate.Date > outcomeDate.Date) Then
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Reads the first ManagerProcedure row for the procedure and throws ApplicationException
        ''' when there is none. ПроцедураБанкротства pairs IMENNOY_CREDITORY_TRET_UVEDOMLENIE with
        ''' ORIGINAL_PETITION, Наблюдение pairs ZAKL_ADVOKATU with CERITIFATE_ACCEPT_PETITION, and
        ''' ПроцедураРеструктуризации pairs FINUPRAVLYAUSH with
        ''' IMENNOY_CREDITORY_PERVOE_UVEDOMLENIE. For any other type, both ids keep the Guid
        ''' default, Guid.Empty.
        ''' </summary>
        Function CreateGenerator(outcomeDate As Date) As DocumentGenerator
            Dim dt = ManagerProcedureBO.GetByManProcId(_managerProcedureId)
            Dim dbtr_id As Guid = Guid.Empty
            Dim manprocTypeID As Guid = Guid.Empty
            Dim managerID As Guid
            Dim creditorID As Guid = Guid.Empty
            Dim docAdvID As Guid
            If (dt.ManagerProcedure.Count > 0) Then
                Dim row As ManagerProcedureDS.ManagerProcedureRow = dt.ManagerProcedure(0)

                dbtr_id = row.deptor_id 'идентификатор должника
                manprocTypeID = row.procedure_id       'тип процедуры
                managerID = row.manager_id  'идентификатор арибитражного управляюшего
                If DBCommon.GetGuid(DBCommon.ManagerProcedureType.ПроцедураБанкротства) = manprocTypeID Then
                    creditorID = IMENNOY_CREDITORY_TRET_UVEDOMLENIE
                    docAdvID = ORIGINAL_PETITION 'Документ Адвоката
                ElseIf DBCommon.GetGuid(DBCommon.ManagerProcedureType.Наблюдение) = manprocTypeID Then
                    creditorID = ZAKL_ADVOKATU
                    docAdvID = CERITIFATE_ACCEPT_PETITION 'Документ Адвоката
                ElseIf DBCommon.GetGuid(DBCommon.ManagerProcedureType.ПроцедураРеструктуризации) = manprocTypeID Then
                    creditorID = FINUPRAVLYAUSH
                    docAdvID = IMENNOY_CREDITORY_PERVOE_UVEDOMLENIE 'Документ Адвоката
                End If
                Dim gen = New DocumentGenerator(docAdvID, _managerProcedureId, managerID, manprocTypeID, dbtr_id, creditorID, _UserID, False, False)
                ' The outcome date is assigned before PrepareParameters runs, so that call already
                ' sees it.
                gen.DocumentOnDate = outcomeDate
                gen.PrepareParameters(docAdvID)
                Return gen
            End If
            ' Reached only when no procedure row exists for _managerProcedureId.
            Throw New ApplicationException("Процедура банкротства с заданным идентификатором не найдена")
        End Function

        ''' <summary>
        ''' Mutates generator.Params in place before generation. reportdate gets the long form of
        ''' DocumentOnDate when that date is set. mail_out gets the mail number when
        ''' modifyActionEnabled. manager_sign is cleared unless isRebuild. The document is opened
        ''' only when GenerateDocument returns a non-empty id.
        ''' </summary>
        Sub GenerateAndOpenDocument(generator As DocumentGenerator, signEnabled As Boolean, modifyActionEnabled As Boolean, isRebuild As Boolean)
            ' Starts as (Guid.Empty, Nothing), so linking after generation is skipped unless
            ' GenerateMailOut stored a record.
            Dim mailOut As New KeyValuePair(Of Guid, String)
            Dim sParam As PropsDataTable = generator.Params
            Dim pSendDate As PropsRow = sParam.FirstOrDefault(Function(a) a.dataname = "reportdate")
            If pSendDate IsNot Nothing Then
                If (generator.DocumentOnDate.HasValue) Then
                    Dim _infoDate As Date = generator.DocumentOnDate.Value
                    pSendDate.value = Util.GetDate(_infoDate, Util.DateFormat.LongDate)
                End If
            End If
            If (modifyActionEnabled) Then
                'получаем имя документа и устанавливаем его как текущее - параметр mail_out
                Dim docName = GenerateDocumentName(generator)
                Dim sendDate = GetSendDate(generator)
                ' The mail record is dated today, while docName carries GetSendDate's date, so the
                ' two differ when DocumentOnDate is another day.
                mailOut = GenerateMailOut(Guid.Empty, docName, Date.Now.Date, generator.DocumentID)

                Dim mailOutParameter = generator.Params.FirstOrDefault(Function(a) a.dataname = "mail_out")
                If mailOutParameter IsNot Nothing Then
                    ' Receives either the number typed in the dialog or the underscore
                    ' placeholder.
                    mailOutParameter.value = mailOut.Value
                End If
            End If

            If Not isRebuild Then
                ' On a first build the manager's signature parameter is blanked; on a rebuild it
                ' keeps its current value.
                Dim managerSignParam = generator.Params.FirstOrDefault(Function(a) a.dataname = "manager_sign")
                If Not ((managerSignParam Is Nothing)) Then
                    managerSignParam.value = String.Empty
                End If
            End If

            Dim info As DocumentDS = DocumentBO.GetById(generator.DocumentID)
            Dim docRequestTitle As String = String.Empty
            ' The title has the form "name от date", with the date in the current culture's short
            ' format, and is normalised for use as a file name. It stays empty when the document
            ' row is missing.
            If info.Document.Count > 0 Then
                Dim row = info.Document.Item(0)
                Dim docDate As Date = If(generator.DocumentOnDate.HasValue, generator.DocumentOnDate.Value.Date, Date.Now.Date)
                docRequestTitle = $"{row.name} от {docDate.ToShortDateString}"
                docRequestTitle = Util.NormalizeFileName(docRequestTitle)
            End If

            Dim docid = GenerationBO.GenerateDocument(generator.ActionID, generator.DocumentID, generator, DateTime.Now, generator.Params, signEnabled, _UserID, "", StartupModule.PendingConfig.IsTrial, docRequestTitle)

            ' Links the mail record to the generated document only when both exist; a cancelled
            ' dialog leaves Key empty, so nothing is linked.
            If (modifyActionEnabled) AndAlso (docid <> Guid.Empty) AndAlso (mailOut.Key <> Guid.Empty) Then
                ChangeMailOutOriginalDocument(mailOut.Key, docid)
            End If


            If docid <> Guid.Empty Then
                GenerationBO.OpenDocument(docid, StartupModule.PendingConfig.IsTrial, False, False, "")
            End If
        End Sub


        ''' <summary>
        ''' Appends the date as dd.MM.yyyy; for example, day 7 of month 3 yields "name от
        ''' 07.03.yyyy".
        ''' </summary>
        Private Function GenerateDocumentName(generator As DocumentGenerator) As [String]
            Return DocumentBO.GetNameById(generator.DocumentID) + $" от {GetSendDate(generator).ToString("dd.MM.yyyy")}"
        End Function

        ''' <summary>
        ''' Falls back to BaseGenerator.TimeProvider.Now, not Date.Now, and keeps the time of day.
        ''' </summary>
        Private Function GetSendDate(generator As DocumentGenerator) As Date
            Dim sendDate As Date
            If generator.DocumentOnDate.HasValue Then
                sendDate = generator.DocumentOnDate.Value
            Else
                sendDate = BaseGenerator.TimeProvider.Now
            End If
            Return sendDate
        End Function
        ''' <summary>
        ''' Stores the generated document's id on the mail record and saves it; does nothing when
        ''' the record is no longer found, for example after a cancelled dialog deleted it.
        ''' </summary>
        Private Sub ChangeMailOutOriginalDocument(mailOutId As Guid, originalDocumentID As Guid)


            Dim mailout = MailOutBO.GetById(mailOutId)
            If mailout.MailOut.Count > 0 Then
                mailout.MailOut(0).original_document_id = originalDocumentID
                MailOutBO.Update(mailout, Nothing)
            End If
        End Sub
        ''' <summary>
        ''' Creates and stores one outgoing-mail row for the procedure with the next mail number,
        ''' empty sender fields, no receipt date and a type_request code derived from templateId. It
        ''' then either asks the user to confirm the number in a dialog or logs the creation.
        ''' Returns the row's mail_id with the number text, or Guid.Empty with the placeholder when
        ''' the dialog is cancelled.
        ''' </summary>
        Private Function GenerateMailOut(originalDocumentID As Guid, documentName As String, sendDate As Date, templateId As Guid) As KeyValuePair(Of Guid, String)
            Dim currentMailNumber = New KeyValuePair(Of Guid, String)
            Dim senderName As String = String.Empty
            Dim senderAddress As String = String.Empty
            Dim several As Integer = 1
            Dim iscopy As Boolean = True


            If (senderName Is Nothing) OrElse
                (senderAddress Is Nothing) Then
                Return currentMailNumber
            End If

            ' The next number is fetched before the row exists, so it is the procedure's next free
            ' number at that moment.
            Dim newMailNumber = MailOutBO.GetNextMailNumber(_managerProcedureId, Nothing)

            Dim _mailOutDS As New MailOutDS()
            Dim _mailOutRow = MailOutBO.NewMailOutRow(_mailOutDS)
            Dim _mailOutTable = _mailOutDS.MailOut

            _mailOutRow.manproc_id = _managerProcedureId
            _mailOutRow.is_list = False
            _mailOutRow.document_name = documentName
            _mailOutRow.send_date = sendDate.Date

            _mailOutRow.mail_number = newMailNumber

            _mailOutRow.Setreceipt_dateNull()
            ' Guid.Empty leaves the link null; GenerateAndOpenDocument fills it after generation
            ' through ChangeMailOutOriginalDocument.
            If originalDocumentID <> Guid.Empty Then
                _mailOutRow.original_document_id = originalDocumentID
            Else
                _mailOutRow.Setoriginal_document_idNull()
            End If
            _mailOutRow.sender = senderName
            _mailOutRow.sender_address = senderAddress

            _mailOutRow.include_report = False
            'В зависимости от типа шаблона делаем:
            Select Case templateId
                ' Code 1 for the first two listed templates, 2 and 3 for the next two, and 0 for
                ' any other template, including Guid.Empty.
                Case DBCommon.GetGuid(DBCommon.TplDocumentID.АдвокатРассылка_ПерерывПубликация), DBCommon.GetGuid(DBCommon.TplDocumentID.АДРАССЫЛКА_Перерыв_Список_почтовые_извещения_опубликовать_РАЗГЛ)
                    DBCommon.SetDbValue(_mailOutRow, "type_request", 1, DBCommon.DBTypeEnum.None)
                Case DBCommon.GetGuid(DBCommon.TplDocumentID.АДРАССЫЛКА_Список_почтовые_извещения_результатах_собрания)
                    DBCommon.SetDbValue(_mailOutRow, "type_request", 2, DBCommon.DBTypeEnum.None)
                Case DBCommon.GetGuid(DBCommon.TplDocumentID.АдвокатРассылка_утвержденные_иски)
                    DBCommon.SetDbValue(_mailOutRow, "type_request", 3, DBCommon.DBTypeEnum.None)
                Case Else
                    DBCommon.SetDbValue(_mailOutRow, "type_request", 0, DBCommon.DBTypeEnum.None)
            End Select

            _mailOutTable.AddMailOutRow(_mailOutRow)

            ' Until a real number is known, the caller gets a placeholder of underscores keyed by
            ' the row's mail_id.
            currentMailNumber = New KeyValuePair(Of Guid, String)(_mailOutRow.mail_id, "________________")

            ' The id returned by Create is what the dialog receives and what Delete removes on
            ' cancel.
            Dim newMailOutId = MailOutBO.Create(_mailOutDS)

            If (Not Settings.Instance.ASomeContactInPackage) OrElse (Settings.Instance.ASomeContactInPackage AndAlso (iscopy = True)) Then
                ' The dialog opens only when exactly one record was requested and it was stored.
                ' OK returns the typed number; cancel deletes the record and returns an empty key.
                If (several = 1) AndAlso (newMailOutId <> Guid.Empty) Then
                    Using m_entry = New MailIn.DictionaryMeasureDialog(_managerProcedureId, newMailOutId, Guid.Empty, Guid.Empty, False, True)
                        If m_entry.ShowDialog(_parentForm) = DialogResult.OK Then
                            currentMailNumber = New KeyValuePair(Of Guid, String)(_mailOutRow.mail_id, m_entry.txtMailNumber.Text)
                        Else
                            MailOutBO.Delete(newMailOutId)
                            currentMailNumber = New KeyValuePair(Of Guid, String)(Guid.Empty, "________________")
                        End If
                    End Using
                End If
            Else
                ' In this branch the stored number is returned as is, and a log entry records the
                ' creation.
                Dim mailOutId As New KeyValuePair(Of Guid, String)(_mailOutRow.mail_id, newMailNumber)
                currentMailNumber = mailOutId
                InitStoreMailOutSender(_mailOutRow)
            End If

            Return currentMailNumber
        End Function
        ''' <summary>
        ''' Builds a two-paragraph question about replacing a document already in the outgoing
        ''' register; the date uses the current culture's default Date text.
        ''' </summary>
        Private Function GetWarnAskReplaceDocumentText(documentName As String, oldSendDate As Date) As String
            Dim result As Text.StringBuilder = New Text.StringBuilder()
            result.AppendFormat("Документ «{0}» (дата создания: {1}) уже перенесён в реестр исходящей корреспонденции.", documentName, oldSendDate.Date)
            result.AppendLine()
            result.AppendLine()
            result.Append("Заменить его?")
            Return result.ToString()
        End Function
        ''' <summary>
        ''' Adds one log entry describing the row and writes it to the database immediately.
        ''' </summary>
        Private Sub InitStoreMailOutSender(ByVal mailOutRow As MailOutDS.MailOutRow)

            Dim logController = New LogsController
            logController.AddLogsToRow(mailOutRow, "Создана запись ", DescribeMailOut(mailOutRow), _UserID, _managerProcedureId)
            logController.SaveLogsToDB(Nothing)


        End Sub
        ''' <summary>
        ''' Joins number, document name, recipient and send date with commas; the report flag and
        ''' text are added only when include_report is set, which GenerateMailOut always sets to
        ''' False.
        ''' </summary>
        Function DescribeMailOut(ByVal mailOutRow As MailOutDS.MailOutRow) As String
            Dim str = String.Empty
            str += "Номер исх. " + mailOutRow.mail_number
            str += ", " + mailOutRow.document_name
            str += ", получатель " + mailOutRow.sender


            str += ", дата отправки " + mailOutRow.send_date.ToShortDateString()
            If mailOutRow.include_report Then
                str += ", установлен признак отображения в отчёте"
                str += ", формулировка для отчёта: """ + mailOutRow.report_string + """"
            End If
            Return str
        End Function
    End Class
End Namespace
