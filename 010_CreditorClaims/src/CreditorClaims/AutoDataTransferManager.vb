' Runs the background data exchange as a separate console process and works out when the next
' automatic run should start. One lazily created instance loads the user's exchange settings, and
' ReloadSettings queues planning on the thread pool. A background scheduler thread computes a wait
' from the last finish time and either the configured interval or the full-exchange window,
' sleeps, builds DataTransferSettings and starts the process on a pool thread. The process gets
' its settings through a temporary JSON file and is cancelled by writing "cancel" to its standard
' input. When it exits, CleanExchangeData records the outcome, raises DataExchangeFinished and
' either plans again or stops planning, depending on m_SettingsWasChanged.
Imports System.Threading
Imports System.Web.Script.Serialization
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.CaseBook
Imports GARTARO.Domain
Imports System.Globalization
Imports System.Text

Namespace CreditorClaims
    ''' <summary>
    ''' Exposes start, cancel, progress events and current state through IAutoDataTransfer. At most
    ''' one exchange process is tracked at a time, in m_CurrentDataExchangeProcess.
    ''' m_DataExchnageIsStopped is reset while that process runs and set once CleanExchangeData has
    ''' finished.
    ''' </summary>
    Public Class AutoDataTransferManager
        Implements IAutoDataTransfer, IDisposable
#Region "Consts"

        ''' <summary>
        ''' 24 часа в секундах
        ''' </summary>
        Private Const SECONDS_IN_DAY As Integer = 86400

        ''' <summary>
        ''' 20 секунд
        ''' </summary>
        Private Const SyncIntervalSlackSeconds As Integer = 20

#End Region

#Region "Fields"
        ''' <summary>
        ''' Serialises only the first creation of _instance inside the Instance getter.
        ''' </summary>
        Private Shared ReadOnly _instanceLockObject As New Object
        ''' <summary>
        ''' Created on first access to Instance and never replaced afterwards.
        ''' </summary>
        Private Shared _instance As AutoDataTransferManager
        Private Shared ReadOnly Logger As log4net.ILog = log4net.LogManager.GetLogger(GetType(AutoDataTransferManager))

        ''' <summary>
        ''' Настройки, по которым запускается автоматический обмен данных.
        ''' </summary>
        ''' <remarks>
        ''' Настройки берутся из БД пользователя.
        ''' </remarks>
        Private _defaultSyncSettings As UserDataExchangeSettings = Nothing

        ''' <summary>
        ''' Текущие настройки обмена данных.
        ''' </summary>
        ''' <remarks>
        ''' При планировании обмена копируются из настроек по умолчанию.
        ''' </remarks>
        Private _currentSyncSettings As UserDataExchangeSettings = Nothing

        ''' <summary>
        ''' Пустые настройки обмена данных
        ''' </summary>        
        Private ReadOnly _emptySyncSettings As UserDataExchangeSettings = Nothing

        ''' <summary>
        ''' Объект синхронизации
        ''' </summary>        
        Private ReadOnly _syncLockObject As New Object

        ''' <summary>
        ''' Объект для синхронизации доступа к планированию обмена данных
        ''' </summary>
        Private ReadOnly _planningSyncObj As New Object

        ''' <summary>
        ''' Процесс обмена данных.
        ''' Присутствует только в то время, когда идет обмен данных.
        ''' </summary>
        Private m_CurrentDataExchangeProcess As Process = Nothing

        ''' <summary>
        ''' Настройки обмена данных
        ''' </summary>
        Private m_CurrentDataExchangeSettings As DataTransferSettings = Nothing

        ''' <summary>
        ''' Путь к файлу, в который записываются настройки обмена данных
        ''' </summary>
        Private _dtSettingsFileName As String = Nothing

        ''' <summary>
        ''' Exit code of the last exchange process. CleanExchangeData treats 0 as success and any
        ''' other value as a failure that it logs. InternalDataExchange sets it to -1 when launching
        ''' or waiting throws.
        ''' </summary>
        Private m_CurrentDataExchangeExitCode As Integer = 0

        ''' <summary>
        ''' Текущий обмен запущен по интервалу
        ''' </summary>
        Private m_IsCurrentDataExchangeInterval As Boolean = False

        ''' <summary>
        ''' Были изменения настроек за время обмена
        ''' </summary>
        Private m_SettingsWasChanged As Boolean = False

        ''' <summary>
        ''' ManualResetEvent, отмечающий, что обмен данных не ведется
        ''' </summary>
        Private m_DataExchnageIsStopped As Threading.ManualResetEvent

        ''' <summary>
        ''' Поток планирования следующего обмена данных
        ''' </summary>
        Private m_SchedulerThread As Threading.Thread

        ''' <summary>
        ''' Идентификатор того, что этот обьект ручными действиями пользователя уже был закрыт.
        ''' </summary>
        Private _DisposedFromManualAction As Boolean = False

        ''' <summary>
        ''' Дата и время окончания последнего обмена данных
        ''' </summary>
        Private _dataExchangeFinish As DateTime = DateTime.MinValue

        ''' <summary>
        ''' Дата последнего полного обмена данных
        ''' </summary>
        Private _dataExchangeLastUpdateDate As Date

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Double-checked creation: the unlocked read returns quickly once the instance exists. The
        ''' second check inside the lock stops two threads that both saw Nothing from each
        ''' constructing an instance.
        ''' </summary>
        Public Shared ReadOnly Property Instance As AutoDataTransferManager
            Get
                If Not _instance Is Nothing Then Return _instance
                SyncLock _instanceLockObject
                    If _instance Is Nothing Then _instance = New AutoDataTransferManager
                End SyncLock
                Return _instance
            End Get
        End Property

        ''' <summary>
        ''' The constructor can only be reached through Instance. It leaves the manager idle, marked
        ''' as not exchanging, and loads the last finish time only when exchange is allowed.
        ''' </summary>
        Private Sub New()
            ' Current and default settings start out as references to this single empty settings
            ' object. ReloadSettings later replaces _defaultSyncSettings with deserialized user
            ' settings.
            _emptySyncSettings = New UserDataExchangeSettings()
            _currentSyncSettings = _emptySyncSettings
            _defaultSyncSettings = _emptySyncSettings

            ' Lets OnApplicationExit send a cancel to a running child process when the application
            ' closes.
            AddHandler Application.ApplicationExit, AddressOf OnApplicationExit
            ' The event is created unsignalled and then set at once, because signalled means "no
            ' exchange running". StopCurrentDataExchangeAndWait returns as soon as the event is
            ' signalled, so it must start in the signalled state.
            m_DataExchnageIsStopped = New Threading.ManualResetEvent(False)
            m_DataExchnageIsStopped.Set()
            ' If exchange is not allowed, or reading the last finish time fails with a
            ' BOException, automatic exchange is disabled at construction.
            If IsExchangeAllowed() Then
                Try
                    ' DateTime.MinValue when the user row has no recorded finish.
                    _dataExchangeFinish = GetLastDataExchangeFinish()
                    CalculateLastUpdateDate()
                Catch ex As BOException
                    Logger.Error("Произошла ошибка при загрузке настроек фонового обмена данных", ex)
                    DisableAutomaticExchange()
                End Try
            Else
                DisableAutomaticExchange()
            End If
        End Sub

        ''' <summary>
        ''' False when there is no pending configuration. Otherwise true only when support has not
        ''' expired, the product is not a trial and the database is not local.
        ''' </summary>
        Public Function IsExchangeAllowed() As Boolean
            If StartupModule.PendingConfig Is Nothing Then
                Return False
            End If
            Return Not StartupModule.PendingConfig.IsSupportExpired AndAlso Not StartupModule.PendingConfig.IsTrial AndAlso Not Settings.Instance.IsLocalDB
        End Function

        ''' <summary>
        ''' Derives the last full-exchange date from the last finish time. CalculateIntervalMsec
        ''' adds one day to this value to find the earliest next full run. Example: a finish at
        ''' 14:00 on day D gives 14:00 on day D-1, so the earliest next full run is 14:00 on day D,
        ''' which the window logic then moves to the next full window. When no finish is recorded,
        ''' the value is the date part of MinValue.
        ''' </summary>
        Private Sub CalculateLastUpdateDate()
            ' The difference is below one day only when _dataExchangeFinish is still near
            ' MinValue, which is the "never finished" case. Subtracting a day there would go below
            ' DateTime.MinValue.
            If DateDiff(DateInterval.Day, DateTime.MinValue, _dataExchangeFinish) >= 1 Then
                _dataExchangeLastUpdateDate = _dataExchangeFinish.AddDays(-1)
            Else
                _dataExchangeLastUpdateDate = _dataExchangeFinish.Date
            End If
        End Sub

#End Region

#Region "Event fields"

#Region "DataExchangeStarted event"

        ''' <summary>
        ''' Raised synchronously from LaunchDataExchangeProcess, on the caller's thread, before the
        ''' process is queued to start.
        ''' </summary>
        Public Event DataExchangeStarted As Action Implements IAutoDataTransfer.DataExchangeStarted

#End Region

#Region "DataExchangeFinished event"

        ''' <summary>
        ''' Raised from CleanExchangeData on the pool thread that waited for the process, after
        ''' CurrentSettings has been cleared.
        ''' </summary>
        Public Event DataExchangeFinished As Action Implements IAutoDataTransfer.DataExchangeFinished

#End Region

#Region "MessageSent event"

        ''' <summary>
        ''' Carries each non-empty line the child writes to standard output. It is raised on the
        ''' process's asynchronous reader thread.
        ''' </summary>
        Public Event MessageSent As Action(Of String) Implements IAutoDataTransfer.MessageSent

#End Region

#Region "ErrorSent event"

        ''' <summary>
        ''' Carries each non-empty line the child writes to standard error. It is raised on the
        ''' reader thread, the same way as MessageSent.
        ''' </summary>
        Public Event ErrorSent As Action(Of String) Implements IAutoDataTransfer.ErrorSent

#End Region

#End Region

#Region "Properties"

#Region "Is data exchange processing is running"
        ''' <summary>
        ''' Возвращает состояние запуска. 
        ''' </summary>
        ''' <remarks>Если <c>True</c>, то обмен данных идет, если <c>False</c>, то нет</remarks>
        Public ReadOnly Property IsDataExchangeProcessing As Boolean Implements IAutoDataTransfer.IsDataExchangeProcessing
            Get
                ' True from the moment LaunchDataExchangeProcess stores the process until
                ' CleanExchangeData clears it. This includes the short gap before the process has
                ' actually started.
                Return m_CurrentDataExchangeProcess IsNot Nothing
            End Get
        End Property
#End Region

#Region "Current data transfer settings"
        ''' <summary>
        ''' Текущие настройки обмена данных
        ''' </summary>
        Public ReadOnly Property CurrentSettings As DataTransferSettings Implements IAutoDataTransfer.CurrentSettings
            Get
                ' Nothing when no exchange is running, because CleanExchangeData clears it before
                ' raising DataExchangeFinished.
                Return m_CurrentDataExchangeSettings
            End Get
        End Property
#End Region

#End Region

#Region "Public aplly settings methods"

        ''' <summary>
        ''' Обновляет настройки обмена данных для автоматического обмена.
        ''' Осуществляет планирование следующего обмена данных
        ''' </summary>
        Public Sub ReloadSettings()
            ' When exchange is not allowed, the stored settings are left untouched and no planning
            ' is queued.
            If Not IsExchangeAllowed() Then
                Return
            End If

            Try
                ' A missing user row throws here, and the catch below then disables automatic
                ' exchange.
                Dim procedureDS As UserDS = BO.UserBO.GetById(GartaroState.CurrentUser.Id)
                If procedureDS.User.Count = 0 Then Throw New InvalidOperationException("Пользователь не был найден в базе данных")

                ' По умолчанию настроек нет
                Dim settingsJson As String = String.Empty

                ' If the settings column is null, _defaultSyncSettings keeps whatever object it
                ' already held.
                If Not procedureDS.User(0).Isdata_exchange_settingsNull() Then
                    settingsJson = procedureDS.User(0).data_exchange_settings
                    _defaultSyncSettings = GALRIRIX.GARTARO.Model.DataExchange.DataExchangeSettingsSerializer.DeserializeSettings(settingsJson)
                End If

                ' Cleared so that an exchange finishing later plans the next run again, rather
                ' than stopping the scheduler.
                m_SettingsWasChanged = False

                If Not Settings.Instance.IsLocalDB Then
                    ' Planning is queued to the thread pool. If an exchange is running,
                    ' StartNextDataExchangeScheduler does nothing, and that exchange plans again
                    ' when it ends, because the flag was just cleared.
                    ThreadPool.QueueUserWorkItem(AddressOf SchedulerThreadFunc)
                End If
            Catch ex As Exception
                ' Any failure in loading or parsing settings is logged, shown to the user as a
                ' warning, and leaves automatic exchange switched off.
                Logger.Error("Произошла ошибка при обновлении настроек фонового обновления данных.", ex)
                Alert.Warning(Nothing, ConstructWarningMessage("Произошла ошибка при обновлении настроек фонового обновления данных."))
                DisableAutomaticExchange()
            End Try
        End Sub

        ''' <summary>
        ''' Switches automatic exchange off until settings are reloaded. Setting
        ''' m_SettingsWasChanged makes a running exchange stop the scheduler when it finishes
        ''' instead of planning again. Aborting the scheduler thread cancels a pending run.
        ''' </summary>
        Public Sub DisableAutomaticExchange()
            Logger.Debug("Принудительное отключение автоматического обмена данных")
            m_SettingsWasChanged = True

            ' The flags below are written to the object that _emptySyncSettings also refers to.
            ' With all three background flags false, NextDataExchangeSchedulerThreadFunc returns
            ' without planning.
            _defaultSyncSettings = _emptySyncSettings
            _defaultSyncSettings.IsUseBackground = False
            _defaultSyncSettings.IsUseBackgroundFull = False
            _defaultSyncSettings.IsUseBackgroundWithoutConflict = False

            ' Выключаем таймер, чтобы на планировался последующий обмен
            StopTimer()
            ' Any later scheduler pass reads these disabled settings as well.
            _currentSyncSettings = _defaultSyncSettings
        End Sub

        ''' <summary>
        ''' Builds the user-facing warning: an optional first line describing the failure, followed
        ''' by the fixed note that background updates stay off until restart or until the settings
        ''' change.
        ''' </summary>
        Private Function ConstructWarningMessage(Optional messageWhatChanged As String = "") As String

            Dim msg As New StringBuilder
            If Not String.IsNullOrEmpty(messageWhatChanged) Then
                msg.AppendLine(messageWhatChanged)
            End If
            msg.Append("Фоновое обновление данных будет отключено, до следующего запуска ПАУ либо следующего изменения настроек.")

            Return msg.ToString
        End Function

#End Region

#Region "Public data transfer methods"

#Region "Start data transfer"

        ''' <summary>
        ''' Manual start. It cancels the pending schedule and any running exchange, blocks until
        ''' nothing is running, then launches with the caller's settings as a non-interval run.
        ''' </summary>
        Public Sub StartDataTransfer(settings As DataTransferSettings) Implements IAutoDataTransfer.StartDataTransfer
            ' Отменяем планирование обновления и текущий обмен
            StopCurrentDataExchangeAndWait()

            ' Сбрасываем флаг
            m_IsCurrentDataExchangeInterval = False

            ' The run counts as a full run in CleanExchangeData only if the caller's settings have
            ' IsAutomatic set.
            LaunchDataExchangeProcess(settings)

            ' StopCurrentDataExchangeAndWait set this flag, so the cancelled run stopped the
            ' scheduler instead of planning. Clearing it here lets this manual run plan the next
            ' automatic run when it ends.
            m_SettingsWasChanged = False
        End Sub
#End Region

#Region "Run data transfer"

        ''' <summary>
        ''' Builds the process object only. It is started later, on a pool thread, by
        ''' DataExchangeThreadFunc.
        ''' </summary>
        Private Sub LaunchDataExchangeProcess(settings As DataTransferSettings)
            ' Запуск процесса обновления происходит в DataExchangeThreadFunc
            Dim newDataExchangeProcess As Process = CreateNewDataExchangeProcess(settings)

            ' Calls the overload that takes the Process, which records state and queues the start.
            LaunchDataExchangeProcess(newDataExchangeProcess, settings)
        End Sub

#End Region

#Region "Stop current data transfer"

        ''' <summary>
        ''' Each pass sets the changed flag, aborts the scheduler thread and asks the running
        ''' process to cancel. It then waits up to 5 seconds for m_DataExchnageIsStopped. The loop
        ''' repeats until CleanExchangeData signals that no exchange is running.
        ''' </summary>
        Private Sub StopCurrentDataExchangeAndWait()
            Do
                ' Set on every pass, so a run finishing during this wait stops the scheduler
                ' rather than planning a new run.
                m_SettingsWasChanged = True
                ' Сначала отменяем планирование
                Logger.Debug("Попытка отменить планирование, при запуске обмена данных по требованию")
                StopTimer()
                Logger.Debug("Попытка прервать автоматический обмен данных, при запуске обмена данных по требованию")
                StopCurrentDataExchange()
            Loop While Not m_DataExchnageIsStopped.WaitOne(5000)
        End Sub

        ''' <summary>
        ''' Only asks the child to cancel and returns at once. m_SettingsWasChanged is not touched,
        ''' so the cancelled run still plans the next one when it ends.
        ''' </summary>
        Public Sub CancelDataTransfer() Implements IAutoDataTransfer.CancelDataTransfer
            StopCurrentDataExchange()
        End Sub

        ''' <summary>
        ''' Writes "cancel" to the child's standard input when there is a started process that has
        ''' not exited.
        ''' </summary>
        Private Sub StopCurrentDataExchange()
            If m_CurrentDataExchangeProcess IsNot Nothing Then
                ' refresh Process variables
                m_CurrentDataExchangeProcess.Refresh()
                Try
                    ' StartTime throws InvalidOperationException when the Process has not been
                    ' started yet or has exited. Either way there is nothing to cancel.
                    Dim startTime As DateTime = m_CurrentDataExchangeProcess.StartTime
                Catch exInvOp As InvalidOperationException
                    Exit Sub
                End Try
                If Not m_CurrentDataExchangeProcess.HasExited Then
                    ' Works because CreateNewDataExchangeProcess redirects standard input.
                    m_CurrentDataExchangeProcess.StandardInput.WriteLine("cancel")
                End If
            End If
        End Sub

#End Region

#End Region

#Region "Data exchange start info"

        ''' <summary>
        ''' Builds settings for an automatic run from _currentSyncSettings, the logged-in user and
        ''' the license. Court dates and court documents are always requested. Interval runs turn
        ''' off adding outcomes and saving claims. They request control persons only when the user
        ''' enabled it and IsProbiliActive returns true; full runs leave LoadControlPersons unset.
        ''' </summary>
        Private Function CreateDataTransferInfo(isIntervalExchange As Boolean) As DataTransferSettings
            Dim dti = New DataTransferSettings

            dti.UserId = GartaroState.CurrentUser.Id
            dti.ManagerId = GartaroState.Manager_ID

            dti.GARTAROVersion = Settings.Instance.PRODUCT_VERSION_FULL

            dti.AddEfirOutcomes = _currentSyncSettings.AddEfirOutcomes
            dti.DownloadEfrsbMessage = _currentSyncSettings.DownloadEfrsbMessage
            dti.GetCourtDates = True
            dti.SaveCourtDocs = True
            dti.ShouldSyncWithGoogleCalendar = _currentSyncSettings.SendCourtDatesToGoogleCalendar
            dti.ShouldSaveClaims = _currentSyncSettings.ShouldSaveClaims
            dti.SkipClaimsWithoutContactData = _currentSyncSettings.SkipClaimsWithoutContactData
            dti.IsAutomatic = True

            ' Задаем имя файла логов
            dti.LogFilePath = GetLogFileName(DateTime.Now)

            ' Interval runs get only the procedures whose last exchange is old enough; full runs
            ' get every procedure that is not read-only.
            dti.Procedures = GetDataTransferProcedures(isIntervalExchange)

            ' Задаем версию продукта
            dti.Token = LicenseService.License.license_id

            dti.ContractNumber = LicenseService.ContractNumber

            dti.ProductEdition = GartaroState.ProductEdition

            dti.ContentSyncPath = _currentSyncSettings.ContentSyncPath

            dti.SendKmForBidding = _currentSyncSettings.SendKmForBidding

            If isIntervalExchange Then
                dti.AddEfirOutcomes = False
                dti.ShouldSaveClaims = False
                dti.LoadControlPersons = _currentSyncSettings.LoadControlPersons AndAlso IsProbiliActive()
            End If

            Return dti
        End Function

        ''' <summary>
        ''' True only when the license exists, its probili_date_end is non-empty and parses as a
        ''' date, and that date is not earlier than now. A parse failure counts as inactive.
        ''' </summary>
        Private Function IsProbiliActive() As Boolean
            If LicenseService.License Is Nothing OrElse String.IsNullOrEmpty(LicenseService.License.probili_date_end) Then Return False

            Dim probiliDate As DateTime = DateTime.MinValue
            If DateTime.TryParse(LicenseService.License.probili_date_end, probiliDate) Then
                Return probiliDate >= DateTime.Now
            End If

            Return False
        End Function

        ''' <summary>
        ''' Loads the manager's procedures and keeps those to exchange. Read-only procedures are
        ''' always skipped. On interval runs, a procedure is also skipped when its last finish is
        ''' more recent than the interval minus SyncIntervalSlackSeconds. Procedures with no
        ''' recorded finish are always kept. Any error returns an empty list, which
        ''' PlanNextDataExchange treats as nothing to exchange.
        ''' </summary>
        Private Function GetDataTransferProcedures(isIntervalExchange As Boolean) As List(Of GALRIRIX.GARTARO.CaseBook.DataTransferProcedureInfoShort)
            Dim arbitrMenuDS As DataExchangeDS = Nothing
            Dim conn As IDbConnection = Nothing

            Try
                ' Задаем список процедур
                conn = GetConnection()
                Using conn
                    arbitrMenuDS = BO.DataExchangeBO.GetProcedureListByManagerId(GartaroState.Manager_ID, conn)
                    conn.Close()
                End Using
                ' The Using block has disposed the connection, so clearing the variable keeps the
                ' Finally block from closing it again. The Finally block still closes it if the
                ' query throws inside Using.
                conn = Nothing

                ' Задаем список процедур
                Dim procedures As New List(Of GALRIRIX.GARTARO.CaseBook.DataTransferProcedureInfoShort)
                For Each row In arbitrMenuDS.DataExchange
                    ' Если эта процедура не обменивалась, то синхронизируем ее
                    If Not row.Isdate_exchange_finishNull() Then
                        If isIntervalExchange Then
                            ' При обмене по интервалу пропускаем процедуры, которые недавно обменивались
                            Dim diff As Long = DateDiff(DateInterval.Second, row.date_exchange_finish, DateTime.Now)
                            ' A finish time in the future gives a negative difference. It is
                            ' clamped to 0, so such a procedure is skipped on interval runs
                            ' whenever the threshold is positive.
                            If diff < 0 Then diff = 0
                            ' Example with an interval of 600 s: the threshold is 580 s. A
                            ' procedure finished 590 s ago is exchanged, and one finished 500 s
                            ' ago is skipped. The 20 s slack lets a procedure that finished just
                            ' under one interval ago still be included.
                            If diff < _currentSyncSettings.BackgroundWithoutConflictInterval - SyncIntervalSlackSeconds Then
                                Continue For
                            End If
                        End If
                    End If

                    ' Процедуры только для чтения не синхронизируем
                    If LicenseChecker.GetProcedureState(row.manproc_id) = ValidationState.ReadOnlyState Then Continue For

                    Dim pgi As GALRIRIX.GARTARO.CaseBook.DataTransferProcedureInfoShort = CreateDataTransferProcedureInfo(row)
                    procedures.Add(pgi)
                Next

                Return procedures
            Catch ex As Exception
                Logger.Error(ex.Message, ex)
                Return New List(Of GALRIRIX.GARTARO.CaseBook.DataTransferProcedureInfoShort)
            Finally
                If conn IsNot Nothing Then
                    conn.Close()
                    conn.Dispose()
                End If
            End Try
        End Function

        ''' <summary>
        ''' Copies the row's access and datamart flags into the short procedure description.
        ''' IsDeptorPayer is true only when outcome_source_type equals 1. Null outcome type or
        ''' manproc_id columns leave the defaults of the new object.
        ''' </summary>
        Private Function CreateDataTransferProcedureInfo(row As DataExchangeDS.DataExchangeRow) As GALRIRIX.GARTARO.CaseBook.DataTransferProcedureInfoShort
            Dim pgi = New GALRIRIX.GARTARO.CaseBook.DataTransferProcedureInfoShort
            pgi.AllowCTB = row.is_use_access_available
            pgi.AllowSendKmToDatamart = row.is_use_data_mart_km
            pgi.AllowSendRegistryToDatamart = row.is_use_data_mart
            pgi.AllowSendRttToDatamart = row.is_use_data_mart_rtt
            pgi.AllowSendReportToDatamart = row.is_use_data_mart_report
            If Not row.Isoutcome_source_typeNull() Then pgi.IsDeptorPayer = row.outcome_source_type = 1
            If Not row.Ismanproc_idNull() Then pgi.ManProcID = row.manproc_id
            Return pgi
        End Function

        ''' <summary>
        ''' Получаем дату последнего обмена данных
        ''' </summary>
        ''' <returns></returns>
        Private Function GetLastDataExchangeFinish() As DateTime

            ' Stays DateTime.MinValue when the user row is missing or its finish column is null.
            ' Callers use MinValue to mean "never exchanged".
            Dim data_exchange_finish As DateTime = DateTime.MinValue

            Dim userDs As UserDS = Nothing

            Using conn = GetConnection()
                userDs = BO.UserBO.GetById(GartaroState.CurrentUser.Id, conn)
                conn.Close()
            End Using

            If userDs.User.Count > 0 Then
                Dim user = userDs.User(0)
                If Not user.Isdata_exchange_finishNull() Then
                    data_exchange_finish = user.data_exchange_finish
                End If
            End If


            Return data_exchange_finish
        End Function


        ''' <summary>
        ''' Returns an opened connection that the caller must dispose. It is PostgreSQL when
        ''' DBConnectionType is "PG" and an Access file otherwise. Every caller in this class wraps
        ''' the result in Using or closes it in Finally.
        ''' </summary>
        Private Function GetConnection() As IDbConnection
            Dim dbType As String = Settings.Instance.DBConnectionType
            Dim connection As IDbConnection = Nothing

            If dbType = "PG" Then
                Dim server As String = Settings.Instance.PGDBServer
                Dim port As String = Settings.Instance.PGDBPort
                Dim userName As String = Settings.Instance.PGDBUser
                Dim password As String = Settings.Instance.PGDBPassword
                Dim catalogName As String = Settings.Instance.PGDBName
                Dim ssl As Boolean = Settings.Instance.PGSSL
                connection = DB.GetPostgresqlConnection(server, port, catalogName, userName, password, ssl)
            Else
                connection = DB.GetMSAccessConnection(Settings.Instance.AConnectedDBPath)
            End If

            DB.OpenDbConnection(connection)

            Return connection
        End Function

#End Region

#Region "Methods for launching process"
        ''' <summary>
        ''' Builds a relative path like "yyyy-MM-dd\yyyy-MM-dd_HH-mm_login.txt". Example: a start at
        ''' 09:05 gives a file ending "_09-05_" followed by the login and ".txt". Because the
        ''' resolution is one minute, two runs in the same minute get the same path.
        ''' </summary>
        Private Function GetLogFileName(startTime As DateTime) As String
            Dim date_str As String = startTime.ToString("yyyy-MM-dd")

            Dim time_str As String = startTime.ToString("HH-mm")

            Dim login_str = GartaroState.CurrentUser.Login

            ' Задаем имя файла логов
            Dim logFilePath As String = IO.Path.Combine(date_str, $"{date_str}_{time_str}_{login_str}.txt")

            Return logFilePath
        End Function

        ''' <summary>
        ''' Prepares the child process but does not start it. It writes the transfer settings as
        ''' JSON to a temp file and passes that path, the datamart URL and the file root as quoted
        ''' arguments. Standard input, output and error are all redirected.
        ''' </summary>
        Private Function CreateNewDataExchangeProcess(transferSettings As DataTransferSettings) As Process
            ' The guard checks the manager's current settings, not the transferSettings argument.
            If _currentSyncSettings Is Nothing Then
                Throw New ArgumentNullException("Настройки должны быть заданы")
            End If


            Dim psi As New ProcessStartInfo()

            ' DataTransfer_Console.exe is expected next to the executing assembly, and it runs
            ' with that folder as its working directory.
            Dim codeBase = Reflection.Assembly.GetExecutingAssembly().Location
            Dim curDir = IO.Path.GetDirectoryName(codeBase)
            Dim appPath = IO.Path.Combine(curDir, "DataTransfer_Console.exe")


            Dim json_serializer = New JavaScriptSerializer()
            Dim str_json As String = json_serializer.Serialize(transferSettings)

            ' The path is kept in a field so CleanExchangeData can delete the file after the
            ' process ends. Because there is only one such field, only one exchange can be tracked
            ' at a time.
            _dtSettingsFileName = IO.Path.GetTempFileName()

            IO.File.WriteAllBytes(_dtSettingsFileName, System.Text.Encoding.UTF8.GetBytes(str_json))

            Dim dataMartLink = Settings.Instance.DataMartLink
            Dim fmPath = Settings.Instance.AConnectedFMRoot
            ' Может быть строка, в которой значение заканчивается на слеш
            ' При передаче этого параметра в консольное приложение, слеш обрамляет последний кавычки, и все падает
            ' В этом месте убираем слеш, чтобы последний символ был кавычкой
            fmPath = fmPath.TrimEnd("\"c)

            ' Each argument is one quoted key=value pair, for example "fmpath=C:\root". The
            ' trailing backslash was trimmed above so that it cannot escape the closing quote.
            Dim parameters As New StringBuilder
            parameters.AppendFormat("""dtsettingspath={0}""", _dtSettingsFileName)
            parameters.AppendFormat(" ""datamarturl={0}""", dataMartLink)
            parameters.AppendFormat(" ""fmpath={0}""", fmPath)

            ' Кодировка консоли берется по OEM-странице текущей культуры
            Dim encoding As Encoding = Encoding.GetEncoding(Globalization.CultureInfo.CurrentCulture.TextInfo.OEMCodePage)

            ' Скрываем окно
            psi.WorkingDirectory = curDir
            psi.FileName = appPath
            psi.CreateNoWindow = True
            ' Redirecting the standard streams requires UseShellExecute to be False.
            psi.UseShellExecute = False
            psi.Arguments = parameters.ToString()
            psi.StandardOutputEncoding = encoding
            psi.StandardErrorEncoding = encoding
            psi.RedirectStandardOutput = True
            psi.RedirectStandardError = True
            ' Needed so StopCurrentDataExchange can send "cancel".
            psi.RedirectStandardInput = True

            Dim proc As New Process()
            proc.StartInfo = psi
            proc.EnableRaisingEvents = True

            Return proc
        End Function

        ''' <summary>
        ''' Records the new process and its settings before queueing the start. This way
        ''' IsDataExchangeProcessing and StopCurrentDataExchangeAndWait already see a running
        ''' exchange. The stopped event is reset before DataExchangeStarted is raised.
        ''' </summary>
        Private Sub LaunchDataExchangeProcess(newExchangeProcess As Process, settings As DataTransferSettings)
            If newExchangeProcess Is Nothing Then
                Throw New ArgumentNullException("Процесс не может быть пустым")
            End If

            m_CurrentDataExchangeProcess = newExchangeProcess
            m_CurrentDataExchangeSettings = settings
            ' Reset so a failure from an earlier run cannot mark this run as failed.
            m_CurrentDataExchangeExitCode = 0

            ' Отмечаем, что идет обмен данных
            m_DataExchnageIsStopped.Reset()

            ' Вызываем событие 
            OnDataExchangeStarted()

            ' Ставим поток на запуск обмена данных
            ThreadPool.QueueUserWorkItem(AddressOf DataExchangeThreadFunc, newExchangeProcess)
        End Sub
#End Region

#Region "Methods for working with running processes"

        ''' <summary>
        ''' Runs on a pool thread. It attaches the output handlers, starts the process, begins
        ''' asynchronous reads and blocks until exit, then stores the exit code. If anything throws,
        ''' such as a missing executable, the failure is logged, the user is warned, automatic
        ''' exchange is disabled and the exit code becomes -1. The Finally block always runs
        ''' CleanExchangeData, which is what signals that the exchange has stopped.
        ''' </summary>
        Private Sub InternalDataExchange(newExchangeProcess As Process)
            Try

                ' Запускаем процесс обновления и ждем его окончания
                newExchangeProcess.EnableRaisingEvents = True
                AddHandler newExchangeProcess.ErrorDataReceived, AddressOf OnErrorOccured
                AddHandler newExchangeProcess.OutputDataReceived, AddressOf OnMessageSent

                ' The Process is disposed when the Using block ends, but the Finally block still
                ' uses the same reference to remove the handlers.
                Using newExchangeProcess
                    newExchangeProcess.Start()
                    newExchangeProcess.BeginOutputReadLine()
                    newExchangeProcess.BeginErrorReadLine()
                    If newExchangeProcess IsNot Nothing Then
                        ' The parameterless WaitForExit also waits for the asynchronous output
                        ' readers to finish, so no lines are raised after CleanExchangeData runs.
                        newExchangeProcess.WaitForExit()
                        m_CurrentDataExchangeExitCode = newExchangeProcess.ExitCode
                    End If
                End Using

            Catch ex As Exception
                Logger.Error("Произошла ошибка при запуске процесса обмена данных", ex)
                Alert.Warning(Nothing, ConstructWarningMessage("Произошла ошибка при попытке запустить обмен данных."))
                DisableAutomaticExchange()
                m_CurrentDataExchangeExitCode = -1
            Finally
                ' Handlers are detached before cleanup, so late output cannot reach this instance.
                UnAssignHandlers(newExchangeProcess)
                CleanExchangeData()
            End Try
        End Sub

        ''' <summary>
        ''' Failures while removing the handlers are logged and swallowed, so CleanExchangeData
        ''' still runs.
        ''' </summary>
        Private Sub UnAssignHandlers(newExchangeProcess As Process)
            Try

                RemoveHandler newExchangeProcess.ErrorDataReceived, AddressOf OnErrorOccured
                RemoveHandler newExchangeProcess.OutputDataReceived, AddressOf OnMessageSent
            Catch ex As Exception
                Logger.Error("Ошибка при попытке отвязаться от событий фонового обмена данных", ex)
            End Try
        End Sub

#End Region

#Region "Methods for scheduling next data exchange"

        ''' <summary>
        ''' Планирует следующий обмен
        ''' </summary>
        Private Sub PlanNextDataExchange(isIntervalExchange As Boolean)
            ' Задаем настройки автоматического обмена

            Dim currentDataTransferSettings As DataTransferSettings = CreateDataTransferInfo(isIntervalExchange)

            ' Если нет процедур на обмен, то регистрируем фиктивный обмен
            If currentDataTransferSettings.Procedures Is Nothing Or currentDataTransferSettings.Procedures.Count() = 0 Then
                ' Если процедур на обмен нет, то просто пишем в БД о запуске фонового обновления
                Logger.Debug("Автоматический обмен данных не будет запущен, т.к. нет процедур на обмен")
                ' With no procedures to exchange, a zero-length "all data up to date" log entry is
                ' written and the finish time moves to now. So the next interval counts from this
                ' moment.
                RegisterFakeDataExchangeEvent()
                ' Planning resumes on another pool thread, because this code runs on the scheduler
                ' thread that StartNextDataExchangeScheduler would abort.
                ThreadPool.QueueUserWorkItem(AddressOf FakeDataExchangeEndCallback)

                Return
            End If

            ' Если обмен не идет, то сразу запускаем обмен
            If Me.m_CurrentDataExchangeProcess Is Nothing Then
                ' Stored for CleanExchangeData, which advances the full-exchange date only for
                ' automatic runs that are not interval runs.
                m_IsCurrentDataExchangeInterval = isIntervalExchange

                LaunchDataExchangeProcess(currentDataTransferSettings)
            Else
                ' The running exchange plans the next run itself when it finishes, unless settings
                ' changed meanwhile.
                Logger.Debug("Автоматический обмен данных не будет запущен, поскольку обмен данных уже запущен")
                ' Если обмен идет, то ничего не делаем
            End If
        End Sub

        ''' <summary>
        ''' Writes a log row with identical start and finish times, marked as started by the timer.
        ''' It updates the user's finish time in the database and mirrors it in _dataExchangeFinish,
        ''' which CalculateIntervalMsec counts the next interval from.
        ''' </summary>
        Private Sub RegisterFakeDataExchangeEvent()
            Using conn = GetConnection()
                Dim ds = New DataExchangeLogDS()
                Dim row As DataExchangeLogDS.DataExchangeLogRow = ds.DataExchangeLog.NewDataExchangeLogRow()
                row.data_exchange_log_id = Guid.NewGuid()
                row.description = "Все данные актуальны. Обновление не требуется."
                Dim startDate As DateTime = DateTime.Now
                row.start_date = startDate
                row.finish_date = startDate
                row.filepath = GetLogFileName(startDate)
                row.user_id = GartaroState.CurrentUser.Id
                row.is_started_by_timer = True
                ds.DataExchangeLog.AddDataExchangeLogRow(row)

                BO.DataExchangeLogBO.Insert(ds, conn)
                BO.UserBO.UpdateDataExchangeFinish(row.finish_date, row.user_id, conn)
                _dataExchangeFinish = startDate
            End Using
        End Sub
#End Region

#Region "Scheduler timer methods"

        ''' <summary>
        ''' Запускает таймер обновления. 
        ''' При срабатывании таймера обновления запускается обмен данными
        ''' </summary>
        Private Sub StartNextDataExchangeScheduler()
            ' Планируем только если обмен не идет
            If m_CurrentDataExchangeProcess Is Nothing Then
                ' The planning lock serialises callers. StopTimer aborts any earlier scheduler
                ' thread, so at most one thread is sleeping toward a run. The running-process
                ' check is repeated inside the lock, because an exchange may have started after
                ' the first check.
                Try
                    SyncLock _planningSyncObj
                        ' Перед запуском нового планирования, отменяем существующие таймеры
                        Logger.Debug("Попытка отменить существующий процесс планирования, при планировании нового")
                        StopTimer()
                        If m_CurrentDataExchangeProcess IsNot Nothing Then Return
                        m_SchedulerThread = New Thread(AddressOf NextDataExchangeSchedulerThreadFunc)
                        ' A background thread does not keep the application alive while it sleeps
                        ' until the next run.
                        m_SchedulerThread.IsBackground = True
                        Try
                            m_SchedulerThread.Start()
                        Catch ex As ThreadStartException
                        End Try
                    End SyncLock
                Catch ex As Exception
                    Logger.Error("Произошла ошибка при подготовке к запуску фонового обновления данных.", ex)
                    Alert.Warning(Nothing, ConstructWarningMessage("Произошла ошибка при подготовке к запуску фонового обновления данных."))
                    DisableAutomaticExchange()
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Останавливает таймер обновления
        ''' </summary>
        Private Sub StopTimer()
            ' Thread.Abort interrupts the sleep in NextDataExchangeSchedulerThreadFunc, which
            ' catches ThreadAbortException and returns without planning.
            If m_SchedulerThread IsNot Nothing Then
                If m_SchedulerThread.IsAlive Then m_SchedulerThread.Abort()
                m_SchedulerThread = Nothing
            End If
        End Sub

#End Region

#Region "Time calculation methods"


        ''' <summary>
        ''' Returns how long to wait, in milliseconds. In interval mode, the next run is the last
        ''' finish plus the interval, or now plus the interval if there was never a finish. Example:
        ''' interval 900 s, last finish 10:00:00, now 10:05:00 gives a run at 10:15:00, which is 600
        ''' s or 600000 ms. Otherwise the earliest full date is moved into the daily full window.
        ''' Past times are clamped to now.
        ''' </summary>
        Private Function CalculateIntervalMsec() As Integer
            Dim nextStartData As DateTime = DateTime.MaxValue
            Dim diff As Integer

            If _currentSyncSettings.IsUseBackgroundWithoutConflict AndAlso _currentSyncSettings.BackgroundWithoutConflictInterval > 0 Then
                If DateTime.Compare(_dataExchangeFinish, DateTime.MinValue) > 0 Then
                    nextStartData = GetNextPlanningData(_dataExchangeFinish, _currentSyncSettings.BackgroundWithoutConflictInterval)
                Else
                    nextStartData = GetNextPlanningData(DateTime.Now, _currentSyncSettings.BackgroundWithoutConflictInterval)
                End If
            Else
                ' Если обмен без конфликта выключен, то время ожидания таймера равно разности между временем начала следующего полного обмена и текущим временем
                ' Время начала полного обмена данных отсчитывается от даты последнего полного обмена

                If DateTime.Compare(_dataExchangeLastUpdateDate, DateTime.MinValue) > 0 Then
                    ' The full exchange is allowed again no earlier than one day after the last
                    ' full-exchange date.
                    nextStartData = _dataExchangeLastUpdateDate.AddDays(1)
                Else
                    ' With no recorded full exchange, planning starts from midnight today and is
                    ' then pushed to today's window start.
                    nextStartData = DateTime.Now.Date
                End If

                Dim nextFullStartData As DateTime = GetNextFullStartDateTime(nextStartData)
                Dim nextFullEndData As DateTime = GetNextFullEndDateTime(nextStartData)

                ' Handles a window that crosses midnight. For example, start 22:00 and finish
                ' 04:00 makes the end 04:00 on the following day.
                If DateTime.Compare(nextFullStartData, nextFullEndData) > 0 Then
                    nextFullEndData = nextFullEndData.AddDays(1)
                End If

                ' Передвигаем начало следующего обмена на начало периода полного обмена
                If DateTime.Compare(nextStartData, nextFullStartData) < 0 Then
                    nextStartData = nextFullStartData
                ElseIf DateTime.Compare(nextStartData, nextFullStartData) >= 0 AndAlso DateTime.Compare(nextStartData, nextFullEndData) <= 0 Then
                    ' Время попадает в период полного обмена, оставляем его без изменений
                Else
                    ' Example with a 02:00 to 06:00 window and an earliest time of 14:00 on day D:
                    ' the start moves day by day to 02:00 on day D+1. The loop stops once the
                    ' start is at or after the earliest time.
                    Do While DateTime.Compare(nextStartData, nextFullStartData) > 0
                        nextFullStartData = nextFullStartData.AddDays(1)
                        nextFullEndData = nextFullEndData.AddDays(1)
                    Loop

                    nextStartData = nextFullStartData
                End If
            End If

            ' Обменов быть не может раньше, чем сейчас
            If DateTime.Compare(nextStartData, DateTime.Now) < 0 Then
                nextStartData = DateTime.Now
            End If

            diff = CInt(DateDiff(DateInterval.Second, DateTime.Now, nextStartData))
            If diff < 0 Then
                ' Невозможная ситуация. Этого не может быть никогда
                nextStartData = DateTime.Now
                diff = 0
            End If

            Logger.DebugFormat("Следующий обмен данных запланирован на: {0}", nextStartData.ToString("dd.MM.yyyy HH:mm:ss"))

            ' Thread.Sleep takes milliseconds, so the second count is multiplied by 1000.
            Return diff * 1000
        End Function

        ''' <summary>
        ''' Возвращает время начала периода полного обмена данных в указанные сутки
        ''' </summary>
        ''' <returns></returns>
        Private Function GetNextFullStartDateTime(nowTime As DateTime) As DateTime
            ' Starts from midnight and uses the empty settings' start time if it parses. It then
            ' uses the current settings' start time if that parses. Example: "02:30" on a given
            ' date gives 02:30 that day. An unparsable value falls back to the previous one.
            Dim timeOfDay As New TimeSpan(0, 0, 0)

            TimeSpan.TryParse(_emptySyncSettings.BackgroundFullStartTime, timeOfDay)

            Dim parsedStart As TimeSpan
            If TimeSpan.TryParse(_currentSyncSettings.BackgroundFullStartTime, parsedStart) Then timeOfDay = parsedStart

            Dim start_date = nowTime.Date
            start_date = start_date.Add(timeOfDay)

            Return start_date
        End Function

        ''' <summary>
        ''' Возвращает время окончания периода полного обмена данных в указанные сутки
        ''' </summary>
        ''' <returns></returns>
        Private Function GetNextFullEndDateTime(nowTime As DateTime) As DateTime
            ' Uses the same fallback chain as GetNextFullStartDateTime, with the finish time. The
            ' result can be earlier than the start, and callers then add a day.
            Dim timeOfDay As New TimeSpan(0, 0, 0)

            TimeSpan.TryParse(_emptySyncSettings.BackgroundFullFinishTime, timeOfDay)

            Dim parsedFinish As TimeSpan
            If TimeSpan.TryParse(_currentSyncSettings.BackgroundFullFinishTime, parsedFinish) Then timeOfDay = parsedFinish

            Dim finish_date = nowTime.Date
            finish_date = finish_date.Add(timeOfDay)

            Return finish_date
        End Function

        ''' <summary>
        ''' Returns DateTime.MaxValue when interval exchange is off. CalculateIntervalMsec calls it
        ''' only when interval exchange is on.
        ''' </summary>
        Private Function GetNextPlanningData(nowTIme As DateTime, intervalSeconds As Integer) As DateTime
            If Not _currentSyncSettings.IsUseBackgroundWithoutConflict Then
                Return DateTime.MaxValue
            Else
                Return nowTIme.AddSeconds(intervalSeconds)
            End If
        End Function
#End Region

#Region "Private helper methods"

        ''' <summary>
        ''' The explicit private implementation can be reached only through an IDisposable
        ''' reference.
        ''' </summary>
        Private Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
        End Sub

        ''' <summary>
        ''' Runs once, guarded by _DisposedFromManualAction. It only sends cancel to a running
        ''' process and does not wait for it to exit. The ApplicationExit subscription and the
        ''' scheduler thread are left as they are.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If _DisposedFromManualAction Then Return

            Dim proc = m_CurrentDataExchangeProcess
            If proc IsNot Nothing Then
                StopCurrentDataExchange()
            End If
            GC.SuppressFinalize(Me)
            _DisposedFromManualAction = True
        End Sub

#End Region

#Region "New message event handlers"

        ''' <summary>
        ''' Обработчик закрытия приложения: прерывает текущий обмен данных
        ''' </summary>
        Private Sub OnApplicationExit(sender As Object, e As EventArgs)
            ' On exit, a running child is asked to cancel but is not waited for.
            If Me.m_CurrentDataExchangeProcess IsNot Nothing Then
                StopCurrentDataExchange()
            End If

            ' Unsubscribes, so this handler runs at most once.
            RemoveHandler Application.ApplicationExit, AddressOf OnApplicationExit

        End Sub

        ''' <summary>
        ''' Inclusive on both ends. For example, 5 is in range for 1 to 5 and 6 is not.
        ''' </summary>
        Private Function CheckIfValueInRange(current As Integer, from As Integer, [to] As Integer) As Boolean
            Return (current >= from AndAlso Not current > [to])
        End Function

#End Region

#Region "Event handling"

        Private Sub OnMessageSent(sender As Object, e As DataReceivedEventArgs)
            ' Null Data marks the end of the stream, and empty lines are ignored, so subscribers
            ' receive only real text.
            If e Is Nothing OrElse String.IsNullOrEmpty(e.Data) Then
                Return
            End If
            OnOutputReceived(e.Data)
        End Sub

        Private Sub OnErrorOccured(sender As Object, e As DataReceivedEventArgs)
            If e Is Nothing OrElse String.IsNullOrEmpty(e.Data) Then
                Return
            End If
            OnErrorReceived(e.Data)
        End Sub

#End Region

#Region "Common events raising"

        ''' <summary>
        ''' Runs on the waiting pool thread after every exchange attempt, whether it succeeded or
        ''' failed. It clears the process, deletes the temp settings file and updates the finish
        ''' times. Then it raises DataExchangeFinished, decides whether to plan again and finally
        ''' signals that no exchange is running.
        ''' </summary>
        Private Sub CleanExchangeData()
            m_CurrentDataExchangeProcess = Nothing
            If IO.File.Exists(_dtSettingsFileName) Then IO.File.Delete(_dtSettingsFileName)
            _dtSettingsFileName = Nothing
            ' On success the finish time is re-read from the user row. If that read fails, now is
            ' used, so the next interval counts from this moment.
            If m_CurrentDataExchangeExitCode = 0 Then
                Try
                    _dataExchangeFinish = GetLastDataExchangeFinish()
                Catch ex As Exception
                    Logger.Warn("Произошла ошибка при получении времени завершения последнего обмена данных, поэтому следующий обмен данных будет запущен, отсчитывая от этого момента.")
                    _dataExchangeFinish = DateTime.Now
                End Try
                ' Only an automatic run that was not an interval run advances the last
                ' full-exchange date to today's date.
                If m_CurrentDataExchangeSettings.IsAutomatic AndAlso Not m_IsCurrentDataExchangeInterval Then
                    _dataExchangeLastUpdateDate = _dataExchangeFinish.Date
                End If
                ' If no full date was ever recorded, it is derived from the finish time by
                ' CalculateLastUpdateDate.
                If DateTime.Compare(_dataExchangeLastUpdateDate, DateTime.MinValue) = 0 Then CalculateLastUpdateDate()
            Else
                Try
                    ' A failed run writes an error log row and sets the finish time to now. If
                    ' even that throws, only the in-memory finish time is set to now.
                    RegisterErrorInDataExchange(m_CurrentDataExchangeSettings.IsAutomatic)
                Catch ex As Exception
                    Logger.Error("Произошла ошибка при записи ошибки обмена данных", ex)
                    _dataExchangeFinish = DateTime.Now
                End Try
            End If

            ' Cleared before the event, so handlers see CurrentSettings as Nothing and
            ' IsDataExchangeProcessing as False.
            m_CurrentDataExchangeSettings = Nothing
            OnDataExchangeFinished()


            ' Если настройки обмена данных не менялись, то запускаем новое планирование
            If Not m_SettingsWasChanged Then
                ' StartNextDataExchangeScheduler aborts any existing scheduler thread before
                ' starting a fresh one.
                StartNextDataExchangeScheduler()
            Else
                ' The flag is consumed here, so only the one run affected by a settings change or
                ' a manual restart stops the scheduler.
                m_SettingsWasChanged = False
                StopTimer()
            End If

            ' Отмечаем, что обмен данных не ведется
            m_DataExchnageIsStopped.Set()

            Logger.Debug("Закончился обмен")
        End Sub

        ''' <summary>
        ''' Records a failed run as a log row with identical start and finish times, marked as
        ''' timer-started only when the failed run was automatic. It updates the user's finish time
        ''' both in the database and in memory.
        ''' </summary>
        Private Sub RegisterErrorInDataExchange(isStartedByTimer As Boolean)
            Using conn = GetConnection()
                Dim ds = New DataExchangeLogDS()
                Dim row As DataExchangeLogDS.DataExchangeLogRow = ds.DataExchangeLog.NewDataExchangeLogRow()
                row.user_id = GartaroState.CurrentUser.Id
                row.description = "Ошибка при обновлении данных."

                Dim finishDate As DateTime = DateTime.Now
                row.filepath = GetLogFileName(finishDate)
                row.start_date = finishDate
                row.finish_date = finishDate
                row.is_started_by_timer = isStartedByTimer
                row.data_exchange_log_id = Guid.NewGuid()
                ds.DataExchangeLog.AddDataExchangeLogRow(row)

                BO.DataExchangeLogBO.Insert(ds, conn)
                BO.UserBO.UpdateDataExchangeFinish(finishDate, row.user_id, conn)
                _dataExchangeFinish = finishDate
            End Using
        End Sub

        Private Sub OnDataExchangeStarted()
            Logger.Debug("Начался обмен")
            RaiseEvent DataExchangeStarted()
        End Sub

        Private Sub OnDataExchangeFinished()
            RaiseEvent DataExchangeFinished()
        End Sub

        ''' <summary>
        ''' MessageSentEvent is the hidden field Visual Basic generates for the event. An exception
        ''' from a subscriber is logged so it cannot escape into the output reader.
        ''' </summary>
        Private Sub OnOutputReceived(message As String)
            If Not MessageSentEvent Is Nothing Then
                Try
                    RaiseEvent MessageSent(message)
                Catch ex As Exception
                    Logger.Error("Ошибка при получении сообщения от обмена данных", ex)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Handles error lines the same way OnOutputReceived handles output lines, through the
        ''' event's hidden field and with subscriber exceptions logged.
        ''' </summary>
        Private Sub OnErrorReceived(message As String)
            If Not ErrorSentEvent Is Nothing Then
                Try
                    RaiseEvent ErrorSent(message)
                Catch ex As Exception
                    Logger.Error("Ошибка при получении сообщения об ошибке от обмена данных", ex)
                End Try
            End If
        End Sub

#End Region

#Region "Data exchange and scheduler ThreadPool methods"
        ''' <summary>
        ''' Функция, которая выполняет обмен данных в отдельном потоке
        ''' </summary>
        ''' <param name="parameter">Процесс обмена данных</param>
        Private Sub SchedulerThreadFunc(parameter As Object)
            ' Thread-pool entry point for ReloadSettings. The parameter is unused.
            StartNextDataExchangeScheduler()
        End Sub

        ''' <summary>
        ''' Функция, которая выполняет обмен данных в отдельном потоке
        ''' </summary>
        ''' <param name="parameter">Процесс обмена данных</param>
        Private Sub DataExchangeThreadFunc(parameter As Object)
            ' Thread-pool entry point that receives the Process queued by
            ' LaunchDataExchangeProcess.
            InternalDataExchange(DirectCast(parameter, Process))
        End Sub

        Private Sub FakeDataExchangeEndCallback(parameters As Object)
            ' Plans again after a run that had no procedures, from a thread other than the
            ' scheduler thread.
            StartNextDataExchangeScheduler()
        End Sub

#End Region

#Region "Scheduler thread callback"

        ''' <summary>
        ''' Поток, в котором ожидается наступление времени обмена
        ''' </summary>
        Private Sub NextDataExchangeSchedulerThreadFunc()
            ' Runs on the dedicated scheduler thread. It picks up the default settings, stops if
            ' background exchange is off, computes the wait and decides between an interval and a
            ' full run for the wake-up time. It then sleeps and plans the run. The sync lock is
            ' held through the sleep, and an abort from StopTimer releases it as the thread
            ' unwinds.
            Try
                SyncLock _syncLockObject
                    Logger.Debug("Начало планирования следующего фонового обмена данных")
                    ' Копируем настройки по умолчанию в настройки текущего обмена
                    _currentSyncSettings = _defaultSyncSettings
                    ' Если не задана ни одна из настроек по умолчанию, то не планируем следующий обмен
                    If Not _currentSyncSettings.IsUseBackground OrElse Not (_currentSyncSettings.IsUseBackgroundFull OrElse _currentSyncSettings.IsUseBackgroundWithoutConflict) Then
                        ' Planning needs IsUseBackground together with at least one of full or
                        ' interval exchange.
                        Logger.Debug("Автоматический обмен данных не будет запланирован из-за настроек пользователя")
                        Return
                    End If

                    'Вычисляем промежуток времени, через который запустится обмен:
                    'Вычисляем время ожидания в миллисекундах
                    Dim sleepTime As Integer = CalculateIntervalMsec()

                    ' The run type is decided from the predicted wake-up time before sleeping, not
                    ' from the time the thread actually wakes.
                    Dim isIntervalExchange As Boolean = Me.IsIntervalExchange(DateTime.Now.AddMilliseconds(sleepTime))

                    'Ждем наступления момента обновления
                    If sleepTime > 0 Then
                        Threading.Thread.Sleep(sleepTime)
                    End If


                    ' Планируем запуск процесса обмена
                    PlanNextDataExchange(isIntervalExchange)
                End SyncLock
            Catch exTrd As ThreadAbortException
                ' An abort means StopTimer cancelled this planned run, so it ends quietly.
                Return
            Catch ex As Exception
                ' Any other failure disables automatic exchange until settings are reloaded.
                Logger.Error("Произошла ошибка при подготовке к запуску фонового обновления данных.", ex)
                Alert.Warning(Nothing, ConstructWarningMessage("Произошла ошибка при подготовке к запуску фонового обновления данных"))
                DisableAutomaticExchange()
            End Try
        End Sub

        ''' <summary>
        ''' Decides the kind of run. With interval exchange only, the answer is True. With full
        ''' exchange only, it is False. With both, it is False only when nextExchangeTime falls
        ''' inside the next full window. Example: with a 02:00 to 06:00 window, a wake-up at 03:10
        ''' on the window's day means a full run.
        ''' </summary>
        Private Function IsIntervalExchange(nextExchangeTime As DateTime) As Boolean
            ' По умолчанию обмен по интервалу
            Dim result As Boolean = True
            If _currentSyncSettings.IsUseBackgroundWithoutConflict Then
                If _currentSyncSettings.IsUseBackgroundFull Then
                    ' Выясняем, следующее время обмена полное или по интервалу

                    ' Суточный полный обмен данных будет запускаться начиная со следующего дня после последнего полного обмена
                    Dim nextStartDataFull As DateTime = _dataExchangeLastUpdateDate.AddDays(1)
                    ' The window is taken from the later of one day after the last full date and
                    ' now, so an overdue full exchange checks against today's window.
                    If DateTime.Compare(nextStartDataFull, DateTime.Now) < 0 Then
                        nextStartDataFull = DateTime.Now
                    End If

                    Dim nextFullStartData As DateTime = GetNextFullStartDateTime(nextStartDataFull)
                    Dim nextFullEndData As DateTime = GetNextFullEndDateTime(nextStartDataFull)

                    ' A window that crosses midnight ends the next day.
                    If DateTime.Compare(nextFullStartData, nextFullEndData) > 0 Then
                        nextFullEndData = nextFullEndData.AddDays(1)
                    End If

                    ' Если следующее время фонового обновления попадает в период работы полного обмена данных,
                    ' то расчитываем, что следующий обмен полный
                    If DateTime.Compare(nextExchangeTime, nextFullStartData) >= 0 AndAlso DateTime.Compare(nextExchangeTime, nextFullEndData) <= 0 Then
                        result = False
                    Else
                        result = True
                    End If
                End If
            Else
                result = False
            End If
            Return result
        End Function

#End Region

    End Class
End Namespace
