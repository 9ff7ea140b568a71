' Edits four message settings on the shared Settings instance: loading the form copies them into
' the controls, and the OK button writes the control values back.
Namespace CreditorClaims
Public Class MessageSettingsForm
    Private Sub FormMessageSettings_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        cbCheckAction.Checked = GALRIRIX.GARTARO.Common.Settings.Instance.ACheckMessageAction
        ' Assigning NumericUpDown.Value throws if the stored day count lies outside the control's
        ' Minimum and Maximum.
        nudDays.Value = GALRIRIX.GARTARO.Common.Settings.Instance.AMessageDays
        cbPerDay.Checked = GALRIRIX.GARTARO.Common.Settings.Instance.ACheckMsgPerDay
        cbCheckGARTARONews.Checked = GALRIRIX.GARTARO.Common.Settings.Instance.ACheckGartaroNews
    End Sub

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        GALRIRIX.GARTARO.Common.Settings.Instance.ACheckMessageAction = cbCheckAction.Checked
        GALRIRIX.GARTARO.Common.Settings.Instance.ACheckGartaroNews = cbCheckGARTARONews.Checked
        ' Convert.ToInt32 on a Decimal rounds half to even, so 2.5 becomes 2.
        GALRIRIX.GARTARO.Common.Settings.Instance.AMessageDays = Convert.ToInt32(nudDays.Value)
        GALRIRIX.GARTARO.Common.Settings.Instance.ACheckMsgPerDay = cbPerDay.Checked
    End Sub
End Class
End Namespace
