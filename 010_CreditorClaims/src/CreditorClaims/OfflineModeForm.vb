' A two-step wizard that takes the user offline: on the first panel they pick procedures, and
' after confirming, the second panel shows a log while a background worker builds a replica from
' those procedures' storage folders. Load adds both panels and shows step 0. The Next button then
' bumps the ReplicaBase counter, creates the replica, wires its worker and log to the log panel,
' and starts the worker with _fileStoragePath as its argument. The completion handler reports the
' result and records success in _completed. Closing asks before cancelling a busy worker, and sets
' DialogResult from _completed.
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.SyncData
Imports System.ComponentModel
Imports System.IO
Imports System.Data.OleDb
Imports GALRIRIX.GARTARO.Data.BO

Namespace CreditorClaims
Public Class OfflineModeForm
    Private _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(OfflineModeForm))

    'Путь к папке на диске
    Public _fileStoragePath As String

    ''' <summary>
    ''' Stays Nothing until the user confirms on step 0, so Closing checks it before touching the
    ''' worker.
    ''' </summary>
    Private _replica As Replica

    Private _logBinder As New ReplicaLogBinder
    Private _procedurePanel As New ProcedureSelectionPanel

    ''' <summary>
    ''' Set only when the worker finishes with no error and no cancellation; it decides whether the
    ''' form closes with OK or Cancel.
    ''' </summary>
    Private _completed As Boolean = False

    Protected _stepIndex As Integer = 0

    Protected _stepPanels As New ArrayList

    ''' <summary>
    ''' Indexed by the same step number as _stepPanels, so both arrays must have one entry per
    ''' panel.
    ''' </summary>
    Protected _stepDescriptions() As String = {"Выберите процедуры для синхронизации", "Сохранение"}
    Protected _stepSubDescriptions() As String = {"Выберите процедуры, по которым вы хотите перенести документы из файлового хранилища локально.", _
                              "Процедуры сохраняются на ваш компьютер."}

    Sub New()
        MyBase.New()
        InitializeComponent()
        GALRIRIX.GARTARO.Analytics.GoogleAnalytics.Instance.SendScreen(Me.Text)
    End Sub

    ''' <summary>
    ''' Panels must be in _stepPanels before NextStep adds them to the form, and ChangeStep(0) then
    ''' reveals the selection panel.
    ''' </summary>
    Private Sub OfflineModeForm_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        _stepPanels.Add(_procedurePanel)
        _stepPanels.Add(_logBinder)
        NextStep()
        ChangeStep(0)
    End Sub


    ''' <summary>
    ''' Docks every panel to fill the form and adds it hidden and disabled. Moving each to child
    ''' index 0 puts it at the front of the z-order, so it fills the space the other docked controls
    ''' leave.
    ''' </summary>
    Private Sub NextStep()
        For Each item As Control In _stepPanels
            item.Dock = DockStyle.Fill
            item.Visible = False
            item.Enabled = False
            Me.Controls.Add(item)
            Me.Controls.SetChildIndex(item, 0)
        Next
    End Sub


    ''' <summary>
    ''' The counter is updated before the replica exists, so a database failure throws before any
    ''' worker is created or wired.
    ''' </summary>
    Private Sub CreateReplica(ByVal procedureFolders() As String)
        'Обновляем ID автономной базы
        RefreshReplicaBase()

        _replica = New GARTAROReplica(Settings.Instance.AConnectedDBPath, DB.g_Connection.ConnectionString, Settings.Instance.AConnectedFMRoot, procedureFolders)
        ' Handlers are attached here, before the caller starts the worker, so no log line or
        ' completion event is missed.
        _logBinder.InitialzeBackgroundWorker(_replica.WorkerCreateReplica, _replica.LoggerMerge)
        AddHandler _replica.WorkerCreateReplica.RunWorkerCompleted, AddressOf OfflineModeForm_Finished
        AddHandler _replica.LoggerMerge.EventAppendInLog, AddressOf _logBinder.UpdateLog
    End Sub

    ''' <summary>
    ''' Обновляем таблицу с информацией об автономных базах. Увеличиваем число автономных баз на 1.
    ''' </summary>
    Private Sub RefreshReplicaBase()
        Dim aDataReader As OleDbDataReader = Nothing
        Try
            ' Only the first row is read; any further rows are ignored.
            Dim aSelectCommand As New OleDb.OleDbCommand("Select replica_id, replicaBase_Count From ReplicaBase", CType(DB.g_Connection, OleDbConnection))
            aDataReader = aSelectCommand.ExecuteReader
            ' On an empty table, a row is inserted with a fresh Guid and a count of 1.
            If Not aDataReader.Read Then
                'Вставляем новую запись
                Dim aInsertCommand As New OleDb.OleDbCommand("INSERT INTO ReplicaBase (replica_id, replicaBase_Count) VALUES(?, ?)", CType(DB.g_Connection, OleDbConnection))
                aInsertCommand.Parameters.Add("", OleDbType.Guid).Value = Guid.NewGuid
                aInsertCommand.Parameters.Add("", OleDbType.Integer).Value = 1
                ' The reader is closed before the command runs on the same connection; the Finally
                ' block closing it again is harmless.
                aDataReader.Close()
                aInsertCommand.ExecuteNonQuery()
            Else
                Dim aUpdateCommand As New OleDb.OleDbCommand("UPDATE ReplicaBase SET replicaBase_Count = ? WHERE replica_id = ?", CType(DB.g_Connection, OleDbConnection))
                ' A stored count of 2 is written back as 3.
                aUpdateCommand.Parameters.Add("", OleDbType.Integer).Value = CInt(aDataReader("replicaBase_Count")) + 1
                Dim aIdParameter As OleDbParameter = aUpdateCommand.Parameters.Add("", OleDbType.Guid)
                Dim aReplicaId As Object = aDataReader("replica_id")
                aIdParameter.Value = If(aReplicaId Is Nothing, New Guid, CType(aReplicaId, Guid))
                aDataReader.Close()
                aUpdateCommand.ExecuteNonQuery()
            End If
        Catch ex As Exception
            ' Any failure is wrapped, and btnNext_Click shows its message as a warning.
            Throw New BOException("Ошибка при обновлении числа автономных баз", ex)
        Finally
            If aDataReader IsNot Nothing Then
                aDataReader.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Показывает панель указанного этапа.
    ''' </summary>
    ''' <param name="stepIndex">Номер этапа</param>
    Private Sub ChangeStep(ByVal stepIndex As Integer)
        For Each item As Control In _stepPanels
            item.Visible = False
            item.Enabled = False
        Next
        ' stepIndex must lie between 0 and the panel count minus 1, or the ArrayList indexer
        ' throws.
        Dim aLastControl As Control = CType(_stepPanels(stepIndex), Control)
        aLastControl.Visible = True
        aLastControl.Enabled = True
        lblStepDesc.Text = _stepDescriptions(stepIndex)
        lblStepSubDesc.Text = _stepSubDescriptions(stepIndex)
        _stepIndex = stepIndex
        ' With two panels, Next is enabled only on step 0.
        btnNext.Enabled = stepIndex < _stepPanels.Count - 1
    End Sub

    Private Sub btnNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNext.Click
        Try
            Cursor = Cursors.WaitCursor
            'следующий шаг
            Dim aNextStep As Integer = _stepIndex + 1
            Try
                ' From step 1 the button only closes the form. From step 0 it falls through to the
                ' confirmation dialog.
                Select Case _stepIndex
                    Case 0 'can't back

                    Case 1 'to exit
                        Me.Close()
                        Return
                End Select
            Catch ex As Exception
                Alert.Warning(Me, ex.Message)
                Return
            End Try

            Dim aConfirmDialog As New ConfirmationDialog
            ' Any result other than OK leaves the wizard on its current step.
            If aConfirmDialog.ShowDialog(Me.Owner) = DialogResult.OK Then
                ChangeStep(aNextStep)
                Try
                    ' ChangeStep has already updated _stepIndex. For example, pressing Next on
                    ' step 0 gives aNextStep 1, so case 1 creates the replica and starts the
                    ' worker with a one-element array holding _fileStoragePath.
                    Select Case _stepIndex
                        Case 0

                        Case 1 'Create base
                            CreateReplica(GetProcedureFolders())
                            _replica.WorkerCreateReplica.RunWorkerAsync(New String() {_fileStoragePath})
                    End Select
                    Return
                Catch ex As Exception
                    Alert.Warning(Me, ex.Message)
                    Return
                End Try
            End If
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Function GetProcedureFolders() As String()
        Dim aId As New List(Of String)
        ' Each selected row's folder path is made relative to the offline file root before it is
        ' handed to the replica.
        For Each procedureRow As ManagerProcedureDS.ManagerProcedureRow In _procedurePanel.SelectionRows
            Dim dir As String = FileStorageBO.GetProcedureFolderPath(procedureRow.manager_id, procedureRow.deptor_id, procedureRow.procedure_id, Nothing)
            aId.Add(TrimPathPrefix(dir, Settings.Instance.AConnectedFMRoot))
        Next
        Return aId.ToArray
    End Function

    Private Sub OfflineModeForm_Finished(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs)
        ' Nothing happens if the form is no longer visible. A cancelled run shows no message and
        ' leaves _completed False.
        If Me.Visible Then
            'Процесс подключения автономной базы был прерван неожиданными причинами.
            If Not e.Error Is Nothing Then
                _log.Error(e.Error)
                If TypeOf e.Error Is SyncException Or _
                    TypeOf e.Error Is IOException Then
                    Alert.Info(Me, String.Format("Произошла ошибка: {0}", e.Error.Message))
                ElseIf TypeOf e.Error Is OleDb.OleDbException Then
                    Alert.Info(Me, "Произошла ошибка при работе с базой данных.")
                Else
                    Alert.ShowErrorBox(e.Error)
                End If
            ElseIf Not e.Cancelled Then 'Процесс успешно доведен до конца
                _completed = True
                Alert.Info(Me, "Вы успешно перешли в автономный режим. " & vbCrLf & _
                "Для перехода обратно в основной режим нажмите на соответствующую иконку в верхнем правом углу окна программы.")
            End If
            ' Relabelled after every outcome, because the worker has stopped.
            btnCancel.Text = "Закрыть"
        End If
    End Sub

    Private Sub OfflineModeForm_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles MyBase.Closing
        If Not _replica Is Nothing AndAlso _replica.WorkerCreateReplica.IsBusy Then
            Try
                ' The worker is flagged Suspend while the user decides, and the Finally clears it
                ' whatever the answer.
                _replica.WorkerCreateReplica.Suspend = True
                If Alert.YesNo(Me, "Вы действительно хотите прервать процесс?") Then
                    _replica.WorkerCreateReplica.CancelAsync()
                Else
                    ' Declining keeps the form open and lets the worker continue.
                    e.Cancel = True
                    Exit Sub
                End If
            Finally
                _replica.WorkerCreateReplica.Suspend = False
            End Try
        End If
        Me.DialogResult = IIf(_completed, DialogResult.OK, DialogResult.Cancel)
    End Sub

    ''' <summary>
    ''' Replace removes every occurrence of rootPath, not only a leading one, and Trim then strips
    ''' backslashes at both ends. For example, "C:\FM\1\2" with root "C:\FM" becomes "\1\2", then
    ''' "1\2".
    ''' </summary>
    Public Shared Function TrimPathPrefix(ByVal path As String, ByVal rootPath As String) As String
        Return path.Replace(rootPath, String.Empty).Trim("\"c)
    End Function

End Class
End Namespace
