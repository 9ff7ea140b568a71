' Shows a message with one clickable span and reuses the icon and button row of
' FormMessageWithCheckBox. A throwaway instance is built with an empty message, its icon image and
' button panel are taken over, and it is then disposed. Show is the only way to create the form;
' it shows the form modally and disposes it when the dialog returns.
Namespace GARTARO.Data.CS.CustomMessageBox
''' <summary>
''' A message box of the given width whose text holds one link: the span start..start+length
''' opens target (a web or mailto address) when clicked.
''' </summary>
Public Class LinkMessageBox
    Inherits Form

    Private Sub New(ByVal message As String, ByVal start As Integer, ByVal length As Integer, ByVal target As String,
                    ByVal caption As String, ByVal icon As MessageBoxIcon, ByVal buttons As MessageBoxButtons, ByVal width As Integer)
        Text = If(caption, String.Empty)
        Global.CreditorClaims.DialogLayout.MakeFixedDialog(Me)
        ShowInTaskbar = False
        ' The icons and buttons are those of the check-box message box.
        Dim model As New FormMessageWithCheckBox(String.Empty, caption, icon, buttons, width)
        Dim picture As New PictureBox With {.Location = New Point(15, 15), .Size = New Size(32, 32), .Image = model.Controls.OfType(Of PictureBox)().First().Image}
        Dim link As New LinkLabel With {.Text = message, .AutoSize = True, .MaximumSize = New Size(width - 75, 0), .Location = New Point(60, 15)}
        ' A negative start, or a span running past the end of the text, gives an empty link area,
        ' so the message shows without a link instead of throwing; a 20-character message with
        ' start 15 and length 10 gets no link.
        link.LinkArea = If(start >= 0 AndAlso start + length <= message.Length, New LinkArea(start, length), New LinkArea(0, 0))
        AddHandler link.LinkClicked, Sub() Process.Start(target)
        Dim panel = model.Controls.OfType(Of FlowLayoutPanel)().First()
        Controls.AddRange(New Control() {picture, link, panel})
        ' The buttons go below whichever is taller, the wrapped text or the icon, so a one-line
        ' message still clears the 32 px icon.
        panel.Location = New Point(10, Math.Max(link.Bottom, picture.Bottom) + 15)
        AcceptButton = CType(panel.Controls(panel.Controls.Count - 1), Button)
        ' AddRange moved the panel out of the model's Controls into this form, so disposing the
        ' model leaves the buttons in place here.
        model.Dispose()
    End Sub

    Public Overloads Shared Function Show(ByVal owner As IWin32Window, ByVal message As String, ByVal start As Integer, ByVal length As Integer, ByVal target As String,
                                          ByVal caption As String, ByVal icon As MessageBoxIcon, ByVal buttons As MessageBoxButtons, ByVal width As Integer) As DialogResult
        Using form As New LinkMessageBox(message, start, length, target, caption, icon, buttons, width)
            Return form.ShowDialog(owner)
        End Using
    End Function

End Class
End Namespace
