Namespace MailIn
    ''' <summary>
    ''' Suggestions for a text box: the list drops down when the box is entered or clicked, and a chosen item
    ''' writes its value into the box.
    ''' </summary>
    Public Class AutocompleteMenu
        Implements IDisposable

        Private ReadOnly _menu As New ContextMenuStrip()
        Private _textBox As TextBoxBase

        Public Sub AddMenuItem(ByVal text As String, ByVal value As String)
            _menu.Items.Add(text, Nothing, Sub() If _textBox IsNot Nothing Then _textBox.Text = value)
        End Sub

        Public Sub AttachTextBox(ByVal textBox As TextBoxBase)
            AddHandler textBox.Enter, AddressOf ShowMenu
            AddHandler textBox.Click, AddressOf ShowMenu
        End Sub

        Public Sub DeattachTextBox(ByVal textBox As TextBoxBase)
            RemoveHandler textBox.Enter, AddressOf ShowMenu
            RemoveHandler textBox.Click, AddressOf ShowMenu
            If _textBox Is textBox Then _textBox = Nothing
        End Sub

        Private Sub ShowMenu(ByVal sender As Object, ByVal e As EventArgs)
            _textBox = CType(sender, TextBoxBase)
            _menu.Show(_textBox, New Point(0, _textBox.Height))
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            _menu.Dispose()
        End Sub
    End Class
End Namespace
