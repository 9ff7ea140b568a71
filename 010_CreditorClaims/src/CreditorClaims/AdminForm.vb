' Administration window that hosts a WPF AdminPanel in an ElementHost and binds it to an
' AdminPanelViewModel built over this form's AdminController and AdminState. The constructor
' checks the license when the product is not activated. It passes license data to the instruction
' URL helper and the statistics sender, then fills the view model through RefreshAllInfo. A timer
' tick then runs deferred startup: it may show the license manager, refreshes again, and decides
' whether to open the maintenance form. Closing the form exits the application when the state asks
' for it.
Imports System.Windows.Forms
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Analytics
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.WorkContext
Imports GALRIRIX.GARTARO.ServiceAdmin
Imports GARTARO

Namespace CreditorClaims
Public Class AdminForm
    Inherits Form
    Implements IView

    ''' <summary>
    ''' Both fields are created in the constructor; the Controller and State setters use DirectCast,
    ''' so assigning another implementation throws InvalidCastException.
    ''' </summary>
    Private m_Controller As AdminController = Nothing
    Private m_State As AdminState = Nothing
    Private _startMaintenanceForm As Boolean
    Private _adminPanelViewModel As AdminPanelViewModel

    Public Property Controller As IController Implements IView.Controller
        Get
            Return m_Controller
        End Get
        Set(ByVal Value As IController)
            m_Controller = DirectCast(Value, AdminController)
        End Set
    End Property

    Public Property State As IState Implements IView.State
        Get
            Return m_State
        End Get
        Set(ByVal Value As IState)
            m_State = DirectCast(Value, AdminState)
        End Set
    End Property

    Public ReadOnly Property AdminState As AdminState
        Get
            Return m_State
        End Get
    End Property

    ''' <summary>
    ''' Read on the timer tick: when true, the maintenance form opens at once instead of going
    ''' through the date-based check.
    ''' </summary>
    Public Property StartMaintenanceForm As Boolean
        Get
            Return _startMaintenanceForm
        End Get
        Set(ByVal value As Boolean)
            _startMaintenanceForm = value
        End Set
    End Property

    ''' <summary>
    ''' Base OnPaint is not called, so handlers attached to this form's Paint event are not raised.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
    End Sub

    Sub New()
        MyBase.New()

        m_Controller = New AdminController(Me)
        m_State = New AdminState(Me)
        _adminPanelViewModel = New AdminPanelViewModel(Me.m_Controller, Me.m_State)

        InitializeComponent()

        DirectCast(Me.ElementHost1.Child, AdminPanel).DataContext = _adminPanelViewModel

        'Добавление версии приложения
        Me.Text = Me.Text + " " + Settings.Instance.PRODUCT_VERSION_FULL

        ' Makes relative paths resolve against the executable's folder rather than the folder the
        ' process was started from.
        System.Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory

        ' License stays Nothing when already activated, so the helpers below receive only edition,
        ' version and RAMS link, with no token or contract number.
        Dim License As GARTARO.ServerLicense.Models.license_response = Nothing
        If Not LicenseService.IsActivated Then
            'Проверка лицензии проверяет онлайн или офлайн регистрация нужна 
            License = LicenseChecker.CheckLicense(Nothing, "", "", "")
        End If
        SetLicenseDataToInteropInstruction(License)
        SetLicenseDataToDMStatisticSender(License)

        RefreshAllInfo()

        GoogleAnalytics.Instance().SendScreen(Me.Text)
    End Sub

    Private Sub SetLicenseDataToInteropInstruction(License As GARTARO.ServerLicense.Models.license_response)
        Interop.Instruction.InstructionUrlHelper.Edition = GartaroState.ProductEdition
        Interop.Instruction.InstructionUrlHelper.Version = Settings.Instance.PRODUCT_VERSION_FULL
        If License IsNot Nothing AndAlso License.license_unpacked IsNot Nothing Then
            Interop.Instruction.InstructionUrlHelper.Token = License.license_unpacked.license_id
        End If
    End Sub


    ''' <summary>
    ''' The contract number needs a license response; the token also needs its unpacked part.
    ''' </summary>
    Private Sub SetLicenseDataToDMStatisticSender(License As GARTARO.ServerLicense.Models.license_response)
        If License IsNot Nothing Then
            Interop.Datamart.DMStatisticSender.Instance.ContractNumber = License.contract_number
            If License.license_unpacked IsNot Nothing Then
                Interop.Datamart.DMStatisticSender.Instance.Token = License.license_unpacked.license_id
            End If
        End If
        Interop.Datamart.DMStatisticSender.Instance.RamsUrl = Settings.Instance.RamsLink
    End Sub

    ''' <summary>
    ''' The timer is switched off first so this startup logic does not repeat on later ticks.
    ''' </summary>
    Private Sub LoadProperties(sender As System.Object, e As System.EventArgs) Handles Timer1.Tick
        Me.Timer1.Enabled = False
        ' Plain And evaluates both license calls. The dialog appears only for a full database with
        ' neither a valid manager nor a license; afterwards only HasValidManager decides whether
        ' the form closes and skips the rest.
        If GartaroState.GetStatusDB(True) = DB.StatusDB.Full AndAlso (Not LicenseService.HasValidManager() And Not LicenseService.IsLicensed()) Then

            Dim f As New LicenceManagerForm
            f.ShowDialog()

            If Not LicenseService.HasValidManager() Then
                Me.Close()
                Return
            End If
        End If

        ' Refreshes again because the license dialog may have changed registration data.
        RefreshAllInfo()

        If StartMaintenanceForm Then
            m_Controller.DoOpenMaintenanceForm()
        Else
            ' CheckSupport is true only when PendingConfig exists and is neither support-expired,
            ' trial nor expired.
            Dim isFullVersion As Boolean = CheckSupport()

            If GartaroState.GetStatusDB(True) = DB.StatusDB.Full Then
                ' The date-based maintenance prompt needs a full Access database, a full version
                ' and no IgnoreMaintenanceCheck; the date is recalculated before it is checked.
                If DB.GConnectionType = DB.DBConnectionType.Access Then


                    If isFullVersion AndAlso Not Settings.Instance.IgnoreMaintenanceCheck Then
                        m_Controller.RecalculateMaintenanceDate()
                        m_Controller.ShowMaintenanceFormByMaintenanceDate()
                    End If

                End If

            End If

        End If

    End Sub

    Private Function CheckSupport() As Boolean
        Return Not StartupModule.PendingConfig Is Nothing AndAlso Not StartupModule.PendingConfig.IsSupportExpired AndAlso Not StartupModule.PendingConfig.IsTrial AndAlso Not StartupModule.PendingConfig.IsExpired
    End Function

    ''' <summary>
    ''' License data and work mode are refreshed before the statuses are read. Any exception shows
    ''' an error box and skips the remaining steps.
    ''' </summary>
    Public Sub RefreshAllInfo()
        Try
            GartaroState.RefreshLicenseData()
            GartaroState.CheckWorkMode()
            RefreshContextDBInfo()
            RefreshContextStatuses()
            RefreshContextState()
            RefreshRsitState()
            RefreshEnabledActions()
        Catch exc As Exception
            Alert.ShowErrorBox(exc)
        End Try
    End Sub

    Private Sub RefreshContextDBInfo()
        If DB.GConnectionType = DB.DBConnectionType.Postgres Then
            ' Example: server srv, port 5432, database gartaro gives Postgres\srv:5432\gartaro.
            _adminPanelViewModel.DbInfo.DbPath = String.Format("Postgres\{0}:{1}\{2}", Settings.Instance.PGDBServer, Settings.Instance.PGDBPort, Settings.Instance.PGDBName)
        Else
            _adminPanelViewModel.DbInfo.DbPath = Settings.Instance.ADBPath
        End If
        ' Example: ADBPath C:\Data\gartaro.mdb with AFMRoot C:\Data counts as the same folder. The
        ' string comparison is exact, so C:\Data\ or c:\data does not match.
        If DB.GetConnectionType(DB.g_Connection) = DB.DBConnectionType.Access AndAlso
     System.IO.Path.GetFullPath(Settings.Instance.AFMRoot) = System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(Settings.Instance.ADBPath)) Then
            _adminPanelViewModel.DbInfo.DbFilePath = "совпадает с путем до базы данных"
        Else
            _adminPanelViewModel.DbInfo.DbFilePath = Settings.Instance.AFMRoot
        End If
        _adminPanelViewModel.DbInfo.IsLocal = Settings.Instance.IsLocalDB
    End Sub


    Private Sub RefreshContextStatuses()
        Dim dbStatus As DB.StatusDB = GartaroState.GetStatusDB(True)
        _adminPanelViewModel.DbInfo.DbType = Settings.Instance.DBConnectionType
        _adminPanelViewModel.Statuses.StatusDB = dbStatus
        _adminPanelViewModel.IsMoveData = AdminState.IsMoveData
        _adminPanelViewModel.MainFolderPath = "(" & System.IO.Path.GetDirectoryName(Settings.Instance.ADefaultDBPath) & ")"

        m_State.RefreshUserDB()
        _adminPanelViewModel.DbInfo.UsersCount = m_State.UserDB.Keys.Count
        _adminPanelViewModel.DbInfo.UsersInfo = GetUserDBInfo()

        _adminPanelViewModel.DbInfo.BackUpPath = "Не производилось"
        ' The backup date is read only for statuses other than NotExist, Poor, Restoring and
        ' CanOnlyRestoreBackup; otherwise, or if parsing fails, the "not performed" text stays.
        If (GartaroState.GetStatusDB(True) <> DB.StatusDB.NotExist AndAlso GartaroState.GetStatusDB(True) <> DB.StatusDB.Poor AndAlso GartaroState.GetStatusDB(True) <> DB.StatusDB.Restoring AndAlso GartaroState.GetStatusDB(True) <> DB.StatusDB.CanOnlyRestoreBackup) Then
            Dim dBackupTime As DateTime
            ' The stored value is parsed with Russian culture, so day-month-year order is
            ' expected.
            If DateTime.TryParse(SystemBO.GetSystemTableValue("DATEBACKUP", Nothing), Globalization.CultureInfo.CreateSpecificCulture("ru-RU"), Globalization.DateTimeStyles.None, dBackupTime) Then
                _adminPanelViewModel.DbInfo.BackUpPath = Util.GetDateTime(dBackupTime)
            End If
        End If

        If IO.File.Exists(Settings.Instance.AConnectedDBPath) Then
            ' Bytes are divided to megabytes as a Double and CInt rounds to nearest: 1,572,864
            ' bytes is 1.5 MB and becomes 2.
            _adminPanelViewModel.DbInfo.DbSize = CInt(New System.IO.FileInfo(Settings.Instance.AConnectedDBPath).Length / 1024 / 1024)
        Else
            _adminPanelViewModel.DbInfo.DbSize = 0
        End If
    End Sub

    Private Sub RefreshContextState()
        Dim statusRegistred As StatusRegistred = GartaroState.GetStatusRegistred
        _adminPanelViewModel.Statuses.StatusRegistred = statusRegistred
    End Sub

    Private Sub RefreshRsitState()
        ' True only when contract, login and password are all non-empty.
        _adminPanelViewModel.RsitFilled = Not String.IsNullOrEmpty(Settings.Instance.ARsitContract) AndAlso Not String.IsNullOrEmpty(Settings.Instance.ARsitLogin) AndAlso Not String.IsNullOrEmpty(Settings.Instance.ARsitPassword)
    End Sub

    Private Sub RefreshEnabledActions()
        ' Each flag mirrors the controller's answer for the named command string, so a renamed
        ' command must match the controller's names.
        _adminPanelViewModel.EnabledStates.UpdateDbEnabled = m_Controller.EnabledCommand("UpdatedDB")
        _adminPanelViewModel.EnabledStates.RunGartaroEnabled = m_Controller.EnabledCommand("RunGARTARO")
        _adminPanelViewModel.EnabledStates.CompactDbEnabled = m_Controller.EnabledCommand("CompactDB")
        _adminPanelViewModel.EnabledStates.BackupDBEnabled = m_Controller.EnabledCommand("BackupDB")
        _adminPanelViewModel.EnabledStates.RestoreBackupDBEnabled = m_Controller.EnabledCommand("RestoreBackupDB")

        _adminPanelViewModel.EnabledStates.RunManagerKeysEnabled = m_Controller.EnabledCommand("RunManagerKeys")
    End Sub

    Private Sub AdminForm_Closed(sender As System.Object, e As System.EventArgs) Handles Me.Closed
        MyBase.Dispose()
        ' The application exits whenever ExitAppOnClose is set, whatever the startup mode.
        If Settings.Instance.AStartUpMode = StartUpMode.AutoMode AndAlso AdminState.ExitAppOnClose Then
            Application.Exit()
        End If

        If AdminState.ExitAppOnClose Then
            Application.Exit()
        End If
    End Sub

    ''' <summary>
    ''' Returns a header line followed by one line per connected computer key in index order; with
    ''' no keys only the header remains.
    ''' </summary>
    Private Function GetUserDBInfo() As String
        Dim res As String = String.Empty

        res = "Ниже приведен список подключенных к БД компьютеров: " & Environment.NewLine
        For i As Integer = 0 To m_State.UserDB.Keys.Count - 1
            res += m_State.UserDB.GetKeyList(i) + Environment.NewLine
        Next

        Return res
    End Function

End Class
End Namespace
