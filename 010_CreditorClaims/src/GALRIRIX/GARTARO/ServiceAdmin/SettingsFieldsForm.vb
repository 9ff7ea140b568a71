' A modal dialog whose caller adds its fields: AddField adds a label and a text box per row. The
' OK button passes Values to the Accept callback in the order the fields were added, and the
' dialog closes only if Accept agrees.
Namespace GALRIRIX.GARTARO.ServiceAdmin
''' <summary>
''' A plain dialog of labelled text fields (the settings window's database connection and rsit.ru
''' data): OK hands the values to Accept, and the dialog closes once Accept takes them.
''' </summary>
Public Class SettingsFieldsForm
    Inherits Form

    Private ReadOnly _fields As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2, .AutoSize = True, .Padding = New Padding(8)}
    Public ReadOnly OkButton As New Button With {.Text = "ОК"}

    ''' <summary>Takes the values in the fields' order; False keeps the dialog open.</summary>
    Public Property Accept As Func(Of String(), Boolean)

    Public Sub New(ByVal caption As String)
        Text = caption
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MaximizeBox = False
        MinimizeBox = False
        ClientSize = New Size(420, 220)
        Dim cancel As New Button With {.Text = "Отмена", .DialogResult = DialogResult.Cancel}
        Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 36}
        buttons.Controls.AddRange({cancel, OkButton})
        Controls.Add(_fields)
        Controls.Add(buttons)
        CancelButton = cancel
        ' OkButton has no DialogResult of its own, so Enter or a click closes the form only
        ' through the handler below, which lets Accept reject the input and keep the dialog open.
        AcceptButton = OkButton
        AddHandler OkButton.Click, Sub()
                                       ' With no Accept set, OK always closes.
                                       If Accept Is Nothing OrElse Accept(Values) Then
                                           DialogResult = DialogResult.OK
                                           Close()
                                       End If
                                   End Sub
    End Sub

    ''' <summary>
    ''' The panel has two columns, so the label and its text box fill one row per call; password
    ''' masks the entry with the system character.
    ''' </summary>
    Public Sub AddField(ByVal caption As String, ByVal value As String, Optional ByVal password As Boolean = False)
        _fields.Controls.Add(New Label With {.Text = caption, .AutoSize = True, .Anchor = AnchorStyles.Left})
        _fields.Controls.Add(New TextBox With {.Text = value, .Width = 240, .UseSystemPasswordChar = password})
    End Sub

    Public ReadOnly Property Fields As TextBox()
        Get
            ' Text boxes come back in the order added, so Values(0) is the first AddField's text,
            ' Values(1) the second's, and so on.
            Return _fields.Controls.OfType(Of TextBox)().ToArray()
        End Get
    End Property

    Public ReadOnly Property Values As String()
        Get
            Return Fields.Select(Function(t) t.Text).ToArray()
        End Get
    End Property

End Class
End Namespace
