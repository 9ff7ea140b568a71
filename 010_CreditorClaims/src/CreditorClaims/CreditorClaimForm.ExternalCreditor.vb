' Backs an embedded browser-based creditor editor (UcCreditor1) through IExternalCreditor, and
' also handles the claim's history grid, the claim reason list, co-owners and contact links. Data
' flows in both directions as JSON: LoadCreditor sends the selected contact to the editor,
' SetContactId takes the counterparty the user picked there, and LoadCreditorFromContent reads the
' editor's content back when the general tab opens. SetContactId searches for an existing
' duplicate by INN, then OGRN, then full name, then short name. ResolveDuplicateContact asks the
' user whether to reuse the match and may fill the match's empty fields before saving it. The
' methods share _selectedContactId, _claimDataSet row 0, _contactDetails and
' _creditorCode/_creditorName, so the claim dataset must be loaded before any of them runs.
Imports System.Text.RegularExpressions
Imports System.Web.Script.Serialization
Imports GARTARO.Common.CS
Imports GARTARO.Domain
Imports GARTARO.UserPermission
Imports log4net
Imports Newtonsoft.Json
Imports GALRIRIX.GARTARO.Analytics.Serialization
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Common.CS
Imports GALRIRIX.GARTARO.CreditorRegistry.Models
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Domain.Address
Imports GALRIRIX.GARTARO.Interop
Imports GALRIRIX.GARTARO.SharpUtils
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.WebForms.AddressForm
Imports GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Creditor

Namespace CreditorClaims
Partial Public Class CreditorClaimForm
    Inherits Form
    Implements IExternalCreditor

#Region "Переменные"

#End Region

#Region "Handlers"

    ''' <summary>
    ''' Refreshes button enablement after a click on the history grid; any error is only logged, so
    ''' a failed refresh never escapes the event handler into the UI.
    ''' </summary>
    Private Sub RunGuardedMouseAction(sender As Object, e As MouseEventArgs) Handles ctlHistoryGrid.MouseUp
        Try
            UpdateButtonStates()
        Catch ex As Exception
            _log.Error("Error", ex)
        End Try
    End Sub

#Region "CreditorForm"

    Private Sub OnHistoryGridChanged(sender As Object, e As EventArgs) Handles ctlHistoryGrid.DoubleClick
        ' The sender check routes only events raised by the history grid itself to the record
        ' command.
        If sender Is ctlHistoryGrid Then
            ExecuteCommand("ChangeRecord")
        End If
    End Sub

    ''' <summary>
    ''' Insert adds, Enter edits and Delete removes a history record; every other key is ignored.
    ''' </summary>
    Private Sub OnHistoryGridKeyDown(sender As Object, e As KeyEventArgs) Handles ctlHistoryGrid.KeyDown
        Select Case e.KeyCode
            Case Keys.Insert
                If sender Is ctlHistoryGrid Then
                    ExecuteCommand("AddRecord")
                End If
            Case Keys.Enter
                If sender Is ctlHistoryGrid Then
                    ExecuteCommand("ChangeRecord")
                End If
            Case Keys.Delete
                If sender Is ctlHistoryGrid Then
                    ExecuteCommand("DelRecord")
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Maps the grid row index through the bound DataView to the typed history row. Rows whose
    ''' hist_id differs from root_id are drawn in gray, and a row with hist_id equal to root_id
    ''' keeps the default colour. This handler is not attached by a Handles clause, so it must be
    ''' wired up elsewhere.
    ''' </summary>
    Private Sub OnHistoryCellFormat(sender As Object, e As CellFormatEventArgs)
        Dim historyRow = CType(CType(e.Source.List, DataView)(e.Row).Row, CreditorRegistryDS.CreditorClaimHistoryRow)

        If historyRow.hist_id <> historyRow.root_id Then
            e.ForeBrush = Brushes.Gray
        End If
    End Sub

#End Region
#End Region

#Region "ОбъявлениеДолга"

    ''' <summary>
    ''' The date picker's inserted text is copied into the reason date field as is; the handled flag
    ''' is left unchanged.
    ''' </summary>
    Private Sub SetDateIncludeReason(dat As String, ByRef handled As Boolean) Handles dateIncludeReason.InsertDate
        txtDateIncludeReason.Text = dat
    End Sub

#End Region

#Region "Функции"

    ''' <summary>
    ''' Fills the reason combo. It reads the first procedure row for _manProcId and the first
    ''' contact row of its debtor, so both lookups must return at least one row or indexing throws.
    ''' </summary>
    Private Sub FillReasonItems()
        Dim procedure As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(_manProcId)
        Dim debtorContacts As ContactDS = ContactBO.GetById(procedure.ManagerProcedure(0).contact_id, Nothing)
        Dim reasonEmpty As Boolean = String.IsNullOrEmpty(_claimDataSet.CreditorClaim(0).reason)

        Dim decisionDate As Date
        If procedure.ManagerProcedure(0).Isassigned_manager_dateNull OrElse StringUtil.FormatDate(procedure.ManagerProcedure(0).assigned_manager_date) = "01.01.1900" Then
            decisionDate = Date.Now
        Else
            decisionDate = procedure.ManagerProcedure(0).assigned_manager_date
        End If

        ' Puts the debtor's last name into the genitive case; an empty result makes the code fall
        ' back to the contact's full name.
        Dim id As String = StringUtils.GetTextToPadezh(debtorContacts.Contact(0).lastname, Padezh.Genitive)

        If id = String.Empty Then 'если фамилию не удалось склонить, то возьмем ФИО контакта
            id = debtorContacts.Contact(0).ContactFullName

        End If
        ' Kept in _creditorCode so that selecting a court reason later can run NormalizeCourtName
        ' on the same text again.
        _creditorCode = id

        ' Besides returning the shortened text, this call stores the matched court phrase in
        ' _creditorName.
        Dim courtName As String = NormalizeCourtName(id)
        cbReason.Items.Add("Определение " & courtName & " по делу № " & procedure.ManagerProcedure(0).verdict_id)
        ' The second court item is added only for claim kind 0 with an empty reason. With it, the
        ' two manager items sit at indexes 2 and 3; without it, they sit at indexes 1 and 2.
        If _claimKind = 0 Then
            If reasonEmpty Then
                cbReason.Items.Add("Решение " & courtName & " по делу № " & procedure.ManagerProcedure(0).verdict_id)
            End If

        End If
        cbReason.Items.Add("Представление арбитражного управляющего")
        cbReason.Items.Add("Решение арбитражного управляющего")
    End Sub

    ''' <summary>
    ''' The pattern matches a word starting with "арбитражн" followed by Cyrillic letters,
    ''' whitespace, "суд" with at most one more letter, and a trailing whitespace, ignoring case.
    ''' For example, "Арбитражного суда города" becomes "АС города".
    ''' </summary>
    Private Function NormalizeCourtName(text As String) As String
        Dim reqexp As String = "арбитражн[А-ЯЁа-яё]+\s+суд[А-ЯЁа-яё]?\s"
        ' Only the first match is stored. Match.Value is an empty string when nothing matches, so
        ' _creditorName becomes empty rather than Nothing, while Replace below shortens every
        ' match.
        _creditorName = Regex.Match(text, reqexp, RegexOptions.IgnoreCase).Value.ToString
        Return Regex.Replace(text, reqexp, "АС ", RegexOptions.IgnoreCase)
    End Function

    ''' <summary>
    ''' The picker shows the short name when there is one and the full name otherwise; in both cases
    ''' the contact id is the picker's value.
    ''' </summary>
    Private Sub SetPickerContact(picker As UCObjectPicker, c As ContactDS.ContactRow)
        If c.IsshortnameNull OrElse String.IsNullOrEmpty(c.shortname) Then

            picker.SetValue(c.ContactFullName, c.contact_id)
        Else
            picker.SetValue(c.shortname, c.contact_id)
        End If
    End Sub

    ''' <summary>
    ''' Produces the JSON the editor loads. A new claim with no selected contact gets an empty
    ''' natural-person creditor. An existing claim with no selected contact first takes the contact
    ''' id from the claim's registry row. Any exception, such as an empty contact table when
    ''' Contact(0) is indexed, makes the result Nothing, so callers must handle a null string.
    ''' </summary>
    Public Function LoadCreditor() As String Implements IExternalCreditor.LoadCreditor
        Dim result As String
        Try
            If IsNew Then
                If _selectedContactId = Guid.Empty Then
                    result = JsonConvert.SerializeObject(New КредиторФЛ())
                Else
                    result = JsonConvert.SerializeObject(CreditorContactMapper.BuildCreditor(ContactBO.GetById(_selectedContactId, Nothing).Contact(0)))
                End If
            Else
                If _selectedContactId = Guid.Empty Then
                    Dim registry As New CreditorRegistryDS
                    CreditorRegistryBO.GetById(_claimDataSet.CreditorClaim(0).registry_id, registry, Nothing)
                    If registry.CreditorRegistry.Count > 0 Then
                        _selectedContactId = registry.CreditorRegistry(0).contact_id
                    End If
                End If

                result = JsonConvert.SerializeObject(CreditorContactMapper.BuildCreditor(ContactBO.GetById(_selectedContactId, Nothing).Contact(0)))

            End If
        Catch ex As Exception
            result = Nothing
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Binds a helper object to the editor's browser control and the callback supplied by the page
    ''' script.
    ''' </summary>
    Public Sub InitAjaxHelper(callback As Object) Implements IExternalCreditor.ajax
        Dim helper = New CreditorAjaxHelper(UcCreditor1.Browser, callback)
    End Sub

    ''' <summary>
    ''' Passing Nothing as the bank searches banks in general, while FindBranch restricts the same
    ''' search to the given bank.
    ''' </summary>
    Public Function FindBank(query As String) As String Implements IExternalCreditor.FindBank
        Return CreditorContactMapper.SearchBanksJson(query, Nothing)
    End Function

    Public Function FindBranch(query As String, bank As String) As String Implements IExternalCreditor.FindBranch
        Return CreditorContactMapper.SearchBanksJson(query, bank)
    End Function

    ''' <summary>
    ''' FindContact and FindPerson call the same search and differ only in the flag: True restricts
    ''' it to persons.
    ''' </summary>
    Public Function FindContact(query As String) As String Implements IExternalCreditor.FindContact
        Return CreditorContactMapper.SearchContactsJson(query, False)
    End Function

    Public Function FindPerson(query As String) As String Implements IExternalCreditor.FindPerson
        Return CreditorContactMapper.SearchContactsJson(query, True)
    End Function

    ''' <summary>
    ''' Expects editor JSON with the keys id, shortname, stitle, inn and ogrn; the dictionary
    ''' indexer throws if any of them is absent. The method returns creditor JSON when an existing
    ''' duplicate is reused and an empty string in every other case.
    ''' </summary>
    Public Function SetContactId(json As String) As String Implements IExternalCreditor.SetContactId
        Dim data As Dictionary(Of String, Object) = CType((New JavaScriptSerializer).DeserializeObject(json), Dictionary(Of String, Object))
        Dim id As String = data("id").ToString
        Dim name As String = data("shortname").ToString
        ' When the short name is empty, stitle is used as the display name.
        If String.IsNullOrEmpty(name) Then
            name = data("stitle").ToString
        End If
        Dim useFound As Boolean = True
        Dim duplicateFound = False
        Dim result As String
        ' An empty id means the pick is not an existing contact. Duplicates are searched only for
        ' a new claim or when the picked name differs from the text already in the link.
        If String.IsNullOrEmpty(id) Then 'контрагент отсутствует в списке
            If IsNew OrElse linkCreditor.txtText.Text <> name Then
                Dim inn As String = data("inn").ToString
                ' The checks run in a fixed order (INN, OGRN, full name, short name), and the
                ' first lookup that returns rows stops the chain. Only the first row of that
                ' lookup is offered to the user.
                Dim byInn As ContactDS = ContactBO.GetContactByInn(inn)
                If byInn.Contact.Count > 0 Then
                    ' The INN is passed so the dialog says the match was by INN; the name-based
                    ' calls pass empty keys and get the name wording instead.
                    useFound = ResolveDuplicateContact(byInn, data, inn, "", Nothing)
                    duplicateFound = True
                Else
                    Dim ogrn As String = data("ogrn").ToString
                    Dim byOgrn As ContactDS = ContactBO.ExistsByOgrn(ogrn, Guid.Empty)
                    If byOgrn.Contact.Count > 0 Then
                        useFound = ResolveDuplicateContact(byOgrn, data, "", ogrn, Nothing)
                        duplicateFound = True
                    Else
                        Dim byName As ContactDS = ContactBO.ExistsByName(name, Guid.Empty)
                        If byName.Contact.Count > 0 Then
                            useFound = ResolveDuplicateContact(byName, data, "", "", Nothing)
                            duplicateFound = True
                        Else
                            Dim byShortName As ContactDS = ContactBO.ExistsByShortName(name, Guid.Empty)
                            If byShortName.Contact.Count > 0 Then
                                useFound = ResolveDuplicateContact(byShortName, data, "", "", Nothing)
                                duplicateFound = True
                            End If
                        End If
                    End If
                End If
            End If
        Else 'контрагент найден
            ' An existing contact is linked directly by name and id, and the flow then takes the
            ' no-duplicate branch below.
            linkCreditor.SetValue(name, id)
        End If

        ' There are three outcomes. If a duplicate is accepted, the found contact becomes the
        ' selected creditor and its JSON goes back to the editor. If a duplicate is rejected, the
        ' picked data is kept in _contactDetails, the link gets an empty id and the OK button is
        ' revalidated. If there is no duplicate, the creditor number is refreshed and
        ' _contactDetails is cleared.
        If duplicateFound Then
            If useFound = True Then
                'Выбран контрагент из списка
                _selectedContactId = GetCreditorId()
                ' By this point ResolveDuplicateContact has already set the link and the claim
                ' row's contact id to the found contact.
                Dim contact As ContactDS.ContactRow = ContactBO.GetById(_selectedContactId, Nothing).Contact(0)
                If contact.IsshortnameNull OrElse String.IsNullOrEmpty(contact.shortname) Then
                    linkCreditor.SetValue(StringUtils.FullName(contact.firstname, contact.middlename, contact.lastname), contact.contact_id)
                Else
                    linkCreditor.SetValue(contact.shortname, contact.contact_id)
                End If
                ' The serialized creditor lets the editor replace the user's pick with the stored
                ' contact.
                result = New JavaScriptSerializer().Serialize(CreditorContactMapper.BuildCreditor(contact))
            Else
                _contactDetails = CreditorContactMapper.BuildContactFull(data)
                linkCreditor.SetValue(name, Guid.Empty)
                btnOK.Enabled = ValidateClaimForm()
                result = ""
            End If
        Else
            RefreshCreditorNumber()
            _contactDetails = Nothing
            result = ""
        End If

        Return result
    End Function

    ''' <summary>
    ''' Builds a prompt naming the found contact and why it matched, shows it and returns True only
    ''' when the first button ("Да") is chosen. After acceptance it can fill the found contact's
    ''' empty fields and save it. It always uses the first row of contacts.
    ''' </summary>
    Private Function ResolveDuplicateContact(contacts As ContactDS, data As Dictionary(Of String, Object), Optional inn As String = "", Optional ByVal ogrn As String = "", Optional ByVal debtor As ContactDS.ContactRow = Nothing) As Boolean
        Dim message As New Text.StringBuilder
        Dim foundByInn As Boolean = False
        Dim foundByOgrn As Boolean = False
        Dim contact As ContactDS.ContactRow = contacts.Contact(0)
        Dim contactName As String = String.Empty
        If contact.IsshortnameNull OrElse String.IsNullOrEmpty(contact.shortname) Then
            contactName = StringUtils.FullName(contact.firstname,
                                            contact.middlename, contact.lastname)
        Else
            contactName = contact.shortname
        End If
        ' The match reason follows the arguments: INN if given, else OGRN, else the name.
        If Not String.IsNullOrEmpty(inn) Then
            message.AppendFormat("Контрагент '{0}' с ИНН '{1}' уже есть в вашем списке контрагентов", contactName, inn)
            foundByInn = True
        ElseIf Not String.IsNullOrEmpty(ogrn) Then
            message.AppendFormat("Контрагент '{0}' с ОГРН '{1}' уже есть в вашем списке контрагентов", contactName, ogrn)
            foundByOgrn = True
        Else
            message.AppendFormat("Контрагент с наименованием '{0}' уже есть в вашем списке контрагентов", contactName)
        End If

        ' Lists the found contact's other identifiers that were not the match key. Matched by INN
        ' with an OGRN present, it yields "(ОГРН: x)"; matched by name with both present, it
        ' yields "(ИНН: x, ОГРН: y)".
        Dim details As String = String.Empty
        If Not foundByInn Then
            If Not contact.IsinnNull AndAlso Not String.IsNullOrEmpty(contact.inn) Then
                details = "(ИНН: " & contact.inn
            End If
        End If
        If Not foundByOgrn Then
            If Not contact.IsogrnNull AndAlso Not String.IsNullOrEmpty(contact.ogrn) Then
                ' The opening parenthesis goes in front of the first identifier, and a comma
                ' separator goes in front of the second.
                If String.IsNullOrEmpty(details) Then
                    details = details & "("
                Else
                    details = details & ", "
                End If
                details = details & "ОГРН: " & contact.ogrn
            End If
        End If
        If Not String.IsNullOrEmpty(details) Then
            details = details & ")"
        End If
        message.Append(details)
        message.Append(". Для предотвращения дублирования записей рекомендуем использовать найденного контрагента.").Append(ControlChars.NewLine)
        message.Append("Использовать найденного контрагента?")
        Dim dialog = New GALRIRIX.GARTARO.Common.FormCustomDialog("Найден дубликат контрагента", message.ToString, "Да",
                                                    "Нет, создать дубликат", SystemIcons.Question, 500, 0, False, True)
        dialog.ShowDialog(Me)
        ' Result 0 is the first button, so from here on the user chose to reuse the found contact.
        ' The link and the claim row are both pointed at it.
        If dialog.CustomDialogResult = 0 Then
            linkCreditor.SetValue(contactName, contact.contact_id)
            _claimDataSet.CreditorClaim(0)._contact_id = contact.contact_id
            Dim flag As Boolean = False

            ' Enrichment from the picked data runs only when the found contact lacks an INN, an
            ' OGRN or a short name. Each missing value is offered separately for confirmation.
            If Not IsNothing(data) AndAlso
               (contact.IsinnNull OrElse String.IsNullOrEmpty(contact.inn) OrElse
                contact.IsogrnNull OrElse String.IsNullOrEmpty(contact.ogrn) OrElse
                contact.IsshortnameNull OrElse String.IsNullOrEmpty(contact.shortname)) Then

                Dim loaded As ContactFull = CreditorContactMapper.BuildContactFull(data)
                ' A loaded value is offered only when it is non-empty and the stored field is
                ' empty, so existing values are never overwritten here.
                If Not String.IsNullOrEmpty(loaded.inn) Then
                    If contact.IsinnNull OrElse String.IsNullOrEmpty(contact.inn) Then
                        If Alert.YesNo(Me, $"Установить для контрагента ИНН '{loaded.inn}', загруженный из Пробили?") Then
                            contact.inn = loaded.inn
                            flag = True
                        End If
                    End If
                End If
                If Not String.IsNullOrEmpty(loaded.ogrn) Then
                    If contact.IsogrnNull OrElse String.IsNullOrEmpty(contact.ogrn) Then
                        If Alert.YesNo(Me, $"Установить для контрагента ОГРН '{loaded.ogrn}'," & " загруженный из Пробили?") Then
                            contact.ogrn = loaded.ogrn
                            flag = True
                        End If
                    End If
                End If

                If Not String.IsNullOrEmpty(loaded.stitle) Then
                    If contact.IsshortnameNull OrElse String.IsNullOrEmpty(contact.shortname) Then

                        If Alert.YesNo(Me, $"Установить для контрагента сокращённое наименование '{loaded.stitle}'," &
                                                     " загруженное из Пробили?") Then
                            contact.shortname = loaded.stitle
                            flag = True
                        End If
                    End If
                End If
            ElseIf Not debtor Is Nothing Then
                ' For a person, passport data is copied; for any other contact type, only the
                ' director.
                If debtor.type_id = DBCommon.GetGuid(DBCommon.ContactType.Person) Then
                    ' Passport fields are copied as a group, and only when the contact has none of
                    ' them. This avoids mixing parts of two documents; each non-null debtor field
                    ' is copied.
                    If HasPassportData(debtor) AndAlso Not HasPassportData(contact) Then
                        If Not debtor.Ispassport_idNull Then
                            contact.passport_id = debtor.passport_id
                        End If
                        If Not debtor.Ispassport_seriesNull Then
                            contact.passport_series = debtor.passport_series
                        End If
                        If Not debtor.Ispassport_numberNull Then
                            contact.passport_number = debtor.passport_number
                        End If
                        If Not debtor.Ispassport_givenNull Then
                            contact.passport_given = debtor.passport_given
                        End If
                        flag = True
                    End If
                Else
                    If Not debtor.IsdirectorNull AndAlso Not String.IsNullOrEmpty(debtor.director) Then
                        If contact.IsdirectorNull OrElse String.IsNullOrEmpty(contact.director) Then
                            contact.director = debtor.director
                            flag = True
                        End If
                    End If
                End If

                ' Each address is treated as a unit in the same way: it is copied only when the
                ' contact's whole address group is empty.
                If HasFirstAddress(debtor) AndAlso Not HasFirstAddress(contact) Then
                    If Not debtor.Ispost_indexNull Then
                        contact.post_index = debtor.post_index
                    End If
                    If Not debtor.Isregion1Null Then
                        contact.region1 = debtor.region1
                    End If
                    If Not debtor.IscityNull Then
                        contact.city = debtor.city
                    End If
                    If Not debtor.Isa_addressNull Then
                        contact.a_address = debtor.a_address
                    End If
                    flag = True
                End If

                If HasSecondAddress(debtor) AndAlso Not HasSecondAddress(contact) Then
                    If Not debtor.Ispost_index2Null Then
                        contact.post_index2 = debtor.post_index2
                    End If
                    If Not debtor.Isregion2Null Then
                        contact.region2 = debtor.region2
                    End If
                    If Not debtor.Iscity2Null Then
                        contact.city2 = debtor.city2
                    End If
                    If Not debtor.Isa_address2Null Then
                        contact.a_address2 = debtor.a_address2
                    End If
                    flag = True
                End If

                ' The phone is copied only into an empty phone field.
                If Not debtor.IsphoneNull AndAlso Not String.IsNullOrEmpty(debtor.phone) Then
                    If contact.IsphoneNull OrElse String.IsNullOrEmpty(contact.phone) Then
                        contact.phone = debtor.phone
                        flag = True
                    End If
                End If

                ' Bank data is copied only when the contact has no bank details at all. The
                ' debtor's structured flag decides whether the separate fields or the free-text
                ' requisites are copied, and the contact's flag is set to match.
                If HasBankRequisites(debtor) AndAlso
                    Not HasBankRequisites(contact) Then
                    If debtor.bank_is_structured Then
                        contact.bank_is_structured = True
                        If Not debtor.Isbank_nameNull Then
                            contact.bank_name = debtor.bank_name
                        End If
                        If Not debtor.Isbank_branch_nameNull Then
                            contact.bank_branch_name = debtor.bank_branch_name
                        End If
                        If Not debtor.Isbank_bikNull Then
                            contact.bank_bik = debtor.bank_bik
                        End If
                        If Not debtor.Isbank_korrschetNull Then
                            contact.bank_korrschet = debtor.bank_korrschet
                        End If
                        If Not debtor.Isbank_licschetNull Then
                            contact.bank_licschet = debtor.bank_licschet
                        End If
                        If Not debtor.Isbank_schetNull Then
                            contact.bank_schet = debtor.bank_schet
                        End If

                        flag = True
                    Else
                        contact.bank_is_structured = False
                        contact.bank_requisites = debtor.bank_requisites
                        flag = True
                    End If
                End If

            End If

            ' The contact is saved and logged against the procedure only when at least one field
            ' actually changed.
            If flag Then
                ContactBO.Update(contacts, contact, Guid.Empty, Nothing)
                ContactLogger.LogContact(contacts, "", _manProcId)
            End If

            ' Acceptance returns True even when nothing was saved; any other dialog result returns
            ' False.
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' The nested checks amount to an OR: any non-empty field among post index, region, city and
    ''' address of the second address makes the result True.
    ''' </summary>
    Private Function HasSecondAddress(c As ContactDS.ContactRow) As Boolean
        If c.Ispost_index2Null OrElse String.IsNullOrEmpty(c.post_index2) Then
            If c.Isregion2Null OrElse String.IsNullOrEmpty(c.region2) Then
                If c.Iscity2Null OrElse String.IsNullOrEmpty(c.city2) Then
                    If c.Isa_address2Null OrElse String.IsNullOrEmpty(c.a_address2) Then
                        Return False
                    Else
                        Return True
                    End If
                Else
                    Return True
                End If
            Else
                Return True
            End If
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Same test for the first address. Note that it uses the fields city and a_address, which have
    ''' no "1" suffix.
    ''' </summary>
    Private Function HasFirstAddress(c As ContactDS.ContactRow) As Boolean
        If c.Ispost_indexNull OrElse String.IsNullOrEmpty(c.post_index) Then
            If c.Isregion1Null OrElse String.IsNullOrEmpty(c.region1) Then
                If c.IscityNull OrElse String.IsNullOrEmpty(c.city) Then
                    If c.Isa_addressNull OrElse String.IsNullOrEmpty(c.a_address) Then
                        Return False
                    Else
                        Return True
                    End If
                Else
                    Return True
                End If
            Else
                Return True
            End If
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Free-text requisites count only when the contact is unstructured, and the bank name only
    ''' when it is structured. Branch, BIK and account fields count whatever the flag, so an
    ''' unstructured contact with only a BIK yields True.
    ''' </summary>
    Private Function HasBankRequisites(c As ContactDS.ContactRow) As Boolean
        If Not c.bank_is_structured AndAlso Not c.Isbank_requisitesNull AndAlso Not String.IsNullOrEmpty(c.bank_requisites) Then Return True
        If c.bank_is_structured AndAlso Not c.Isbank_nameNull AndAlso Not String.IsNullOrEmpty(c.bank_name) Then Return True
        If Not c.Isbank_branch_nameNull AndAlso Not String.IsNullOrEmpty(c.bank_branch_name) Then Return True
        If Not c.Isbank_bikNull AndAlso Not String.IsNullOrEmpty(c.bank_bik) Then Return True
        If Not c.Isbank_korrschetNull AndAlso Not String.IsNullOrEmpty(c.bank_korrschet) Then Return True
        If Not c.Isbank_licschetNull AndAlso Not String.IsNullOrEmpty(c.bank_licschet) Then Return True
        If Not c.Isbank_schetNull AndAlso Not String.IsNullOrEmpty(c.bank_schet) Then Return True
        Return False
    End Function

    ''' <summary>
    ''' A non-null passport_id alone is enough. The string fields must also be non-empty to count.
    ''' </summary>
    Private Function HasPassportData(c As ContactDS.ContactRow) As Boolean
        If c.Ispassport_idNull Then
            If c.Ispassport_seriesNull OrElse String.IsNullOrEmpty(c.passport_series) Then
                If c.Ispassport_numberNull OrElse String.IsNullOrEmpty(c.passport_number) Then
                    If c.Ispassport_givenNull OrElse String.IsNullOrEmpty(c.passport_given) Then
                        Return False
                    Else
                        Return True
                    End If
                Else
                    Return True
                End If
            Else
                Return True
            End If
        Else
            Return True
        End If
    End Function

    Public Function IsNewClaim() As Boolean Implements IExternalCreditor.IsNewClaim
        Return Me.IsNew
    End Function

    ''' <summary>
    ''' In the enterprise edition the editor is read-only when the current user lacks Create
    ''' permission for _projectGroup. In every other case the result is False. An exception during
    ''' the check is logged and makes the editor read-only.
    ''' </summary>
    Public Function IsReadOnly() As Boolean Implements IExternalCreditor.IsReadOnly
        Try
            If GALRIRIX.GARTARO.Common.Common.g_IsEnterprise Then
                If Not PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Create) Then
                    Return True
                End If
            Else
                If _claimDataSet.CreditorClaim.Count = 0 Then
                    Return False
                End If
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Return True
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Selecting the general tab raises SelectedIndexChanged when the tab actually changes, and
    ''' that reloads the creditor from the editor content.
    ''' </summary>
    Public Sub SelectNextTab() Implements IExternalCreditor.SelectNextTab
        tabMain.SelectedTab = tbpGeneral
    End Sub


    ''' <summary>
    ''' Requires Create permission in the enterprise edition; a denied or failed check stops the
    ''' action. It then needs a procedure id, and reads the manager, procedure and debtor ids from
    ''' the procedure's first row to post the demand message for this claim's contact.
    ''' </summary>
    Private Sub OnSendDemandClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles EfrsbMsgLink.LinkClicked
        Try
            If GALRIRIX.GARTARO.Common.Common.g_IsEnterprise Then
                If Not PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Create) Then
                    Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                    Return
                End If
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Return
        End Try


        If _manProcId = Guid.Empty Then Return

        Dim currentManagerProcedure = ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0)

        Efir.PostDemandMessage(currentManagerProcedure.manager_id, currentManagerProcedure.procedure_id,
                currentManagerProcedure.deptor_id, _claimId, _claimDataSet.CreditorClaim(0)._contact_id, Me, Nothing)
    End Sub

    ''' <summary>
    ''' Editing the linked contact requires Update permission in the enterprise edition. The contact
    ''' id comes from the link's Tag when it is set, otherwise from the claim row, and an empty id
    ''' ends the action.
    ''' </summary>
    Private Sub OnSelectContactClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkEditContact.LinkClicked
        Try
            If GALRIRIX.GARTARO.Common.Common.g_IsEnterprise Then
                If Not PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Update) Then
                    Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                    Return
                End If
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Return
        End Try

        Dim contactId = Guid.Empty

        If linkCreditor.Tag Is Nothing Then
            If Not _claimDataSet.CreditorClaim(0).Is_contact_idNull Then
                contactId = _claimDataSet.CreditorClaim(0)._contact_id
            End If
        Else
            contactId = New Guid(linkCreditor.Tag.ToString())

        End If
        If contactId = Guid.Empty Then Return

        If contactId = Nothing Then Return

        Dim contactDialog = New CreditorContactDialog(contactId)
        ' Only a confirmed dialog reloads the creditor, restarts the editor and refreshes the link
        ' text from the stored short or full name.
        If contactDialog.ShowDialog() = DialogResult.OK Then
            _selectedContactId = contactId

            LoadCreditor()
            UcCreditor1.Restart()

            Dim contact As ContactDS.ContactRow = ContactBO.GetById(_selectedContactId, Nothing).Contact(0)

            If contact.IsshortnameNull OrElse String.IsNullOrEmpty(contact.shortname) Then
                linkCreditor.txtText.Text = contact.ContactFullName
            Else
                linkCreditor.txtText.Text = contact.shortname
            End If
        End If
    End Sub


    ''' <summary>
    ''' The creditor entered in the editor is read back and the form is revalidated each time the
    ''' general tab becomes active.
    ''' </summary>
    Private Sub OnTabMainSelected(sender As Object, e As EventArgs) Handles tabMain.SelectedIndexChanged
        If tabMain.SelectedTab Is tbpGeneral Then
            LoadCreditorFromContent()
            ValidateClaimForm()
        End If

    End Sub

    ''' <summary>
    ''' Parses the editor content twice: first as a dictionary to read "Тип", then as the matching
    ''' creditor class. A value of "natural" selects the natural-person type, and any other value
    ''' selects the legal-entity type. Content without that key clears _creditor.
    ''' </summary>
    Private Sub LoadCreditorFromContent()
        Dim content As String = UcCreditor1.Content
        Dim values As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(content)
        If values.ContainsKey("Тип") Then

            If values.Item("Тип").ToString = "natural" Then
                _creditor = JsonConvert.DeserializeObject(Of КредиторФЛ)(content)
            Else
                _creditor = JsonConvert.DeserializeObject(Of КредиторЮЛ)(content)
            End If
            ' A creditor without a contact id is linked with an empty Guid.
            linkCreditor.SetValue(_creditor.ViewName, If(_creditor.ContactId.HasValue, _creditor.ContactId, Guid.Empty))
        Else
            _creditor = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Changing the reason resets the date to today's short date when the field does not pass
    ''' validation.
    ''' </summary>
    Private Sub OnDateIncludeReasonValidated(sender As Object, e As EventArgs) Handles cbReason.SelectedIndexChanged
        'обновление даты при выборе основания

        If Not Validation.ValidationContext.DateIsValid(txtDateIncludeReason, False) Then
            txtDateIncludeReason.Text = Date.Now.ToShortDateString()
        End If
        ' For indexes 0 and 1, the call is made only for its side effect of refreshing
        ' _creditorName from _creditorCode; the shortened text is discarded.
        If cbReason.SelectedIndex = 0 OrElse cbReason.SelectedIndex = 1 Then
            NormalizeCourtName(_creditorCode)
        End If
    End Sub

    ''' <summary>
    ''' Delete is enabled only when the list has items, one is selected and the claim is not
    ''' archived.
    ''' </summary>
    Private Sub OnCoOwnerSelectionChanged(sender As Object, e As EventArgs) Handles lstCoOwners.SelectedIndexChanged
        Dim isArchive As Boolean = _claimDataSet.CreditorClaim(0).is_archive
        btnDelCoOwner.Enabled = lstCoOwners.Items.Count > 0 AndAlso
                                    lstCoOwners.SelectedIndex > -1 AndAlso
                                    Not isArchive
    End Sub

#End Region

#Region "IExternalCreditor"

    ''' <summary>
    ''' Always returns Nothing, so the editor gets no person search results from this method.
    ''' </summary>
    Public Function SearchPersonProbili(query As String) As String Implements IExternalCreditor.SearchPersonProbili
        Return Nothing
    End Function

    ''' <summary>
    ''' These four methods hand the editor the JSON search settings it uses for its contact and bank
    ''' lookups.
    ''' </summary>
    Public Function GetProbiliEgripOptions() As String Implements IExternalCreditor.GetProbiliEgripOptions
        Return CreditorContactMapper.GetEgripSearchSettingsJson()
    End Function

    Public Function GetProbiliCounterpartyOptions() As String Implements IExternalCreditor.GetProbiliCounterpartyOptions
        Return CreditorContactMapper.GetSearchSettingsJson()
    End Function

    Public Function GetRbnkBankOptions() As String Implements IExternalCreditor.GetRbnkBankOptions
        Return CreditorContactMapper.GetBankSearchSettingsJson()
    End Function

    Public Function GetRbnkBranchOptions() As String Implements IExternalCreditor.GetRbnkBranchOptions
        Return CreditorContactMapper.GetFilialSearchSettingsJson()
    End Function

    ''' <summary>
    ''' Shows the address dialog with the country section visible and validation turned off; the
    ''' title depends on postal. OK returns the edited address as JSON, and any other result returns
    ''' Nothing to signal cancellation.
    ''' </summary>
    Private Function ShowAddressForm(ByVal address As Address, Optional postal As Boolean = False) As String
        Dim options As New AddressOptions() With {.ShowCountrySection = True, .ValidateAddress = False}
        Dim form As New FormAddress(address, options)


        If postal Then
            form.Text = "Адрес для почтовых уведомлений"

        Else
            form.Text = "Адрес местонахождения"

        End If

        If form.ShowDialog(Me) = DialogResult.OK Then
            Return JsonConvert.SerializeObject(form.Address)


        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' The non-postal dialog is the one for the location address.
    ''' </summary>
    Public Function OpenFactAddressForm(json As String) As String Implements IExternalCreditor.OpenFactAddressForm
        Dim address As Address = JsonConvert.DeserializeObject(Of Address)(json)
        Return ShowAddressForm(address, False)
    End Function

    Public Function OpenPostAddressForm(json As String) As String Implements IExternalCreditor.OpenPostAddressForm
        Dim address As Address = JsonConvert.DeserializeObject(Of Address)(json)
        Return ShowAddressForm(address, True)
    End Function

    ''' <summary>
    ''' The incoming JSON is expected to hold a single string value. CStr turns it into text, which
    ''' is parsed into an address and serialized back to JSON for the editor.
    ''' </summary>
    Public Function ParseProbiliAddress(json As String) As String Implements IExternalCreditor.ParseProbiliAddress
        Return JsonConvert.SerializeObject(CreditorContactMapper.ParseAddress(CStr(JsonConvert.DeserializeObject(json))))


    End Function

#End Region

End Class
End Namespace
