' Builds a fixed dialog by hand: the icon sits at the top left, the message wraps beside it, the
' check box goes under the message and a right-to-left row of buttons goes under that. Each
' control is placed from the Bottom of the one above, so the layout follows the message's wrapped
' height. The caller shows the form, takes the DialogResult of the clicked button and then reads
' DontShowAgain.
Namespace GARTARO.Data.CS.CustomMessageBox
''' <summary>A message box of the given width with a check box "Больше не показывать" (DontShowAgain).</summary>
Public Class FormMessageWithCheckBox
    Inherits Form

    Private ReadOnly chkDontShowAgain As New CheckBox With {.Text = "Больше не показывать", .AutoSize = True}

    Public Sub New(ByVal message As String, ByVal caption As String, ByVal icon As MessageBoxIcon, ByVal buttons As MessageBoxButtons, ByVal width As Integer)
        Text = If(caption, String.Empty)
        Global.CreditorClaims.DialogLayout.MakeFixedDialog(Me)
        ShowInTaskbar = False
        Dim picture As New PictureBox With {.Location = New Point(15, 15), .Size = New Size(32, 32), .Image = GetIcon(icon)}
        ' A MaximumSize of width - 75 with height 0 lets the AutoSize label wrap at that width and
        ' grow downward freely; for a width of 400, lines are at most 325 px, starting at x = 60
        ' beside the 32 px icon.
        Dim label As New Label With {.Text = message, .AutoSize = True, .MaximumSize = New Size(width - 75, 0), .Location = New Point(60, 15)}
        ' Because the panel flows right to left, the first entry from GetButtons sits at the right
        ' edge; for YesNo, "Нет" is rightmost and "Да" is to its left.
        Dim panel As New FlowLayoutPanel With {.FlowDirection = FlowDirection.RightToLeft, .AutoSize = True, .Width = width - 20}
        For Each button In GetButtons(buttons)
            panel.Controls.Add(New Button With {.Text = button.Key, .DialogResult = button.Value})
        Next
        Controls.AddRange(New Control() {picture, label})
        chkDontShowAgain.Location = New Point(60, label.Bottom + 15)
        panel.Location = New Point(10, chkDontShowAgain.Bottom + 10)
        Controls.AddRange(New Control() {chkDontShowAgain, panel})
        ' The last control added is the leftmost button, the last dictionary entry: "Да" for YesNo
        ' and YesNoCancel, and "OK" otherwise. Enter clicks it.
        AcceptButton = CType(panel.Controls(panel.Controls.Count - 1), Button)
    End Sub

    Public ReadOnly Property DontShowAgain As Boolean
        Get
            Return chkDontShowAgain.Checked
        End Get
    End Property

    Private Shared Function GetIcon(ByVal icon As MessageBoxIcon) As Image
        Select Case icon
            Case MessageBoxIcon.Information : Return SystemIcons.Information.ToBitmap()
            Case MessageBoxIcon.Question : Return SystemIcons.Question.ToBitmap()
            Case MessageBoxIcon.Warning : Return SystemIcons.Warning.ToBitmap()
            Case MessageBoxIcon.Error : Return SystemIcons.Error.ToBitmap()
        End Select
        ' Other icons, such as None, give Nothing, so the picture box stays blank but still takes
        ' its 32 px of space.
        Return Nothing
    End Function

    ''' <summary>The buttons from right to left: caption and result.</summary>
    Private Shared Function GetButtons(ByVal buttons As MessageBoxButtons) As Dictionary(Of String, DialogResult)
        Select Case buttons
            Case MessageBoxButtons.YesNo
                Return New Dictionary(Of String, DialogResult) From {{"Нет", DialogResult.No}, {"Да", DialogResult.Yes}}
            Case MessageBoxButtons.OKCancel
                Return New Dictionary(Of String, DialogResult) From {{"Отмена", DialogResult.Cancel}, {"OK", DialogResult.OK}}
            Case MessageBoxButtons.YesNoCancel
                Return New Dictionary(Of String, DialogResult) From {{"Отмена", DialogResult.Cancel}, {"Нет", DialogResult.No}, {"Да", DialogResult.Yes}}
        End Select
        ' Any other button set, including OK, AbortRetryIgnore and RetryCancel, falls back to a
        ' single OK button.
        Return New Dictionary(Of String, DialogResult) From {{"OK", DialogResult.OK}}
    End Function

End Class
End Namespace
