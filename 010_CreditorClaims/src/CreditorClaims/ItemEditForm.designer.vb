Namespace CreditorClaims
Partial Class ItemEditForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents comboAppointmentObject As System.Windows.Forms.ComboBox
    Friend WithEvents lblAddressObject As System.Windows.Forms.Label
    Friend WithEvents lblVidRight As System.Windows.Forms.Label
    Friend WithEvents comboVidRight As System.Windows.Forms.ComboBox
    Friend WithEvents lblDateReg As System.Windows.Forms.Label
    Friend WithEvents mtbDateReg As System.Windows.Forms.MaskedTextBox
    Friend WithEvents lblNumberReg As System.Windows.Forms.Label
    Friend WithEvents txtNumberReg As System.Windows.Forms.TextBox
    Friend WithEvents lblFoundationReg As System.Windows.Forms.Label
    Friend WithEvents txtFoundationReg As System.Windows.Forms.TextBox
    Friend WithEvents lblDateRegTerminationRight As System.Windows.Forms.Label
    Friend WithEvents mtbDateRegTerminationRight As System.Windows.Forms.MaskedTextBox
    Friend WithEvents lblRestrictionRight As System.Windows.Forms.Label
    Friend WithEvents comboRestrictionRight As System.Windows.Forms.ComboBox
    Friend WithEvents txtAddressObject As System.Windows.Forms.TextBox
    Friend WithEvents panelRealEstate As System.Windows.Forms.Panel
    Friend WithEvents lblSquareObject As System.Windows.Forms.Label
    Friend WithEvents txtSquareObject As System.Windows.Forms.TextBox
    Friend WithEvents lblSquareObject2 As System.Windows.Forms.Label
    Friend WithEvents dtpDateReg As GALRIRIX.GARTARO.Common.DatePicker
    Friend WithEvents dtpDateRegTerminationRight As GALRIRIX.GARTARO.Common.DatePicker
    Friend WithEvents newPreview As PictureBox
    Friend WithEvents previewHandlerHost As GALRIRIX.GARTARO.Common.CS.UI.DocumentPreview.PreviewHandlerHost
    Friend WithEvents tbOpenFileFolder As ToolBarButton
    Friend WithEvents TabPageForRealEstate As TabPage
    Friend WithEvents biddingPreparationPage As gartaro.datamart.UCExposure
    Friend WithEvents tblBiddingPreparation As TableLayoutPanel
    Friend WithEvents lblRegion As Label
    Friend WithEvents cmbRegion As ComboBox
    Friend WithEvents cbOwnedByMortgagee As CheckBox
    Friend WithEvents pnlRegion As Panel
End Class
End Namespace
