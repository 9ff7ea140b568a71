' Creates outgoing-mail records for a list of recipients in one procedure, then opens the
' outgoing-mail list and selects the new rows. CreateMailOuts loads the procedure and debtor rows
' and picks a starting number. For each recipient it reads the fields through ReadRecipient and
' saves one row through CreateMailOut, which maps the title to a request type and decides whether
' the row is shown in the report. The collected numbers are passed with the procedure's mail mask
' to the number processor, the UI is switched to the right procedure and section, and the numbers
' then select grid rows. Each saved row is logged with the text from DescribeMailOut.
Imports System.Text.RegularExpressions

Namespace CreditorClaims
Public Class MailOutGenerator

    Private ReadOnly _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(MailOutGenerator))

    Private ReadOnly _ownerForm As Form
    Private ReadOnly _manProcId As Guid
    ''' <summary>
    ''' Recipient-type contacts, reloaded at the start of every CreateMailOuts call and read by
    ''' CheckIsPhysical; between calls it keeps the last loaded set.
    ''' </summary>
    Private _recipientContacts As GALRIRIX.GARTARO.Data.ContactDS

    ''' <summary>
    ''' Reads the shared UI state through the controller singleton; the CType cast throws if that
    ''' instance is not a MainMenuController.
    ''' </summary>
    Private ReadOnly Property CurrentState As GartaroState
        Get
            Return CType(GALRIRIX.GARTARO.UIBase.GARTAROBaseController.Instance, MainMenuController).GARTAROState
        End Get
    End Property

    Public Sub New(ownerForm As Form, manProcId As Guid)
        _ownerForm = ownerForm
        _manProcId = manProcId
    End Sub

    ''' <summary>
    ''' A failure for one recipient is logged and the loop goes on, while any other failure is
    ''' rethrown wrapped, with a message chosen by isBatch. mailNumber is read only when
    ''' isFixedNumber is True.
    ''' </summary>
    Public Sub CreateMailOuts(recipients As GALRIRIX.GARTARO.RecipientsSerialization.RecipientsModel(), Optional isBatch As Boolean = False, Optional isFixedNumber As Boolean = False, Optional requestTitle As String = "", Optional role As PartyRole = PartyRole.Debtor, Optional relation As Hashing.RequestDescriptionBuilder.DebtorRelation = Hashing.RequestDescriptionBuilder.DebtorRelation.None, Optional mailNumber As String = Nothing, Optional actionId As Guid = Nothing)
        Try
            _recipientContacts = GALRIRIX.GARTARO.Data.BO.ContactBO.GetByTypeId(GALRIRIX.GARTARO.Data.DBCommon.GetGuid(GALRIRIX.GARTARO.Data.DBCommon.ContactType.Recipient), Guid.Empty)

            Dim procedureDs = GALRIRIX.GARTARO.Data.BO.ManagerProcedureBO.GetByManProcId(_manProcId)
            ' Only the first row is used, so the procedure lookup and the debtor lookup below are
            ' each expected to return at least one row.
            Dim procedureRow = procedureDs.ManagerProcedure(0)
            Dim mailMask = procedureRow.mask_mail_out
            Dim deptorDs = GALRIRIX.GARTARO.Data.BO.DeptorBO.GetById(procedureRow.deptor_id)
            Dim deptorRow = deptorDs.Deptor(0)

            ' Slots are filled in order only for recipients whose fields were read, so after a
            ' failed read the trailing slots stay Nothing.
            Dim numbers(recipients.Length - 1) As String

            Dim nextNumber As String
            ' A fixed number comes from the caller; otherwise the next number for the procedure is
            ' fetched once, before the loop.
            If isFixedNumber Then
                nextNumber = mailNumber
            Else
                nextNumber = GALRIRIX.GARTARO.Data.BO.MailOutBO.GetNextMailNumber(_manProcId, Nothing)
            End If


            Dim index As Integer = 0
            For Each recipient As GALRIRIX.GARTARO.RecipientsSerialization.RecipientsModel In recipients
                Dim senderName As String = String.Empty
                Dim senderAddress As String = String.Empty
                Dim number As String = String.Empty
                Dim title As String = String.Empty
                Dim recipientRequestTitle As String = String.Empty
                Dim isPhysical As Boolean = False
                ' Outside batch mode, a recipient titled with the debtor label takes its
                ' physical-person flag from the debtor row. Every other recipient counts as
                ' physical only when its contact id is among the recipient-type contacts.
                If isBatch = False AndAlso recipient.Title = "Должник" Then
                    isPhysical = GALRIRIX.GARTARO.Data.BO.DeptorBO.IsPhysical(deptorRow)
                Else
                    CheckIsPhysical(_recipientContacts, recipient.Contact_id, isPhysical)
                End If

                ' In batch mode the number is cleared, so ReadRecipient fetches a new one for each
                ' recipient; otherwise every recipient gets the number chosen before the loop.
                recipient.MailOutNumber = IIf(isBatch, Nothing, nextNumber)

                Try
                    ReadRecipient(recipient, senderName, senderAddress, number, isBatch, requestTitle, title, recipientRequestTitle)
                    ' The number is stored before CreateMailOut runs, so a row that then fails to
                    ' save still has its number normalised and looked up in the grid.
                    numbers(index) = number
                    index = index + 1

                    CreateMailOut(senderName, senderAddress, title, Date.Now, number, procedureRow.procedure_id, deptorRow.sex, isBatch, isFixedNumber, recipientRequestTitle, role, isPhysical, actionId, relation)
                Catch ex As Exception
                    If isBatch Then
                        _log.Error("Ошибка при получении данных при создании исходящего из пакетной генерации", ex)
                    Else  '#Если формировать исходящие из формы получателей
                        _log.Error("Ошибка при получении данных при создании исходящего из формы получателей", ex)
                    End If
                End Try
            Next

            Dim numberProcessor As New CardIndex.MailNumberProcessor
            ' Runs after the loop so that the numbers of all recipients are handed over together
            ' with the procedure's mask.
            numberProcessor.NormalizeNumbers(numbers, mailMask)

            Dim currentManProcId As Guid = CType(GALRIRIX.GARTARO.UIBase.GARTAROBaseController.Instance, MainMenuController).GARTAROState.ManProcId

            ' If the user has moved to another procedure since this generator was built, the UI is
            ' switched back so that the refreshed list shows the new rows.
            If (_manProcId <> currentManProcId) Then
                Dim controller = CType(GALRIRIX.GARTARO.UIBase.GARTAROBaseController.Instance, MainMenuController)
                controller.SwitchManagerProcedure(procedureRow.manager_id, procedureRow.deptor_id, procedureRow.procedure_id)
            End If

            ' The order matters: open the mail section, then the outgoing subsection, record it as
            ' current, then refresh, so the grid holds the new rows before they are selected.
            GALRIRIX.GARTARO.UIBase.GARTAROBaseController.Instance.DoCommand("MailSection")
            GALRIRIX.GARTARO.UIBase.GARTAROBaseController.Instance.DoCommand("MailOutSection")
            CurrentState.CurrentSection = "MailOutSection"
            GALRIRIX.GARTARO.UIBase.GARTAROBaseController.Instance.DoCommand("Refresh")
            ' Batch mode selects every collected number; otherwise only the first is selected,
            ' because outside batch mode all recipients share one number.
            If isBatch Then
                SelectMailNumbers(numbers)
            Else
                If numbers.Length > 0 Then
                    SelectMailNumber(numbers(0))
                End If
            End If
        Catch ex As System.Exception
            If isBatch Then
                Throw New Exception("Ошибка при добавлении записей об исходящих при пакетной генерации запросов", ex)
            Else  '#Если формировать исходящие из формы получателей
                Throw New Exception("Ошибка при добавлении записей об исходящих при печати для нескольких получателях", ex)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Sets isPhysical to True when any contact has the given id, and otherwise leaves it
    ''' unchanged. An empty id skips the check, and a malformed id makes the Guid constructor throw,
    ''' which is logged and also leaves the flag unchanged.
    ''' </summary>
    Private Sub CheckIsPhysical(contacts As GALRIRIX.GARTARO.Data.ContactDS, contactIdText As String, ByRef isPhysical As Boolean)
        Try
            If Not String.IsNullOrEmpty(contactIdText) Then
                Dim contactId As New System.Guid(contactIdText)
                If contacts.Contact.Where(Function(o) o.contact_id = contactId).Count() > 0 Then isPhysical = True
            End If
        Catch ex As Exception
            _log.Error("Произошла ошибка при проверке, является ли контрагент физ. лицом", ex)
        End Try
    End Sub

    ''' <summary>
    ''' All results come back through ByRef parameters. A sender name over 145 characters is
    ''' replaced by the short name only if that name is non-empty and at most 145 characters. For
    ''' example, 150 and 40 characters gives the short name, and 150 and 160 keeps the full name.
    ''' </summary>
    Private Sub ReadRecipient(model As GALRIRIX.GARTARO.RecipientsSerialization.RecipientsModel, ByRef senderName As String, ByRef senderAddress As String, ByRef number As String, isBatch As Boolean, requestTitleOverride As String, ByRef title As String, ByRef requestTitle As String)
        senderName = model.SenderName
        If senderName.Length > 145 AndAlso Not String.IsNullOrEmpty(model.ShortSenderName) AndAlso model.ShortSenderName.Length <= 145 Then
            senderName = model.ShortSenderName
        End If
        senderAddress = model.Address
        ' A number already set on the model is kept; otherwise a new one is fetched for this
        ' procedure.
        If model.MailOutNumber <> Nothing Then
            number = model.MailOutNumber
        Else
            number = GALRIRIX.GARTARO.Data.BO.MailOutBO.GetNextMailNumber(_manProcId, Nothing)
        End If
        ' The title is used only in batch mode; the empty title used otherwise leaves the request
        ' type at 0 in ResolveRequestType.
        title = IIf(isBatch, model.Title, String.Empty)
        ' A non-empty override replaces the model's request title for every recipient.
        requestTitle = IIf(requestTitleOverride <> "", requestTitleOverride, model.RequestTitle)
    End Sub

    Private Sub CreateMailOut(senderName As String, senderAddress As String, title As String, sendDate As Date, number As String, procedureId As Guid, isMale As Boolean, isBatch As Boolean, isFixedNumber As Boolean, requestTitle As String, role As PartyRole, Optional isPhysical As Boolean = False, Optional actionId As Guid = Nothing, Optional relation As Hashing.RequestDescriptionBuilder.DebtorRelation = Hashing.RequestDescriptionBuilder.DebtorRelation.None)
        ' Action ids that turn off the report flag, compared against the long value that
        ' ConvertGuidToLong gives for actionId.
        Dim creditorRequestIds() As Long = {10130, 10244, 10067, 284, 373}

        actionId = IIf(IsNothing(actionId), Nothing, actionId)

        Dim mailOutDs = New GALRIRIX.GARTARO.Data.MailOutDS
        Dim row = GALRIRIX.GARTARO.Data.BO.MailOutBO.NewMailOutRow(mailOutDs)

        GALRIRIX.GARTARO.Data.DBCommon.SetDbValue(row, "manproc_id", GALRIRIX.GARTARO.Common.Util.FormatGuid(_manProcId), GALRIRIX.GARTARO.Data.DBCommon.DBTypeEnum.DbGuid)
        GALRIRIX.GARTARO.Data.DBCommon.SetDbValue(row, "is_list", "False", GALRIRIX.GARTARO.Data.DBCommon.DBTypeEnum.DbBoolean)
        GALRIRIX.GARTARO.Data.DBCommon.SetDbValue(row, "send_date", GALRIRIX.GARTARO.Common.Util.GetDate(sendDate.Date, Nothing), GALRIRIX.GARTARO.Data.DBCommon.DBTypeEnum.DbDate)
        GALRIRIX.GARTARO.Data.DBCommon.SetDbValue(row, "mail_number", number, GALRIRIX.GARTARO.Data.DBCommon.DBTypeEnum.DbString)
        GALRIRIX.GARTARO.Data.DBCommon.SetDbValue(row, "receipt_date", String.Empty, GALRIRIX.GARTARO.Data.DBCommon.DBTypeEnum.DbString)
        GALRIRIX.GARTARO.Data.DBCommon.SetDbValue(row, "sender", senderName, GALRIRIX.GARTARO.Data.DBCommon.DBTypeEnum.DbString)
        GALRIRIX.GARTARO.Data.DBCommon.SetDbValue(row, "sender_address", senderAddress, GALRIRIX.GARTARO.Data.DBCommon.DBTypeEnum.DbString)

        ' The envelope type column is written only when the setting is non-empty.
        Dim mailOutTypeEnvelope As String = GALRIRIX.GARTARO.Common.Settings.Instance.AMailRegistryTypeEnvelope

        If Not String.IsNullOrEmpty(mailOutTypeEnvelope) Then
            GALRIRIX.GARTARO.Data.DBCommon.SetDbValue(row, "type_envelope", mailOutTypeEnvelope, GALRIRIX.GARTARO.Data.DBCommon.DBTypeEnum.DbString)
        End If

        Dim requestType As Integer = 0
        ' requestType stays 0 when the title matches no case, for example the empty title outside
        ' batch mode.
        ResolveRequestType(title, requestType)

        GALRIRIX.GARTARO.Data.DBCommon.SetDbValue(row, "type_request", CStr(requestType), GALRIRIX.GARTARO.Data.DBCommon.DBTypeEnum.DbInt)

        ' The report flag is decided in this order. Batch mode asks IsReportExcluded. A fixed
        ' number never reports. A request title containing the petition word, or a listed action
        ' id, does not report. Any other row reports, with a description built without a debtor
        ' relation.
        If isBatch Then
            If IsReportExcluded(requestType, title, CInt(role)) Then
                GALRIRIX.GARTARO.Data.DBCommon.SetDbValue(row, "include_report", "False", GALRIRIX.GARTARO.Data.DBCommon.DBTypeEnum.DbBoolean)
            Else
                GALRIRIX.GARTARO.Data.DBCommon.SetDbValue(row, "include_report", "True", GALRIRIX.GARTARO.Data.DBCommon.DBTypeEnum.DbBoolean)
                ' The same procedure id is passed as both constructor arguments.
                Dim descriptionBuilder As New Hashing.RequestDescriptionBuilder(procedureId, procedureId)
                Dim reportText = descriptionBuilder.BuildRequestDescription(CType(requestType, GALRIRIX.GARTARO.Data.DBCommon.RequestTypeEnum), senderName, requestTitle, relation, isMale, isPhysical)

                GALRIRIX.GARTARO.Data.DBCommon.SetDbValue(row, "report_string", reportText, GALRIRIX.GARTARO.Data.DBCommon.DBTypeEnum.DbString)
            End If
        ElseIf isFixedNumber Then
            GALRIRIX.GARTARO.Data.DBCommon.SetDbValue(row, "include_report", "False", GALRIRIX.GARTARO.Data.DBCommon.DBTypeEnum.DbBoolean)
        ElseIf requestTitle.Contains("Ходатайство") OrElse creditorRequestIds.Contains(GALRIRIX.GARTARO.Common.Util.ConvertGuidToLong(actionId)) Then
            GALRIRIX.GARTARO.Data.DBCommon.SetDbValue(row, "include_report", "False", GALRIRIX.GARTARO.Data.DBCommon.DBTypeEnum.DbBoolean)
        Else
            Dim descriptionBuilder As New Hashing.RequestDescriptionBuilder(procedureId, procedureId)
            GALRIRIX.GARTARO.Data.DBCommon.SetDbValue(row, "include_report", "True", GALRIRIX.GARTARO.Data.DBCommon.DBTypeEnum.DbBoolean)
            Dim reportText = descriptionBuilder.BuildRequestDescription(CType(requestType, GALRIRIX.GARTARO.Data.DBCommon.RequestTypeEnum), senderName, requestTitle, Hashing.RequestDescriptionBuilder.DebtorRelation.None, isMale, isPhysical)

            GALRIRIX.GARTARO.Data.DBCommon.SetDbValue(row, "report_string", reportText, GALRIRIX.GARTARO.Data.DBCommon.DBTypeEnum.DbString)
        End If

        GALRIRIX.GARTARO.Data.DBCommon.SetDbValue(row, "document_name", requestTitle, GALRIRIX.GARTARO.Data.DBCommon.DBTypeEnum.DbString)
        ' The relation is stored as its integer value in every branch, including the non-batch
        ' branch where the description was built with None.
        GALRIRIX.GARTARO.Data.DBCommon.SetDbValue(row, "measure_report_type", CStr(relation), GALRIRIX.GARTARO.Data.DBCommon.DBTypeEnum.DbInt)

        'если это ходатайство, меняется тип запроса
        Dim IsHodat As Regex = New Regex("^ходатайство", RegexOptions.IgnoreCase)
        ' Case-insensitive and anchored at the start of the stored document name, so only a title
        ' that begins with the word overrides type_request with 32. This happens after the report
        ' decision, which already used the earlier type.
        If IsHodat.IsMatch(row.document_name) Then
            GALRIRIX.GARTARO.Data.DBCommon.SetDbValue(row, "type_request", 32.ToString, GALRIRIX.GARTARO.Data.DBCommon.DBTypeEnum.DbInt)
        End If

        ' The row is added to a new dataset, saved through the business layer and only then
        ' logged, so a failed save writes no log entry.
        mailOutDs.MailOut.AddMailOutRow(row)
        GALRIRIX.GARTARO.Data.BO.MailOutBO.Create(mailOutDs)
        LogCreation(row)
    End Sub


    ''' <summary>
    ''' A row is excluded when the type is 5, 6, 7, 15, 31 or 33, when the title exactly equals one
    ''' of the five listed labels (case-sensitive, unlike ResolveRequestType), or when the role
    ''' value is 2, 3 or 4. For example, the title "ССП" resolves to 7 and is excluded.
    ''' </summary>
    Private Function IsReportExcluded(requestType As Integer, title As String, role As Integer) As Boolean

        If (requestType = 5 OrElse requestType = 6 OrElse requestType = 7 OrElse requestType = 15 OrElse requestType = 31 OrElse requestType = 33 OrElse title.Equals("ЕГРЮЛ") OrElse title.Equals("Коммерсант") OrElse title.Equals("УВМ") OrElse title.Equals("РСА") OrElse title.Equals("БКИ") OrElse role = 2 OrElse role = 4 OrElse role = 3) Then
            Return True
        Else
            Return False
        End If

    End Function


    ''' <summary>
    ''' The match ignores case because of ToLower, but surrounding spaces are not trimmed, so "ифнс
    ''' " matches nothing. An unmatched title leaves the caller's value unchanged.
    ''' </summary>
    Private Sub ResolveRequestType(title As String, ByRef requestType As Integer)
        Select Case title.ToLower
            Case "ифнс" : requestType = 1
            Case "гибдд" : requestType = 2
            Case "фсс" : requestType = 5
            Case "пенсионный фонд" : requestType = 6
            Case "ссп" : requestType = 7
            Case "руководителю" : requestType = 11
            Case "должнику" : requestType = 13
            Case "росреестр" : requestType = 12
            Case "гимс" : requestType = 8
            Case "гостехнадзор" : requestType = 9
            Case "росимущество" : requestType = 10
            Case "егрн" : requestType = 14
            Case "загс" : requestType = 15
            Case "бти" : requestType = 16
            Case "роспатент" : requestType = 17
            Case "ломбард" : requestType = 18
            Case "службу занятости" : requestType = 19
            Case "администрацию" : requestType = 20
            Case "работодателю" : requestType = 21
            Case "депозитарию" : requestType = 29
            Case "регистратору ценных бумаг" : requestType = 30
            Case "бки" : requestType = 24
            Case "увм" : requestType = 27
            Case "рса" : requestType = 25
            Case "росгвардию" : requestType = 26
            Case "росавиацию" : requestType = 23
            Case "банк" : requestType = 3
            Case "цкки через бки" : requestType = 31
            Case "сфр" : requestType = 33
        End Select
    End Sub

    ''' <summary>
    ''' Compares the text of the "_mail_no" cell with the number and selects every matching row, so
    ''' rows that share one number are all selected.
    ''' </summary>
    Private Sub SelectMailNumber(number As String)
        Dim grid = CurrentState.ContentView.ContentViewState.GridControl.Grid
        grid.SelectedRows.Clear()
        For Each dr As Xceed.Grid.DataRow In grid.DataRows.Cast(Of Xceed.Grid.DataRow)()
            If dr IsNot Nothing Then
                If dr.Cells("_mail_no").Value.ToString = number Then
                    grid.SelectedRows.Add(dr)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' For each number only the first matching row is selected; numbers with no row are skipped.
    ''' </summary>
    Private Sub SelectMailNumbers(numbers As String())
        Dim grid = CurrentState.ContentView.ContentViewState.GridControl.Grid
        grid.SelectedRows.Clear()
        For Each number As String In numbers
            Dim dr As Xceed.Grid.DataRow = grid.DataRows.Cast(Of Xceed.Grid.DataRow)().FirstOrDefault(Function(c) c.Cells("_mail_no").Value.ToString = number)
            If dr IsNot Nothing Then
                grid.SelectedRows.Add(dr)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds a one-line summary of number, document name, recipient and send date; the report-flag
    ''' note and the quoted report text are added only when include_report is set.
    ''' </summary>
    Public Function DescribeMailOut(mailOut As GALRIRIX.GARTARO.Data.MailOutDS.MailOutRow) As String

        Dim description As String = String.Empty

        description = description & "Номер исх. " & mailOut.mail_number
        description = description & ", " & mailOut.document_name
        description = description & ", получатель " & mailOut.sender
        description = description & ", дата отправки " & mailOut.send_date.ToShortDateString()
        If mailOut.include_report Then
            description = description & ", установлен признак отображения в отчёте"
            description = description & ", формулировка для отчёта: """ & mailOut.report_string & """"
        End If

        Return description

    End Function

    ''' <summary>
    ''' Adds a log entry for the row with the current user and this procedure's id, and saves it at
    ''' once.
    ''' </summary>
    Private Sub LogCreation(mailOut As GALRIRIX.GARTARO.Data.MailOutDS.MailOutRow)
        Dim logs As New GALRIRIX.GARTARO.Data.LogsController
        logs.AddLogsToRow(mailOut, "Создана запись ", DescribeMailOut(mailOut), GartaroState.CurrentUser.Id, _manProcId)
        logs.SaveLogsToDB(Nothing)
    End Sub

End Class
End Namespace
