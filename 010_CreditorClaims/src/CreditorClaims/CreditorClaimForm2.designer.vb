Namespace CreditorClaims
Partial Class CreditorClaimForm2
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblCreditor As System.Windows.Forms.Label
    Friend WithEvents lblClaimSumRub As System.Windows.Forms.Label
    Friend WithEvents txtPercRate As System.Windows.Forms.TextBox
    Friend WithEvents lblPercRate As System.Windows.Forms.Label
    Friend WithEvents txtPercPeriod As System.Windows.Forms.TextBox
    Friend WithEvents lblPercPeriod As System.Windows.Forms.Label
    Friend WithEvents pvCreditor As GALRIRIX.GARTARO.Common.PointValidate
    Friend WithEvents btnPercCalculate As System.Windows.Forms.Button
    Friend WithEvents lblDay As System.Windows.Forms.Label
    Friend WithEvents cbReason As System.Windows.Forms.ComboBox
    Friend WithEvents txtCreditor_no As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtNumberLine As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents chkCreateArch As System.Windows.Forms.CheckBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtNumberLineNext As System.Windows.Forms.TextBox
    Friend WithEvents lblNumberLineNext As System.Windows.Forms.Label
    Friend WithEvents grpInclude As System.Windows.Forms.GroupBox
    Friend WithEvents grpExclude As System.Windows.Forms.GroupBox
    Friend WithEvents grpArch As System.Windows.Forms.GroupBox
    Friend WithEvents EfrsbMsgLink As System.Windows.Forms.LinkLabel
    Friend WithEvents tbpCoOwners As System.Windows.Forms.TabPage
    Friend WithEvents lstCoOwners As System.Windows.Forms.ListBox
    Friend WithEvents ctlCoOwnersToolbar As System.Windows.Forms.ToolBar
    Friend WithEvents btnAddCoOwner As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnDelCoOwner As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolBarButton5 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbpComment As System.Windows.Forms.TabPage
    Friend WithEvents txtComment As System.Windows.Forms.TextBox
    Friend WithEvents tbpCreditor As System.Windows.Forms.TabPage
    Friend WithEvents linkEditContact As System.Windows.Forms.LinkLabel
    Friend WithEvents UcCreditor1 As CreditorControl
    Friend WithEvents pawnCommitmentElementHost As System.Windows.Forms.Integration.ElementHost
    Friend WithEvents btnAddCurrentCreditorClaim As Button
    Friend WithEvents lblDateIncludeReason As Label
    Friend WithEvents lblClaimProcedure As Label
    Friend WithEvents lblClaimSumKop As Label
    Friend WithEvents txtClaimSumKop As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents dtpClaimDocumentDate As GALRIRIX.GARTARO.Common.DatePicker
    Friend WithEvents txtClaimDocumentNumber As TextBox
    Friend WithEvents lblClaimDocumentDate As Label
    Friend WithEvents lblClaimDocumentNumber As Label
    Friend WithEvents gbClaimReason As GroupBox
    Friend WithEvents btnPenaltiesForm As Button
    Friend WithEvents cmbClaimDocumentType As ComboBox
    Friend WithEvents lblCoOwnersHeading As Label
    Friend WithEvents lblMainCreditorName As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents lblReceiptDate As Label
    Friend WithEvents dtpReceiptDate As GALRIRIX.GARTARO.Common.DatePicker
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents Label3 As Label
    Friend WithEvents linkOpenReasonDoc As LinkLabel
    Friend WithEvents btnExtractFromEGRUL As Button
    Friend WithEvents chbClaimIsNotVote As CheckBox
    Friend WithEvents ToolTipForChbClaimIsNotVote As ToolTip
    Friend WithEvents dataGridInfoAboutCollateralObject As ClickEditDataGrid
    Friend WithEvents dateIncludeReason As GALRIRIX.GARTARO.Common.DatePicker
    Friend WithEvents lblInfoAboutItemInfo As Label
End Class
End Namespace
