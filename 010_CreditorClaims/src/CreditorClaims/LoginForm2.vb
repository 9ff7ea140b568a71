' Login window that runs the program's startup checks, authenticates a user and then hands control
' to either the main form or the admin form. On load it hosts the login UI control inside an
' ElementHost and runs SaveAuthentification, which checks the database status, the license,
' pending data moves and database updates; the outcome is stored in _saveauth, and Timer1 acts on
' it a moment later. When the UI raises Accept, or auto-login fires from saved settings,
' FormLogin_LicenseChecked validates the login against the user table. It then checks the
' registration, the debtor limits and the terminal copy count, and fills GartaroState with the
' current user before opening the next form. State is shared through StartupModule.PendingConfig,
' GartaroState and Settings.Instance. Every hand-off to another form clears ExitOnClose before
' closing this one, because the Closed handler otherwise ends the application.
Imports System.Management
Imports GARTARO.Data.CS.Maintenance.BO
Imports GARTARO.Data.CS.UserPermission
Imports Interop.Datamart
Imports Interop.Instruction
Imports log4net
Imports GALRIRIX.GARTARO
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.UI

Namespace CreditorClaims
Public Class LoginForm2

    ''' <summary>
    ''' log is this class's own logger; Log2 is a shared log that receives a shorter copy of the
    ''' login details in LogInInfo.
    ''' </summary>
    Private Shared log As ILog = log4net.LogManager.GetLogger(GetType(LoginForm2))
    Private Shared Log2 As ILog = GALRIRIX.GARTARO.Common.OptimizationLog.Log

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Raised from the Finally block of CheckLicense, so subscribers hear about it whether the
    ''' server check passed, failed or threw, but only when that check actually runs
    ''' (m_inLicenseCheck is False).
    ''' </summary>
    Public Event LicenseChecked As Action(Of Object, EventArgs)
#Region "Подготовка формы. Контроли"
    ''' <summary>
    ''' When True, closing this form exits the application; OpenMainForm and LoadFormAdmin set it to
    ''' False before closing so the application keeps running with the new form.
    ''' </summary>
    Public ExitOnClose As Boolean = True
    ''' <summary>
    ''' Set only by the New(m_actions) constructor; when True, CheckLicense skips the server license
    ''' request and only checks the manager/licensed state.
    ''' </summary>
    Private m_inLicenseCheck As Boolean = False
    Private _formLoginUI As FormLoginUI
    Private _elementHost As New System.Windows.Forms.Integration.ElementHost
    ''' <summary>
    ''' Outcome of the startup checks. None means they have not run yet, and Timer1_Tick then runs
    ''' them itself.
    ''' </summary>
    Private _saveauth As LoginResult = LoginResult.None
    ''' <summary>
    ''' Open means the checks passed and the login UI stays up, Close means the program should quit,
    ''' and RunFormAdmin means control passes to the admin form.
    ''' </summary>
    Private Enum LoginResult
        None
        Open
        Close
        RunFormAdmin
    End Enum
#End Region
    ''' <summary>
    ''' Starts as an empty array so that MainForm2 never receives Nothing when the parameterless
    ''' constructor is used.
    ''' </summary>
    Private _ableProjectGroup As String() = New String() {}
    Private _licenseList As ArrayList

    Public Sub New(ableProjectGroup As String())
        Me.New()
        _ableProjectGroup = ableProjectGroup
    End Sub

    ''' <summary>
    ''' Wires the hosted login control to this form: its Close closes the window, Accept delivers
    ''' the login and password hash, and ShowSettings opens the admin form. Controls.Clear removes
    ''' whatever the designer placed so the host fills the whole client area.
    ''' </summary>
    Private Sub CreateLoginUI()
        _formLoginUI = New FormLoginUI()
        AddHandler _formLoginUI.Close, AddressOf Close
        AddHandler _formLoginUI.Accept, AddressOf FormLogin_LicenseChecked
        AddHandler _formLoginUI.ShowSettings, AddressOf LoadFormAdmin
        _elementHost.Child = _formLoginUI
        _elementHost.Dock = DockStyle.Fill
        Me.Controls.Clear()
        Me.Controls.Add(_elementHost)
    End Sub

    ''' <summary>
    ''' The UI must exist before SaveAuthentification runs, because that method calls
    ''' _formLoginUI.LoadData. The window is centred with integer division: a 1920-pixel-wide screen
    ''' and a 600-pixel form give Left = 660.
    ''' </summary>
    Private Sub FormLogin_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Cursor = Cursors.WaitCursor
        CreateLoginUI()

        Dim screen = System.Windows.Forms.Screen.FromHandle(Me.Handle)
        Left = (screen.Bounds.Width - Width) \ 2
        Top = (screen.Bounds.Height - Height) \ 2

        ' Auto-login is tried only when the checks returned Open. A stored hash that no longer
        ' validates is cleared, so the next start will not try it again.
        _saveauth = SaveAuthentification()
        If _saveauth = LoginResult.Open Then
            If Settings.Instance.AIsAutoLogin Then
                If UserBO.IsValidLoginPassword(Settings.Instance.ALastLogin, Settings.Instance.APasswdHash) Then
                    FormLogin_LicenseChecked(Settings.Instance.ALastLogin, Settings.Instance.APasswdHash)
                Else
                    Settings.Instance.APasswdHash = String.Empty
                End If
            End If
        End If
        ' Acting on Close or RunFormAdmin is deferred to the timer tick, which lets Load finish
        ' first; on Open the tick does nothing further.
        Timer1.Enabled = True
    End Sub

    ''' <summary>
    ''' Runs the checks in a fixed order and returns the first outcome that stops the login; the
    ''' Finally block restores the cursor on every return path, including the early ones.
    ''' </summary>
    Private Function SaveAuthentification() As LoginResult
        Cursor = Cursors.WaitCursor
        Try

            Dim screen = System.Windows.Forms.Screen.FromHandle(Me.Handle)
            Const TRIAL_FEATURE_MIN_SIZE = 800
            StartupModule.IsShuttingDown = (screen.Bounds.Width <= TRIAL_FEATURE_MIN_SIZE)
            StartupModule.IsLicenseValid = (screen.Bounds.Width <= 1280)

            ' Refreshes the database status first. An administrator form is needed only when
            ' CheckDatabase fails and the status is also not Valid.
            DB.GetStatusDB()
            If Not DB.CheckDatabase() AndAlso GartaroState.StatusDB(True) <> DB.StatusDB.Valid Then
                Return LoginResult.RunFormAdmin
            End If

            ' A False result means the license or activation dialog was declined.
            If Not CheckLicense() Then
                'Кто-то отменил обновление лицензии - значит пора выходить из программы
                Return LoginResult.Close
            End If
            ' While data is being moved, users cannot log in, so the admin form takes over.
            If ServiceAdmin.AdminState.IsMoveData Then
                Return LoginResult.RunFormAdmin
            End If
            GartaroState.CheckChangeDB()
            ' In every registration state an update is attempted only when the database status is
            ' Valid; trial states attempt it only while MaxTrialDate has not passed. A declined or
            ' failed update turns into Close.
            Select Case GartaroState.GetStatusRegistred
                Case WorkContext.StatusRegistred.IsSupported
                    If GartaroState.StatusDB(True) = DB.StatusDB.Valid AndAlso Not ApplyChangesToDB() Then
                        'Кто-то отменил обновление БД - значит пора выходить из программы
                        Return LoginResult.Close
                    End If
                Case WorkContext.StatusRegistred.PureTrial, WorkContext.StatusRegistred.PureTrialExpired
                    If (GartaroState.MaxTrialDate >= DateTime.Now) AndAlso GartaroState.StatusDB(True) = DB.StatusDB.Valid _
                            AndAlso Not ApplyChangesToDB() Then
                        'Кто-то отменил обновление БД - значит пора выходить из программы
                        Return LoginResult.Close
                    End If
                Case WorkContext.StatusRegistred.IsSupportedExpired, WorkContext.StatusRegistred.NotSupported
                    If GartaroState.StatusDB(True) = DB.StatusDB.Valid AndAlso Not ApplyChangesToDB() Then
                        'кто-то отменил обновление БД - значит пора выходить из программы
                        Return LoginResult.Close
                    End If
            End Select

            ' Only the LackAuthentifications status continues to the login screen; any other
            ' status remaining after the updates, Valid included, returns RunFormAdmin.
            If GartaroState.StatusDB(True) <> DB.StatusDB.LackAuthentifications Then
                Return LoginResult.RunFormAdmin
            End If
            If _formLoginUI IsNot Nothing Then _formLoginUI.LoadData()
        Finally
            Cursor = Cursors.Default
        End Try
        Return LoginResult.Open
    End Function

    ''' <summary>
    ''' Returns False, after a warning, when a positive limit is strictly exceeded. For example, a
    ''' limit of 10 with 11 debtors gives False, 10 debtors give True, and a limit of 0 never
    ''' blocks.
    ''' </summary>
    Private Function ManagerHaveMoveDBLimit(maxdeptorCount As Integer, managerId As Guid) As Boolean
        Dim dsDeptor As DeptorDS = DeptorBO.GetByManagerId(managerId, True)
        If (maxdeptorCount > 0 And dsDeptor.Deptor.Count > maxdeptorCount) Then
            Alert.Warning(Nothing, "ВНИМАНИЕ! В текущей регистрации программы исчерпано максимальное число предприятий." & vbCrLf & "Обратитесь в сервисный центр.")
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Disabling the timer first makes this handler run once per enable.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Timer1.Enabled = False

        If _saveauth = LoginResult.None Then
            _saveauth = SaveAuthentification()
        End If
        Select Case _saveauth
            Case LoginResult.Close
                Close()
            Case LoginResult.RunFormAdmin
                LoadFormAdmin(False)
        End Select

    End Sub

#Region "Проверка лицензии"
    ''' <summary>
    ''' An update is allowed only when IsLegalUpdate holds and the registration is not PureTrial;
    ''' the non-short-circuit And evaluates both sides. On refusal or a failed update the admin form
    ''' is opened, which closes this form, and False is returned so callers report Close.
    ''' </summary>
    Private Function ApplyChangesToDB() As Boolean
        If GartaroState.IsLegalUpdate And GartaroState.GetStatusRegistred <> WorkContext.StatusRegistred.PureTrial Then
            If ServiceAdmin.AdminController.DoUpdateDB(Me) Then
                Return True
            Else
                LoadFormAdmin(False)
                Return False
            End If
        Else
            Dim frmAccessDenied As New SupportExpiredForm()
            frmAccessDenied.ShowDialog()
            LoadFormAdmin(False)
            Return False
        End If
    End Function

    ''' <summary>
    ''' Shows the activation dialog modally and reports the activation state afterwards, however the
    ''' dialog was closed.
    ''' </summary>
    Public Function ShowActivation() As Boolean
        Dim form As New LicenceManagerForm()
        form.ShowDialog()
        Return LicenseService.IsActivated
    End Function

    ''' <summary>
    ''' When a license cannot be fetched, the user gets a chance to activate; declining returns
    ''' False. A missing unpacked license is only logged. Exceptions inside the server step are
    ''' logged and execution falls through to the manager check below.
    ''' </summary>
    Public Function CheckLicense() As Boolean
        If Not m_inLicenseCheck Then
            Dim license As GARTARO.ServerLicense.Models.license_response = New GARTARO.ServerLicense.Models.license_response
            Try
                log.Debug("Start GetLicense")
                license = LicenseChecker.GetLicense(Nothing, "", "", "")
                If (license Is Nothing) AndAlso (Not ShowActivation()) Then
                    Return False
                End If
                If license Is Nothing OrElse license.license_unpacked Is Nothing Then
                    log.Warn("Код ошибки: 00FE, запись невозможна")
                End If
                SetLicenseInfo(license)
                SetInternetInstructionToken(license)
                Try
                    If (Not GARTARO.ServerLicense.SLFunctions.diagnosticInfoIsSend) Then
                        Dim lastMaintenanceDate As String = SystemBO.GetSystemTableValue("DATEBACKUP", Nothing)
                        ' Diagnostic info is sent on a separate named thread with the last backup
                        ' date as its argument, only if it has not been sent yet; any error while
                        ' preparing it is logged and does not stop the license check.
                        Dim newSendThread As Threading.Thread = New Threading.Thread(AddressOf LicenseChecker.SendDiagnosticInfo)
                        newSendThread.Name = "SendDiagnosticInfo"
                        newSendThread.Start(lastMaintenanceDate)
                    End If
                Catch ex As Exception
                    log.ErrorFormat("Ошибка при сборе информации для диагностики: {0}", ex.Message)
                End Try


                If license.error IsNot Nothing AndAlso (Not ShowActivation()) Then
                    Return False
                End If
                ' All three conditions are evaluated, because And does not short-circuit. An
                ' activated non-matching edition whose enterprise count is invalid fails the
                ' check.
                If LicenseService.IsActivated And Not LicenseChecker.IsEnterpriseCountValid() And GartaroState.ProductEdition <> "Enterprise" Then
                    Return False
                End If

            Catch ex As Exception
                log.ErrorFormat("Ошибка на шаге проверки лицензии: {0}", ex.Message)
            Finally
                RaiseEvent LicenseChecked(Me, EventArgs.Empty)
            End Try
        End If


        ' Final gate reached on every path through the method: if there is neither a valid manager
        ' nor a license, the manager form gets one more chance before the method returns False.
        If Not LicenseService.HasValidManager() And Not LicenseService.IsLicensed() Then
            Dim formLogin As New LicenceManagerForm()
            formLogin.ShowDialog()
            If Not LicenseService.HasValidManager() And Not LicenseService.IsLicensed() Then
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Edition and version are always set; the token is set only when an unpacked license is
    ''' present, so otherwise it keeps its earlier value.
    ''' </summary>
    Private Sub SetInternetInstructionToken(license As GARTARO.ServerLicense.Models.license_response)
        InstructionUrlHelper.Edition = GartaroState.ProductEdition
        InstructionUrlHelper.Version = Settings.Instance.PRODUCT_VERSION_FULL
        If license IsNot Nothing AndAlso license.license_unpacked IsNot Nothing Then
            InstructionUrlHelper.Token = license.license_unpacked.license_id
        End If
    End Sub

    ''' <summary>
    ''' The contract number needs a license response, and the token also needs its unpacked part;
    ''' RamsUrl is set from settings in every case.
    ''' </summary>
    Private Sub SetLicenseInfo(license As GARTARO.ServerLicense.Models.license_response)
        If license IsNot Nothing Then
            DMStatisticSender.Instance.ContractNumber = license.contract_number
            If license.license_unpacked IsNot Nothing Then
                DMStatisticSender.Instance.Token = license.license_unpacked.license_id
            End If
        End If
        DMStatisticSender.Instance.RamsUrl = Settings.Instance.RamsLink
    End Sub
#End Region

    ''' <summary>
    ''' Handles both the UI Accept event and auto-login. Each rejection shows a warning, sets
    ''' DialogResult to None and returns, which leaves the login form open for another attempt. Only
    ''' a full pass sets GartaroState and moves on to maintenance or the main form.
    ''' </summary>
    Private Sub FormLogin_LicenseChecked(ByVal login As String, ByVal passwordHash As String)
        Try
            ' The hash is stored before it is validated; auto-login at the next start re-validates
            ' it and clears it on failure.
            If Settings.Instance.AIsAutoLogin Then
                Settings.Instance.APasswdHash = passwordHash
            End If
            If Not CheckDBConfig() Then
                Alert.Warning(Me, "Нет подключения к базе данных.")
                Return
            End If
            If String.IsNullOrEmpty(login) OrElse String.IsNullOrEmpty(passwordHash) Then
                Alert.Warning(Me, "Введите логин и пароль.")
                Return
            End If
            'Проверяем наличие администратора с таким логином
            Dim user As UserDS = UserBO.GetByLogin(login)
            ' An unknown login and a wrong password give the same message, so the message does not
            ' reveal which one was wrong.
            If user.User.Rows.Count = 0 Then
                Alert.Warning(Me, "Неправильное имя пользователя или пароль.")
                Me.DialogResult = Windows.Forms.DialogResult.None
                Return
            End If

            Dim user_row As UserDS.UserRow = user.User(0)
            Dim password As String = user_row.password

            ' The hash from the UI is compared directly with the stored password column; on a
            ' mismatch the password field is reselected for retyping.
            If passwordHash <> password Then
                Alert.Warning(Me, "Неправильное имя пользователя или пароль.")
                Me.DialogResult = Windows.Forms.DialogResult.None
                _formLoginUI.SelectPassword()
                Return
            End If
            ' In enterprise mode the database is flagged ISENTERPRISE and the first entry of the
            ' license list becomes the pending configuration; an empty list aborts the login.
            If GALRIRIX.GARTARO.Common.Common.g_IsEnterprise Then
                'Управляющая компания
                SystemBO.SetSystemTableValue("ISENTERPRISE", "TRUE")
                Dim managers = LicenseService.GetLicenseList(True)
                If managers.Count > 0 Then
                    StartupModule.PendingConfig = CType(managers(0), LicenseInfo)
                    If Not CheckRegistration(StartupModule.PendingConfig) Then
                        Return
                    End If
                Else
                    Alert.Warning(Me, "Управляющий не найден в базе данных")
                    Me.DialogResult = Windows.Forms.DialogResult.None
                    Return
                End If
            Else
                'ПАУ
                Dim manager As ManagerDS = ManagerBO.GetById(user_row.manager_id)
                ' In the per-manager branch the license is looked up by the manager's name parts;
                ' ManagerNotFoundException yields a message chosen by the activation state.
                If manager.Manager.Count > 0 Then
                    Try
                        With manager.Manager(0)
                            StartupModule.PendingConfig = LicenseService.GetLicenseInfo(.lastname, .middlename, .firstname)
                            If Not CheckRegistration(StartupModule.PendingConfig) Then
                                Return
                            End If
                        End With
                    Catch ex As ManagerNotFoundException
                        log.Error("Error", ex)
                        If Not LicenseService.IsActivated Then
                            Alert.Warning(Me, "Данные об управляющем отсутствуют в ключе регистрации на этом компьютере." & vbCrLf & "Создайте запрос в Сервисный центр!")
                        Else
                            Alert.Warning(Me, "Неправильное имя пользователя или пароль.")
                        End If
                        Me.DialogResult = Windows.Forms.DialogResult.None
                        Return
                    End Try
                    ' Debtor checks apply only when the license sets a positive maximum: the count
                    ' limit first, then empty debtor info, which blocks login outright.
                    If StartupModule.PendingConfig.MaxDeptors > 0 Then
                        If Not ManagerHaveMoveDBLimit(StartupModule.PendingConfig.MaxDeptors, manager.Manager(0).manager_id) Then
                            Me.DialogResult = Windows.Forms.DialogResult.None

                            Return
                        End If
                        Dim strMsgCorrect As New System.Text.StringBuilder
                        If ManagerBO.IsDeptorInfoEmpty(manager.Manager(0)) Then

                            strMsgCorrect.Append("ВНИМАНИЕ! Возможно нарушены условия лицензирования программы.")
                            strMsgCorrect.Append(vbCrLf)
                            strMsgCorrect.Append("Данные о предприятиях отсутствуют в ключе регистрации на этом компьютере.")
                            strMsgCorrect.Append(vbCrLf)
                            strMsgCorrect.Append("Обратитесь в сервисный центр для решения проблемы (код ошибки OxL)!")
                            Alert.Warning(Me, strMsgCorrect.ToString)
                            Me.DialogResult = Windows.Forms.DialogResult.None
                            Return
                        End If

                        Dim assertFirm As Boolean = ManagerBO.IsDeptorInfoCorrect(user_row.manager_id)
                        Dim assertShareFirm As Boolean = ManagerBO.IsDeptorInfoCorrect(user_row.manager_id)
                        Dim assertShareFirm3 As Boolean = ManagerBO.IsDeptorInfoCorrect(user_row.manager_id)
                        ' The correction prompt appears only when all three checks are False. It
                        ' appends the correction journal to the message, and on Yes logs it and
                        ' restores the debtors; on No the login is aborted.
                        If Not assertFirm AndAlso Not assertShareFirm AndAlso Not assertShareFirm3 Then
                            'выводим сообщение об ошибке
                            strMsgCorrect.Append("ВНИМАНИЕ! Возможно нарушены условия лицензирования программы.")
                            strMsgCorrect.Append(vbCrLf)
                            strMsgCorrect.Append(vbCrLf)
                            strMsgCorrect.Append("При продолжении работы база данных будет ПРИВЕДЕНА АВТОМАТИЧЕСКИ в исходное состояние:")
                            strMsgCorrect.Append(vbCrLf)
                            strMsgCorrect.Append(vbCrLf)

                            Dim sbCorrectInfo As CorrectionInfo = ManagerBO.MakeCorrectionJournal(user_row.manager_id)
                            sbCorrectInfo.FormatJournal(strMsgCorrect)

                            strMsgCorrect.Append(vbCrLf)
                            strMsgCorrect.Append("Либо обратитесь в сервисный центр для решения проблемы.")
                            strMsgCorrect.Append(vbCrLf)
                            strMsgCorrect.Append(vbCrLf)
                            strMsgCorrect.Append("Продолжить работу?")

                            If Alert.YesNo(Me, strMsgCorrect.ToString) Then
                                log.Info(strMsgCorrect.ToString)
                                Me.Cursor = Cursors.WaitCursor
                                DeptorBO.RestoreDeptors(user_row.manager_id, sbCorrectInfo)
                                Me.Cursor = Cursors.Default
                            Else
                                Me.DialogResult = Windows.Forms.DialogResult.None
                                Return
                            End If

                        End If
                    End If
                    ' A non-enterprise login into a database flagged as enterprise needs the
                    ' user's consent, which clears the flag.
                    If Not CheckEnterpriseRestrictions() Then
                        Return
                    End If
                Else
                    Alert.Warning(Me, "Управляющий не найден в базе данных")
                    Me.DialogResult = Windows.Forms.DialogResult.None
                    Return
                End If
            End If

            ' Applies to both branches. Failing it exits the whole application instead of
            ' returning to the form, and a TerminalCount of 0 gets its own message.
            If Not IsCanWorkOnTerminal(StartupModule.PendingConfig) Then
                If (StartupModule.PendingConfig.TerminalCount = 0) Then
                    Alert.Warning(Nothing, "Условия регистрации при работе ПАУ на терминальных серверах изменились, для получения нового ключа обратитесь в службу технической поддержки." + vbCrLf + "Приложение будет закрыто.")
                Else
                    Alert.Warning(Nothing, "Количество запущенных копий ПАУ превысило допустимое лицензией значение." + vbCrLf + "Приложение будет закрыто.")
                End If
                Application.Exit()
                Return

            End If

            'Если все данные проверили, то сохраняем данные об управляющем
            GartaroState.CurrentUser = New UserPermissionController(DB.g_Connection).GetUserById(user_row.user_id)
            ' Access rights are initialised from the user just loaded; in enterprise mode
            ' Manager_ID is Guid.Empty instead of the user's manager.
            AccessInspector.Initialise(GartaroState.CurrentUser)
            If GALRIRIX.GARTARO.Common.Common.g_IsEnterprise Then
                GartaroState.Manager_ID = Guid.Empty
            Else
                GartaroState.Manager_ID = DBCommon.GuidDBValue(user_row, "manager_id")
            End If
            GartaroState.UserName = DBCommon.StringDBValue(user_row, "login", DBCommon.DBTypeEnum.Text)
            GartaroState.AccessLevel = DBCommon.IntDBValue(user_row, "accesslevel", 0)
        Catch ex As Exception
            ' When the database status no longer counts as connected, any exception is reported as
            ' a lost connection rather than shown as an error box.
            Cursor = Cursors.Default
            If Not CheckDBConfig() Then
                Alert.Warning(Me, "Нет подключения к базе данных.")
                Return
            Else
                Alert.ShowErrorBox(ex)
            End If
            Me.DialogResult = Windows.Forms.DialogResult.None
            Return
        End Try

        'Проверяем на необходимость запуска процедуры "Техническое обслуживание базы данных"
        If GartaroState.StatusDB(True) = DB.StatusDB.LackAuthentifications AndAlso DB.GConnectionType = DB.DBConnectionType.ACCESS _
                            AndAlso Not Settings.Instance.IgnoreMaintenanceCheck _
                            AndAlso IsDBMaintenanceRequired() Then
            ' Maintenance applies only to an Access database in the LackAuthentifications state,
            ' not ignored in settings, with a supported license. The next date is recalculated
            ' first, and the admin form opens in maintenance mode if that date is today or
            ' earlier.
            Dim maintenanceBO As New MaintenanceBO(DB.g_Connection)
            maintenanceBO.RecalculateNextMaintenanceDate()

            If Settings.Instance.NextMaintenanceRunDate <= Date.Now.Date Then
                LoadFormAdmin(True)
                Return
            End If
        End If

        OpenMainForm()
    End Sub

    ''' <summary>
    ''' False when there is no pending configuration or it is support-expired, trial or expired;
    ''' only a fully supported license asks for maintenance.
    ''' </summary>
    Private Function IsDBMaintenanceRequired() As Boolean
        Return Not (StartupModule.PendingConfig Is Nothing OrElse StartupModule.PendingConfig.IsSupportExpired OrElse _
                StartupModule.PendingConfig.IsTrial OrElse StartupModule.PendingConfig.IsExpired)
    End Function

    ''' <summary>
    ''' These three statuses count as a working database connection; every other status is treated
    ''' as no connection.
    ''' </summary>
    Private Function CheckDBConfig() As Boolean
        Dim status = GartaroState.StatusDB(True)
        Return status = DB.StatusDB.LackAuthentifications OrElse status = DB.StatusDB.Expired OrElse status = DB.StatusDB.Valid
    End Function

    ''' <summary>
    ''' Saves the login and manager for the next start, then shows the main form. ExitOnClose is
    ''' cleared before Close so the application stays alive, and DoEvents lets the new form paint.
    ''' The update check runs on a thread pool thread, and statistics are posted after this form
    ''' closes.
    ''' </summary>
    Private Sub OpenMainForm()
        Settings.Instance.ALastLogin = GartaroState.UserName
        Settings.Instance.ALastManager = GartaroState.Manager_ID
        Cursor = Cursors.WaitCursor
        _formLoginUI.HideLogin()
        LogInInfo()
        Dim form As New MainForm2(_ableProjectGroup)
        GAppContext.Instance.MainForm = form
        form.Show()
        ExitOnClose = False
        Application.DoEvents()
        Me.Close()
        System.Threading.ThreadPool.QueueUserWorkItem(AddressOf UpdateManager.GetInstance().CheckForUpdate)
        LicenseChecker.PostStatistic()
    End Sub

    ''' <summary>
    ''' The manager and registration lines are written only when a row exists for Manager_ID. The
    ''' database type label comes from the "PG" setting, while the connection details depend on the
    ''' actual connection type.
    ''' </summary>
    Private Sub LogInInfo()
        log.Info("")
        log.Info("Login into the program")
        Log2.Info("Login into the program")
        log.InfoFormat("UserName: {0}", GartaroState.UserName)
        Log2.InfoFormat("UserName: {0}", GartaroState.UserName)
        Dim managerDs = ManagerBO.GetById(GartaroState.Manager_ID)
        If managerDs.Manager.Count > 0 Then
            Dim managerRow = managerDs.Manager(0)
            log.InfoFormat("Manager: {0} {1} {2}", managerRow.lastname, managerRow.firstname, managerRow.middlename)
            log.InfoFormat("RegisterInfo: {0} / {1} ", StartupModule.PendingConfig.ContractNumber, StartupModule.PendingConfig.EfirNumber)
            Log2.InfoFormat("Manager: {0} {1} {2}", managerRow.lastname, managerRow.firstname, managerRow.middlename)
            Log2.InfoFormat("RegisterInfo: {0} / {1} ", StartupModule.PendingConfig.ContractNumber, StartupModule.PendingConfig.EfirNumber)
        End If
        log.InfoFormat("Version: {0}", Settings.Instance.PRODUCT_VERSION_FULL)
        Dim sDBType = String.Empty
        If Settings.Instance.DBConnectionType = "PG" Then
            sDBType = "PostgreSQL"
        Else
            sDBType = "MS Access"
        End If
        log.InfoFormat("DBType: {0}", sDBType)

        If DB.GetConnectionType(DB.g_Connection) = DB.DBConnectionType.ACCESS Then
            log.InfoFormat("DB: {0}", Settings.Instance.AConnectedDBPath)
            log.InfoFormat("ReplicaDB: {0}", Settings.Instance.AReplicaDBPath)
        Else
            log.InfoFormat("DB: Postgres\{0}:{1}\{2}", Settings.Instance.PGDBServer, Settings.Instance.PGDBPort, Settings.Instance.PGDBName)
            log.InfoFormat("DB User: {0}", Settings.Instance.PGDBUser)
        End If

        ' Log2 always receives the Access file paths, whatever the connection type.
        Log2.InfoFormat("DB: {0}", Settings.Instance.AConnectedDBPath)
        Log2.InfoFormat("ReplicaDB: {0}", Settings.Instance.AReplicaDBPath)
        log.InfoFormat("XsltTemplate: {0}", Settings.Instance.AXsltTemplateRoot)
        log.InfoFormat("FM: {0}", Settings.Instance.AConnectedFMRoot)

        Log2.InfoFormat("FM: {0}", Settings.Instance.AConnectedFMRoot)
        log.InfoFormat("TempFolder: {0}", Settings.Instance.TempFolder)
        log.Info("")
    End Sub

    ''' <summary>
    ''' An expired registration shows its dialog modally and fails. A trial fails when either
    ''' LicenseService.IsTrialExpired or LicenseChecker.IsLicenseCorrect returns False; the
    ''' non-short-circuit Or evaluates both calls.
    ''' </summary>
    Friend Function CheckRegistration(ByVal register As LicenseInfo) As Boolean
        If register.IsExpired Then
            Dim f As New ExpiredLicenseForm(register)
            f.ShowDialog(Me)
            Return False
        ElseIf register.IsTrial AndAlso (Not LicenseService.IsTrialExpired() Or Not LicenseChecker.IsLicenseCorrect()) Then
            Alert.Warning(Nothing, "Дата запуска программы не совпадает с требуемой.")
            Return False
        End If
        Return True
    End Function

#Region "Проверка легальности подключения к бд"
    ''' <summary>
    ''' The flag is compared after ToUpper, so "true" and "TRUE" both count. On consent the flag is
    ''' written as "False"; a write error is logged and reported but still returns True. A refusal
    ''' returns False, which aborts the login.
    ''' </summary>
    Private Function CheckEnterpriseRestrictions() As Boolean
        If SystemBO.GetSystemTableValue("ISENTERPRISE", Nothing).ToUpper() <> "TRUE" Then
            Return True
        Else
            If Alert.YesNo(Me, "Вы пытаетесь подключиться к базе данных, использованной в редакции программы «Управляющая компания»." & vbCrLf & _
                    "В базе данных имеются сведения о разграничении доступа! " & vbCrLf & _
                    "ВНИМАНИЕ! При продолжении работы, все сведения о разграничении доступа будут удалены! Продолжить работу?") Then
                Try
                    SystemBO.SetSystemTableValue("ISENTERPRISE", "False")
                Catch ex As Exception
                    log.Error(ex)
                    Alert.Warning(Me, "Произошла ошибка при удалении разграничений доступа. Связи не удалены")
                End Try
                Return True
            Else
                Return False
            End If
        End If
    End Function

#End Region

    ''' <summary>
    ''' The form disposes itself on close, and the application ends unless another form has taken
    ''' over.
    ''' </summary>
    Private Sub FormLogin_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        MyBase.Dispose()
        If ExitOnClose Then
            Application.Exit()
        End If
    End Sub

    ''' <summary>
    ''' Also the ShowSettings handler of the login UI; the flag tells the admin form whether to
    ''' start with maintenance. The admin form becomes the context main form before this one closes.
    ''' </summary>
    Private Sub LoadFormAdmin(Optional startMaintenanceForm As Boolean = False)
        Cursor = Cursors.WaitCursor
        Dim form As New AdminForm()
        form.StartMaintenanceForm = startMaintenanceForm

        form.Show()
        GAppContext.Instance.MainForm = form
        ExitOnClose = False
        Cursor = Cursors.Default
        Me.Close()
    End Sub

    ''' <summary>
    ''' Used as a substring when matching process names in IsCanWorkOnTerminal.
    ''' </summary>
    Private ReadOnly Property AsseblyName As String
        Get
            Return "AM Assistant"
        End Get
    End Property

    ''' <summary>
    ''' Passing True skips the server license request in CheckLicense; _ableProjectGroup stays an
    ''' empty array.
    ''' </summary>
    Public Sub New(m_actions As Boolean)
        MyBase.New()
        InitializeComponent()
        m_inLicenseCheck = m_actions
    End Sub

    ''' <summary>
    ''' Off a terminal server there is no limit. Otherwise, every process whose name contains
    ''' AsseblyName is counted through WMI, including this one: with TerminalCount 3, four running
    ''' copies fail, and with TerminalCount 0 any running copy fails.
    ''' </summary>
    Private ReadOnly Property IsCanWorkOnTerminal(register As LicenseInfo) As Boolean
        Get
            'Если это не терминал, то ограничений нет
            If Not ProductInfo.IsTerminal Then
                Return True
            End If

            Dim processCount = Aggregate el As ManagementObject In New ManagementObjectSearcher("SELECT * FROM Win32_Process").Get()
                               Where el("Name") IsNot Nothing AndAlso el("Name").ToString.Contains(AsseblyName)
                               Into Count()

            Return processCount <= register.TerminalCount

        End Get
    End Property

End Class
End Namespace
