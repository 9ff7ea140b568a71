' Backs up the working database and then runs a background merge synchronization, with the merge
' log shown in the form's only step panel. On load, the form works out the client and backup
' folders and builds the replica from the user project folders. It then wires the worker and
' logger events, shows the panel, copies the database and starts the merge worker on the connected
' database path. When the worker finishes, the form reports the outcome and relabels the cancel
' button. Closing while the worker runs asks for confirmation first, and the dialog result is OK
' only after a successful, uncancelled run.
Imports System.ComponentModel
Imports System.IO
Imports GALRIRIX.SyncData
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Analytics

Namespace CreditorClaims
Public Class SyncReplicaForm
    Dim m_log As log4net.ILog = log4net.LogManager.GetLogger(GetType(SyncReplicaForm))

    Dim m_ex As Exception

    ''' <summary>
    ''' Объект синхронизации.
    ''' </summary>
    Dim m_replica As Replica
    ''' <summary>
    ''' Переход выполнен.
    ''' </summary>
    Dim m_complete As Boolean
    ''' <summary>
    ''' Форма с журналом.
    ''' </summary>
    Dim m_frmlog As New SyncLogView
    ''' <summary>
    ''' Папка с клиентской(рабочей) базой.
    ''' </summary>
    Dim m_fmDirClient As String
    ''' <summary>
    ''' Папка резервных копий.
    ''' </summary>
    Dim m_bakDirClient As String

#Region "Constructor & Disposal"
    Public Sub New()

        InitializeComponent()
        GoogleAnalytics.Instance.SendScreen(Me.Text)
    End Sub

#End Region


    Private Sub FormSyncReplica_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The backup folder is a subfolder of the folder that holds the working database file.
        m_fmDirClient = Path.GetDirectoryName(Settings.Instance.ADBPath)
        m_bakDirClient = Path.Combine(m_fmDirClient, "Резервные копии")

        ' This has to run before the merge worker starts in this handler, because it creates
        ' m_replica and attaches the completion and log handlers.
        InitReplica()

        _stepPanels.Add(m_frmlog)

        'Первый и единственный шаг. Запускаем процесс
        InitStepsNames()
        SetActiveForm(0)

        Dim pathArchiveBackup As String = m_bakDirClient

        ' The copy runs synchronously, so the backup is taken before the merge touches the
        ' database. A failed copy is only logged, and the merge still starts.
        Me.CopyDBToBackupFolder(pathArchiveBackup, Settings.Instance.ADBPath)
        'Начать синхронизацию FM
        m_replica.WorkerMerge.RunWorkerAsync(Settings.Instance.AConnectedDBPath)
    End Sub

#Region "Steps"

    ' Номер текущего шага
    Protected _currentStep As Integer = 0
    ' Массив форм для шагов
    Protected _stepPanels As New ArrayList

    ' Текст для заголовков шагов
    Protected _stepTitles As String() = {"Синхронизация"}
    ''' <summary>
    ''' Both title arrays are indexed in step with _stepPanels, so each panel needs an entry here or
    ''' SetActiveForm fails on the index.
    ''' </summary>
    Protected _stepDescriptions As String() = {"Сейчас идет синхронизация баз данных."}

    Private Sub InitStepsNames()
        For Each frm As Control In _stepPanels
            frm.Dock = DockStyle.Fill
            frm.Visible = False
            frm.Enabled = False

            Me.Controls.Add(frm)
            ' Index 0 puts the panel on top of the z-order. Fill docking is then laid out after
            ' the form's other docked controls, so the panel takes only the space they leave.
            Me.Controls.SetChildIndex(frm, 0)
        Next
    End Sub
    ''' <summary>
    ''' Список путей для всех баз данных пользовательских проектов.
    ''' </summary>
    ''' <param name="projectGroup">Путь к папке проекта</param>
    Private Function GetAllUserDBPath(ByVal projectGroup As String) As String()
        ' A missing project folder gives an empty list instead of an exception, so the replica
        ' simply gets no user folders.
        If Not Directory.Exists(projectGroup) Then
            Return New String() {}
        End If

        Dim openedDB As New DirectoryInfo(projectGroup)
        Dim directories() As DirectoryInfo = openedDB.GetDirectories("Документы *")

        ' Only bare folder names are returned, not full paths. For example, a subfolder named
        ' "Документы 1" yields just "Документы 1".
        Return directories.Select(Function(dir As DirectoryInfo) dir.Name).ToArray()
    End Function

    Private Sub InitReplica()
        'Получаем список путей к базам пользовательских проектов.
        Dim folders() As String = GetAllUserDBPath(Settings.Instance.AConnectedFMRoot)

        'Получаем строку подключения из связанной таблицы
        Dim MSAccessConnectionString As String = String.Empty
        ' The connection is created only to read its connection string; Using disposes of it
        ' straight away.
        Using connection As IDbConnection = GALRIRIX.GARTARO.Data.DB.GetMSAccessConnection(GALRIRIX.GARTARO.Common.Settings.Instance.ADBPath)
            MSAccessConnectionString = connection.ConnectionString
        End Using
        m_replica = New GARTAROReplica(GALRIRIX.GARTARO.Common.Settings.Instance.ADBPath, MSAccessConnectionString, GALRIRIX.GARTARO.Common.Settings.Instance.AFMRoot, folders)
        ' The log view is bound before the worker starts in the Load handler, so no early progress
        ' or log entries are missed.
        m_frmlog.BindReplica(m_replica.WorkerMerge, m_replica.LoggerMerge)
        AddHandler m_replica.WorkerMerge.RunWorkerCompleted, AddressOf m_replica_RunWorkerCompleted
        AddHandler m_replica.LoggerMerge.EventAppendInLog, AddressOf m_frmlog.AppendInLog
    End Sub


    ''' <summary>
    ''' Показывает панель указанного шага.
    ''' </summary>
    Private Sub SetActiveForm(ByVal stepIndex As Integer)
        For Each ctrl As Control In _stepPanels
            ctrl.Visible = False
            ctrl.Enabled = False
        Next
        ' stepIndex must be a valid index into _stepPanels; with one panel, only 0 works.
        Dim currentCtrl As Control = CType(_stepPanels(stepIndex), Control)
        currentCtrl.Visible = True
        currentCtrl.Enabled = True

        lblStepDesc.Text = _stepTitles(stepIndex)
        lblStepSubDesc.Text = _stepDescriptions(stepIndex)

        _currentStep = stepIndex
    End Sub

#End Region

    Private Sub m_replica_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        ' Once the form is hidden, for example after the user has closed it and cancelled the run,
        ' no message boxes are shown.
        If Not Me.Visible Then Return
        If e.Error IsNot Nothing Then
            m_log.Error(e.Error)
            ' Sync and IO errors show their own message, database errors get a generic text, and
            ' everything else gets the full error box.
            If TypeOf (e.Error) Is SyncException OrElse TypeOf (e.Error) Is IOException Then
                Alert.Info(Me, String.Format("Произошла ошибка: {0}", e.Error.Message))
            ElseIf TypeOf (e.Error) Is System.Data.OleDb.OleDbException Then
                Alert.Info(Me, "Произошла ошибка при работе с базой данных.")
            Else
                Alert.ShowErrorBox(e.Error)
            End If

        ElseIf Not e.Cancelled Then
            m_complete = True

            Alert.Info(Me, "Синхронизация успешно завершена. " & vbNewLine & "Теперь вы находитесь в основном режиме.")
        End If

        ' The button is relabelled after every outcome, because the process has ended either way.
        btnCancel.Text = "Закрыть"
    End Sub

    Private Sub FormSyncReplica_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        'Отменяем синхронизацию
        If m_replica IsNot Nothing AndAlso m_replica.WorkerMerge.IsBusy Then
            Try
                ' Приостанавливаем WorkerTimer, чтобы во время ожидания не обновлялся прогресс подсчета времени.
                CType(m_replica.WorkerMerge, BackgroundWorkerTimer).Suspend = True
                If Alert.YesNo(Me, "Вы действительно хотите прервать процесс?") Then
                    ' CancelAsync only requests cancellation; the form goes on closing without
                    ' waiting for the worker.
                    m_replica.WorkerMerge.CancelAsync()
                Else
                    e.Cancel = True
                    Return
                End If
            Finally
                CType(m_replica.WorkerMerge, BackgroundWorkerTimer).Suspend = False
            End Try
        End If
        ' IIf returns Object, which is converted to DialogResult here.
        Me.DialogResult = IIf(m_complete, DialogResult.OK, DialogResult.Cancel)
    End Sub


    Private Sub CopyDBToBackupFolder(ByVal backupFolder As String, ByVal sourceDbPath As String)
        Dim newDbFileName As String = ""
        Try
            Dim time As DateTime = Date.Now
            ' Each part is padded to two digits, so month 3 becomes "03" and backups sort by name
            ' in time order.
            Dim bakPrefix As String = String.Format("gartaro_{0}-{1}-{2}_{3}-{4}-{5}.mdb", _
                       time.Year, time.Month.ToString.PadLeft(2, "0"c), time.Day.ToString.PadLeft(2, "0"c), _
                       time.Hour.ToString.PadLeft(2, "0"c), time.Minute.ToString.PadLeft(2, "0"c), time.Second.ToString.PadLeft(2, "0"c))


            If Not Directory.Exists(backupFolder) Then
                Directory.CreateDirectory(backupFolder)
            End If
            newDbFileName = Path.Combine(backupFolder, bakPrefix)


            ' File.Copy does not overwrite, so a second backup within the same second throws and
            ' lands in the Catch.
            File.Copy(sourceDbPath, newDbFileName)
        Catch ex As Exception
            ' newDbFileName is still empty if the failure happened before the target path was
            ' built.
            m_frmlog.AppendInLog(String.Format("Ошибка при копировании старой базы в папку «Резервные копии» '{0}'", newDbFileName))
        End Try
    End Sub

End Class
End Namespace
