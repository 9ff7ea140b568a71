' Main window of the desktop application. The constructor builds the controller and state; Load
' restores the window geometry from Settings.Instance, hosts WPF panels (navigation, toolbar,
' manager tasks) in ElementHost controls and runs the start-up commands. Menu clicks are forwarded
' by command name to the controller's DoCommand. Settings.Instance is the shared store: read on
' load, and written back on resize, panel collapse and close. In local-database mode a 60-second
' timer checks the master database's reachability on a background thread and marshals the result
' back to the UI thread. The form also filters key messages for hot keys, docks or floats the
' messenger form in a right-hand panel, and shows update notifications pushed by UpdateManager.
Imports System.Reflection
Imports System.Timers
Imports GARTARO.Common.CS
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.UI
Imports GALRIRIX.GARTARO.UIBase

Namespace CreditorClaims
Partial Public Class MainForm2
    Implements IView, IMessageFilter, IUpdateNotifier

#Region "Отладка"
    ''' <summary>
    ''' Shared logger for timing marks, such as the start and end of a procedure-list reload in
    ''' ReloadProcedureList.
    ''' </summary>
    Private Shared _optimizationLog As log4net.ILog = GALRIRIX.GARTARO.Common.OptimizationLog.Log
    ''' <summary>
    ''' Class-wide logger; FormMainClosed writes to it any exception raised while the form shuts
    ''' down.
    ''' </summary>
    Private Shared _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(MainForm2))
#End Region

#Region "Конструкторы"

    ''' <summary>
    ''' Конструктор
    ''' </summary>
    Public Sub New(ByVal projectFiles As String())

        ' Этот вызов является обязательным для конструктора форм Windows Forms.
        InitializeComponent()

        ' The filter is registered before any other set-up, so PreFilterMessage sees every message
        ' posted to this thread from now on. FormMainClosed removes it again; otherwise the
        ' application would keep a reference to a closed form.
        Application.AddMessageFilter(Me)

        '' временно, до введения типов субъектов
        mnuServiceManagers.Visible = False

        ' The tooltip below is set only when GetWindowsVersion returns none of 1, 2 or 3.
        Dim windowsVersion = GALRIRIX.Common.SystemUtils.GetWindowsVersion

        '' Временно для 7 и выше. Для XP не срабатывает всплывающая подсказка
        If windowsVersion <> 1 AndAlso
            windowsVersion <> 2 AndAlso windowsVersion _
            <> 3 Then
            ' Shows "Выбор процедуры" when the pointer rests on the bottom-right panel.
            ttLeft.SetToolTip(Me.pnlRightBottom, "Выбор процедуры")
        End If

        '' Инициализируем внутренние объекты
        Me.Initial()

        ' The delegate wraps ReloadProcedureList so RaiseProcedureListRefresh can pass it to
        ' Control.Invoke from any thread.
        Me._refreshHandler = New ProcedureListRefreshHandler(AddressOf Me.ReloadProcedureList)
        _projectFiles = projectFiles

        ' TaskScheduler.Instance is a single shared object, so its handler is removed before it is
        ' added. If an earlier form already attached it, the handler still runs once per Idle, not
        ' twice. FormMainClosed detaches it again.
        RemoveHandler Application.Idle, AddressOf TaskScheduler.Instance.OnTimerTick
        AddHandler Application.Idle, AddressOf TaskScheduler.Instance.OnTimerTick
        ' No matching RemoveHandler runs beforehand. The subscription is dropped in
        ' FormMainClosed.
        AddHandler BO.MessageBO.ExistActualNews, AddressOf ShowNewsPanel
    End Sub

    ''' <summary>
    ''' Показать новости
    ''' </summary>
    ''' <param name="news">Новости</param>
    Private Sub ShowNewsPanel(news As List(Of NewsDS.NewsRow))
        ' An empty list shows nothing. For a non-empty list only the last row is shown, so earlier
        ' news in the same batch is skipped.
        If news.Count > 0 Then
            ' The event may be raised off the UI thread. Invoke runs the dialog on the form's
            ' thread and blocks the raising thread until the dialog closes.
            If Me.InvokeRequired Then
                Me.Invoke(Sub() ShowNewsPanel(news.Last))
            Else
                ShowNewsPanel(news.Last)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Показать новость
    ''' </summary>
    ''' <param name="newsRow">Новость</param>
    Private Sub ShowNewsPanel(newsRow As NewsDS.NewsRow)
        ' The dialog is modal and is disposed by the Using block as soon as the user closes it.
        Using form = New NewsDialog()
            form.SetNews(newsRow)
            form.ShowDialog()
        End Using
    End Sub

#End Region

#Region "Свойства"

    ''' <summary>
    ''' Interval is 60000 ms, one check per minute. WithEvents lets m_Timer_Elapsed attach through
    ''' Handles. A System.Timers.Timer raises Elapsed on a thread-pool thread, not the UI thread.
    ''' RefreshReplicaState starts and stops it.
    ''' </summary>
    Friend WithEvents m_Timer As System.Timers.Timer = New System.Timers.Timer(60000)
    ''' <summary>
    ''' Zero means "not measured yet". CurrentSystemSize fills it from the screen DPI on first read.
    ''' </summary>
    Private _systemScale As Double = 0

#Region "Реализация IView"

    ''' <summary>
    ''' Lazily creates the controller if it is still Nothing, although Initial already creates one
    ''' during construction.
    ''' </summary>
    Public ReadOnly Property ManagerTaskController As Global.ManagerTaskController
        Get
            If IsNothing(_managerTaskController) Then _managerTaskController = New Global.ManagerTaskController
            Return _managerTaskController
        End Get
    End Property

    Public Property Controller As IController Implements IView.Controller
        Get
            Return _controller
        End Get
        Set(value As IController)
            ' Any IController other than MainMenuController fails the cast here. The State setter
            ' likewise accepts only GartaroState.
            _controller = CType(value, MainMenuController)
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the strongly typed _state field as IState. GARTAROState below exposes the
    ''' same object without a cast.
    ''' </summary>
    Public Property State As IState Implements IView.State
        Get
            Return _state
        End Get
        Set(value As IState)
            _state = CType(value, Global.CreditorClaims.GartaroState)
        End Set
    End Property

    Public ReadOnly Property GARTAROState As Global.CreditorClaims.GartaroState
        Get
            Return _state
        End Get
    End Property

#End Region

    ''' <summary>
    ''' DPI scale relative to 96 DPI, measured once per form and then cached. At 144 DPI it is 144 /
    ''' 96 = 1.5, so a 200-pixel design width becomes 300. Creating Graphics needs a window handle,
    ''' so the first read must come after the handle exists.
    ''' </summary>
    Private ReadOnly Property CurrentSystemSize As Double
        Get
            If Me._systemScale = 0 Then
                '' инициализируем
                Using grGraphics As Graphics = Me.CreateGraphics()
                    Me._systemScale = grGraphics.DpiX / 96
                End Using
            End If
            Return Me._systemScale
        End Get
    End Property

#End Region

#Region "Переменные"

    ''' <summary>
    ''' Set once in the constructor and used only by RaiseProcedureListRefresh.
    ''' </summary>
    Private _refreshHandler As ProcedureListRefreshHandler

    Private _controller As MainMenuController = Nothing

    Private _managerTaskController As Global.ManagerTaskController = Nothing

    Private _state As Global.CreditorClaims.GartaroState = Nothing

    ''' <summary>
    ''' Three WinForms hosts for WPF content: the full navigation panel, the mini navigation panel
    ''' and the manager task list. They are filled in Load by InitNavigatePanels and
    ''' InitManagerTaskPanel.
    ''' </summary>
    Private ehNavigateFull As New Integration.ElementHost
    Private ehNavigateMini As New Integration.ElementHost
    Private ehManagerTask As New Integration.ElementHost

    ''' <summary>
    ''' Проекты
    ''' </summary>
    Private _projectFiles As String() = {}

    ''' <summary>
    ''' WPF task list, hosted in ehManagerTask and driven by the ShowManagerTaskPanel,
    ''' CollapseManagerTaskPanel and RefreshManagerTaskList group of methods.
    ''' </summary>
    Friend _managerTaskList As PanelManagerTaskList = New PanelManagerTaskList

#End Region

#Region "Константы"

    ''' <summary>
    ''' Ширина закрытой панели
    ''' </summary>
    Private Const ClosedPanelWidth As Integer = 55

    ''' <summary>
    ''' Ширина раскрытой панели
    ''' </summary>
    Private Const OpenedPanelWidth As Integer = 200
#End Region

#Region "Состояние панели задач"

    ''' <summary>
    ''' Starts as Expanded. CollapseManagerTaskPanel sets it to Collapsed and HideManagerTaskPanel
    ''' sets it to Hidden. No method in this class sets it back to Expanded.
    ''' </summary>
    Private _taskPanelState As ExpandState = ExpandState.Expanded

#End Region

    ''' <summary>
    ''' Both navigation panels always exist. SetLeftPanelExpanded decides which of their hosts is
    ''' visible.
    ''' </summary>
    Friend _fullNavigatePanel As PanelNavigateFull = New PanelNavigateFull
    Friend _miniNavigatePanel As PanelNavigateMini = New PanelNavigateMini

    ''' <summary>
    ''' The toolbar is created here but configured only in Load, by InitToolbar, before it is put
    ''' into an ElementHost in pnlUp.
    ''' </summary>
    Friend _mainToolbar As MainToolbar = New MainToolbar

    ''' <summary>
    ''' False until Load has applied the saved geometry. FormMainSizeChanged checks it so the
    ''' intermediate sizes set during Load are not written back to Settings.
    ''' </summary>
    Private _isViewInitialized As Boolean = False

    ''' <summary>
    ''' Holds the messenger window, whether it is docked in pnlRightClubAU or floating. It stays
    ''' Nothing until ShowMessenger runs.
    ''' </summary>
    Private _messengerForm As ClubAuMessengerForm

    ''' <summary>
    ''' Keys.Pause is used as the "no pending combination" marker. PreFilterMessage ignores every
    ''' message while _lastKeys holds it, and resets it to Pause after handling a hot key.
    ''' </summary>
    Private _lastKeys As System.Windows.Forms.Keys = System.Windows.Forms.Keys.Pause

    ''' <summary>
    ''' Instance logger for errors raised while stopping the background data exchange on close.
    ''' </summary>
    Private ReadOnly _exchangeLog As log4net.ILog = log4net.LogManager.GetLogger(Me.GetType())

    ''' <summary>
    ''' The most recent update notification. MoveUpdateNotification moves it to follow the main
    ''' form.
    ''' </summary>
    Private _updateNotification As UpdateNotificationForm

#Region "Приватные методы"

#Region "Инициализация"

    ''' <summary>
    ''' Инициализация
    ''' </summary>
    Private Sub Initial()
        '' Контроллер
        Me._controller = New MainMenuController(Me)

        '' Состояние
        Me._state = New Global.CreditorClaims.GartaroState(Me)

        ' Set while the form is first built. LoadData and the controller read shared state from
        ' the same GartaroState object.
        GARTAROState.IsFirstLoading = True
        ' Created after _controller and _state are assigned, so anything it reads from this view
        ' already exists.
        ActionController.Create(Me)
        Me._managerTaskController = New Global.ManagerTaskController
    End Sub

    ''' <summary>
    ''' Extends the base repaint with a full data refresh: the controller's "Refresh" command, then
    ''' the menu items and window title, a queued refresh in TaskScheduler, and the export and
    ''' import menu states.
    ''' </summary>
    Public Overrides Sub Refresh()
        MyBase.Refresh()
        Controller.DoCommand("Refresh")
        RefreshMenuItem()
        TaskScheduler.Instance.QueueMainFormRefresh()
        Me.mnuExportProcedure.Enabled =
            Controller.EnabledCommand("ServiceExportProcedure")
        Me.mnuImportProcedure.Enabled =
            Controller.EnabledCommand(AppMenuCommands.Import.Procedure)
    End Sub

    ''' <summary>
    ''' MyBase.Refresh runs inside Me.Refresh, so the list is refilled only after the view and menus
    ''' have been refreshed. "SelectProcedureFromState" runs after "FillProcedureList" because it
    ''' needs the filled list to select the procedure recorded in state.
    ''' </summary>
    Public Sub ReloadProcedureList()
        _optimizationLog.Info("Начали обновлять список процедур")
        Me.Refresh()

        Controller.DoCommand("FillProcedureList")
        Controller.DoCommand("SelectProcedureFromState")
        _optimizationLog.Info("Закончили обновлять список процедур")
    End Sub

    ''' <summary>
    ''' Control.Invoke runs the reload on the UI thread and waits for it to finish, so callers on
    ''' worker threads may use it. It needs the form's handle to exist.
    ''' </summary>
    Public Sub RaiseProcedureListRefresh()
        Invoke(_refreshHandler)
    End Sub

    ''' <summary>
    ''' Обновление основного меню при выборе записи в списке 
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RefreshMenuItem()
        ' In local-database mode only the "go online" items (merge, reset) are shown; otherwise
        ' only "go offline" is shown.
        Me.mnuServiceReplica.Visible = Not Settings.Instance.IsLocalDB
        Me.mnuServiceMergeReplica.Visible = Settings.Instance.IsLocalDB
        Me.mnuServiceResetReplica.Visible = Settings.Instance.IsLocalDB

        Me.RefreshText()
        RefreshReplicaState()

        ' Nothing is reloaded into the toolbar until State has been assigned.
        If (Not Me.State Is Nothing) Then
            _mainToolbar.RefreshAccessDB()
        End If
    End Sub

    ''' <summary>
    ''' Получения текста заголовка
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetTitle() As String
        ' The title has the form "(login - group title - role title)". The group part is added
        ' only when a project group is chosen. The role part is added only when one of the user's
        ' roles belongs to that group; FirstOrDefault takes the first match.
        Dim Text As String = String.Format("Помощник арбитражного управляющего ({0}", Global.CreditorClaims.GartaroState.CurrentUser.Login)
        If Not IsNothing(GARTAROState.ProjectGroup) Then
            Text = String.Format("{0} - {1}", Text, GARTAROState.ProjectGroup.Title)
            If Not IsNothing(Global.CreditorClaims.GartaroState.CurrentUser.UserRoles) AndAlso Global.CreditorClaims.GartaroState.CurrentUser.UserRoles.Count > 0 Then
                Dim userRole = Global.CreditorClaims.GartaroState.CurrentUser.UserRoles.FirstOrDefault(
                    Function(role) role.ProjectGroup.Id = GARTAROState.ProjectGroup.Id)
                If Not IsNothing(userRole) Then
                    Text = String.Format("{0} - {1}", Text, userRole.Role.Title)
                End If
            End If
        End If
        ' The closing bracket is always added, even when only the login is present.
        Text += ")"
        Return Text
    End Function

    Private Sub RefreshText()
        Dim Text = GetTitle()

        ' Appended after the title bracket, for example "...(login) [Автономный режим] (...)".
        If Settings.Instance.IsLocalDB Then
            Text &= " [Автономный режим]"
        End If

        ' With connection type "PG" the title shows server, port and database name. Any other type
        ' shows the connected database path.
        If Settings.Instance.DBConnectionType = "PG" Then
            Text &= String.Format(" (Postgres\{0}:{1}\{2})", Settings.Instance.PGDBServer, Settings.Instance.PGDBPort, Settings.Instance.PGDBName)
        Else
            Text &= String.Format(" ({0})", Settings.Instance.AConnectedDBPath)
        End If

        ' Replacing the whole text also removes any " (фоновый обмен)" suffix added by
        ' EnableBackgroundLoadIndicator.
        Me.Text = Text
    End Sub

    ''' <summary>
    ''' Обновление информации о состоянии автономной работы
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RefreshReplicaState()
        ' Online mode needs no master-database polling, so the timer is stopped.
        If Not Settings.Instance.IsLocalDB Then
            Me.m_Timer.Stop()
        Else
            ' In local mode the state is checked at once on the calling thread; the timer then
            ' repeats the check every minute. The Enabled test avoids restarting an already
            ' running timer.
            Me.CheckAccessDB()
            If Not Me.m_Timer.Enabled Then Me.m_Timer.Start()

        End If
    End Sub

    ''' <summary>
    ''' Runs the check on a new background thread, so a slow database call does not block the timer
    ''' thread or the UI. IsBackground keeps the thread from holding the process open on exit.
    ''' </summary>
    Private Sub CheckAccessDBWithThread()
        Dim thread As Threading.Thread = New Threading.Thread(AddressOf CheckAccessDB)
        thread.IsBackground = True
        thread.Start()
    End Sub

    ''' <summary>
    ''' RefreshMasterDbState runs on whatever thread calls this method. Only the display and prompt
    ''' are moved to the UI thread, through Invoke, when called from the worker thread.
    ''' </summary>
    Private Sub CheckAccessDB()
        _controller.RefreshMasterDbState()
        If Me.InvokeRequired Then
            Me.Invoke(Sub() ShowAccessDBState())
        Else
            ShowAccessDBState()
        End If
    End Sub

    Private Sub ShowAccessDBState()
        _mainToolbar.RefreshAccessDB()
        ' The prompt needs both flags. IsTimerActive is cleared before the modal question. A later
        ' tick handled while the dialog is open then sees False and does not ask a second time.
        If GARTAROState.IsTimerActive AndAlso GARTAROState.IsAccessMasterDB Then
            GARTAROState.IsTimerActive = False
            ' Only a "Yes" runs "ServiceMergeReplica2". A "No" leaves local mode on, with
            ' IsTimerActive already cleared.
            If Alert.YesNo(Me, "Основная база доступна. Перейти в основной режим?") Then
                Controller.DoCommand("ServiceMergeReplica2")
            End If
        End If
    End Sub

#End Region

#Region "Методы-обработчики событий"

    ''' <summary>
    ''' Обработчик события тика таймера подключения к основной базе
    ''' </summary>
    ''' <param name="sender">Источник события</param>
    ''' <param name="e">Аргументы события</param>
    ''' <remarks></remarks>
    Private Sub m_Timer_Elapsed(sender As Object, e As EventArgs) Handles m_Timer.Elapsed
        ' Elapsed arrives on a thread-pool thread; the check itself runs on a further background
        ' thread.
        CheckAccessDBWithThread()
    End Sub

    ''' <summary>
    ''' Обработчик события загрузки формы
    ''' </summary>
    Private Sub FormMainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Any exception in start-up warns the user, shows the error and closes the form. This
        ' includes exceptions other than IOException from ProcessProjectFiles.
        Try
            ' On first run the window fills the screen's working area with a 20-pixel margin on
            ' every side. For a 1920 x 1040 working area this gives 1880 x 1000 at (20, 20).
            If Settings.Instance.IsFirstRun Then
                '' Открытие на весь экран
                Dim bsScreen = Screen.FromHandle(Me.Handle)
                Settings.Instance.AWindowWidth = bsScreen.WorkingArea.Width - 40
                Settings.Instance.AWindowHeight = bsScreen.WorkingArea.Height - 40
                Settings.Instance.AWindowLeft = 20
                Settings.Instance.AWindowTop = 20

                ' Under this condition the left panel is saved as collapsed for the first run.
                If StartupModule.IsShuttingDown Then
                    Settings.Instance.AShowPanel = False
                End If
            End If

            '' определяем свойства окна
            Me.Width = Settings.Instance.AWindowWidth
            ' These assignments fire SizeChanged and LocationChanged. The handler ignores them
            ' because _isViewInitialized is still False.
            Me.Height = Settings.Instance.AWindowHeight
            Me.Left = Settings.Instance.AWindowLeft
            Me.Top = Settings.Instance.AWindowTop

            If Settings.Instance.AWindowMaximized Then
                Me.WindowState = FormWindowState.Maximized
            End If

            ' From here on, size and location changes are saved to Settings.
            Me._isViewInitialized = True

            ' The section is chosen before the panels are built; the "CurrentSection" command
            ' below runs it.
            Me.SelectSection()

            ' Child index sets z-order, and WinForms docks higher indexes first. The manager task
            ' panel (2) is laid out before the body (1), and the splitter (0) last.
            Me.pnlRightBody.Controls.SetChildIndex(Me.splManagerTask, 0)
            Me.pnlRightBody.Controls.SetChildIndex(Me.pnlManagerTask, 2)
            Me.pnlRightBody.Controls.SetChildIndex(Me.pnlBody, 1)

            Dim showPanel = Settings.Instance.AShowPanel
            Dim leftPanelWidth = Settings.Instance.ALeftPanelWidth

            ''Показываем панельки
            Me.InitNavigatePanels()
            ' InitNavigatePanels ends in SetLeftPanelExpanded, which reads CurrentSystemSize. That
            ' fills _systemScale before InitToolbar receives the raw field on the next lines; with
            ' a different order it would still be 0.
            Me.InitManagerTaskPanel()

            Dim toolbarHost As New Integration.ElementHost
            _mainToolbar.InitToolbar(Me, _systemScale)
            toolbarHost.Child = _mainToolbar
            toolbarHost.Dock = DockStyle.Fill

            Me.pnlUp.Controls.Add(toolbarHost)

            ' Called once directly so the toolbar lays out for the current size. The handler then
            ' follows every later resize.
            _mainToolbar.MainFormResize(Me, Nothing)
            AddHandler Me.Resize, AddressOf _mainToolbar.MainFormResize
            ' Runs after the toolbar exists, because RefreshMenuItem calls
            ' _mainToolbar.RefreshAccessDB once State is set.
            RefreshMenuItem()

            GALRIRIX.GARTARO.Reports.GeneratorUtil.SaveAllLogoToDisk()

            ' The list is filled before the procedure saved in the registry is selected, and the
            ' section command runs only after a procedure is current.
            Controller.DoCommand("FillProcedureList")
            Controller.DoCommand("SelectProcedureFromRegistry")

            Controller.DoCommand("FillManagerProperties")

            Controller.DoCommand(GARTAROState.CurrentSection)
            GARTAROBaseController.Instance.DoCommand("CreateSectionMenu")

            ' Runs after a procedure is selected, because the imported project uses ManProcId and
            ' DebtorID from state.
            Me.ProcessProjectFiles()

            If (Settings.Instance.AShowManagerTaskPanel) Then
                Me._managerTaskList.LoadTaskListView()
                Me.ShowManagerTaskPanel()
            End If
            Me.RefreshToolbar()

            ' The user record is re-read by Id on each call. The messenger reopens only if it was
            ' left open.
            If BO.UserBO.GetById(Global.CreditorClaims.GartaroState.CurrentUser.Id).User(0).club_au_is_opened Then
                'нужно открыть мессенджер
                ShowMessenger(True)
            End If

            ' LoadData then runs on every Idle event until FormMainClosed removes it.
            AddHandler Application.Idle, AddressOf Me.LoadData

            UpdateManager.GetInstance().Subscribe(Me)

            Try
                ' AutoDataTransferManager.Instance is shared, so any earlier subscription is
                ' dropped before adding, keeping one handler of each kind. Any exception from the
                ' removal is ignored.
                RemoveHandler AutoDataTransferManager.Instance.DataExchangeStarted, AddressOf Me.EnableBackgroundLoadIndicator
                RemoveHandler AutoDataTransferManager.Instance.DataExchangeFinished, AddressOf Me.DisableBackgroundLoadIndicator
            Catch
            End Try
            AddHandler AutoDataTransferManager.Instance.DataExchangeStarted, AddressOf Me.EnableBackgroundLoadIndicator
            AddHandler AutoDataTransferManager.Instance.DataExchangeFinished, AddressOf Me.DisableBackgroundLoadIndicator

            ' In local mode the exchange settings are not reloaded.
            If Not Settings.Instance.IsLocalDB Then
                AutoDataTransferManager.Instance.ReloadSettings()
            End If
        Catch ex As Exception
            Alert.Warning(Nothing,
                  "Произошла ошибка. Работа программы будет завершена. Попробуйте перезапустить программу.")
            Alert.ShowErrorBox(ex)
            Me.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Выбор раздела
    ''' </summary>
    Private Sub SelectSection()
        ' Public static fields of the class are read by reflection; GetValue(Nothing) reads a
        ' static field without an instance.
        Dim fieldList As FieldInfo() = GetType(GARTAROSectionCommands).GetFields(BindingFlags.Static Or
                                                                             BindingFlags.Public)
        Dim existActiveSection As Boolean = False
        For Each fieldInfo As FieldInfo In fieldList
            ' Valid sections are the values of the public static fields of GARTAROSectionCommands. An
            ' unknown saved section falls back to "ActionSection".
            If fieldInfo.GetValue(Nothing).ToString() = Settings.Instance.ASection Then
                existActiveSection = True
                Exit For
            End If
        Next

        If existActiveSection Then
            Me.GARTAROState.CurrentSection = Settings.Instance.ASection
        Else
            Me.GARTAROState.CurrentSection = "ActionSection"
        End If
    End Sub

    ''' <summary>
    ''' Обработчик события закрытия формы
    ''' </summary>
    Private Sub FormMainClosed(sender As Object, e As EventArgs) Handles Me.Closed
        ' Handlers and the message filter go first, so no Idle callback or key message reaches a
        ' closing form. An exception at any step skips the rest and is only logged.
        Try
            RemoveHandler Application.Idle, AddressOf TaskScheduler.Instance.OnTimerTick
            RemoveHandler Application.Idle, AddressOf Me.LoadData
            RemoveHandler BO.MessageBO.ExistActualNews, AddressOf ShowNewsPanel
            Application.RemoveMessageFilter(Me)

            ' The section, left-procedure and debtor are saved so the next start can restore them.
            ' ARightPanel is always saved as False.
            Me.GARTAROState.ContentView.SaveSettings()
            Settings.Instance.ASection = Me.GARTAROState.CurrentSection
            Settings.Instance.ARightPanel = False

            Settings.Instance.ALastDeptor = GARTAROState.DebtorID
            Settings.Instance.ALastProcedure = GARTAROState.ProcedureID

            ' Dispose runs before the remaining clean-up; the calls after it use only shared
            ' singletons and GARTAROState.
            MyBase.Dispose()
            UpdateManager.GetInstance().Unsubscribe(Me)
            Try
                RemoveHandler AutoDataTransferManager.Instance.DataExchangeStarted, AddressOf Me.EnableBackgroundLoadIndicator
                RemoveHandler AutoDataTransferManager.Instance.DataExchangeFinished, AddressOf Me.DisableBackgroundLoadIndicator
                ' The exchange is switched off and any transfer in progress cancelled. Failures
                ' here are logged and do not stop the Application.Exit below.
                AutoDataTransferManager.Instance.DisableAutomaticExchange()
                AutoDataTransferManager.Instance.CancelDataTransfer()
            Catch ex As Exception
                _exchangeLog.Error("Произошла ошибка при завершении фонового обмена данных", ex)
            End Try
            ' Only when IsExit is set does closing this window end the application; otherwise the
            ' message loop keeps running.
            If (GARTAROState.IsExit) Then Application.Exit()

        Catch ex As Exception
            _log.Error(ex)
        End Try
    End Sub

    Private Sub EnableBackgroundLoadIndicator()
        ' The suffix is appended to whatever title is current. Calling it twice without Disable
        ' adds it twice.
        Me.Text &= " (фоновый обмен)"
    End Sub

    Private Sub DisableBackgroundLoadIndicator()
        ' Replace removes every occurrence of the suffix. If RefreshText ran in between, the
        ' suffix is already gone and nothing changes.
        Me.Text = Me.Text.Replace(" (фоновый обмен)", "")
    End Sub

    ''' <summary>
    ''' Обработчик события изменения размера формы
    ''' </summary>
    Private Sub FormMainSizeChanged(sender As Object, e As EventArgs) _
        Handles Me.SizeChanged, Me.LocationChanged
        ' Ignored during Load, until the saved geometry has been applied.
        If Me._isViewInitialized = True Then
            ' Minimising leaves the saved maximised flag as it was, so a restore returns to the
            ' last real state.
            If Me.WindowState <> FormWindowState.Minimized Then
                Settings.Instance.AWindowMaximized = Me.WindowState = FormWindowState.Maximized
            End If

            ' Only normal-state bounds are saved, so maximising does not overwrite the size the
            ' window returns to.
            If (Me.WindowState = FormWindowState.Normal) Then
                Settings.Instance.AWindowWidth = Me.Width
                Settings.Instance.AWindowHeight = Me.Height
                Settings.Instance.AWindowLeft = Me.Left
                Settings.Instance.AWindowTop = Me.Top
            End If

            ' The messenger follows the window only when the user record says it is open and the
            ' form's top edge is on screen (Top >= 0).
            If BO.UserBO.GetById(Global.CreditorClaims.GartaroState.CurrentUser.Id).User(0).club_au_is_opened AndAlso Me.Top >= 0 Then
                ' A floating messenger snaps to the form; a docked one is refitted to the right
                ' panel.
                If Not Settings.Instance.AMessengerClubAUOnRightPanel AndAlso Me._messengerForm IsNot Nothing Then
                    Me._messengerForm.SnapToMainForm()
                End If
                If Settings.Instance.AMessengerClubAUOnRightPanel Then
                    Me.ShowMessengerRightPanel()
                End If
            End If
        End If
        ' Runs even before initialisation; MoveUpdateNotification does nothing while no
        ' notification exists.
        Me.MoveUpdateNotification()
    End Sub

    Private Sub TimerShutdown_Elapsed(sender As Object, e As ElapsedEventArgs) Handles _
        TimerShutdown.Elapsed
        ' Ends the application's message loops when TimerShutdown elapses.
        Application.Exit()
    End Sub

    ''' <summary>
    ''' Обработчик простоя приложения
    ''' </summary>
    ''' <param name="sender">Источник события</param>
    ''' <param name="e">Аргументы события</param>
    Private Sub LoadData(sender As Object, e As EventArgs)
        ' Runs on every Idle event while subscribed, so the flag is cleared again each time the
        ' message queue empties.
        GARTAROState.IsManagerSetupRequired = False
    End Sub

    ''' <summary>
    ''' Обновление панелей навигации
    ''' </summary>
    Public Sub RefreshPanels()
        ' Both panels are refreshed with the current procedure, whichever is visible. The saved
        ' expand flag then picks the one to show.
        _fullNavigatePanel.RefreshView(GARTAROState.ProcedureID)
        _miniNavigatePanel.RefreshView(GARTAROState.ProcedureID)
        Me.SetLeftPanelExpanded(Settings.Instance.AShowPanel)
    End Sub

#End Region

#Region "Выбор процедуры"
    Private Sub InitNavigatePanels()
        ' Both panels get sections from separate GetSections calls for the same ProcedureID.
        _fullNavigatePanel.SetSections(SectionCatalog.GetSections(GARTAROState.ProcedureID))
        Me.ehNavigateFull.Child = _fullNavigatePanel
        Me.ehNavigateFull.Dock = DockStyle.Fill
        ' Both hosts start hidden. RefreshPanels, at the end of this method, makes exactly one of
        ' them visible.
        Me.ehNavigateFull.Visible = False

        _miniNavigatePanel.SetSections(SectionCatalog.GetSections(GARTAROState.ProcedureID))
        Me.ehNavigateMini.Child = _miniNavigatePanel
        Me.ehNavigateMini.Dock = DockStyle.Fill
        Me.ehNavigateMini.Visible = False

        Me.pnlLeftBody.Controls.Add(Me.ehNavigateFull)
        Me.pnlLeftBody.Controls.Add(Me.ehNavigateMini)

        Me.RefreshPanels()
    End Sub

    Private Sub InitManagerTaskPanel()
        Me.ehManagerTask.Child = Me._managerTaskList

        ' The design width of 200 is scaled, for example to 300 pixels at scale 1.5.
        Me.pnlManagerTask.Width = OpenedPanelWidth * CurrentSystemSize

        Me.ehManagerTask.Dock = DockStyle.Fill
        Me.pnlManagerTask.Controls.Add(Me.ehManagerTask)
        Me.ehManagerTask.Visible = True
    End Sub
#End Region

#Region "Скрытие левой панели"

    ''' <summary>
    ''' Свернуть или развернуть поле выбора разделов
    ''' </summary>
    ''' <param name="expanded"></param>
    ''' <remarks></remarks>
    Public Sub SetLeftPanelExpanded(ByVal expanded As Boolean)
        ' The flag is saved first, so RefreshPanels later reapplies the same mode.
        Settings.Instance.AShowPanel = expanded

        If expanded Then
            Me.ehNavigateFull.Visible = True
            Me.ehNavigateMini.Visible = False
            ' Widths 270 and 45 are scaled and converted to Integer with round-to-even. At scale
            ' 1.5 this gives 405 and 67.5 -> 68.
            Me.pnlLeftBody.Width = 270 * CurrentSystemSize
        Else
            Me.ehNavigateFull.Visible = False
            Me.ehNavigateMini.Visible = True
            Me.pnlLeftBody.Width = 45 * CurrentSystemSize
        End If
    End Sub

#End Region

#Region "Обработчики выбора пунктов меню"

    ''' <summary>
    ''' Выход из программы
    ''' </summary>
    Private Sub mnuFileExit_Click(sender As Object, e As EventArgs) Handles mnuFileExit.Click
        Controller.DoCommand("FileExit")
    End Sub

    ''' <summary>
    ''' Выход чтобы войти под другим именем
    ''' </summary>
    Private Sub mnuFileLogout_Click(sender As Object, e As EventArgs) Handles mnuFileLogout.Click
        Controller.DoCommand("FileLogout")
    End Sub

    ''' <summary>
    ''' Администрирование приложения
    ''' </summary>
    Private Sub mnuFileDbAdmin_Click(sender As Object, e As EventArgs) Handles mnuFileDbAdmin.Click
        Controller.DoCommand("FileDbAdmin")
    End Sub

    ''' <summary>
    ''' Обновить просмотр
    ''' </summary>
    Private Sub mnuViewRefresh_Click(sender As Object, e As EventArgs) Handles mnuViewRefresh.Click
        Controller.DoCommand("Refresh")
    End Sub

    ''' <summary>
    ''' Выделить все
    ''' </summary>
    Private Sub mnuViewSelectAll_Click(sender As Object, e As EventArgs) _
        Handles mnuViewSelectAll.Click
        Controller.DoCommand("SelectAll")
    End Sub

    ''' <summary>
    ''' Файловое хранилище 
    ''' </summary>
    Private Sub mnuServiceFileManager_Click(sender As Object, e As EventArgs) Handles _
        mnuServiceFileManager.Click
        Controller.DoCommand("ServiceFileExplorer")
    End Sub

    ''' <summary>
    ''' ФЗ-О несостоятельности
    ''' </summary>
    Private Sub mnuServiceStatute_Click(sender As Object, e As EventArgs) Handles _
        mnuServiceStatute.Click
        Controller.DoCommand("ServiceStatute")
    End Sub

    ''' <summary>
    ''' Календарь
    ''' </summary>
    Private Sub mnuServiceCalendar_Click(sender As Object, e As EventArgs) Handles _
        mnuServiceCalendar.Click
        Controller.DoCommand("ServiceCalendar")
    End Sub

    ''' <summary>
    ''' Калькулятор
    ''' </summary>
    Private Sub mnuServiceCalculator_Click(sender As Object, e As EventArgs) Handles _
        mnuServiceCalculator.Click
        Controller.DoCommand("ServiceCalculator")
    End Sub

    ''' <summary>
    ''' Импорт конкурсной массы
    ''' </summary>
    Private Sub mnuServiceImportAssets_Click(sender As Object, e As EventArgs) _
        Handles mnuServiceImportAssets.Click
        Controller.DoCommand("ServiceImportAssets")
    End Sub

    ''' <summary>
    ''' Сформировать отчет
    ''' </summary>
    Private Sub mnuServicePrepareReport_Click(sender As Object, e As EventArgs) Handles _
        mnuServicePrepareReport.Click
        Controller.DoCommand("ServicePrepareReport")
    End Sub


    ''' <summary>
    ''' Переход в оффлайн
    ''' </summary>
    Private Sub mnuServiceReplica_Click(sender As Object, e As EventArgs) Handles _
        mnuServiceReplica.Click
        Controller.DoCommand("ServiceReplica")
    End Sub

    ''' <summary>
    ''' Переход в онлайн
    ''' </summary>
    Private Sub mnuServiceMergeReplica_Click(sender As Object, e As EventArgs) Handles _
        mnuServiceMergeReplica.Click
        Controller.DoCommand("ServiceMergeReplica")
    End Sub

    ''' <summary>
    ''' Переход в онлайн без синхронизации
    ''' </summary>
    Private Sub mnuServiceResetReplica_Click(sender As Object, e As EventArgs) Handles _
        mnuServiceResetReplica.Click
        Controller.DoCommand("ServiceResetReplica")
    End Sub

    ''' <summary>
    ''' Список пользователей
    ''' </summary>
    Private Sub mnuServiceUserList_Click(sender As Object, e As EventArgs) Handles _
        mnuServiceUserList.Click
        Controller.DoCommand(AppCommands.User.ShowAll)
    End Sub

    ''' <summary>
    ''' Смена пароля
    ''' </summary>
    Private Sub mnuServiceUserPasswd_Click(sender As Object, e As EventArgs) Handles _
        mnuServiceUserPasswd.Click
        Controller.DoCommand("ServiceUserPasswd")
    End Sub

    ''' <summary>
    ''' Менеджер ключей
    ''' </summary>
    Private Sub mnuServiceLicenceManager_Click(sender As Object, e As EventArgs) Handles _
        mnuServiceLicenceManager.Click
        Controller.DoCommand("ServiceLicenceManager")
    End Sub

    ''' <summary>
    ''' Параметры
    ''' </summary>
    Private Sub mnuServiceParams_Click(sender As Object, e As EventArgs) Handles mnuServiceParams.Click
        Controller.DoCommand("ServiceParams")
    End Sub

    Private Sub mnuBlockingWorkplace_Click(sender As Object, e As EventArgs) Handles _
        mnuBlockingWorkplace.Click
        Controller.DoCommand("BlockingWorkplace")
    End Sub

    ''' <summary>
    ''' Справочники
    ''' </summary>
    Private Sub mnuServiceLookups_Click(sender As Object, e As EventArgs) Handles _
        mnuServiceLookups.Click
        Controller.DoCommand("ServiceLookups")
    End Sub

    ''' <summary>
    ''' Нормативная база
    ''' </summary>
    Private Sub mnuHelpDocBase_Click(sender As Object, e As EventArgs) Handles _
        mnuHelpDocBase.Click
        Controller.DoCommand("HelpDocBase")
    End Sub

    ''' <summary>
    ''' О программе
    ''' </summary>
    Private Sub mnuHelpAbout_Click(sender As Object, e As EventArgs) Handles _
        mnuHelpAbout.Click
        Controller.DoCommand("HelpAbout")
    End Sub

    ''' <summary>
    ''' Письмо в сервисный центр
    ''' </summary>
    Private Sub mnuHelpMailFeedback_Click(sender As Object, e As EventArgs) _
        Handles mnuHelpMailFeedback.Click
        Controller.DoCommand("HelpMailFeedback")
    End Sub

    ''' <summary>
    ''' Показать протокол работы программы
    ''' </summary>
    Private Sub mnuHelpShowLog_Click(sender As Object, e As EventArgs) Handles _
        mnuHelpShowLog.Click
        Controller.DoCommand("HelpShowLog")
    End Sub


    ''' <summary>
    ''' Импорт данных из 1С по проводкам
    ''' </summary>
    Private Sub mnu1CImportRevenuesExpenses_Click(sender As Object, e As EventArgs) Handles _
        mnu1CImportRevenuesExpenses.Click
        Controller.DoCommand("AccountTransaction1CImport")
    End Sub

    ''' <summary>
    ''' Импорт данных из 1С по конкурсной массе
    ''' </summary>
    Private Sub mnu1CImportKm_Click(sender As Object, e As EventArgs) Handles mnu1CImportKm.Click
        Controller.DoCommand("Km1CImport")
    End Sub

    ''' <summary>
    ''' Импорт данных из 1С по контрагенту
    ''' </summary>
    Private Sub mnu1CImportСontact_Click(sender As Object, e As EventArgs) Handles _
        mnu1CImportСontact.Click
        Controller.DoCommand("Contact1CImport")
    End Sub

    ''' <summary>
    ''' Шаблоны документов
    ''' </summary>
    Private Sub MnuDocumentsTemplate_Click(sender As Object, e As EventArgs) Handles _
        mnuDocumentsTemplate.Click
        Controller.DoCommand(AppCommands.Service.FormTemplate)
    End Sub

    Private Sub mnuActionTemplate_Click(sender As Object, e As EventArgs) Handles _
        mnuActionTemplate.Click
        Controller.DoCommand(AppCommands.Service.ActionTemplate)
    End Sub

    Private Sub mnuManagers_Click(sender As Object, e As EventArgs) Handles mnuServiceManagers.Click
        Controller.DoCommand(AppCommands.Manager.ShowAll)
    End Sub

    Private Sub mnuService_Click(sender As Object, e As EventArgs) Handles mnuService.Click
        Me.mnuExportProcedure.Enabled =
            Me.Controller.EnabledCommand("ServiceExportProcedure")
        ' Import is enabled only for a non-guest user under an unrestricted licence. IIf evaluates
        ' both arguments, so EnabledCommand is called even when the result is False.
        Me.mnuImportProcedure.Enabled = CBool(IIf(Not Global.CreditorClaims.GartaroState.IsGuest AndAlso Not LicenseChecker.IsRestricted(),
                                           Me.Controller.EnabledCommand(
                                               AppMenuCommands.Import.Procedure), False))
    End Sub

    Public Sub RefreshToolbar()
        _mainToolbar.Refresh()
    End Sub

    Public Sub UpdateMenuEnabledState()
        ' The cast assumes MainMenuController; the Controller setter only accepts that type.
        Me.mnuServiceUserList.Enabled = CType(Me.Controller, MainMenuController).IsOperationAvailable(
            AppCommands.User.ShowAll)
        Me.mnuServiceLicenceManager.Enabled =
            Me.Controller.EnabledCommand("ServiceLicenceManager")
        Me.mnuExportProcedure.Enabled =
            Me.Controller.EnabledCommand("ServiceExportProcedure")

        ' Unlike mnuService_Click, this check does not consider IsGuest. Opening the Service menu
        ' recomputes the value with the guest check.
        Me.mnuImportProcedure.Enabled = If(LicenseChecker.IsRestricted(), False,
                                           Me.Controller.EnabledCommand(
                                               AppMenuCommands.Import.Procedure))
        Me.mnuImportCreditorExcel.Enabled =
            Me.Controller.EnabledCommand("ServiceImportCreditorExcel")

        Me.mnu1CImportRevenuesExpenses.Enabled =
            Me.Controller.EnabledCommand("AccountTransaction1CImport")
        Me.mnu1CImportKm.Enabled = Me.Controller.EnabledCommand("Km1CImport")

        Me.mnuActionTemplate.Enabled = Global.CreditorClaims.GartaroState.IsSuperuser
        Me.mnuActionTemplate.Visible = True
        Me.mnuDocumentsTemplate.Visible = True

        Me.mnuServiceImportAssets.Enabled = Me.Controller.EnabledCommand("ServiceImportAssets")
        ' Going offline is allowed for every connection type except "PG".
        If Not Settings.Instance.DBConnectionType = "PG" Then
            Me.mnuServiceReplica.Enabled = True
        Else
            Me.mnuServiceReplica.Enabled = False
        End If
    End Sub

    Private Sub FormMainActivated(sender As Object, e As EventArgs) Handles Me.Activated
        ' Runs on each activation, including a return from another window or dialog.
        SectionNavigator.Instance.NavigateToSection()
    End Sub

    Private Sub mnuServiceExportContact_Click(sender As Object, e As EventArgs) Handles _
        mnuServiceExportContact.Click
        Controller.DoCommand("ServiceExportContact")
    End Sub

#Region "Помощь"

    Private Sub mnuHelpDocumentation_Click(sender As Object, e As EventArgs) Handles _
        mnuHelpDocumentation.Click
        Controller.DoCommand("HelpDocumentation")
    End Sub

    Private Sub mnuHelpForumVisit_Click(sender As Object, e As EventArgs) Handles _
        mnuHelpForumVisit.Click
        Controller.DoCommand("HelpForumVisit")
    End Sub

    Private Sub mnuHelpForumFind_Click(sender As Object, e As EventArgs) Handles _
        mnuHelpForumFind.Click
        Controller.DoCommand("HelpForumFind")
    End Sub

    Private Sub mnuHelpForumAsk_Click(sender As Object, e As EventArgs) Handles _
        mnuHelpForumAsk.Click
        Controller.DoCommand("HelpForumAsk")
    End Sub

#End Region

#Region "Импорт"

    Private Sub mnuImportCreditorExcel_Click(sender As Object, e As EventArgs) Handles _
        mnuImportCreditorExcel.Click
        Controller.DoCommand("ServiceImportCreditorExcel")
    End Sub

#End Region

    Private Sub mnuServiceExportToAuction_Click(sender As Object, e As EventArgs) Handles _
        mnuServiceExportToAuction.Click
        Controller.DoCommand("ServiceExportToAuction")
    End Sub

    Private Sub mnuServiceImportFromAuction_Click(sender As Object, e As EventArgs) Handles _
        mnuServiceImportFromAuction.Click
        Controller.DoCommand("ServiceImportFromAuction")
    End Sub

    Private Sub MainMenuGotFocus(sender As Object, e As EventArgs) Handles _
        mnuMainMenu.GotFocus
        ' The main menu strip and its separators are shown only while the menu has focus, and
        ' hidden again when it loses focus.
        Me.UpdateMenuActive(True)
    End Sub

    Private Sub MainMenuLostFocus(sender As Object, e As EventArgs) Handles mnuMainMenu.LostFocus
        Me.UpdateMenuActive(False)
    End Sub

    Private Sub ImportProcedureCommand(sender As Object, e As EventArgs) Handles mnuImportProcedure.Click
        Controller.DoCommand(AppMenuCommands.Import.Procedure)
    End Sub

    Private Sub mnuExportProcedure_Click(sender As Object, e As EventArgs) Handles _
        mnuExportProcedure.Click
        Controller.DoCommand("ServiceExportProcedure")
    End Sub

#End Region

#Region "Панели"

    ''' <summary>
    ''' Обработчик - Обновление главного меню
    ''' </summary>
    ''' <param name="isActive"></param>
    Private Sub UpdateMenuActive(ByVal isActive As Boolean)
        mnuMainMenu.Visible = isActive
        pnlSeparator1.Visible = isActive
        pnlSeparator2.Visible = isActive
    End Sub

    Private Sub pnlRightBody_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) _
        Handles pnlRightBody.Paint
        ' Left, right and bottom widths are 0, so only the top edge of e.ClipRectangle gets a
        ' border, in the theme colour and width.
        Dim borderColor As Color = ThemeSettings.Instance.BorderColor
        Dim borderWidth As Integer = ThemeSettings.Instance.BorderWidth
        Dim lineStyle As ButtonBorderStyle = ButtonBorderStyle.Solid
        ControlPaint.DrawBorder(e.Graphics,
                                e.ClipRectangle,
                                borderColor, 0, lineStyle, borderColor, borderWidth, lineStyle,
                                borderColor, 0, lineStyle, borderColor, 0, lineStyle)
    End Sub

    Private Sub ToggleFocusToLeftPanel()
        ' A second press while the menu has focus gives focus back to the form. That fires
        ' LostFocus, which hides the menu again.
        If mnuMainMenu.Focused Then
            Me.Focus()
            Return
        End If

        ' The menu is made visible before Focus; a hidden control cannot take focus.
        UpdateMenuActive(True)
        mnuMainMenu.Focus()
    End Sub

    ''' <summary>
    ''' Обрабатываем проекты, которые пришли с WebForms через Asb файлы
    ''' </summary>
    Private Sub ProcessProjectFiles()
        ' Files come from the constructor's argument. Only an extension of exactly ".asb" is
        ' processed; the comparison is case-sensitive, so ".ASB" is skipped.
        For Each projectFile As String In Me._projectFiles
            Dim extension As String = IO.Path.GetExtension(projectFile)
            If (extension = ".asb") Then
                Try
                    ' The dialog gets the current ManProcId and the whole file text, read into
                    ' memory at once.
                    Dim bankrot As New GALRIRIX.GARTARO.WebForms.Forms.Menu.BankruptcyPetitionPhysical _
                        .FormBankruptcyPetitionPhysical(Me.GARTAROState.ManProcId, IO.File.ReadAllText(projectFile))
                    bankrot.ShowDialog()
                    If bankrot.DialogResult = DialogResult.OK Then
                        ' When the dialog's target procedure belongs to another debtor, the
                        ' controller switches to it and the remaining files are not processed.
                        ' Otherwise the view is refreshed and the loop continues.
                        If Not bankrot.TargetManProc Is Nothing AndAlso Not Me.GARTAROState.DebtorID =
                            bankrot.TargetManProc.deptor_id Then
                            _controller.SwitchManagerProcedure(bankrot.TargetManProc.manager_id, bankrot.TargetManProc.deptor_id,
                                              bankrot.TargetManProc.procedure_id)
                            Exit For
                        Else
                            Controller.DoCommand("Refresh")
                        End If
                    End If
                Catch ex As IO.IOException
                    ' Only IOException is handled here; other exceptions propagate to Load's
                    ' handler, which closes the form.
                    Alert.Error("Не удалось открыть файл", ex)
                End Try
            End If
        Next
    End Sub

#End Region

#Region "Горячие клавиши"

    ''' <summary>
    ''' Запоминаем последнюю нажатую комбинацию клавиш
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As System.Windows.Forms.Keys) As Boolean
        ' Every command key is recorded, whether or not the base class handles it.
        ' PreFilterMessage later matches it on the key-up message.
        _lastKeys = keyData
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    ''' <summary>
    ''' Триггер горячей клавиши на действие в приложении
    ''' </summary>
    ''' <param name="m">сообщение</param>
    ''' <returns>признак обработки сообщения</returns>
    ''' <remarks></remarks>
    Public Function PreFilterMessage(ByRef m As Message) As Boolean Implements System.Windows.Forms.IMessageFilter.PreFilterMessage

        Dim handled As Boolean

        ' Nothing is pending, so the message passes through untouched.
        If (_lastKeys = Keys.Pause) Then Return False

        ' Only messages 257 and 261 are examined. Ctrl+B acts on either; the second combination
        ' only on 261.
        If m.Msg = 257 OrElse m.Msg = 261 Then
            ' настройки на нажатие Ctrl + B
            If (_lastKeys = (System.Windows.Forms.Keys.B Or System.Windows.Forms.Keys.Control)) Then
                ' Ctrl+B opens the toolbar's procedure menu.
                _mainToolbar.OpenProceduresMenu()
                handled = True
            ElseIf (_lastKeys = (System.Windows.Forms.Keys.RButton Or System.Windows.Forms.Keys.ShiftKey Or System.Windows.Forms.Keys.Alt) And m _
                        .Msg =
                        261) Then
                ' RButton Or ShiftKey has the value of Keys.Menu, so this matches the Alt key with
                ' the Alt modifier: Alt pressed alone toggles focus into the main menu.
                Me.ToggleFocusToLeftPanel()
                handled = True
            End If
        End If

        If (handled) Then
            ' Resetting to Pause keeps the same recorded keys from firing again on the next
            ' message. Returning True stops the message from being dispatched further.
            _lastKeys = Keys.Pause
            Return True
        End If

        Return False
    End Function

#End Region

    Private Sub FormMain_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' The proxy check runs once the window is first shown, after Load has finished.
        Controller.DoCommand("CheckProxy")
    End Sub

    Private Sub FormMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles _
        Me.FormClosing
        ' Closing is cancelled only if the ask-before-exit setting and IsExit are both on and the
        ' user answers No. AndAlso skips the dialog when either flag is off.
        e.Cancel = Settings.Instance.AAskBeforeExit AndAlso
                         GARTAROState.IsExit AndAlso
                         Not Alert.YesNo(Me, "Завершить работу с программой?")
    End Sub

    ''' <summary>
    ''' Обработчик события изменения размера формы
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub MainForm2_Resize(sender As Object, e As EventArgs) Handles Me.Resize
    End Sub

#Region "Кнопка обновления данных"

    ''' <summary>
    ''' Сокращенная кнопка обновления данных
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetUpdateButtonCompact()
        ' Compact and wide layouts pair a button width (32 or 167) with a negative left margin
        ' (-243 or -380). The compact one adds a tooltip, since the narrow button may not show its
        ' caption.
        _mainToolbar.ctlUpdateDataFromBankroTech.btnUpdateDataFromBankroTech.Width = 32
        _mainToolbar.ctlUpdateDataFromBankroTech.btnUpdateDataFromBankroTech.ToolTip = "Обновление данных"
        Dim buttonMargin = _mainToolbar.ctlUpdateDataFromBankroTech.Margin
        buttonMargin.Left = -243
        _mainToolbar.ctlUpdateDataFromBankroTech.Margin = buttonMargin
    End Sub

    ''' <summary>
    ''' Широкая кнопка обновления данных
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetUpdateButtonWide()

        _mainToolbar.ctlUpdateDataFromBankroTech.btnUpdateDataFromBankroTech.Width = 167
        _mainToolbar.ctlUpdateDataFromBankroTech.btnUpdateDataFromBankroTech.ToolTip = Nothing
        Dim buttonMargin = _mainToolbar.ctlUpdateDataFromBankroTech.Margin
        buttonMargin.Left = -380
        _mainToolbar.ctlUpdateDataFromBankroTech.Margin = buttonMargin
    End Sub

#End Region

#Region "Панель задач менеджера"

    ''' <summary>
    ''' Отображение панели с задачами
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ShowManagerTaskPanel()
        ' Any task properties view is closed first, so the task panel sits beside the normal
        ' content.
        Me.ShowContentPanel()
        Settings.Instance.AManagerTaskOpened = True
        ' The saved width is unscaled and is multiplied by the current DPI scale.
        Me.pnlManagerTask.Width = Settings.Instance.AManagerTaskPanelWidth * CurrentSystemSize
        Me.pnlManagerTask.Visible = True
        Me.splManagerTask.Visible = True
        Me._managerTaskList.Expand()
        ' An empty filter is passed, so the list is refreshed with no filter text.
        Me.RefreshManagerTaskList("")
    End Sub

    Public Sub ExpandManagerTaskPanel()
        Me._managerTaskList.Expand()
        ' The saved width is restored only if the panel is at or below the collapsed width. At
        ' scale 1.5 that is CInt(82.5) = 82 pixels. A width the user set while expanded is kept.
        If (Me.pnlManagerTask.Width <= CInt(ClosedPanelWidth * CurrentSystemSize)) Then
            Me.pnlManagerTask.Width = Settings.Instance.AManagerTaskPanelWidth * CurrentSystemSize
        End If
        Settings.Instance.AManagerTaskOpened = True
        Me.pnlManagerTask.Visible = True
    End Sub

    ''' <summary>
    ''' Отображение панели с задачами, в сокращённом виде
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub CollapseManagerTaskPanel()
        ' The width is saved, divided back by the scale, only while wider than 55. At scale 1.5 a
        ' 300-pixel panel is stored as 200, and ShowManagerTaskPanel or ExpandManagerTaskPanel
        ' rebuild it at any DPI.
        If (Me.pnlManagerTask.Width > ClosedPanelWidth) Then
            Settings.Instance.AManagerTaskPanelWidth = Me.pnlManagerTask.Width / CurrentSystemSize
        End If
        Settings.Instance.AManagerTaskOpened = False
        Me._managerTaskList.HideManagerTaskListControls()
        ' The collapsed width of 55 is scaled too, to 82 at scale 1.5.
        Me.pnlManagerTask.Width = ClosedPanelWidth * CurrentSystemSize
        Me._taskPanelState = ExpandState.Collapsed
    End Sub

    ''' <summary>
    ''' Сокрытие панели задач
    ''' </summary>
    Public Sub HideManagerTaskPanel()
        ' Hidden clears AManagerTaskOpened, like Collapse.
        Me.ShowContentPanel()
        Me.pnlManagerTask.Visible = False
        Me.splManagerTask.Visible = False
        Me._taskPanelState = ExpandState.Hidden
        Settings.Instance.AManagerTaskOpened = False
    End Sub

    ''' <summary>
    ''' Обновить отображение панели задач
    ''' </summary>
    Public Sub RefreshManagerTaskList(ByVal taskFilter As String)
        Me.ShowContentPanel()
        ' The saved property-tab index is passed with the filter, so the list reopens on the same
        ' tab.
        Me._managerTaskList.DoUpdateManagerTaskList(taskFilter, Settings.Instance.AManagerTaskPropsIndex)
    End Sub

    ''' <summary>
    ''' Показать свойства задачи вместо основной части формы
    ''' </summary>
    ''' <param name="taskName"></param>
    ''' <param name="taskParameters"></param>
    ''' <param name="taskId"></param>
    ''' <remarks></remarks>
    Public Sub ShowManagerTaskProps(taskName As String, taskParameters As String, taskId As Guid)
        ' The properties view replaces the content area rather than overlaying it.
        ' ShowContentPanel swaps them back, and every task-list refresh calls it.
        Me.pnlRightBottom.Visible = False
        Me.ehManagerTaskProps.Visible = True
        ' A new properties panel is built for each call and replaces the host's previous child.
        Dim propsPanel = New TaskPropsPanel(taskId)
        Me.ehManagerTaskProps.Child = propsPanel
        propsPanel.SetTaskParameters(taskName, taskParameters)
    End Sub

    ''' <summary>
    ''' Скрыть свойства задачи
    ''' </summary>
    ''' <remarks>Показывает основную часть клиентской зоны формы, где обычно отображается представление</remarks>
    Public Sub ShowContentPanel()
        Me.pnlRightBottom.Visible = True
        Me.ehManagerTaskProps.Visible = False
    End Sub

    Public Sub RefreshManagerTasks()
        Me.ShowContentPanel()
        ' Same as RefreshManagerTaskList with an empty filter.
        Me._managerTaskList.DoUpdateManagerTaskList("", Settings.Instance.AManagerTaskPropsIndex)
    End Sub

#End Region

#Region "Панель мессенджера"

    ''' <summary>
    ''' Клуб АУ, открыть окно
    ''' </summary>
    ''' <param name="show"></param>
    Public Sub ShowMessenger(Optional show As Boolean = False)
        ' In right-panel mode the messenger form is docked inside pnlRightClubAU; otherwise it
        ' floats as an owned window.
        If Settings.Instance.AMessengerClubAUOnRightPanel Then
            Me.ShowMessengerSplitter()

            ' widthSplitter is the part of MinimumSize left after the navigation panel, and
            ' freeWidthPanel is the form width beyond that. With MinimumSize.Width 1000, a left
            ' panel of 270 and a form width of 1400, they are 730 and 400. A saved width that with
            ' the button exceeds 730 becomes 400.
            Dim widthSplitter = Me.MinimumSize.Width - pnlLeftBody.Width
            Dim freeWidthPanel = Me.Width - pnlLeftBody.Width - widthSplitter
            If Settings.Instance.AMessengerClubAUWidth + Me.btnShowHideMessenger.Width > widthSplitter Then _
                Settings.Instance.AMessengerClubAUWidth = freeWidthPanel
            Me.pnlRightClubAU.Width = Settings.Instance.AMessengerClubAUWidth + Me.btnShowHideMessenger.Width

            Me.pnlRightClubAU.Visible = True
            Me._messengerForm = New ClubAuMessengerForm(True, pnlRightClubAU.Height)

            ' A Form must stop being top-level before it can be added to another control's
            ' Controls collection.
            Me._messengerForm.TopLevel = False
            Me._messengerForm.TopMost = True
            Me._messengerForm.UnsubscribeResize()

            Me._messengerForm.FormBorderStyle = FormBorderStyle.None
            Me.pnlRightClubAU.Controls.Add(Me._messengerForm)
            ' Placed right of the show/hide button, which takes the panel's left edge. The anchors
            ' then stretch the form with the panel.
            Me._messengerForm.Location = New System.Drawing.Point(Me.btnShowHideMessenger.Width, 0)
            Me._messengerForm.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left _
                                           Or AnchorStyles.Right
            Me._messengerForm.Show()

            ' The panel's minimum width is the messenger's minimum plus the button, so the
            ' splitter cannot squeeze it further.
            Me.pnlRightClubAU.MinimumSize = New Size(_messengerForm.GetMinimumSizeAsPoint().X _
                                                     + Me.btnShowHideMessenger.Width, 0)

            ' A saved collapsed state is applied only after the form is in place, because
            ' CollapseMessenger reads the panel's width.
            If Settings.Instance.AMessengerClubAUIsCollapsed Then CollapseMessenger()

        Else
            Me._messengerForm = New ClubAuMessengerForm(False, 0)
            Me._messengerForm.Height = Settings.Instance.AMessengerClubAUHeight
            Me._messengerForm.Show(GARTAROState.MainForm)

            ' The floating window opens at the main form's bottom-right corner, using the saved
            ' width and height.
            Me._messengerForm.Location = New System.Drawing.Point(Right - Settings.Instance.AMessengerClubAUWidth,
                                                                      Bottom -
                                                                      Settings.Instance.AMessengerClubAUHeight)
        End If

        ' Both branches end here, so the docked and floating forms can both be switched or closed
        ' through their events.
        Me.SubscribeMessengerEvents(Me._messengerForm)
    End Sub

    Private Sub ReturnPanelMessengerToMainForm(ByVal messengerForm As ClubAuMessengerForm, offset As Point)
        '' панель была подсоединена к правой панели
        Me.UnsubscribeMessengerEvents(messengerForm)

        ' The panel's screen position is read before removal. With the event's offset it places
        ' the floating window where the docked one was.
        Dim panelLocation As Point = pnlRightClubAU.PointToScreen(Point.Empty)

        pnlRightClubAU.Controls.Remove(messengerForm)
        messengerForm.Hide()
        HideMessengerPanel()
        Me.HideMessengerSplitter()

        messengerForm.TopLevel = True
        messengerForm.FormBorderStyle = FormBorderStyle.Sizable

        messengerForm.Height = Settings.Instance.AMessengerClubAUHeight
        messengerForm.Show(GARTAROState.MainForm)
        messengerForm.Location = New System.Drawing.Point(panelLocation.X - offset.X, panelLocation.Y - offset.Y)

        ' The floating window is capped at the main form's minimum size in each dimension.
        If Me.MinimumSize.Width < messengerForm.Width Then
            messengerForm.Width = Me.MinimumSize.Width
        End If
        If Me.MinimumSize.Height < messengerForm.Height Then
            messengerForm.Height = Me.MinimumSize.Height
        End If

        SubscribeMessengerEvents(messengerForm)
    End Sub

    Private Sub ReturnPanelMessengerToRightPanel(ByVal messengerForm As ClubAuMessengerForm)
        '' панель была отсоединена от главной формы
        Me.UnsubscribeMessengerEvents(messengerForm)
        Me.ShowMessengerSplitter()

        Dim widthSplitter As Integer = Me.MinimumSize.Width - pnlLeftBody.Width
        Dim freeWidthPanel As Integer = Me.Width - pnlLeftBody.Width - widthSplitter
        Dim widthMessengerRight = Settings.Instance.AMessengerClubAUWidth + Me.btnShowHideMessenger.Width
        ' If the saved width plus splitter does not fit the parent, the panel takes all free width
        ' and that width is saved. Otherwise the saved width is used.
        If pnlRightClubAU.Parent.Width < widthMessengerRight + widthSplitter Then
            pnlRightClubAU.Width = freeWidthPanel
            Settings.Instance.AMessengerClubAUWidth = pnlRightClubAU.Width - Me.btnShowHideMessenger.Width
        Else
            pnlRightClubAU.Width = widthMessengerRight
        End If

        pnlRightClubAU.Visible = True

        messengerForm.TopLevel = False
        messengerForm.TopMost = True
        messengerForm.UnsubscribeResize()

        messengerForm.FormBorderStyle = FormBorderStyle.None
        ' Kept hidden while added and positioned; Show below makes it appear only at its final
        ' place.
        messengerForm.Visible = False    '' делаем невидимым для эффекта
        pnlRightClubAU.Controls.Add(messengerForm)
        messengerForm.Location = New System.Drawing.Point(Me.btnShowHideMessenger.Width, 0)
        messengerForm.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        messengerForm.Show()
        'вторая попытка из-за особенностей поведения контрола в контейнере
        messengerForm.Height = pnlRightClubAU.Height
        messengerForm.Width = pnlRightClubAU.Width - Me.btnShowHideMessenger.Width

        pnlRightClubAU.MinimumSize = New Size(messengerForm.GetMinimumSizeAsPoint().X + Me.btnShowHideMessenger.Width, 0)
        ' The maximum width is the free width, and the maximum height is the primary screen's
        ' height.
        pnlRightClubAU.MaximumSize = New Size(freeWidthPanel, Screen.PrimaryScreen.Bounds.Height)

        SubscribeMessengerEvents(messengerForm)
    End Sub

    ''' <summary>
    ''' При изменении размера окна подгоняем панель мессенджера под правое поле
    ''' </summary>
    Private Sub ShowMessengerRightPanel()
        Dim widthSplitter As Integer = Me.MinimumSize.Width - pnlLeftBody.Width
        Dim freeWidthPanel As Integer = Me.Width - pnlLeftBody.Width - widthSplitter
        Dim curentWidthPanel As Integer = pnlRightClubAU.Width

        ' A parent width of 0 means the layout has not settled yet (for example while minimised),
        ' so the width is left as it is.
        If pnlRightClubAU.Parent.Width > 0 Then
            If pnlRightClubAU.Parent.Width < curentWidthPanel + widthSplitter Then
                'панель не влезает в правую панель
                pnlRightClubAU.Width = freeWidthPanel
                Settings.Instance.AMessengerClubAUWidth = pnlRightClubAU.Width - Me.btnShowHideMessenger.Width
            End If
        End If

        Me.btnShowHideMessenger.Text = ">"
        pnlRightClubAU.MinimumSize = New Size(Me._messengerForm.GetMinimumSizeAsPoint().X +
                                              Me.btnShowHideMessenger.Width, 0)
        ' The maximum never drops below the minimum. When the free width is the smaller, the panel
        ' is fixed at its minimum.
        If freeWidthPanel > pnlRightClubAU.MinimumSize.Width Then _
            pnlRightClubAU.MaximumSize = New Size(freeWidthPanel, Screen.PrimaryScreen.Bounds.Height) _
        Else _
            pnlRightClubAU.MaximumSize = New Size(pnlRightClubAU.MinimumSize.Width, Screen.PrimaryScreen.Bounds.Height)

        ' Collapse or expand follows whether the panel fits now, and is done only when the saved
        ' state differs.
        If pnlRightClubAU.Parent.Width < pnlRightClubAU.Width + widthSplitter Then
            'если панель не влезает в правую панель
            If Not Settings.Instance.AMessengerClubAUIsCollapsed Then CollapseMessenger()
        Else
            If Settings.Instance.AMessengerClubAUIsCollapsed Then ExpandMessenger()
        End If
    End Sub

    Private Sub PanelMessengerClosed(ByVal messengerForm As ClubAuMessengerForm, ByVal wasOnRightPanel As Boolean)
        ' Only a docked messenger has to be taken out of the panel. A floating one only loses its
        ' event handlers.
        If wasOnRightPanel Then
            pnlRightClubAU.Controls.Remove(messengerForm)
            HideMessengerPanel()
            Me.HideMessengerSplitter()
        End If
        UnsubscribeMessengerEvents(messengerForm)
    End Sub

    Public Sub UnsubscribeMessengerEvents(ByVal messengerForm As ClubAuMessengerForm)
        ' RemoveHandler does nothing for a handler that is not attached, so this is safe to call
        ' at any time.
        RemoveHandler messengerForm.RemoveFormFromRightPanelEvent, AddressOf ReturnPanelMessengerToMainForm
        RemoveHandler messengerForm.AddFormToRightPanelEvent, AddressOf ReturnPanelMessengerToRightPanel
        RemoveHandler messengerForm.CloseFormEvent, AddressOf PanelMessengerClosed
    End Sub

    Public Sub SubscribeMessengerEvents(ByVal messengerForm As ClubAuMessengerForm)
        AddHandler messengerForm.RemoveFormFromRightPanelEvent, AddressOf ReturnPanelMessengerToMainForm
        AddHandler messengerForm.AddFormToRightPanelEvent, AddressOf ReturnPanelMessengerToRightPanel
        AddHandler messengerForm.CloseFormEvent, AddressOf PanelMessengerClosed
    End Sub

    Private Sub btnShowHideMessenger_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles btnShowHideMessenger.Click
        ' The panel counts as collapsed when its width equals the button's width, which is exactly
        ' what CollapseMessenger sets.
        If Me.pnlRightClubAU.Width = Me.btnShowHideMessenger.Width Then _
            Me.ExpandMessenger() _
        Else _
            Me.CollapseMessenger()
    End Sub

    ''' <summary>
    ''' Раскрытие панели мессенджера
    ''' </summary>
    ''' <remarks>
    ''' Если сохранённая ширина не помещается, панель раскрывается на всю доступную ширину
    ''' </remarks>
    Public Sub ExpandMessenger()
        Dim widthSplitter As Integer = Me.MinimumSize.Width - pnlLeftBody.Width
        Dim freeWidthPanel As Integer = Me.Width - pnlLeftBody.Width - widthSplitter
        If Settings.Instance.AMessengerClubAUWidth + Me.btnShowHideMessenger.Width > widthSplitter Then _
            Settings.Instance.AMessengerClubAUWidth = freeWidthPanel
        Me.pnlRightClubAU.MinimumSize = New Size(Me._messengerForm.GetMinimumSizeAsPoint().X +
                                                 Me.btnShowHideMessenger.Width, 0)
        ' The minimum is restored just before the width grows, since CollapseMessenger cleared it.
        Me.pnlRightClubAU.Width = Settings.Instance.AMessengerClubAUWidth + Me.btnShowHideMessenger.Width
        Me._messengerForm.SubscribeResize()

        ' Unsubscribing first keeps exactly one handler per event, however many times Expand runs.
        UnsubscribeMessengerEvents(Me._messengerForm)
        SubscribeMessengerEvents(Me._messengerForm)

        Me.btnShowHideMessenger.Text = ">"
        Me.ShowMessengerSplitter()
        Settings.Instance.AMessengerClubAUIsCollapsed = False
    End Sub

    Private Sub CollapseMessenger()
        ' The expanded width is saved before shrinking so ExpandMessenger can restore it.
        ' MinimumSize is cleared next; otherwise the panel could not shrink to the button's width.
        Settings.Instance.AMessengerClubAUWidth = Me.pnlRightClubAU.Width - Me.btnShowHideMessenger.Width
        Me.pnlRightClubAU.MinimumSize = New Size(0, 0)
        Me._messengerForm.UnsubscribeResize()
        Me.pnlRightClubAU.Width = Me.btnShowHideMessenger.Width

        Me.btnShowHideMessenger.Text = "<"
        Me.HideMessengerSplitter()
        Settings.Instance.AMessengerClubAUIsCollapsed = True
    End Sub

    Public Sub ShowMessengerSplitter()
        Me.splitterForMessenger.Visible = True
    End Sub

    Public Sub HideMessengerSplitter()
        Me.splitterForMessenger.Visible = False
    End Sub

    Public Sub HideMessengerPanel()
        Me.pnlRightClubAU.Visible = False
    End Sub

#End Region

    Public Sub ShowNotifyUpdate(ByVal updateText As String) Implements IUpdateNotifier.ShowNotifyUpdate
        ' UpdateManager may call from a worker thread. Invoke moves the form's creation onto the
        ' UI thread and waits for it.
        If Me.InvokeRequired Then
            Me.Invoke(Sub() ShowUpdateNotification(updateText))
            Return
        Else
            Me.ShowUpdateNotification(updateText)
        End If
    End Sub

    Private Sub ShowUpdateNotification(ByVal updateText As String)
        ' A new notification form is created on each call. The field always points at the latest
        ' one, which MoveUpdateNotification keeps in place.
        Me._updateNotification = New UpdateNotificationForm(updateText)
        ' The field is set before the position is computed, so the new form's own width is used.
        Me._updateNotification.Location = Me.GetLocationNotify()
        Me._updateNotification.Show(Me)
        Me._updateNotification.Focus()
    End Sub

    Private Function GetLocationNotify() As System.Drawing.Point
        Dim notifyWidth = 330
        If Not Me._updateNotification Is Nothing Then
            notifyWidth = Me._updateNotification.Width + 20
        End If
        ' The notification's right edge sits 20 pixels inside the main form's right edge, and its
        ' top 170 pixels above the form's bottom. With Left 100, Width 1200 and a 310-pixel
        ' notification, X = 100 + 1200 - 330 = 970.
        Return New System.Drawing.Point(Me.Left + (Me.Width - notifyWidth), Me.Bottom - 170)
    End Function

    Private Sub MoveUpdateNotification()
        If Me._updateNotification IsNot Nothing Then _
        Me._updateNotification.Location = Me.GetLocationNotify()
    End Sub

#End Region

#Region "Вызовы контроллера"

    ''' <summary>The procedure's tasks, shown beside the arbitration manager's menu.</summary>
    Public Sub ProcTaskShowDialog()
        Me.ShowManagerTaskPanel()
    End Sub

    Public Sub SetFormEnabled(ByVal enabled As Boolean)
        ' Disabling the form also blocks input to all its child controls.
        Me.Enabled = enabled
    End Sub

    ''' <summary>The toolbar, whose state holds the manager's photo.</summary>
    Public ReadOnly Property UserProfile As MainToolbar
        Get
            Return _mainToolbar
        End Get
    End Property

    ''' <summary>After a change of database: the offline-mode menu items, title and state.</summary>
    Public Sub RefreshViewBackup()
        ' Title, replica menu items and the offline-state timer are all refreshed by
        ' RefreshMenuItem.
        Me.RefreshMenuItem()
    End Sub

    ''' <summary>After the options dialog: the section menu and the main menu's items.</summary>
    Public Sub InitBusinessMenu()
        ' The section menu is rebuilt before the menu items' enabled states are recomputed.
        Controller.DoCommand("CreateSectionMenu")
        Me.UpdateMenuEnabledState()
    End Sub

    ''' <summary>This main window has no database-size bar (the administration window shows the size).</summary>
    Public Sub UpdateProgressBarDBSize()
    End Sub

    ''' <summary>The toolbar's menu reads the Word add-in's state while it is built.</summary>
    Public Sub RefreshAddinButtons()
        Me.RefreshToolbar()
    End Sub

    ''' <summary>After the options dialog opened by the proxy check.</summary>
    Public Sub RefreshAfterOptionsDialog()
        Me.Refresh()
    End Sub

#End Region

    ''' <summary>
    ''' Parameterless delegate, so Control.Invoke can call ReloadProcedureList on the UI thread.
    ''' </summary>
    Public Delegate Sub ProcedureListRefreshHandler()

End Class

End Namespace
