' Runs database maintenance from a small dialog whose run button calls RunMaintenance. That method
' pauses data transfer and background threads, and holds the lock file at the settings'
' maintenance path while the backup and compaction run. It then recalculates and saves the next
' maintenance date. Its Finally block deletes the lock and restarts the threads whether the run
' succeeds, fails or returns early.
Imports GALRIRIX.GARTARO.Common
Imports GARTARO.Data.CS.Maintenance
Imports GARTARO.Data.CS.Maintenance.BO

Namespace GALRIRIX.GARTARO.ServiceAdmin
''' <summary>
''' The database maintenance (the settings window's OpenMaintenanceForm, due a month after the
''' last): with the program's background work stopped and the maintenance file held (the start
''' waits while it exists), the database is backed up into the backup folder and compacted; the
''' next maintenance date follows from the backup's.
''' </summary>
Public Class MaintenanceForm
    Inherits Form

    Private ReadOnly _controller As AdminController
    Private ReadOnly _worker As IMaintenanceDbConnectionWorker
    Public ReadOnly StatusLabel As New Label With {.Dock = DockStyle.Fill, .Padding = New Padding(8)}
    Public ReadOnly RunButton As New Button With {.Text = "Выполнить", .AutoSize = True}

    Public Sub New(ByVal controller As AdminController, ByVal worker As IMaintenanceDbConnectionWorker)
        _controller = controller
        _worker = worker
        Text = "Обслуживание базы данных"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MaximizeBox = False
        MinimizeBox = False
        ClientSize = New Size(440, 160)
        Dim close As New Button With {.Text = "Закрыть", .DialogResult = DialogResult.Cancel}
        Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 36}
        buttons.Controls.AddRange({close, RunButton})
        ' Added after the label, the bottom panel docks first and the Fill label takes the rest;
        ' right-to-left flow puts Close at the right edge.
        Controls.Add(StatusLabel)
        Controls.Add(buttons)
        CancelButton = close
        AddHandler RunButton.Click, Sub() RunMaintenance()
        ' The connection count is read once, when the form is built.
        StatusLabel.Text = String.Format("Резервная копия базы данных будет сохранена в папку «{0}», затем база данных будет сжата.{1}Подключено к базе данных: {2}",
                                         AdminController.BackupFolder, Environment.NewLine, worker.GetActiveConnectionsCount())
    End Sub

    Public Sub RunMaintenance()
        Cursor = Cursors.WaitCursor
        Dim lockPath = Settings.Instance.MaintenancePath
        Try
            _worker.StopDataTransfer()
            _worker.StopBackgroundThreads()
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(lockPath))
            ' FileShare.Read lets other processes read the file while it is held; the handle
            ' closes at End Using, before the date is recalculated.
            Using IO.File.Open(lockPath, IO.FileMode.Create, IO.FileAccess.Write, IO.FileShare.Read)
                IO.Directory.CreateDirectory(AdminController.BackupFolder)
                Dim backup = IO.Path.Combine(AdminController.BackupFolder, String.Format("gartaro_{0:yyyy-MM-dd_HH-mm-ss}.backup", Date.Now))
                ' A failed backup returns before compaction, so this run never compacts without a
                ' fresh copy, and the status text stays unchanged.
                If Not _controller.BackupDB(backup) Then Return
                AdminController.CompactDB()
            End Using
            Call New MaintenanceBO(_worker.Connection).RecalculateNextMaintenanceDate()
            Settings.Instance.Save()
            StatusLabel.Text = "Обслуживание базы данных завершено. Следующее: " & Settings.Instance.NextMaintenanceRunDate.ToShortDateString()
        Catch ex As Exception
            Alert.ShowErrorBox(ex, Me)
        Finally
            ' Runs after success, failure or the early return alike, so no run leaves the lock
            ' file behind or the background work stopped.
            If IO.File.Exists(lockPath) Then IO.File.Delete(lockPath)
            _worker.StartBackgroundThreads()
            Cursor = Cursors.Default
        End Try
    End Sub

End Class
End Namespace
