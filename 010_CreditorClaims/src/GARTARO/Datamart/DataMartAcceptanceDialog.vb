Namespace gartaro.datamart
''' <summary>Asks the manager's consent to hand the estate's data to the data service; IsAcceptDatamart after OK.</summary>
Public Class DataMartAcceptanceDialog
    Inherits Form

    Private ReadOnly AcceptCheck As New CheckBox With {.Text = "Я согласен на передачу данных на Витрину данных", .AutoSize = True, .Dock = DockStyle.Top, .Padding = New Padding(8)}

    Public Sub New()
        Text = "Витрина данных"
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        AutoSize = True
        AutoSizeMode = AutoSizeMode.GrowAndShrink
        Dim hint As New Label With {.AutoSize = True, .MaximumSize = New Size(440, 0), .Padding = New Padding(8), .Dock = DockStyle.Top,
            .Text = "Для подготовки имущества к торгам сведения об объектах конкурсной массы передаются на Витрину данных, где их увидят выбранные организаторы торгов."}
        Dim okButton As New Button With {.Text = "ОК", .DialogResult = DialogResult.OK, .Enabled = False}
        Dim cancelButton As New Button With {.Text = "Отмена", .DialogResult = DialogResult.Cancel}
        Dim buttons As New FlowLayoutPanel With {.AutoSize = True, .FlowDirection = FlowDirection.RightToLeft, .Dock = DockStyle.Bottom}
        buttons.Controls.AddRange({cancelButton, okButton})
        AddHandler AcceptCheck.CheckedChanged, Sub() okButton.Enabled = AcceptCheck.Checked
        Controls.AddRange({AcceptCheck, hint, buttons})
        AcceptButton = okButton
        CancelButton = cancelButton
    End Sub

    Public ReadOnly Property IsAcceptDatamart As Boolean
        Get
            Return AcceptCheck.Checked
        End Get
    End Property
End Class
End Namespace
