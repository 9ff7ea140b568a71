' Provides the dialog through which a user collects data for a new procedure, by hosting an HTML
' page in an embedded WebBrowser and serving that page's calls through the
' IExternalNewProcedureExchange methods. The page asks for licence, trial, invitation and
' exchange-settings state, and gets back plain strings or JSON. Each choice the user makes sets
' _action, and possibly the exchange settings, before the form closes with DialogResult.OK; Escape
' closes it with Cancel. The form can also register an external account on a BackgroundWorker
' while the UI thread keeps pumping messages, and then save the returned credentials on the
' manager's row.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Web.Script.Serialization
Imports GARTARO.Bankrotech.AccountRegistration
Imports GARTARO.Domain
Imports App.Mail
Imports CardIndex
Imports Client
Imports Interop.Instruction
Imports Interop.Instruction.InstructionUrlHelper
Imports log4net
Imports Newtonsoft.Json
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Common.CS
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Model.DataExchange
Imports GALRIRIX.GARTARO.WebForms
Imports GALRIRIX.GARTARO.WebForms.Helpers
Imports GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Procedures

Namespace CreditorClaims
''' <summary>
''' Форма прохождения анкеты клиентом
''' </summary>
<ComVisible(True)>
Partial Public Class ProcedureExchangeForm
    Inherits WebBrowserFormBase
    Implements IExternalNewProcedureExchange

    ''' <summary>
    ''' Guid.Empty means no manager is known, and GetManagerAcceptStatus then answers "IsNotAccept"
    ''' without querying.
    ''' </summary>
    Private ReadOnly m_managerId As Guid '< Текущий арбитр
    Private ReadOnly m_managerProcId As Guid '< Текущая процедур
    Private ReadOnly m_caseNumber As String '< данные о новой процедуре

    ''' <summary>
    ''' Records which exit the user chose. It is set by the methods that close the form with OK, and
    ''' stays unchanged when StartExchangeForNewProcedure refuses in local-database mode.
    ''' </summary>
    Public _action As ProcedureStep

    ''' <summary>
    ''' Raw JSON exactly as received from the page, kept next to its deserialized form in
    ''' _exchangeSettings.
    ''' </summary>
    Public _settingsJson As String

    ''' <summary>
    ''' Настройки обмена для обновления процедуры
    ''' </summary>    
    Public _exchangeSettings As DataExchangeSettingsExtended

    Private m_progress As Progress

    Shared ReadOnly Logger As ILog = LogManager.GetLogger(GetType(ProcedureExchangeForm))

    Private m_registerWorker As BackgroundWorker

    ''' <summary>
    ''' Written on the worker thread by RegisterWorker_DoWork and read on the UI thread only after
    ''' the worker stops being busy. It is reset to Nothing before each run so a result from an
    ''' earlier run is never reused.
    ''' </summary>
    Private m_registerResult As RegisterResult

    ''' <summary>
    ''' Shape of the JSON that SaveBankrotechAccountInfo receives; Newtonsoft maps the JSON keys
    ''' onto these property names.
    ''' </summary>
    Private Class BankrotechAccountData

        Public Property Email As String

        Public Property Domain As String

        Public Property Password As String

    End Class


    Public Sub New(managerId As Guid, caseNumber As String)

        InitializeComponent()

        m_managerId = managerId

        m_caseNumber = caseNumber

        Text = "Сбор данных по процедуре"


        ' On short screens the form is clamped to the working-area height. For example, a
        ' 700-pixel working area gives a 700-pixel-high form that is also 20 pixels wider.
        If System.Windows.Forms.Screen.FromControl(Me).WorkingArea.Height < 720 Then
            Height = System.Windows.Forms.Screen.FromControl(Me).WorkingArea.Height
            Width = Width + 20
        End If

        ' The page is loaded on Load rather than in the constructor, so navigation starts only
        ' once the form is actually being shown.
        AddHandler Load, AddressOf OnFormLoad

    End Sub


    ''' <summary>
    ''' Получение состояния активации поддержки 
    ''' </summary>
    ''' <returns>true, если поддержка активна, иначе false</returns>
    Public Function GetSupportIsActive() As Boolean Implements IExternalNewProcedureExchange.GetSupportIsActive
        ' License data is refreshed first so the comparison uses current values. A support date
        ' equal to the current moment still counts as active.
        GartaroState.RefreshLicenseData()
        Return GartaroState.MaxSupportDate >= Date.Now()
    End Function

    ''' <summary>
    ''' Проверка, что программа находится в пробном периоде
    ''' </summary>
    ''' <returns></returns>
    Public Function GetIsTrial() As Boolean Implements IExternalNewProcedureExchange.GetIsTrial
        Return StartupModule.PendingConfig.IsTrial
    End Function

    ''' <summary>
    ''' Получение статуса приглашения арбитра
    ''' </summary>
    ''' <returns>Статус приглашения арбитра</returns>
    Public Function GetManagerAcceptStatus() As String Implements IExternalNewProcedureExchange.GetManagerAcceptStatus
        If m_managerId = Guid.Empty Then
            Return "IsNotAccept"
        End If

        ' Only the first exchange row is checked. Worked cases: data mart and access both accepted
        ' gives "IsAcceptAllOffers"; data mart only gives "IsAcceptDataMart"; access only, or no
        ' rows, gives "IsNotAccept".
        Dim managerTasks As DataExchangeDS = ManagerDataExchangeBO.GetByManagerId(m_managerId)

        If managerTasks.ManagerDataExchange.Count > 0 Then

            Dim managerTasksRow As DataExchangeDS.ManagerDataExchangeRow = managerTasks.ManagerDataExchange(0)

            If managerTasksRow.is_accept_data_mart AndAlso managerTasksRow.is_accept_access Then
                Return "IsAcceptAllOffers"
            ElseIf managerTasksRow.is_accept_data_mart Then
                Return "IsAcceptDataMart"
            Else
                Return "IsNotAccept"
            End If
        End If

        Return "IsNotAccept"

    End Function

    ''' <summary>
    ''' Получение настроек обмена для текущего арбитра
    ''' </summary>
    Public Function GetUserDataExchangeSettings() As String Implements IExternalNewProcedureExchange.GetUserDataExchangeSettings

        Dim user As UserDS = UserBO.GetById(GartaroState.CurrentUser.Id)

        If user.User.Count > 0 Then

            Dim userR = user.User(0)
            Dim settingsStr As String = ""

            ' An unset column is passed to the deserializer as an empty string rather than as
            ' Nothing.
            If Not user.User(0).Isdata_exchange_settingsNull Then
                settingsStr = user.User(0).data_exchange_settings
            End If

            Dim userSettings = DataExchangeSettingsSerializer.DeserializeSettings(settingsStr)
            ' The calendar flag is always forced off in what the page receives, whatever is stored
            ' for the user.
            userSettings.SendCourtDatesToGoogleCalendar = False


            Return (New JavaScriptSerializer().Serialize(userSettings))
        End If

        ' Nothing reaches the page when the current user has no row.
        Return Nothing

    End Function

    ''' <summary>
    ''' Показать форму активации подики
    ''' </summary>
    Public Sub ShowActivateSupportForm() Implements IExternalNewProcedureExchange.ShowActivateSupportForm
        ' After the licence is re-read, the page is reloaded so its script queries support state
        ' again. The context-menu setup is repeated because it follows each navigation.
        LicenseChecker.kvd()
        GartaroState.RefreshLicenseData()
        WebBrowser.Navigate(PathHelper.ExchangeNewProcedureHtmlPath)
        SetContextMenuItemForInputElement()
    End Sub

    ''' <summary>
    ''' Получение номера дела
    ''' </summary>
    ''' <returns></returns>
    Public Function GetCaseNumber() As String Implements IExternalNewProcedureExchange.GetCaseNumber

        ' The procedure lookup is tried only when no case number was passed in. Any failure, such
        ' as a missing row, is logged and falls through to return the stored value.
        If String.IsNullOrEmpty(m_caseNumber) Then
            Try
                Return ManagerProcedureBO.GetByManProcId(m_managerProcId).ManagerProcedure(0).verdict_def_id
            Catch ex As Exception
                Logger.ErrorFormat("Ошибка при получении номера дела" + vbCrLf +
                        vbTab + "ID процедуры: {0}," + vbCrLf +
                        vbTab + "Исключение: {1}", m_managerProcId, ex)
            End Try
        End If

        Return m_caseNumber

    End Function

    ''' <summary>
    ''' Обработка нажатия клавиш
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub OnPreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs)
        ' Cancel distinguishes an Escape close from the OK exits, which all set _action.
        If e.KeyValue = Keys.Escape Then
            Me.DialogResult = DialogResult.Cancel

            Me.Close()
        End If
    End Sub


    ''' <summary>
    ''' Действия при загрузки формы
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Public Sub OnFormLoad(sender As Object, e As EventArgs)

        ' Navigation comes before the context-menu and screen-reporting calls, the same order used
        ' in ShowActivateSupportForm.
        WebBrowser.Navigate(PathHelper.ExchangeNewProcedureHtmlPath)

        SetContextMenuItemForInputElement()
        SendScreenToGoogleAnalitycs(Text)
    End Sub

    ''' <summary>
    ''' Запуск обмена по новой процедуре
    ''' </summary>
    ''' <param name="settingsJson">Настройки обмена в формате JSON</param>
    Public Sub StartExchangeForNewProcedure(settingsJson As String) _
        Implements IExternalNewProcedureExchange.StartExchangeForNewProcedure

        ' In local-database mode the form shows a warning and stays open, leaving _action and the
        ' settings fields untouched.
        If Settings.Instance.IsLocalDB Then
            Alert.Warning(Me, "Обновление данных и фоновое обновление данных недоступно в автономном режиме." +
                          " Для обновления данных перейдите в основной режим.")
            Return
        End If
        _settingsJson = settingsJson
        _action = ProcedureStep.StartProcedureRegister
        ' Deserialization runs before DialogResult is set, so malformed JSON throws while the form
        ' is still open.
        _exchangeSettings = New JavaScriptSerializer().Deserialize(Of DataExchangeSettingsExtended)(settingsJson)
        DialogResult = DialogResult.OK
        Me.Close()
    End Sub


    ''' <summary>
    ''' Bound to the interface's ChooseProcedure. Setting ProcedureStep.None means the dialog ends
    ''' with OK but with no exchange requested.
    ''' </summary>
    Public Sub CompleteWithoutExchange() Implements IExternalNewProcedureExchange.ChooseProcedure
        _action = ProcedureStep.None
        DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Public Overrides Function GetFormName() As String
        Return "exchangeNewProcedure"
    End Function

    Public Overrides Sub CloseForm()
        Me.Close()
    End Sub

    Public Sub SkipExchange() Implements IExternalNewProcedureExchange.SkipExchange
        Me.DialogResult = DialogResult.OK
        _action = ProcedureStep.SkipExchange
        Me.Close()
    End Sub

    ''' <summary>
    ''' Назад к выбору процедуры
    ''' </summary>
    Public Sub BackToProcedureSelect() Implements IExternalNewProcedureExchange.BackToProcedureSelect
        Me.DialogResult = DialogResult.OK
        _action = ProcedureStep.BackToSelectProcedure
        Me.Close()
    End Sub

    ''' <summary>
    ''' Открытие сайта
    ''' </summary>
    ''' <param name="siteName">Имя сайта</param>
    Public Sub OpenSite(siteName As String) Implements IExternalNewProcedureExchange.OpenSite
        
        Dim url As String = String.Empty
        
        ' Any name other than the two handled ones leaves url empty, so nothing is opened and the
        ' page receives no result.
        Select Case siteName
            Case "vitrina"
                url = GetUrl(InstructionUrlIds.Vitrina)
            Case "bankrotech"
                url = GetUrl(InstructionUrlIds.Bankrotech)
        End Select

        If Not String.IsNullOrEmpty(url) Then
            OpenSiteInternal(url)
        End If

    End Sub

    ''' <summary>
    ''' Открытие страницы сервера обновлений в браузере
    ''' </summary>
    ''' <returns></returns>
    Public Function OpenRsitSite() As String Implements IExternalNewProcedureExchange.OpenRsitSite

        Return OpenSiteInternal(Settings.Instance.RsitLink)

    End Function

    ''' <summary>
    ''' Открытие профиля пользователя на сервере обновлений в браузере
    ''' </summary>
    ''' <returns></returns>
    Public Function OpenRsitProfile() As String Implements IExternalNewProcedureExchange.OpenRsitProfile

        Return OpenSiteInternal(Settings.Instance.RsitProfileLink)

    End Function

    ''' <summary>
    ''' Вспомогательный метод открытия сайта внешнего ресурса в браузере по умолчанию 
    ''' </summary>
    ''' <param name="url"></param>
    ''' <returns></returns>
    Private Function OpenSiteInternal(url As String) As String

        Dim errorMessage As String = String.Empty

        Try
            If url.StartsWith("http://") OrElse url.StartsWith("https://") Then

                WinAPIWrapper.ShellExecute(url)

            Else
                errorMessage = "Указанная ссылка не является ссылкой на веб-ресурс"
            End If

        Catch ex As Exception
            errorMessage = ex.Message
            Logger.Error(ex.Message, ex)

        End Try

        Dim s = New JavaScriptSerializer()

        ' The page always gets JSON: a single True on success, or False together with the error
        ' text.
        If String.IsNullOrEmpty(errorMessage) Then
            Return s.Serialize(New SingleResult(Of Boolean)(True))
        End If

        Return s.Serialize(New Outcome(Of Boolean, String)(False, errorMessage))

    End Function

    ''' <summary>
    ''' Получение информации об аккаунте Bankro.TECH
    ''' </summary>
    ''' <returns></returns>
    Public Function GetBankrotechAccountInfo() As String Implements IExternalNewProcedureExchange.GetBankrotechAccountInfo
        Dim isNeedRegister As Boolean = ManagerBO.IsNeedBankrotechAccountRegister(m_managerId)
        If Not isNeedRegister Then
            ' Besides answering the page, this resizes the form to 480 pixels high when no
            ' registration is needed. The three empty strings fill the remaining account fields.
            Height = 480
        End If

        Dim s = New JavaScriptSerializer()
        Return s.Serialize(New BankrotechAccountInfo(Of Boolean, String, String, String)(isNeedRegister, String.Empty,
                                                                              String.Empty, String.Empty))
    End Function

    ''' <summary>
    ''' Fields are checked in a fixed order and the first missing one ends validation. For example,
    ''' with FirstName set but LastName and Email empty, only the last-name error is returned.
    ''' IsSuccessful is False even when nothing is missing.
    ''' </summary>
    Private Function ValidateBankrotechAccountRegisterInfo(registerInfo As BankrotechAccountRegisterInfo) _
            As RegisterResult
        Dim result As RegisterResult = New RegisterResult()
        result.IsSuccessful = False

        If String.IsNullOrEmpty(registerInfo.FirstName) Then
            result.[Error] = "Не задано имя арбитражного управляющего"
            Return result
        End If

        If String.IsNullOrEmpty(registerInfo.LastName) Then
            result.[Error] = "Не задана фамилия арбитражного управляющего"
            Return result
        End If

        If String.IsNullOrEmpty(registerInfo.Email) Then
            result.[Error] = "Не задан адрес электронной почты арбитражного управляющего"
            Return result
        End If

        If String.IsNullOrEmpty(registerInfo.Phone) Then
            result.[Error] = "Не задан номер телефона арбитражного управляющего"
            Return result
        End If

        If String.IsNullOrEmpty(registerInfo.Inn) Then
            result.[Error] = "Не задан инн арбитражного управляющего"
            Return result
        End If

        Return result
    End Function

    ''' <summary>
    ''' Регистрация аккаунта Bankro.TECH
    ''' </summary>
    ''' <returns></returns>
    Public Function BankroTechAccountRegister(accountInfo As String) As String _
            Implements IExternalNewProcedureExchange.BankroTechAccountRegister
        Dim accountRegInfo As BankrotechAccountRegisterInfo =
                Newtonsoft.Json.JsonConvert.DeserializeObject(Of BankrotechAccountRegisterInfo)(accountInfo)
        ' This requires the manager row to exist, because Manager(0) is indexed without a count
        ' check. A stored INN replaces whatever the page sent before validation runs.
        Dim managers = ManagerBO.GetById(m_managerId)
        If managers.Manager(0).IsinnNull = False Then
            accountRegInfo.Inn = managers.Manager(0).inn
        End If

        Dim validationResult As RegisterResult = ValidateBankrotechAccountRegisterInfo(accountRegInfo)
        validationResult.IsSuccessful = False
        If Not String.IsNullOrEmpty(validationResult.Error) Then
            Return Newtonsoft.Json.JsonConvert.SerializeObject(validationResult)
        End If

        ' Repeat calls made while a registration is still running are rejected instead of starting
        ' a second worker.
        If Me.m_registerWorker IsNot Nothing AndAlso Me.m_registerWorker.IsBusy Then
            validationResult.Error = "Регистрация учётной записи в системе Bankro.TECH уже выполняется"
            Return Newtonsoft.Json.JsonConvert.SerializeObject(validationResult)
        End If

        Me.m_registerWorker = New BackgroundWorker()
        Me.m_registerWorker.WorkerReportsProgress = True
        Me.m_registerWorker.WorkerSupportsCancellation = False
        AddHandler Me.m_registerWorker.DoWork, New DoWorkEventHandler(AddressOf Me.RegisterWorker_DoWork)
        AddHandler Me.m_registerWorker.ProgressChanged, New ProgressChangedEventHandler(AddressOf Me.RegisterWorker_ProgressChanged)

        Try
            Progress.Start(Me, "Регистрация учётной записи в системе Bankro.TECH",
                           "Начало регистрации учётной записи в системе Bankro.TECH", False)
            m_registerResult = Nothing
            Me.m_registerWorker.RunWorkerAsync(accountRegInfo)
            ' Spinning on DoEvents makes the method behave synchronously for the page script while
            ' the UI thread keeps pumping. Without that pumping, the ProgressChanged messages that
            ' BackgroundWorker raises on this thread could not run, and the progress window would
            ' stop updating.
            While Me.m_registerWorker.IsBusy
                Application.DoEvents()
            End While

            Progress.CloseP()
            ' If DoWork exited early without a result, the validation object is returned as it is,
            ' with no error and IsSuccessful False.
            If IsNothing(m_registerResult) = False Then
                validationResult = m_registerResult
            End If

            Dim managerRow As ManagerDS.ManagerRow = managers.Manager(0)
            ' Credentials are saved only when email, subdomain and password are all present. The
            ' password is encrypted first, and need_account_register is cleared only when
            ' registration succeeded.
            If (Not String.IsNullOrEmpty(validationResult.Email)) AndAlso
                    (Not String.IsNullOrEmpty(validationResult.SubDomainName)) AndAlso
                    (Not String.IsNullOrEmpty(validationResult.Password)) Then
                managerRow.bankrotech_email = validationResult.Email
                managerRow.bankrotech_domain = validationResult.SubDomainName
                Dim encriptedPass As String = Util.EncriptString(validationResult.Password)
                managerRow.bankrotech_password = encriptedPass
                managerRow.need_account_register = (validationResult.IsSuccessful = False)
                ManagerBO.Update(managers)
            End If

            Return Newtonsoft.Json.JsonConvert.SerializeObject(validationResult)
        Finally
            ' In VB, RemoveHandler with a new delegate for the same method and instance detaches
            ' the handler added earlier. This block runs even when saving throws, so the worker is
            ' always disposed.
            RemoveHandler Me.m_registerWorker.DoWork, New DoWorkEventHandler(AddressOf Me.RegisterWorker_DoWork)
            RemoveHandler Me.m_registerWorker.ProgressChanged, New ProgressChangedEventHandler(AddressOf Me.RegisterWorker_ProgressChanged)
            Me.m_registerWorker.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Runs on a pool thread. The helper's events are forwarded through ReportProgress so that
    ''' progress text reaches the UI thread.
    ''' </summary>
    Private Sub RegisterWorker_DoWork(sender As Object, e As DoWorkEventArgs)
        Dim registerInfo As BankrotechAccountRegisterInfo = TryCast(e.Argument, BankrotechAccountRegisterInfo)
        If registerInfo Is Nothing Then
            Return
        End If

        Dim accountRegistration As AccountRegistrationHelper = New AccountRegistrationHelper()
        Try
            AddHandler accountRegistration.AccountCreated, AddressOf accountRegistration_AccountCreated
            AddHandler accountRegistration.AccountConfirmed, AddressOf accountRegistration_AccountConfirmed
            AddHandler accountRegistration.AccountRegisterStatusChecked,
                       AddressOf accountRegistration_AccountRegisterStatusChecked
            m_registerResult = accountRegistration.Register(registerInfo)
        Catch ex As Exception
            Logger.Error(ex.Message, ex)
            Dim failedResult As RegisterResult = New RegisterResult()
            failedResult.IsSuccessful = False
            failedResult.[Error] = ex.Message
            m_registerResult = failedResult
        Finally
            RemoveHandler accountRegistration.AccountCreated, AddressOf accountRegistration_AccountCreated
            RemoveHandler accountRegistration.AccountConfirmed, AddressOf accountRegistration_AccountConfirmed
            RemoveHandler accountRegistration.AccountRegisterStatusChecked,
                          AddressOf accountRegistration_AccountRegisterStatusChecked
        End Try
    End Sub

    Private Sub RegisterWorker_ProgressChanged(sender As Object, e As ProgressChangedEventArgs)
        If e.UserState IsNot Nothing Then
            ' Each status text is shown followed by three dots.
            Progress.ShowMessage(String.Format("{0}...", e.UserState.ToString()))
        End If
    End Sub

    Private Sub accountRegistration_AccountCreated()
        Me.m_registerWorker.ReportProgress(0, "Зарегистрирована учётная запись в системе Bankro.TECH")
    End Sub

    Private Sub accountRegistration_AccountConfirmed()
        Me.m_registerWorker.ReportProgress(0, "Подтверждение регистрации учётной записи в системе Bankro.TECH")
    End Sub

    ''' <summary>
    ''' The quoted status says registered or not registered according to e.IsRegistered.
    ''' </summary>
    Private Sub accountRegistration_AccountRegisterStatusChecked(sender As Object, e As AccountRegistrationStatusEventArgs)
        Me.m_registerWorker.ReportProgress(0,
                              String.Format("Проверка состояния регистрации учётной записи в системе Bankro.TECH: ""{0}""",
                                            IIf(e.IsRegistered, "Зарегистрирована", "Не зарегистрирована")))
    End Sub

    Public Sub SaveBankrotechAccountInfo(accountInfo As String) Implements IExternalNewProcedureExchange.SaveBankrotechAccountInfo
        Dim info As BankrotechAccountData =
                Newtonsoft.Json.JsonConvert.DeserializeObject(
                    Of BankrotechAccountData)(accountInfo)
        Dim managers = ManagerBO.GetById(m_managerId)
        Dim row = managers.Manager(0)

        ' Domain and email are stored exactly as the page sent them, with no validation.
        row.bankrotech_domain = info.Domain
        row.bankrotech_email = info.Email
        Dim pass As String = String.Empty

        pass = info.Password
        ' Only a non-empty password is encrypted. An empty value is stored as received, which
        ' overwrites any previously saved password.
        If (Not String.IsNullOrEmpty(pass)) Then
            pass = Util.EncriptString(pass)
        End If

        row.bankrotech_password = pass
        ManagerBO.Update(managers)
    End Sub


    ''' <summary>
    ''' Открытие окна почтового клиента (по умолчанию) для отправки письма в поддержку
    ''' </summary>
    Public Sub MailToSupport() Implements IExternalNewProcedureExchange.MailToSupport
        ' The mailto: URI is passed to the shell, which opens the default mail client addressed to
        ' the configured support email.
        Process.Start("mailto:" + Settings.Instance.SupportEmail)
    End Sub

End Class
End Namespace
