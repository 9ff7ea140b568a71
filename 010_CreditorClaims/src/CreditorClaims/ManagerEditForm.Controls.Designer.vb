Namespace CreditorClaims
Partial Class ManagerEditForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents GroupBox9 As System.Windows.Forms.GroupBox
    Friend WithEvents Label37 As System.Windows.Forms.Label
    Friend WithEvents Label38 As System.Windows.Forms.Label
    Friend WithEvents tBoxRussianPostPass As System.Windows.Forms.TextBox
    Friend WithEvents tBoxRussianPostLogin As System.Windows.Forms.TextBox
    Friend WithEvents linkPostSetting As System.Windows.Forms.LinkLabel
    Friend WithEvents Label39 As System.Windows.Forms.Label
    Friend WithEvents tBoxRussianPostToken As System.Windows.Forms.TextBox
    Friend WithEvents linkOpenInsurance As System.Windows.Forms.LinkLabel
    Friend WithEvents linkShowHeaderPreview As System.Windows.Forms.LinkLabel
    Friend WithEvents tabSign As TabPage
    Friend WithEvents gbSignIs As GroupBox
    Friend WithEvents pbManagerSign As PictureBox
    Friend WithEvents linkSignAddHelp As LinkLabel
    Friend WithEvents lblSignIsNotLoaded As Label
    Friend WithEvents linkSignFileAction As LinkLabel
    Friend WithEvents tlpMain As TableLayoutPanel
    Friend WithEvents tlpButtons As TableLayoutPanel
    Friend WithEvents tlpTabPropsGeneral As TableLayoutPanel
    Friend WithEvents tlpTabManagerContactInfo As TableLayoutPanel
    Friend WithEvents tlpCorAddress As TableLayoutPanel
    Friend WithEvents lblReceptionTimeBegin As Label
    Friend WithEvents tlpReceptionTimeBegin As TableLayoutPanel
    Friend WithEvents tlpReceptionTimeEnd As TableLayoutPanel
    Friend WithEvents tlpTabSignature As TableLayoutPanel
    Friend WithEvents tlpManagerInfo As TableLayoutPanel
    Friend WithEvents tlpManagerPhoto As TableLayoutPanel
    Friend WithEvents tlpManagerLegalAddress As TableLayoutPanel
    Friend WithEvents tlpSROInfo As TableLayoutPanel
    Friend WithEvents lblSROOgrn As Label
    Friend WithEvents tlpManagerContactInfo As TableLayoutPanel
    Friend WithEvents tlpManagerHomeAddress As TableLayoutPanel
    Friend WithEvents GroupBoxDordador As System.Windows.Forms.GroupBox
    Friend WithEvents lblDordadorPassword As System.Windows.Forms.Label
    Friend WithEvents tbDordadorPassword As System.Windows.Forms.TextBox
    Friend WithEvents tbDordadorLogin As System.Windows.Forms.TextBox
End Class
End Namespace
