Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.DBUpdate.Controllers
Imports GARTARO.Data.CS.Maintenance.BO
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Data.CS.PGBackup
Imports GALRIRIX.GARTARO.DBUpdate.Models

Namespace GALRIRIX.GARTARO.ServiceAdmin
''' <summary>
''' The controller of the settings window (AdminForm): runs its commands (AdminCommands) and says
''' which of them the database's state allows: the connection settings (kept in Settings and
''' checked on the database), the backup and its restore through the PostgreSQL tools, the
''' maintenance. A command it has no work for goes to the base controller.
''' </summary>
Public Class AdminController
    Inherits GALRIRIX.Common.UI.Base.BaseController

    Private Shared ReadOnly log As log4net.ILog = log4net.LogManager.GetLogger(GetType(AdminController))

    Public Sub New(ByVal view As GALRIRIX.Common.UI.Base.IView)
        MyBase.New(view)
    End Sub

    Private ReadOnly Property Owner As Form
        Get
            Return TryCast(View, Form)
        End Get
    End Property

    Public Overrides Sub DoCommand(ByVal command As String)
        Select Case command
            Case AdminCommands.RunGARTARO : RunGartaro()
            Case AdminCommands.UpdatedDB : DoUpdateDB()
            Case AdminCommands.DialogFMFolder : DialogFMFolder()
            Case AdminCommands.RunManagerKeys : RunManagerKeys()
            Case AdminCommands.ServiceCenter, AdminCommands.MailToSupport : DoMailToSupport()
            Case AdminCommands.OpenFormDBSettings, AdminCommands.DialogDBFile : DoOpenFormDbSettings()
            Case AdminCommands.RunWizardDB : RunWizardDB()
            Case AdminCommands.ResetDefault : DoResetDefault()
            Case AdminCommands.ResetMasterDB : DoResetMasterDB()
            Case AdminCommands.MoveData : DoMoveData()
            Case AdminCommands.ServiceUpdate : DoServiceUpdate()
            Case AdminCommands.BackupDB : DoBackupDB()
            Case AdminCommands.RestoreBackupDB : DoRestoreBackupDB()
            Case AdminCommands.CompactDB : DoCompactDB()
            Case AdminCommands.RunFillDataRsitRu : RunFillDataRsitRu()
            Case "OpenMaintenanceForm" : DoOpenMaintenanceForm()
            Case Else : MyBase.DoCommand(command)
        End Select
    End Sub

    Public Overrides Function EnabledCommand(ByVal command As String) As Boolean
        Select Case command
            Case AdminCommands.UpdatedDB
                Return CreditorClaims.GartaroState.StatusDB(True) = DB.StatusDB.Valid
            Case AdminCommands.RunGARTARO
                Return CreditorClaims.GartaroState.GetStatusDB(True) = DB.StatusDB.Full
            Case AdminCommands.RunManagerKeys
                Return True
            Case AdminCommands.BackupDB, AdminCommands.CompactDB
                Return CreditorClaims.GartaroState.GetStatusDB(True) = DB.StatusDB.Full
            Case AdminCommands.RestoreBackupDB
                Return CreditorClaims.GartaroState.GetStatusDB(False) <> DB.StatusDB.PGCannotAccess AndAlso CreditorClaims.GartaroState.GetStatusDB(False) <> DB.StatusDB.PGWrongPassword
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>Hands over to the login window.</summary>
    Private Sub RunGartaro()
        AdminState.ExitAppOnClose = False
        Dim login As New CreditorClaims.LoginForm2()
        GAppContext.Instance.MainForm = login
        login.Show()
        Owner?.Close()
    End Sub

    Public Sub DoUpdateDB()
        If DoUpdateDB(Owner) Then CType(View, CreditorClaims.AdminForm).RefreshAllInfo()
    End Sub

    ''' <summary>Brings the database up to this version, once the user agrees; False when refused or failed.</summary>
    Public Shared Function DoUpdateDB(ByVal owner As IWin32Window) As Boolean
        If Not Alert.YesNo(owner, "База данных создана в предыдущей версии программы. Обновить базу данных?") Then Return False
        Try
            DBUpdateController.DoUpdateDB()
            CreditorClaims.GartaroState.CheckChangeDB()
            Return True
        Catch ex As Exception
            log.Error(ex)
            Alert.ShowErrorBox(ex)
            Return False
        End Try
    End Function

    ''' <summary>Chooses the folder of the procedures' files.</summary>
    Public Sub DialogFMFolder()
        Using dialog As New FolderBrowserDialog With {.SelectedPath = Settings.Instance.AFMRoot}
            If dialog.ShowDialog(Owner) <> DialogResult.OK Then Return
            Settings.Instance.SetFMRoot(dialog.SelectedPath)
            Settings.Instance.Save()
        End Using
    End Sub

    Public Sub RunManagerKeys()
        Using form As New CreditorClaims.LicenceManagerForm()
            form.ShowDialog(Owner)
        End Using
    End Sub

    Public Sub DoMailToSupport()
        Process.Start("mailto:" & Settings.Instance.SupportEmail)
    End Sub

    Public Sub DoServiceCenter()
        DoMailToSupport()
    End Sub

    Public Sub RecalculateMaintenanceDate()
        Call New MaintenanceBO(DB.g_Connection).RecalculateNextMaintenanceDate()
    End Sub

    Public Sub ShowMaintenanceFormByMaintenanceDate()
        If Settings.Instance.NextMaintenanceRunDate <= Date.Now.Date Then DoOpenMaintenanceForm()
    End Sub

    Public Sub DoOpenMaintenanceForm()
        Using form As New MaintenanceForm(Me, New CreditorClaims.DbMaintenanceWorker())
            form.ShowDialog(Owner)
        End Using
        RefreshView()
    End Sub

    ''' <summary>The settings window shows the database's new state.</summary>
    Private Sub RefreshView()
        CreditorClaims.GartaroState.CheckChangeDB()
        ' By name: AdminForm's type (its WPF host) is loaded only where it is the view.
        If View.GetType().Name = NameOf(CreditorClaims.AdminForm) Then RefreshAdminForm()
    End Sub

    Private Sub RefreshAdminForm()
        CType(View, CreditorClaims.AdminForm).RefreshAllInfo()
    End Sub

    ''' <summary>The connection of the database: asked in a dialog, checked and kept (with createMissing, a database not there is made).</summary>
    Public Sub DoOpenFormDbSettings(Optional ByVal createMissing As Boolean = False)
        Dim s = Settings.Instance
        Using form As New SettingsFieldsForm("Настройки подключения к базе данных")
            form.AddField("Сервер PostgreSQL", s.PGDBServer)
            form.AddField("Порт", s.PGDBPort.ToString())
            form.AddField("База данных", s.PGDBName)
            form.AddField("Пользователь", s.PGDBUser)
            form.AddField("Пароль", s.PGDBPassword, True)
            form.Accept = Function(v)
                              Dim port As Integer
                              If Not Integer.TryParse(v(1), port) Then
                                  Alert.Warning(form, "Порт должен быть числом")
                                  Return False
                              End If
                              Return ApplyDBSettings(New PostgreSQLSetting(v(0), port, v(2), v(3), v(4), s.PGSSL), createMissing)
                          End Function
            form.ShowDialog(Owner)
        End Using
    End Sub

    ''' <summary>
    ''' Connects the program to the database given when it can be opened: the settings are kept,
    ''' the shared connection reopened on it and its state read anew. False (with the reason shown)
    ''' when it can't be opened; the settings stay as they were.
    ''' </summary>
    Public Function ApplyDBSettings(ByVal setting As PostgreSQLSetting, Optional ByVal createMissing As Boolean = False) As Boolean
        Try
            Try
                Using conn = DB.GetPostgresqlConnection(setting.Server, setting.Port, setting.Database, setting.Username, setting.Password, setting.SSL)
                    conn.Open()
                End Using
            Catch ex As Npgsql.PostgresException When ex.SqlState = "3D000" AndAlso createMissing
                CreateDatabase(setting)
            End Try
        Catch ex As Exception
            log.Error(ex)
            Alert.Warning(Owner, "Не удалось подключиться к базе данных: " & ex.Message)
            Return False
        End Try
        Dim s = Settings.Instance
        s.DBConnectionType = "PG"
        s.PGDBServer = setting.Server
        s.PGDBPort = setting.Port
        s.PGDBName = setting.Database
        s.PGDBUser = setting.Username
        s.PGDBPassword = setting.Password
        s.PGSSL = setting.SSL
        s.Save()
        Reconnect()
        Return True
    End Function

    ''' <summary>The shared connection on the database the settings name now.</summary>
    Private Sub Reconnect()
        DB.CloseDatabaseConnection(DB.g_Connection)
        DB.g_Connection = DB.GetConnectionByConfig()
        Try
            DB.g_Connection.Open()
        Catch ex As Exception
            log.Error(ex)
        End Try
        RefreshView()
    End Sub

    Public Sub DialogChooseDBAfterActivation(ByVal owner As IWin32Window)
        DoOpenFormDbSettings()
    End Sub

    ''' <summary>The database of the settings' defaults (this computer's).</summary>
    Public Sub DoResetDefault()
        If Not Alert.YesNo(Owner, "Подключить базу данных по умолчанию?") Then Return
        Dim defaults As New Settings()
        ApplyDBSettings(New PostgreSQLSetting(defaults.PGDBServer, defaults.PGDBPort, defaults.PGDBName, defaults.PGDBUser, defaults.PGDBPassword, defaults.PGSSL))
    End Sub

    ''' <summary>The database's creation: the connection asked as for the settings, its database made when it isn't there.</summary>
    Public Sub RunWizardDB()
        DoOpenFormDbSettings(True)
    End Sub

    ''' <summary>Makes the database on the server, through the server's own "postgres" database, and
    ''' fills it with the schema shipped beside the program (sql/*.sql, in name order).</summary>
    Private Shared Sub CreateDatabase(ByVal setting As PostgreSQLSetting)
        Using conn = DB.GetPostgresqlConnection(setting.Server, setting.Port, "postgres", setting.Username, setting.Password, setting.SSL)
            conn.Open()
            Using cmd = conn.CreateCommand()
                cmd.CommandText = "CREATE DATABASE " & New Npgsql.NpgsqlCommandBuilder().QuoteIdentifier(setting.Database)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        Using conn = DB.GetPostgresqlConnection(setting.Server, setting.Port, setting.Database, setting.Username, setting.Password, setting.SSL)
            conn.Open()
            For Each script In IO.Directory.GetFiles(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sql"), "*.sql").OrderBy(Function(f) IO.Path.GetFileName(f), StringComparer.Ordinal)
                Using cmd = conn.CreateCommand()
                    cmd.CommandText = IO.File.ReadAllText(script)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

    ''' <summary>The database of the computer's settings (the main database) again.</summary>
    Public Sub DoResetMasterDB()
        Settings.Instance.RestoreMachineSettings()
        Reconnect()
    End Sub

    ''' <summary>Moves the procedures' files to a folder the user picks and keeps it in the settings.</summary>
    Public Sub DoMoveData()
        Using dialog As New FolderBrowserDialog With {.SelectedPath = Settings.Instance.AFMRoot}
            If dialog.ShowDialog(Owner) <> DialogResult.OK Then Return
            MoveData(dialog.SelectedPath)
        End Using
    End Sub

    Public Sub MoveData(ByVal folder As String)
        Dim source = Settings.Instance.AFMRoot
        Try
            If IO.Directory.Exists(source) Then
                ' Only the files copied leave the old place; where the new folder is inside the old one, the files already in it stay.
                Dim oldRoot = IO.Path.GetFullPath(source).TrimEnd(IO.Path.DirectorySeparatorChar) & IO.Path.DirectorySeparatorChar
                Dim newRoot = IO.Path.GetFullPath(folder).TrimEnd(IO.Path.DirectorySeparatorChar) & IO.Path.DirectorySeparatorChar
                Dim copied As New List(Of String)
                For Each path In IO.Directory.GetFiles(source, "*", IO.SearchOption.AllDirectories)
                    If newRoot.StartsWith(oldRoot, StringComparison.Ordinal) AndAlso IO.Path.GetFullPath(path).StartsWith(newRoot, StringComparison.Ordinal) Then Continue For
                    Dim target = IO.Path.Combine(folder, path.Substring(source.Length).TrimStart(IO.Path.DirectorySeparatorChar, IO.Path.AltDirectorySeparatorChar))
                    IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(target))
                    IO.File.Copy(path, target, True)
                    copied.Add(path)
                Next
                copied.ForEach(AddressOf IO.File.Delete)
            End If
            Settings.Instance.SetFMRoot(folder)
            Settings.Instance.Save()
            AdminState.IsMoveData = True
        Catch ex As Exception
            log.Error(ex)
            Alert.ShowErrorBox(ex, Owner)
        End Try
        RefreshView()
    End Sub

    Public Sub DoServiceUpdate()
        CreditorClaims.UpdateManager.GetInstance().CheckForUpdate()
    End Sub

    ''' <summary>Where the backups are kept: "Резервные копии" beside the procedures' files.</summary>
    Public Shared ReadOnly Property BackupFolder As String
        Get
            Return DBUpdateController.GetBackupDirPath(Settings.Instance.MaintenancePath)
        End Get
    End Property

    Private Shared ReadOnly Property CurrentPGSetting As PostgreSQLSetting
        Get
            Dim s = Settings.Instance
            Return New PostgreSQLSetting(s.PGDBServer, s.PGDBPort, s.PGDBName, s.PGDBUser, s.PGDBPassword, s.PGSSL)
        End Get
    End Property

    Public Sub DoRestoreBackupDB()
        Using dialog As New OpenFileDialog With {.Filter = "Резервные копии (*.backup)|*.backup|Все файлы|*.*", .InitialDirectory = BackupFolder}
            If dialog.ShowDialog(Owner) <> DialogResult.OK Then Return
            If Not Alert.YesNoWarning(Owner, "Данные базы данных будут заменены данными резервной копии. Продолжить?") Then Return
            RestoreBackupDB(dialog.FileName)
        End Using
    End Sub

    ''' <summary>Replaces the database the settings name by the backup (pg_restore); False when it failed.</summary>
    Public Function RestoreBackupDB(ByVal fileName As String) As Boolean
        Dim pg = CurrentPGSetting
        Try
            DB.CloseDatabaseConnection(DB.g_Connection)
            Dim api As New PGUtilsAPI()
            AddHandler api.LogFileCreated, AddressOf PgUtilsWorker.OnLogFileCreated
            api.Restore(fileName, pg.Server, pg.Port.ToString(), pg.Database, pg.Username, pg.Password, Settings.Instance.PgUtilsDir)
            Return True
        Catch ex As Exception
            log.Error(ex)
            Alert.ShowErrorBox(ex, Owner)
            Return False
        Finally
            Reconnect()
        End Try
    End Function

    Public Sub DoBackupDB()
        IO.Directory.CreateDirectory(BackupFolder)
        Using dialog As New SaveFileDialog With {.Filter = "Резервные копии (*.backup)|*.backup", .InitialDirectory = BackupFolder,
                                                 .FileName = String.Format("gartaro_{0:yyyy-MM-dd_HH-mm-ss}.backup", Date.Now)}
            If dialog.ShowDialog(Owner) <> DialogResult.OK Then Return
            If BackupDB(dialog.FileName) Then Alert.Info(Owner, "Резервная копия создана: " & dialog.FileName)
        End Using
    End Sub

    ''' <summary>Writes the database to the file (pg_dump) and keeps the date of the backup (DATEBACKUP).</summary>
    Public Function BackupDB(ByVal fileName As String) As Boolean
        Try
            CurrentPGSetting.MakeBackup(fileName, Settings.Instance.PgUtilsDir)
            SystemBO.SetSystemTableValue("DATEBACKUP", Date.Now.ToString(Globalization.CultureInfo.CreateSpecificCulture("ru-RU")))
            Return True
        Catch ex As Exception
            log.Error(ex)
            Alert.ShowErrorBox(ex, Owner)
            Return False
        Finally
            RefreshView()
        End Try
    End Function

    Public Sub DoCompactDB()
        CompactDB()
        Alert.Info(Owner, "Компактная обработка базы данных завершена")
    End Sub

    ''' <summary>Compacts the database: VACUUM with fresh statistics.</summary>
    Public Shared Sub CompactDB()
        Using conn = DB.GetConnectionByConfig()
            conn.Open()
            Using cmd = conn.CreateCommand()
                cmd.CommandText = "VACUUM ANALYZE"
                cmd.CommandTimeout = 0
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>The contract, login and password of the rsit.ru account, kept in the settings.</summary>
    Public Sub RunFillDataRsitRu()
        Dim s = Settings.Instance
        Using form As New SettingsFieldsForm("Данные для rsit.ru")
            form.AddField("Номер договора", s.ARsitContract)
            form.AddField("Логин", s.ARsitLogin)
            form.AddField("Пароль", s.ARsitPassword, True)
            form.Accept = Function(v)
                              s.ARsitContract = v(0)
                              s.ARsitLogin = v(1)
                              s.ARsitPassword = v(2)
                              s.Save()
                              Return True
                          End Function
            form.ShowDialog(Owner)
        End Using
        RefreshView()
    End Sub

End Class
End Namespace
