Imports GALRIRIX.Common.Sys

Namespace GALRIRIX.GARTARO.Common

    ''' <summary>
    ''' Shows the progress of a ThreadProc the caller has started: its message and position. It
    ''' closes itself when the process completes, finishes or is cancelled; after an error it shows
    ''' the error until the user closes it (the state then becomes Closed). Closing it while the
    ''' process runs cancels the process, or, where the process can't be cancelled, leaves it
    ''' running with the state CloseAwaiting.
    ''' </summary>
    Public Class FormProgress
        Inherits Form

        Private ReadOnly _process As ThreadProc
        Private ReadOnly lblMessage As New Label()
        Private ReadOnly progressBar As New ProgressBar()
        Private WithEvents btnClose As New Button()

        Public Sub New(ByVal title As String, ByVal process As ThreadProc)
            _process = process
            Text = title
            FormBorderStyle = FormBorderStyle.FixedDialog
            MaximizeBox = False
            MinimizeBox = False
            ShowInTaskbar = False
            StartPosition = FormStartPosition.CenterParent
            ClientSize = New Drawing.Size(420, 110)
            lblMessage.SetBounds(12, 10, 396, 36)
            progressBar.SetBounds(12, 50, 396, 18)
            btnClose.SetBounds(318, 76, 90, 26)
            btnClose.Text = "Отмена"
            Controls.AddRange(New Control() {lblMessage, progressBar, btnClose})
            AddHandler _process.ProcArgs.Change, AddressOf ProcessChanged
        End Sub

        Private Sub ProcessChanged(ByVal sender As Object, ByVal e As ThreadProcEventArgs)
            If IsHandleCreated AndAlso Not IsDisposed Then BeginInvoke(New MethodInvoker(AddressOf ShowState))
        End Sub

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            MyBase.OnLoad(e)
            ShowState()
        End Sub

        Private Sub ShowState()
            If IsDisposed Then Return
            Dim args = _process.ProcArgs
            lblMessage.Text = args.Message
            progressBar.Maximum = Math.Max(1, args.Count)
            progressBar.Value = Math.Max(0, Math.Min(progressBar.Maximum, args.Position))
            Select Case args.State
                Case State.Completed, State.Finished, State.Stopped, State.Canceled
                    DialogResult = DialogResult.OK
                    Close()
                Case State.Error
                    btnClose.Text = "Закрыть"
            End Select
        End Sub

        Private Sub btnClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnClose.Click
            Close()
        End Sub

        Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
            RemoveHandler _process.ProcArgs.Change, AddressOf ProcessChanged
            Select Case _process.ProcArgs.State
                Case State.Error
                    _process.ProcArgs.State = State.Closed
                Case State.Started, State.Loading
                    If _process.ProcArgs.CanCanceled Then
                        _process.Cancel(Me)
                    Else
                        _process.ProcArgs.State = State.CloseAwaiting
                    End If
            End Select
            MyBase.OnFormClosing(e)
        End Sub

    End Class

End Namespace
