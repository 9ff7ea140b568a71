' Modal dialog that shows a cash item amount beside a fixed default description. The amount is
' reformatted as money when it parses as a decimal. OK and Cancel set DialogResult before closing,
' so the caller reads the outcome from it.
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Model

Namespace CreditorClaims
Public Class CashItemDialog

    Private Const LivingWage As String = "Выплата прожиточного минимума"

    Sub New(amount As String)
        ' This call is required by the designer.
        Me.InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        txtAmount.Text = FormatMoney(amount)
        txtDescription.Text = LivingWage
    End Sub

    Private Function FormatMoney(amount As String) As String
        Dim parsed As Decimal = 0

        ' A parsed 1234.5 becomes "1,234.50" with the current culture's separators, while text
        ' that fails to parse, such as "abc", is shown unchanged.
        If Decimal.TryParse(amount, parsed) Then
            Return Format(parsed, "#,###,###,###,##0.00")
        End If

        Return amount

    End Function

    Private Sub ok_click(sender As Object, e As EventArgs) Handles btnOK.Click
        DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub cancel_click(sender As Object, e As EventArgs) Handles btnCancel.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub


End Class
End Namespace
