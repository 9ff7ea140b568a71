''' <summary>
''' The small progress window the long jobs (printing, saving documents, registration) show over
''' their form: Start opens it, ShowMessage changes its text (also from a worker thread), CloseP
''' closes it, ShowError closes it and reports the error.
''' </summary>
Public NotInheritable Class Progress

    Private Shared s_form As Form
    Private Shared s_label As Label

    ''' <summary>Opens the window over owner with its title and first message; marquee shows a running bar.</summary>
    Public Shared Sub Start(ByVal owner As IWin32Window, ByVal title As String, ByVal message As String, ByVal marquee As Boolean)
        CloseP()
        s_form = New Form() With {.Text = title, .FormBorderStyle = FormBorderStyle.FixedDialog, .ControlBox = False,
                                  .ShowInTaskbar = False, .Size = New Size(420, 140),
                                  .StartPosition = If(owner Is Nothing, FormStartPosition.CenterScreen, FormStartPosition.CenterParent)}
        s_label = New Label() With {.Text = message, .Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter}
        s_form.Controls.Add(s_label)
        If marquee Then s_form.Controls.Add(New ProgressBar() With {.Style = ProgressBarStyle.Marquee, .Dock = DockStyle.Bottom})
        s_form.Show(owner)
        s_form.Refresh()
    End Sub

    Public Shared Sub ShowMessage(ByVal message As String)
        Dim label = s_label
        If label Is Nothing OrElse label.IsDisposed Then Return
        If label.InvokeRequired Then
            label.BeginInvoke(New Action(Of String)(AddressOf ShowMessage), message)
        Else
            label.Text = message
            label.Refresh()
        End If
    End Sub

    Public Shared Sub CloseP()
        Dim form = s_form
        If form Is Nothing OrElse form.IsDisposed Then Return
        If form.InvokeRequired Then
            form.Invoke(New System.Action(AddressOf CloseP))
        Else
            s_form = Nothing
            s_label = Nothing
            form.Close()
            form.Dispose()
        End If
    End Sub

    Public Shared Sub ShowError(ByVal owner As IWin32Window, ByVal message As String, ByVal ex As Exception)
        CloseP()
        GALRIRIX.Common.Alert.Error(owner, message, ex)
    End Sub

End Class
