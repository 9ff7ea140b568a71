' Upgrades the connected database, an MS Access file or a PostgreSQL server, from its stored
' version to the version the application expects, on a background worker. OnDoWork drives Update.
' Update checks the PostgreSQL dump and restore tools, copies the database to a temporary file and
' replays each release's SQL script and version-specific hooks through DoUpdate and DoUpdatePG. It
' then saves a backup and, for Access, copies the upgraded file over the original. Progress goes
' out through ReportProgress with the running total in m_actions, and phase changes go through
' ChangeStatus. ConfirmAbort, called from another thread, holds the worker at its next
' CheckCancelation point until the user answers.
Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading
Imports log4net
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Data.CS.PGBackup
Imports GALRIRIX.GARTARO.DBUpdate
Imports GALRIRIX.GARTARO.DBUpdate.ActionDocumentsUpdate

Namespace CreditorClaims
''' <summary>
''' Inherits BackgroundWorker so the upgrade runs off the caller's thread: RunWorkerAsync ends up in
''' the OnDoWork override below, and ReportProgress calls reach ProgressChanged handlers.
''' </summary>
Public Class DatabaseUpdater
    Inherits BackgroundWorker
    ''' <summary>
    ''' Shared, so every instance writes to one logger named after this type.
    ''' </summary>
    Private Shared Log As ILog = LogManager.GetLogger(GetType(DatabaseUpdater)) 'класс логгер
    Private Shared s_instance As DatabaseUpdater
    ''' <summary>
    ''' Ordered release list loaded in the constructor; GetRelease walks it by position, so the
    ''' order of this list decides which release follows which.
    ''' </summary>
    Private m_allReleases As List(Of VersionRelease)
    ''' <summary>
    ''' For Access this is the folder holding the database file, otherwise the file-storage root
    ''' from settings; the backup and temp paths are built under it, and the 2.50 hook moves file
    ''' storage relative to it.
    ''' </summary>
    Private m_rootPath As String
    Private m_backupPath As String
    Private m_tempPath As String
    ''' <summary>
    ''' Both versions are captured once in the constructor and nowhere else, so reconnecting to
    ''' another database later does not change what this instance upgrades from or to.
    ''' </summary>
    Private m_fromVersion As GARTAROVersion
    Private m_toVersion As GARTAROVersion
    ''' <summary>
    ''' Running progress percentage passed to ReportProgress; the phases add 10 for the temp copy,
    ''' up to 70 for the releases, 10 for the backup and 10 for the Access replacement, which adds
    ''' up to 100.
    ''' </summary>
    Private m_actions As Integer
    ''' <summary>
    ''' True only while ConfirmAbort's dialog is open; CheckCancelation uses it to decide whether
    ''' the worker must block on resetEvent.
    ''' </summary>
    Private m_cancel As Boolean = False
    ''' <summary>
    ''' Doubles as the abort flag: ConfirmAbort stores the user's Yes/No answer here and
    ''' CheckCancelation returns it, so a Yes stops the update at the next check point. Update
    ''' resets it to False at the start of a run.
    ''' </summary>
    Private m_messages As Boolean = False
    ''' <summary>
    ''' Stays True until AddMailOutPostColumns adds all five columns without error; after that this
    ''' instance skips the step, also on later runs, because Instance reuses the same object.
    ''' </summary>
    Private m_advancedVU As Boolean = True
    ''' <summary>
    ''' Same rule as m_advancedVU, for the four MailRegistry columns added by
    ''' AddMailRegistryPostColumns.
    ''' </summary>
    Private m_addModuleVU As Boolean = True

    ''' <summary>
    ''' Raised synchronously from Update with phase numbers 0 to 3, so handlers run on the worker
    ''' thread rather than through the BackgroundWorker progress mechanism.
    ''' </summary>
    Public Event ChangeStatus As ProgressHandler

    ''' <summary>
    ''' Shared gate between ConfirmAbort and CheckCancelation; as an AutoResetEvent, one Set
    ''' releases one waiting WaitOne and the event drops back to unsignalled.
    ''' </summary>
    Private Shared resetEvent As EventWaitHandle = New AutoResetEvent(False)

    ''' <summary>
    ''' Shared across instances and set back to True at the start of DoUpdate; UpdateContact2731 and
    ''' UpdateContact395 clear it after trying to add Contact.shortname, so the 3.95.0 step skips
    ''' that column when the 2.73.1 step already tried it in the same run.
    ''' </summary>
    Private Shared m_advancedVUAlert As Boolean = True

    ''' <summary>
    ''' Created lazily on first access and reused afterwards, so the paths, versions and release
    ''' list read in the constructor reflect the connection as it was at that first access.
    ''' </summary>
    Public Shared ReadOnly Property Instance As DatabaseUpdater
        Get
            If s_instance Is Nothing Then
                s_instance = New DatabaseUpdater()
            End If
            Return s_instance
        End Get
    End Property

    'получает текущую версию базы данных 
    Public Shared Function GetConnectedVersion() As GARTAROVersion
        ' Read from shared application state; the constructor stores this value in m_fromVersion,
        ' so later changes to the connected version are not seen by an existing instance.
        Return GartaroState.ConnectedDBVersion
    End Function

    'получает версию приложения
    Public Shared Function GetDbAppVersion() As GARTAROVersion
        Return GartaroState.DBVersionApp
    End Function

    ''' <summary>
    ''' Compares System.Version values, so 3.130 and 3.130.0 are not equal: the missing Build of a
    ''' two-part version is -1, not 0.
    ''' </summary>
    Public Shared Function IsVersionCurrent() As Boolean
        Return GetDbAppVersion().Version = GetConnectedVersion().Version
    End Function

    ''' <summary>
    ''' False both when the versions match and when the database is newer than the application; only
    ''' a database behind the application gives True, for example 3.120 against 3.130.
    ''' </summary>
    Public Shared Function IsDatabaseOutdated() As Boolean
        Return GetConnectedVersion().Version < GetDbAppVersion().Version
    End Function

    ''' <summary>
    ''' Set to True for the duration of OnDoWork and back to False in its Finally block, so it reads
    ''' True only while an update is running, including one that fails.
    ''' </summary>
    Private _isUpdated As Boolean = False

    Public ReadOnly Property IsUpdated As Boolean
        Get
            Return _isUpdated
        End Get
    End Property

    ''' <summary>
    ''' Подготавливает данные для запуска обновления.
    ''' </summary>
    Public Sub New()
        ' ReportProgress is called throughout the update and would throw without
        ' WorkerReportsProgress; cancellation support is enabled alongside it.
        WorkerReportsProgress = True
        WorkerSupportsCancellation = True

        ' The connection type is read here, at construction, so the paths below belong to the
        ' connection that was open when Instance was first used.
        If DB.GetConnectionType(DB.g_Connection) = DB.DBConnectionType.MSAccess Then
            m_rootPath = Path.GetDirectoryName(Settings.Instance.AConnectedDBPath)
        Else
            m_rootPath = Settings.Instance.AConnectedFMRoot
        End If
        m_backupPath = Path.Combine(m_rootPath, "Резервные копии") 'куда сохраняется резервная копия

        m_tempPath = Path.Combine(m_rootPath, "_tempDB") 'куда временно импортируется копия
        ' PostgreSQL gets a .backup suffix because its temp file is an archive written by
        ' PgUtilsWorker.MakeBackup, not a byte copy of a database file as it is for Access.
        If DB.GetConnectionType(DB.g_Connection) = DB.DBConnectionType.PostGre Then
            m_tempPath &= ".backup"
        End If

        m_allReleases = New List(Of VersionRelease)

        m_fromVersion = GetConnectedVersion() 'старая
        m_toVersion = GetDbAppVersion() 'новая
        ' GetReleases later walks this list starting from the entry equal to m_fromVersion.
        m_allReleases = GartaroState.GetAllReleases()
    End Sub

    ''' <summary>
    ''' Runs on the worker thread. MyBase.OnDoWork raises the DoWork event first, so any attached
    ''' handlers finish before the update begins.
    ''' </summary>
    Protected Overrides Sub OnDoWork(ByVal e As DoWorkEventArgs)
        MyBase.OnDoWork(e)

        Try
            ' Set before any work, so IsUpdated reads True even if the run fails in its first
            ' step.
            _isUpdated = True

            m_actions = 0

            PrintStartMessages()

            ' обновления
            Update()

            ' выводим сообщение
            PrintFinishMessages()

        Catch ex As Exception
            ' Every exception from the phases ends here, is logged and shown as progress text;
            ' because it is caught, it does not escape OnDoWork, and RunWorkerCompleted handlers
            ' get no Error for it.
            PrintErrorMessages(ex.Message, ex)
        Finally
            ' The temp file is removed whether the run finished, failed or was aborted; by then
            ' the Access copy has been copied over the original on success, and for PostgreSQL the
            ' pre-update archive has been copied to the backup folder if the run got that far.
            If File.Exists(m_tempPath) Then
                File.Delete(m_tempPath)
            End If

            _isUpdated = False
        End Try
    End Sub

    ''' <summary>
    ''' Главная функция обвновления.
    ''' </summary>
    Private Sub Update()
        ' Clears a Yes left from an earlier ConfirmAbort, so a previous abort does not stop this
        ' run at its first check.
        m_messages = False
        ' A missing tool file or a failed server-version query throws from here and ends in
        ' OnDoWork's error messages; a server newer than a tool returns False, nothing is changed,
        ' and OnDoWork still prints its finish messages.
        If CheckBackupUtilities() Then
            ' The shared connection is closed before copying; UpdateTempDatabase opens a fresh one
            ' later, for Access against the temp file.
            DB.CloseDatabaseConnection()
            Settings.Instance.InitCulture()

            ' Equal or newer databases skip every phase. Example: a database at the two-part 3.130
            ' against an application at 3.130.2 goes ahead, because Build -1 compares below 2.
            If m_fromVersion.Version < m_toVersion.Version Then
                'если текущая версия базы ниже чем версия обновления
                RaiseChangeStatus(0)
                ' Adds 10 to m_actions on success. An abort requested during the copy takes effect
                ' only once the copy finishes, at the check that follows.
                CopyToTempDatabase(10)
                If CheckCancelation() Then
                    Return
                Else
                    'если не отменили обновление - переходим к следующему шагу.
                    RaiseChangeStatus(1)
                    ' Adds up to 70 more; the integer split drops its remainder, so with four
                    ' releases m_actions ends at 78 instead of 80 after this step.
                    UpdateTempDatabase(70, m_fromVersion, m_toVersion)
                    If CheckCancelation() Then
                        Return
                    Else
                        'делаем резервную копию
                        RaiseChangeStatus(2)
                        ' For PostgreSQL the backup source is the archive taken before the
                        ' upgrade, because the scripts ran over the connection opened from
                        ' settings and not over the temp file; for Access it is the original file,
                        ' still untouched at this point.
                        Dim fileDB As String = String.Empty
                        If Settings.Instance.DBConnectionType = "PG" Then
                            fileDB = m_tempPath
                        Else
                            fileDB = Settings.Instance.AConnectedDBPath
                        End If

                        BackupOldDatabase(10, m_backupPath, fileDB)
                        If CheckCancelation() Then
                            Return
                        Else
                            ' Only Access needs the copy-back, because only there did the scripts
                            ' run against the temp file; an abort at any earlier check leaves the
                            ' original Access file as it was.
                            If Settings.Instance.DBConnectionType = "MA" Then
                                ReplaceOldDatabase(10)
                            End If

                            ' Status 3 is raised only after a complete run; an abort at an earlier
                            ' check returns without it.
                            RaiseChangeStatus(3)
                        End If
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Делаем временную копию базы данных который будем обновлять.
    ''' </summary>
    ''' <param name="number"> Количество актов. </param>
    Private Sub CopyToTempDatabase(ByVal number As Integer)
        ' m_actions is still 0 here in a normal run, since OnDoWork reset it and nothing has been
        ' added yet.
        ReportProgress(m_actions, "Копирование базы данных во временную базу")

        Try
            If Settings.Instance.DBConnectionType = "PG" Then
                ' PostgreSQL copies the database by writing a backup archive to m_tempPath; Access
                ' copies the file and overwrites a temp file left from an earlier run.
                PgUtilsWorker.MakeBackup(m_tempPath)
            Else
                File.Copy(Settings.Instance.AConnectedDBPath, m_tempPath, True)
            End If
            ' Added only after the copy succeeded, so a failed copy leaves the progress value
            ' unchanged.
            m_actions += number
        Catch ex As Exception
            Throw New Exception(String.Format("Ошибка при копировании базы во временную базу '{0}'", m_tempPath), ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns False only when the server is newer than one of the tools; other failures are
    ''' rethrown with a Russian message and the original as inner exception. Connections other than
    ''' PostgreSQL pass without any check.
    ''' </summary>
    Private Function CheckBackupUtilities() As Boolean
        If DB.GetConnectionType(DB.g_Connection) = DB.DBConnectionType.PostGre Then
            Try
                ' pg_dump is checked first; if it fails in any way, pg_restore is not checked at
                ' all.
                PgUtilsWorker.CheckPostgresServerAndUtilVersions(DB.g_Connection, Path.Combine(Settings.Instance.PgUtilsDir, "pg_dump.exe"))
            Catch ex As FileNotFoundException
                Throw New FileNotFoundException("Файл утилиты резервного копирования pg_dump не был найден в папке pg_utils", ex)
            Catch ex As BOException
                Throw New BOException("Произошла ошибка при получении версии сервера базы данных PostgreSQL", ex)
            Catch ex As ServerVersionMismatchException
                Log.InfoFormat("Версия сервера базы данных PostgreSQL выше чем версия утилиты резервного копирования")
                Log.InfoFormat("Версия сервера: {0}", PgUtilsWorker.GetDbServerVersion(DB.g_Connection))
                Log.InfoFormat("Версия утилиты: {0}", PgUtilsWorker.GetBackupUtilVersion())
                Alert.Warning(Nothing, "Версия сервера базы данных PostgreSQL выше чем версия утилиты резервного копирования pg_dump, скачайте утилиту с официального сайта PostgreSQL и скопируйте в папку pg_utils по пути, где установлен Помощник Арбитражного Управляющего")
                m_messages = True
                Return False
            End Try

            Try
                ' Same check for pg_restore, reached only when pg_dump passed; a mismatch here
                ' returns False without touching m_messages.
                PgUtilsWorker.CheckPostgresServerAndUtilVersions(DB.g_Connection, Path.Combine(Settings.Instance.PgUtilsDir, "pg_restore.exe"))
            Catch ex As FileNotFoundException
                Throw New FileNotFoundException("Файл утилиты восстановления из резервной копии pg_restore не был найден в папке pg_utils", ex)
            Catch ex As BOException
                Throw New BOException("Произошла ошибка при получении версии сервера базы данных PostgreSQL", ex)
            Catch ex As ServerVersionMismatchException
                Log.InfoFormat("Версия сервера базы данных PostgreSQL выше чем версия утилиты резервного копирования")
                Log.InfoFormat("Версия сервера: {0}", PgUtilsWorker.GetDbServerVersion(DB.g_Connection))
                Log.InfoFormat("Версия утилиты: {0}", PgUtilsWorker.GetRestoreUtilVersion())
                Alert.Warning(Nothing, "Версия сервера базы данных PostgreSQL выше чем версия утилиты восстановления из резервной копии pg_restore, скачайте утилиту с официального сайта PostgreSQL и скопируйте в папку pg_utils по пути, где установлен Помощник Арбитражного Управляющего")
                Return False
            End Try
        End If

        Return True
    End Function

    ''' <summary>
    ''' Обновляем временную базу данных для последующей ее подстановки вместо старой.
    ''' </summary>
    ''' <param name="number"> Количество актов. </param>
    ''' <param name="fromVersion"> Текущая версия базы. </param>
    ''' <param name="toVersion"> Версия обновленной базы. </param>
    Private Sub UpdateTempDatabase(ByVal number As Integer, ByVal fromVersion As GARTAROVersion, ByVal toVersion As GARTAROVersion)
        Try
            'open database connection
            If Settings.Instance.DBConnectionType = "MA" Then
                ' Access opens the temp copy, so every script and hook in this run changes the
                ' copy and not the connected file; other types reconnect from the settings.
                DB.OpenMSAccessDataBaseConnection(m_tempPath, True, True)
            Else
                DB.OpenDatabaseConnectionBySettingsConfig(False)
            End If
        Catch ex As Exception
            Throw New Exception("Не удалось подключиться к базе данных", ex)
        End Try

        ' Captured right after opening because DB.g_Connection now holds the new connection; the
        ' Finally below clears it, so later code must reopen before using DB.g_Connection.
        Dim conn As IDbConnection = DB.g_Connection
        If DB.GetConnectionType(conn) = DB.DBConnectionType.PostGre Then
            ' PostgreSQL databases must start at major 3 with minor 120 or more: 3.110 is refused,
            ' 3.120 and 3.130.2 pass, and 4.0 is refused because its major is not 3.
            If fromVersion.Version.Major <> 3 OrElse fromVersion.Version.Minor < 120 Then
                Throw New Exception("Обновление базы данных PostgreSQL доступно c версии 3.12.0.0")
            End If
        End If

        ReportProgress(m_actions, "Запуск обновления")
        'сначала получаем полный список обновлений
        Dim allReleases As List(Of VersionRelease) = GetReleases(fromVersion, toVersion)
        ' разбиваем на обновления старой базы и обновления для PostgreSQL
        Dim releases As New List(Of VersionRelease)
        Dim releasesPostgres As New List(Of VersionRelease)

        ' Releases with major 3 and minor 120 or more go to the transactional list, everything
        ' else to DoUpdate. Example: 3.110 and 4.0 go to DoUpdate, 3.130.2 goes to DoUpdatePG.
        For Each release As VersionRelease In allReleases
            If release.DBVersion.Version.Major = 3 AndAlso release.DBVersion.Version.Minor >= 120 Then
                releasesPostgres.Add(release)
            Else
                releases.Add(release)
            End If
        Next

        ' GetReleases returns at least one release here, because Update only gets this far when
        ' fromVersion is below toVersion, so the count is never zero. Integer division rounds
        ' down: with 70 actions and 4 releases, 70 \ 4 gives 17.
        Dim actionsForRelease As Integer = number \ allReleases.Count

        Try
            ' DoUpdate runs first, so releases below 3.120 are applied before newer ones. If it
            ' stops on an abort, DoUpdatePG still starts, but when it has releases its first
            ' CheckCancelation returns the same Yes and it stops before applying any.
            DoUpdate(actionsForRelease, releases, conn)
            DoUpdatePG(actionsForRelease, releasesPostgres, conn)
        Finally
            ' Closes the connection whether the updates finished, aborted or threw, and clears the
            ' shared reference so nothing later uses the closed connection.
            DB.CloseDatabaseConnection(conn)
            DB.g_Connection = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Выполняет обновления старой базы.
    ''' </summary>
    ''' <param name="actionsForRelease"></param>
    ''' <param name="releases"></param>
    ''' <param name="conn"></param>
    Private Sub DoUpdate(ByRef actionsForRelease As Integer, releases As List(Of VersionRelease), conn As IDbConnection)
        ' Releases here run without a transaction, so a failure leaves the earlier releases
        ' applied; for Access that is the temp copy, which OnDoWork deletes afterwards.
        Try
            ' Reset per run because the field is Shared and an earlier run may have cleared it.
            m_advancedVUAlert = True
            For Each release As VersionRelease In releases

                ReportProgress(m_actions, $"Обновление базы данных до версии {release.DBVersion.ToString()}")

                ' Checked before each release, so an abort keeps the releases already run and
                ' skips the rest.
                If CheckCancelation() Then
                    Return
                End If

                ' The 2.74.2 bank-account step runs before that release's script, unlike the hooks
                ' below, which run after it.
                UpdateBankAccounts(release.DBVersion.Version, conn)
                'выполняем обновление sql-скриптом
                DBUpdateVersion(conn, release.NameScript, Nothing)

                ' Hooks keyed to one release. Build < 0 means a two-part version such as 3.96,
                ' whose Build is -1, so 3.96 triggers the appointment and mail updates while
                ' 3.96.3 does not.
                If release.DBVersion.Version.Major = 2 AndAlso release.DBVersion.Version.Minor = 16 Then
                    Log.Debug("Update assembly dates and times")
                    DBUpdate.AssemblyUpdate(conn)
                ElseIf release.DBVersion.Version.Major = 2 AndAlso release.DBVersion.Version.Minor = 45 Then
                    Log.Debug("Update item list photos")
                    DBUpdate.ItemListPhotoUpdate(conn)

                    Log.Debug("Update deptor info in managers")
                    DBUpdate.DeptorInfoUpdate(conn)

                ElseIf release.DBVersion.Version.Major = 2 AndAlso release.DBVersion.Version.Minor = 46 Then
                    Log.Debug("Update agenta text")
                    DBUpdate.AgendaTextUpdate(conn)
                ElseIf release.DBVersion.Version.Major = 2 AndAlso release.DBVersion.Version.Minor = 50 Then
                    Log.Debug("Move file storage")
                    ' File storage is moved under m_rootPath, outside the database; nothing in
                    ' this class moves it back if a later step fails.
                    DBUpdate.MoveFileStorage(m_rootPath)
                ElseIf release.DBVersion.Version.Major = 2 AndAlso release.DBVersion.Version.Minor = 61 Then
                    DBUpdate.AccountTransactionUpdate()
                ElseIf release.DBVersion.Version.Major = 3 AndAlso release.DBVersion.Version.Minor = 96 AndAlso release.DBVersion.Version.Build < 0 Then
                    UpdateAppointments3960(conn)
                    UpdateMailReply(release.DBVersion.Version, conn)
                ElseIf release.DBVersion.Version.Major = 3 AndAlso release.DBVersion.Version.Minor = 97 AndAlso release.DBVersion.Version.Build = 0 Then
                    ' UpdateFa runs from the current manager id and gets no connection, unlike the
                    ' hooks around it.
                    UpdateFa()
                ElseIf release.DBVersion.Version.Major = 3 AndAlso release.DBVersion.Version.Minor = 110 AndAlso release.DBVersion.Version.Build < 0 Then
                    AddMailOutPostColumns(release.DBVersion.Version, conn)
                    AddMailRegistryPostColumns(release.DBVersion.Version, conn)
                End If

                ' Each helper below tests the release version itself and does nothing for other
                ' versions, so they are called for every release; their order sets the step order
                ' within one release, for example UpdateJson3970 then UpdateActionDocument3970 for
                ' 3.97.0, both after UpdateFa.
                UpdateContact2731(release.DBVersion.Version, conn)
                UpdateJson2762(release.DBVersion.Version, conn)
                UpdateTo3941(release.DBVersion.Version, conn)
                UpdateTo2763(release.DBVersion.Version, conn)
                UpdateTo3963(release.DBVersion.Version, conn)
                UpdateTo3993(release.DBVersion.Version, conn)
                UpdateJson3941(release.DBVersion.Version, conn)
                UpdateJson395(release.DBVersion.Version, conn)
                UpdateContact395(release.DBVersion.Version, conn)
                UpdateJson3970(release.DBVersion.Version, conn)
                UpdateActionDocument3970(release.DBVersion.Version, conn)
                UpdateJson3980(release.DBVersion.Version, conn)
                UpdateManagerProcedure3980(release.DBVersion.Version, conn)
                UpdateJson3981(release.DBVersion.Version, conn)
                UpdateDebtorInn3990(release.DBVersion.Version, conn)
                UpdateContact39910(release.DBVersion.Version, conn)
                UpdateMail39910(release.DBVersion.Version, conn)
                UpdateAppointmentTo3992to3993(release.DBVersion.Version, conn)
                UpdateManagerPasswords3100(release.DBVersion.Version, conn)
                UpdateCourtDocuments31002(release.DBVersion.Version, conn)
                UpdateBuildingSum3110(release.DBVersion.Version)
                UpdateContact3110(release.DBVersion.Version, conn)
                UpdateContact31102To31103U(release.DBVersion.Version, conn)

                m_actions += actionsForRelease
                ' Each release adds the same share to m_actions, so the total stays within the 70
                ' budgeted for this phase.
            Next
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Выполняет обновления базы версий 3.12 и выше.
    ''' </summary>
    ''' <param name="actionsForRelease"></param>
    ''' <param name="releases"></param>
    ''' <param name="conn"></param>
    Private Sub DoUpdatePG(ByRef actionsForRelease As Integer, releases As List(Of VersionRelease), conn As IDbConnection)
        ' For PostgreSQL one ReadCommitted transaction covers all releases of this phase plus the
        ' permission step, so they commit together or not at all; for Access no transaction is
        ' opened and each step writes straight to the temp copy.
        Dim transaction As IDbTransaction = Nothing
        If DB.GetConnectionType(conn) = DB.DBConnectionType.PostGre Then
            transaction = conn.BeginTransaction(IsolationLevel.ReadCommitted)
        End If

        Try
            For Each release As VersionRelease In releases
                ReportProgress(m_actions, $"Обновление базы данных до версии {release.DBVersion.ToString()}")

                ' On PostgreSQL an abort rolls back every release of this phase run so far;
                ' m_actions keeps the progress already added for them.
                If CheckCancelation() Then
                    If Not transaction Is Nothing Then
                        transaction.Rollback()
                    End If

                    Return
                End If

                ' The script and the hooks receive the transaction, so their commands join it;
                ' PerformSqlQuery attaches it to each statement of the script.
                DBUpdateVersion(conn, release.NameScript, transaction)

                UpdateAccountArhive(release.DBVersion.Version, conn, transaction)
                UpdateAccount31302Options(release.DBVersion.Version, conn, transaction)
                UpdateUserDataExchangeOptions31900To320U(release.DBVersion.Version, conn, transaction)
                UpdateDocument3130(release.DBVersion.Version, conn, transaction)
                UpdateTo31302(release.DBVersion.Version, conn, transaction)
                UpdateJson31303To31400(release.DBVersion.Version, conn, transaction)
                UpdateMailRegistry32100(release.DBVersion.Version, conn, transaction)
                UpdateAppointmentTo32000U(release.DBVersion.Version, conn, transaction)
                UpdateAccount31201(release.DBVersion.Version, conn, transaction)
                UpdateMailRegistryContact32100(release.DBVersion.Version, conn, transaction)
                UpdateDebtorDebtTo32000U(release.DBVersion.Version, conn, transaction)
                UpdateDebtorDebtAnalyse31501(release.DBVersion.Version, conn, transaction)
                UpdateAccount31801To3180U(release.DBVersion.Version, conn, transaction)
                UpdateDebtor31802To31803U(release.DBVersion.Version, conn, transaction)
                UpdateUserDataExchangeOptions31900To320(release.DBVersion.Version, conn, transaction)
                UpdateJson31803to32000U(release.DBVersion.Version, conn, transaction)
                UpdateAccountTransation3190Balance3200(release.DBVersion.Version, conn, transaction)
                UpdateItemList32000(release.DBVersion.Version, conn, transaction)
                UpdateDebtorDebt32000(release.DBVersion.Version, conn, transaction)
                UpdateMailRegistry31901To32000(release.DBVersion.Version, conn, transaction)
                UpdateItemGroup32102To32103U(release.DBVersion.Version, conn, transaction)
                UpdatePersonalItemInItemList32000(release.DBVersion.Version, conn, transaction)
                UpdateAccountTo32100U(release.DBVersion.Version, conn, transaction)
                UpdateAccountTransaction32100(release.DBVersion.Version, conn, transaction)
                UpdateAccountTo32100DebtorAccountU(release.DBVersion.Version, conn, transaction)
                UpdateMail32103To32200U(release.DBVersion.Version, conn, transaction)
                UpdatePersonalItemRemoveUndefineddTo32200U(release.DBVersion.Version, conn, transaction)
                UpdatePersonalPropertyAndRealty32200U(release.DBVersion.Version, conn, transaction)
                UpdateWorkerTo32200U(release.DBVersion.Version, conn, transaction)
                UpdateMeetingTo32200U(release.DBVersion.Version, conn, transaction)
                UpdateDebtorDebtTo32202U(release.DBVersion.Version, conn, transaction)

                ' Besides the version, this hook gets the release's own date and the enterprise
                ' flag, which go to the appointment update's constructor.
                UpdateAppointmentTo32300U(release.DBVersion.Version, conn, transaction, release.DateRelease, Common.g_IsEnterprise)

                UpdatePersonalPropertyAndRealty32901U(release.DBVersion.Version, conn, transaction)
                UpdateDebtorDebtTo32600U(release.DBVersion.Version, conn, transaction)
                UpdateUserDataExchangeOptionTo32500U(release.DBVersion.Version, conn, transaction)
                UpdateDocument32301to32302U(release.DBVersion.Version, conn, transaction)
                UpdateMortgagee(release.DBVersion.Version, conn, transaction)

                UpdateAppointmentTo32300EnterpriseU(release.DBVersion.Version, conn, transaction, Common.g_IsEnterprise)

                UpdateCreditorClaimTo3240U(release.DBVersion.Version, conn, transaction)
                UpdateDebtorDebtTo32502U(release.DBVersion.Version, conn, transaction)
                UpdateManagerDeptorTo32500U(release.DBVersion.Version, conn, transaction)
                UpdateDataExchangeTo3255U(release.DBVersion.Version, conn, transaction)
                UpdateManagerProcedureTo3260U(release.DBVersion.Version, conn, transaction)
                UpdateDebtorDebtTo3260U(release.DBVersion.Version, conn, transaction)
                UpdateItemListTo3260U(release.DBVersion.Version, conn, transaction)
                UpdateMailTo3260U(release.DBVersion.Version, conn, transaction)

                ' Обновление дополнительных регионов договора
                UpdateContactRegions32601To32602U(release.DBVersion.Version, conn, transaction)

                'обновление проверка суммы взыскания
                UpdateDebtorsDebtExactWarningTo32601U(release.DBVersion.Version, conn, transaction)

                'обновление должника: Родственники должник
                UpdateDebtorSpouseTo32700U(release.DBVersion.Version, conn, transaction)

                'обновление показов новых полей в отчете по управляющему
                UpdateManagerReportTo32900U(release.DBVersion.Version, conn, transaction)

                UpdateItemList32702(release.DBVersion.Version, conn, transaction)
                UpdateCourt32801To32809(release.DBVersion.Version, conn, transaction)
                UpdateManagerProcedure32801To32809(release.DBVersion.Version, conn, transaction)

                ' Same progress rule as in DoUpdate: each release adds the same share.
                m_actions += actionsForRelease
            Next

            ' Runs once, after the last release and before the commit, and only when the
            ' configured PostgreSQL user is a superuser; for other users the step is skipped
            ' without a message.
            If DB.GetConnectionType(conn) = DB.DBConnectionType.PostGre Then
                Dim user As String = Settings.Instance.PGDBUser
                If (PGPermissionsBO.IsSuperuser(conn, user, transaction)) Then

                    ReportProgress(m_actions, "Обновление прав на работу с объектами базы данных")
                    ApplyServerPermissionsChanges(conn, transaction)
                End If
            End If

            ' The commit is reached only after every release and the permission step have
            ' succeeded.
            If Not transaction Is Nothing Then
                transaction.Commit()
            End If
        Catch ex As Exception
            ' Any exception rolls back the whole phase and is rethrown with its stack trace kept,
            ' ending in OnDoWork's error messages.
            If Not transaction Is Nothing Then
                transaction.Rollback()
            End If
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Функция для обновления sql-скриптов
    ''' </summary>
    ''' <param name="conn">Соединение с базой данных.</param>
    ''' <param name="scriptName">Имя файла sql-скрипта.</param>
    Private Sub DBUpdateVersion(ByVal conn As IDbConnection, ByVal scriptName As String, Optional transaction As IDbTransaction = Nothing)
        ' Scripts whose name starts with a number above 2.69 also go through the action-document
        ' and account-category handling below. Example: a name starting with 2.74 qualifies, one
        ' starting with 2.69 does not.
        Const firstver As Double = 2.69
        ' Takes exactly the first four characters with the invariant culture, so a name shorter
        ' than four characters or not starting with a number throws here, before the Try that adds
        ' the line number.
        Dim currentVersion As Double = Double.Parse(scriptName.Substring(0, 4), CultureInfo.InvariantCulture)

        ' PostgreSQL uses a parallel script: x.sql becomes x-pg.sql. A name without .sql gives
        ' IndexOf -1, and Insert then throws.
        If DB.GConnectionType = DB.DBConnectionType.PostGre Then
            scriptName = scriptName.Insert(scriptName.IndexOf(".sql"), "-pg")
        End If

        Dim str As String
        ' Counts physical lines for the error message; it is incremented at the end of the loop,
        ' so while line n is processed num equals n.
        Dim num As Integer = 1
        Dim startingCommand As Boolean = False
        Dim command As String = ""
        ' Scripts are decoded as Windows-1251 text; the resource stream from GetSqlFile is closed
        ' through this reader in the Finally.
        Dim fileStream As New StreamReader(GetSqlFile(scriptName), Encoding.GetEncoding(1251))
        Dim accountCategoryUpdater As AccountCategoryUpdate.AccountCategoryIdUpdate = New AccountCategoryUpdate.AccountCategoryIdUpdate()

        Try
            Do While Not fileStream.EndOfStream
                ' Trimming makes indentation irrelevant and lets the test below see the real last
                ' character of the line.
                str = fileStream.ReadLine.Trim()

                ' Blank lines are skipped between statements; inside a statement they only add a
                ' space.
                If startingCommand OrElse Not str = "" Then

                    ' A line starting with -- is dropped even in the middle of a statement, but a
                    ' comment after code on the same line stays in the text, and that line then no
                    ' longer ends with ';'.
                    If Not str.StartsWith("--") Then

                        If Not startingCommand Then startingCommand = True

                        ' Lines are joined with one space, so a statement spread over three lines
                        ' reaches the provider as a single line.
                        If command.Length > 0 Then command &= " "
                        command &= str

                        If str.EndsWith(";") Then
                            ' The action-document check sees the whole statement, while the
                            ' account-category check sees only its last line, str.
                            If (currentVersion > firstver) Then
                                ' Runs before the statement itself, so clashing ActionDocument
                                ' rows are removed before the script's UPDATE or INSERT executes.
                                UpdateActionDocumentComplex(command, conn, transaction)

                                If accountCategoryUpdater.IsInsertAccountCategoryCommand(str) Then
                                    accountCategoryUpdater.UpdateCategoryIdIfExist(str, conn, transaction)
                                End If
                            End If

                            ' The statement is sent with its trailing ';' still in place.
                            PerformSqlQuery(conn, command, transaction)

                            command = ""
                            startingCommand = False
                        End If
                    End If
                End If

                num += 1
            Loop

            ' A final statement without a closing ';' is still executed, but it skips the
            ' action-document and account-category handling.
            If startingCommand Then
                PerformSqlQuery(conn, command, transaction)
            End If
        Catch ex As Exception
            ' Reports the script name, with -pg when rewritten, and the line being processed; the
            ' inner exception carries the provider's error.
            Throw New Exception($"Ошибка в обновлении {scriptName} в строке {num}", ex)
        Finally
            fileStream.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Обновляет документы мероприятия.
    ''' </summary>
    ''' <param name="sqlCommand"></param>
    ''' <param name="conn"></param>
    ''' <param name="transaction"></param>
    Private Sub UpdateActionDocumentComplex(sqlCommand As String, conn As IDbConnection, Optional transaction As IDbTransaction = Nothing)
        ' Recognises exactly two statement shapes on ActionDocument and leaves all other
        ' statements alone. Matching is case-sensitive and allows one whitespace character between
        ' words, so lower-case keywords or doubled spaces are not recognised.
        Try
            Dim pattern = String.Empty
            If DB.GetConnectionType(conn) = DB.DBConnectionType.PostGre Then
                ' GUID literals are quoted strings in PostgreSQL scripts and braced values in
                ' Access scripts; guidRegex returns them in statement order.
                pattern = "\'[0-9a-fA-F]{8}-([0-9a-fA-F]{4}-){3}[0-9a-fA-F]{12}\'"
            Else
                pattern = "\{[0-9a-fA-F]{8}-([0-9a-fA-F]{4}-){3}[0-9a-fA-F]{12}\}"
            End If

            Dim guidRegex As Regex = New Regex(pattern)

            Dim updateActionDocumentMatch As New Regex("UPDATE\sActionDocument\sSET\sdocument_id\s?=\s?" + pattern + "\sWHERE\sdocument_id\s?=\s?" + pattern + "\;")
            Dim insertActionDocumentMatch As New Regex("INSERT\sINTO\sActionDocument\s?\(procedure_id\,\s?action_id\,\s?document_id\)\sVALUES\s\(" + pattern + "\,\s?" + pattern + "\,\s?" + pattern + "\)\;")

            ' For UPDATE ... SET document_id = new WHERE document_id = old, the first GUID is the
            ' new id; rows already carrying it that are flagged custom are deleted before the
            ' rename runs.
            If updateActionDocumentMatch.IsMatch(sqlCommand) Then
                Dim guids = guidRegex.Matches(sqlCommand)

                Dim actionDocuments = ActionDocumentBO.GetByDocumentId(New Guid(ClearGuid(guids(0).ToString())), transaction)

                If actionDocuments.ActionDocument.Count > 0 Then
                    For Each row In actionDocuments.ActionDocument
                        If row.custom Then
                            ActionDocumentOperations.Delete(conn, transaction, row.document_id, row.procedure_id, row.action_id)
                        End If
                    Next
                End If
            ElseIf insertActionDocumentMatch.IsMatch(sqlCommand) Then
                Dim guids = guidRegex.Matches(sqlCommand)

                ' The three INSERT values are read in column order: procedure, action, document;
                ' an existing row with that triple is deleted, so the INSERT that follows does not
                ' duplicate it.
                Dim procedureId = New Guid(ClearGuid(guids(0).ToString()))
                Dim actionId = New Guid(ClearGuid(guids(1).ToString()))
                Dim documentId = New Guid(ClearGuid(guids(2).ToString()))

                If ActionDocumentOperations.GetByDocumentAndActionAndProcedure(conn, transaction, procedureId, actionId, documentId).ActionDocument.Count > 0 Then
                    ActionDocumentOperations.Delete(conn, transaction, documentId, procedureId, actionId)
                End If
            End If
        Catch ex As Exception
            Throw New Exception("Ошибка при обновлении мероприятий", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Очищает guid от знаков до и после.
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns></returns>
    Private Function ClearGuid(ByVal value As String) As String
        ' Trim strips any run of braces and apostrophes from both ends, so both the braced and the
        ' quoted literal forms become a bare GUID that the Guid constructor accepts.
        Return value.Trim("{"c, "}"c, "'"c)
    End Function

    ''' <summary>
    ''' Matches 2.73.1 only: tries to add Contact.shortname and carries on if that fails, such as
    ''' when the column already exists, then runs the JSON update.
    ''' </summary>
    Private Sub UpdateContact2731(ByVal dbVersion As Version, ByVal conn As IDbConnection)
        If dbVersion.Major = 2 AndAlso dbVersion.Minor = 73 AndAlso dbVersion.Build = 1 Then

            'вставка колонки shortname, добавлена, чтобы не было ошибок
            Try
                Dim type2 As String

                ' Access gets Text(255) and other types varchar(255).
                type2 = CStr(IIf(DB.GConnectionType = DB.DBConnectionType.MSAccess, "Text", "varchar"))

                Dim checkfield As IDbCommand = conn.CreateCommand
                checkfield.CommandText = $"ALTER TABLE Contact ADD COLUMN shortname {type2}(255)"
                checkfield.ExecuteNonQuery()

            Catch ex As Exception
                Log.InfoFormat("Попытка добавить колонку shortname не удалась: {0}", ex)
            End Try

            ' Cleared even when the ALTER failed, so UpdateContact395 later in the same run skips
            ' its own attempt.
            m_advancedVUAlert = False
            Dim updCur As New JsonUpdate.JsonUpdate272To273
            updCur.Update(conn)
        End If
    End Sub

    ''' <summary>
    ''' Called for the two-part 3.110 release. The five ALTER statements run in order; if one fails,
    ''' the columns before it stay added, the rest are skipped, the error is only logged and
    ''' m_advancedVU stays True, so a repeated call starts again from the first statement.
    ''' </summary>
    Private Sub AddMailOutPostColumns(ByVal dbVersion As Version, ByVal conn As IDbConnection)
        If m_advancedVU Then
            Try
                Dim textType As String = String.Empty
                Dim intType As String = String.Empty
                Dim moneyType As String = String.Empty
                ' Column types differ per engine: Access gets Text, Integer and Currency, other
                ' types varchar, int and numeric(19,4).
                If DB.GConnectionType = DB.DBConnectionType.MSAccess Then
                    textType = "Text"
                    intType = "Integer"
                    moneyType = "Currency"
                Else
                    textType = "varchar"
                    intType = "int"
                    moneyType = "numeric (19,4)"
                End If

                Dim postIdCommand As IDbCommand = conn.CreateCommand
                postIdCommand.CommandText = String.Format("ALTER TABLE MailOut ADD COLUMN russian_post_id {0}(20);", textType)
                Dim shipmentAmountCommand As IDbCommand = conn.CreateCommand
                shipmentAmountCommand.CommandText = String.Format("ALTER TABLE MailOut ADD COLUMN russian_post_shipment_amount {0};", moneyType)
                Dim weightCommand As IDbCommand = conn.CreateCommand
                weightCommand.CommandText = String.Format("ALTER TABLE MailOut ADD COLUMN weight {0};", intType)
                Dim declaredAmountCommand As IDbCommand = conn.CreateCommand
                declaredAmountCommand.CommandText = String.Format("ALTER TABLE MailOut ADD COLUMN declared_amount {0};", moneyType)
                Dim typeEnvelopeCommand As IDbCommand = conn.CreateCommand
                typeEnvelopeCommand.CommandText = String.Format("ALTER TABLE MailOut ADD COLUMN type_envelope {0}(5);", textType)

                postIdCommand.ExecuteNonQuery()
                shipmentAmountCommand.ExecuteNonQuery()
                weightCommand.ExecuteNonQuery()
                declaredAmountCommand.ExecuteNonQuery()
                typeEnvelopeCommand.ExecuteNonQuery()

                ' Cleared only after all five statements succeeded.
                m_advancedVU = False
            Catch ex As Exception
                Log.InfoFormat("Попытка добавить колонки для почты россии в исходящие не удалась: {0}", ex)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as AddMailOutPostColumns for four MailRegistry columns, guarded by
    ''' m_addModuleVU and called from the same two-part 3.110 branch.
    ''' </summary>
    Private Sub AddMailRegistryPostColumns(ByVal dbVersion As Version, ByVal conn As IDbConnection)
        If m_addModuleVU Then
            Try
                Dim textType As String = String.Empty
                Dim moneyType As String = String.Empty
                If DB.GConnectionType = DB.DBConnectionType.MSAccess Then
                    textType = "Text"
                    moneyType = "Currency"
                Else
                    textType = "varchar"
                    moneyType = "numeric (19,4)"
                End If

                Dim postIdCommand As IDbCommand = conn.CreateCommand
                postIdCommand.CommandText = String.Format("ALTER TABLE MailRegistry ADD COLUMN russian_post_id {0}(20);", textType)
                Dim batchAmountCommand As IDbCommand = conn.CreateCommand
                batchAmountCommand.CommandText = String.Format("ALTER TABLE MailRegistry ADD COLUMN russian_post_batch_amount {0};", moneyType)
                Dim batchNameCommand As IDbCommand = conn.CreateCommand
                batchNameCommand.CommandText = String.Format("ALTER TABLE MailRegistry ADD COLUMN russian_post_batch_name {0}(100);", textType)
                Dim typeNotificationCommand As IDbCommand = conn.CreateCommand
                typeNotificationCommand.CommandText = String.Format("ALTER TABLE MailRegistry ADD COLUMN type_notification {0}(20);", textType)

                postIdCommand.ExecuteNonQuery()
                batchAmountCommand.ExecuteNonQuery()
                batchNameCommand.ExecuteNonQuery()
                typeNotificationCommand.ExecuteNonQuery()

                m_addModuleVU = False
            Catch ex As Exception
                Log.InfoFormat("Попытка добавить колонки для почты россии в реестр не удалась: {0}", ex)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Обвновляем таблицу банковских счетов.
    ''' </summary>
    Private Sub UpdateBankAccounts(ByVal dbVersion As Version, ByVal conn As IDbConnection)
        ' Matches 2.74.2 only; DoUpdate calls this before the release script rather than after it.
        If dbVersion.Major = 2 AndAlso dbVersion.Minor = 74 AndAlso dbVersion.Build = 2 Then
            Dim updCur As New Update2741To2742
            updCur.Update(conn)
        End If
    End Sub

    Private Sub UpdateJson2762(ByVal dbVersion As Version, ByVal conn As IDbConnection)
        If dbVersion.Major = 2 AndAlso dbVersion.Minor = 76 AndAlso dbVersion.Build = 2 Then
            Dim updCur As New JsonUpdate.JsonUpdate2761To2762
            updCur.Update(conn)
        End If
    End Sub

    Private Sub UpdateJson3970(ByVal dbVersion As Version, ByVal conn As IDbConnection)
        ' 3.97.0 only; the two-part 3.97 has Build -1 and does not match.
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 97 AndAlso dbVersion.Build = 0 Then
            Dim updCur As New JsonUpdate.JsonUpdate3963To3970()
            updCur.Update(conn)
        End If
    End Sub

    Private Sub UpdateJson3980(ByVal dbVersion As Version, ByVal conn As IDbConnection)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 98 AndAlso dbVersion.Build = 0 Then
            Dim updCur As New JsonUpdate.JsonUpdate3972To3980()
            updCur.Update(conn)
        End If
    End Sub

    Private Sub UpdateJson3981(ByVal dbVersion As Version, ByVal conn As IDbConnection)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 98 AndAlso dbVersion.Build = 1 Then
            Dim updCur As New JsonUpdate.JsonUpdate3980To3981()
            updCur.Update(conn)
        End If
    End Sub

    Private Sub UpdateTo3941(ByVal dbVersion As Version, ByVal conn As IDbConnection)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 94 AndAlso dbVersion.Build = 1 Then
            Dim updc As New Update394To3941
            updc.Update(conn)
        End If
    End Sub

    Private Sub UpdateAccount31201(ByVal dbVersion As Version, conn As IDbConnection, transaction As IDbTransaction)
        ' Build < 0 selects the two-part 3.130; 3.130.1 or 3.130.2 do not match.
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 130 AndAlso dbVersion.Build < 0 Then
            Dim updCur As New AccountUpdate.Update31201To3130
            updCur.Update(conn, transaction)
        End If
    End Sub

    Private Sub UpdateTo2763(ByVal dbVersion As Version, ByVal conn As IDbConnection)
        If dbVersion.Major = 2 AndAlso dbVersion.Minor = 76 AndAlso dbVersion.Build = 3 Then
            Dim updCur As New Update2762To2763()
            updCur.Update(conn)
        End If
    End Sub

    Private Sub UpdateTo3963(ByVal dbVersion As Version, ByVal conn As IDbConnection)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 96 AndAlso dbVersion.Build = 3 Then
            Dim updCur As New Update3962To3963()
            updCur.Update(conn)
        End If
    End Sub

    Private Sub UpdateActionDocument3970(ByVal dbVersion As Version, ByVal conn As IDbConnection)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 97 AndAlso dbVersion.Build = 0 Then
            Dim updCur As New UpdateActionDocument3963To3970()
            updCur.Update(conn)
        End If
    End Sub

    Private Sub UpdateTo3993(ByVal dbVersion As Version, ByVal conn As IDbConnection)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 99 AndAlso dbVersion.Build = 3 Then
            Dim updCur As New Update3992To3993()
            updCur.Update(conn)
        End If
    End Sub

    Private Sub UpdateAccountArhive(ByVal dbVersion As Version, conn As IDbConnection, transaction As IDbTransaction)
        'Удаляем Банковские счета у должников в архиве
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 130 AndAlso dbVersion.Build < 0 Then
            Dim updCur As New DeptorAccountUpdate.DeptorAccountUpdate
            updCur.Update(conn, transaction)
        End If
    End Sub

    Private Sub UpdateAccount31302Options(ByVal dbVersion As Version, conn As IDbConnection, transaction As IDbTransaction)
        'удаляем из дебиторской задолженности счета по неактивным задолженностям 
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 130 AndAlso dbVersion.Build = 2 Then
            Dim updCur As New DeptorAccountUpdate.DeptorAccountUpdate31301To31302
            updCur.Update(conn, transaction)
        End If
    End Sub

    Private Sub UpdateUserDataExchangeOptions31900To320U(ByVal dbVersion As Version, conn As IDbConnection, transaction As IDbTransaction)
        'обновление таблицы UserDataExchangeOptions
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 130 AndAlso dbVersion.Build < 0 Then
            Dim upds As New UserDataExchangeOptionsUpdate.UserDataExchangeOptionsUpdate
            upds.Update(conn, transaction)
        End If
    End Sub

    Private Sub UpdateDocument3130(ByVal dbVersion As Version, conn As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 130 AndAlso dbVersion.Build < 0 Then
            Dim updCur As New UpdateDocument31201To3130
            updCur.Update(conn, transaction)
        End If
    End Sub

    Private Sub UpdateItemGroup32102To32103U(dbVersion As Version, conn As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 210 AndAlso dbVersion.Build < 0 Then
            Dim updCur As New ItemGroupUpdate.UpdateItemGroup3200To3210()
            updCur.Update(conn, transaction)
        End If
    End Sub

    Private Sub UpdateAppointmentTo3992to3993(ByVal dbVersion As Version, ByVal conn As IDbConnection)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 99 AndAlso dbVersion.Build = 3 Then
            Dim upda As New AppointmentUpdate.UpdateAppointments3992to3993
            upda.Update(conn)
        End If
    End Sub

    Private Sub UpdateJson3941(ByVal dbVersion As Version, ByVal conn As IDbConnection)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 94 AndAlso dbVersion.Build = 1 Then
            Dim updmes As New JsonUpdate.JsonUpdate394To3941
            updmes.Update(conn)
        End If
    End Sub

    Private Sub UpdateJson395(ByVal dbVersion As Version, ByVal conn As IDbConnection)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 95 AndAlso dbVersion.Build = 0 Then
            Dim updms As New JsonUpdate.JsonUpdate3941To395
            updms.Update(conn)
        End If
    End Sub

    Private Sub UpdateManagerProcedure3980(ByVal dbVersion As Version, ByVal conn As IDbConnection)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 98 AndAlso dbVersion.Build = 0 Then
            Dim jsup As New ManagerProcedureUpdate.ManagerProcedureUpdate
            jsup.Update(conn)
        End If
    End Sub

    Private Sub UpdateDebtorInn3990(ByVal dbVersion As Version, ByVal conn As IDbConnection)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 99 AndAlso dbVersion.Build = 0 Then
            Dim up As New DebtorUpdate.DebtorUpdate
            ' A failure is only logged, so the debtor INN change is not required for the 3.99.0
            ' release to finish.
            Try
                up.MakeDebtorINNOptionalColumn(dbVersion, conn)
            Catch ex As Exception
                Log.InfoFormat("Попытка сделать поле ИНН у должника не удалось: {0}", ex)
            End Try
        End If
    End Sub

    Private Sub UpdateDebtor31802To31803U(ByVal dbVersion As Version, ByVal conn As IDbConnection, transaction As IDbTransaction)
        ' Build = -1 is the same test as Build < 0 elsewhere: it matches the two-part 3.180.
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 180 AndAlso dbVersion.Build = -1 Then
            Dim up As New DebtorUpdate.DebtorInfoUpdate
            up.Update(conn, transaction)
        End If
    End Sub

    Private Sub UpdateContact39910(ByVal dbVersion As Version, ByVal conn As IDbConnection)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 99 AndAlso dbVersion.Build = 1 Then
            Dim up As New ContactUpdate.ContactUpdate
            up.Update(conn)
        End If
    End Sub

    Private Sub UpdateMail39910(ByVal dbVersion As Version, ByVal conn As IDbConnection)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 99 AndAlso dbVersion.Build = 1 Then
            Dim upds As New MailUpdate.MailUpdateReportString
            upds.Update(conn, dbVersion.ToString)
        End If
    End Sub

    Private Sub UpdateContact395(ByVal dbVersion As Version, ByVal conn As IDbConnection)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 95 AndAlso dbVersion.Build = 0 Then
            ' Skipped when UpdateContact2731 already tried the column in this run; the flag is
            ' cleared after the first attempt either way.
            If m_advancedVUAlert Then
                Try
                    Dim type2 As String

                    type2 = CStr(IIf(DB.GConnectionType = DB.DBConnectionType.MSAccess, "Text", "varchar"))

                    Dim checkfield As IDbCommand = conn.CreateCommand
                    checkfield.CommandText = $"ALTER TABLE [Contact] ADD COLUMN shortname {type2}(255)"
                    checkfield.ExecuteNonQuery()

                Catch ex As Exception
                    Log.InfoFormat("Попытка добавить колонку shortname не удалась: {0}", ex)
                End Try

                m_advancedVUAlert = False
            End If

            ' The 3.95.0 data update runs whether or not the column step ran.
            Dim upd As New Update395To3950
            upd.Update(conn)
        End If
    End Sub

    ''' <summary>
    ''' Has no version test of its own; DoUpdate calls it only in the two-part 3.96 branch. The
    ''' three mail updates run in this fixed order.
    ''' </summary>
    Private Sub UpdateMailReply(ByVal dbVersion As Version, ByVal conn As IDbConnection)
        Dim mailReplyUpdate As New MailUpdate.MailReplyUpdate
        mailReplyUpdate.Update(conn)

        Dim mailRegistryUpdate As New MailUpdate.MailRegistryUpdate
        mailRegistryUpdate.Update(conn)

        Dim updateReports As New MailUpdate.MailUpdateReportString
        updateReports.Update(conn, dbVersion.ToString)
    End Sub

    ''' <summary>
    ''' Called only from the two-part 3.96 branch in DoUpdate.
    ''' </summary>
    Private Sub UpdateAppointments3960(ByVal conn As IDbConnection)
        Dim updateNotifications As New AppointmentUpdate.UpdateAppointments
        updateNotifications.Update(conn)
    End Sub

    ''' <summary>
    ''' Called only for 3.97.0; works from the manager id in shared state and gets no connection.
    ''' </summary>
    Private Sub UpdateFa()
        Dim fasU As New FaUpdate.FaUpdater(GartaroState.Manager_ID)
        fasU.Update()
    End Sub

    Private Sub UpdateManagerPasswords3100(ByVal dbVersion As Version, ByVal conn As IDbConnection)
        ' Two-part 3.100 only; 3.100.2 goes to UpdateCourtDocuments31002 instead.
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 100 AndAlso dbVersion.Build < 0 Then
            Dim up As New ManagerUpdate.ManagerPasswordsUpdate
            up.Update(conn)
        End If
    End Sub

    Private Sub UpdateCourtDocuments31002(ByVal dbVersion As Version, ByVal conn As IDbConnection)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 100 AndAlso dbVersion.Build = 2 Then
            Dim upd As New CourtDocumentsUpdate.CourtDocumentsUpdate
            upd.Update(conn)
        End If
    End Sub

    Private Sub UpdateDocument32301to32302U(ByVal dbVersion As Version, conn As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 230 AndAlso dbVersion.Build < 0 Then
            Dim upd As New CourtDocumentsUpdate.CourtDocumentsUpdateTo3230
            upd.Update(conn, transaction)
        End If
    End Sub

    Private Sub UpdateMortgagee(dbVersion As Version, conn As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 230 AndAlso dbVersion.Build = 1 Then
            Dim itemUpdate As New ItemList.PersonalPropertyUpdateMortgageeTo32301(conn, transaction)
            itemUpdate.Update()
        End If
    End Sub

    Private Sub UpdateItemList32702(ByVal dbVersion As Version, conn As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 280 AndAlso dbVersion.Build < 0 Then
            Dim upd As New ItemList.PersonalPropertyUpdateSale2702To3280(conn, transaction)
            upd.Update()
        End If
    End Sub

    Private Sub UpdateCourt32801To32809(ByVal dbVersion As Version, conn As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 290 AndAlso dbVersion.Build < 0 Then

            Dim upd As New CourtDocumentsUpdate.CourtDocumentsUpdateTo32900
            upd.UpdateTo32900(conn, transaction)
        End If
    End Sub

    Private Sub UpdateManagerProcedure32801To32809(dbVersion As Version, conn As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 290 AndAlso dbVersion.Build < 0 Then
            Dim upd As New ManagerProcedureUpdate.ManagerProcedureTo32900(conn, transaction)
            upd.Update()
        End If
    End Sub

    Private Sub UpdateBuildingSum3110(ByVal dbVersion As Version)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 110 Then
            ' Build -1 or 2: both 3.110 and 3.110.2 match, so a chain containing both releases
            ' calls BuildingSumUpdate twice.
            If (dbVersion.Build < 0 OrElse dbVersion.Build = 2) Then

                Dim upd As New BuildingSumUpdate
                upd.Update(dbVersion)
            End If
        End If

    End Sub

    Private Sub UpdateContact3110(ByVal dbVersion As Version, ByVal conn As IDbConnection)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 110 AndAlso dbVersion.Build < 0 Then
            Dim updMet As New ContactUpdate.Update31002To3110
            ' Requires an OleDb connection, as the Access path provides; another connection type
            ' would make the cast throw InvalidCastException.
            updMet.Update(CType(conn, System.Data.OleDb.OleDbConnection))
        End If
    End Sub

    Private Sub UpdateContact31102To31103U(ByVal dbVersion As Version, conn As IDbConnection)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 110 AndAlso dbVersion.Build = 2 Then
            Dim updMet As New Update31101To31102
            updMet.Update(conn)
        End If
    End Sub

    Private Sub UpdateTo31302(ByVal dbVersion As Version, conn As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 130 AndAlso dbVersion.Build = 2 Then
            Dim updCur As New Update31301To31302
            updCur.Update(conn, transaction)
        End If
    End Sub

    Private Sub UpdateMailRegistry32100(ByVal dbVersion As Version, conn As IDbConnection, transaction As IDbTransaction)
        ' Two-part 3.140 only; UpdateAppointmentTo32000U below also matches 3.140.1.
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 140 AndAlso dbVersion.Build < 0 Then
            Dim updCur As New Update31303To3140
            updCur.Update(conn, transaction)
        End If
    End Sub

    Private Sub UpdateAppointmentTo32000U(ByVal dbVersion As Version, conn As IDbConnection, transaction As IDbTransaction)
        ' Matches the two-part 3.140 and 3.140.1, so a chain containing both runs this update
        ' twice within the one transaction.
        If (dbVersion.Major = 3 AndAlso dbVersion.Minor = 140 AndAlso dbVersion.Build < 0) OrElse (dbVersion.Major = 3 AndAlso dbVersion.Minor = 140 AndAlso dbVersion.Build = 1) Then
            Dim updCur As New AppointmentUpdate.UpdateAppointments31303to3140
            updCur.Update(conn, transaction)
        End If
    End Sub

    Private Sub UpdateMailRegistryContact32100(ByVal dbVersion As Version, conn As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 140 AndAlso dbVersion.Build < 0 Then
            Dim updCur As New ContactUpdate.CourtUpdate31303To3140
            updCur.Update(conn, transaction)
        End If
    End Sub

    Private Sub UpdateDebtorDebtTo32000U(ByVal dbVersion As Version, conn As IDbConnection, transaction As IDbTransaction)
        ' Two-part 3.150 here and 3.150.1 in the next helper, so a chain through both runs the two
        ' analyses in release order.
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 150 AndAlso dbVersion.Build < 0 Then
            Dim updCur As New DebtorDebtUpdate.DebtorDebtUpdateAnalyse3140to3150
            updCur.Update(conn, transaction)
        End If
    End Sub

    Private Sub UpdateDebtorDebtAnalyse31501(ByVal dbVersion As Version, conn As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 150 AndAlso dbVersion.Build = 1 Then
            Dim updCur As New DebtorDebtUpdate.DebtorDebtUpdateAnalyse3150to31501
            updCur.Update(conn, transaction)
        End If
    End Sub

    Private Sub UpdateAccount31801To3180U(ByVal dbVersion As Version, conn As IDbConnection, transaction As IDbTransaction)
        'обновление Базового счета для отделения
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 180 AndAlso dbVersion.Build < 0 Then
            Dim updCur As New AccountUpdate.Update31701To3180
            updCur.Update(conn, transaction)
        End If
    End Sub

    Private Sub UpdateUserDataExchangeOptions31900To320(ByVal dbVersion As Version, conn As IDbConnection, transaction As IDbTransaction)
        'обновление UserDataExchangeOptions
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 190 AndAlso dbVersion.Build < 0 Then
            Dim updCur As New UserDataExchangeOptionsUpdate.Update31801To31900
            updCur.Update(conn, transaction)
        End If
    End Sub

    Private Sub UpdateJson31803to32000U(ByVal dbVersion As Version, conn As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 190 AndAlso dbVersion.Build < 0 Then
            Dim updCur As New JsonUpdate.JsonUpdate31803To3190
            ' Two-part 3.190 only, like UpdateUserDataExchangeOptions31900To320, which DoUpdatePG
            ' calls just before it.
            updCur.Update(conn, transaction)
        End If
    End Sub

    Private Sub UpdateAccountTransation3190Balance3200(ByVal dbVersion As Version, conn As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 200 AndAlso dbVersion.Build < 0 Then
            Dim updD As New AccountTransaction.AccountTransactionUpdate3190to3200
            updD.Update(conn, transaction)
        End If
    End Sub

    Private Sub UpdateItemList32000(ByVal dbVersion As Version, conn As IDbConnection, transaction As IDbTransaction)
        'update из 3190 в 3200
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 200 AndAlso dbVersion.Build < 0 Then
            Dim upd As New ItemList.ItemListUpdate3190to3200
            upd.Update(conn, transaction)
        End If
    End Sub

    Private Sub UpdateDebtorDebt32000(ByVal dbVersion As Version, conn As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 200 AndAlso dbVersion.Build < 0 Then
            Dim updS As New DebtorDebt.DebtorDebtUpdate3190to3200
            updS.Update(conn, transaction)
        End If
    End Sub

    Private Sub UpdatePersonalItemInItemList32000(ByVal dbVersion As Version, conn As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 210 AndAlso dbVersion.Build < 0 Then
            Dim updS As New ItemList.PersonalItemToItemList3200To3210
            updS.Update(conn, transaction)
        End If
    End Sub

    'обновление запросов 3140
    Private Sub UpdateJson31303To31400(ByVal dbVersion As Version, conn As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 140 AndAlso dbVersion.Build < 0 Then
            Dim updS As New JsonUpdate.JsonUpdate31303To3140
            updS.Update(conn, transaction)
        End If
    End Sub

    Private Sub UpdateMailRegistry31901To32000(ByVal dbVersion As Version, conn As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 200 AndAlso dbVersion.Build < 0 Then
            Dim updS As New MailUpdate.MailRegistryUpdate31901__3200
            updS.Update(conn, transaction)
        End If
    End Sub

    Private Sub UpdateAccountTransaction32100(ByVal dbVersion As Version, conn As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 210 AndAlso dbVersion.Build < 0 Then
            Dim updAcc As New AccountTransaction.AccountTransactionUpdate3200to3210()
            updAcc.Update(conn, transaction)
        End If
    End Sub

    Private Sub UpdateAccountTo32100U(ByVal dbVersion As Version, conn As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 210 AndAlso dbVersion.Build < 0 Then
            Dim updAcc As New AccountUpdate.AccountUpdate32001to32100()
            updAcc.Update(conn, transaction)
        End If
    End Sub

    Private Sub UpdateAccountTo32100DebtorAccountU(ByVal dbVersion As Version, conn As IDbConnection, transaction As IDbTransaction)
        ' Unlike the neighbouring 3.210 helpers, this one needs Build = 0: 3.210.0 matches and the
        ' two-part 3.210 does not.
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 210 AndAlso dbVersion.Build = 0 Then

            Dim updAcc As New DeptorAccountUpdate.DebtorAccountUpdate3210to32100
            Dim resultUpdate As String = String.Empty

            ' A non-empty result lists procedures with money movements on accounts without a bank;
            ' it is shown as progress text, not raised, so the update continues.
            resultUpdate = updAcc.Update(conn, transaction)

            If resultUpdate <> String.Empty Then
                ReportProgress(m_actions, vbCrLf & "Внимание!" & vbCrLf & vbCrLf & "Были обнаружены движения денежных средств по счетам, где не указан банк. Пожалуйста, проверьте параметры счетов должников по следующим процедурам: " + vbCrLf + vbCrLf + resultUpdate)
            End If
        End If
    End Sub

    Private Sub UpdateMail32103To32200U(ByVal dbVersion As Version, conn As IDbConnection, transaction As IDbTransaction)
        ' One of six helpers keyed to the two-part 3.220 release; they run in the order DoUpdatePG
        ' lists them.
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 220 AndAlso dbVersion.Build < 0 Then
            Dim updMail As New MailUpdate.MailUpdate32103to3220()
            updMail.Update(conn, transaction)
        End If
    End Sub

    Private Sub UpdatePersonalItemRemoveUndefineddTo32200U(ByVal dbVersion As Version, conn As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 220 AndAlso dbVersion.Build < 0 Then
            Dim updPersonalItem As New ItemList.PersonalItemRemoveUndefined32103To32200
            updPersonalItem.Update(conn, transaction)
        End If
    End Sub

    Private Sub UpdatePersonalPropertyAndRealty32200U(ByVal dbVersion As Version, conn As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 220 AndAlso dbVersion.Build < 0 Then
            Dim updMortgagee As New ItemList.PersonalPropertyUpdateMortgagee32103To32200
            updMortgagee.Update(conn, transaction)
        End If
    End Sub

    Private Sub UpdateWorkerTo32200U(ByVal dbVersion As Version, conn As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 220 AndAlso dbVersion.Build < 0 Then
            Dim updWorker As New ContactUpdate.WorkerUpdate32104To3220
            updWorker.Update(conn, transaction)
        End If
    End Sub

    Private Sub UpdateMeetingTo32200U(ByVal dbVersion As Version, conn As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 220 AndAlso dbVersion.Build < 0 Then
            Dim updMeetring As New MettingUpdate.MettingUpdate32104to3220
            updMeetring.Update(conn, transaction)
        End If
    End Sub

    Private Sub UpdateDebtorDebtTo32202U(ByVal dbVersion As Version, conn As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 220 AndAlso dbVersion.Build < 0 Then
            Dim debtorDebt As New DebtorDebt.DebtorDebtUpdate32104to3220
            debtorDebt.Update(conn, transaction)
        End If
    End Sub

    Private Sub UpdateDebtorDebtTo32502U(ByVal dbVersion As Version, conn As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 250 AndAlso dbVersion.Build < 0 Then
            Dim debtorDebt As New DebtorDebt.DeptorsDebt3240To3250
            debtorDebt.Update(conn, transaction)
        End If
    End Sub

    Private Sub UpdateManagerDeptorTo32500U(ByVal dbVersion As Version, conn As IDbConnection, transaction As IDbTransaction)
        ' Skipped for enterprise installations whatever the version.
        If Not Common.g_IsEnterprise AndAlso dbVersion.Major = 3 AndAlso dbVersion.Minor = 250 AndAlso dbVersion.Build < 0 Then
            Dim updManagerDeptor As New ManagerDeptorUpdate.ManagerDeptorUpdate3240__3250()
            updManagerDeptor.Update(conn, transaction)
        End If
    End Sub

    Private Sub UpdateAppointmentTo32300U(ByVal dbVersion As Version, conn As IDbConnection, transaction As IDbTransaction, ByVal releaseDate As DateTime, ByVal isEnterprise As Boolean)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 230 AndAlso dbVersion.Build < 0 Then
            ' The release date passed in comes from the release entry itself, not from the clock.
            Dim appointment As New AppointmentUpdate.UpdateAppointmentsAssigneeAndHistories32300(releaseDate, isEnterprise)
            appointment.Update(conn, transaction)
        End If
    End Sub

    Private Sub UpdateAppointmentTo32300EnterpriseU(ByVal dbVersion As Version, conn As IDbConnection, transaction As IDbTransaction, ByVal isEnterprise As Boolean)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 230 AndAlso dbVersion.Build = 1 Then
            Dim appointment As New AppointmentUpdate.UpdateAppointments32300to32301(isEnterprise)
            appointment.Update(conn, transaction)
        End If
    End Sub

    Private Sub UpdatePersonalPropertyAndRealty32901U(ByVal dbVersion As Version, conn As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 230 AndAlso dbVersion.Build < 0 Then

            ' The returned text names the debtors whose location field was filled; an empty or
            ' Nothing result shows no message.
            Dim message As String = New ItemList.ItemListTo32300(conn, transaction).Update()

            If Not String.IsNullOrEmpty(message) Then
                ' The notice starts with a blank line, ends with a full stop and a reference line,
                ' and goes out as one progress message.
                Dim builder As New StringBuilder()
                builder.AppendLine()
                builder.AppendLine("В объектах конкурсной массы было заполнено поле ""Местоположение объекта"" по следующим должникам:")
                builder.Append(message)
                builder.AppendLine(".")
                builder.AppendLine("Подробнее смотрите по адресу: https://help.example/gartaro.php?id=10")

                ReportProgress(m_actions, builder.ToString())
            End If
        End If
    End Sub

    Private Sub UpdateDebtorDebtTo32600U(ByVal dbVersion As Version, conn As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 230 AndAlso dbVersion.Build < 0 Then
            Dim updateDebt As New DebtorDebt.DeptorsDebtTo32300(conn, transaction)
            updateDebt.Update()
        End If
    End Sub

    Private Sub UpdateUserDataExchangeOptionTo32500U(ByVal dbVersion As Version, conn As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 230 AndAlso dbVersion.Build < 0 Then
            Dim updateDataEx As New UserDataExchangeOptionsUpdate.DataExchangeTo32300(conn, transaction)
            updateDataEx.Update()
        End If
    End Sub

    Private Sub UpdateCreditorClaimTo3240U(ByVal dbVersion As Version, conn As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 240 AndAlso dbVersion.Build < 0 Then
            Dim upd As New CreditorClaimUpdate.CreditorClaimUpdate32301to3240
            upd.Update(conn, transaction)
        End If
    End Sub

    Private Sub UpdateDataExchangeTo3255U(ByVal dbVersion As Version, conn As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 250 AndAlso dbVersion.Build < 0 Then
            Dim updateDataEx As New UserDataExchangeOptionsUpdate.DataExchangeTo32500(conn, transaction)
            updateDataEx.Update()
        End If
    End Sub

    Private Sub UpdateManagerProcedureTo3260U(ByVal dbVersion As Version, conn As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 260 AndAlso dbVersion.Build < 0 Then
            Dim upd As New ManagerProcedureUpdate.ManagerProcedureTo32600
            upd.Update(conn, transaction)
        End If
    End Sub

    Private Sub UpdateDebtorDebtTo3260U(ByVal dbVersion As Version, conn As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 260 AndAlso dbVersion.Build < 0 Then
            Dim updD As New DebtorDebt.DebtorDebtTo3260()
            updD.Update(conn, transaction)
        End If
    End Sub

    Private Sub UpdateItemListTo3260U(ByVal dbVersion As Version, conn As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 260 AndAlso dbVersion.Build < 0 Then
            Dim upd As New ItemList.ItemListTo3260
            upd.Update(conn, transaction)
        End If
    End Sub

    Private Sub UpdateMailTo3260U(ByVal dbVersion As Version, conn As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 260 AndAlso dbVersion.Build < 0 Then
            Dim updM As New MailUpdate.MailTo3260()
            updM.Update(conn, transaction)
        End If
    End Sub

    Private Sub UpdateContactRegions32601To32602U(ByVal dbVersion As Version, conn As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 260 AndAlso dbVersion.Build < 0 Then
            Dim update As New ContactUpdate.ContactRegionsUpdateTo32600
            update.Update(conn, transaction)
        End If
    End Sub

    Private Sub UpdateDebtorsDebtExactWarningTo32601U(ByVal dbVersion As Version, conn As IDbConnection, transaction As IDbTransaction)
        ' 3.260.1 only, unlike the neighbouring two-part 3.260 helpers.
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 260 AndAlso dbVersion.Build = 1 Then
            Dim updD As New DebtorDebt.DebtorsDebtExactWarningTo32601()
            Dim hasInvalidProcedures As IEnumerable(Of String) = updD.GetWarningManagerProcedureNames(conn, transaction)
            If hasInvalidProcedures.Any Then
                ' Blank messages before and after set the warning apart in the progress log.
                ReportProgress(m_actions, String.Empty)
                ReportProgress(m_actions, "ВНИМАНИЕ: Проверьте суммы взыскания дебиторской задолженности в разделе ""Конкурсная масса"" по следующим процедурам:")
                ' With names A and B the third message reads " - A," then a new line and " - B".
                Dim sep = $",{vbCrLf} - "
                ReportProgress(m_actions, " - " & String.Join(sep, hasInvalidProcedures))
                ReportProgress(m_actions, String.Empty)
            End If
        End If
    End Sub

    Private Sub UpdateDebtorSpouseTo32700U(ByVal dbVersion As Version, conn As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 270 AndAlso dbVersion.Build < 0 Then
            Dim debtor As New DebtorUpdate.DebtorSpouseJsonTo32700()
            debtor.Update(conn, transaction)
        End If
    End Sub

    Private Sub UpdateManagerReportTo32900U(ByVal dbVersion As Version, conn As IDbConnection, transaction As IDbTransaction)
        If dbVersion.Major = 3 AndAlso dbVersion.Minor = 280 AndAlso dbVersion.Build < 0 Then
            ' Writes application settings rather than database rows: the 24 section flags of the
            ' manager report are set to the current AdvancedVU value, all True or all False.
            With Settings.Instance
                If (.AdvancedVU) Then
                    .ManReportNShowExpenseSection = True
                    .ManReportNShowCurrentClaimsSection = True
                    .ManReportNShowActionReportSection = True
                    .ManReportNShowCompleteMeetingsSection = True
                    .ManReportNShowOtherDataSection = True
                    .ManReportNShowSubsidiarySection = True
                    .ManReportKPShowCurrentClaimsSection = True
                    .ManReportKPShowActionReportSection = True
                    .ManReportKPShowCompleteMeetingsSection = True
                    .ManReportKPShowOtherDataSection = True
                    .ManReportRDShowCurrentClaimsSection = True
                    .ManReportRDShowExpenseSection = True
                    .ManReportRDShowActionReportSection = True
                    .ManReportRDShowCompleteMeetingsSection = True
                    .ManReportRDShowOtherDataSection = True
                    .ManReportRIShowCurrentClaimsSection = True
                    .ManReportRIShowActionReportSection = True
                    .ManReportRIShowCompleteMeetingsSection = True
                    .ManReportRIShowOtherDataSection = True
                    .ManReportRIShowLivingWageSection = True
                    .ManReportODShowCurrentClaimsSection = True
                    .ManReportODShowActionReportSection = True
                    .ManReportODShowCompleteMeetingsSection = True
                    .ManReportODShowOtherDataSection = True
                Else
                    .ManReportNShowExpenseSection = False
                    .ManReportNShowCurrentClaimsSection = False
                    .ManReportNShowActionReportSection = False
                    .ManReportNShowCompleteMeetingsSection = False
                    .ManReportNShowOtherDataSection = False
                    .ManReportNShowSubsidiarySection = False
                    .ManReportKPShowCurrentClaimsSection = False
                    .ManReportKPShowActionReportSection = False
                    .ManReportKPShowCompleteMeetingsSection = False
                    .ManReportKPShowOtherDataSection = False
                    .ManReportRDShowCurrentClaimsSection = False
                    .ManReportRDShowExpenseSection = False
                    .ManReportRDShowActionReportSection = False
                    .ManReportRDShowCompleteMeetingsSection = False
                    .ManReportRDShowOtherDataSection = False
                    .ManReportRIShowCurrentClaimsSection = False
                    .ManReportRIShowActionReportSection = False
                    .ManReportRIShowCompleteMeetingsSection = False
                    .ManReportRIShowOtherDataSection = False
                    .ManReportRIShowLivingWageSection = False
                    .ManReportODShowCurrentClaimsSection = False
                    .ManReportODShowActionReportSection = False
                    .ManReportODShowCompleteMeetingsSection = False
                    .ManReportODShowOtherDataSection = False
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Called from DoUpdatePG after the last release and inside its transaction, and only for a
    ''' superuser.
    ''' </summary>
    Private Sub ApplyServerPermissionsChanges(conn As IDbConnection, transaction As IDbTransaction)
        Dim updD As New PGPermissionsUpdate.PermissionsUpdate()
        updD.Update(conn, transaction)
    End Sub

    ''' <summary>
    ''' Запускает на выполнение sql-запрос.
    ''' </summary>
    ''' <param name="sqlScript">Текст sql-запроса.</param>
    Private Sub PerformSqlQuery(ByVal conn As IDbConnection, ByVal sqlScript As String, Optional transaction As IDbTransaction = Nothing)
        ' Runs one statement that returns no rows; the transaction is attached when given, so on
        ' PostgreSQL the statement joins the open phase transaction.
        Dim command As IDbCommand = conn.CreateCommand()
        command.CommandText = sqlScript
        If (Not transaction Is Nothing) Then command.Transaction = transaction
        command.ExecuteNonQuery()
    End Sub

    ''' <summary>
    ''' Делаем резервную копию старого файла в папку "Резервные копии".
    ''' </summary>
    ''' <param name="number"> Количество актов. </param>
    ''' <param name="backupFolder"> Папка резервных копий. </param>
    ''' <param name="dbFile"> Файл базы данных. </param>
    Private Sub BackupOldDatabase(ByVal number As Integer, ByVal backupFolder As String, ByVal dbFile As String)
        ReportProgress(m_actions, "Копирование старой базы данных в папку «Резервные копии»")
        Dim fileNameFullNew As String = ""

        ' The extension follows the connection type: mdb for Access, backup otherwise.
        Dim backupExtension As String = CStr(IIf(Settings.Instance.DBConnectionType = "MA", "mdb", "backup"))

        Try
            Dim dateStart As Date = Date.Now
            ' The name has the form gartaro_yyyy-MM-dd_HH-mm-ss, so two backups in the same second get
            ' the same name.
            Dim fileName As String = String.Format("gartaro_{0}.{1}", dateStart.ToString("yyyy-MM-dd_HH-mm-ss"), backupExtension)

            If Not Directory.Exists(backupFolder) Then
                Directory.CreateDirectory(backupFolder)
            End If

            fileNameFullNew = Path.Combine(backupFolder, fileName)
            ' File.Copy without overwrite throws when a file of that name exists, and the error
            ' below reports it.
            File.Copy(dbFile, fileNameFullNew)

            m_actions += number

        Catch ex As Exception
            ' fileNameFullNew is still empty in this message when the failure happens before the
            ' path is built, for example when the folder cannot be created.
            Throw New Exception(String.Format("Ошибка при копировании старой базы в папку «Резервные копии» '{0}'", fileNameFullNew), ex)
        End Try
    End Sub

    ''' <summary>
    ''' Перемещаем обновленную базу данных на место старой.
    ''' </summary>
    ''' <param name="number"> Количество актов. </param>
    Private Sub ReplaceOldDatabase(ByVal number As Integer)
        ReportProgress(m_actions, "Переносим обновленную базу на место старой")

        Try
            ' Overwrites the connected Access file with the upgraded temp copy; the pre-update
            ' copy is already in the backup folder because BackupOldDatabase ran first.
            File.Copy(m_tempPath, Settings.Instance.AConnectedDBPath, True)
            m_actions += number
        Catch ex As Exception
            Throw New Exception("Ошибка при переносе обновленной базы на место старой", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Получаем sql-скрипт.
    ''' </summary>
    ''' <param name="fileName"> Имя файла. </param>
    Private Function GetSqlFile(ByVal fileName As String) As Stream
        Dim sqlResourceName As String = Nothing
        Dim fileStream As Stream = Nothing
        For Each resource As String In Me.GetType().Assembly.GetManifestResourceNames()
            ' The suffix test lets a bare file name match a resource name with a namespace prefix;
            ' the first hit in enumeration order wins, and a longer file name ending in the same
            ' text could match too.
            If resource.EndsWith(fileName) Then
                sqlResourceName = resource
                Exit For
            End If
        Next

        If sqlResourceName IsNot Nothing Then
            fileStream = Me.GetType().Assembly.GetManifestResourceStream(sqlResourceName)
        End If
        ' Throws instead of returning Nothing, so DBUpdateVersion receives a stream or an
        ' exception.
        If fileStream Is Nothing OrElse sqlResourceName Is Nothing Then
            Throw New Exception(String.Format("Ошибка в программе. Не найден скрипт обновления {0}, обратитесь к разработчикам.", fileName))
        End If

        Return fileStream
    End Function

    ''' <summary>
    ''' Делаем список обновлений начиная с версии fromVersion и по версию toVersion
    ''' </summary>
    ''' <param name="fromVersion">Текущая версия базы.</param>
    ''' <param name="toVersion">Версия, до которой обновляется база.</param>
    ''' <returns> </returns>
    Private Function GetReleases(ByVal fromVersion As GARTAROVersion, ByVal toVersion As GARTAROVersion) As List(Of VersionRelease)
        Dim result As New List(Of VersionRelease)
        Dim lastDBversion As GARTAROVersion = fromVersion

        ' Walks the chain one step at a time. With releases 3.120, 3.130, 3.130.2, going from
        ' 3.120 to 3.130.2 gives 3.130 then 3.130.2; the starting version is not included, and a
        ' step past toVersion is still added before the loop stops.
        While lastDBversion.Version < toVersion.Version
            Dim release As VersionRelease = GetRelease(lastDBversion)
            ' Nothing means fromVersion is not in the list or the list ends before toVersion; the
            ' update stops with an error instead of looping.
            If release Is Nothing Then
                Throw New Exception(String.Format("Ошибка в программе. Не найден скрипт обновления с версии {0}, обратитесь к разработчикам.", lastDBversion.ToString))
            End If

            result.Add(release)
            lastDBversion = release.DBVersion
        End While

        Return result
    End Function

    ''' <summary>
    ''' Находим следующую версию запуска обновлений.
    ''' </summary>
    ''' <param name="currentVersion">Текущая версия базы.</param>
    ''' <returns> </returns>
    Private Function GetRelease(ByVal currentVersion As GARTAROVersion) As VersionRelease
        Dim isLastDBversion As Boolean = False

        ' Linear scan: once the entry equal to currentVersion is found, the next entry with a
        ' different version is returned, so repeated entries for the current version are skipped.
        ' Nothing comes back when currentVersion is absent or last.
        For i = 0 To m_allReleases.Count - 1
            If (m_allReleases(i).DBVersion.Version = currentVersion.Version) Then
                isLastDBversion = True
            End If

            If (isLastDBversion AndAlso m_allReleases(i).DBVersion.Version <> currentVersion.Version) Then
                Return m_allReleases(i)
            End If
        Next

        Return Nothing
    End Function

    Private Function CheckCancelation() As Boolean
        ' While ConfirmAbort's dialog is open the worker blocks here until the user answers;
        ' otherwise it returns at once. The result is the stored answer, not m_cancel, so True
        ' means the user confirmed the abort.
        If m_cancel Then
            resetEvent.WaitOne()
        End If

        Return m_messages
    End Function

    ''' <summary>
    ''' Shows a Yes/No dialog and returns the answer. While the dialog is up, m_cancel holds the
    ''' worker at its next check; a No lets it continue, and a Yes stays in m_messages until the
    ''' next run's Update resets it.
    ''' </summary>
    Public Function ConfirmAbort() As Boolean
        resetEvent.Reset()
        m_cancel = True

        m_messages = Alert.YesNo(Nothing, "Вы действительно хотите прервать процесс?")
        ' m_cancel goes back to False before Set, so the released worker and later checks do not
        ' wait again.
        m_cancel = False

        ' AutoResetEvent stays signalled if the worker was not waiting; the Reset at the start
        ' clears that signal before the next dialog.
        resetEvent.[Set]()
        Return m_messages
    End Function

#Region "Сообщения"

    Private Sub PrintStartMessages()
        ' Both versions are printed as captured by the constructor.
        Log.InfoFormat("Update database started: from {0} to {1}", m_fromVersion, m_toVersion)
        ReportProgress(0, "Запуск обновления базы данных...")
        ReportProgress(0, "")
    End Sub

    Private Sub PrintFinishMessages()
        Log.InfoFormat("Update database finished. Version {0}", m_toVersion)
        ' Reports 100 whenever Update returns normally, including after an abort or a failed
        ' PostgreSQL tool check.
        ReportProgress(100, "")
        ReportProgress(100, "Обновление базы данных завершено.")
    End Sub

    Private Sub PrintErrorMessages(ByVal message As String, ByVal exception As Exception)
        Log.[Error](message, exception)
        ' The error path also reports 100; the exception message gets its own line between a blank
        ' line and the warning.
        ReportProgress(100, "")
        ReportProgress(100, message)
        ReportProgress(100, "ВНИМАНИЕ! Произошла ошибка. База данных не обновлена!")
    End Sub

#End Region

    ''' <summary>
    ''' Raises ChangeStatus on the calling thread, which inside Update is the worker thread.
    ''' </summary>
    Protected Sub RaiseChangeStatus(ByVal status As Integer)
        RaiseEvent ChangeStatus(Me, status)
    End Sub

    ''' <summary>
    ''' Signature for ChangeStatus handlers: the updater as sender and the phase number 0 to 3.
    ''' </summary>
    Public Delegate Sub ProgressHandler(ByVal sender As Object, ByVal status As Integer)
End Class
End Namespace
