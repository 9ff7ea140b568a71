' Builds creditor-meeting documents from the form's shared parameter cache
' (_generationContext.paramCache) and passes them to GenerationBO for rendering, archiving and
' opening. The three bulletin routines load the current assembly's agenda and call
' GenerateParamsForBulletins to fill parameter sets for the chosen contacts. Those sets then go
' either to GenerateSingleDocument or, when the ASomeContactInPackage setting is on, to one
' package call. GenerateDocument fills the props located by FindPropsRowByName and
' FindPropsRowByAlias and can register the document in outgoing mail. It regenerates the document
' once a registry link is known, opens it, and finally puts summary values back into the cache.
' GetMailOutRecipients and HasRecipientRows feed its mail-registry branch.
Imports GALRIRIX.GARTARO.Data

Namespace CreditorClaims
Partial Public Class DocumentGenerationForm
    Inherits Form



    ''' <summary> Получение номера результативности решения собрания (N.0) </summary>
    Private Function GetNumberSuffix(value As String) As String
        ' Only the text after the last dot is used, and a value without any dot yields its whole
        ' text as that single part.
        Dim parts = value.Split(".")
        Dim suffix = parts(parts.Length - 1)
        Try
            ' Integer.Parse drops leading zeros and the result gets its dot back, e.g. "3.05"
            ' gives parts {"3","05"}, suffix "05", result ".5"; "7" alone gives ".7".
            suffix = "." + Integer.Parse(suffix).ToString()
        Catch e As FormatException
            'Не добавляем строку
            suffix = ""
        End Try
        ' A non-numeric tail such as "abc", or an empty string, ends in the FormatException branch
        ' and returns "", so callers can append the result unconditionally.
        Return suffix
    End Function

    ''' <summary> Генерация Word-пакета bulletin (Бюллетеней) </summary>
    ''' <param name="contactId">Идентификатор Кредитора для генерации пакета.</param>
    ''' <param name="templateId">Код шаблона</param>
    Private Sub GenerateForAgenda(contactId As Guid,
                   templateId As Guid,
                   documentDate As DateTime,
                   Optional contactName As String = "")

        ' Starts empty, so with an empty contactId the bulletin parameters are still built, but
        ' for no agenda items and no contacts.
        Dim agendaItems As GALRIRIX.GARTARO.Data.BO.AssemblyBO.AgendaItem() = {}
        Dim contacts As New ArrayList()

        If contactId <> Guid.Empty Then
            ' The agenda is read afresh from the current assembly of _procedureId on every call,
            ' including each per-contact call made by GenerateForContacts.
            agendaItems = New GALRIRIX.GARTARO.Model.Assembly.AssemblyAdapter(GALRIRIX.GARTARO.Data.BO.AssemblyBO.GetCurrentAssemblyWithoutType(_procedureId).assembly_id).GetAgendaItems()
            contacts.Add(contactId)
        End If

        ' Works on a copy of the cache so the values written for this one contact do not remain in
        ' the shared paramCache used by the grid and later generations.
        Dim paramsCopy As GALRIRIX.GARTARO.Data.InternalDS = _generationContext.paramCache.Copy()
        Dim paramSets As New ArrayList
        Dim docParams As New ArrayList
        Dim assemblyParams As New ArrayList

        Dim agendaNotes As New Dictionary(Of Guid, List(Of String))
        ' agendaNotes is filled here but not used further in this method; participants is passed
        ' as Nothing, unlike the package path in GenerateForContacts.
        GALRIRIX.GARTARO.Reports.BO.GenerationBO.GenerateParamsForBulletins(
            _procedureId, _managerId, _procedureId2, ContextId, ActionId,
            agendaItems.ToList(), paramsCopy, contacts, paramSets, docParams, assemblyParams, agendaNotes, True, Nothing)
        ' contactName is empty unless the caller supplies one; GenerateForContacts passes the
        ' creditor's full name.
        GenerateSingleDocument(templateId, paramSets, documentDate, assemblyParams, docParams, contactName)
    End Sub

    ''' <summary> Генерация Word-пакета bulletin (Бюллетеней) </summary>
    ''' <param name="contacts">Список идентификаторов Кредиторов для генерации пакета.
    ''' </param>
    ''' <param name="templateId">Идентификатор шаблона</param>
    Private Sub GenerateForContacts(contacts As ArrayList, templateId As Guid, documentDate As DateTime)
        ' An empty assembly id means there is no current assembly; the agenda then stays an empty
        ' array and participants stay Nothing.
        Dim assemblyId = GALRIRIX.GARTARO.Data.BO.AssemblyBO.GetCurrentAssemblyWithoutType(_procedureId).assembly_id
        Dim agendaItems As GALRIRIX.GARTARO.Data.BO.AssemblyBO.AgendaItem() = {}
        Dim participants As List(Of GALRIRIX.GARTARO.Model.Assembly.AssemblyParticipant) = Nothing
        If assemblyId <> Guid.Empty Then
            Dim adapter As New GALRIRIX.GARTARO.Model.Assembly.AssemblyAdapter(assemblyId)
            agendaItems = adapter.GetAgendaItems()
            participants = adapter.AssemblyParticipantList
        End If

        Dim paramsCopy As GALRIRIX.GARTARO.Data.InternalDS = _generationContext.paramCache.Copy()
        Dim paramSets As New ArrayList
        Dim docParams As New ArrayList
        Dim assemblyParams As New ArrayList

        ' With the setting off, each creditor gets a separate document through GenerateForAgenda;
        ' with it on, all creditors share one package built from a single parameter pass.
        If Not GALRIRIX.GARTARO.Common.Settings.Instance.ASomeContactInPackage Then
            For Each contactId As Guid In contacts
                ' Contact(0) takes the first row returned for the id, so each id in contacts is
                ' expected to exist.
                Dim contact = GALRIRIX.GARTARO.Data.BO.ContactBO.GetById(contactId, Nothing).Contact(0)
                Dim fullName = GALRIRIX.GARTARO.Data.BO.ContactBO.GetFullName(contact)
                GenerateForAgenda(contactId, templateId, documentDate, fullName)
            Next

        Else
            Dim agendaNotes As New Dictionary(Of Guid, List(Of String))
            ' Guards against GetAgendaItems returning Nothing; in that case the parameter lists
            ' stay empty but the package call below still runs.
            If Not agendaItems Is Nothing Then
                GALRIRIX.GARTARO.Reports.BO.GenerationBO.GenerateParamsForBulletins(
                    _procedureId, _managerId, _procedureId2, ContextId, ActionId,
                    agendaItems.ToList(), paramsCopy, contacts, paramSets, docParams, assemblyParams, agendaNotes, True, participants)
            End If
            ' Unlike the per-contact path, this call also receives the copy-file checkbox state,
            ' the archive folder and the agenda notes collected above.
            GALRIRIX.GARTARO.Reports.BO.GenerationBO.GenerateAndOpenPackageDocuments(
                _procedureId, _managerId, _procedureId2, ActionId, templateId, paramSets, ContextId, docParams, documentDate, contacts, assemblyParams, cbCopyFile.Checked, ArchiveFolderId, agendaNotes)
        End If
    End Sub

    ''' <summary> Генерация Word-пакета bulletin (Бюллетеней) </summary>
    ''' <param name="contacts">Список идентификаторов Кредиторов для генерации пакета.
    ''' </param>
    ''' <param name="templateId">Идентификатор шаблона</param>
    Private Sub GenerateForAgendaSelection(contacts As ArrayList, templateId As Guid, documentDate As DateTime)

        Dim paramSets As New ArrayList
        Dim docParams As New ArrayList
        Dim assemblyParams As New ArrayList
        ' assemblyType is resolved from the template but is not read again in this method.
        Dim assemblyType As GALRIRIX.GARTARO.Data.BO.AssemblyType = GALRIRIX.GARTARO.Data.BO.DocumentBO.GetAssemblyTypeByDocumentGroup(templateId)
        ' The agenda list comes from the template (document) id with an empty seed array, not from
        ' the current assembly.
        Dim agendaList = GALRIRIX.GARTARO.Data.DBCommon.GetListAgendaByDocID(New GALRIRIX.GARTARO.Data.BO.AssemblyBO.AgendaItem() {}, templateId)
        'Фильтруем повесточки по выделенному пункту в бюллетене
        Dim selectedAgenda As New ArrayList
        ' arAIIds holds positions in agendaList; positions at or beyond its Count are skipped,
        ' e.g. ids {0,3} against 2 items keep only item 0.
        For Each index As Integer In _generationContext.arAIIds
            If index < agendaList.Count Then
                selectedAgenda.Add(agendaList(index))
            End If
        Next

        ' Both branches make the same calls with the shared paramCache itself, so the bulletin
        ' parameters written here stay in the cache after generation.
        If GALRIRIX.GARTARO.Common.Settings.Instance.ASomeContactInPackage Then
            GALRIRIX.GARTARO.Reports.BO.GenerationBO.GenerateParamsForBulletins(
                _procedureId, _managerId, _procedureId2, ContextId, ActionId,
                selectedAgenda, _generationContext.paramCache, contacts, paramSets, docParams, assemblyParams, Nothing, False, Nothing)
            GenerateSingleDocument(templateId, paramSets, documentDate, assemblyParams, docParams, "")
        Else
            GALRIRIX.GARTARO.Reports.BO.GenerationBO.GenerateParamsForBulletins(
                _procedureId, _managerId, _procedureId2, ContextId, ActionId,
                selectedAgenda, _generationContext.paramCache, contacts, paramSets, docParams, assemblyParams, Nothing, False, Nothing)
            GenerateSingleDocument(templateId, paramSets, documentDate, assemblyParams, docParams, "")
        End If

        'Изменение некоторых типов реквизитов,
        'если выбрано несколько пунктов в бюллетене
        If _generationContext.arAIIds.Count > 1 Then
            Dim prop As InternalDS.PropsRow = Nothing

            ' Each lookup uses the full dataname plus its two name parts; when no matching row is
            ' found that prop is left unchanged.
            prop = GALRIRIX.GARTARO.Reports.BO.PropsBO.FindPropsRowWithIntTail(_generationContext.paramCache.Props,
                                                                      "agenda.result",
                                                                      "result",
                                                                      "agenda")

            If Not prop Is Nothing Then prop.value = "список"

            prop = GALRIRIX.GARTARO.Reports.BO.PropsBO.FindPropsRowWithIntTail(_generationContext.paramCache.Props,
                                                                      "agenda.type",
                                                                      "type",
                                                                      "agenda")
            If Not prop Is Nothing Then prop.value = "список"

            prop = GALRIRIX.GARTARO.Reports.BO.PropsBO.FindPropsRowWithIntTail(_generationContext.paramCache.Props,
                                                                      "agenda.number",
                                                                      "number",
                                                                      "agenda")
            If Not prop Is Nothing Then prop.value = "список"

            prop = GALRIRIX.GARTARO.Reports.BO.PropsBO.FindPropsRowWithIntTail(_generationContext.paramCache.Props,
                                                                      "agenda.name",
                                                                      "name",
                                                                      "agenda")
            If Not prop Is Nothing Then prop.value = "список"

            prop = GALRIRIX.GARTARO.Reports.BO.PropsBO.FindPropsRowWithIntTail(_generationContext.paramCache.Props,
                                                                      "agenda.table_variants",
                                                                      "table_variants",
                                                                      "agenda")
            If Not prop Is Nothing Then prop.value = "список"
        End If
    End Sub

    ''' <summary> Генерация и открытие документа </summary>
    Private Sub GenerateDocument(documentId As Guid, documentDate As DateTime,
                   Optional title As String = "", Optional recipientsJson As String = "", Optional extraFlag As Boolean = False,
                   Optional mailOutNumber As String = Nothing, Optional setMailOutNumber As Boolean = False, Optional addManagerSign As Boolean = False)

        _log.Debug("Начата генерация документа")
        ' These two rows are filled with full text for the document and, at the end of the method,
        ' reset to short summaries.
        Dim recipientsProp As InternalDS.PropsRow
        Dim reasonProp As InternalDS.PropsRow
        ' Called without tables, so this looks for "assembly.general_manager" in the shared cache.
        recipientsProp = FindPropsRowByName()
        If Not recipientsProp Is Nothing Then
            ' Without JSON the field text is built from the procedure, the document, the
            ' generator's document extension and the current mail-out recipients; otherwise it is
            ' rebuilt from the supplied JSON.
            If String.IsNullOrEmpty(recipientsJson) Then
                recipientsProp.value = RecipientsBuilder.FormatRecipientField(_procedureId, documentId, _generator.GetDocumentExtend, GetMailOutRecipients())
            Else
                Dim builder As New RecipientsTextBuilder(_procedureId, "system", True, True)
                recipientsProp.value = builder.BuildFromJson(recipientsJson)
            End If
        End If
        'fau_odv пробую заполнить на форме, а не хранимкой
        reasonProp = FindPropsRowByAlias()
        If Not reasonProp Is Nothing Then

            ' Text is chosen by the type of _procedureId2 and the stored continue reason and note,
            ' joined with ", ".
            reasonProp.value = GARTARO.Data.CS.ProcedureContinueReason.ProcedureContinueReasonHelper.GetTextByContinueReason(
                GALRIRIX.GARTARO.Data.DBCommon.GetProcedureType(_procedureId2), _continueReason, _continueReasonNote, ", ")
        End If
        ' Props still holding the unselected "Выбрать…" placeholder are replaced so the document
        ' shows a zero sum or a fill-in-the-blanks claim sentence instead of the placeholder.
        For Each prop In _generationContext.paramCache.Props
            Select Case prop.dataname
                Case "creditor.demandedsum"
                    If prop.value = "Выбрать…" Then prop.value = "0"
                Case "creditor.claims.1"
                    If prop.value = "Выбрать…" Then
                        Dim text = New System.Text.StringBuilder
                        text.Append("__.__.____ г. ________________ направил в ________________ требование о включении в ____________ очередь ")
                        text.Append("реестра требований кредиторов должника задолженности в общей сумме ____________ рублей.")
                        prop.value = text.ToString()
                    End If
            End Select
            Trace.WriteLine(prop.dataname, prop.value)
        Next

        Dim isGenerated As Boolean = False

        Dim archiveId As Guid = Nothing

        'Проверка на наличие подписи АУ
        SyncSignatureParams(addManagerSign, Nothing)

        'Оправка события в Гугл статистику о наличии подписи АУ
        Try
            ' The event is sent only when the user could actually see and use the signature
            ' checkbox; any failure is logged and swallowed so generation continues.
            If cbAddManagerSign.Visible And cbAddManagerSign.Enabled Then
                If addManagerSign Then
                    GALRIRIX.GARTARO.Analytics.GoogleAnalytics.Instance.SendAction("Подпись", "Генерация документа с подписью АУ", "Документ с подписью АУ")
                Else
                    GALRIRIX.GARTARO.Analytics.GoogleAnalytics.Instance.SendAction("Подпись", "Генерация документа без подписи АУ", "Документ без подписи АУ")
                End If
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при отправке события о генерации документа с подписью АУ: {0}", ex)
        End Try

        If setMailOutNumber Then
            ' IIf maps an empty number to Nothing, so only a non-empty number is written into the
            ' "mail_out" prop.
            Dim mailNumber$ = IIf(String.IsNullOrEmpty(mailOutNumber), Nothing, mailOutNumber)
            If Not String.IsNullOrEmpty(mailNumber) Then
                Dim values As New Dictionary(Of String, String) From {{"mail_out", mailNumber}}
                Dim propTables As New ArrayList From {_generationContext.paramCache.Props}
                ApplyValuesToProps(values, propTables)
            End If
        End If
        LoadArchive()

        ' Three paths follow: registering via recipient rows with confirmation, registering
        ' through MoveSelectedDocumentsToRegistry, or (checkbox off) the same registry move with a
        ' mail-type switch.
        If cbMailOut.Checked Then 'Если выбран флаг - Добавить в реестр исходящей корреспонденции
            ' HasRecipientRows is true when the parameter grid has a row whose dataname is
            ' "assembly.general_manager".
            If Me.HasRecipientRows() Then
                Dim recipients = GetMailOutRecipients()
                ' With no recipients nothing is registered here, and the document is generated by
                ' the final fallback since isGenerated is still False.
                If recipients.Length > 0 Then
                    Dim recordForms As String() = {"запись", "записи", "записей"}
                    Dim addForms As String() = {"будет добавлена", "будет добавлено", "будет добавлено"}
                    Dim message As New System.Text.StringBuilder()
                    Dim count As Integer = recipients.Length
                    Dim nextNumber As String = GALRIRIX.GARTARO.Data.BO.MailOutBO.GetNextMailNumber(_procedureId, Nothing)
                    ' GetNumEnding picks the Russian word form by count; with one recipient the
                    ' message also shows the number the new record will get.
                    If recipients.Length > 1 Then
                        message.AppendFormat("В реестр исходящей корреспонденции {0} {1}", GALRIRIX.GARTARO.Common.StringUtils.GetNumEnding(count, addForms), count)
                        message.AppendFormat(vbCrLf & "{0}. Продолжить?", GALRIRIX.GARTARO.Common.StringUtils.GetNumEnding(count, recordForms))
                    ElseIf recipients.Length = 1 Then
                        message.AppendFormat("В реестр исходящей корреспонденции {0} {1}", GALRIRIX.GARTARO.Common.StringUtils.GetNumEnding(count, addForms), count)
                        message.AppendFormat(vbCrLf & "{0} под номером {1}. Продолжить?", GALRIRIX.GARTARO.Common.StringUtils.GetNumEnding(count, recordForms), nextNumber)
                    End If
                    ' On Cancel nothing is registered, but the document is still generated by the
                    ' final fallback.
                    If GALRIRIX.GARTARO.Common.Alert.OkCancel(Me, message.ToString()) Then
                        Dim document As GALRIRIX.GARTARO.Data.DocumentDS
                        If Not String.IsNullOrEmpty(nextNumber) Then
                            ' The number read before the dialog is written into "mail_out" so the
                            ' document generated later carries it.
                            Dim values As New Dictionary(Of String, String) From {{"mail_out", nextNumber}}
                            Dim propTables As New ArrayList From {_generationContext.paramCache.Props}
                            ApplyValuesToProps(values, propTables)
                        End If
                        document = GALRIRIX.GARTARO.Data.BO.DocumentBO.GetById(documentId)
                        ' Mail-out records are created for all recipients, linked by the
                        ' document's name and id; isGenerated stays False here, so the file itself
                        ' is produced after this block.
                        _access.CreateMailOuts(recipients, False, False, document.Document(0).name, PartyRole.Debtor,
                                               Hashing.RequestDescriptionBuilder.DebtorRelation.None, Nothing, document.Document(0).document_id)
                    End If
                Else
                    isGenerated = True
                    ' First pass without copying the file; it exists so the selected documents can
                    ' be moved to the registry and a registry contact obtained.
                    archiveId = GALRIRIX.GARTARO.Reports.BO.GenerationBO.GenerateDocument(
                        ActionId, documentId, _generator, documentDate, _generationContext.paramCache.Props, False, ArchiveFolderId, "", StartupModule.PendingConfig.IsTrial, "")
                    LoadArchive()
                    Dim contact = MoveSelectedDocumentsToRegistry()
                    ' Regeneration happens only for a real registry entry: a non-empty id and a
                    ' name that is neither empty nor the blank line placeholder.
                    If Not contact Is Nothing AndAlso
                        Not String.IsNullOrEmpty(contact.ContactName) AndAlso
                            contact.ContactName <> "________________" AndAlso
                            contact.ContactId <> Guid.Empty Then
                        Dim values As New Dictionary(Of String, String) From {{"mail_out", contact.ContactName}}
                        Dim propTables As New ArrayList From {_generationContext.paramCache.Props}
                        ApplyValuesToProps(values, propTables)
                        ' The first archive is replaced by a version that carries the registry
                        ' reference and honours the copy-file checkbox.
                        GALRIRIX.GARTARO.Data.BO.DocumentArchiveBO.Delete(archiveId)
                        archiveId = GALRIRIX.GARTARO.Reports.BO.GenerationBO.GenerateDocument(
                            ActionId, documentId, _generator, documentDate, _generationContext.paramCache.Props, cbCopyFile.Checked, ArchiveFolderId, "", StartupModule.PendingConfig.IsTrial, "")
                        Dim mailData As GALRIRIX.GARTARO.Data.MailOutDS = GALRIRIX.GARTARO.Data.BO.MailOutBO.GetById(contact.ContactId)
                        Dim mailRow As GALRIRIX.GARTARO.Data.MailOutDS.MailOutRow = mailData.MailOut.FindBymail_id(contact.ContactId)
                        ' Links the mail-out record to the new archive entry so the registry
                        ' points at the final file.
                        GALRIRIX.GARTARO.Data.DBCommon.SetDbValue(
                                        mailRow, "original_document_id", GALRIRIX.GARTARO.Common.Util.FormatGuid(archiveId),
                                        GALRIRIX.GARTARO.Data.DBCommon.DBTypeEnum.DB_UNIQUEIDENTIFIER)
                        GALRIRIX.GARTARO.Data.BO.MailOutBO.Update(mailData, Nothing)
                        ' The prop is reset to the blank line so the registry reference does not
                        ' remain in the cache for the next generation.
                        values.Item("mail_out") = "________________"
                        ApplyValuesToProps(values, propTables) 'Обновление ссылки на реестр исходящей корреспонденции
                    End If
                End If

            Else
                isGenerated = True
                ' Same two-pass scheme as above when the outgoing-mail checkbox is off, except
                ' that the record type to update depends on the document's mail type.
                archiveId = GALRIRIX.GARTARO.Reports.BO.GenerationBO.GenerateDocument(
                            ActionId, documentId, _generator, documentDate, _generationContext.paramCache.Props, False, ArchiveFolderId, "", StartupModule.PendingConfig.IsTrial, "")
                LoadArchive()
                Dim contact = MoveSelectedDocumentsToRegistry()
                If Not contact Is Nothing AndAlso
                    (contact.ContactName <> "________________" And contact.ContactName <> Nothing) AndAlso
                        contact.ContactId <> Guid.Empty Then
                    Dim values As New Dictionary(Of String, String) From {{"mail_out", contact.ContactName}}
                    Dim propTables As New ArrayList From {_generationContext.paramCache.Props}
                    ApplyValuesToProps(values, propTables) 'Обновление ссылки на реестр исходящей корреспонденции
                    GALRIRIX.GARTARO.Data.BO.DocumentArchiveBO.Delete(archiveId)
                    archiveId = GALRIRIX.GARTARO.Reports.BO.GenerationBO.GenerateDocument(
                    ActionId, documentId, _generator, documentDate, _generationContext.paramCache.Props, cbCopyFile.Checked, ArchiveFolderId, "", StartupModule.PendingConfig.IsTrial, "")
                    ' Stays 0 when the document is missing or its mail_type is null, so the Select
                    ' below updates no record; a stored 0 is treated as 2.
                    Dim docTypeId As Integer = 0
                    Dim documentData As GALRIRIX.GARTARO.Data.DocumentDS = GALRIRIX.GARTARO.Data.BO.DocumentBO.GetById(documentId)
                    If Not IsNothing(documentData) AndAlso documentData.Document.Count > 0 Then
                        Dim docRow As GALRIRIX.GARTARO.Data.DocumentDS.DocumentRow = documentData.Document(0)
                        If Not docRow.Ismail_typeNull Then
                            docTypeId = docRow.mail_type
                            If docTypeId = 0 Then
                                docTypeId = 2
                            End If
                        End If
                    End If
                    ' Mail type 4 updates a MailOrder record, 2 a MailOut record and 5 a MailOther
                    ' record; any other value leaves the registry entry unlinked.
                    Select Case docTypeId
                        Case 4
                            Dim orderData As GALRIRIX.GARTARO.Data.MailOrderDS = GALRIRIX.GARTARO.Data.BO.MailOrderBO.GetById(contact.ContactId)
                            Dim orderRow As GALRIRIX.GARTARO.Data.MailOrderDS.MailOrderRow = orderData.MailOrder.FindBymail_id(contact.ContactId)
                            GALRIRIX.GARTARO.Data.DBCommon.SetDbValue(
                                    orderRow, "original_document_id", GALRIRIX.GARTARO.Common.Util.FormatGuid(archiveId),
                                    GALRIRIX.GARTARO.Data.DBCommon.DBTypeEnum.DB_UNIQUEIDENTIFIER)
                            GALRIRIX.GARTARO.Data.BO.MailOrderBO.Update(orderData)
                        Case 2
                            Dim mailData As GALRIRIX.GARTARO.Data.MailOutDS = GALRIRIX.GARTARO.Data.BO.MailOutBO.GetById(contact.ContactId)
                            Dim mailRow As GALRIRIX.GARTARO.Data.MailOutDS.MailOutRow = mailData.MailOut.FindBymail_id(contact.ContactId)
                            GALRIRIX.GARTARO.Data.DBCommon.SetDbValue(
                                            mailRow, "original_document_id", GALRIRIX.GARTARO.Common.Util.FormatGuid(archiveId),
                                            GALRIRIX.GARTARO.Data.DBCommon.DBTypeEnum.DB_UNIQUEIDENTIFIER)
                            GALRIRIX.GARTARO.Data.BO.MailOutBO.Update(mailData, Nothing)
                        Case 5
                            Dim otherData As GALRIRIX.GARTARO.Data.MailOtherDS = GALRIRIX.GARTARO.Data.BO.MailOtherBO.GetById(contact.ContactId)
                            Dim otherRow As GALRIRIX.GARTARO.Data.MailOtherDS.MailOtherRow = otherData.MailOther.FindBymail_id(contact.ContactId)
                            GALRIRIX.GARTARO.Data.DBCommon.SetDbValue(
                                    otherRow, "original_document_id", GALRIRIX.GARTARO.Common.Util.FormatGuid(archiveId),
                                    GALRIRIX.GARTARO.Data.DBCommon.DBTypeEnum.DB_UNIQUEIDENTIFIER)
                            GALRIRIX.GARTARO.Data.BO.MailOtherBO.Update(otherData)

                    End Select
                    values.Item("mail_out") = "________________"
                    ApplyValuesToProps(values, propTables) 'Обновление ссылки на реестр исходящей корреспонденции

                End If
            End If
        End If
        ' Reached by every path that did not generate above: the confirmation-dialog branch, its
        ' cancel and no-recipient cases.
        If Not isGenerated Then
            ' On these paths archiveId has not been assigned, so the delete only runs if a
            ' non-empty id is ever present.
            If archiveId <> System.Guid.Empty Then GALRIRIX.GARTARO.Data.BO.DocumentArchiveBO.Delete(archiveId)
            archiveId = GALRIRIX.GARTARO.Reports.BO.GenerationBO.GenerateDocument(
                        ActionId, documentId, _generator, documentDate, _generationContext.paramCache.Props, cbCopyFile.Checked, ArchiveFolderId, "", StartupModule.PendingConfig.IsTrial, "")
        End If
        LoadArchive()

        ' The manager's name is compared with a fixed test-manager name and the flag is passed to
        ' OpenDocument.
        Dim isTestManager As Boolean = IIf(GALRIRIX.GARTARO.Data.BO.ManagerBO.GetManagerName(_managerId, False, Nothing, False).Equals("Тестов Тест Тестович"), True, False)
        GALRIRIX.GARTARO.Reports.BO.GenerationBO.OpenDocument(
            archiveId, StartupModule.PendingConfig.IsTrial, isTestManager, False, "")
        If Not recipientsProp Is Nothing Then
            ' After opening, the field goes back to a short description of the recipient list, and
            ' AcceptChanges marks the cache rows unchanged.
            recipientsProp.value = RecipientsBuilder.DescribeRecipients(_generationContext.mailOutList)
            _generationContext.paramCache.Props.AcceptChanges()
        End If

        If Not reasonProp Is Nothing Then
            ' Likewise the reason row returns to the stored summary once the full text has been
            ' used in the document.
            reasonProp.value = _reasonSummary
            _generationContext.paramCache.Props.AcceptChanges()
        End If
    End Sub


    ''' <summary> Список получателей </summary>
    Private Function GetMailOutRecipients() As GALRIRIX.GARTARO.RecipientsSerialization.RecipientsModel()
        ' Never returns Nothing: an absent mail-out list becomes an empty array, so callers can
        ' read Length directly.
        Dim result As GALRIRIX.GARTARO.RecipientsSerialization.RecipientsModel()
        If Not _generationContext.mailOutList Is Nothing Then
            result = _generationContext.mailOutList
        Else
            result = New GALRIRIX.GARTARO.RecipientsSerialization.RecipientsModel() {}
        End If
        Return result
    End Function

    ''' <summary>
    ''' Проверяем есть ли у хоть одного Контакта бюллетеня хотя бы один адрес
    ''' </summary>
    Private Function HasRecipientRows() As Boolean
        ' Despite the summary, the check is only whether any grid row has the dataname
        ' "assembly.general_manager"; cell values and addresses are not inspected.
        Dim rows = From gridRow As Xceed.Grid.DataRow In ctlParamGrid.Grid.DataRows Select gridRow
        Return rows.FirstOrDefault(Function(row As Xceed.Grid.DataRow)
                                       Return CStr(row.Cells("dataname").Value) = "assembly.general_manager"
                                   End Function) IsNot Nothing
    End Function

    ''' <summary> Проверяет условия наличия ГП </summary>
    Private Function FindPropsRowByName(Optional propTables As ArrayList = Nothing) As InternalDS.PropsRow
        ' Without tables the shared cache is searched for "assembly.general_manager"; with tables
        ' only the first entry is searched, and for "assembly.odv" instead.
        If propTables Is Nothing Then
            Return _generationContext.paramCache.Props.FirstOrDefault(Function(p4 As InternalDS.PropsRow)
                                                                          Return p4.dataname = "assembly.general_manager"
                                                                      End Function)
        Else
            If propTables.Count > 0 Then
                ' DirectCast requires the first element to be a PropsDataTable; other types throw
                ' an InvalidCastException.
                Dim table As InternalDS.PropsDataTable = DirectCast(propTables(0), InternalDS.PropsDataTable)
                Return table.FirstOrDefault(Function(p4 As InternalDS.PropsRow)
                                                Return p4.dataname = "assembly.odv"
                                            End Function)
            Else
                Return Nothing
            End If
        End If

    End Function
    ''' <summary> Проверки условия наличия ТЖ об обжаловании </summary>
    Private Function FindPropsRowByAlias(Optional propTables As ArrayList = Nothing) As InternalDS.PropsRow
        ' Mirror of FindPropsRowByName: without tables it searches the cache for "assembly.odv",
        ' with tables it searches the first table for "assembly.general_manager".
        If propTables Is Nothing Then
            Return _generationContext.paramCache.Props.FirstOrDefault(Function(p4 As InternalDS.PropsRow)
                                                                          Return p4.dataname = "assembly.odv"
                                                                      End Function)
        Else
            If propTables.Count > 0 Then
                Dim table As InternalDS.PropsDataTable = DirectCast(propTables(0), InternalDS.PropsDataTable)
                Return table.FirstOrDefault(Function(p4 As InternalDS.PropsRow)
                                                Return p4.dataname = "assembly.general_manager"
                                            End Function)
            Else
                ' An empty table list yields Nothing, which callers treat the same as a missing
                ' row.
                Return Nothing
            End If
        End If

    End Function


End Class

End Namespace
