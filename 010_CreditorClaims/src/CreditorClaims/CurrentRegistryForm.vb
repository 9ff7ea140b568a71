' Reads the dialog's checkbox and radio-button choices into public Boolean flags when OK is
' clicked; until then the flags keep their declared defaults.
Imports GALRIRIX.GARTARO.Common.Alert
Imports Xceed.SmartUI
Imports Xceed.SmartUI.Controls

Namespace CreditorClaims
Public Class CurrentRegistryForm
	Inherits Form

  Public	OnlyUnpaidClaims As Boolean = True
  Public	GroupAwardLines As Boolean = True
  Public	ByClaimDate As Boolean = True
  Public	ByProcedure As Boolean = False

  Public Sub New()  

    ' Этот вызов является обязательным для конструктора форм Windows Forms.
    InitializeComponent()

    ' Добавьте код инициализации после вызова InitializeComponent().
    GALRIRIX.GARTARO.Analytics.GoogleAnalytics.Instance.SendScreen(Me.Text)
  End Sub

	Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
		Me.Cursor = Cursors.WaitCursor
		Try
      OnlyUnpaidClaims = chbOnlyNotPayedClaims.Checked
      GroupAwardLines = rbGroupAward.Checked
      ' The procedure-and-date option sets both ByClaimDate and ByProcedure, so both can be True
      ' at once.
      ByClaimDate = (rbClaimDate.Checked OrElse rbClaimProcedureAndDate.Checked)
      ByProcedure = (rbClaimProcedure.Checked OrElse rbClaimProcedureAndDate.Checked)

    Catch ex As Exception
			ShowErrorBox(ex)
			' Setting DialogResult to None keeps a modal dialog open after an error.
			Me.DialogResult = DialogResult.None
		Finally
			Me.Cursor = Cursors.Default
		End Try
	End Sub

End Class
End Namespace
