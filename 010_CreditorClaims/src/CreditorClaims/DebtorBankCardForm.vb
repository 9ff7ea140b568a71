' Backs a bank card dialog whose page runs in an embedded browser: the page script calls this
' form's public methods to load reference data and the card, and to save changes. Reads return
' JSON strings. The save takes the page's JSON, either inserts a new card row for the debtor or
' updates the existing one, then closes the dialog with OK. The debtor id, card id, create flag
' and edit right are fixed in the constructor and shared by every callback.
Imports log4net
Imports Newtonsoft.Json
Imports GALRIRIX.GARTARO.Analytics
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Domain.Search
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.WebForms.Helpers
Imports GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Debtors
Imports System.Web.Script.Serialization

Namespace CreditorClaims
''' <summary>
''' COM visibility is required because the form instance is handed to the browser as its scripting
''' object, so page script can call its public members.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)>
Public Class DebtorBankCardForm
    Implements IExternalDebtorCard

    Public Shared Log As ILog = LogManager.GetLogger(GetType(DebtorBankCardForm))

    ''' <summary>
    ''' Absolute address of the card page; it must be set before NavigateToIndex runs.
    ''' </summary>
    Private urlIndex As String
    Private debtorId As Guid
    Private bankCardId As Guid
    Private createMode As Boolean
    ''' <summary>
    ''' Edit right fixed at construction; it gates saving and is reported to the page through
    ''' GetAccessGranted.
    ''' </summary>
    Private ReadOnly accessGranted As Boolean
    ''' <summary>
    ''' Raw JSON from the last save call that passed the rights check.
    ''' </summary>
    Public SavedActions As String
    Public AccountUpdated As Boolean = False
    ''' <summary>
    ''' Cache behind BankCardNums; Nothing means the debtor's card numbers have not been read yet.
    ''' </summary>
    Private cardNums As String() = Nothing

    ''' <summary>
    ''' Debtor's existing card numbers with every non-digit removed, read once and then cached. For
    ''' example, "1234 5678-9012 3456" is stored as "1234567890123456", so duplicates are found
    ''' whatever separators were typed.
    ''' </summary>
    Public Property BankCardNums As String()
        Get
            If IsNothing(cardNums) Then
                cardNums = DebtorBankCardBO.GetCardNums(debtorId).Select(Function(m) New String(m.Where(Function(c) Char.IsDigit(c)).ToArray())).ToArray()
            End If

            Return cardNums
        End Get
        Set(ByVal value As String())
            cardNums = value
        End Set
    End Property

    Public Sub New(debtor As Guid, bankCard As Guid, _
                   isCreating As Boolean, canChange As Boolean)


        InitializeComponent()


        ' Hands this form to the page as its scripting object. The fields are then assigned before
        ' navigation starts, because NavigateToIndex reads urlIndex.
        webBrowserCard.ObjectForScripting = Me


        urlIndex = PathHelper.DebtorCardPropsIndexPath
        debtorId = debtor
        bankCardId = bankCard
        createMode = isCreating
        accessGranted = canChange


        NavigateToIndex()

    End Sub


    Private Sub FormPropertiesCard_Load(sender As Object, e As EventArgs) _
            Handles MyBase.Load
        ' Only create mode changes the title; otherwise the designer's title is kept.
        If createMode Then Text = "Добавление банковской карты должника"
    End Sub

    Public Sub NavigateToIndex()
        webBrowserCard.Navigate(New Uri(urlIndex, UriKind.Absolute))
    End Sub


    ''' <summary>
    ''' Returns as JSON the non-physical contacts whose type is the judicial commissioner
    ''' organization; any other contact type is left out.
    ''' </summary>
    Public Function LoadContacts() As String Implements IExternalDebtorCard.LoadContacts

        Dim contactsDS As ContactDS = ContactBO.GetNotPhysical(Nothing)
        Dim contacts As New List(Of Object)
        For Each c As ContactDS.ContactRow In contactsDS.Contact
            If c.type_id = DBCommon.GetGuid(DBCommon.ContactType.JudicialCommissionerOrganization) Then
                contacts.Add(CreditorContactMapper.BuildContactSearchResult(c, False))
            End If
        Next

        Dim json = JsonConvert.SerializeObject(contacts)

        Return json
    End Function

    Public Function LoadMeasures() As String Implements IExternalDebtorCard.LoadMeasures
        Dim contacts = JsonConvert.SerializeObject(DebtorBankCardBO.GetMeasures())

        LoadMeasures = contacts
    End Function

    ''' <summary>
    ''' Returns the stored card as JSON for the page, or an empty string when no card id was given,
    ''' as when creating a new card.
    ''' </summary>
    Public Function GetDebtorCardExternal() As String Implements IExternalDebtorCard.GetDebtorCardExternal

        If bankCardId = Guid.Empty Then

            GetDebtorCardExternal = String.Empty
        Else

            'Чтение данных из базы по макету
            Dim dsCard As DebtorBankCardDS.DebtorBankCardRow = DebtorBankCardBO.GetById(bankCardId).DebtorBankCard(0)

            'Частные случаи
            Dim transferDate As String
            ' Missing dates are sent as empty strings; present ones use the current culture's
            ' short date format.
            If Not dsCard.IsNull("transfer_date") Then
                transferDate = dsCard.transfer_date.ToShortDateString()
            Else
                transferDate = String.Empty
            End If

            Dim statusChangedDate As String
            If Not dsCard.Isstatus_changed_dateNull() Then
                statusChangedDate = dsCard.status_changed_date.ToShortDateString()
            Else
                statusChangedDate = String.Empty
            End If
            'Массируем значения в макет
            Dim Card As Object = New With {
                .bankName = dsCard.bank_name,
                .bankAddress = dsCard.bank_address,
                .bankAccount = dsCard.account_num,
                .cardNumber = dsCard.card_num,
                .cardValidDate = dsCard.card_exp_date,
                .cardStatus = dsCard.card_status,
                .isCardVirtual = dsCard.is_virtual,
                .cardGivenDate = transferDate,
                .statusChangedDate = statusChangedDate,
                .notes = dsCard.comments}
            'создаем объект сериализации
            Dim jss As New JavaScriptSerializer()

            'записываем сериализованный объект в строку
            Dim json As String = jss.Serialize(Card)

            GetDebtorCardExternal = json
        End If
    End Function

    ''' <summary>
    ''' Page callback for saving. Without the edit right it only warns and returns. A declined
    ''' duplicate also returns early. Both leave the form open with its dialog result unset.
    ''' </summary>
    Public Sub SaveDebtorCardExternal(actions As String) Implements IExternalDebtorCard.SaveDebtorCardExternal

        If Not accessGranted Then
            Alert.Warning(Me, "Недостаточно прав")
            Return
        End If

        SavedActions = actions

        'получаем ответ в json строке. Его необходимо десериализовать
        Dim js As JavaScriptSerializer = New JavaScriptSerializer()
        Dim card As Object
        ' The JSON object becomes a string-keyed dictionary, so card("name") reads a field by the
        ' page's property name through late binding.
        card = js.Deserialize(Of Object)(actions)

        If createMode Then 'Создание банковской карты.
            Dim bankCardTableRow As DebtorBankCardDS.DebtorBankCardRow
            ' Before inserting, the typed number is reduced to digits and compared with the
            ' digit-only numbers already stored. A match asks the user to confirm, and declining
            ' stops the save.
            If Not String.IsNullOrEmpty(card("cardNumber")) Then
                Dim cur_id As String = card("cardNumber").ToString()
                Dim id As String = New String(cur_id.ToArray().Where(Function(c) Char.IsDigit(c)).ToArray())
                If BankCardNums.Contains(id) Then
                    'Если карта уже добавлена.
                    If Not Alert.YesNo(Me, "Банковская карта " & card("cardNumber") & " уже добавлена. Вы уверены, что хотите повторно добавить данную карту?") Then
                        Return
                    End If
                End If

            End If
            Dim bankCardTable As DebtorBankCardDS = New DebtorBankCardDS
            bankCardTableRow = DebtorBankCardBO.NewDebtorBankCardRow(bankCardTable)
            'Вставляем данные в таблицу.
            FillData(bankCardTableRow, card)
            ' The debtor link is set after FillData because the page data carries no debtor id.
            bankCardTableRow.debtor_id = debtorId

            bankCardTable.DebtorBankCard.AddDebtorBankCardRow(bankCardTableRow)
            
            'Если выбрали создание виртуальной карты.
            If bankCardTableRow.is_virtual() Then
                Dim GoogleAnalytic As GoogleAnalytics = New GoogleAnalytics()
                Dim category As String = "Создание виртуальной карты."
                Dim action As String = "Click"
                Dim label As String = "Создание виртуальной карты."
                GoogleAnalytic.SendAction(category, action, label)
            End If
            
            DebtorBankCardBO.Create(bankCardTable)
        Else
            'Сохраняем данные карты.
            Dim dsCard As DebtorBankCardDS = DebtorBankCardBO.GetById(bankCardId)
            Dim dataRow As DebtorBankCardDS.DebtorBankCardRow = dsCard.DebtorBankCard.FirstOrDefault()
            ' In edit mode the card must still exist; otherwise the save fails with an exception
            ' instead of inserting a row.
            If dataRow Is Nothing Then Throw New Exception("Банковская карта не найдена!")

            FillData(dataRow, card)
            DebtorBankCardBO.Update(dsCard)
        End If

        ' OK tells the caller of ShowDialog that a card was created or updated.
        DialogResult = Windows.Forms.DialogResult.OK
        Close()
    End Sub

    Public Sub CloseDebtorCardExternal() Implements IExternalDebtorCard.CloseDebtorCardExternal
        Close()
    End Sub

    ''' <summary>
    ''' Wraps the error text from the page in an exception so the logger records it with the
    ''' message.
    ''' </summary>
    Public Sub LogError(message As String, ex As String) Implements IExternalDebtorCard.LogError
        Log.Error(message, New Exception(ex))
    End Sub

    Public Function GetAccessGranted() As Boolean Implements IExternalDebtorCard.GetAccessGranted
        GetAccessGranted = accessGranted
    End Function

    ''' <summary>
    ''' Copies page fields into the row. Bank name, bank address, card number and expiry date are
    ''' overwritten only when non-empty, so blanks keep stored values. Account number, status,
    ''' virtual flag and notes are always assigned.
    ''' </summary>
    Private Sub FillData(dataRow As DebtorBankCardDS.DebtorBankCardRow, card As Object)
        'Данные карты
        If Not card("bankName").Equals(String.Empty) Then
            dataRow.bank_name = card("bankName")
        End If

        If Not card("bankAddress").Equals(String.Empty) Then
            dataRow.bank_address = card("bankAddress")
        End If

        dataRow.account_num = card("bankAccount")

        If Not card("cardNumber").Equals(String.Empty) Then
            dataRow.card_num = card("cardNumber")
        End If

        If Not card("cardValidDate").Equals(String.Empty) Then
            dataRow.card_exp_date = card("cardValidDate")
        End If

        dataRow.card_status = card("cardStatus")
        dataRow.is_virtual = card("isCardVirtual")
        ' A transfer date is stored only when the card is marked as given and a date is entered;
        ' otherwise the column is set to null.
        If Not String.IsNullOrEmpty(card("cardGivenDate")) And card("isCardGiven") Then
            dataRow.transfer_date = Convert.ToDateTime(card("cardGivenDate"))
        Else
            dataRow.Settransfer_dateNull()
        End If

        dataRow.comments = card("notes")

        ' Дата произ.
        Dim tempDate As Date = Nothing
        ' An active card never keeps a status change date. Any other status stores the date only
        ' if it parses. For example, a blocked status with an empty date field leaves the column
        ' null.
        If dataRow.card_status = CardStatus.ACTIVE _
            OrElse Not DateTime.TryParse(card("statusChangedDate"), tempDate) Then

            dataRow.Setstatus_changed_dateNull()
        Else
            dataRow.status_changed_date = tempDate
        End If
    End Sub

    Private Sub CardCloseDate(card As Object)

        Dim accountNumber As String = card("bankAccount")
        Dim cardState As CardStatus = card("cardStatus")
        Dim bankDS = DebtorBankCardBO.GetByAccountNumber(accountNumber, debtorId)
        If bankDS.DebtorBankCard.Count <> 1 Then Return

        Dim accountDS = DeptorAccountBO.GetByAccount(accountNumber, debtorId)
        Dim deptorAccountRow As DeptorAccountDS.DeptorAccountRow = _
            accountDS.DeptorAccount.FirstOrDefault()
        If deptorAccountRow Is Nothing Then Return
        deptorAccountRow.is_active = cardState = CardStatus.ACTIVE
        deptorAccountRow.is_close = cardState = CardStatus.SUSPENDED_TEMPORARILY_WITHOUT_EXCLUSION
        deptorAccountRow.is_blocked = cardState = CardStatus.SUSPENDED_TEMPORARILY_WITH_BLOKING

        deptorAccountRow.Setclose_dateNull()
        deptorAccountRow.Setblocked_dateNull()

        Dim statusChangedDate As Date = Nothing
        Dim parsed As Boolean = DateTime.TryParse(card("statusChangedDate"), statusChangedDate)
        If parsed AndAlso deptorAccountRow.is_blocked Then
            deptorAccountRow.blocked_date = statusChangedDate
        End If

        If deptorAccountRow.is_close Then
            If Not parsed Then
                Throw New Exception("Отсутствует дата закрытия карты")
            End If
            deptorAccountRow.close_date = statusChangedDate
        End If
        DeptorAccountBO.Update(accountDS)
        AccountUpdated = True
    End Sub


    ''' <summary>
    ''' Gives the page JSON search settings: the company search address, the license id as token,
    ''' and the product version. Search is available only with a non-empty token. Support counts as
    ''' active while the maximum support date is now or later, since Compare returns 0 or more.
    ''' </summary>
    Public Function GetSearchOptions() As String Implements IExternalDebtorCard.GetSearchOptions
        Dim token As String = LicenseService.License.license_id

        Return JsonConvert.SerializeObject(New SearchSettings() With _
               {.SearchUrl = $"{Settings.Instance.ALinkAnalytics}/rest/company",
                                  .Token = token,
                                  .SupportIsActive = (Date.Compare(GartaroState.MaxSupportDate, Date.Now) >= 0),
                                  .SearchAvailable = Not String.IsNullOrEmpty(token),
                                  .Version = Settings.Instance.PRODUCT_VERSION_FULL})
    End Function

    ''' <summary>
    ''' Page callback after the card status changes; it reports card state statistics through the
    ''' main menu controller.
    ''' </summary>
    Public Sub OnCardStateChanged() Implements IExternalDebtorCard.OnCardStateChanged
        CType(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(Interop.Datamart.DMStatisticSections.CardState)
    End Sub
End Class
End Namespace
