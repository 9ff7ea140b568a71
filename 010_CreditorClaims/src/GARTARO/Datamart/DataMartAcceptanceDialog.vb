' Shows a consent dialog whose OK button stays disabled until the consent box is ticked, so an OK
' result always comes with IsAcceptDatamart True. The caller reads IsAcceptDatamart after
' ShowDialog.
Namespace gartaro.datamart
''' <summary>Asks the manager's consent to hand the estate's data to the data service; IsAcceptDatamart after OK.</summary>
Public Class DataMartAcceptanceDialog
    Inherits Form

    Private ReadOnly AcceptCheck As New CheckBox With {.Text = "Я согласен на передачу данных на Витрину данных", .AutoSize = True, .Dock = DockStyle.Top, .Padding = New Padding(8)}

    Public Sub New()
        Text = "Витрина данных"
        Global.CreditorClaims.DialogLayout.MakeFixedDialog(Me)
        Dim hint As New Label With {.AutoSize = True, .MaximumSize = New Size(440, 0), .Padding = New Padding(8), .Dock = DockStyle.Top,
            .Text = "Для подготовки имущества к торгам сведения об объектах конкурсной массы передаются на Витрину данных, где их увидят выбранные организаторы торгов."}
        Dim okButton As New Button With {.Text = "ОК", .DialogResult = DialogResult.OK, .Enabled = False}
        ' The OK button's enabled state follows the tick in both directions.
        AddHandler AcceptCheck.CheckedChanged, Sub() okButton.Enabled = AcceptCheck.Checked
        Global.CreditorClaims.DialogLayout.AddButtons(Me, okButton, AcceptCheck, hint)
    End Sub

    Public ReadOnly Property IsAcceptDatamart As Boolean
        Get
            ' The value is read from the live checkbox, so it is meaningful only while the form
            ' object still exists.
            Return AcceptCheck.Checked
        End Get
    End Property
End Class
End Namespace
