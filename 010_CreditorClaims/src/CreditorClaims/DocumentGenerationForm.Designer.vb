Namespace CreditorClaims
Partial Class DocumentGenerationForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents Panel10 As System.Windows.Forms.Panel
    Friend WithEvents Panel11 As System.Windows.Forms.Panel
    Friend WithEvents Panel12 As System.Windows.Forms.Panel
    Friend WithEvents Panel13 As System.Windows.Forms.Panel
    Friend WithEvents Panel14 As System.Windows.Forms.Panel
    Friend WithEvents Panel15 As System.Windows.Forms.Panel
    Friend WithEvents Panel16 As System.Windows.Forms.Panel
    Friend WithEvents Panel17 As System.Windows.Forms.Panel
    Friend WithEvents Panel18 As System.Windows.Forms.Panel
    Friend WithEvents Panel19 As System.Windows.Forms.Panel
    Friend WithEvents Panel20 As System.Windows.Forms.Panel
    Friend WithEvents pnlParams As System.Windows.Forms.Panel
    Friend WithEvents PanelDocs As System.Windows.Forms.Panel
    Friend WithEvents flPanelDocsParams As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents cbCopyFile As System.Windows.Forms.CheckBox
    Friend WithEvents cbMailOut As System.Windows.Forms.CheckBox
    Friend WithEvents tabRecommendation As System.Windows.Forms.TabPage
    Friend WithEvents txtRecomendation As System.Windows.Forms.TextBox
    Friend WithEvents tabReport As System.Windows.Forms.TabPage
    Friend WithEvents Panel24 As System.Windows.Forms.Panel
    Friend WithEvents Panel26 As System.Windows.Forms.Panel
    Friend WithEvents Panel27 As System.Windows.Forms.Panel
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents chkDoneClone As System.Windows.Forms.CheckBox
    Friend WithEvents Panel28 As System.Windows.Forms.Panel
    Friend WithEvents Panel29 As System.Windows.Forms.Panel
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents txtActionReport As System.Windows.Forms.TextBox
    Friend WithEvents tabGeneral As System.Windows.Forms.TabPage
    Friend WithEvents tabDoc As System.Windows.Forms.TabPage

    Friend WithEvents ctlArchiveGrid As ClickEditDataGrid
    Friend WithEvents btnOpenDocument As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnDeleteDocument As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnRenameDocument As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolBarButton4 As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnCreateMailOut As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolBarButton6 As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnCopyDocument As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolBarButton8 As System.Windows.Forms.ToolBarButton
    Friend WithEvents DocumentsList As DocumentChanges
    Friend WithEvents lnkDeadlineMod As System.Windows.Forms.LinkLabel
    Friend WithEvents dpDeadline As GALRIRIX.GARTARO.Common.DatePicker
    Friend WithEvents tipValidation As System.Windows.Forms.ToolTip
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtDate_Done As System.Windows.Forms.TextBox
    Friend WithEvents lblHided As System.Windows.Forms.Label
    Friend WithEvents btnOpen As FormButton
    Friend WithEvents ehDocs As System.Windows.Forms.Integration.ElementHost
    Friend WithEvents ctlParamGrid As GALRIRIX.GARTARO.UIBase.BaseXceedListControl
    Friend WithEvents chkHided As System.Windows.Forms.CheckBox
    Friend WithEvents cbAddManagerSign As CheckBox
    Friend WithEvents dpDate_Done As GALRIRIX.GARTARO.Common.DatePicker
End Class
End Namespace
