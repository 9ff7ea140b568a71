' A docked progress bar, time label and log box follow a replica worker. InitialzeBackgroundWorker
' has to run before the first timer tick, because ShowTime reads _worker. ShowTime and UpdateLog
' repost themselves through BeginInvoke when they are called off the UI thread.
Imports GALRIRIX.SyncData

Namespace CreditorClaims
''' <summary>
''' The step panel of the offline-database wizards that follows a replica's work: its progress,
''' the time passed and left, and the log lines the replica's logger writes.
''' </summary>
Public Class ReplicaLogBinder
    Inherits UserControl

    Private ReadOnly _progress As New ProgressBar() With {.Dock = DockStyle.Top}
    Private ReadOnly _time As New Label() With {.Dock = DockStyle.Top, .Height = 20}
    Private ReadOnly _log As New TextBox() With {.Dock = DockStyle.Fill, .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Vertical}
    Private _worker As BackgroundWorkerCreateReplica

    Public Sub New()
        ' The Fill box is added first so the Top controls added after it take the edge and the log
        ' gets the space left. The progress bar, added last, sits at the very top.
        Controls.Add(_log)
        Controls.Add(_time)
        Controls.Add(_progress)
    End Sub

    Public Sub InitialzeBackgroundWorker(worker As BackgroundWorkerCreateReplica, logger As Logger)
        _worker = worker
        ' The box starts with the text the logger already holds, and later lines come through
        ' UpdateLog.
        _log.Text = logger.Log
        ' ProgressBar.Value throws outside its 0–100 default range, so the value is clamped, e.g.
        ' 120 becomes 100 and -5 becomes 0.
        AddHandler worker.ProgressChanged, Sub(sender, e) _progress.Value = Math.Max(0, Math.Min(100, e.ProgressPercentage))
        AddHandler worker.EventTimerTick, AddressOf ShowTime
    End Sub

    Private Sub ShowTime()
        If InvokeRequired Then
            BeginInvoke(New MethodInvoker(AddressOf ShowTime))
            Return
        End If
        _time.Text = String.Format("Прошло: {0:hh\:mm\:ss}   Осталось: {1:hh\:mm\:ss}", _worker.TimePassed, _worker.TimeLeft)
    End Sub

    Public Sub UpdateLog(text As String)
        If InvokeRequired Then
            ' BeginInvoke queues the call without waiting, so the posting thread goes on and lines
            ' appear in the order they were posted.
            BeginInvoke(New Action(Of String)(AddressOf UpdateLog), text)
            Return
        End If
        _log.AppendText(text & Environment.NewLine)
    End Sub
End Class
End Namespace
