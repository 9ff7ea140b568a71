Namespace CreditorClaims
Partial Class CreditorClaimForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents DatePicker3 As GALRIRIX.GARTARO.Common.DatePicker
    Friend WithEvents txtExcludeReason As System.Windows.Forms.TextBox
    Friend WithEvents txtExcludeDate As System.Windows.Forms.MaskedTextBox
    Friend WithEvents cbExclude As System.Windows.Forms.CheckBox
    Friend WithEvents txtNote As System.Windows.Forms.TextBox
    Friend WithEvents txtBuildingInfo As System.Windows.Forms.TextBox
    Friend WithEvents txtClaimNo As System.Windows.Forms.TextBox
    Friend WithEvents txtDateIn As System.Windows.Forms.MaskedTextBox
    Friend WithEvents cbInclude As System.Windows.Forms.CheckBox
    Friend WithEvents ctlToolBar As System.Windows.Forms.ToolBar
    Friend WithEvents ctlHistoryGrid As CreditorClaims.ClickEditDataGrid
    Friend WithEvents linkCreditor As GALRIRIX.GARTARO.UIBase.UCObjectPicker
    Friend WithEvents linkBuilding As GALRIRIX.GARTARO.UIBase.Lookup.ListLookup.UCListLookup
    Friend WithEvents lblExcludeReason As System.Windows.Forms.Label
    Friend WithEvents lblExcludeDate As System.Windows.Forms.Label
    Friend WithEvents lblBuildingInfo As System.Windows.Forms.Label
    Friend WithEvents lblCreditor As System.Windows.Forms.Label
    Friend WithEvents lblBuilding As System.Windows.Forms.Label
    Friend WithEvents pvCreditor As GALRIRIX.GARTARO.Common.PointValidate
    Friend WithEvents cbReason As System.Windows.Forms.ComboBox
    Friend WithEvents txtCreditor_no As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtNumberLine As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents chkCreateArch As System.Windows.Forms.CheckBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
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
    Friend WithEvents UcCreditor1 As Global.CreditorControl
    Friend WithEvents lblDateIncludeReason As System.Windows.Forms.Label
    Friend WithEvents txtDateIncludeReason As System.Windows.Forms.MaskedTextBox
    Friend WithEvents lblClaimProcedure As System.Windows.Forms.Label
    Friend WithEvents lblCoOwnersHeading As System.Windows.Forms.Label
    Friend WithEvents lblMainCreditorName As System.Windows.Forms.Label
    Friend WithEvents dateIncludeReason As GALRIRIX.GARTARO.Common.DatePicker
End Class
End Namespace
