' Connects the debtor-debt module to the host application's main window. Most members read the
' current user, manager, debtor and procedure from the shared state behind GARTAROState. They open
' a modal host form (document generation, court lookup, transaction editing, EGRUL extract) and
' return the outcome as a value, a filled row or a JSON string. Statistics calls all pass through
' one private helper that casts the controller singleton. Datamart requests are made only after
' AuthInDatamart has tried to log the client in.
Imports GARTARO.Data.CS.DebitorDebt.Model
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Common
Imports System.Web.Script.Serialization
Imports GALRIRIX.GARTARO.UIBase.Lookup
Imports GALRIRIX.GARTARO.UIBase.Lookup.StandartLookup

Namespace CreditorClaims
''' <summary>
''' Реализация интерфейса IDebtorDebtBridge для taldario
''' </summary>
Public Class DebtorDebtBridge
    Implements IDebtorDebtBridge

    ''' <summary>
    ''' The getter runs on every access, so callers always get the state the controller holds at
    ''' that moment, not a copy taken earlier.
    ''' </summary>
    Protected ReadOnly Property GARTAROState As GartaroState
        Get
            ' DirectCast throws InvalidCastException if the running controller is not a
            ' MainMenuController; every member that reads GARTAROState depends on this.
            Return DirectCast(GARTAROBaseController.Instance, MainMenuController).GARTAROState
        End Get
    End Property


    ''' <summary>
    ''' Reads straight from the shared state on each call, so the result follows whichever user is
    ''' current when it is asked for.
    ''' </summary>
    Public Function GetCurrentUser() As GARTARO.Domain.User Implements IDebtorDebtBridge.GetCurrentUser
        Return GartaroState.CurrentUser
    End Function

    Public Function GetCurrentProjectGroup() As GARTARO.Domain.ProjectGroup Implements IDebtorDebtBridge.GetCurrentProjectGroup
        Return GARTAROState.ProjectGroup
    End Function

    Public Sub OpenDocumentForm(ByVal debtor_debtID As Guid, ByVal debtorID As Guid, ByVal procedureID As Guid, ByVal ownerForm As Form, ByVal manProcID As Guid) Implements IDebtorDebtBridge.OpenDocumentForm
        ' The callback fills the "debitor" parameter of the generation form with a one-element
        ' list holding manProcID. The debt, debtor and procedure ids go to the constructor
        ' directly.
        Dim frm As New DocumentGenerationForm(procedureID, debtorID, debtor_debtID, ownerForm, True, Guid.Empty, Sub(f) f.EditParamWithGuidList("debitor", New List(Of Guid) From {manProcID}, 0), "")
        frm.ShowDialog(ownerForm)
    End Sub

    ''' <summary>
    ''' Returns the full name of the contact picked among court and general contacts. It returns an
    ''' empty string when the dialog is cancelled or closes with OK but nothing selected.
    ''' </summary>
    Public Function OpenLookup() As String Implements IDebtorDebtBridge.OpenLookup
        Dim tmpLookup = New FormLookup(New LookupSettings("Выбор суда", {LFilters.ContactsJudg, LFilters.Contacts}, TypeLookup.Combo))
        ' Both conditions are checked because an OK result alone does not guarantee a selected
        ' item, and indexing Nothing would fail.
        If tmpLookup.ShowDialog() = DialogResult.OK AndAlso tmpLookup.MyState.SelectItem IsNot Nothing Then
            Return CStr(tmpLookup.MyState.SelectItem("ContactFullName"))
        Else
            Return String.Empty
        End If
    End Function

    Public Sub OpenDocEGRUL(inn As String, ogrn As String, fileName As String, owner As Form) Implements IDebtorDebtBridge.OpenDocEGRUL
        GartaroState.CheckMaxSupportDateAndNotifyUser()
        ' The support check runs before any input validation. With an expired support date, the
        ' SupportRequiredForm is shown and no extract is attempted, even if INN and OGRN are
        ' filled.
        If GartaroState.MaxSupportDate < Date.Now Then
            Dim frm = New SupportRequiredForm() With {.StartPosition = FormStartPosition.CenterParent}
            frm.ShowDialog(Nothing)
            Return
        End If

        ' At least one identifier is required. When only INN is given, the user is warned that the
        ' result may be inexact, but the extract is still requested.
        If String.IsNullOrEmpty(ogrn) AndAlso String.IsNullOrEmpty(inn) Then
            Alert.Info(owner, "Для получения выписки из ЕГРЮЛ нужно заполнить ОГРН или ИНН")
        Else
            If String.IsNullOrEmpty(ogrn) Then Alert.Info(owner, "Т.к. ОГРН не заполнено, Вы можете получить неточную информацию о предприятии")
            ' The extract is saved to the folder of the current debtor and procedure taken from
            ' GARTAROState, not to a folder derived from the INN or OGRN passed in.
            Dim path As String = GALRIRIX.GARTARO.Data.BO.FileStorageBO.GetProcedureFolderPath(GartaroState.Manager_ID, GARTAROState.DebtorID, GARTAROState.ProcedureID, Nothing)
            ' GenerateExtract reports "nothing found" as False rather than by an exception, so the
            ' only feedback on that case is the alert below.
            Dim result As Boolean = ExtractFromEGRUL.GenerateExtract(inn, ogrn, path, fileName)
            If Not result Then
                Alert.Info(owner, "Для контрагента с указанными данными не найдено информации на ЕГРЮЛ. " + vbNewLine +
                                  "Проверьте правильность заполнения полей ОГРН и ИНН.")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Delegates the whole conversion of the lookup dictionary to CreditorContactMapper; this
    ''' bridge adds nothing to the result.
    ''' </summary>
    Public Function GetContactFull(contact As Dictionary(Of String, Object)) As GALRIRIX.GARTARO.Analytics.Serialization.ContactFull Implements IDebtorDebtBridge.GetContactFull
        Return CreditorContactMapper.BuildContactFull(contact)
    End Function

    ''' <summary>
    ''' Copies the fields of the parsed contact onto the given row and returns that same row. When
    ''' json is Nothing, the row comes back unchanged.
    ''' </summary>
    Public Function SetInfoContact(row As GALRIRIX.GARTARO.Data.ContactDS.ContactRow, json As GALRIRIX.GARTARO.Analytics.Serialization.ContactFull, el_command As Dictionary(Of String, Object), ByVal klass As String) As GALRIRIX.GARTARO.Data.ContactDS.ContactRow Implements IDebtorDebtBridge.SetInfoContact
        If Not IsNothing(json) Then
            With row
                .email = json.email
                .fax = json.fax
                .fulladdress = json.address
                .inn = json.inn
                .director = json.fio
                ' A KPP shorter than seven characters is blanked. For example, "12345" becomes
                ' empty while "123456789" is kept; Nothing or an empty value is copied as it is.
                If Not String.IsNullOrEmpty(json.kpp) AndAlso json.kpp.Length < 7 Then
                    .kpp = String.Empty
                Else
                    .kpp = json.kpp
                End If

                .ogrn = json.ogrn
                .phone = json.phone
                .region1 = json.region
                .region2 = json.region
                .a_address = json.address
                .a_address2 = json.addressf

                ' The contact type is always overwritten with the debtor-company type, whatever
                ' the row held before.
                .type_id = DBCommon.GetGuid(DBCommon.ContactType.DebitorCompany)

                Dim lastname As String

                ' The short title wins over the full title. With stitle empty and title "Alpha
                ' LLC", both lastname and ContactFullName become "Alpha LLC".
                If String.IsNullOrEmpty(json.stitle) Then
                    lastname = json.title
                Else
                    lastname = json.stitle
                End If
                .lastname = lastname
                .ContactFullName = lastname

                If .type_id = DBCommon.GetGuid(DBCommon.ContactType.Bank) OrElse
                   .type_id = DBCommon.GetGuid(DBCommon.ContactType.CreditorBank) OrElse
                   .type_id = DBCommon.GetGuid(DBCommon.ContactType.DebitorBank) Then

                    If .type_id = DBCommon.GetGuid(DBCommon.ContactType.CreditorBank) Then
                        .middlename = json.bank_korrschet
                        .firstname = json.bank_bik
                    End If
                End If

            End With
        End If

        Return row
    End Function
    ''' <summary>
    ''' The single point where statistics are sent. Like GARTAROState, it depends on the running
    ''' controller being a MainMenuController.
    ''' </summary>
    Private Sub SendStatisticsToDatamart(section As Interop.Datamart.DMStatisticSections)
        DirectCast(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(section)
    End Sub

    ''' <summary>
    ''' Добавление нового поступления
    ''' </summary>
    ''' <returns>Возвращает текст json - объекта, содержащий данные о созданной транзакции</returns>
    Public Function AddIncome(idArbitrProcedure As Guid, owner As Form) As String Implements IDebtorDebtBridge.AddIncome
        ' A fresh AccountDS is handed to the form, so after OK the first AccountTransaction row is
        ' the transaction just entered in this dialog.
        Dim AccountDs As New GALRIRIX.GARTARO.Data.AccountDS
        Dim frm As New TransactionEditForm(GARTAROState.ManProcId, Guid.Empty, AccountViewBase.AccountingAccount, GALRIRIX.GARTARO.Data.DBCommon.AccountingTypeEnum.Income, False, False, True, True,
                    Nothing, Guid.Empty, False, idArbitrProcedure, AccountDs, "Погашение дебиторской задолженности", Guid.Empty)

        ' The statistic is sent before the dialog opens, so it is recorded even if the user
        ' cancels.
        SendStatisticsToDatamartAddIncome()
        If frm.ShowDialog() = DialogResult.OK Then
            Dim row As GALRIRIX.GARTARO.Data.AccountDS.AccountTransactionRow = frm.CurrentAccount.AccountTransaction(0)
            ' Empty DB values become empty strings. The amount's decimal comma is replaced by a
            ' dot so the JSON reader gets a culture-neutral number, e.g. "1500,50" becomes
            ' "1500.50".
            Dim obj = New With {
                    .IsSuccess = True,
                    .PaymentDate = IIf(IsDBNull(row("payment_date")), String.Empty, GALRIRIX.GARTARO.Data.DBCommon.StringDBValue(row, "payment_date", GALRIRIX.GARTARO.Data.DBCommon.DBTypeEnum.Date)),
                    .Payer = IIf(IsDBNull(row("payer")), String.Empty, GALRIRIX.GARTARO.Data.DBCommon.StringDBValue(row, "payer", GALRIRIX.GARTARO.Data.DBCommon.DBTypeEnum.String)),
                    .Amount = row.amount.ToString().Replace(",", "."),
                    .TransactionID = row.transaction_id
                }

            Return New JavaScriptSerializer().Serialize(obj)
        Else
            ' Cancelling yields an empty string instead of JSON, so callers must check for ""
            ' before parsing.
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Unlike the interface overload, this one returns the raw transaction row, or Nothing on
    ''' cancel, and passes debtor_debtID where the other passes a fixed description text.
    ''' </summary>
    Public Function AddIncome(ByVal ownerForm As System.Windows.Forms.IWin32Window, Optional debtor_debtID As String = "") As GALRIRIX.GARTARO.Data.AccountDS.AccountTransactionRow
        DirectCast(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(Interop.Datamart.DMStatisticSections.IPChangeContact_app)
        Dim DS As New GALRIRIX.GARTARO.Data.AccountDS
        Dim frmInc As New TransactionEditForm(GARTAROState.ManProcId, Guid.Empty, AccountViewBase.AccountingAccount, GALRIRIX.GARTARO.Data.DBCommon.AccountingTypeEnum.Income, False, False, True, True,
                    Nothing, Guid.Empty, False, Nothing, DS, debtor_debtID, Guid.Empty)
        If frmInc.ShowDialog = Windows.Forms.DialogResult.OK Then
            'Поступление добавлено, получаем ид поступления и результат
            Return frmInc.CurrentAccount.AccountTransaction(0)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' The form is opened for the existing entry identified by debtor_debtID, with the boolean
    ''' flags set differently from the add-income calls.
    ''' </summary>
    Public Sub OpenIncomeProps(debtor_debtID As Guid, owner As Form) Implements IDebtorDebtBridge.OpenIncomeProps
        Dim frm As New TransactionEditForm(GARTAROState.ManProcId, debtor_debtID, GALRIRIX.GARTARO.Data.DBCommon.AccountingTypeEnum.Income, False, True, False, False, False, Nothing, Guid.Empty, False, True)
        frm.ShowDialog()
    End Sub

    ''' <summary>
    ''' Each of these senders only maps one interface call to one statistic section.
    ''' </summary>
    Public Sub SendStatisticsToDatamartCreateDebtorDebt() Implements IDebtorDebtBridge.SendStatisticsToDatamartCreateDebtorDebt
        SendStatisticsToDatamart(Interop.Datamart.DMStatisticSections.ChoseDontAddContact)
    End Sub

    Public Sub SendStatisticsToDatamartSpecifyRepaidSum() Implements IDebtorDebtBridge.SendStatisticsToDatamartSpecifyRepaidSum
        SendStatisticsToDatamart(Interop.Datamart.DMStatisticSections.FillPricePayments)
    End Sub

    Public Sub SendStatisticsToDatamartAddRepayment() Implements IDebtorDebtBridge.SendStatisticsToDatamartAddRepayment
        SendStatisticsToDatamart(Interop.Datamart.DMStatisticSections.AddPricePayments)
    End Sub

    ''' <summary>
    ''' Declared Private, so in Visual Basic it can be reached only through the IDebtorDebtBridge
    ''' interface, not on the class itself.
    ''' </summary>
    Private Sub SendStatisticsToDatamartAddIncome() Implements IDebtorDebtBridge.SendStatisticsToDatamartAddIncome
        SendStatisticsToDatamart(Interop.Datamart.DMStatisticSections.AddIncome)
    End Sub

    Private Sub SendStatisticsToDatamartSaveSelectedIncome() Implements IDebtorDebtBridge.SendStatisticsToDatamartSaveSelectedIncome
        SendStatisticsToDatamart(Interop.Datamart.DMStatisticSections.SaveSelectedIncome)
    End Sub

    Private Sub SendStatisticsToDatamartAddPhoto() Implements IDebtorDebtBridge.SendStatisticsToDatamartAddPhoto
        SendStatisticsToDatamart(Interop.Datamart.DMStatisticSections.AddPhotoToFileStorage)
    End Sub

    ''' <summary>
    ''' Always returns a settings object. On failed login, recipients is an empty list; on success
    ''' with a Nothing list, recipients keeps whatever the new object was constructed with.
    ''' </summary>
    Public Function GetExposureSettings() As gartaro.datamart.Exposure_settings Implements IDebtorDebtBridge.GetExposureSettings
        Dim client As New gartaro.datamart.Client(Settings.Instance.DatamartAPILink)
        Dim result As New gartaro.datamart.Exposure_settings
        If AuthInDatamart(client) Then
            Dim recipients = client.GetExposureRecipientProList()
            If recipients IsNot Nothing Then
                result.recipients = recipients
            End If
        Else
            result.recipients = New List(Of gartaro.datamart.ExposureRecipientPro)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Password login is preferred when possible, and its result is returned as is. A failed
    ''' password attempt does not fall back to token login.
    ''' </summary>
    Private Function AuthInDatamart(client As gartaro.datamart.Client) As Boolean
        Dim datamartHelper = New Interop.Datamart.DatamartAuthHelper(GALRIRIX.GARTARO.Data.DB.g_Connection)
        If datamartHelper.CanAuthByPassword(GartaroState.Manager_ID) Then
            Return datamartHelper.TryAuthByPassword(client, GartaroState.Manager_ID)
        End If

        ' Token login identifies the caller by the license id and the contract number as token.
        Dim licenseID As String = LicenseService.License.license_id
        Dim managerID As String = StartupModule.PendingConfig.ContractNumber

        ' The manager id from the shared state is sent along with the license and contract values,
        ' so the token login is tied to the current manager.
        Return datamartHelper.TryAuthByTokenWithManagerData(client, GartaroState.Manager_ID, licenseID, managerID)
    End Function
End Class
End Namespace
