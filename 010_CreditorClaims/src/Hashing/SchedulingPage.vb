' Hosts the planning section in an embedded browser and serves its script: the page calls this
' object's public methods and exchanges JSON strings with them for procedures, tasks, holidays,
' users and settings. LoadView must run first, because it loads the procedure rows, the work
' calendar and the per-user Google Calendar client that the later calls read. Task edits and
' deletions go to the business layer, and a deletion can also remove the matching Google event. A
' Google Calendar sync runs on a background worker: sync events become progress messages, and
' completion calls back into the page script with the run id. Export builds a row table under a
' fixed header from one of four filter cases and writes it as Excel or CSV into the current
' manager's folder.
Imports System.ComponentModel
Imports System.Web.Script.Serialization
Imports GARTARO.Data.CS.UserPermission
Imports GARTARO.Domain
Imports GARTARO.Domain.Enums
Imports GARTARO.UserPermission
Imports App.Mail
Imports Cases
Imports CreditorClaims
Imports log4net
Imports Newtonsoft.Json
Imports GALRIRIX.GARTARO.Analytics
Imports GALRIRIX.GARTARO.Analytics.GoogleCalendarAPI
Imports GALRIRIX.GARTARO.Analytics.GoogleCalendarAPI.Models
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Common.CS
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Domain.Appointments
Imports GALRIRIX.GARTARO.Domain.Procedures
Imports GALRIRIX.GARTARO.Interop.GoogleCalendarSync
Imports GALRIRIX.GARTARO.SharpUtils
Imports GALRIRIX.GARTARO.SharpUtils.Actions
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.WebForms
Imports GALRIRIX.GARTARO.WebForms.Browsers
Imports GALRIRIX.GARTARO.WebForms.Helpers
Imports GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Scheduller

Namespace Hashing

    Public Class SchedulingPage
        Inherits BrowserContentView
        Implements ISchedullerExternal
        Implements IUserPermissionChecker

#Region " Fields "

        ''' <summary>
        ''' Procedure rows loaded in LoadView: every procedure in enterprise mode, otherwise only
        ''' the current manager's. GetProcedures lists these rows, and the period and month
        ''' appointment queries receive them, so those calls depend on LoadView having run.
        ''' </summary>
        Private _arData As ManagerProcedureDS
        ''' <summary>
        ''' Created in LoadView from the configured root folder; GetHolidaysByDate looks a year up
        ''' in it and gets -1 when no calendar exists for that year.
        ''' </summary>
        Private m_workCalendarManager As WorkCalendarManager

        ''' <summary>
        ''' Google Calendar client for the current user, made in LoadView; used for attach, detach,
        ''' the attachment check and removing an event when a task is deleted.
        ''' </summary>
        Private _googleCalendarClient As GoogleCalendarClient

        ' Асинхронная синхронизация
        Private _backgroundWorker As BackgroundWorker
        ''' <summary>
        ''' Sync engine created on the worker thread for each run and set back to Nothing when the
        ''' run completes; Release cancels it if the page is disposed while a run is still in
        ''' progress.
        ''' </summary>
        Private _googleCalendarSync As GoogleCalendarSync
        ' The running sync's id, for the page's fail callback when DoWork throws.
        Private _syncId As Guid

        ''' <summary>
        ''' Analytics category for every Google Calendar event sent from this page; the attach and
        ''' detach texts below go out as the label with the action "Click", and the sync text is
        ''' handed to the sync engine as its source label.
        ''' </summary>
        Private Const GA_CATEGORY As String = "Google Календарь"
        Private Const GA_ACTION_ATTACH As String = "Привязать к Google Календарю"
        Private Const GA_ACTION_DETACH As String = "Отвязать от Google Календаря"
        Private Const GA_ACTION_SYNC_SOURCE As String = "Синхронизация - запуск из раздела Планирование"

#End Region

        ''' <summary>
        ''' Application state read from the global controller, which this property casts to the main
        ''' menu controller; the selected debtor, procedure and project group used on this page come
        ''' from here.
        ''' </summary>
        Private ReadOnly Property AppState As GartaroState
            Get
                Return CType(GARTAROBaseController.Instance, MainMenuController).GARTAROState
            End Get
        End Property

        ''' <summary>
        ''' Loads the data that the script-facing methods rely on, then shows the planning page only
        ''' when a debtor, a procedure and a manager procedure are all selected in the application
        ''' state. If any of the three ids is empty, the browser is hidden and neither the base load
        ''' nor the toolbar setup runs, but the data and clients above are still created.
        ''' </summary>
        Public Overrides Sub LoadView(reload As Boolean)

            ' Enterprise mode reads every procedure row; otherwise the set is limited to the
            ' current manager.
            If Common.g_IsEnterprise Then
                _arData = ManagerProcedureBO.GetAll(CType(Nothing, IDbConnection))
            Else
                _arData = ManagerProcedureBO.GetByManagerId(GartaroState.Manager_ID, CType(Nothing, IDbTransaction))
            End If

            m_workCalendarManager = New WorkCalendarManager(Settings.Instance.AConnectedFMRoot)

            _googleCalendarClient = New GoogleCalendarClient(GartaroState.CurrentUser.Id)

            ' Exposing this object to the page script lets its JavaScript call the public methods
            ' of this class; this is set before navigation starts.
            _browser.ObjectForScripting = Me

            If AppState.DebtorID <> Guid.Empty AndAlso AppState.ManProcId <> Guid.Empty AndAlso AppState.ProcedureID <> Guid.Empty Then
                _browser.Visible = True
                _browser.Navigate(PathHelper.PlanningSectionPath)
                MyBase.LoadView(reload)
                InitToolbar()
            Else
                _browser.Visible = False
            End If
        End Sub

#Region "Override"

        ''' <summary>
        ''' The getter always returns the shared scheduler controller instance, while a value
        ''' assigned here is only stored in the base class.
        ''' </summary>
        Public Overrides Property Controller As IController
            Get
                Return Cases.SchedullerController.SchedullerControllerInstance
            End Get
            Set(value As IController)
                MyBase.Controller = value
            End Set
        End Property

        ''' <summary>
        ''' Typed view of Controller; the cast matches because the getter above returns the
        ''' scheduler controller.
        ''' </summary>
        Private ReadOnly Property SchedullerController As SchedullerController
            Get
                Return CType(Controller, SchedullerController)
            End Get
        End Property

        ''' <summary>
        ''' Each read builds a new scheduler state snapshot from this page.
        ''' </summary>
        Protected Overrides ReadOnly Property CurrentState As GridViewState
            Get
                Return New SchedullerState(Me)
            End Get
        End Property

        ''' <summary>
        ''' Returns the stored State cast to the scheduler state type; a State of another type makes
        ''' the cast throw.
        ''' </summary>
        Public Overrides ReadOnly Property ContentViewState As GridViewState
            Get
                Return CType(State, SchedullerState)
            End Get
        End Property

        ''' <summary>
        ''' This page reports an empty name and empty content, and its save hook below does nothing.
        ''' </summary>
        Public Overrides Function GetViewName() As String
            Return String.Empty
        End Function

        Public Overrides Function GetViewContent() As String
            Return String.Empty
        End Function

        Public Overrides Sub SaveToGARTARO(val As String)
        End Sub

        ''' <summary>
        ''' Logger for this class, returned and replaced through the Log property override.
        ''' </summary>
        Private _log As ILog = LogManager.GetLogger(GetType(SchedulingPage))

        Protected Overrides Property Log() As ILog
            Get
                Return _log
            End Get
            Set(value As ILog)
                _log = value
            End Set
        End Property

#End Region

#Region "ISchedullerExternal"

#Region "Procedures"
        ''' <summary>
        ''' Получение списка процедур
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetProcedures() As String Implements ISchedullerExternal.GetProcedures

            ' Id of the procedure currently selected in the application; the matching entry is
            ' flagged IsSelected so the page can highlight it.
            Dim selectedManProcId As Guid = CType(GARTAROBaseController.Instance, MainMenuController).GARTAROState.ManProcId
            ' Stays Nothing outside enterprise mode, and Nothing means the loop below applies no
            ' permission filter.
            Dim avalibleProceduresId As List(Of Guid) = Nothing

            If Common.g_IsEnterprise Then
                Dim permissionController As New UserPermissionController(DB.g_Connection)

                ' In enterprise mode only procedures in project groups the current user may read
                ' are listed: the readable groups are fetched first and then mapped to procedure
                ' ids.
                Dim availableProjectGroup = permissionController.GetAvailableProjectGroup(GartaroState.CurrentUser, OperationPermission.Read)
                avalibleProceduresId = permissionController.GetAvailableProceduresIdByProjectGroupList(availableProjectGroup)
            End If


            Dim managerProcedureList = New List(Of InternalProcedureInfo)
            For Each mp As ManagerProcedureDS.ManagerProcedureRow In _arData.ManagerProcedure
                ' Rows whose id is not in the permitted list are skipped; sorting happens after
                ' the loop.
                If Not IsNothing(avalibleProceduresId) AndAlso Not avalibleProceduresId.Contains(mp.manproc_id) Then
                    Continue For
                End If

                ' Order number and order date are sent as empty strings; the nullable columns
                ' below are copied only when set, so a null column leaves the property at its
                ' default.
                Dim procedureInfo = New InternalProcedureInfo() With {
                    .ManProcID = mp.manproc_id,
                    .Debtor = mp.d_name,
                    .ManagerID = mp.manager_id,
                    .OrderNumber = "",
                    .OrderDate = "",
                    .IsClosed = mp.closed
                }

                With procedureInfo
                    If Not mp.Isnext_session_dateNull Then
                        .NextSessionDate = mp.next_session_date
                    End If
                    ' Session time is always sent as 00:00, whatever the session date.
                    .NextSessionTimeHours = 0
                    .NextSessionTimeMinutes = 0
                    If Not mp.Isprocedure_finishNull Then
                        .FinishDate = mp.procedure_finish
                    End If
                    If Not mp.Isproc_start_resoluteNull Then
                        .ResolutionDate = mp.proc_start_resolute
                    End If
                    .ProcedureType = mp.procedure_id
                    ' Combines the name and the short name, for example name "Наблюдение" with
                    ' short name "Н" gives "Наблюдение (Н)".
                    .ProcedureTpl = String.Format("{0} ({1})", mp.p_name, mp.p_shortname)
                    If Not mp.Isassigned_manager_dateNull Then
                        .ResolutioManagerAssignDatenDate = mp.assigned_manager_date
                    End If
                    If selectedManProcId = mp.manproc_id Then
                        .IsSelected = True
                    Else
                        .IsSelected = False
                    End If
                End With

                managerProcedureList.Add(procedureInfo)
            Next
            ' Sorted by Title with the comparer below before serializing, so the page receives the
            ' list in that order.
            managerProcedureList.Sort(New ProcedureTitleComparer())

            ' JavaScriptSerializer turns the list into a JSON array; with no permitted rows the
            ' result is "[]".
            Return (New JavaScriptSerializer()).Serialize(managerProcedureList)
        End Function


        ''' <summary>
        ''' Orders procedure entries by Title using the culture-sensitive String.Compare; a null
        ''' Title sorts before any text.
        ''' </summary>
        Private Class ProcedureTitleComparer
            Implements IComparer(Of InternalProcedureInfo)

            Public Function Compare(x As InternalProcedureInfo, y As InternalProcedureInfo) As Integer Implements IComparer(Of InternalProcedureInfo).Compare
                Return String.Compare(x.Title, y.Title)
            End Function

        End Class

        Private Class PersonName
            Public Property ID As Guid
            Public Property LastName As String
            Public Property FirstName As String
            Public Property MiddleName As String
        End Class

        ''' <summary>
        ''' Passed into the worker as its argument with an empty message and returned as its result
        ''' with the sync outcome, so the completion handler knows which run's id to report.
        ''' </summary>
        Private Structure SyncState
            Public Id As Guid
            Public ResultMessage As String

            Public Sub New(syncId As Guid, message As String)
                Me.Id = syncId
                ResultMessage = message
            End Sub
        End Structure

#End Region


#Region "Appointments"
        ''' <summary>
        ''' Запрос мероприятий по указанным годам
        ''' </summary>
        ''' <param name="years"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetAppointmentsForPeriod(years As String) As String Implements ISchedullerExternal.GetAppointmentsForPeriod
            ' Expects a JSON object with startDate and finishDate; if either key is missing the
            ' answer is "[]".
            Dim json As String
            Dim js As JavaScriptSerializer = New JavaScriptSerializer()
            ' DeserializeObject returns a JSON object as a string-keyed dictionary; its values are
            ' converted to Date on assignment below, so a value that is not a date makes the
            ' conversion throw.
            Dim arg As Dictionary(Of String, Object) = js.DeserializeObject(years)
            If arg.ContainsKey("startDate") AndAlso arg.ContainsKey("finishDate") Then
                Dim dateFrom As Date = arg("startDate")
                Dim dateTo As Date = arg("finishDate")

                ' Only when both bounds fall exactly at midnight is the finish moved to 23:59 of
                ' its own day, so a whole-day range includes its last day: a finish of 00:00
                ' becomes 23:59 on the same day. If the start carries a time of day, the finish is
                ' used as given.
                If dateFrom.TimeOfDay.TotalSeconds = 0 Then
                    If dateTo.TimeOfDay.TotalSeconds = 0 Then
                        dateTo = dateTo.AddDays(1).AddMinutes(-1)
                    End If
                End If


                ' Appointments are limited to the procedure rows loaded in LoadView; a null result
                ' and an empty one are both sent as "[]".
                Dim appointments As List(Of Appointment) = AppointmentBO.GetAppointmentsForPeriod(dateFrom, dateTo, _arData, Nothing)
                If appointments Is Nothing OrElse appointments.Count = 0 Then
                    json = "[]"
                Else
                    json = js.Serialize(appointments)
                End If
            Else
                json = "[]"
            End If

            Return json

        End Function

        ''' <summary>
        ''' изменение состояние(вкл/откл) посылки всех задача в Google календарь
        '''  по умолчанию 1 - включено
        ''' </summary>
        ''' <param name="onType"></param>
        ''' <remarks></remarks>
        Public Sub SetSendToGoogleCalendarAll(onType As String) Implements ISchedullerExternal.SetSendToGoogleCalendarAll
            ' The argument is a JSON literal: "true" turns sending on for all appointments and
            ' "false" turns it off; anything that is not a JSON boolean makes Deserialize throw.
            Dim sendToGoogleCalendarValue As Boolean = (New JavaScriptSerializer()).Deserialize(Of Boolean)(onType)
            AppointmentBO.UpdateSendToGoogleCalendarAll(sendToGoogleCalendarValue)
        End Sub

#Region "GoogleCalendar"
        ''' <summary>
        ''' Logout runs before the analytics call, so a failure while reporting the detach is only
        ''' logged and does not affect the logout.
        ''' </summary>
        Public Sub GoogleCalendarLogout() Implements ISchedullerExternal.GoogleCalendarLogout

            _googleCalendarClient.Logout()

            Try
                Dim ga As New GoogleAnalytics()
                Dim action = "Click"
                ga.SendAction(GA_CATEGORY, action, GA_ACTION_DETACH)
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при синхронизации GA: {0}", ex)
            End Try

        End Sub

        ''' <summary>
        ''' Tells the page whether the client currently holds an authorization for the user.
        ''' </summary>
        Public Function CheckGoogleCalendarAttach() As Boolean Implements ISchedullerExternal.CheckGoogleCalendarAttach
            Return _googleCalendarClient.IsAuthorized()
        End Function

        ''' <summary>
        ''' OnClick event handler for binding to Google calendar
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub AttachToGoogleCalendar() Implements ISchedullerExternal.AttachToGoogleCalendar
            ' Analytics and the usage statistic are sent only when Login reports success; their
            ' failures are logged and swallowed, so the attach itself stands.
            If _googleCalendarClient.Login() Then
                Try
                    Dim ga As New GoogleAnalytics()
                    Dim action = "Click"
                    ga.SendAction(GA_CATEGORY, action, GA_ACTION_ATTACH)
                    CType(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(Interop.Datamart.DMStatisticSections.ds_sg_google_calendar_bind)
                Catch ex As Exception
                    _log.ErrorFormat("Ошибка при синхронизации GA: {0}", ex)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Синхронизация событий ДМ-Премиум - Google-календарь
        ''' </summary>
        ''' <remarks></remarks>
        Public Function SyncWithGoogleCalendar() As String Implements ISchedullerExternal.SyncWithGoogleCalendar

            ' Shows the progress window before the worker starts, and returns the run id at once
            ' while the sync continues in the background; the page later receives the same id in
            ' window.externalObj.success or fail, which lets it match that callback to this call.
            Progress.Start(AppState.MainForm, "Синхронизация с Google календарём", "Загружаем события из Google календаря..", True)

            ' A new worker is created for each run; its progress and completion events are raised
            ' on the thread that started it, where the progress window and the browser can be
            ' updated.
            _backgroundWorker = New BackgroundWorker()
            _backgroundWorker.WorkerReportsProgress = True
            Dim syncId = Guid.NewGuid()
            _syncId = syncId

            AddHandler _backgroundWorker.DoWork, AddressOf _backgroundWorker_DoWork
            AddHandler _backgroundWorker.RunWorkerCompleted, AddressOf _backgroundWorker_RunWorkerCompleted
            AddHandler _backgroundWorker.ProgressChanged, AddressOf _backgroundWorker_ProgressChanged
            ' The F5 key handler is attached only for the duration of the run and is removed in
            ' the completion handler or in Release.
            AddHandler _browser.PreviewKeyDown, AddressOf _view_PreviewKeyDown

            ' The sync state carries the id into DoWork with an empty message; DoWork returns a
            ' new state with the same id and the sync result.
            _backgroundWorker.RunWorkerAsync(New SyncState(syncId, String.Empty))

            Return syncId.ToString()
        End Function

        ''' <summary>
        ''' Runs on a worker thread: it builds the sync engine for the current user, wires the
        ''' engine's events to ReportProgress and runs the sync. The handlers are attached before
        ''' DoSync and removed in Finally, so they are detached whether the sync returns or throws;
        ''' an exception is left to propagate so that it reaches the completion handler as e.Error.
        ''' </summary>
        Private Sub _backgroundWorker_DoWork(sender As Object, e As DoWorkEventArgs)

            Dim resultArg As SyncState

            resultArg = DirectCast(e.Argument, SyncState)

            Dim syncId = resultArg.Id
            _googleCalendarSync = New GoogleCalendarSync(GartaroState.CurrentUser.Id)
            _googleCalendarSync.SyncSourceForGA = GA_ACTION_SYNC_SOURCE

            AddHandler _googleCalendarSync.DownloadEnded, AddressOf _googleCalendarSync_DownloadEnded
            AddHandler _googleCalendarSync.SendingStarted, AddressOf _googleCalendarSync_SendingStarted
            ' Downloads, sends and updates of single events share one handler that reports the
            ' appointment's description and time.
            AddHandler _googleCalendarSync.DownloadedFromGoogle, AddressOf _googleCalendarSync_AppointmentSynced
            AddHandler _googleCalendarSync.SentToGoogle, AddressOf _googleCalendarSync_AppointmentSynced
            AddHandler _googleCalendarSync.UpdateStarted, AddressOf _googleCalendarSync_UpdateStarted
            AddHandler _googleCalendarSync.UpdateFinished, AddressOf _googleCalendarSync_UpdateFinished
            AddHandler _googleCalendarSync.UpdatedGoogleEvent, AddressOf _googleCalendarSync_AppointmentSynced
            Try
                Dim synchronizationResult As String = _googleCalendarSync.DoSync(False)

                e.Result = New SyncState(syncId, synchronizationResult)
            Finally
                RemoveHandler _googleCalendarSync.DownloadEnded, AddressOf _googleCalendarSync_DownloadEnded
                RemoveHandler _googleCalendarSync.SendingStarted, AddressOf _googleCalendarSync_SendingStarted
                RemoveHandler _googleCalendarSync.DownloadedFromGoogle, AddressOf _googleCalendarSync_AppointmentSynced
                RemoveHandler _googleCalendarSync.SentToGoogle, AddressOf _googleCalendarSync_AppointmentSynced
                RemoveHandler _googleCalendarSync.UpdateStarted, AddressOf _googleCalendarSync_UpdateStarted
                RemoveHandler _googleCalendarSync.UpdateFinished, AddressOf _googleCalendarSync_UpdateFinished
                RemoveHandler _googleCalendarSync.UpdatedGoogleEvent, AddressOf _googleCalendarSync_AppointmentSynced
            End Try
        End Sub

        ''' <summary>
        ''' Runs on the starting thread for each ReportProgress call and shows the message text;
        ''' reports without a message are ignored, and the percentage is always 0, so it is not
        ''' read.
        ''' </summary>
        Private Sub _backgroundWorker_ProgressChanged(sender As Object, e As ProgressChangedEventArgs)
            If Not e.UserState Is Nothing Then
                Progress.ShowMessage(e.UserState.ToString())
            End If
        End Sub


        ''' <summary>
        ''' Closes the progress window first, then calls back into the page script. On success it
        ''' passes the run id and the result message from DoWork. On failure it passes the id kept
        ''' in _syncId and the exception message, because reading e.Result throws when e.Error is
        ''' set. It then detaches every handler and clears both fields, so a later Release finds no
        ''' running sync.
        ''' </summary>
        Private Sub _backgroundWorker_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs)

            Progress.ShowMessage("..закончили отправку событий в Google календарь")
            Progress.CloseP()


            If e.Error Is Nothing Then
                Dim resultArg = DirectCast(e.Result, SyncState)

                _browser.InvokeScript("window.externalObj.success", resultArg.Id, resultArg.ResultMessage)
            Else
                _log.ErrorFormat("Ошибка при синхронизации с Google календарём: {0}", e.Error)
                _browser.InvokeScript("window.externalObj.fail", _syncId, e.Error.Message)
            End If

            RemoveHandler _backgroundWorker.DoWork, AddressOf _backgroundWorker_DoWork
            RemoveHandler _backgroundWorker.RunWorkerCompleted, AddressOf _backgroundWorker_RunWorkerCompleted
            RemoveHandler _backgroundWorker.ProgressChanged, AddressOf _backgroundWorker_ProgressChanged
            RemoveHandler _browser.PreviewKeyDown, AddressOf _view_PreviewKeyDown

            _backgroundWorker = Nothing
            _googleCalendarSync = Nothing
        End Sub

        ''' <summary>
        ''' Each sync engine event becomes a progress message; these handlers run on the worker
        ''' thread, and ReportProgress passes the text to the starting thread for display.
        ''' </summary>
        Private Sub _googleCalendarSync_DownloadEnded()
            _backgroundWorker.ReportProgress(0, "..закончили загрузку событий из Google календаря")
        End Sub

        Private Sub _googleCalendarSync_SendingStarted()
            _backgroundWorker.ReportProgress(0, "Отправляем события в Google календарь..")
        End Sub

        Private Sub _googleCalendarSync_UpdateStarted()
            _backgroundWorker.ReportProgress(0, "Начало обновления событий Google календаря..")
        End Sub

        Private Sub _googleCalendarSync_UpdateFinished()
            _backgroundWorker.ReportProgress(0, "..окончание обновления событий Google календаря")
        End Sub

        ''' <summary>
        ''' Message format: "&gt; ", the short description, " - ", then the start as day.month.year
        ''' and 24-hour hours:minutes.
        ''' </summary>
        Private Sub _googleCalendarSync_AppointmentSynced(appointment As Appointment)
            Dim message = String.Format("> {0} - {1}", appointment.ShortDescription, appointment.AppointmentDate.ToString("dd.MM.yyyy HH:mm"))
            _backgroundWorker.ReportProgress(0, message)
        End Sub

        ''' <summary>
        ''' Настрйки синхронизации с Google Календарем.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetSchedullerOptions() As String Implements ISchedullerExternal.GetSchedullerOptions
            ' Returns the user's stored options JSON unchanged when the user row exists and the
            ' column is neither null nor empty.
            Dim dClientSettings As UserDS = UserBO.GetById(GartaroState.CurrentUser.Id)
            If (dClientSettings.User.Count > 0 AndAlso Not dClientSettings.User(0).Isscheduller_optionsNull) Then
                Dim options As String = dClientSettings.User(0).scheduller_options
                If (Not String.IsNullOrEmpty(options)) Then
                    Return options
                End If
            End If

            ' Fallback when nothing is stored: default settings with all three sync flags turned
            ' on, serialized with Json.NET.
            Return JsonConvert.SerializeObject(New SchedullerSettings() With {.SyncAssembly = True, .SyncCourtDates = True, .SyncTrades = True})
        End Function

#End Region

#End Region


        ''' <summary>
        ''' Month query over the procedure rows loaded in LoadView; a null result and an empty one
        ''' both return "[]".
        ''' </summary>
        Public Function GetAppointmentsForMonth(year As Integer, month As Integer) As String Implements ISchedullerExternal.GetAppointmentsForMonth

            Dim appointments As List(Of Appointment) = AppointmentBO.GetAppointmentsForMonth(year, month, _arData, Nothing)
            If Not appointments Is Nothing AndAlso appointments.Count > 0 Then
                Return (New JavaScriptSerializer()).Serialize(appointments)
            End If

            Return "[]"
        End Function

        Public Function GetAppointmentForDate(data As String) As String Implements ISchedullerExternal.GetAppointmentForDate
            Try
                AppointmentBO.GetAppointmentsForDate(Nothing, Nothing)

            Catch ex As Exception
            End Try
            Return String.Empty
        End Function

        ''' <summary>
        ''' Updates the action linked to the appointment and returns the appointment's own id; any
        ''' failure is rethrown as a BOException with the original as its inner exception.
        ''' </summary>
        Public Function UpdateAppointmentAction(appointment As Appointment) As Guid
            Try
                AppointmentBO.UpdateActionByAppointment(appointment)

                Return appointment.ID
            Catch ex As Exception
                Throw New BOException("Ошибка при обновлении данных по мероприятию", ex)
            End Try
        End Function

        ''' <summary>
        ''' Takes an appointment as JSON and stamps UpdatedDate with the local time. For an
        ''' appointment of type Action it first updates the linked action and sets that action's
        ''' done state from the Done flag, keyed by the procedure id and RefID. The appointment row
        ''' itself is saved for every type. Any failure is wrapped in a BOException, so it reaches
        ''' the calling script.
        ''' </summary>
        Public Sub UpdateTask(json As String) Implements ISchedullerExternal.UpdateTask
            Try
                Dim js As JavaScriptSerializer = New JavaScriptSerializer()

                Dim appointment = js.Deserialize(Of Appointment)(json)

                appointment.UpdatedDate = DateTime.Now

                Dim done As Boolean = appointment.Done
                If appointment.Type = AppointmentTypeEnum.Action Then
                    UpdateAppointmentAction(appointment)
                    ActionStatusBO.ChangeToDoneAction(appointment.ManProcID, appointment.RefID, done, DateTime.Now)
                End If
                AppointmentBO.UpdateAppointment(appointment)
                CType(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(Interop.Datamart.DMStatisticSections.ds_sg_event_done)
            Catch ex As Exception
                Throw New BOException("Ошибка при обновлении данных по мероприятию", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Обновлюем состояние прочтения мероприятия
        ''' </summary>
        ''' <param name="json"></param>
        ''' <remarks></remarks>
        Public Sub UpdateTaskReadStatus(json As String) Implements ISchedullerExternal.UpdateTaskReadStatus
            ' The JSON must hold both "id" and "isUnread", for example
            ' {"id":"…","isUnread":false}; a missing key throws inside the Try and reaches the
            ' caller wrapped in the outer exception. The id must be a Guid string, and isUnread is
            ' read through ToString, so a JSON false becomes "False" and parses to False.
            Try
                Dim js As JavaScriptSerializer = New JavaScriptSerializer()
                Dim options = js.Deserialize(Of Dictionary(Of String, Object))(json)
                If Not options.ContainsKey("id") OrElse Not options.ContainsKey("isUnread") Then
                    Throw New Exception("Неверные входные данные")
                End If

                Dim appointmentId = New Guid(options.Item("id").ToString())
                Dim isUnread = Boolean.Parse(options.Item("isUnread").ToString())

                AppointmentBO.UpdateAppointmentReadStatus(appointmentId, isUnread)
            Catch ex As Exception
                Throw New Exception("Ошибка при обновлении данных признака определяющего были ли прочитаны сведения по мероприятию загруженному из Google", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Builds a new appointment from TaskCreate JSON read with Json.NET, and saves it as an
        ''' unread, not-done item of type Appointment with no debtor, reference or Google event id.
        ''' A missing begin date falls back to the current time, and the end date is stored as the
        ''' nullable value taken from the input. The history starts with one item for the current
        ''' user. A failure anywhere is rethrown as a BOException.
        ''' </summary>
        Public Sub CreateNewTask(json As String) Implements ISchedullerExternal.CreateNewTask

            Try
                Dim appointmentInfo As TaskCreate = JsonConvert.DeserializeObject(Of TaskCreate)(json)

                Dim beginDate = Date.Now
                If appointmentInfo.BeginDate.HasValue Then
                    beginDate = appointmentInfo.BeginDate
                End If

                Dim endDate = Date.Now
                If appointmentInfo.EndDate.HasValue Then
                    endDate = appointmentInfo.EndDate
                End If

                Dim appointment = New Appointment() With {
                    .ID = Guid.Empty,
                    .AuthorID = appointmentInfo.AuthorId,
                    .DebtorID = Guid.Empty,
                    .ManProcID = appointmentInfo.ManProcId,
                    .AppointmentDate = beginDate,
                    .ShortDescription = appointmentInfo.Title,
                    .Description = appointmentInfo.Description,
                    .LawText = String.Empty,
                    .Notes = String.Empty,
                    .Done = False,
                    .Type = AppointmentTypeEnum.Appointment,
                    .RefID = Guid.Empty,
                    .Debtor = String.Empty,
                    .GoogleEventId = String.Empty,
                    .SendToGoogleCalendar = appointmentInfo.SendToGoogleCalendar,
                    .AppointmentEndDate = appointmentInfo.EndDate,
                    .UpdatedDate = Date.Now,
                    .IsUnread = True,
                    .TaskStatus = appointmentInfo.TaskStatus,
                    .AssigneeId = appointmentInfo.AssigneeId,
                    .Histories = TaskHistoryHelper.CreateHistoryItem(GartaroState.CurrentUser),
                    .Address = appointmentInfo.Address
                }

                AppointmentBO.CreateAppointment(appointment, Nothing)

                CType(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(Interop.Datamart.DMStatisticSections.ds_sg_event_add)
            Catch ex As Exception
                Throw New BOException("Ошибка при обновлении данных по мероприятию", ex)
            End Try
        End Sub

        Public Function GetManagerList() As String
            Return "[]"
        End Function

        ''' <summary>
        ''' The JSON is read as a string map and must contain "id"; without it the call returns
        ''' without doing anything. The row is read before deleting because its type, procedure,
        ''' Google flag and event id are needed after the delete. If DeleteByID reports failure an
        ''' exception is thrown, and that and every other failure is only logged, so the caller
        ''' never sees an error.
        ''' </summary>
        Public Sub DeleteTask(json As String) Implements ISchedullerExternal.DeleteTask
            Dim appointmentId As Guid
            Try
                Dim js As JavaScriptSerializer = New JavaScriptSerializer()

                Dim appointment As IDictionary(Of String, String) = js.Deserialize(Of IDictionary(Of String, String))(json)
                If Not appointment.ContainsKey("id") Then
                    Exit Sub
                End If

                appointmentId = New Guid(appointment.Item("id"))

                Dim appointmentDS As AppointmentDS = AppointmentBO.GetAppointmentByID(appointmentId, Nothing)
                If Not AppointmentBO.DeleteByID(appointmentId, Nothing) Then
                    Throw New Exception("Ошибка при удалении")
                Else
                    ' When no row was read beforehand there is nothing to log or to remove from
                    ' Google, so the method ends after the delete.
                    If appointmentDS.Appointments.Count = 0 Then
                        Exit Sub
                    End If

                    Dim appointmentRow = appointmentDS.Appointments.Item(0)

                    ' Action status appointments get no log entry; any other type is logged
                    ' against its procedure when the row has a non-empty procedure id.
                    Select Case appointmentRow.type
                        Case CType(AppointmentTypeEnum.ActionStatusOgm, Integer), CType(AppointmentTypeEnum.ActionStatusIsh, Integer)
                        Case Else
                            If Not appointmentRow.Ismanproc_idNull AndAlso appointmentRow.manproc_id <> Guid.Empty Then
                                Dim logsController As LogsController = New LogsController()
                                logsController.AddLogsToRow(appointmentRow, "Удалена запись", BuildDeletedMessage(appointmentRow, GartaroState.CurrentUser), GartaroState.CurrentUser.Id, appointmentDS.Appointments.Item(0).manproc_id)
                                logsController.SaveLogsToDB(Nothing)
                            End If
                    End Select

                    ' The Google copy is removed only when sending was enabled for the row and it
                    ' has a stored event id. That value is looked up as an iCalUID in the user's
                    ' primary calendar, and the event is then deleted by the id Google returns;
                    ' when no event is found nothing is deleted.
                    If Not appointmentRow.Issend_to_google_calendarNull AndAlso appointmentRow.send_to_google_calendar AndAlso Not String.IsNullOrEmpty(appointmentRow.google_event_id) Then
                        'удаляем из Google-календарь
                        Dim googleEvent As GoogleEvent = _googleCalendarClient.GetEventByICalUID("primary", appointmentRow.google_event_id, True)
                        If Not googleEvent Is Nothing Then
                            _googleCalendarClient.DeleteEvent("primary", googleEvent.id, False)
                        End If
                    End If
                End If

            Catch ex As Exception
                ' Only the id is logged; it is still Guid.Empty when the failure came before the
                ' id was parsed.
                _log.ErrorFormat("Ошибка при удалении - {0}", appointmentId)
            End Try
        End Sub

        ''' <summary>
        ''' Получить выходные дни в календаре указанного месяца
        ''' </summary>
        ''' <param name="year">Return "" происходит, когда обращение к календарю идет в год, для которого календарь не был сформирован</param>
        ''' <param name="month"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetHolidaysByDate(year As Integer, month As Integer) As String Implements ISchedullerExternal.GetHolidaysByDate
            Dim json As String

            ' -1 means no work calendar exists for the requested year.
            Dim calendarIndex = m_workCalendarManager.GetCalendarIndexByYear(year)

            If calendarIndex = -1 Then
                json = ""
            Else
                ' The debug line serializes the same holiday list that is returned, using the same
                ' JavaScriptSerializer format.
                _log.DebugFormat("Запрашиваем календарь на: {0}, {1}, календарь: {2}", year, month, (New JavaScriptSerializer()).Serialize(m_workCalendarManager.Years.Item(calendarIndex).GetHolidaysInMonth(month)))
                json = (New JavaScriptSerializer()).Serialize(m_workCalendarManager.Years.Item(calendarIndex).GetHolidaysInMonth(month))
            End If

            Return json
        End Function

        ''' <summary>
        ''' IE: kad.arbitr.ru, переход на сайт арбитража
        ''' </summary>
        ''' <param name="caseNumber"></param>
        ''' <remarks></remarks>
        Public Sub OpenKadArbitrUrl(caseNumber As String) Implements ISchedullerExternal.OpenKadArbitrUrl

            ' The statistic is sent before the URL is built, so it is recorded even if opening
            ' fails.
            CType(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(Interop.Datamart.DMStatisticSections.ds_sg_open_arbit_site)

            ' Получаеем адрес сайта из настроек, создаем url с учетом номера дела
            Dim kadArbitrAddress = Settings.Instance.ALinkArbitr.TrimEnd("/"c)
            ' Trailing slashes of the configured base are trimmed so the path joins with a single
            ' slash, and the case number is percent-escaped: for "А40-123/45" the slash is sent as
            ' %2F and the Cyrillic letter as UTF-8 percent codes.
            Dim url = String.Format("{0}/Card?number={1}", kadArbitrAddress, Uri.EscapeDataString(caseNumber))

            ' Пробуем открыть броузер по умолчанию
            ' Тестируем на Windows Server 2008R2, Windows 7, подтвердилась работоспособность.
            ' При закрытое оба броузера, Открытие броузера по умолчанию, 2-е последующие вызвывают TAB-ки в уже открытом окне.
            ' При открытом Google Chrome, броузер по умолчанию, 2-е последующие вызовы создают новые окна.
            Try
                ' Opening with the default handler returns on success; if it throws, the error is
                ' logged and Internet Explorer is started with the same URL, and an error from
                ' that fallback is not caught here.
                WinAPIWrapper.ShellExecute(url)
                Return
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при открытии сайта kad.arbitr. URL: {0}, Сообщение об ошибке: {1}", url, ex.Message)
            End Try

            ' Если не получилось, открываем Internet Explorer и передаем ему адрес сайта.
            System.Diagnostics.Process.Start("iexplore.exe", url)
        End Sub

        ''' <summary>
        ''' Открыть документ по URL: ms-word:..., ms-excel; ms-access;.. etc
        ''' </summary>
        ''' <param name="documentUrl"></param>
        ''' <remarks></remarks>
        Public Sub OpenDocumentByUrl(documentUrl As String) Implements ISchedullerExternal.OpenDocumentByUrl

            ' Открываем только адреса (URL), а не локальные файлы и программы
            Dim documentUri As Uri = Nothing
            ' Accepts only absolute URIs that are neither file nor UNC paths: an address with its
            ' own scheme such as ms-word: passes, while "C:\doc.docx" parses as a file URI and
            ' "\\host\share\doc.docx" as UNC, so both are logged and dropped.
            If String.IsNullOrWhiteSpace(documentUrl) OrElse
                Not Uri.TryCreate(documentUrl, UriKind.Absolute, documentUri) OrElse
                documentUri.IsFile OrElse documentUri.IsUnc Then
                _log.ErrorFormat("Некорректный адрес документа: {0}", documentUrl)
                Return
            End If

            ' Тестирование на Win7 показало, что вместе с Check Point VPN, диалоги открываются и в IE//FireBox//Chrome 
            ' Пробуем открыть документ штатным броузером
            Try
                ' Same fallback as for the case site: default handler first, Internet Explorer if
                ' that throws.
                WinAPIWrapper.ShellExecute(documentUrl)
                Return
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при открытии документа URL: {0}, Сообщение об ошибке: {1}", documentUrl, ex.Message)
            End Try

            ' Если не получилось, открываем Internet Explorer и передаем ему адрес сайта.
            System.Diagnostics.Process.Start("iexplore.exe", documentUrl)
        End Sub

        ''' <summary>
        ''' Reads the filter options from a JSON string map, builds a table of rows under a fixed
        ''' header, and writes it as an Excel or CSV file in the "Мероприятия" subfolder of the
        ''' current manager's folder. The startDate and endDate keys must be present, because a
        ''' missing key throws; every failure is rethrown wrapped in an exception with the export
        ''' message.
        ''' </summary>
        Sub ExportTasks(exportOptions As String) Implements ISchedullerExternal.ExportTasks
            'Перестрахуемся
            Try
                'Преобразовываем JSON с фильтрами в коллекцию
                Dim js As JavaScriptSerializer = New JavaScriptSerializer()

                Dim options = js.Deserialize(Of Dictionary(Of String, String))(exportOptions)


                Dim exportData As New List(Of String())

                'Формируем заголовок для файла экспорта
                Dim headers As String() = {"Дата начала", "Время начала", "Дата окончания", "Время окончания", "Процедура", "Тип процедуры", "Краткое описание", "Ответственный"}
                exportData.Add(headers)

                'Если даты не будут заданы, то будем экспортировать все мероприятия
                Dim startDate As DateTime = DateTime.MinValue
                ' An empty date string leaves DateTime.MinValue, which the append helpers treat as
                ' no bound; a non-empty string is converted to DateTime on assignment using the
                ' current culture.
                If Not String.IsNullOrEmpty(options.Item("startDate")) Then startDate = options.Item("startDate")

                Dim endDate As DateTime = DateTime.MinValue
                If Not String.IsNullOrEmpty(options.Item("endDate")) Then endDate = options.Item("endDate")

                Dim procedureManagerDataSet As ManagerProcedureDS

                ' The manager and procedure filters choose one of four sources. With both set, the
                ' procedure is exported only if it belongs to the given manager. With only the
                ' manager set, all of that manager's procedures are exported. With only the
                ' procedure set, that procedure is exported. With both empty, every appointment in
                ' the date range is exported. If either key is absent, the method returns before
                ' any file is written.
                If options.ContainsKey("selectedManager") AndAlso Not String.IsNullOrEmpty(options.Item("selectedManager")) _
                    AndAlso options.ContainsKey("selectedProcedure") AndAlso Not String.IsNullOrEmpty(options.Item("selectedProcedure")) Then

                    '1)По ИД процедуры получить ИД менеджера
                    procedureManagerDataSet = ManagerProcedureBO.GetByManProcId(New Guid(options.Item("selectedProcedure")))

                    'Проверяем что выбраная процедура у указанного менеджера
                    If New Guid(options.Item("selectedManager")) = procedureManagerDataSet.ManagerProcedure(0).manager_id Then

                        exportData = AppendProcedureAppointments(procedureManagerDataSet, exportData, startDate, endDate)

                    End If
                ElseIf options.ContainsKey("selectedManager") AndAlso Not String.IsNullOrEmpty(options.Item("selectedManager")) _
                    AndAlso options.ContainsKey("selectedProcedure") AndAlso String.IsNullOrEmpty(options.Item("selectedProcedure")) Then

                    procedureManagerDataSet = ManagerProcedureBO.GetByManagerId(New Guid(options.Item("selectedManager")), CType(Nothing, IDbTransaction))

                    exportData = AppendProcedureAppointments(procedureManagerDataSet, exportData, startDate, endDate)
                ElseIf options.ContainsKey("selectedManager") AndAlso String.IsNullOrEmpty(options.Item("selectedManager")) _
                    AndAlso options.ContainsKey("selectedProcedure") AndAlso Not String.IsNullOrEmpty(options.Item("selectedProcedure")) Then
                    'Получаем нужную процедуру
                    procedureManagerDataSet = ManagerProcedureBO.GetByManProcId(New Guid(options.Item("selectedProcedure")))

                    exportData = AppendProcedureAppointments(procedureManagerDataSet, exportData, startDate, endDate)
                ElseIf options.ContainsKey("selectedManager") AndAlso String.IsNullOrEmpty(options.Item("selectedManager")) _
                    AndAlso options.ContainsKey("selectedProcedure") AndAlso String.IsNullOrEmpty(options.Item("selectedProcedure")) Then

                    exportData = AppendAppointmentsForExport(exportData, startDate, endDate)
                Else
                    Exit Sub
                End If

                ' The subfolder is created when missing, before the file is generated.
                Dim tempFolderPath = FileStorageBO.GetManagerFolderPath(GartaroState.Manager_ID, Nothing)

                Dim pathForSave = System.IO.Path.Combine(tempFolderPath, "Мероприятия")

                If Not System.IO.Directory.Exists(pathForSave) Then
                    System.IO.Directory.CreateDirectory(pathForSave)
                End If

                Dim newFilePath As String = String.Empty

                ' An exportType other than "excel" or "csv" writes no file, but the export
                ' statistic below is still sent.
                If options.ContainsKey("exportType") AndAlso options.Item("exportType") = "excel" Then
                    ExportAppointments.GenerationFile(AppState.MainForm, exportData, pathForSave, startDate, endDate)
                ElseIf options.ContainsKey("exportType") AndAlso options.Item("exportType") = "csv" Then
                    ExportAppointments.GenerateCSV(AppState.MainForm, exportData, newFilePath, pathForSave, startDate, endDate)
                End If

                CType(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(Interop.Datamart.DMStatisticSections.ds_sg_export)
            Catch ex As Exception
                Throw New Exception("Ошибка при экспорте процедуры", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Appends one row per appointment of every procedure in arData and returns the same list
        ''' it was given. When both dates are DateTime.MinValue, all appointments of a procedure are
        ''' taken; otherwise the date-range query is used, even when only one bound is set and the
        ''' other is still MinValue. Assignee names come from the full user list in enterprise mode,
        ''' or from the current manager's users otherwise.
        ''' </summary>
        Public Function AppendProcedureAppointments(ByVal arData As ManagerProcedureDS, exportData As List(Of String()), startDate As Date, endDate As Date) As List(Of String())

            Dim permissionController = New UserPermissionController(DB.g_Connection)
            Dim usersList As List(Of User)
            If Common.g_IsEnterprise Then
                usersList = permissionController.GetUserList()
            Else
                usersList = permissionController.GetUserList(GartaroState.Manager_ID)
            End If

            For Each ManagerProcedure As ManagerProcedureDS.ManagerProcedureRow In arData.ManagerProcedure

                Dim appointments As AppointmentDS

                'Если параметры не заданы, то выгружаем все мероприятия по процедуре
                If startDate = DateTime.MinValue And endDate = DateTime.MinValue Then
                    appointments = AppointmentBO.GetAppoinmentsByManProcID(ManagerProcedure.manproc_id, Nothing)
                Else
                    appointments = AppointmentBO.GetAppointmentForExport(startDate, endDate, ManagerProcedure.manproc_id, Nothing)
                End If
                For Each appointment In appointments.Appointments
                    ' Procedure name and debtor name are looked up again for each appointment; a
                    ' procedure id with no row gives an empty procedure name.
                    Dim procedure = ProcedureBO.GetById(ManagerProcedure.procedure_id, Nothing).Procedure

                    Dim procedure_name As String = If(procedure.Count > 0, procedure.Item(0).name, String.Empty)

                    Dim debtor_name As String = DeptorBO.GetDeptorName(ManagerProcedure.deptor_id, Nothing, Nothing)

                    ' Dates and times use the short formats of the current culture; a null end
                    ' date leaves both end cells empty instead of showing DateTime.MinValue.
                    Dim appointmentDate As Date = appointment.appointment_date
                    Dim startDateForExport As String = appointmentDate.ToShortDateString()
                    Dim startTimeForExport As String = appointmentDate.ToShortTimeString()

                    Dim endDateTime = DateTime.MinValue
                    If Not appointment.Isappointment_end_dateNull Then endDateTime = appointment.appointment_end_date

                    Dim endDateCalendar As String = ""
                    If Not appointment.Isappointment_end_dateNull Then
                        endDateCalendar = endDateTime.ToShortDateString()
                    End If
                    Dim endTimeCalendar As String = ""
                    If Not appointment.Isappointment_end_dateNull Then
                        endTimeCalendar = endDateTime.ToShortTimeString()
                    End If

                    ' The assignee cell shows the user's full name, falls back to the login when
                    ' the full name is empty, and stays empty when the id is null or not in the
                    ' user list.
                    Dim assignee As String = String.Empty
                    If Not appointment.Isassignee_idNull Then
                        Dim assigneeUser = usersList.FirstOrDefault(Function(u) u.Id = appointment.assignee_id)
                        If Not assigneeUser Is Nothing Then
                            If Not assigneeUser.FullName = String.Empty Then
                                assignee = assigneeUser.FullName
                            Else
                                assignee = assigneeUser.Login
                            End If
                        End If
                    End If

                    ' Cell order follows the header: the debtor name sits under the procedure
                    ' column and the procedure name under the procedure type column.
                    exportData.Add(New String() {startDateForExport, startTimeForExport, endDateCalendar, endTimeCalendar, debtor_name, procedure_name, appointment.short_description, assignee})
                Next
            Next

            Return exportData

        End Function

        ''' <summary>
        ''' Same row layout as AppendProcedureAppointments, but over all appointments in the date
        ''' range with no procedure filter. Procedure and debtor names are cached per procedure id,
        ''' so each procedure is read once; appointments without a procedure id get empty names.
        ''' </summary>
        Public Function AppendAppointmentsForExport(exportData As List(Of String()), startDate As Date, endDate As Date) As List(Of String())

            Dim appointmentsDS = AppointmentBO.GetAppointmentForExport(startDate, endDate, Nothing, Nothing)

            Dim permissionController = New UserPermissionController(DB.g_Connection)
            Dim usersList As List(Of User)
            If Common.g_IsEnterprise Then
                usersList = permissionController.GetUserList()
            Else
                usersList = permissionController.GetUserList(GartaroState.Manager_ID)
            End If

            Dim procedureCash As New Dictionary(Of Guid, String())

            For Each appointment In appointmentsDS.Appointments
                Dim procedure_name As String = String.Empty
                Dim debtor_name As String = String.Empty

                If Not appointment.Ismanproc_idNull Then
                    If procedureCash.ContainsKey(appointment.manproc_id) Then
                        procedure_name = procedureCash.Item(appointment.manproc_id)(0)
                        debtor_name = procedureCash.Item(appointment.manproc_id)(1)
                    Else
                        ' When the id has no procedure row nothing is cached, so a later
                        ' appointment with the same id queries again and also gets empty names.
                        Dim ManagerProcedure As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(appointment.manproc_id)

                        If ManagerProcedure.ManagerProcedure.Count > 0 Then
                            Dim procedureRow = ManagerProcedure.ManagerProcedure.Item(0)

                            'Название процедуры
                            procedure_name = ProcedureBO.GetById(procedureRow.procedure_id, Nothing).Procedure.Item(0).name

                            'Название Должника
                            debtor_name = DeptorBO.GetDeptorName(procedureRow.deptor_id, Nothing, Nothing)
                            procedureCash.Add(appointment.manproc_id, New String() {procedure_name, debtor_name})
                        End If

                    End If
                End If

                Dim appointmentDate As Date = appointment.appointment_date
                Dim startDateForExport As String = appointmentDate.ToShortDateString()
                Dim startTimeForExport As String = appointmentDate.ToShortTimeString()

                Dim endDateTime = DateTime.MinValue
                If Not appointment.Isappointment_end_dateNull Then endDateTime = appointment.appointment_end_date

                Dim endDateCalendar As String = ""
                If Not appointment.Isappointment_end_dateNull Then
                    endDateCalendar = endDateTime.ToShortDateString()
                End If
                Dim endTimeCalendar As String = ""
                If Not appointment.Isappointment_end_dateNull Then
                    endTimeCalendar = endDateTime.ToShortTimeString()
                End If

                Dim assignee As String = String.Empty
                If Not appointment.Isassignee_idNull Then
                    Dim assigneeUser = usersList.FirstOrDefault(Function(u) u.Id = appointment.assignee_id)
                    If Not assigneeUser Is Nothing Then
                        If Not assigneeUser.FullName = String.Empty Then
                            assignee = assigneeUser.FullName
                        Else
                            assignee = assigneeUser.Login
                        End If
                    End If
                End If

                exportData.Add(New String() {startDateForExport, startTimeForExport, endDateCalendar, endTimeCalendar, debtor_name, procedure_name, appointment.short_description, assignee})
            Next

            Return exportData

        End Function

        ''' <summary>
        ''' Release runs before the base disposal, so a running sync is cancelled and its handlers
        ''' are detached first.
        ''' </summary>
        Protected Overrides Sub Dispose(disposing As Boolean)
            Release()
            MyBase.Dispose(disposing)
        End Sub

        ''' <summary>
        ''' Cancels a sync still in progress and detaches its events, detaches and disposes the
        ''' worker, removes the F5 handler and closes the progress window. After a normal completion
        ''' both fields are already Nothing, so only the last two steps take effect; removing a
        ''' handler that is not attached does nothing in Visual Basic.
        ''' </summary>
        Private Sub Release()
            If Not _googleCalendarSync Is Nothing Then
                _googleCalendarSync.Cancel()

                RemoveHandler _googleCalendarSync.DownloadEnded, AddressOf _googleCalendarSync_DownloadEnded
                RemoveHandler _googleCalendarSync.SendingStarted, AddressOf _googleCalendarSync_SendingStarted
                RemoveHandler _googleCalendarSync.DownloadedFromGoogle, AddressOf _googleCalendarSync_AppointmentSynced
                RemoveHandler _googleCalendarSync.SentToGoogle, AddressOf _googleCalendarSync_AppointmentSynced
                RemoveHandler _googleCalendarSync.UpdateStarted, AddressOf _googleCalendarSync_UpdateStarted
                RemoveHandler _googleCalendarSync.UpdateFinished, AddressOf _googleCalendarSync_UpdateFinished
                RemoveHandler _googleCalendarSync.UpdatedGoogleEvent, AddressOf _googleCalendarSync_AppointmentSynced
            End If

            If Not _backgroundWorker Is Nothing Then
                RemoveHandler _backgroundWorker.DoWork, AddressOf _backgroundWorker_DoWork
                RemoveHandler _backgroundWorker.RunWorkerCompleted, AddressOf _backgroundWorker_RunWorkerCompleted
                RemoveHandler _backgroundWorker.ProgressChanged, AddressOf _backgroundWorker_ProgressChanged

                _backgroundWorker.Dispose()
            End If

            RemoveHandler _browser.PreviewKeyDown, AddressOf _view_PreviewKeyDown

            Progress.CloseP()
        End Sub

#End Region

        ''' <summary>
        ''' While a sync runs, F5 pressed in the browser is marked as an input key, so WinForms
        ''' hands it to the control as an ordinary key instead of preprocessing it as a command key.
        ''' </summary>
        Private Sub _view_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs)
            If e.KeyData.ToString() = "F5" Then e.IsInputKey = True
        End Sub

#Region "Permission"

        ''' <summary>
        ''' Outside enterprise mode every operation is allowed; in enterprise mode the check uses
        ''' the current user and the project group from the application state.
        ''' </summary>
        Public Function IsOperationAvailable(permissionName As String) As Boolean Implements IUserPermissionChecker.IsOperationAvailable
            If Not Common.g_IsEnterprise Then
                Return True
            End If
            Return GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, AppState.ProjectGroup, permissionName)
        End Function

#End Region


        ''' <summary>
        ''' Lists only users linked to the current manager, with the login used as the display name
        ''' when the full name is empty. Errors, including the one thrown when there are no users at
        ''' all, are logged, and the list built so far is still returned; with no users the page
        ''' gets "[]".
        ''' </summary>
        Public Function GetUserList() As String Implements ISchedullerExternal.GetUserList
            Dim listOfUsers As New List(Of PlanningSectionUser)
            Try
                Dim usersDS As UserDS = UserBO.GetAll(Nothing)

                If usersDS.User.Count = 0 Then
                    Throw New Exception("Не найден ни один пользователь")
                End If
                Dim dUsers = usersDS.User.Where(Function(u) Not u.Ismanager_idNull AndAlso GartaroState.Manager_ID = u.manager_id).ToList()

                For Each item In dUsers
                    Dim exUserInfo As New PlanningSectionUser

                    exUserInfo.Id = item.user_id

                    If String.IsNullOrEmpty(item.fullname) Then
                        exUserInfo.FullName = item.login
                    Else
                        exUserInfo.FullName = item.fullname
                    End If
                    exUserInfo.Login = item.login
                    listOfUsers.Add(exUserInfo)
                Next
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при получении списка пользователей: {0}", ex)
            End Try

            Return JsonConvert.SerializeObject(listOfUsers)
        End Function
        ''' <summary>
        ''' Returns an empty string when the current user cannot be read.
        ''' </summary>
        Public Function GetCurrentUserId() As String Implements ISchedullerExternal.GetCurrentUserId
            Try
                Return GartaroState.CurrentUser.Id.ToString()
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при получении текущего пользователя: {0}", ex)
            End Try

            Return String.Empty
        End Function

        ''' <summary>
        ''' The page always receives the fixed edition string "PRO".
        ''' </summary>
        Public Function GetAppVersion() As String Implements ISchedullerExternal.GetAppVersion
            Return "PRO"
        End Function

        ''' <summary>
        ''' Returns True even when sending the statistic or showing the user list fails; those
        ''' errors are only logged.
        ''' </summary>
        Public Function ShowUserList() As Boolean Implements ISchedullerExternal.ShowUserList
            Try
                CType(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(Interop.Datamart.DMStatisticSections.ds_sg_selectuser)
                Controller.DoCommand(GARTARO.Common.CS.AppCommands.User.ShowAll)
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при показе списка пользователей: {0}", ex)
            End Try
            Return True
        End Function

        ''' <summary>
        ''' This handler and the four below only record a usage statistic for the matching action on
        ''' the page.
        ''' </summary>
        Public Sub OnChangeDescriptionMode() Implements ISchedullerExternal.OnChangeDescriptionMode
            CType(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(Interop.Datamart.DMStatisticSections.ds_sg_change_descr_mode)
        End Sub

        Public Sub OnChangeAssignee() Implements ISchedullerExternal.OnChangeAssignee
            CType(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(Interop.Datamart.DMStatisticSections.ds_sg_change_responsible)
        End Sub

        Public Sub OnChangeTaskStatus() Implements ISchedullerExternal.OnChangeTaskStatus
            CType(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(Interop.Datamart.DMStatisticSections.ds_sg_change_status)
        End Sub

        Public Sub OnAcceptSendToGoogleCalendar() Implements ISchedullerExternal.OnAcceptSendToGoogleCalendar
            CType(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(Interop.Datamart.DMStatisticSections.ds_sg_export_to_goog_accept)
        End Sub

        Public Sub OnSelectHistoryTab() Implements ISchedullerExternal.OnSelectHistoryTab
            CType(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(Interop.Datamart.DMStatisticSections.ds_sg_select_event_history)
        End Sub

        ''' <summary>
        ''' Формируем сообщение для логов в зависимости от объекта удаления и комментария
        ''' </summary>
        ''' <param name="appointmentRow"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function BuildDeletedMessage(ByVal appointmentRow As AppointmentDS.AppointmentsRow, currentUser As User) As String

            ' For the short description "Собрание" the result is Задача "Собрание" удалена, since
            ' the doubled quotes become literal quotes; a null or empty description gives "Задача
            ' удалена".
            Dim result As String

            Dim task_shortDescription = String.Empty

            If Not appointmentRow.Isshort_descriptionNull Then task_shortDescription = appointmentRow.short_description

            If Not String.IsNullOrEmpty(task_shortDescription) Then
                result = String.Format("Задача ""{0}"" удалена", task_shortDescription)
            Else
                result = "Задача удалена"
            End If

            Return result


        End Function
    End Class

End Namespace
