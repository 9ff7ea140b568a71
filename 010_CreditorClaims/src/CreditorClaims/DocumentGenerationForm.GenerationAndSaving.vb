' Generates documents from templates for one contact or for many, can file them in the
' outgoing-mail registry, and saves changes to the action's status. Generation fills the recipient
' and signature properties, calls GenerationBO to create and archive the files, and refreshes the
' archive grid. With mail-out on, a registry record is created, its name or number is written into
' the "mail_out" property, and the document is deleted and generated again so it shows that value;
' LinkRegistryRecord then points the record at the new document. The property lists are changed in
' place and shared between these steps, so their order matters.
Imports System.Text
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Reports
Imports GALRIRIX.GARTARO.Reports.BO
Imports GALRIRIX.GARTARO.RecipientsSerialization
Imports GALRIRIX.GARTARO.Domain.CreditorMeetings

Namespace CreditorClaims
    Partial Public Class DocumentGenerationForm
        Inherits System.Windows.Forms.Form


        ''' <summary>
        ''' Builds one document for all of contactList and opens it; with mail-out checked, the
        ''' first archive row is also moved into the registry and the document is rebuilt to show
        ''' its registry value.
        ''' </summary>
        Private Sub GenerateSingleDocument(ByVal documentTemplateId As Guid, ByVal contactList As ArrayList, ByVal documentDate As DateTime, ByVal propList As ArrayList, ByVal linkedList As ArrayList, Optional ByVal arbitrMenu As String = "")
            ' The recipient field is formatted from the current mail-out recipients before
            ' anything is generated, so the first document already lists them.
            Dim recipientRow As InternalDS.PropsRow = FindPropsRowByName(propList)
            If recipientRow IsNot Nothing Then
                recipientRow.value = RecipientsBuilder.FormatRecipientField(_procedureId, documentTemplateId, _generator.GetDocumentExtend, GetMailOutRecipients())
            End If
            Dim reasonRow As InternalDS.PropsRow = FindPropsRowByAlias(Nothing)
            If reasonRow IsNot Nothing Then
                reasonRow.value = Global.GARTARO.Data.CS.ProcedureContinueReason.ProcedureContinueReasonHelper.GetTextByContinueReason(DBCommon.GetProcedureType(_procedureId2), _continueReason, _continueReasonNote, ", ")
            End If
            Dim newDocumentId As Guid
            Dim contact As ContactRef
            Dim isTestManager As Boolean
            ' A creditor demanded-sum property still holding the "Выбрать…" prompt text is set to
            ' "0" before generation.
            For Each prop As InternalDS.PropsRow In _generationContext.paramCache.Props
                Select Case prop.dataname
                    Case "creditor.demandedsum"
                        If prop.value = "Выбрать…" Then
                            prop.value = "0"
                        End If
                End Select
            Next
            ' Signature properties follow the manager-sign checkbox before each generation in this
            ' method.
            SyncSignatureParams(cbAddManagerSign.Checked, propList)
            newDocumentId = GenerationBO.GenerateMoreInSingleDocument(_procedureId, _managerId, _procedureId2, ActionId, documentTemplateId, contactList, ContextId, linkedList, documentDate, propList, cbCopyFile.Checked, ArchiveFolderId, arbitrMenu)
            LoadArchive()
            If cbMailOut.Checked Then
                ' Selects the first archive grid row, which MoveSelectedDocumentsToRegistry then
                ' files in the registry.
                ctlArchiveGrid.Select(0)
                contact = MoveSelectedDocumentsToRegistry()
                ' A registry contact counts only when its name is neither the underscore blank nor
                ' Nothing and its id is not Guid.Empty; otherwise the first document is kept as
                ' generated.
                If contact IsNot Nothing AndAlso (contact.ContactName <> "________________" And contact.ContactName <> Nothing) AndAlso contact.ContactId <> Guid.Empty Then
                    Dim values As New Dictionary(Of String, String)
                    values.Add("mail_out", contact.ContactName)
                    Dim propsList As New ArrayList
                    ' ApplyValuesToProps is given a list holding the paramCache props, the same
                    ' rows checked in the demanded-sum loop above.
                    propsList.Add(_generationContext.paramCache.Props)
                    ApplyValuesToProps(values, propsList)
                    ' The first document is deleted and rebuilt with the same arguments, now that
                    ' "mail_out" holds the contact name.
                    DocumentArchiveBO.Delete(newDocumentId)
                    newDocumentId = GenerationBO.GenerateMoreInSingleDocument(_procedureId, _managerId, _procedureId2, ActionId, documentTemplateId, contactList, ContextId, linkedList, documentDate, propList, cbCopyFile.Checked, ArchiveFolderId, arbitrMenu)
                    LinkRegistryRecord(documentTemplateId, contact.ContactId, newDocumentId)
                    ' "mail_out" goes back to the underscore blank, so a later generation from
                    ' these props does not carry this contact's value.
                    values("mail_out") = "________________"
                    ApplyValuesToProps(values, propsList)
                End If
            End If
            ' isTestManager is True only when the manager's name equals this fixed test name;
            ' OpenDocument receives it together with the trial flag.
            isTestManager = CBool(IIf(ManagerBO.GetManagerName(_managerId, False, Nothing, False).Equals("Тестов Тест Тестович"), True, False))
            GenerationBO.OpenDocument(newDocumentId, StartupModule.PendingConfig.IsTrial, isTestManager, False, "")
            LoadArchive()
        End Sub

        ''' <summary>
        ''' Builds one document per contact, with registry handling. registryOnly skips the first
        ''' generation; it fills the registry first and then generates once at the end.
        ''' </summary>
        Private Sub GenerateDocumentsForContacts(ByVal documentTemplateId As Guid, ByVal documentDate As DateTime, ByVal contacts As ArrayList, ByVal propList As ArrayList, Optional ByVal useDebtorIds As Boolean = False, Optional ByVal useUSIds As Boolean = False, Optional ByVal isMeetingMember As Boolean = False, Optional ByVal registryOnly As Boolean = False)
            Dim recipientRow As InternalDS.PropsRow = FindPropsRowByName(propList)
            If recipientRow IsNot Nothing Then
                recipientRow.value = RecipientsBuilder.FormatRecipientField(_procedureId, documentTemplateId, _generator.GetDocumentExtend, GetMailOutRecipients())
            End If
            SyncSignatureParams(cbAddManagerSign.Checked, propList)
            ' copyFile rules: copy and mail-out both checked gives False, neither checked gives
            ' True, and registryOnly gives True; otherwise the copy checkbox value is used. The
            ' checkbox itself is still passed separately to GenerationBO.
            Dim copyFile As Boolean = cbCopyFile.Checked
            If cbCopyFile.Checked AndAlso cbMailOut.Checked Then
                copyFile = False
            End If
            If Not cbCopyFile.Checked AndAlso Not cbMailOut.Checked Then
                copyFile = True
            End If
            ' With registryOnly, toMailOut is False, so the final generation receives True for its
            ' "Not toMailOut" argument.
            Dim toMailOut As Boolean = CBool(IIf(registryOnly, False, cbMailOut.Checked))
            If registryOnly Then
                copyFile = True
            End If
            Dim documentIds As New List(Of Guid)
            If Not registryOnly Then
                documentIds = GenerationBO.GenerateDocumentForListContact(_procedureId, _managerId, _procedureId2, ActionId, documentTemplateId, ContextId, _generator, documentDate, contacts, propList, cbCopyFile.Checked, ArchiveFolderId, Settings.Instance.ASomeContactInPackage, Not toMailOut, contacts.Count - 1, copyFile)
            End If
            LoadArchive()
            Dim contact As ContactRef
            Dim index As Integer = 0
            ' A one-slot list reused to rebuild the document of a single contact; its slot is
            ' replaced on each pass.
            Dim singleContact As New ArrayList(1)
            singleContact.Add(String.Empty)
            Dim creditorsStarted As Boolean = False
            Dim valueSets As List(Of Dictionary(Of String, String))
            Dim fullName, address As String
            If Not registryOnly Then
                ' Registry transfer happens only when mail-out is checked and the user confirms
                ' the prompt.
                If cbMailOut.Checked AndAlso Alert.YesNo(Me, "Перенести выбранные документы в реестр исходящей корреспонденции?") Then
                    valueSets = New List(Of Dictionary(Of String, String))
                    Dim packageMailIds As New List(Of Guid)
                    fullName = String.Empty
                    address = String.Empty
                    ' index walks documentIds in step with contacts. The contact id comes from the
                    ' debtor ids, or the arUSIds list, or otherwise from arCCIds first and then
                    ' arCIds. Example: with two arCCIds entries and three arCIds, indexes 0 and 1
                    ' use arCCIds as meeting members, and index 2 uses arCIds(0).
                    For Each newId As Guid In documentIds
                        Dim contactId As Guid
                        Dim isSingle As Boolean
                        If useDebtorIds Then
                            contactId = CType(_generationContext.arDIds(index), Guid)
                        ElseIf useUSIds Then
                            contactId = CType(_generationContext.arUSIds(index), Guid)
                        ElseIf index < _generationContext.arCCIds.Count AndAlso Not creditorsStarted Then
                            Dim member As Document.PrintMemberInfo = _generationContext.arCCIds(index)
                            contactId = member.Id
                            fullName = member.FullName
                            address = member.Address
                            isMeetingMember = True
                        Else
                            ' creditorsStarted is set only when both lists have entries, and once
                            ' set it keeps the arCCIds branch from being taken again. If arCCIds
                            ' is empty, isMeetingMember keeps the value passed in.
                            If _generationContext.arCCIds.Count > 0 AndAlso _generationContext.arCIds.Count > 0 Then
                                creditorsStarted = True
                                isMeetingMember = False
                            End If
                            ' The creditor position is offset by the number of meeting members; in
                            ' the example above, index 2 gives creditorIndex 0.
                            Dim creditorIndex As Integer = index - _generationContext.arCCIds.Count
                            contactId = CType(_generationContext.arCIds(creditorIndex), Guid)
                        End If
                        singleContact(0) = contacts(index)
                        index = index + 1
                        ctlArchiveGrid.Select(0)
                        isSingle = False
                        ' isSingle is True only when exactly one contact is being processed.
                        If contacts.Count = 1 Then
                            isSingle = True
                        End If
                        If cbCopyFile.Checked AndAlso cbMailOut.Checked Then
                            copyFile = False
                        End If
                        ' fullName and address are set only in the meeting-member branch and are
                        ' not cleared afterwards, so later creditors receive the last values that
                        ' were set.
                        contact = CreateRegistryRecords(contactId, newId, useDebtorIds, isSingle, isMeetingMember, fullName, address)
                        If contact IsNot Nothing AndAlso (contact.ContactName <> "________________" And contact.ContactName <> Nothing) AndAlso contact.ContactId <> Guid.Empty Then
                            Dim values As New Dictionary(Of String, String)
                            values.Add("mail_out", contact.ContactName)
                            ' In package mode, each contact's values and registry id are collected
                            ' for one combined generation after the loop, instead of rebuilding
                            ' per contact.
                            If Settings.Instance.ASomeContactInPackage Then
                                valueSets.Add(values)
                                packageMailIds.Add(contact.ContactId)
                            End If
                            ApplyValuesToProps(values, propList)
                            DocumentArchiveBO.Delete(newId)
                            If Not Settings.Instance.ASomeContactInPackage Then
                                ' index has already been incremented, so index - 1 is this
                                ' contact's position; the first id returned is taken as the
                                ' rebuilt document.
                                newId = GenerationBO.GenerateDocumentForListContact(_procedureId, _managerId, _procedureId2, ActionId, documentTemplateId, ContextId, _generator, documentDate, singleContact, propList, cbCopyFile.Checked, ArchiveFolderId, Settings.Instance.ASomeContactInPackage, True, index - 1, True)(0)
                            End If
                            LinkRegistryRecord(documentTemplateId, contact.ContactId, newId)
                            If Not Settings.Instance.ASomeContactInPackage Then
                                ' Outside package mode, "mail_out" is reset after each contact so
                                ' the next contact starts from the blank.
                                values("mail_out") = "________________"
                                ApplyValuesToProps(values, propList)
                            End If
                        End If
                    Next
                    If Settings.Instance.ASomeContactInPackage Then
                        ' All collected value sets are applied together before one generation for
                        ' the whole contact list; registry ids are then paired with the returned
                        ' ids by position, and Math.Min stops at the shorter list.
                        ApplyValuesToPropSets(valueSets, propList)
                        Dim packageIds As List(Of Guid) = GenerationBO.GenerateDocumentForListContact(_procedureId, _managerId, _procedureId2, ActionId, documentTemplateId, ContextId, _generator, documentDate, contacts, propList, cbCopyFile.Checked, ArchiveFolderId, Settings.Instance.ASomeContactInPackage, True, 0, True)
                        ' Each contact's part is archived on its own, in the order of valueSets.
                        For i As Integer = 0 To Math.Min(packageMailIds.Count, packageIds.Count) - 1
                            LinkRegistryRecord(documentTemplateId, packageMailIds(i), packageIds(i))
                        Next
                    End If
                End If
            ElseIf cbMailOut.Checked Then
                ' Word forms for the confirmation text; GetNumEnding picks one of the three by
                ' recipientCount.
                Dim recordWords As String() = New String() {"запись", "записи", "записей"}
                Dim addedWords As String() = New String() {"будет добавлена", "будет добавлено", "будет добавлено"}
                Dim message As New StringBuilder()
                Dim recipients As RecipientsModel() = GetMailOutRecipients()
                Dim recipientCount As Integer = recipients.Length
                ' The next mail number is read before confirming; it is shown in the text only for
                ' a single recipient, and it is written into "mail_out" either way.
                Dim nextNumber As String = MailOutBO.GetNextMailNumber(_procedureId, Nothing)
                If recipients.Length > 1 Then
                    message.AppendFormat("В реестр исходящей корреспонденции {0} {1}", StringUtils.GetNumEnding(recipientCount, addedWords), recipientCount)
                    message.AppendFormat(vbCrLf & "{0}. Продолжить?", StringUtils.GetNumEnding(recipientCount, recordWords))
                ElseIf recipients.Length = 1 Then
                    message.AppendFormat("В реестр исходящей корреспонденции {0} {1}", StringUtils.GetNumEnding(recipientCount, addedWords), recipientCount)
                    message.AppendFormat(vbCrLf & "{0} под номером {1}. Продолжить?", StringUtils.GetNumEnding(recipientCount, recordWords), nextNumber)
                End If
                ' With no recipients, the message stays empty, no prompt is shown and no registry
                ' entries are made.
                If recipients.Length > 0 AndAlso Alert.OkCancel(Me, message.ToString()) Then
                    Dim values As New Dictionary(Of String, String)
                    values.Add("mail_out", nextNumber)
                    ApplyValuesToProps(values, propList)
                    Dim documentDs As DocumentDS = DocumentBO.GetById(DocumentId)
                    ' Outgoing records are created with the name and id of the document loaded by
                    ' DocumentId.
                    _access.CreateMailOuts(recipients, False, False, documentDs.Document(0).name, PartyRole.Debtor, Hashing.RequestDescriptionBuilder.DebtorRelation.None, Nothing, documentDs.Document(0).document_id)
                End If
            End If
            ' The registryOnly generation runs after "mail_out" may have been set above, so the
            ' document can carry the registry number.
            If registryOnly Then
                GenerationBO.GenerateDocumentForListContact(_procedureId, _managerId, _procedureId2, ActionId, documentTemplateId, ContextId, _generator, documentDate, contacts, propList, cbCopyFile.Checked, ArchiveFolderId, Settings.Instance.ASomeContactInPackage, Not toMailOut, contacts.Count - 1, copyFile)
            End If
            LoadArchive()
        End Sub

        ''' <summary>
        ''' Handles both buttons; setting DialogResult to None keeps the form open when saving is
        ''' declined or throws.
        ''' </summary>
        Private Sub HandleOkClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnOk.Click, btnOpen.Click
            Try
                If Not ConfirmAndSave(False) Then
                    DialogResult = DialogResult.None
                End If
            Catch ex As Exception
                Alert.ShowErrorBox(ex)
                DialogResult = DialogResult.None
            End Try
        End Sub

        ''' <summary>
        ''' IsDoneUserSet stays True while the action, its view data, the document list, the archive
        ''' and the details load, and it is cleared only after ValidateInputs.
        ''' </summary>
        Private Sub LoadAction()
            IsDoneUserSet = True
            Me.Cursor = Cursors.WaitCursor
            ActionData = ActionBO.GetById(ActionId)
            ViewData = ViewMngProcActionBO.GetOneById(_managerId, _procedureId2, ContextId, ActionId)
            LoadDocumentList()
            IsNotDocumentTab = True
            LoadArchive()
            LoadActionDetails()
            ValidateInputs()
            Me.Cursor = Cursors.Default
            IsDoneUserSet = False
        End Sub

        ''' <summary>
        ''' Lists only documents of types 1, 2 and 4. A document with no group row is always shown;
        ''' one whose group is in DocumentsOnBuildings is shown only when ShowAll is set.
        ''' FirstOrDefault means only the first group row of a document is checked.
        ''' </summary>
        Private Sub LoadDocumentList()
            Dim docRow As DocumentDS.DocumentRow
            ItemList.Clear()
            Dim documents As DocumentDS = DocumentBO.GetDocListByAction(_procedureId2, ActionId)
            Dim groupValues As DocumentGroupValuesDS = DocumentGroupValuesBO.GetAll()
            Dim groupRow As DocumentGroupValuesDS.DocumentGroupValuesRow
            For Each docRow In documents.Document
                If docRow.type = 1 OrElse docRow.type = 2 OrElse docRow.type = 4 Then
                    groupRow = groupValues.DocumentGroupValues.FirstOrDefault(Function(row) row.document_id = docRow.document_id)
                    If groupRow Is Nothing OrElse ShowAll OrElse Not DocumentGroupBO.DocumentsOnBuildings.Contains(groupRow.documentgroup_id) Then
                        ItemList.Add(New DocumentTypeItem(docRow.document_id, docRow.name, CType(docRow.type, DBCommon.DocumentType)))
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' silent skips the confirmation; returning False tells the caller that the user declined
        ''' to save.
        ''' </summary>
        Private Function ConfirmAndSave(ByVal silent As Boolean) As Boolean
            ' An edited or cleared deadline, a changed done or hidden flag, or IsDone each counts
            ' on its own. When nothing counts, True is returned and nothing is saved.
            If InitialDone <> chkDone.Checked OrElse (DeadlineEdited OrElse (DeadlineCleared OrElse InitialHidden <> chkHided.Checked OrElse IsDone)) Then
                If Not (silent OrElse Alert.OkCancel(Me, "Информация по мероприятию была изменена. Сохранить изменения?")) Then
                    Return False
                End If
            Else
                Return True
            End If
            Me.Cursor = Cursors.WaitCursor
            Try
                ' The status row is read fresh, then updated from the form's checkboxes and text
                ' boxes, and written back.
                If InitialDone <> chkDone.Checked OrElse DeadlineCleared OrElse DeadlineEdited OrElse DeadlineCleared OrElse InitialHidden <> chkHided.Checked OrElse IsDone Then
                    Dim statusDs As ActionStatusDS = ActionStatusBO.GetByID(_procedureId, ActionId)
                    Dim status As ActionStatusDS.ActionStatusRow = statusDs.ActionStatus(0)
                    status.done_action = chkDone.Checked
                    status.is_hided = chkHided.Checked
                    If status.done_action Then
                        ' A done action gets its done date from the text box; an undone one has
                        ' the date cleared.
                        DBCommon.SetDbValue(status, "done_date", txtDate_Done.Text, DBCommon.DBTypeEnum.DateTime)
                    Else
                        status.Setdone_dateNull()
                    End If
                    If Not String.IsNullOrEmpty(txtActionReport.Text) Then
                        status.document_body = txtActionReport.Text
                    Else
                        status.Setdocument_bodyNull()
                    End If
                    ' The deadline_modified flag is written only when the action's a_deadline
                    ' value is not 2; planned_date is set from the text box or cleared depending
                    ' on DeadlineModified.
                    If CurrentAction.a_deadline <> 2 Then
                        status.deadline_modified = DeadlineModified
                    End If
                    If DeadlineModified Then
                        DBCommon.SetDbValue(status, "planned_date", txtDeadline.Text, DBCommon.DBTypeEnum.DateTime)
                    Else
                        status.Setplanned_dateNull()
                    End If
                    ActionStatusBO.Update(statusDs)
                    ' Calendar appointments follow the saved row: removed when there is no planned
                    ' date, otherwise updated from the status row.
                    If status.Isplanned_dateNull() Then
                        AppointmentBO.DeleteByActionID(_procedureId, ActionId, Nothing)
                    Else
                        AppointmentBO.UpdateAppointmentByAction(_procedureId, ActionId, status, GartaroState.CurrentUser, Nothing)
                    End If
                End If
                ' _dialogConfirmed is set only by a change to the done flag, not by deadline or
                ' hidden-flag edits.
                If InitialDone <> chkDone.Checked Then
                    _dialogConfirmed = True
                End If
            Finally
                Me.Cursor = Cursors.Default
            End Try
            Return True
        End Function

        ''' <summary>
        ''' Points the registry record mailId, in the registry of the template's mail type, at
        ''' documentId.
        ''' </summary>
        Private Sub LinkRegistryRecord(ByVal documentTemplateId As Guid, ByVal mailId As Guid, ByVal documentId As Guid)
            ' mailType stays 0 when the template has no mail_type, and then no case matches and
            ' nothing is updated. A stored 0 becomes 2, the outgoing registry; 4 selects orders
            ' and 5 selects other mail. Example: a stored 0 updates MailOut row mailId.
            Dim mailType As Integer = 0
            Dim doc As DocumentDS.DocumentRow = DocumentBO.GetById(documentTemplateId).Document(0)
            If Not doc.Ismail_typeNull() Then
                mailType = CInt(doc.mail_type)
                If mailType = 0 Then
                    mailType = 2
                End If
            End If
            Select Case mailType
                Case 4
                    Dim orderDs As MailOrderDS = MailOrderBO.GetById(mailId)
                    Dim orderRow As MailOrderDS.MailOrderRow = orderDs.MailOrder.FindBymail_id(mailId)
                    ' Each branch stores documentId as the record's original_document_id and saves
                    ' its own dataset.
                    DBCommon.SetDbValue(orderRow, "original_document_id", Util.FormatGuid(documentId), DBCommon.DBTypeEnum.Guid)
                    MailOrderBO.Update(orderDs)
                Case 2
                    Dim outDs As MailOutDS = MailOutBO.GetById(mailId)
                    Dim outRow As MailOutDS.MailOutRow = outDs.MailOut.FindBymail_id(mailId)
                    DBCommon.SetDbValue(outRow, "original_document_id", Util.FormatGuid(documentId), DBCommon.DBTypeEnum.Guid)
                    MailOutBO.Update(outDs, Nothing)
                Case 5
                    Dim otherDs As MailOtherDS = MailOtherBO.GetById(mailId)
                    Dim otherRow As MailOtherDS.MailOtherRow = otherDs.MailOther.FindBymail_id(mailId)
                    DBCommon.SetDbValue(otherRow, "original_document_id", Util.FormatGuid(documentId), DBCommon.DBTypeEnum.Guid)
                    MailOtherBO.Update(otherDs)
            End Select
        End Sub
    End Class
End Namespace
