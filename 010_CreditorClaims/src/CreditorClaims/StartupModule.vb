' Starts the desktop application. Main shows a splash form, installs exception handlers and
' license delegates, and configures logging and TLS. It stops early when a named mutex shows
' another copy or the settings tool, or when settings migration fails. It then waits out a
' database maintenance marker file, sets report and envelope paths, and picks the first dialog
' from the saved start-up mode; that dialog closes the splash once it loads. Application.Run
' drives the rest, and Closing runs at the end to cancel and await background tasks, close the
' database and save settings.
Imports System.Configuration
Imports System.Net
Imports log4net
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.Common.USettings
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Data.DB
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.Reports
Imports GALRIRIX.GARTARO.Reports.CS
Imports System.Threading
Imports System.Text

Namespace CreditorClaims
Module StartupModule
    ''' <summary>
    ''' Writes the usual diagnostic log; Closing writes each shutdown step both here and to the
    ''' timing log below.
    ''' </summary>
    Private _logger As ILog = LogManager.GetLogger(GetType(StartupModule))
    Private ReadOnly _timeLogger As ILog = OptimizationLog.Log
    Friend PendingConfig As LicenseInfo
    ''' <summary>
    ''' Held in a module field so the named mutex stays referenced for the whole process life
    ''' instead of being released when a local would go out of scope.
    ''' </summary>
    Public SingleInstanceMutex As Mutex
    ''' <summary>
    ''' Kept alive for the same reason as SingleInstanceMutex; see IsAppAlreadyRun for how the two
    ''' names are checked together.
    ''' </summary>
    Private _settingsToolMutex As Mutex
    ''' <summary>
    ''' Shown first in Main. It is hidden while the maintenance prompt or the empty-manager case is
    ''' active, and it is closed by OnSetupDialogClosed once the next dialog loads.
    ''' </summary>
    Private _splashLoading As LoginForm
    Friend IsStartupComplete As Boolean = False
    Friend IsShuttingDown As Boolean = False
    Friend IsLicenseValid As Boolean = False

    ''' <summary>
    ''' Handles Alert.SendError by queueing a diagnostics task built from the event arguments' text.
    ''' It clears finished tasks only when the scheduler is idle, so running work is left alone.
    ''' </summary>
    Private Sub ShowExceptionMessage(ByVal sender As Object, ByVal e As EventArgs)
        TaskScheduler.Instance.AddDiagnosticsTask(e.ToString())
        If Not TaskScheduler.Instance.IsBusy Then
            TaskScheduler.Instance.RemoveCompletedTasks()
        End If
    End Sub

    <STAThread>
    Public Sub Main(ByVal Args() As String)
        ' The splash is created before anything else so it is visible during the slower setup
        ' steps that follow.
        _splashLoading = New LoginForm()
        _splashLoading.Show()
        Try
            Application.EnableVisualStyles()
            WinAPIWrapper.EnableUACVirtualized()
            Control.CheckForIllegalCrossThreadCalls = False
            ' Both handlers are attached before any configuration runs, so even failures in the
            ' later startup steps reach the alert dialogs.
            AddHandler Application.ThreadException, AddressOf Application_ThreadException
            AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf Application_UnhandledException
            AddHandler Alert.SendError, AddressOf ShowExceptionMessage

            ' The license service gets two delegates: a list filter that always passes True as the
            ' second argument, and a credential check, both implemented by LicenseChecker.
            LicenseService.ListFilter = New LicenseService.FilterListDelegate(Function(list) LicenseChecker.FilterList(list, True))
            LicenseService.CredentialValidator = New LicenseService.ValidateCredentialsDelegate(AddressOf LicenseChecker.ValidateCredentials)

            ' Reads the log4net section from the application configuration; log calls made before
            ' this line are not shaped by that configuration.
            log4net.Config.XmlConfigurator.Configure()

            SetTLSProtocolVersions()
            If _logger.IsDebugEnabled Then
                _logger.Debug("Помощник арбитражного управляющего " & Application.ProductVersion & " запущен")
            End If


            ' Either early exit still passes through the Finally below, so Closing also runs when
            ' another copy is detected or the settings migration fails.
            If IsAppAlreadyRun() Then
                Exit Sub
            Else
                If Not (InitUserSettings()) Then
                    Exit Sub
                End If
            End If
            ' May block in a Retry/Cancel loop until the maintenance marker file can be deleted,
            ' or end the process on Cancel.
            HideSplashScreen(_splashLoading)
            ' жесткая прошивка лицензии
            Xceed.Chart.Licenser.LicenseKey = "YOUR-XCEED-CHART-LICENSE-KEY"
            Xceed.Grid.Licenser.LicenseKey = "YOUR-XCEED-GRID-LICENSE-KEY"
            Xceed.SmartUI.Licenser.LicenseKey = "YOUR-XCEED-SMARTUI-LICENSE-KEY"
            Xceed.DockingWindows.Licenser.LicenseKey = "YOUR-XCEED-DOCKINGWINDOWS-LICENSE-KEY"
            Common.g_IsPro = True

            ' Report paths are built from Settings values that InitUserSettings may have just
            ' rewritten, so this has to come after the migration.
            InitReportLib()
            LookupFiltersSetup.Init()

            ConfigureEnvelopePaths()

            If ProductInfo.IsTerminal Then
                ContractStorage.initialCheck()
            End If

            ' Checked opens the license manager and Login opens the settings form. ANone opens the
            ' settings form only when the database check fails, and otherwise goes to the license
            ' check. Any other value opens no dialog, so the splash stays open.
            Select Case Settings.Instance.AStartUpMode
                Case StartUpMode.Checked
                    StartApplication()
                Case StartUpMode.ANone
                    'проверяем настройки пользователей, если не все настроены то показываем диалог настроек
                    If Not CheckDatabaseReady() Then
                        ShowSettingsDlg()
                    Else
                        ShowGARTAROLicenseCheck(Args)
                    End If
                Case StartUpMode.Login
                    ShowSettingsDlg()
            End Select

            Try
                SetToolTipDelay()
            Catch ex As IO.FileNotFoundException
                _logger.Error(ex)
            End Try
            ' Blocks on the application context's message loop; Closing in the Finally runs once
            ' the loop ends. The outer Catch takes only InvalidOperationException, so other
            ' exceptions still pass through the Finally before leaving Main.
            Application.Run(GAppContext.Instance)
        Catch ex As InvalidOperationException
            _logger.Error(ex)
        Finally
            Closing()
        End Try
    End Sub

    ''' <summary>The one WPF line of the start, apart from Main: where WPF is missing this method fails as a whole.</summary>
    Private Sub SetToolTipDelay()
        ' Sets the default initial tooltip delay to zero for every WPF dependency object in this
        ' process.
        System.Windows.Controls.ToolTipService.InitialShowDelayProperty.OverrideMetadata(GetType(System.Windows.DependencyObject), New System.Windows.FrameworkPropertyMetadata(0))
    End Sub

    ''' <summary>
    ''' Loops while the maintenance marker file exists. A successful delete ends the loop. A failed
    ''' delete hides the splash and asks Retry or Cancel; Retry tries the delete again and Cancel
    ''' ends the process at once with exit code 0. Whatever happens, the splash is shown again
    ''' afterwards.
    ''' </summary>
    Private Sub HideSplashScreen(ByVal splash As Form)
        Dim isDone As Boolean = False
        Dim maintenancePath As String = Settings.Instance.MaintenancePath
        While Not isDone
            If IO.File.Exists(maintenancePath) Then
                Try
                    IO.File.Delete(maintenancePath)
                    isDone = True
                Catch ex As Exception
                    splash.Hide()
                    Dim message As New StringBuilder()
                    message.AppendLine("В данный момент запущен процесс оптимизации базы данных.")
                    message.AppendLine("Дождитесь завершения процесса и попробуйте подключиться снова.")
                    If MessageBox.Show(Nothing, message.ToString(), Application.ProductName, MessageBoxButtons.RetryCancel, MessageBoxIcon.Exclamation) = DialogResult.Cancel Then
                        Environment.Exit(0)
                    End If
                End Try
            Else
                isDone = True
            End If
        End While
        splash.Show()
    End Sub

    Private Sub ShowSettingsDlg()
        ' Form.Show raises Load synchronously on first show, so the handler attached just before
        ' closes the splash during Show and can be detached right after.
        Dim dialog = New AdminForm()
        AddHandler dialog.Load, AddressOf OnSetupDialogClosed
        dialog.Show()
        RemoveHandler dialog.Load, AddressOf OnSetupDialogClosed
    End Sub

    Private Sub StartApplication()
        ' Same show-then-detach pattern as ShowSettingsDlg, with the form also listed in the
        ' taskbar.
        Dim dialog = New LicenceManagerForm() With {.ShowInTaskbar = True}
        AddHandler dialog.Load, AddressOf OnSetupDialogClosed
        dialog.Show()
        RemoveHandler dialog.Load, AddressOf OnSetupDialogClosed
    End Sub
    Private Sub ShowGARTAROLicenseCheck(ByVal Args As String())
        ' LicenseChecked is detached right after Show as well, so this module only reacts to it if
        ' the form raises it during Show.
        Dim dialog = New LoginForm2(Args)
        AddHandler dialog.LicenseChecked, AddressOf OnSetupDialogClosed
        AddHandler dialog.Load, AddressOf OnSetupDialogClosed
        dialog.Show()
        RemoveHandler dialog.LicenseChecked, AddressOf OnSetupDialogClosed
        RemoveHandler dialog.Load, AddressOf OnSetupDialogClosed

    End Sub

    ''' <summary>
    ''' Closes the splash whenever any of the start dialogs loads; closing is not tied to a dialog
    ''' actually being closed.
    ''' </summary>
    Private Sub OnSetupDialogClosed(ByVal sender As Object, ByVal e As EventArgs)
        _splashLoading.Close()
    End Sub

    Public Function CheckDatabaseReady() As Boolean
        ' Points user settings to a fixed folder under the roaming application data directory
        ' before product info is read from there.
        UserSettings.DefPath =
            IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "EvvoTo\GARTARO")
        UserSettings.Instance.GetProductInfo()

        Try
            ' A failed settings update only produces a warning; the database check still runs.
            ProcUpdateSettings.Update()
        Catch ex As Exception
            _logger.Error(ex.Message, ex)
            Alert.Warning(Nothing, "Ошибка при обновлении настроек.")
        End Try

        ' EmptyMaganer hides the splash and fills the login list, failing only if that load fails.
        ' NoConnectedFile warns and returns False, which makes Main open the settings form. Every
        ' other status counts as ready.
        Select Case GartaroState.CheckDatabase(True)
            Case StatusDB.EmptyMaganer
                _splashLoading.Hide()
                If Not LoadUserLogins() Then
                    Return False
                End If
            Case StatusDB.NoConnectedFile
                Alert.Warning(Nothing,
                    "Файл базы данных не найден, укажите верный путь до базы данных в настройках приложения")
                Return False
            Case Else
                'Ошибки нет, можно показывать главное окно
        End Select
        Return True
    End Function

    ''' <summary>
    ''' Заполняет коллекцию UserSettings.DefUsers
    ''' </summary>
    Public Function LoadUserLogins() As Boolean
        ' Collects the login of every user of every manager into one list. The list replaces
        ' DefUsers only after the whole walk succeeds.
        Try
            Dim logins = New ArrayList()
            Dim k_dst1 = ManagerBO.GetAll(Nothing)
            If k_dst1 Is Nothing Then
                ' False is returned only when the manager query yields Nothing. An exception
                ' during the walk is reported and logged, then falls through to return True with
                ' DefUsers unchanged.
                Return False
            End If
            For Each r1 As ManagerDS.ManagerRow In k_dst1.Manager
                Dim dst1 = UserBO.GetByManagerId(r1.manager_id)
                For Each rw1 As UserDS.UserRow In dst1.User.Rows
                    logins.Add(rw1.login)
                Next
            Next
            UserSettings.DefUsers = logins
        Catch err As Exception
            Alert.Warning(Nothing, "Ошибка при инициализации пользовательских настроек:" & vbCrLf & err.Message)
            _logger.Error(err)
        End Try
        Return True
    End Function


    Private Sub InitReportLib()
        ' Directories are assigned first, then metadata is loaded, document registries are
        ' initialised and templates checked. An exception at any step skips the rest and only
        ' warns, so startup continues without the remaining report setup.
        Try
            ReportLib.Config.TheInstance.AppPrefix = "ПАУ"
            ReportLib.Config.TheInstance.TplDir =
                IO.Path.Combine(Settings.Instance.AXsltTemplateRoot, "ngeneration")
            ReportLib.Config.TheInstance.TplCustomDir =
                IO.Path.Combine(Settings.Instance.AConnectedFMRoot, "Шаблоны документов")
            ReportLib.Config.TheInstance.TmpDir = Settings.Instance.TempFolder
            ReportLib.DocumentFactory.TheInstance.LoadDocumentMetainfo()
            Documents.TheInstance.Init()
            GALRIRIX.PostRegisters.Documents.TheInstance.Init()
            GALRIRIX.PostRegisters.ReportRtfTemplates.CustomPath(Settings.Instance.AXsltTemplateRoot, Settings.Instance.TempFolder)
            ReportInitializer.CheckReportTemplates()
        Catch err As Exception
            Alert.Warning(Nothing, "Ошибка при инициализации генератора документов:" & vbCrLf & err.Message)
            _logger.Error(err)
        End Try
    End Sub

    Public Sub ConfigureEnvelopePaths()
        Dim conf As GALRIRIX.PrintEnvelope.Settings = GALRIRIX.PrintEnvelope.Settings.GetInstance()
        ' Registry lookup is turned off, and both the envelope templates and their images come
        ' from the envelopes folder under the XSLT template root.
        conf.IsRegistryStdLbkPath = False
        conf.APathStdLbk = IO.Path.Combine(Settings.Instance.AXsltTemplateRoot, "envelopes")
        conf.APathStdLbkImg = conf.APathStdLbk
    End Sub

    Private Sub Closing()
        ' Background tasks are cancelled and then awaited before the database connection is closed
        ' and settings are saved. Any exception skips the remaining steps and is only logged.
        Try
            _logger.Info("Завершаем все потоки")
            _timeLogger.Info("Завершаем все потоки")
            TaskScheduler.Instance.CancelAll()
            _logger.Info("Ждем завершения всех потоков")
            _timeLogger.Info("Ждем завершения всех потоков")
            TaskScheduler.Instance.WaitWhileBusy()
            _logger.Info("Потоки успешно завершены")
            _timeLogger.Info("Потоки успешно завершены")

            If ProductInfo.IsTerminal Then
                ContractStorage.finalDisposal()
            End If

            CloseDatabaseConnection()
            ' Records the running version as the last one used, then persists settings.
            Settings.Instance.LastGARTAROVersion = Settings.Instance.PRODUCT_VERSION_FULL
            Settings.Instance.Save()
            GC.Collect()

        Catch ex As Exception
            _logger.Error(ex)
        End Try
    End Sub

    Public Function IsAppAlreadyRun() As Boolean

        Dim fullProductName As String = "Помощник арбитражного управляющего" & " " & Application.ProductVersion
        Dim fullProductNamePost As String = "Настройка Помощник арбитражного управляющего" & " " &
                                            Application.ProductVersion
        Dim isCreatedPost As Boolean
        ' Both names include the product version, so copies of a different version never block
        ' each other. The settings-tool mutex is created first and kept in its own field, and
        ' SingleInstanceMutex holds the main one.
        _settingsToolMutex = New Mutex(False, fullProductNamePost, isCreatedPost)
        Dim isCreated As Boolean
        SingleInstanceMutex = New Mutex(False, fullProductName, isCreated)
        ' Only when both names were newly created does startup go on.
        If isCreated And isCreatedPost Then
            Return False
        End If
        ' The condition reduces to "the settings-tool name already existed", whatever happened to
        ' the main name. The second warning covers only a fresh settings-tool name with an
        ' existing main name.
        If (Not isCreated AndAlso Not isCreatedPost) OrElse (isCreated AndAlso Not isCreatedPost) Then
            Alert.Warning(Nothing, "Запущена программа Настройки Помощника арбитражного управляющего.")
        ElseIf Not isCreated Then
            Alert.Warning(Nothing, "Программа Помощник арбитражного управляющего уже запущена.")
        End If
        Try
            Dim currentProcess As Process = Process.GetCurrentProcess()
            Dim processName As String = currentProcess.MainModule.ModuleName
            ' Cuts the module name at the first ".EXE", ignoring case; for example,
            ' CreditorClaims.exe becomes CreditorClaims. A name without it makes Substring throw,
            ' which the Catch logs.
            processName = processName.Substring(0, UCase(processName).IndexOf(".EXE"))
            Dim p As Process
            For Each p In Process.GetProcessesByName(processName)
                If Not p.Id = currentProcess.Id Then
                    ' Only a process started from the same executable path is brought forward;
                    ' after the first match it returns True.
                    If p.MainModule.FileName = currentProcess.MainModule.FileName Then
                        WinAPI.SetForegroundWindow(p.MainWindowHandle)
                        WinAPI.ShowWindow(p.MainWindowHandle, 4)
                        Return True
                    End If
                End If
            Next
        Catch ex As Exception
            _logger.Error(ex)
        End Try
        ' True is returned whenever either mutex already existed, even if no matching window was
        ' found or the search failed.
        Return True
    End Function


    Private Function InitUserSettings() As Boolean
        Try
            Dim newDBPath As String = Nothing
            Dim newFMDirPath As String = Nothing

            ' Если это первый запуск новой версии обновляем пути
            If Not Settings.Instance.ANewConfig AndAlso Not Settings.Instance.IsFirstRun Then
                ' Machine settings fill the two paths by reference. An empty database path falls
                ' back to the default database if that file exists, otherwise to gartaro.mdb
                ' beside the executable.
                Settings.Instance.GetMachineSettings(newDBPath, newFMDirPath)
                If String.IsNullOrEmpty(newDBPath) Then
                    If IO.File.Exists(Settings.Instance.ADefaultDBPath) Then
                        newDBPath = Settings.Instance.ADefaultDBPath
                    Else
                        newDBPath = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "gartaro.mdb")
                    End If

                End If
                ' The document root falls back to the database folder only for a rooted path. For
                ' example, C:\Data\gartaro.mdb gives C:\Data.
                If String.IsNullOrEmpty(newFMDirPath) AndAlso Not String.IsNullOrEmpty(newDBPath) AndAlso
                   IO.Path.IsPathRooted(newDBPath) Then
                    newFMDirPath = IO.Path.GetDirectoryName(newDBPath)
                End If
                ' Only non-empty paths are written, so a path still empty keeps its current
                ' setting.
                If Not String.IsNullOrEmpty(newDBPath) Then
                    Settings.Instance.SetDBPath(newDBPath)
                End If
                If Not String.IsNullOrEmpty(newFMDirPath) Then
                    Settings.Instance.SetFMRoot(newFMDirPath)
                End If

                If (IO.File.Exists(ContractStorage.StorageFileNameOld)) Then
                    ' The contract storage file is copied from its old location, overwriting any
                    ' file at the new one.
                    IO.File.Copy(ContractStorage.StorageFileNameOld, ContractStorage.StorageFileName, True)
                End If
            End If

            ' This also runs on a first run, so ANewConfig is set even when the migration above
            ' was skipped.
            If Not Settings.Instance.ANewConfig Then
                Settings.Instance.ANewConfig = True
                Settings.Instance.Save()
                Settings.Instance.RestoreMachineSettings()
            End If

            Return True
        Catch err As Exception
            ' Any failure in the migration or save is shown as a fatal error and returns False,
            ' which makes Main exit.
            Alert.ShowErrorBox(
                New Exception("При обновлении настроек произошла фатальная ошибка, обратитесь к разработчикам", err))
            Return False
        End Try
    End Function

#Region "Exception handlers"

    Private Sub Application_ThreadException(ByVal sender As Object, ByVal e As Threading.ThreadExceptionEventArgs)

        Try
            ' Access violations and out-of-memory errors show only their message. Other exceptions
            ' get the full error box, and a ConfigurationErrorsException also ends the message
            ' loop.
            Dim ae As AccessViolationException = TryCast(e.Exception, AccessViolationException)
            If ae IsNot Nothing Then
                Alert.Warning(Nothing, ae.Message)
                Exit Sub
            End If

            Dim ome As OutOfMemoryException = TryCast(e.Exception, OutOfMemoryException)
            If ome IsNot Nothing Then
                Alert.Warning(Nothing, ome.Message)
                Exit Sub
            End If
            Alert.ShowErrorBox(e.Exception)
            If TypeOf e.Exception Is ConfigurationErrorsException Then
                Application.Exit()
            End If
        Catch ex As Exception
            ' If the handler itself fails, the failure is logged and shown, and the Finally ends
            ' the application even if showing it throws.
            Try
                _logger.Error(ex)
                Alert.Error("Фатальная ошибка", ex)
            Finally
                Application.Exit()
            End Try
        End Try
    End Sub

    Private Sub Application_UnhandledException(ByVal sender As Object, ByVal e As UnhandledExceptionEventArgs)
        Try
            Dim ae As AccessViolationException = TryCast(e.ExceptionObject, AccessViolationException)
            If ae IsNot Nothing Then
                Alert.Warning(Nothing, ae.Message)
                Exit Sub
            End If

            Dim ome As OutOfMemoryException = TryCast(e.ExceptionObject, OutOfMemoryException)
            If ome IsNot Nothing Then
                Alert.Warning(Nothing, ome.Message)
                Exit Sub
            End If

            ' An exception object that is not an Exception makes DirectCast throw, which lands in
            ' the Catch and ends the application.
            Alert.ShowErrorBox(DirectCast(e.ExceptionObject, Exception))

        Catch ex As Exception
            Try
                _logger.Error(ex)
                Alert.Error("Фатальная ошибка", ex)
            Finally
                Application.Exit()
            End Try
        End Try
    End Sub

#End Region

#Region "http"
    ''' <summary>
    ''' Устанавливает доступные версии протокола шифрования при подключении к серверу по https
    ''' </summary>
    Private Sub SetTLSProtocolVersions()
        ' Добавляем в используемые протоколы TLS 1.1 и TLS 1.2
        Try
            ' The assignment replaces the whole protocol set, so afterwards only TLS 1.1 and 1.2
            ' are allowed.
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls11 Or
                                                   SecurityProtocolType.Tls12
        Catch ex As NotSupportedException
            ' If the runtime rejects these values, the previous protocol setting stays and startup
            ' continues.
            _logger.Error("Произошла ошибка при установке протокола шифрования TLS 1.1 и TLS 1.2")
        End Try
    End Sub
#End Region

End Module
End Namespace
