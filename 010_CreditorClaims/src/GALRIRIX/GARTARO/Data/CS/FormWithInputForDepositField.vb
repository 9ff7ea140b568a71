Namespace GALRIRIX.GARTARO.Data.CS
''' <summary>
''' Asks which part of a sale's proceeds goes to the deposit account (SummDeposit, at most the
''' sale sum). OK takes the part entered; Ignore ("Без задатка") takes none; Cancel stops.
''' </summary>
Public Class FormWithInputForDepositField
    Inherits Form

    Private ReadOnly _deposit As New NumericUpDown() With {.DecimalPlaces = 2, .ThousandsSeparator = True, .Location = New Point(12, 36), .Width = 200}

    Public ReadOnly Property SummDeposit As Double
        Get
            Return If(DialogResult = DialogResult.Ignore, 0, CDbl(_deposit.Value))
        End Get
    End Property

    Public Sub New(saleSum As Double)
        _deposit.Maximum = CDec(Math.Max(0, saleSum))
        Dim btnOk As New Button() With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(12, 72)}
        Dim btnNone As New Button() With {.Text = "Без задатка", .DialogResult = DialogResult.Ignore, .Location = New Point(93, 72), .Width = 90}
        Dim btnCancel As New Button() With {.Text = "Отмена", .DialogResult = DialogResult.Cancel, .Location = New Point(189, 72)}
        Controls.AddRange(New Control() {New Label() With {.Text = String.Format("Сумма задатка из {0:n}:", saleSum), .Location = New Point(12, 12), .AutoSize = True},
                                         _deposit, btnOk, btnNone, btnCancel})
        AcceptButton = btnOk
        CancelButton = btnCancel
        Text = "Задаток"
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ClientSize = New Size(276, 108)
        StartPosition = FormStartPosition.CenterParent
    End Sub
End Class
End Namespace
