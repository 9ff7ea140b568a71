' Backs an HTML settings page hosted in a WebBrowser, whose script calls the public
' IExternalDataExchange members to read and save per-procedure exchange flags, per-user exchange
' options, offer acceptance, scheduler options and the manager's external account credentials, and
' to start a data transfer. Most members answer with JSON built by JavaScriptSerializer or
' Json.NET. The form pushes state back into the page by invoking window.externalObj functions. It
' follows the shared AutoDataTransferManager's start and finish events until it begins closing.
' Account registration and the folder dialog each run on a BackgroundWorker held in a field, and
' the folder dialog answers later through a callback id rather than a return value.
Imports System.ComponentModel
Imports System.IO
Imports System.Web.Script.Serialization
Imports GARTARO.Bankrotech.AccountRegistration
Imports GARTARO.Data.CS.UserPermission
Imports GARTARO.Domain
Imports Interop.Datamart
Imports Interop.Instruction
Imports log4net
Imports Newtonsoft.Json
Imports GALRIRIX.GARTARO.Analytics
Imports GALRIRIX.GARTARO.Analytics.GoogleCalendarAPI
Imports GALRIRIX.GARTARO.CaseBook
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Common.CS
Imports GALRIRIX.GARTARO.Common.CS.UI.Dialogs
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Model.DataExchange
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.WebForms.Browsers
Imports GALRIRIX.GARTARO.WebForms.Helpers
Imports GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.DataExchange
Imports GALRIRIX.GARTARO.WebForms.Model

Namespace CreditorClaims

    ''' <summary>
    ''' The WebBrowser control requires an object reached from page script through window.external
    ''' to be COM-visible, so the page's calls into the public members depend on this attribute.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True)>
    Public Class DataExchangeForm
        Inherits GALRIRIX.GARTARO.WebForms.WebBrowserFormBase
        Implements IExternalDataExchange

        Private ReadOnly _log As ILog = LogManager.GetLogger(GetType(DataExchangeForm))
        Private ReadOnly _manProcId As Guid
        ''' <summary>
        ''' Set by the constructor and replaced by SaveDataExchangeUserOptions;
        ''' GetDataExchangeUserOptions and StartTransferData reread the settings from the database
        ''' through LoadUserSettings instead of using this copy.
        ''' </summary>
        Private _userSettings As UserDataExchangeSettings
        ''' <summary>
        ''' Bound to the current user's id; LoadUserSettings and CheckGoogleCalendarAttach ask it
        ''' whether calendar access is authorized.
        ''' </summary>
        Private _googleCalendarClient As GoogleCalendarClient

        ''' <summary>
        ''' Category and labels for the analytics action sent when calendar attachment succeeds.
        ''' </summary>
        Private Const cCourtDateSyncName As String = "Google Календарь"
        Private Const cCourtDateSyncInterfaceAttach As String = "Привязать к Google Календарю"
        Private Const cCourtDateSyncInterfaceDetach As String = "Отвязать от Google Календаря"

        Private _progress As Progress
        ''' <summary>
        ''' The worker and its result are shared between BankroTechAccountRegister on the UI thread
        ''' and the DoWork and progress handlers; _registerResult is written on the worker thread
        ''' and read only after IsBusy turns False.
        ''' </summary>
        Private _registerWorker As BackgroundWorker
        Private _registerResult As RegisterResult
        ''' <summary>
        ''' RunFormWorker replaces this on every call and FormWorkerCompleted sets it back to
        ''' Nothing, so only the most recently started folder dialog worker is tracked.
        ''' </summary>
        Private _folderWorker As BackgroundWorker

        ''' <summary>
        ''' CType throws InvalidCastException if the running controller is not a MainMenuController,
        ''' so every account method that reads ManProcId through this property depends on that
        ''' controller being active.
        ''' </summary>
        Private ReadOnly Property CurrentState As GartaroState
            Get
                Return CType(GARTAROBaseController.Instance, MainMenuController).GARTAROState
            End Get
        End Property

        Public Sub New(manProcId As Guid)
            InitializeComponent()
            ' Declares 120 DPI as the layout baseline so Dpi scaling is relative to it; on a 96
            ' DPI screen, controls are scaled by 96 / 120 = 0.8.
            Me.AutoScaleDimensions = New SizeF(120.0F, 120.0F)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
            _manProcId = manProcId
            ' The client must exist before LoadUserSettings runs, because LoadUserSettings calls
            ' IsAuthorized on it to decide the calendar flag.
            _googleCalendarClient = New GoogleCalendarClient(GartaroState.CurrentUser.Id)
            _userSettings = LoadUserSettings()
            AddHandler Me.Load, AddressOf OnFormLoaded
            ' AutoDataTransferManager is a singleton that outlives this form; these handlers are
            ' removed again in UnsubscribeEvents when the form starts closing.
            AddHandler AutoDataTransferManager.Instance.DataExchangeStarted, AddressOf OnDataExchangeStarted
            AddHandler AutoDataTransferManager.Instance.DataExchangeFinished, AddressOf OnDataExchangeFinished
            AddHandler Me.FormClosing, AddressOf UnsubscribeEvents
        End Sub

        ''' <summary>
        ''' Passes the flag to the page as the strings "true" and "false", not as Booleans, which is
        ''' the form the page's changeState receives.
        ''' </summary>
        Private Sub OnDataExchangeStarted()
            BrowserExtension.InvokeScript(WebBrowser, "window.externalObj.changeState", New Object() {"dataTransferProcessing", "true"})
        End Sub

        Private Sub OnDataExchangeFinished()
            BrowserExtension.InvokeScript(WebBrowser, "window.externalObj.changeState", New Object() {"dataTransferProcessing", "false"})
        End Sub

        ''' <summary>
        ''' Detaching from the singleton stops it from keeping this form reachable and from invoking
        ''' script in the browser of a closed form; the FormClosing handler also removes itself so
        ''' it runs once.
        ''' </summary>
        Private Sub UnsubscribeEvents(sender As Object, e As EventArgs)
            RemoveHandler AutoDataTransferManager.Instance.DataExchangeStarted, AddressOf OnDataExchangeStarted
            RemoveHandler AutoDataTransferManager.Instance.DataExchangeFinished, AddressOf OnDataExchangeFinished
            RemoveHandler Me.FormClosing, AddressOf UnsubscribeEvents
        End Sub

        ''' <summary>
        ''' Returns a string rather than a Boolean so the page sees the same "true"/"false" values
        ''' that changeState delivers.
        ''' </summary>
        Public Function IsDataTransferWorking() As String Implements IExternalDataExchange.IsDataTransferWorking
            Return CStr(IIf(AutoDataTransferManager.Instance.IsDataExchangeProcessing, "true", "false"))
        End Function

        ''' <summary>
        ''' Navigation loads the settings page; the page then drives the form through the
        ''' IExternalDataExchange calls.
        ''' </summary>
        Public Sub OnFormLoaded(sender As Object, e As EventArgs)
            WebBrowser.Navigate(PathHelper.DataExchangeHtmlPath)
            Me.SetContextMenuItemForInputElement()
            Me.SendScreenToGoogleAnalitycs(Me.Text, New Object() {})
        End Sub

        Public Overrides Function GetFormName() As String
            Return "dataExchange"
        End Function

        Public Overrides Sub CloseForm()
            Me.Close()
        End Sub

        ''' <summary>
        ''' OpenUrl already catches and logs a failed shell launch and falls back to iexplore.exe,
        ''' so an error reaches this handler only if that fallback throws; the page then receives
        ''' {"Success":false,"Message":"..."}, otherwise {"Success":true}.
        ''' </summary>
        Public Function OpenSite(url As String) As String Implements IExternalDataExchange.OpenSite
            Dim result As String
            Dim serializer As New JavaScriptSerializer()
            Dim errorMessage As String = String.Empty
            Try
                OpenUrl(url)
            Catch ex As Exception
                errorMessage = ex.Message
            End Try
            If String.IsNullOrEmpty(errorMessage) Then
                result = serializer.Serialize(New With {.Success = True})
            Else
                result = serializer.Serialize(New With {.Success = False, .Message = errorMessage})
            End If
            Return result
        End Function

        ''' <summary>
        ''' The id must parse as an Integer: "15" becomes article 15 and is resolved to a URL, while
        ''' "15a" is only logged; the JSON result of OpenSite is discarded.
        ''' </summary>
        Public Sub OpenSupportLink(articleId As String) Implements IExternalDataExchange.OpenSupportLink
            Try
                Dim articleNumber As Integer = 0
                If Integer.TryParse(articleId, articleNumber) Then
                    Dim url As String = InstructionUrlHelper.GetUrl(articleNumber)
                    OpenSite(url)
                Else
                    _log.ErrorFormat("Неправильно указан идентификатор статьи, пытаются открыть: {0}", articleId)
                End If
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при переходе на статью из базы знаний: {0}", ex)
            End Try
        End Sub

        ''' <summary>
        ''' License data is refreshed first so a just-activated support period counts. The
        ''' comparison is inclusive and ignores time of day: a support date equal to today still
        ''' returns True, and yesterday returns False.
        ''' </summary>
        Public Function GetSupportIsActive() As Boolean Implements IExternalDataExchange.GetSupportIsActive
            GartaroState.RefreshLicenseData()
            Return Date.Compare(GartaroState.MaxSupportDate.Date, Date.Now.Date) >= 0
        End Function

        Public Function GetIsTrial() As Boolean Implements IExternalDataExchange.GetIsTrial
            Return StartupModule.PendingConfig.IsTrial
        End Function

        ''' <summary>
        ''' After the activation dialog, the page is reloaded so it re-queries support state; the
        ''' input context menu is set again because navigation replaces the document.
        ''' </summary>
        Public Sub ShowActivateSupportForm() Implements IExternalDataExchange.ShowActivateSupportForm
            LicenseChecker.ShowActivateSupport()
            GartaroState.RefreshLicenseData()
            WebBrowser.Navigate(PathHelper.DataExchangeHtmlPath)
            Me.SetContextMenuItemForInputElement()
        End Sub

        Public Sub MailToSupport() Implements IExternalDataExchange.MailToSupport
            Process.Start("mailto:" & Settings.Instance.SupportEmail)
        End Sub

        Public Sub CloseDataExchangeForm() Implements IExternalDataExchange.CloseDataExchangeForm
            Me.Close()
        End Sub

        Public Function GetProceduresList() As String Implements IExternalDataExchange.GetProceduresList
            Dim procedures As List(Of ProcedureExchangeItem) = LoadProcedures()
            Dim serializer As New JavaScriptSerializer()
            ' Raises the serializer's output limit from its default of 2,097,152 characters to
            ' 8,388,608 (8 × 1024 × 1024), so a manager with many procedures does not make
            ' Serialize throw.
            serializer.MaxJsonLength = 8388608
            ' Each item becomes the anonymous ToTuple shape, the same shape that
            ' ApplyProcedureSettings reads back when the page saves.
            Return serializer.Serialize(procedures.Select(Function(item) item.ToTuple()).ToArray())
        End Function

        ''' <summary>
        ''' Expects a JSON array of objects in the ToTuple shape. The manager's procedure list is
        ''' read once, each incoming item is matched to its row by ManProcId, and all changes go
        ''' back in a single UpdateManagerProcedure call.
        ''' </summary>
        Public Sub SaveAllDataExchangeProcedures(json As String) Implements IExternalDataExchange.SaveAllDataExchangeProcedures
            Dim items As Object() = CType(New JavaScriptSerializer().DeserializeObject(json), Object())
            Dim ds As DataExchangeDS = DataExchangeBO.GetProcedureListByManagerId(GartaroState.Manager_ID, Nothing)
            For Each procedure As Dictionary(Of String, Object) In items
                Dim manProcId As New Guid(procedure("ManProcId").ToString())
                Dim row As DataExchangeDS.DataExchangeRow = ds.DataExchange.FirstOrDefault(Function(r) r.manproc_id = manProcId)
                ApplyProcedureSettings(row, procedure)
            Next
            DataExchangeBO.UpdateManagerProcedure(ds)
        End Sub

        ''' <summary>
        ''' Empty JSON, an object without ManProcId, or an id with no stored row all return without
        ''' saving anything.
        ''' </summary>
        Public Sub SaveDataExchangeProcedure(json As String) Implements IExternalDataExchange.SaveDataExchangeProcedure
            If Not String.IsNullOrEmpty(json) Then
                Dim procedure As Dictionary(Of String, Object) = New JavaScriptSerializer().Deserialize(Of Dictionary(Of String, Object))(json)
                If procedure.ContainsKey("ManProcId") Then
                    Dim ds As DataExchangeDS = DataExchangeBO.GetByManprocId(New Guid(procedure("ManProcId").ToString()))
                    If ds.DataExchange.Count > 0 Then
                        Dim row As DataExchangeDS.DataExchangeRow = ds.DataExchange(0)
                        ApplyProcedureSettings(row, procedure)
                        DataExchangeBO.UpdateManagerProcedure(ds)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Reads the nested DatamartDataExchange object through late-bound indexing on Object, so
        ''' the flags must arrive under the keys Registry, Report, KM and RTT; any missing key
        ''' throws and the row is left only partly updated.
        ''' </summary>
        Private Sub ApplyProcedureSettings(row As DataExchangeDS.DataExchangeRow, procedure As Dictionary(Of String, Object))
            row.is_use_data_mart = CBool(procedure("DatamartDataExchange")("Registry").ToString())
            row.is_use_data_mart_report = CBool(procedure("DatamartDataExchange")("Report").ToString())
            row.is_use_data_mart_km = CBool(procedure("DatamartDataExchange")("KM").ToString())
            row.is_use_data_mart_rtt = CBool(procedure("DatamartDataExchange")("RTT").ToString())
            row.is_use_access_available = CBool(procedure("BankroTechDataExchange").ToString())
            ' Stored as an integer; ConvertToShortInfo later treats only the value 1 as the debtor
            ' paying.
            row.outcome_source_type = CInt(procedure("OutcomeSourceType").ToString())
            row.send_km_for_bidding = CBool(CBool(procedure("SendKmForBidding")).ToString())
        End Sub

        ''' <summary>
        ''' The incoming JSON fully replaces the cached settings; the two court flags are then
        ''' forced to True whatever the page sent, matching what LoadUserSettings reports back.
        ''' </summary>
        Public Sub SaveDataExchangeUserOptions(json As String) Implements IExternalDataExchange.SaveDataExchangeUserOptions
            Dim userId As Guid = GartaroState.CurrentUser.Id
            _userSettings = DataExchangeSettingsSerializer.DeserializeSettings(json)
            _userSettings.SaveCourtDocs = True
            _userSettings.GetCourtDates = True
            Dim serializedSettings As String = DataExchangeSettingsSerializer.SerializeSettings(_userSettings)
            UserBO.UpdateUserDataExchangeOptions(userId, serializedSettings)
            ' The background manager rereads the options, so a change to the background schedule
            ' takes effect without restarting.
            AutoDataTransferManager.Instance.ReloadSettings()
        End Sub

        ''' <summary>
        ''' An empty string, not a JSON null, tells the page that the current user has no user row.
        ''' </summary>
        Public Function GetDataExchangeUserOptions() As String Implements IExternalDataExchange.GetDataExchangeUserOptions
            Dim result As String
            Dim settings As UserDataExchangeSettings = LoadUserSettings()
            If settings IsNot Nothing Then
                result = New JavaScriptSerializer().Serialize(settings)
            Else
                result = String.Empty
            End If
            Return result
        End Function

        ''' <summary>
        ''' Reads the user's stored settings JSON and normalizes it: court documents and court dates
        ''' are always on, and calendar sending is switched off whenever the calendar client is not
        ''' authorized, so a revoked authorization disables the setting on the next read. Returns
        ''' Nothing when the user row is missing.
        ''' </summary>
        Private Function LoadUserSettings() As UserDataExchangeSettings
            Dim result As UserDataExchangeSettings
            Dim userDs As UserDS = UserBO.GetById(GartaroState.CurrentUser.Id)
            If userDs.User.Count > 0 Then
                ' A null settings column is passed to the deserializer as an empty string instead
                ' of Nothing.
                Dim serializedSettings As String = ""
                If Not userDs.User(0).Isdata_exchange_settingsNull() Then
                    serializedSettings = userDs.User(0).data_exchange_settings
                End If
                Dim settings As UserDataExchangeSettings = DataExchangeSettingsSerializer.DeserializeSettings(serializedSettings)
                If Not _googleCalendarClient.IsAuthorized() Then
                    settings.SendCourtDatesToGoogleCalendar = False
                End If
                settings.GetCourtDates = True
                settings.SaveCourtDocs = True
                result = settings
            Else
                result = Nothing
            End If
            Return result
        End Function

        ''' <summary>
        ''' Builds one entry per exchange log row, replacing each null column with an empty value,
        ''' and returns them as a JSON array ordered newest first.
        ''' </summary>
        Public Function GetDataExchangeLogs() As String Implements IExternalDataExchange.GetDataExchangeLogs
            Dim entries As New List(Of DataExchangeLogEntry)
            Dim logs As DataExchangeLogDS = DataExchangeLogBO.GetAll()
            Dim logsPath As String = FileStorageBO.GetDataTransferLogsPath()
            For Each logRow As DataExchangeLogDS.DataExchangeLogRow In logs.DataExchangeLog
                Dim entry As New DataExchangeLogEntry()
                Dim userName As String = String.Empty
                Dim filePath As String = String.Empty
                Dim description As String = String.Empty
                Dim startDate As Date = Date.MinValue
                Dim finishDate As Date = Date.MinValue
                If Not logRow.IsfilepathNull() Then
                    filePath = logRow.filepath
                    ' Relative paths are stored against the transfer logs folder: with a logs path
                    ' of C:\Logs, a stored "run1.txt" becomes C:\Logs\run1.txt, while a rooted
                    ' path is kept as it is.
                    If Not String.IsNullOrEmpty(filePath) AndAlso Not Path.IsPathRooted(filePath) Then
                        filePath = Path.Combine(logsPath, filePath)
                    End If
                End If
                If Not logRow.IsdescriptionNull() Then
                    description = logRow.description
                End If
                If Not logRow.Is_usernameNull() Then
                    userName = logRow._username
                End If
                If Not logRow.Isstart_dateNull() Then
                    startDate = logRow.start_date
                End If
                If Not logRow.Isfinish_dateNull() Then
                    finishDate = logRow.finish_date
                End If
                entry.Description = description
                entry.Filepath = filePath
                entry.IsStartedByTimer = logRow.is_started_by_timer
                ' IIf evaluates both branches, so ToString runs even when the date is null;
                ' startDate therefore defaults to Date.MinValue, and only the null check picks the
                ' empty string.
                entry.StartDate = CStr(IIf(logRow.Isstart_dateNull(), "", startDate.ToString("yyyy\/MM\/dd HH:mm:ss")))
                entry.FinishDate = CStr(IIf(logRow.Isfinish_dateNull(), "", finishDate.ToString("yyyy\/MM\/dd HH:mm:ss")))
                entry.Username = userName
                entries.Add(entry)
            Next
            ' The yyyy/MM/dd HH:mm:ss text sorts in date order as a plain string, so descending
            ' string order is newest first; entries with an empty StartDate sort after all dated
            ' ones.
            entries = entries.OrderByDescending(Function(item) item.StartDate).ToList()
            Return New JavaScriptSerializer().Serialize(entries)
        End Function

        ''' <summary>
        ''' Opens only a file that exists and has a .txt extension, so a path sent by the page
        ''' cannot launch any other file type; both refusals show a warning and return.
        ''' </summary>
        Public Sub OpenFile(filePath As String) Implements IExternalDataExchange.OpenFile
            If Not File.Exists(filePath) Then
                Alert.Warning(Nothing, "Файл журнала обновления не найден")
                Return
            End If
            If Path.GetExtension(filePath) <> ".txt" Then
                Alert.Warning(Nothing, "Искомый файл не является файлом журнала обновления")
                Return
            End If
            Process.Start(filePath)
        End Sub

        Public Function CheckGoogleCalendarAttach() As Boolean Implements IExternalDataExchange.CheckGoogleCalendarAttach
            Return _googleCalendarClient.IsAuthorized()
        End Function

        ''' <summary>
        ''' Analytics and statistics are sent only after a successful login, and their failures are
        ''' logged without being rethrown, so a reporting error cannot undo the attachment.
        ''' </summary>
        Public Sub AttachToGoogleCalendar() Implements IExternalDataExchange.AttachToGoogleCalendar
            If _googleCalendarClient.Login() Then
                Try
                    Dim analytics As New GoogleAnalytics()
                    Dim action As String = "Click"
                    analytics.SendAction(cCourtDateSyncName, action, cCourtDateSyncInterfaceAttach)
                    CType(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(DMStatisticSections.GoogleCalendarAttach)
                Catch ex As Exception
                    _log.ErrorFormat("Ошибка при синхронизации GA: {0}", ex)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' With no manager row, or with null columns, the page receives both acceptance flags as
        ''' false.
        ''' </summary>
        Public Function GetManagerAcceptOffertsData() As String Implements IExternalDataExchange.GetManagerAcceptOffertsData
            Dim result As String
            Dim ds As DataExchangeDS = ManagerDataExchangeBO.GetByManagerId(GartaroState.Manager_ID)
            If ds.ManagerDataExchange.Count > 0 Then
                Dim row As DataExchangeDS.ManagerDataExchangeRow = ds.ManagerDataExchange(0)
                Dim acceptance As New OfferAcceptanceData()
                If Not row.Isis_accept_data_martNull() Then
                    acceptance.IsAcceptDatamart = row.is_accept_data_mart
                End If
                If Not row.Isis_accept_accessNull() Then
                    acceptance.IsAcceptAccess = row.is_accept_access
                End If
                result = JsonConvert.SerializeObject(acceptance)
            Else
                result = JsonConvert.SerializeObject(New OfferAcceptanceData())
            End If
            Return result
        End Function

        ''' <summary>
        ''' A detached row in a new DataSet only carries the three values to
        ''' UpdateAcceptStatusByManagerId; any failure, including malformed JSON, shows a warning
        ''' instead of reaching the page.
        ''' </summary>
        Public Sub SaveManagerAcceptOffertsData(json As String) Implements IExternalDataExchange.SaveManagerAcceptOffertsData
            Try
                Dim acceptance As OfferAcceptanceData = New JavaScriptSerializer().Deserialize(Of OfferAcceptanceData)(json)
                Dim row As DataExchangeDS.ManagerDataExchangeRow = New DataExchangeDS().ManagerDataExchange.NewManagerDataExchangeRow()
                row.is_accept_data_mart = acceptance.IsAcceptDatamart
                row.is_accept_access = acceptance.IsAcceptAccess
                row.manager_id = GartaroState.Manager_ID
                ManagerDataExchangeBO.UpdateAcceptStatusByManagerId(row)
            Catch ex As Exception
                Alert.Warning(Me, "Произошла ошибка при сохранении данных о согласии с офертами, попробуйте перезапустить форму настроек обновления данных")
            End Try
        End Sub

        ''' <summary>
        ''' Checks the page's data in a fixed order (first name, last name, email, phone, then the
        ''' INN from the manager record) and returns the first missing field as the error. If all
        ''' are present, registration runs on a BackgroundWorker while this method pumps messages,
        ''' and returns JSON of the RegisterResult.
        ''' </summary>
        Public Function BankroTechAccountRegister(json As String) As String Implements IExternalDataExchange.BankroTechAccountRegister
            Dim result As String
            Dim registerInfo As BankrotechAccountRegisterInfo = JsonConvert.DeserializeObject(Of BankrotechAccountRegisterInfo)(json)
            Dim registerResult As New RegisterResult()
            ' Starts as a failure so any early return, or a worker that produced no result,
            ' reports IsSuccessful = False.
            registerResult.IsSuccessful = False
            If String.IsNullOrEmpty(registerInfo.FirstName) Then
                registerResult.[Error] = "Не задано имя арбитражного управляющего"
                result = JsonConvert.SerializeObject(registerResult)
            ElseIf String.IsNullOrEmpty(registerInfo.LastName) Then
                registerResult.[Error] = "Не задана фамилия арбитражного управляющего"
                result = JsonConvert.SerializeObject(registerResult)
            ElseIf String.IsNullOrEmpty(registerInfo.Email) Then
                registerResult.[Error] = "Не задан адрес электронной почты арбитражного управляющего"
                result = JsonConvert.SerializeObject(registerResult)
            ElseIf String.IsNullOrEmpty(registerInfo.Phone) Then
                registerResult.[Error] = "Не задан номер телефона арбитражного управляющего"
                result = JsonConvert.SerializeObject(registerResult)
            Else
                ' The manager is found through the current state's procedure; an INN stored on the
                ' manager record overrides whatever INN the page sent.
                Dim managerDs As ManagerDS = ManagerBO.GetById(ManagerProcedureBO.GetByManProcId(CurrentState.ManProcId).ManagerProcedure(0).manager_id)
                If Not managerDs.Manager(0).IsinnNull() Then
                    registerInfo.Inn = managerDs.Manager(0).inn
                End If
                If String.IsNullOrEmpty(registerInfo.Inn) Then
                    registerResult.[Error] = "Не задан ИНН арбитражного управляющего"
                    result = JsonConvert.SerializeObject(registerResult)
                Else
                    ' Progress messages come from the registration helper's events through
                    ' ReportProgress, so WorkerReportsProgress must be True; the worker cannot be
                    ' cancelled.
                    _registerWorker = New BackgroundWorker()
                    _registerWorker.WorkerReportsProgress = True
                    _registerWorker.WorkerSupportsCancellation = False
                    AddHandler _registerWorker.DoWork, AddressOf RegisterAccountDoWork
                    AddHandler _registerWorker.ProgressChanged, AddressOf RegisterAccountProgressChanged
                    Try
                        Progress.Start(Me, "Регистрация учётной записи в системе Bankro.TECH", "Начало регистрации учётной записи в системе Bankro.TECH", False)
                        _registerResult = Nothing
                        _registerWorker.RunWorkerAsync(registerInfo)
                        ' This call must return its answer synchronously to the page, so it waits
                        ' here; DoEvents keeps pumping messages so the progress handler and the
                        ' worker's completion, which clears IsBusy, can run on this thread.
                        While _registerWorker.IsBusy
                            Application.DoEvents()
                        End While
                        Progress.CloseP()
                        ' If the worker stored no result, the initial failure result is returned
                        ' with no error text.
                        If _registerResult IsNot Nothing Then
                            registerResult = _registerResult
                        End If
                        Dim managerRow As ManagerDS.ManagerRow = managerDs.Manager(0)
                        ' Credentials are saved only when the result has an email, subdomain and
                        ' password. The password is encrypted before storage, and
                        ' need_account_register stays True when registration did not fully
                        ' succeed, so a partial result still records the credentials.
                        If Not String.IsNullOrEmpty(registerResult.Email) AndAlso Not String.IsNullOrEmpty(registerResult.SubDomainName) AndAlso Not String.IsNullOrEmpty(registerResult.Password) Then
                            managerRow.bankrotech_email = registerResult.Email
                            managerRow.bankrotech_domain = registerResult.SubDomainName
                            Dim encryptedPassword As String = Util.EncriptString(registerResult.Password)
                            managerRow.bankrotech_password = encryptedPassword
                            managerRow.need_account_register = Not registerResult.IsSuccessful
                            ManagerBO.Update(managerDs)
                        End If
                    Finally
                        ' The worker is released on every path, including exceptions from the
                        ' progress window or the database update.
                        RemoveHandler _registerWorker.DoWork, AddressOf RegisterAccountDoWork
                        RemoveHandler _registerWorker.ProgressChanged, AddressOf RegisterAccountProgressChanged
                        _registerWorker.Dispose()
                    End Try
                    result = JsonConvert.SerializeObject(registerResult)
                End If
            End If
            Return result
        End Function

        ''' <summary>
        ''' Runs on the worker thread and stores its outcome in _registerResult for
        ''' BankroTechAccountRegister to read after the worker stops; a null or wrongly typed
        ''' argument leaves the field Nothing.
        ''' </summary>
        Private Sub RegisterAccountDoWork(sender As Object, e As DoWorkEventArgs)
            Dim registerInfo As BankrotechAccountRegisterInfo = TryCast(e.Argument, BankrotechAccountRegisterInfo)
            If registerInfo IsNot Nothing Then
                Dim helper As New AccountRegistrationHelper()
                Try
                    ' The helper's events fire during Register and are turned into progress
                    ' reports; they are removed in Finally so the helper does not keep references
                    ' to this form.
                    AddHandler helper.AccountCreated, AddressOf OnAccountCreated
                    AddHandler helper.AccountConfirmed, AddressOf OnAccountConfirmed
                    AddHandler helper.AccountRegisterStatusChecked, AddressOf OnAccountRegisterStatusChecked
                    _registerResult = helper.Register(registerInfo)
                Finally
                    RemoveHandler helper.AccountCreated, AddressOf OnAccountCreated
                    RemoveHandler helper.AccountConfirmed, AddressOf OnAccountConfirmed
                    RemoveHandler helper.AccountRegisterStatusChecked, AddressOf OnAccountRegisterStatusChecked
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Raised on the UI thread during the DoEvents loop; the message text gets "..." appended.
        ''' </summary>
        Private Sub RegisterAccountProgressChanged(sender As Object, e As ProgressChangedEventArgs)
            If e.UserState IsNot Nothing Then
                Progress.ShowMessage(String.Format("{0}...", e.UserState.ToString()))
            End If
        End Sub

        ''' <summary>
        ''' These three handlers run on the worker thread while Register is in progress and rely on
        ''' _registerWorker still being the running worker.
        ''' </summary>
        Private Sub OnAccountCreated()
            _registerWorker.ReportProgress(0, "Зарегистрирована учётная запись в системе Bankro.TECH")
        End Sub

        Private Sub OnAccountConfirmed()
            _registerWorker.ReportProgress(0, "Подтверждение регистрации учётной записи в системе Bankro.TECH")
        End Sub

        Private Sub OnAccountRegisterStatusChecked(sender As Object, e As AccountRegistrationStatusEventArgs)
            ' The status event reports whether the account is registered, and the message shows
            ' one of two fixed words.
            _registerWorker.ReportProgress(0, String.Format("Проверка состояния регистрации учётной записи в системе Bankro.TECH: ""{0}""", If(e.IsRegistered, "Зарегистрирована", "Не зарегистрирована")))
        End Sub

        ''' <summary>
        ''' Returns the stored account credentials for the page, with the password decrypted; if no
        ''' dedicated account email is stored, the manager's general email is offered instead.
        ''' </summary>
        Public Function GetBankrotechAccountInfo() As String Implements IExternalDataExchange.GetBankrotechAccountInfo
            Dim managerRow As ManagerDS.ManagerRow = ManagerBO.GetById(ManagerProcedureBO.GetByManProcId(CurrentState.ManProcId).ManagerProcedure(0).manager_id).Manager(0)
            Dim needAccountRegister As Boolean = managerRow.need_account_register
            Dim email As String = String.Empty
            Dim domain As String = String.Empty
            Dim password As String = String.Empty
            If Not managerRow.Isbankrotech_emailNull() Then
                email = managerRow.bankrotech_email
            ElseIf Not managerRow.IsemailNull() AndAlso String.IsNullOrEmpty(email) Then
                email = managerRow.email
            End If
            If Not managerRow.Isbankrotech_domainNull() Then
                domain = managerRow.bankrotech_domain
            End If
            If Not managerRow.Isbankrotech_passwordNull() Then
                password = managerRow.bankrotech_password
                ' An empty stored password is returned as it is, without being decrypted.
                If Not String.IsNullOrEmpty(password) Then
                    password = Util.DecriptString(password)
                End If
            End If
            Return New JavaScriptSerializer().Serialize(New With {.NeedAccountRegister = needAccountRegister, .Email = email, .Domain = domain, .Password = password})
        End Function

        ''' <summary>
        ''' Prefills the registration form from the manager record; every null column becomes an
        ''' empty string, which BankroTechAccountRegister then reports as missing.
        ''' </summary>
        Public Function GetManagerInfoForBankroTechRegister() As String Implements IExternalDataExchange.GetManagerInfoForBankroTechRegister
            Dim managerRow As ManagerDS.ManagerRow = ManagerBO.GetById(ManagerProcedureBO.GetByManProcId(CurrentState.ManProcId).ManagerProcedure(0).manager_id).Manager(0)
            Dim firstName As String = String.Empty
            Dim lastName As String = String.Empty
            Dim email As String = String.Empty
            Dim phone As String = String.Empty
            If Not managerRow.IsfirstnameNull() Then
                firstName = managerRow.firstname
            End If
            If Not managerRow.IslastnameNull() Then
                lastName = managerRow.lastname
            End If
            If Not managerRow.IsemailNull() Then
                email = managerRow.email
            End If
            If Not managerRow.IscelphoneNull() Then
                phone = managerRow.celphone
            End If
            Return New JavaScriptSerializer().Serialize(New With {.FirstName = firstName, .LastName = lastName, .Email = email, .Phone = phone})
        End Function

        ''' <summary>
        ''' Overwrites all three stored values with whatever the page sent; an empty password is
        ''' stored as it is, without encryption.
        ''' </summary>
        Public Sub SaveBankrotechAccountInfo(json As String) Implements IExternalDataExchange.SaveBankrotechAccountInfo
            Dim credentials As BankrotechCredentials = JsonConvert.DeserializeObject(Of BankrotechCredentials)(json)
            Dim managerDs As ManagerDS = ManagerBO.GetById(ManagerProcedureBO.GetByManProcId(CurrentState.ManProcId).ManagerProcedure(0).manager_id)
            Dim managerRow As ManagerDS.ManagerRow = managerDs.Manager(0)
            managerRow.bankrotech_domain = credentials.Domain
            managerRow.bankrotech_email = credentials.Email
            Dim password As String = credentials.Password
            If Not String.IsNullOrEmpty(password) Then
                password = Util.EncriptString(password)
            End If
            managerRow.bankrotech_password = password
            ManagerBO.Update(managerDs)
        End Sub

        ''' <summary>
        ''' The transfer is refused in local database mode before anything else. Otherwise this form
        ''' closes, a settings object is built from the current procedures, the reloaded user
        ''' options and license data, and the transfer dialog is shown modally.
        ''' </summary>
        Public Sub StartTransferData() Implements IExternalDataExchange.StartTransferData
            If Settings.Instance.IsLocalDB Then
                Alert.Warning(Me, "Обновление данных и фоновое обновление данных недоступно в автономном режиме. Для обновления данных перейдите в основной режим.")
                Return
            End If
            ' Closing first fires UnsubscribeEvents and RefreshOnClosed before the transfer
            ' starts.
            Me.Close()
            Dim procedures As List(Of ProcedureExchangeItem) = LoadProcedures()
            Dim shortInfos As List(Of DataTransferProcedureInfoShort) = ConvertToShortInfo(procedures)
            ' Read from the database instead of _userSettings, so options the page saved just
            ' before are included.
            Dim userSettings As UserDataExchangeSettings = LoadUserSettings()
            Dim transferSettings As New DataTransferSettings()
            transferSettings.GARTAROVersion = Settings.Instance.PRODUCT_VERSION_FULL.ToString()
            transferSettings.ManagerId = GartaroState.Manager_ID
            transferSettings.UserId = GartaroState.CurrentUser.Id
            transferSettings.SaveCourtDocs = True
            transferSettings.GetCourtDates = True
            transferSettings.AddEfirOutcomes = userSettings.AddEfirOutcomes
            transferSettings.DownloadEfrsbMessage = userSettings.DownloadEfrsbMessage
            transferSettings.ShouldSyncWithGoogleCalendar = userSettings.SendCourtDatesToGoogleCalendar
            transferSettings.ShouldSaveClaims = userSettings.ShouldSaveClaims
            transferSettings.SkipClaimsWithoutContactData = userSettings.SkipClaimsWithoutContactData
            transferSettings.DeleteContentAfterSync = userSettings.DeleteContentAfterSync
            transferSettings.ContentSyncPath = userSettings.ContentSyncPath
            transferSettings.Procedures = shortInfos
            transferSettings.Token = LicenseService.License.license_id
            transferSettings.ContractNumber = LicenseService.ContractNumber
            transferSettings.ProductEdition = GartaroState.ProductEdition
            transferSettings.SendKmForBidding = userSettings.SendKmForBidding
            transferSettings.IsSendDebtorsDebt = True
            ' Control persons are loaded only when the user enabled the option and the license has
            ' a current subscription by HasProbiliSubscription's date rule.
            transferSettings.LoadControlPersons = userSettings.LoadControlPersons AndAlso HasProbiliSubscription()
            Dim transferForm As GALRIRIX.GARTARO.CaseBook.DataTransferForm.DataTransferForm = Nothing
            ' The background option decides whether the dialog is built around the shared
            ' AutoDataTransferManager or given only the settings.
            If userSettings.IsUseBackground Then
                transferForm = New GALRIRIX.GARTARO.CaseBook.DataTransferForm.DataTransferForm(AutoDataTransferManager.Instance, transferSettings)
            Else
                transferForm = New GALRIRIX.GARTARO.CaseBook.DataTransferForm.DataTransferForm(transferSettings)
            End If
            Using transferForm
                transferForm.ShowDialog(Me)
            End Using
            ' A second refresh after the transfer dialog closes makes the main view show the
            ' transferred data.
            GARTAROBaseController.Instance.DoCommand("Refresh")
        End Sub

        Private Sub RefreshOnClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
            GARTAROBaseController.Instance.DoCommand("Refresh")
        End Sub

        ''' <summary>
        ''' A stored non-empty options string is returned unchanged; otherwise the page gets
        ''' defaults with assembly, court dates and trades sync all on.
        ''' </summary>
        Public Function GetSchedullerOptions() As String Implements IExternalDataExchange.GetSchedullerOptions
            Dim userDs As UserDS = UserBO.GetById(GartaroState.CurrentUser.Id)
            If userDs.User.Count > 0 AndAlso Not userDs.User(0).Isscheduller_optionsNull() Then
                Dim options As String = userDs.User(0).scheduller_options
                If Not String.IsNullOrEmpty(options) Then
                    Return options
                End If
            End If
            Return JsonConvert.SerializeObject(New SchedullerSettings() With {.SyncAssembly = True, .SyncCourtDates = True, .SyncTrades = True})
        End Function

        ''' <summary>
        ''' Starts a worker whose DoWork and RunWorkerCompleted handlers are removed again in
        ''' FormWorkerCompleted.
        ''' </summary>
        Private Sub RunFormWorker(args As BwFormArgs)
            _folderWorker = New BackgroundWorker()
            AddHandler _folderWorker.DoWork, AddressOf FormWorkerDoWork
            AddHandler _folderWorker.RunWorkerCompleted, AddressOf FormWorkerCompleted
            _folderWorker.RunWorkerAsync(args)
        End Sub

        ''' <summary>
        ''' The worker only lets OpenFolderDialog return a callback id to the page at once. Invoke
        ''' marshals the dialog onto the UI thread and blocks this worker until the dialog closes,
        ''' so e.Result is set before the worker completes.
        ''' </summary>
        Private Sub FormWorkerDoWork(sender As Object, e As DoWorkEventArgs)
            Dim formArgs As BwFormArgs = CType(e.Argument, BwFormArgs)
            Dim resultArgs As New BwFormArgs(formArgs.CallbackId, formArgs.FormName, formArgs.FormOperation, String.Empty)
            Dim selectedPath As String = String.Empty
            Try
                MyBase.Invoke(Sub()
                                  Select Case formArgs.FormName
                                      Case "OpenFolderDialog"
                                          Dim dialog As New FolderBrowserDialogEx()
                                          dialog.ShowEditbox = True
                                          dialog.Title = "Выбор папки"
                                          dialog.RootFolder = Environment.SpecialFolder.MyComputer
                                          ' Starts in the folder the page passed if it exists;
                                          ' otherwise in a fixed subfolder of the user profile if
                                          ' that exists, and otherwise in the profile folder
                                          ' itself.
                                          If Directory.Exists(formArgs.Data) Then
                                              dialog.SelectedPath = formArgs.Data
                                          Else
                                              Dim userProfile As String = Environment.GetEnvironmentVariable("USERPROFILE")
                                              Dim defaultPath As String = Path.Combine(userProfile, Path.Combine("YandexDisk", "ПАУ"))
                                              If Directory.Exists(defaultPath) Then
                                                  dialog.SelectedPath = defaultPath
                                              Else
                                                  dialog.SelectedPath = userProfile
                                              End If
                                          End If
                                          dialog.StartPosition = FormStartPosition.CenterParent
                                          ' Cancelling leaves selectedPath empty, so the page
                                          ' receives an empty string; an OK with no selection
                                          ' sends back the folder the page passed.
                                          If dialog.ShowDialog(Me) = DialogResult.OK Then
                                              If Not String.IsNullOrEmpty(dialog.SelectedPath) Then
                                                  selectedPath = dialog.SelectedPath
                                              Else
                                                  selectedPath = formArgs.Data
                                              End If
                                          End If
                                  End Select
                                  resultArgs.Data = selectedPath
                                  e.Result = resultArgs
                              End Sub)
            Catch ex As Exception
                ' Any exception while showing the dialog is sent to the page as the literal text
                ' "error" instead of a path.
                resultArgs.Data = "error"
                e.Result = resultArgs
            End Try
        End Sub

        ''' <summary>
        ''' Delivers the chosen path to the page's success callback under the id OpenFolderDialog
        ''' returned, unless the browser's handle is already gone; script errors are swallowed so
        ''' the handlers are still detached below.
        ''' </summary>
        Private Sub FormWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs)
            Try
                Dim resultArgs As BwFormArgs = CType(e.Result, BwFormArgs)
                If WebBrowser.IsHandleCreated Then
                    BrowserExtension.InvokeScript(WebBrowser, "window.externalObj.success", New Object() {resultArgs.CallbackId, resultArgs.Data})
                End If
            Catch ex As Exception
            End Try
            RemoveHandler _folderWorker.DoWork, AddressOf FormWorkerDoWork
            RemoveHandler _folderWorker.RunWorkerCompleted, AddressOf FormWorkerCompleted
            _folderWorker = Nothing
        End Sub

        ''' <summary>
        ''' Returns at once with a fresh callback id; the selected path arrives later through
        ''' window.externalObj.success with the same id.
        ''' </summary>
        Public Function OpenFolderDialog(folderPath As String) As String Implements IExternalDataExchange.OpenFolderDialog
            Dim callbackId As Guid = Guid.NewGuid()
            Dim args As New BwFormArgs(callbackId, "OpenFolderDialog", String.Empty, folderPath)
            RunFormWorker(args)
            Return callbackId.ToString()
        End Function

        ''' <summary>
        ''' An empty path counts as valid, meaning no folder chosen; because VB compares Nothing
        ''' equal to String.Empty, Nothing is also valid. Any other path must be an existing
        ''' directory.
        ''' </summary>
        Public Function ValidatePath(folderPath As String) As Boolean Implements IExternalDataExchange.ValidatePath
            Dim result As Boolean
            If folderPath = String.Empty Then
                result = True
            Else
                result = Directory.Exists(folderPath)
            End If
            Return result
        End Function

        Public Sub OnSaveBackgroundSettings() Implements IExternalDataExchange.OnSaveBackgroundSettings
            CType(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(DMStatisticSections.SaveBackgroundSettings)
        End Sub

        Public Sub OnSaveSyncPhotoPath() Implements IExternalDataExchange.OnSaveSyncPhotoPath
            CType(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(DMStatisticSections.SaveSyncPhotoPath)
        End Sub

        Public Sub OnSendKmForBiddingChecked() Implements IExternalDataExchange.OnSendKmForBiddingChecked
            CType(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(DMStatisticSections.SendKmForBidding)
        End Sub

        ''' <summary>
        ''' True only when the license has a subscription end date that parses and is today or
        ''' later: an end date of today gives True, yesterday gives False, and an unparsable date
        ''' gives False.
        ''' </summary>
        Public Function HasProbiliSubscription() As Boolean Implements IExternalDataExchange.HasProbiliSubscription
            If LicenseService.License IsNot Nothing AndAlso Not String.IsNullOrEmpty(LicenseService.License.probili_date_end) Then
                Dim endDate As Date = Date.MinValue
                If Date.TryParse(LicenseService.License.probili_date_end, endDate) Then
                    Return Date.Compare(endDate.Date, Date.Now.Date) >= 0
                End If
            End If
            Return False
        End Function

        Public Sub OpenRsitWithLoginPopup() Implements IExternalDataExchange.OpenRsitWithLoginPopup
            Dim url As String = InstructionUrlHelper.GetUrl(InstructionUrlIds.RsitLoginPopup)
            OpenUrl(url)
        End Sub

        Public Sub OpenProbiliSubscribeInstruction() Implements IExternalDataExchange.OpenProbiliSubscribeInstruction
            Dim url As String = InstructionUrlHelper.GetUrl(InstructionUrlIds.ProbiliSubscription)
            OpenUrl(url)
        End Sub

        ''' <summary>
        ''' Counts the manager's procedures that have registry sending to the data mart switched on,
        ''' from the list of procedures with data exchange.
        ''' </summary>
        Private Function CountDatamartProcedures() As Integer
            Dim ds As DataExchangeDS = DataExchangeBO.GetProceduresWithDataExchangeByManager(GartaroState.Manager_ID, Nothing)
            Dim count As Integer = 0
            For Each row As DataExchangeDS.DataExchangeRow In ds.DataExchange
                If row.is_use_data_mart Then
                    count += 1
                End If
            Next
            Return count
        End Function

        ''' <summary>
        ''' Tries the default shell handler first and returns on success; if that throws, the error
        ''' is logged and the URL is handed to iexplore.exe, whose own failure propagates to the
        ''' caller.
        ''' </summary>
        Private Sub OpenUrl(url As String)
            Try
                WinAPIWrapper.ShellExecute(url)
                Return
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при открытии сайта в браузере по умолчанию. URL: {0}, Сообщение об ошибке: {1}", url, ex.Message)
            End Try
            Process.Start("iexplore.exe", url)
        End Sub

        ''' <summary>
        ''' Builds the same nested shape as ProcedureExchangeItem.ToTuple, but directly from a row
        ''' and without OutcomeSourceType.
        ''' </summary>
        Private Function ToProcedureObject(row As DataExchangeDS.DataExchangeRow) As Object
            Return New With {
                .ManProcId = row.manproc_id.ToString(),
                .Procedure = New With {.DebtorName = row._debtor_name, .ProcedureType = row._procedure_type, .CaseNumber = row._case_number},
                .DatamartDataExchange = New With {.Registry = row.is_use_data_mart, .Report = row.is_use_data_mart_report, .KM = row.is_use_data_mart_km, .RTT = row.is_use_data_mart_rtt},
                .BankroTechDataExchange = row.is_use_access_available,
                .SendKmForBidding = row.send_km_for_bidding}
        End Function

        ''' <summary>
        ''' Maps each page-level item to the short info the transfer uses, one to one and in the
        ''' same order.
        ''' </summary>
        Private Function ConvertToShortInfo(procedures As List(Of ProcedureExchangeItem)) As List(Of DataTransferProcedureInfoShort)
            Dim result As New List(Of DataTransferProcedureInfoShort)
            For Each item As ProcedureExchangeItem In procedures
                Dim info As New DataTransferProcedureInfoShort()
                info.AllowCTB = item._isUseAccessAvailable
                info.AllowSendKmToDatamart = item._isUseDatamartKm
                info.AllowSendRegistryToDatamart = item._isUseDatamartRegistry
                info.AllowSendReportToDatamart = item._isUseDatamartReport
                info.AllowSendRttToDatamart = item._isUseDatamartRtt
                info.ManProcID = New Guid(item._manProcId)
                ' Only outcome source type 1 marks the debtor as payer: a value of 1 gives True,
                ' and 0 or 2 gives False.
                info.IsDeptorPayer = item._outcomeSourceType = 1
                info.SendKmForBidding = item._sendKmForBidding
                result.Add(info)
            Next
            Return result
        End Function

        ''' <summary>
        ''' Lists the manager's procedures for the page. In enterprise mode only procedures in
        ''' project groups the user can reach at permission level 3 are kept; the list is then
        ''' sorted by title, and procedures whose license state is read-only are removed.
        ''' </summary>
        Private Function LoadProcedures() As List(Of ProcedureExchangeItem)
            Dim ds As DataExchangeDS = DataExchangeBO.GetProcedureListByManagerId(GartaroState.Manager_ID, Nothing)
            Dim result As New List(Of ProcedureExchangeItem)
            Dim availableProcedureIds As New List(Of Guid)
            ' Outside enterprise mode the id list stays empty and the filter below lets every row
            ' through.
            If GALRIRIX.GARTARO.Common.Common.g_IsEnterprise Then
                Dim permissionLevel As Integer = 3
                Dim permissionController As New UserPermissionController(DB.g_Connection)
                Dim projectGroups As List(Of ProjectGroup) = permissionController.GetAvailableProjectGroup(GartaroState.CurrentUser, permissionLevel)
                availableProcedureIds = permissionController.GetAvailableProceduresIdByProjectGroupList(projectGroups)
            End If
            If ds.DataExchange.Count > 0 Then
                result.AddRange(ds.DataExchange.Where(Function(row)
                                                          If GALRIRIX.GARTARO.Common.Common.g_IsEnterprise Then
                                                              Return availableProcedureIds.Contains(row.manproc_id)
                                                          Else
                                                              Return True
                                                          End If
                                                      End Function).Select(Function(row) New ProcedureExchangeItem(row)))
                ' Sorting happens before the read-only filter, and the filter keeps the remaining
                ' order.
                result.Sort(New ProcedureTitleComparer())
            End If
            result = result.Where(Function(item) Not (LicenseChecker.GetProcedureState(New Guid(item._manProcId)) = ValidationState.ReadOnlyState)).ToList()
            Return result
        End Function

        ''' <summary>
        ''' Snapshot of one procedure row; its public fields feed both the JSON sent to the page and
        ''' the short info used for transfers.
        ''' </summary>
        Private Class ProcedureExchangeItem
            Public _manProcId As String
            Public _debtorName As String
            Public _procedureType As String
            Public _caseNumber As String
            Public _isUseDatamartRegistry As Boolean
            Public _isUseDatamartReport As Boolean
            Public _isUseDatamartKm As Boolean
            Public _isUseDatamartRtt As Boolean
            Public _isUseAccessAvailable As Boolean
            Public _outcomeSourceType As Integer
            Public _sendKmForBidding As Boolean

            Public Function ToTuple() As Object
                Return New With {
                    .ManProcId = _manProcId,
                    .Procedure = New With {.DebtorName = _debtorName, .ProcedureType = _procedureType, .CaseNumber = _caseNumber},
                    .DatamartDataExchange = New With {.Registry = _isUseDatamartRegistry, .Report = _isUseDatamartReport, .KM = _isUseDatamartKm, .RTT = _isUseDatamartRtt},
                    .BankroTechDataExchange = _isUseAccessAvailable,
                    .OutcomeSourceType = _outcomeSourceType,
                    .SendKmForBidding = _sendKmForBidding}
            End Function

            ''' <summary>
            ''' Sort key for ProcedureTitleComparer: a debtor "Alpha" in procedure type "X" gives
            ''' "Alpha, X", so procedures group by debtor name first.
            ''' </summary>
            Public ReadOnly Property Title As String
                Get
                    Return _debtorName & ", " & _procedureType
                End Get
            End Property

            Public Sub New(row As DataExchangeDS.DataExchangeRow)
                _manProcId = row.manproc_id.ToString()
                _debtorName = row._debtor_name
                _procedureType = row._procedure_type
                _caseNumber = row._case_number
                _isUseDatamartRegistry = row.is_use_data_mart
                _isUseDatamartReport = row.is_use_data_mart_report
                _isUseDatamartKm = row.is_use_data_mart_km
                _isUseDatamartRtt = row.is_use_data_mart_rtt
                _isUseAccessAvailable = row.is_use_access_available
                _outcomeSourceType = row.outcome_source_type
                _sendKmForBidding = row.send_km_for_bidding
            End Sub
        End Class

        ''' <summary>
        ''' String.Compare without options compares with the current culture, so title order follows
        ''' the user's locale.
        ''' </summary>
        Private Class ProcedureTitleComparer
            Implements IComparer(Of ProcedureExchangeItem)

            Public Function Compare(x As ProcedureExchangeItem, y As ProcedureExchangeItem) As Integer Implements IComparer(Of ProcedureExchangeItem).Compare
                Return String.Compare(x.Title, y.Title)
            End Function
        End Class

        ''' <summary>
        ''' Shape of the credentials JSON posted by the page to SaveBankrotechAccountInfo.
        ''' </summary>
        Private Class BankrotechCredentials
            Public Property Email As String
            Public Property Domain As String
            Public Property Password As String
        End Class

        ''' <summary>
        ''' Dates are kept as preformatted strings so the sort in GetDataExchangeLogs and the page's
        ''' display use the same text.
        ''' </summary>
        Private Class DataExchangeLogEntry
            Public Property Filepath As String
            Public Property Description As String
            Public Property StartDate As String
            Public Property FinishDate As String
            Public Property IsStartedByTimer As Boolean
            Public Property Username As String
        End Class

        ''' <summary>
        ''' Both flags default to False, which is what the page receives when no acceptance is
        ''' stored.
        ''' </summary>
        Private Class OfferAcceptanceData
            Public Property IsAcceptDatamart As Boolean
            Public Property IsAcceptAccess As Boolean
        End Class

    End Class

End Namespace
