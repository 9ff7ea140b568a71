Namespace GALRIRIX.GARTARO.Common
''' <summary>
''' A message with an icon and two buttons whose texts the caller chooses. CustomDialogResult tells
''' which button closed it; closing it otherwise gives Cancel.
''' </summary>
Public Class FormCustomDialog
    Inherits Form

    ''' <summary>The first button under its callers' names (0), the second (1), and none (-1).</summary>
    Public Enum CustomDialogResults
        Cancel = -1
        First = 0
        Yes = 0
        OK = 0
        Apply = 0
        CloseOnly = 0
        AdditionalButtonClick = 0
        Second = 1
        OtherAction = 1
        RightButtonClick = 1
    End Enum

    Public Property CustomDialogResult As CustomDialogResults = CustomDialogResults.Cancel

    ''' <param name="width">The dialog's width.</param>
    ''' <param name="firstButtonWidth">The first button's width; 0 fits it to its text.</param>
    ''' <param name="canClose">Whether the dialog has a close box, which gives Cancel.</param>
    ''' <param name="centerToOwner">Centred on the owner rather than on the screen.</param>
    Public Sub New(ByVal title As String, ByVal message As String, ByVal firstButtonText As String, ByVal secondButtonText As String,
                   ByVal icon As Icon, ByVal width As Integer, Optional ByVal firstButtonWidth As Integer = 0,
                   Optional ByVal canClose As Boolean = True, Optional ByVal centerToOwner As Boolean = False)
        Text = title
        FormBorderStyle = FormBorderStyle.FixedDialog
        ControlBox = canClose
        MinimizeBox = False
        MaximizeBox = False
        ShowInTaskbar = False
        StartPosition = If(centerToOwner, FormStartPosition.CenterParent, FormStartPosition.CenterScreen)
        Dim picture As New PictureBox With {.Image = icon.ToBitmap(), .Location = New Point(12, 12), .Size = New Size(32, 32)}
        Dim label As New Label With {.Text = message, .Location = New Point(56, 12), .AutoSize = True, .MaximumSize = New Size(width - 80, 0)}
        Dim firstButton As New Button With {.Text = firstButtonText, .AutoSize = firstButtonWidth = 0}
        If firstButtonWidth > 0 Then firstButton.Width = firstButtonWidth
        Dim secondButton As New Button With {.Text = secondButtonText, .AutoSize = True}
        AddHandler firstButton.Click, Sub() CloseWith(CustomDialogResults.First)
        AddHandler secondButton.Click, Sub() CloseWith(CustomDialogResults.Second)
        Dim buttons As New FlowLayoutPanel With {.FlowDirection = FlowDirection.RightToLeft, .Dock = DockStyle.Bottom, .AutoSize = True, .Padding = New Padding(8)}
        buttons.Controls.AddRange(New Control() {secondButton, firstButton})
        Controls.AddRange(New Control() {picture, label, buttons})
        ClientSize = New Size(width, Math.Max(label.GetPreferredSize(label.MaximumSize).Height, 32) + 24 + buttons.PreferredSize.Height)
        AcceptButton = firstButton
    End Sub

    Private Sub CloseWith(ByVal result As CustomDialogResults)
        CustomDialogResult = result
        DialogResult = DialogResult.OK
    End Sub
End Class
End Namespace
