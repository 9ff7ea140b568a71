' A dialog that loads the current user's record and shows its stored auto-exclude living wage
' setting as a combo box index. OK writes the chosen index back to the record and saves it, while
' Cancel closes without saving.
Namespace CreditorClaims
Partial Public Class AutoLivingWageSettingsForm
    Private userDs As GALRIRIX.GARTARO.Data.UserDS = Nothing
    Public Sub New()

        ' Этот вызов является обязательным для Windows Form Designer.
        InitializeComponent()
        cmbSettings.DropDownStyle = Windows.Forms.ComboBoxStyle.DropDownList
        ' Index 2 is the default shown when the user's stored setting is null.
        cmbSettings.SelectedIndex = 2

        userDs = GALRIRIX.GARTARO.Data.BO.UserBO.GetById(Global.CreditorClaims.GartaroState.CurrentUser.Id)

        If Not userDs.User(0).Issettings_auto_exclude_living_wageNull Then
            ' The stored number is used directly as a combo index, so it must fall within the
            ' list's item range.
            cmbSettings.SelectedIndex = userDs.User(0).settings_auto_exclude_living_wage
        End If

        ' Добавьте все инициализирующие действия после вызова InitializeComponent().
    End Sub

    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        ' The selected index itself is what gets stored, so reordering the combo items changes the
        ' meaning of saved values.
        userDs.User(0).settings_auto_exclude_living_wage = CShort(cmbSettings.SelectedIndex)
        GALRIRIX.GARTARO.Data.BO.UserBO.Update(userDs)

        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
End Namespace
