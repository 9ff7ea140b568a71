Namespace CreditorClaims
Partial Class ManagerEditForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents tbHomeRegion As System.Windows.Forms.TextBox
    Friend WithEvents lblHomeRegion As System.Windows.Forms.Label
    Friend WithEvents lblCorAddress As System.Windows.Forms.Label
    Friend WithEvents cmbManagerGender As System.Windows.Forms.ComboBox
    Friend WithEvents tbManagerEfirRegNum As System.Windows.Forms.TextBox
    Friend WithEvents lblManagerEfirNum As System.Windows.Forms.Label
    Friend WithEvents lblManagerGender As System.Windows.Forms.Label
    Friend WithEvents gbSROInfo As System.Windows.Forms.GroupBox
    Friend WithEvents lblSRO As System.Windows.Forms.Label
    Friend WithEvents pvSROAddress As GALRIRIX.GARTARO.Common.PointValidate
    Friend WithEvents linkSROAddress As System.Windows.Forms.LinkLabel
    Friend WithEvents lblMemberOf As System.Windows.Forms.Label
    Friend WithEvents tbMemberOf As System.Windows.Forms.TextBox
    Friend WithEvents btnPrintEnvelope As System.Windows.Forms.Button
    Friend WithEvents tbShortSRO As System.Windows.Forms.TextBox
    Friend WithEvents lblShortSRO As System.Windows.Forms.Label
    Friend WithEvents tbSROInn As System.Windows.Forms.TextBox
    Friend WithEvents lblSROAddress As System.Windows.Forms.Label
    Friend WithEvents lblSROInn As System.Windows.Forms.Label
    Friend WithEvents tbSROOgrn As System.Windows.Forms.TextBox
    Friend WithEvents tbInn As System.Windows.Forms.TextBox
    Friend WithEvents tbSnils As System.Windows.Forms.MaskedTextBox
    Friend WithEvents lblInn As System.Windows.Forms.Label
    Friend WithEvents lblSnils As System.Windows.Forms.Label
    Friend WithEvents gbAdditionInformation As System.Windows.Forms.GroupBox
    Friend WithEvents tbFax As System.Windows.Forms.TextBox
    Friend WithEvents tbEmail As System.Windows.Forms.TextBox
    Friend WithEvents lblFax As System.Windows.Forms.Label
    Friend WithEvents lblEmail As System.Windows.Forms.Label
    Friend WithEvents tbCell As System.Windows.Forms.TextBox
    Friend WithEvents lblCell As System.Windows.Forms.Label
    Friend WithEvents tbPhone As System.Windows.Forms.TextBox
    Friend WithEvents lblPhone As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents tbPassportGiven As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents tbPassportNumber As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents tbPassportSeries As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents tbMemberNo As System.Windows.Forms.TextBox
    Friend WithEvents lblMemberNo As System.Windows.Forms.Label
    Friend WithEvents gbManagerLegalAddress As System.Windows.Forms.GroupBox
    Friend WithEvents tbLegalAddress As System.Windows.Forms.TextBox
    Friend WithEvents lblLegalAddress As System.Windows.Forms.Label
    Friend WithEvents tbLegalCity As System.Windows.Forms.TextBox
    Friend WithEvents lblLegalCity As System.Windows.Forms.Label
    Friend WithEvents tbLegalIndex As System.Windows.Forms.TextBox
    Friend WithEvents lblLegalIndex As System.Windows.Forms.Label
    Friend WithEvents tbLegalRegion As System.Windows.Forms.TextBox
    Friend WithEvents lblLegalRegion As System.Windows.Forms.Label
    Friend WithEvents linkOpenEfir As System.Windows.Forms.LinkLabel
    Friend WithEvents lblReceptionTime As System.Windows.Forms.Label
    Friend WithEvents lblReceptionTimeEnd As System.Windows.Forms.Label
    Friend WithEvents linkRsitRu As System.Windows.Forms.LinkLabel
    Friend WithEvents linkDatamart As System.Windows.Forms.LinkLabel
End Class
End Namespace
