' Shows a fixed dialog with one OK button, which Enter also presses. The caller sets MailOutNum
' and MailOutAddress before showing it, and the message is built from them when the form appears.
Namespace MailIn
    ''' <summary>
    ''' Tells that the post did not accept the address of an outgoing letter, so the batch is not made.
    ''' </summary>
    Public Class AddressCheckForm
        Inherits Form

        Private ReadOnly _message As New Label With {.Dock = DockStyle.Fill, .Padding = New Padding(12)}

        Public Property MailOutNum As String
        Public Property MailOutAddress As String

        Public Sub New()
            Text = "Проверка адреса"
            FormBorderStyle = FormBorderStyle.FixedDialog
            MinimizeBox = False
            MaximizeBox = False
            ShowInTaskbar = False
            StartPosition = FormStartPosition.CenterParent
            ClientSize = New Size(460, 150)
            Dim okButton As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
            ' The button is added after the Fill label, so the button docks first and takes its
            ' bottom strip. The label then fills the space that remains.
            Controls.Add(_message)
            Controls.Add(okButton)
            AcceptButton = okButton
        End Sub

        Protected Overrides Sub OnShown(ByVal e As EventArgs)
            ' The text is built here rather than in the constructor, so properties set after
            ' construction are shown. An unset property leaves its place in the message empty.
            _message.Text = String.Format("Исходящее № {0}: Почта России не распознала адрес «{1}». Исправьте адрес и сформируйте партию снова.", MailOutNum, MailOutAddress)
            MyBase.OnShown(e)
        End Sub
    End Class
End Namespace
