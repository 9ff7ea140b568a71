' Connects the claim form to its embedded creditor browser and handles the form's own events. The
' browser calls the interface methods to search banks, branches and contacts, to pass a chosen or
' newly described contact as JSON, and to ask whether the claim is new or read-only. SetContactId
' matches a contact without an id against stored contacts by INN, then OGRN, then full name, then
' short name, and MergeExistingContact offers to reuse the first match and fill its empty fields.
' The event handlers check permissions before create or update actions, parse the browser content
' into _creditor when the general tab opens, and keep the date fields in step. They also split the
' claim sum into rubles and kopecks. The flags _hasChanges, _isIncluded, _isExcluded and
' _isArchived, shared with the other parts of the class, decide which date fields get overwritten.
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports Models = GALRIRIX.GARTARO.CreditorRegistry.Models

Namespace CreditorClaims

    Partial Public Class CreditorClaimForm2
        Inherits System.Windows.Forms.Form
        Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Creditor.IExternalCreditor

#Region " Public Methods Implement IExternalCreditor "

        ''' <summary>
        ''' The helper is built over the creditor browser and the script callback, and no reference
        ''' to it is kept here. _isCreditorLocked2 is True when the queue-and-part constructor
        ''' received a non-empty creditor id, so no creditor has to be picked and focus goes
        ''' straight to the ruble amount.
        ''' </summary>
        Public Sub RunAjaxHelper(callback As Object) Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Creditor.IExternalCreditor.ajax
            Dim ajaxHelper As New GALRIRIX.GARTARO.SharpUtils.CreditorAjaxHelper(Me.UcCreditor1.Browser, callback)
            If _isCreditorLocked2 Then
                txtClaimSumRub.Select()
            End If
        End Sub

        ''' <summary>
        ''' Bank lookup and branch lookup call the same search. A Nothing bank argument makes it a
        ''' bank search, and FindBranch passes the bank it was given.
        ''' </summary>
        Public Function FindBank(query As String) As String Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Creditor.IExternalCreditor.FindBank
            Return CreditorContactMapper.SearchBanksJson(query, Nothing)
        End Function

        Public Function FindBranch(query As String, bank As String) As String Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Creditor.IExternalCreditor.FindBranch
            Return CreditorContactMapper.SearchBanksJson(query, bank)
        End Function

        ''' <summary>
        ''' The Boolean argument is the only difference between these two lookups: False for
        ''' contacts in general, True for persons.
        ''' </summary>
        Public Function FindContact(query As String) As String Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Creditor.IExternalCreditor.FindContact
            Return CreditorContactMapper.SearchContactsJson(query, False)
        End Function

        Public Function FindPerson(query As String) As String Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Creditor.IExternalCreditor.FindPerson
            Return CreditorContactMapper.SearchContactsJson(query, True)
        End Function

        Public Function SearchPersonProbili(query As String) As String Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Creditor.IExternalCreditor.SearchPersonProbili
            Throw New NotImplementedException("Поиск не реализован")
        End Function

#End Region

        ''' <summary>
        ''' This method only hides the link, when the claim row has no casebook document id. It
        ''' never shows the link again, so the visible state must come from elsewhere.
        ''' </summary>
        Private Sub HideOpenReasonDocLink()
            If _registryData.CreditorClaim(0).Iscasebook_doc_idNull() Then
                Me.linkOpenReasonDoc.Visible = False
            End If
        End Sub

        ''' <summary>
        ''' Заполнение полей для контрагента
        ''' </summary>
        ''' <param name="json"></param>
        ''' <returns>признак успешности выполнения</returns>
        Public Function SetContactId(json As String) As String Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Creditor.IExternalCreditor.SetContactId
            ' contactAdded holds MergeExistingContact's answer (True when the user chose the
            ' stored record), and isSelected marks that some stored match was found. Both are read
            ' only after the lookup chain.
            Dim contactAdded = True
            Dim isSelected As Boolean = False

            ' A JSON object becomes a Dictionary here; an array or scalar makes the cast throw.
            ' The keys "id", "shortname", "stitle", "inn" and "ogrn" are read without a check, so
            ' a missing key throws KeyNotFoundException and a JSON null makes ToString throw.
            Dim fields = DirectCast(New System.Web.Script.Serialization.JavaScriptSerializer().DeserializeObject(json), Dictionary(Of String, Object))

            Dim contactIdText = fields("id").ToString
            Dim contactName As String = fields("shortname").ToString
            ' When the short name is empty, the long title becomes the display name and the value
            ' used for the name lookups below.
            If String.IsNullOrEmpty(contactName) Then
                contactName = fields("stitle").ToString
            End If

            ' An empty id means the browser describes a contact that isn't stored yet. A non-empty
            ' id means an existing contact was chosen, and it is only shown in the link.
            If String.IsNullOrEmpty(contactIdText) Then
                'новый контрагент
                If Not Me.IsNew Then
                    ' For a claim that is already stored, a new contact whose name equals the one
                    ' already in the link counts as no change: the lookups are skipped and only
                    ' the creditor info is refreshed.
                    If Me.linkCreditor.txtText.Text = contactName Then
                        GoTo EXIT_METHOD
                    End If
                End If
                'Проверяем его на предмет существования с таким ИНН
                Dim foundContacts = ContactBO.GetContactByInn(fields("inn").ToString)
                If foundContacts.Contact.Count > 0 Then
                    contactAdded = MergeExistingContact(foundContacts, fields)
                    isSelected = True
                Else
                    foundContacts = ContactBO.ExistsByOgrn(fields("ogrn").ToString, Guid.Empty)
                    If foundContacts.Contact.Count > 0 Then
                        contactAdded = MergeExistingContact(foundContacts, fields)
                        isSelected = True
                    Else
                        foundContacts = ContactBO.ExistsByName(contactName, Guid.Empty)
                        If foundContacts.Contact.Count > 0 Then
                            contactAdded = MergeExistingContact(foundContacts, fields)
                            isSelected = True
                        Else
                            foundContacts = ContactBO.ExistsByShortName(contactName, Guid.Empty)
                            If foundContacts.Contact.Count > 0 Then
                                contactAdded = MergeExistingContact(foundContacts, fields)
                                isSelected = True
                            Else
                                ' No stored contact matched by any key, so the method goes
                                ' straight to building a new, unsaved contact.
                                GoTo CREATE_NEW_CONTACT
                            End If
                        End If
                    End If
                End If
                ' When the user declined the match (contactAdded False), control falls through to
                ' CREATE_NEW_CONTACT. This builds the duplicate that the dialog's second button
                ' offers.
                If isSelected Then
                    If contactAdded Then
                        ' The contact is read again from the database so the JSON returned below
                        ' includes any INN, OGRN or short name that MergeExistingContact has just
                        ' saved.
                        ContactId = GetContactIdForClaim()
                        Dim contact = ContactBO.GetById(ContactId, Nothing).Contact(0)
                        If contact.IsshortnameNull OrElse String.IsNullOrEmpty(contact.shortname) Then
                            linkCreditor.SetValue(StringUtils.FullName(contact.firstname, contact.middlename, contact.lastname), contact.contact_id)
                        Else
                            linkCreditor.SetValue(contact.shortname, contact.contact_id)
                        End If
                        ' This is the only path that returns a non-empty string: the stored
                        ' contact, mapped to the creditor shape the browser expects.
                        Return New System.Web.Script.Serialization.JavaScriptSerializer().Serialize(CreditorContactMapper.BuildCreditor(contact))
                    End If
                End If

CREATE_NEW_CONTACT:
                ' The unsaved contact stays in _contactData and the link gets Guid.Empty as its
                ' id. Unlike the EXIT_METHOD path, _contactData is not cleared and the creditor
                ' info is not refreshed here.
                _contactData = CreditorContactMapper.BuildContactFull(fields)
                linkCreditor.SetValue(contactName, Guid.Empty)
                UpdateButtonsByClaimValidity()
                Return ""
            Else
                'указан существующий
                linkCreditor.SetValue(contactName, contactIdText)
            End If
' This label is reached for an existing id or an unchanged name. Any pending new-contact data is
' dropped after the refresh.
EXIT_METHOD:
            RefreshCreditorInfo()
            _contactData = Nothing
            Return ""
        End Function

        ''' <summary>
        ''' Asks whether to use the first row of existingContacts instead of creating a duplicate,
        ''' and returns True only on Yes. On Yes the claim is linked to that contact and only its
        ''' empty fields are filled: from contactData (INN, OGRN, short name, each after its own
        ''' prompt), or otherwise from sourceContact (passport or director, addresses, phone, bank
        ''' details, without prompts). The contact is saved and logged only when something changed.
        ''' Every call in this file passes contactData and no sourceContact.
        ''' </summary>
        Private Function MergeExistingContact(existingContacts As ContactDS, contactData As Dictionary(Of String, Object), Optional sourceContact As ContactDS.ContactRow = Nothing) As Boolean
            Dim message As New System.Text.StringBuilder
            Dim existingContact = existingContacts.Contact(0)
            Dim contactName As String
            ' The display name is the short name when present, otherwise the full name built from
            ' first, middle and last name. SetContactId uses the same rule.
            If existingContact.IsshortnameNull OrElse String.IsNullOrEmpty(existingContact.shortname) Then
                contactName = StringUtils.FullName(existingContact.firstname, existingContact.middlename, existingContact.lastname)
            Else
                contactName = existingContact.shortname
            End If
            message.AppendFormat("Контрагент {0}", contactName)
            ' INN and OGRN are added to the message only when present, so a contact without them
            ' is named by its title alone.
            If Not existingContact.IsinnNull AndAlso Not String.IsNullOrEmpty(existingContact.inn) Then
                message.AppendFormat(" ИНН {0}", existingContact.inn)
            End If
            If Not existingContact.IsogrnNull AndAlso Not String.IsNullOrEmpty(existingContact.ogrn) Then
                message.AppendFormat(" ОГРН {0}", existingContact.ogrn)
            End If
            message.Append(" уже есть в вашем списке контрагентов.").Append(vbNewLine).Append(vbNewLine)

            message.Append("Для предотвращения дублирования записей рекомендуем использовать существующую запись о контрагенте.").Append(vbNewLine).Append(vbNewLine)

            message.Append("Использовать существующую запись о контрагенте?")
            Dim duplicateDialog As New FormCustomDialog("Найден дубликат контрагента",
                                                        message.ToString(), "Да", "Нет, создать дубликат",
                                                        SystemIcons.Question, 500, 0, False, True)
            duplicateDialog.ShowDialog(Me)
            ' Any result other than Yes, including closing the dialog, returns False and leaves
            ' both the claim and the contact untouched.
            If duplicateDialog.CustomDialogResult = FormCustomDialog.CustomDialogResults.Yes Then
                linkCreditor.SetValue(contactName, existingContact.contact_id)
                ' The claim row points to the stored contact right away, before any field prompts.
                ' It stays linked even if the user declines every prompt.
                _registryData.CreditorClaim(0)._contact_id = existingContact.contact_id

                Dim hasChanges = False
                ' The prompts from the browser data run only when at least one of INN, OGRN or
                ' short name is empty on the stored contact. When all three are filled, the ElseIf
                ' below is tried instead, even though contactData was given.
                If Not IsNothing(contactData) AndAlso
                    (existingContact.IsinnNull OrElse String.IsNullOrEmpty(existingContact.inn) _
                    OrElse existingContact.IsogrnNull OrElse String.IsNullOrEmpty(existingContact.ogrn) _
                    OrElse existingContact.IsshortnameNull OrElse String.IsNullOrEmpty(existingContact.shortname)) Then

                    ' The JSON is mapped to a contact only to read its inn, ogrn and stitle. Each
                    ' field is offered separately and can only fill an empty stored value, never
                    ' replace one.
                    Dim mappedContact = CreditorContactMapper.BuildContactFull(contactData)
                    If Not String.IsNullOrEmpty(mappedContact.inn) Then
                        If existingContact.IsinnNull OrElse String.IsNullOrEmpty(existingContact.inn) Then
                            If Alert.YesNo(Me, String.Format("Установить для контрагента ИНН '{0}', загруженный из Пробили?", mappedContact.inn)) Then
                                existingContact.inn = mappedContact.inn
                                hasChanges = True
                            End If
                        End If
                    End If
                    If Not String.IsNullOrEmpty(mappedContact.ogrn) Then
                        If existingContact.IsogrnNull OrElse String.IsNullOrEmpty(existingContact.ogrn) Then
                            If Alert.YesNo(Me, String.Format("Установить для контрагента ОГРН '{0}', загруженный из Пробили?", mappedContact.ogrn)) Then
                                existingContact.ogrn = mappedContact.ogrn
                                hasChanges = True
                            End If
                        End If
                    End If
                    ' The browser's long title (stitle) goes into the stored short name when that
                    ' is empty.
                    If Not String.IsNullOrEmpty(mappedContact.stitle) AndAlso (existingContact.IsshortnameNull OrElse String.IsNullOrEmpty(existingContact.shortname)) Then
                        If Alert.YesNo(Me, String.Format("Установить для контрагента сокращённое наименование '{0}', загруженное из Пробили?", mappedContact.stitle)) Then
                            existingContact.shortname = mappedContact.stitle
                            hasChanges = True
                        End If
                    End If
                ElseIf Not IsNothing(sourceContact) Then
                    ' Persons get passport data and every other contact type gets the director.
                    ' Passport data is copied only when the source has some and the stored contact
                    ' has none, and null source fields leave the stored ones as they are.
                    If sourceContact.type_id = DBCommon.GetGuid(DBCommon.ContactType.Person) Then 'обновляем паспортные данные
                        If HasPassport(sourceContact) AndAlso Not HasPassport(existingContact) Then
                            If Not sourceContact.Ispassport_idNull Then
                                existingContact.passport_id = sourceContact.passport_id
                            End If
                            If Not sourceContact.Ispassport_seriesNull Then
                                existingContact.passport_series = sourceContact.passport_series
                            End If
                            If Not sourceContact.Ispassport_numberNull Then
                                existingContact.passport_number = sourceContact.passport_number
                            End If
                            If Not sourceContact.Ispassport_givenNull Then
                                existingContact.passport_given = sourceContact.passport_given
                            End If
                            hasChanges = True
                        End If
                    ElseIf Not sourceContact.IsdirectorNull AndAlso Not String.IsNullOrEmpty(sourceContact.director) Then
                        If existingContact.IsdirectorNull OrElse String.IsNullOrEmpty(existingContact.director) Then
                            existingContact.director = sourceContact.director
                            hasChanges = True
                        End If
                    End If

                    ' Address fields are copied as a group and only when the stored contact has
                    ' none of the four, so a partly filled stored address is never mixed with the
                    ' source address.
                    If HasAddress(sourceContact) AndAlso Not HasAddress(existingContact) Then
                        If Not sourceContact.Ispost_indexNull Then
                            existingContact.post_index = sourceContact.post_index
                        End If
                        If Not sourceContact.Isregion1Null Then
                            existingContact.region1 = sourceContact.region1
                        End If
                        If Not sourceContact.IscityNull Then
                            existingContact.city = sourceContact.city
                        End If
                        If Not sourceContact.Isa_addressNull Then
                            existingContact.a_address = sourceContact.a_address
                        End If
                        hasChanges = True
                    End If

                    If HasSecondAddress(sourceContact) AndAlso Not HasSecondAddress(existingContact) Then
                        If Not sourceContact.Ispost_index2Null Then
                            existingContact.post_index2 = sourceContact.post_index2
                        End If
                        If Not sourceContact.Isregion2Null Then
                            existingContact.region2 = sourceContact.region2
                        End If
                        If Not sourceContact.Iscity2Null Then
                            existingContact.city2 = sourceContact.city2
                        End If
                        If Not sourceContact.Isa_address2Null Then
                            existingContact.a_address2 = sourceContact.a_address2
                        End If
                        hasChanges = True
                    End If

                    If Not sourceContact.IsphoneNull AndAlso Not String.IsNullOrEmpty(sourceContact.phone) Then
                        If existingContact.IsphoneNull OrElse String.IsNullOrEmpty(existingContact.phone) Then
                            existingContact.phone = sourceContact.phone
                            hasChanges = True
                        End If
                    End If

                    ' Bank details follow the source's bank_is_structured flag: either the six
                    ' structured fields or the single free-text requisites are copied, and the
                    ' stored flag is set to match.
                    If HasBankDetails(sourceContact) AndAlso Not HasBankDetails(existingContact) Then
                        If sourceContact.bank_is_structured Then
                            existingContact.bank_is_structured = True
                            If Not sourceContact.Isbank_nameNull Then
                                existingContact.bank_name = sourceContact.bank_name
                            End If
                            If Not sourceContact.Isbank_branch_nameNull Then
                                existingContact.bank_branch_name = sourceContact.bank_branch_name
                            End If
                            If Not sourceContact.Isbank_bikNull Then
                                existingContact.bank_bik = sourceContact.bank_bik
                            End If
                            If Not sourceContact.Isbank_korrschetNull Then
                                existingContact.bank_korrschet = sourceContact.bank_korrschet
                            End If
                            If Not sourceContact.Isbank_licschetNull Then
                                existingContact.bank_licschet = sourceContact.bank_licschet
                            End If
                            If Not sourceContact.Isbank_schetNull Then
                                existingContact.bank_schet = sourceContact.bank_schet
                            End If
                            hasChanges = True
                        Else
                            existingContact.bank_is_structured = False
                            existingContact.bank_requisites = sourceContact.bank_requisites
                            hasChanges = True
                        End If
                    End If
                End If

                ' The whole dataset and the changed row go to ContactBO.Update, and the change is
                ' then logged against this procedure.
                If hasChanges Then
                    ContactBO.Update(existingContacts, existingContact, Guid.Empty, Nothing)
                    ContactLogger.LogContact(existingContacts, String.Empty, ManprocId)
                End If

                ' True means "use the existing record", whether or not any field was updated.
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Returns True when any one of post index, region, city or street address is non-empty.
        ''' The nested Ifs reach False only when all four are null or empty.
        ''' </summary>
        Private Function HasAddress(contact As ContactDS.ContactRow) As Boolean
            If contact.Ispost_indexNull OrElse String.IsNullOrEmpty(contact.post_index) Then
                If contact.Isregion1Null OrElse String.IsNullOrEmpty(contact.region1) Then
                    If contact.IscityNull OrElse String.IsNullOrEmpty(contact.city) Then
                        If contact.Isa_addressNull OrElse String.IsNullOrEmpty(contact.a_address) Then
                            Return False
                        End If
                    End If
                End If
            End If
            Return True
        End Function

        ''' <summary>
        ''' The same rule as HasAddress, applied to the second address fields.
        ''' </summary>
        Private Function HasSecondAddress(contact As ContactDS.ContactRow) As Boolean
            If contact.Ispost_index2Null OrElse String.IsNullOrEmpty(contact.post_index2) Then
                If contact.Isregion2Null OrElse String.IsNullOrEmpty(contact.region2) Then
                    If contact.Iscity2Null OrElse String.IsNullOrEmpty(contact.city2) Then
                        If contact.Isa_address2Null OrElse String.IsNullOrEmpty(contact.a_address2) Then
                            Return False
                        End If
                    End If
                End If
            End If
            Return True
        End Function

        ''' <summary>
        ''' Unstructured details count when the requisites text is non-empty. AndAlso binds tighter
        ''' than OrElse, so bank_is_structured is tested only together with bank_name, and any other
        ''' non-empty structured field counts whatever the flag. For example, a contact with the
        ''' flag False, empty requisites and a filled BIK returns True.
        ''' </summary>
        Private Function HasBankDetails(contact As ContactDS.ContactRow) As Boolean
            If Not contact.bank_is_structured AndAlso Not contact.Isbank_requisitesNull AndAlso Not String.IsNullOrEmpty(contact.bank_requisites) Then
                Return True
            ElseIf contact.bank_is_structured AndAlso Not contact.Isbank_nameNull AndAlso Not String.IsNullOrEmpty(contact.bank_name) OrElse
            Not contact.Isbank_branch_nameNull AndAlso Not String.IsNullOrEmpty(contact.bank_branch_name) OrElse
            Not contact.Isbank_bikNull AndAlso Not String.IsNullOrEmpty(contact.bank_bik) OrElse
            Not contact.Isbank_korrschetNull AndAlso Not String.IsNullOrEmpty(contact.bank_korrschet) OrElse
            Not contact.Isbank_licschetNull AndAlso Not String.IsNullOrEmpty(contact.bank_licschet) OrElse
            Not contact.Isbank_schetNull AndAlso Not String.IsNullOrEmpty(contact.bank_schet) Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' A non-null passport_id counts on its own, even when it has no other passport fields.
        ''' Series, number and issuer count only when non-empty.
        ''' </summary>
        Private Function HasPassport(contact As ContactDS.ContactRow) As Boolean
            If Not contact.Ispassport_idNull OrElse
            Not contact.Ispassport_seriesNull AndAlso Not String.IsNullOrEmpty(contact.passport_series) OrElse
            Not contact.Ispassport_numberNull AndAlso Not String.IsNullOrEmpty(contact.passport_number) OrElse
            Not contact.Ispassport_givenNull AndAlso Not String.IsNullOrEmpty(contact.passport_given) Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' For the browser, a claim is new only when it isn't stored and the form wasn't opened
        ''' with a creditor id (_isEditing).
        ''' </summary>
        Public Function IsNewClaim() As Boolean Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Creditor.IExternalCreditor.IsNewClaim
            Return Me.IsNew AndAlso Not _isEditing
        End Function

        ''' <summary>
        ''' With no claim row loaded the form is never read-only. In enterprise mode it is read-only
        ''' when the current user lacks the Create operation; unlike the handlers below, this check
        ''' passes no _projectGroup. Outside enterprise mode it always returns False.
        ''' </summary>
        Public Function IsReadOnly() As Boolean Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Creditor.IExternalCreditor.IsReadOnly
            If _registryData.CreditorClaim.Count = 0 Then
                Return False
            End If
            If GALRIRIX.GARTARO.Common.Common.g_IsEnterprise Then
                Return Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, GARTARO.Common.CS.AppCommands.CommonEmployer.Create)
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Called from the browser after a creditor is chosen, so the user continues on the general
        ''' tab at the ruble amount.
        ''' </summary>
        Public Sub SelectNextTab() Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Creditor.IExternalCreditor.SelectNextTab
            tabMain.SelectedTab = tbpGeneral
            txtClaimSumRub.Select()
        End Sub

        ''' <summary>
        ''' An exception during the permission check is logged and aborts the action, the same as a
        ''' denial. The action then runs only when OK is enabled (the claim is valid) and the
        ''' procedure id is set. The contact id is read from the claim row after OpenNewContact, the
        ''' form is closed, and the main controller receives the "Refresh" command.
        ''' </summary>
        Private Sub ConfirmSelection(sender As Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles EfrsbMsgLink.LinkClicked
            Try
                If GALRIRIX.GARTARO.Common.Common.g_IsEnterprise Then
                    If Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
                        Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
                        Exit Sub
                    End If
                End If
            Catch ex As Exception
                _instanceLogger.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                Exit Sub
            End Try
            If btnOK.Enabled AndAlso ManprocId <> Guid.Empty Then
                OpenNewContact(sender, e)
                _isForced = True
                ContactId = _registryData.CreditorClaim(0)._contact_id
                Me.Close()
                GARTAROBaseController.Instance.DoCommand("Refresh")
            End If
        End Sub

        Private Sub EditCreditorLink(sender As Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkEditContact.LinkClicked
            Try
                If GALRIRIX.GARTARO.Common.Common.g_IsEnterprise Then
                    If Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Update) Then
                        Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
                        Exit Sub
                    End If
                End If
            Catch ex As Exception
                _instanceLogger.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                Exit Sub
            End Try
            Dim contID As New Guid
            ' The creditor id comes from linkCreditor.Tag when set, otherwise from the claim row.
            ' A Tag that isn't a Guid string makes New Guid throw.
            If linkCreditor.Tag Is Nothing Then
                If Not _registryData.CreditorClaim(0).Is_contact_idNull Then
                    contID = _registryData.CreditorClaim(0)._contact_id
                End If
            Else
                contID = New Guid(linkCreditor.Tag.ToString)
            End If

            If contID <> Guid.Empty AndAlso contID <> Guid.Empty Then
                Dim dlg As New CreditorContactDialog(contID)
                Dim res = dlg.ShowDialog()
                ' The link text is reloaded from the database only when the contact dialog returns
                ' OK and the payer isn't taken from the claim, so edits to the contact's name show
                ' up at once.
                If (res = Windows.Forms.DialogResult.OK) AndAlso (Not _isPayerFromClaim) Then
                    ContactId = contID
                    UcCreditor1.SetCurrentContact()
                    Dim contact = ContactBO.GetById(ContactId, Nothing).Contact(0)
                    If contact.IsshortnameNull OrElse String.IsNullOrEmpty(contact.shortname) Then
                        linkCreditor.txtText.Text = contact.ContactFullName
                    Else
                        linkCreditor.txtText.Text = contact.shortname
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' A permission denial sets this button's DialogResult to Cancel before leaving. Then the
        ''' procedure's license state is checked: read-only shows a message and stops, a warning is
        ''' shown but the action goes on.
        ''' </summary>
        Private Sub ShowClaimDialog(sender As Object, e As EventArgs) Handles btnAddCurrentCreditorClaim.Click
            Dim m_res As ValidationState
            Try
                If GALRIRIX.GARTARO.Common.Common.g_IsEnterprise Then
                    If Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
                        Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
                        btnAddCurrentCreditorClaim.DialogResult = Windows.Forms.DialogResult.Cancel
                        Exit Sub
                    End If
                End If
            Catch ex As Exception
                _instanceLogger.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                Exit Sub
            End Try
            m_res = LicenseChecker.GetProcedureState(Me.ManprocId)
            If m_res = ValidationState.ReadOnlyState Then
                ReadOnlyMessageForm.ShowOwned(Me)
                Exit Sub
            End If
            If m_res = ValidationState.WarningState Then
                Alert.Warning(Me, GALRIRIX.GARTARO.Common.Settings.Instance.ProcedureWarningOnlyMessage)
            End If
            ' The claim is saved before the form hides. The queue choice then receives the current
            ' creditor, claim id, include flag, dates and the reason and document texts built
            ' below.
            SaveClaim(False)
            Me.Hide()
            Dim frm As New SelectQueueForm(Me.ManprocId, Me._isAmountValid, Me.GetContactIdForClaim(), Me.ClaimId, Me.cbInclude.Checked, Me.mtbDateIn.Text, Me.BuildReasonText(), Me.mtbClaimDate.Text, Me.BuildDocumentText(), Me.mtbReceiptDate.Text, True)
            _claimContext.GARTAROState.MainForm.Activate()
            ' The queue form is modal over the main window. Afterwards this form closes with OK
            ' whatever the queue form returned.
            frm.ShowDialog(_claimContext.GARTAROState.MainForm)
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End Sub

        Private Sub OnMainTabChanged(sender As Object, e As EventArgs) Handles tabMain.SelectedIndexChanged
            If Not _isPayerFromClaim Then
                ' Opening the general tab turns the browser content into _creditor and
                ' revalidates, unless the payer is taken from the claim. Focus goes to the
                ' creditor link when no creditor name is shown.
                If tabMain.SelectedTab Is tbpGeneral Then
                    Me.ParseCreditorContent()
                    ValidateClaimForm()
                    If String.IsNullOrEmpty(Me.linkCreditor.txtText.Text) Then
                        Me.linkCreditor.lnkOpen.Focus()
                    End If
                End If
            End If
            If tabMain.SelectedTab Is tbpComment Then
                txtComment.Select()
            End If
            If tabMain.SelectedTab Is tbpPawn Then
                ' _isCollateralSelected makes the statistic for the pawn tab go out only once per
                ' form instance.
                If Not _isCollateralSelected Then
                    _isCollateralSelected = True
                    DirectCast(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(Interop.Datamart.DMStatisticSections.phRealEstatePawn)
                End If
            End If
        End Sub

        ''' <summary>
        ''' The browser content is JSON. A "Тип" value of "natural" selects the individual creditor
        ''' model and any other value the legal-entity model. A missing key, an empty view name or
        ''' the input prompt text clears _creditor, so an untouched field never counts as a
        ''' creditor.
        ''' </summary>
        Private Sub ParseCreditorContent()
            Dim content As String = Me.UcCreditor1.Content
            Dim creditorFields As Dictionary(Of String, Object)
            creditorFields = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(content)
            If creditorFields.ContainsKey("Тип") Then
                If creditorFields("Тип").ToString = "natural" Then
                    _creditor = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Models.КредиторФЛ)(content)
                Else
                    _creditor = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Models.КредиторЮЛ)(content)
                End If
                If String.IsNullOrEmpty(_creditor.ViewName) OrElse _creditor.ViewName = "Введите наименование, ИНН или ОГРН" Then
                    _creditor = Nothing
                    Return
                End If
                ' A creditor without a stored id is linked with Guid.Empty.
                Me.linkCreditor.SetValue(_creditor.ViewName, If(_creditor.ContactId.HasValue, _creditor.ContactId, Guid.Empty))
            Else
                _creditor = Nothing
            End If
        End Sub

        Private Sub OnReasonChanged(sender As Object, e As EventArgs) Handles cbReason.SelectedIndexChanged
            ' Only changes the user makes (the combo has focus) run this, not values set by code.
            ' A non-empty reason ticks "include".
            If DirectCast(sender, ComboBox).Focused Then
                If Not String.IsNullOrEmpty(cbReason.Text) Then cbInclude.Checked = True
                ' With no valid reason date, _hasChanges is False while today's date is written.
                ' OnDateIncludeReasonChanged then copies nothing, and _isExcluded and _isIncluded
                ' record whether the entry date and claim date were already valid. _hasChanges is
                ' turned on again afterwards.
                If Not Validation.ValidationContext.DateIsValid(mtbDateIncludeReason, False) Then
                    _hasChanges = False
                    _isExcluded = Validation.ValidationContext.DateIsValid(mtbDateIn, False)
                    _isIncluded = Validation.ValidationContext.DateIsValid(mtbClaimDate, False)
                    mtbDateIncludeReason.Text = Now.ToShortDateString
                    _hasChanges = True
                End If
                ' An invalid claim date becomes today's date, and the snapshot is taken after
                ' that, so _isIncluded ends up True. _hasChanges is left False on this path.
                If Not Validation.ValidationContext.DateIsValid(mtbClaimDate, False) Then
                    _hasChanges = False
                    mtbClaimDate.Text = Now.ToShortDateString
                    _isExcluded = Validation.ValidationContext.DateIsValid(mtbDateIn, False)
                    _isIncluded = Validation.ValidationContext.DateIsValid(mtbClaimDate, False)
                End If
                ' The first two reasons call AbbreviateCourtName with the stored contact details.
                If cbReason.SelectedIndex = 0 OrElse cbReason.SelectedIndex = 1 Then AbbreviateCourtName(_contactDetails)
            End If
        End Sub

        ''' <summary>
        ''' Fix truncates toward zero and the fraction, rounded to two places, times 100 gives the
        ''' kopecks. For example, 1234.5 gives "1234" and "50"; a single kopeck digit gets a leading
        ''' zero.
        ''' </summary>
        Private Sub SplitAmount(value As Double, ByRef rubles As String, ByRef kopecks As String)
            rubles = Fix(value).ToString
            kopecks = (Math.Round(value - Fix(value), 2) * 100).ToString
            If kopecks.Length = 1 Then kopecks = "0" + kopecks
        End Sub

        ''' <summary>
        ''' Joins the parts as "rubles,kopecks" and converts them with CDec, which follows the
        ''' current culture. A one-digit kopeck value is padded at the front ("5" gives 12,05 for
        ''' rubles "12"), unlike PadKopecks, which pads at the back. Rubles that aren't digits only
        ''' after trimming, such as "1 234", give 0.
        ''' </summary>
        Private Function ParseAmount(rubles As String, kopecks As String) As Decimal
            rubles = rubles.Trim()
            kopecks = kopecks.Trim()
            If kopecks.Length = 1 Then kopecks = "0" + kopecks
            Dim digitsOnly As New System.Text.RegularExpressions.Regex("^\d+$")
            If digitsOnly.IsMatch(rubles) Then
                Return CDec(rubles + "," + kopecks)
            End If
            Return 0
        End Function

        ''' <summary>
        ''' Form validity enables OK, plus the add-another and penalties buttons unless form
        ''' settings hide them. For a claim not yet stored it also controls whether EfrsbMsgLink is
        ''' visible.
        ''' </summary>
        Private Sub UpdateButtonsByClaimValidity()
            Dim isValid = ValidateClaimForm()
            btnOK.Enabled = isValid
            If Not FormSettings.FormSettingFlags.HasFlag(FormHideFlags.HideMultiplyAddButton) Then
                Me.btnAddCurrentCreditorClaim.Enabled = isValid
            End If
            If Not FormSettings.FormSettingFlags.HasFlag(FormHideFlags.HidePenaltiesButton) Then
                Me.btnPenaltiesForm.Enabled = isValid
            End If
            If Me.IsNew AndAlso Not FormSettings.FormSettingFlags.HasFlag(FormHideFlags.HideEfrsbMsgLink) Then
                Me.EfrsbMsgLink.Visible = isValid
            End If
        End Sub

        ''' <summary>
        ''' Runs the same permission check as the other create actions, then saves and hides this
        ''' form. It opens a new claim for the same procedure and queue with part 4, the current
        ''' creditor and the current texts, and closes with OK when that form closes.
        ''' </summary>
        Private Sub OpenNewClaimForm(sender As Object, e As EventArgs) Handles btnPenaltiesForm.Click
            Try
                If GALRIRIX.GARTARO.Common.Common.g_IsEnterprise Then
                    If Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
                        Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
                        Exit Sub
                    End If
                End If
            Catch ex As Exception
                _instanceLogger.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                Exit Sub
            End Try
            SaveClaim(False)
            Me.Hide()
            Dim frm As New CreditorClaimForm2(Me.ManprocId, Me.Queue, 4, Me.GetContactIdForClaim(), Me.BuildDocumentText(), Me.cbInclude.Checked, Me.BuildReasonText(), Me.mtbDateIn.Text, Me.mtbClaimDate.Text, mtbReceiptDate.Text)
            frm.ShowDialog(_claimContext.GARTAROState.MainForm)
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End Sub

#Region " Includes "

        ''' <summary>
        ''' When _contactName is set, "АС " in the trimmed reason is replaced by it, and " от " plus
        ''' the reason date is added only when that date is valid. IIf evaluates both branches,
        ''' which does no harm here because neither has side effects.
        ''' </summary>
        Private Function BuildReasonText() As String
            Return IIf(Not String.IsNullOrEmpty(_contactName), Me.cbReason.Text.Trim.Replace("АС ", _contactName), Me.cbReason.Text).ToString + IIf(Validation.ValidationContext.DateIsValid(mtbDateIncludeReason, False), " от " + mtbDateIncludeReason.Text, String.Empty).ToString
        End Function

        ''' <summary>
        ''' Builds "&lt;type&gt; №&lt;number&gt; от &lt;date&gt;" from the document fields, leaving
        ''' out the number part when it is empty and the date part when the date is invalid. For
        ''' example, a type with no number and a valid date gives "&lt;type&gt; от &lt;date&gt;".
        ''' </summary>
        Private Function BuildDocumentText() As String
            Dim documentText As String = Me.cmbClaimDocumentType.Text
            StringUtils.ClearControlCharInString(documentText)
            Return documentText + IIf(Not String.IsNullOrEmpty(Me.txtClaimDocumentNumber.Text), " №" + Me.txtClaimDocumentNumber.Text, String.Empty).ToString + IIf(Validation.ValidationContext.DateIsValid(mtbClaimDocumentDate, False), " от " + Me.mtbClaimDocumentDate.Text, String.Empty).ToString
        End Function

        Private Sub OnDateIncludeReasonChanged(sender As Object, e As EventArgs) Handles mtbDateIncludeReason.TextChanged
            If _hasChanges Then
                ' AndAlso binds tighter than OrElse. A new claim copies the reason date into the
                ' claim date unless that date was set on its own (_isIncluded); a stored claim
                ' copies it only while its claim date is invalid.
                If Me.IsNew AndAlso Not _isIncluded OrElse Not Me.IsNew AndAlso Not Validation.ValidationContext.DateIsValid(mtbClaimDate, False) Then
                    mtbClaimDate.Text = Me.mtbDateIncludeReason.Text
                End If
                ' In archived mode the entry date follows the reason date until the user changes
                ' it on its own (_isExcluded).
                If _isArchived AndAlso Not _isExcluded Then
                    mtbDateIn.Text = Me.mtbDateIncludeReason.Text
                End If
            End If
            Me.UpdateButtonsByClaimValidity()
        End Sub

        Private Sub OnClaimDateChanged(sender As Object, e As EventArgs) Handles mtbClaimDate.TextChanged
            ' Once the claim date differs from the reason date it is marked independent, and later
            ' reason-date edits stop overwriting it. A copy from the reason date is equal to it,
            ' so the copy itself never sets the flag.
            If _isArchived AndAlso mtbClaimDate.Text <> mtbDateIncludeReason.Text Then _isIncluded = True
            Me.UpdateButtonsByClaimValidity()
        End Sub

        Private Sub OnDateInChanged(sender As Object, e As EventArgs) Handles mtbDateIn.TextChanged
            ' The same rule as the claim date, applied to the entry date and _isExcluded.
            If _isArchived AndAlso mtbDateIn.Text <> Me.mtbDateIncludeReason.Text Then _isExcluded = True
            Me.UpdateButtonsByClaimValidity()
        End Sub

#End Region

        Private Sub OnSumChanged(sender As Object, e As EventArgs) Handles txtClaimSumRub.LostFocus
            Me.FormatClaimSum()
        End Sub

        ''' <summary>
        ''' Two characters are kept as they are. One character is padded on the right, as typed
        ''' after a decimal point ("5" gives "50"). Anything else, including empty or longer input,
        ''' gives "00".
        ''' </summary>
        Private Function PadKopecks(kopecks As String) As String
            If kopecks.ToString.Length = 2 Then
                Return kopecks.ToString
            ElseIf kopecks.ToString.Length = 1 Then
                Return kopecks.ToString() + "0"
            Else
                Return "00"
            End If
        End Function

        Private Sub OnKeyDownCopyShortcut(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles txtClaimSumRub.KeyDown
            ' _isRestartNeeded records whether the previous key was Ctrl+A, so only Ctrl+A
            ' followed by Ctrl+C copies the whole amount.
            If _isRestartNeeded AndAlso e.KeyCode = Keys.C AndAlso e.Modifiers = Keys.Control Then
                ' The clipboard needs an STA thread, so the copy runs on its own STA thread. It is
                ' a foreground thread, so the process doesn't end before the copy completes.
                Dim clipboardThread = New System.Threading.Thread(AddressOf CopyAmountToClipboard)
                clipboardThread.SetApartmentState(Threading.ApartmentState.STA)
                clipboardThread.IsBackground = False
                clipboardThread.Start()
            End If
            _isRestartNeeded = e.KeyCode = Keys.A AndAlso e.Modifiers = Keys.Control
        End Sub

        Private Sub CopyAmountToClipboard()
            ' The copied text is the ruble value from GetValue, the current culture's currency
            ' decimal separator, then the padded kopecks. For example, ruble value "1234" and
            ' kopecks "5" give "1234,50" under a culture with a comma.
            Windows.Forms.Clipboard.SetText(txtClaimSumRub.GetValue + Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator + PadKopecks(txtClaimSumKop.Text))
        End Sub

#Region " Claim Sum Split "

        Private Sub FormatClaimSum()
            ' This runs only while _isSavePending is set.
            If _isSavePending Then
                ' The pattern matches the leading ruble part with optional space-separated groups
                ' and an optional separator, and what remains is taken as kopecks. For "1 234,5"
                ' the match is "1 234,", so "5" remains and the kopeck field gets "50". Without a
                ' fraction nothing remains and the kopeck field stays as it is.
                Dim rublesPattern As New System.Text.RegularExpressions.Regex("^(\d{1,2}\s)?(\d{1,3}\s){0,3}\d{1,3}[\.\,]?")
                Dim kopecks As String = rublesPattern.Replace(txtClaimSumRub.Text, String.Empty)
                If kopecks.Length > 0 Then
                    txtClaimSumKop.Text = PadKopecks(kopecks)
                End If
                ' This removes the separator and up to two following digits, so "1 234,5" is left
                ' as "1 234".
                Dim kopecksPattern = New System.Text.RegularExpressions.Regex("[\.\,]\d{1,2}")
                txtClaimSumRub.Text = kopecksPattern.Replace(txtClaimSumRub.Text, String.Empty)
            End If
        End Sub

#End Region

    End Class

End Namespace
