' Declares the controls and state fields of a partial Windows Forms dialog whose tabs hold several
' login and password pairs, home address fields, a photo link, a diploma number and a logo preview
' with scale and header choices. Each control is a Friend WithEvents field, so Handles clauses in
' the class can bind to its events and code in the same assembly can reach it. Protected fields
' hold data sets, a props table, a list of СРО entries and flags for derived forms. Reference
' fields stay Nothing until assigned, and Boolean ones start False.
Imports GALRIRIX.GARTARO.Data
Imports log4net

Namespace CreditorClaims
Partial Public Class ManagerEditForm
    Inherits System.Windows.Forms.Form

    'Является обязательной для конструктора форм Windows Forms
    Private _components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Because these fields are WithEvents, assigning a new control to one detaches its
    ''' Handles-bound handlers from the previous control and attaches them to the new one, while
    ''' setting it to Nothing only detaches them.
    ''' </summary>
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOk As System.Windows.Forms.Button
    ''' <summary>
    ''' One ToolTip instance can carry text for many controls through SetToolTip, so a single
    ''' component can serve every field that needs a validation hint.
    ''' </summary>
    Friend WithEvents ttValidation As System.Windows.Forms.ToolTip
    ''' <summary>
    ''' The two OpenFileDialog fields are separate instances, so each keeps its own Filter, FileName
    ''' and InitialDirectory, and picking a logo does not change the settings used for picking a
    ''' photo.
    ''' </summary>
    Friend WithEvents OpenLogoDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents imgArrows As System.Windows.Forms.ImageList
    Friend WithEvents OpenFotoDialog As System.Windows.Forms.OpenFileDialog
    ''' <summary>
    ''' The declarations that follow come in four sets, each a group box, two labels, a login text
    ''' box and a password text box.
    ''' </summary>
    Friend WithEvents tabAuthData As System.Windows.Forms.TabPage
    Friend WithEvents GroupBoxRsit As System.Windows.Forms.GroupBox
    Friend WithEvents lblRsitPassword As System.Windows.Forms.Label
    Friend WithEvents lblRsitLogin As System.Windows.Forms.Label
    Friend WithEvents tbRsitPassword As System.Windows.Forms.TextBox
    Friend WithEvents tbRsitLogin As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox13 As System.Windows.Forms.GroupBox
    Friend WithEvents Label35 As System.Windows.Forms.Label
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents tBoxArbitrPass As System.Windows.Forms.TextBox
    Friend WithEvents tBoxArbitrLogin As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox12 As System.Windows.Forms.GroupBox
    Friend WithEvents Label34 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents tBoxAnltksPass As System.Windows.Forms.TextBox
    Friend WithEvents tBoxAnltkslogin As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox11 As System.Windows.Forms.GroupBox
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents tBoxEfirPass As System.Windows.Forms.TextBox
    Friend WithEvents tBoxEfirLogin As System.Windows.Forms.TextBox
    Friend WithEvents tabParams As System.Windows.Forms.TabPage
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents lblNewSize As System.Windows.Forms.Label
    Friend WithEvents lblInitSize As System.Windows.Forms.Label
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents lblNewSizePrompt As System.Windows.Forms.Label
    Friend WithEvents lblInitSizePrompt As System.Windows.Forms.Label
    Friend WithEvents pnlPreview As System.Windows.Forms.Panel
    Friend WithEvents pbLogoPreview As System.Windows.Forms.PictureBox
    Friend WithEvents cmbScaleFactors As System.Windows.Forms.ComboBox
    Friend WithEvents lblPreview As System.Windows.Forms.Label
    Friend WithEvents btnLogoSelect As System.Windows.Forms.Button
    Friend WithEvents lblHeader As System.Windows.Forms.Label
    Friend WithEvents cmbHeaders As System.Windows.Forms.ComboBox
    Friend WithEvents btnResetLogo As System.Windows.Forms.Button
    Friend WithEvents tabInfo As System.Windows.Forms.TabPage
    Friend WithEvents tbDiplomaNumber As System.Windows.Forms.TextBox
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents tabPropsGeneral As System.Windows.Forms.TabPage
    Friend WithEvents gbManagerPhoto As System.Windows.Forms.GroupBox
    Friend WithEvents linkManagerPhoto As System.Windows.Forms.LinkLabel
    Friend WithEvents tbMiddleName As System.Windows.Forms.TextBox
    Friend WithEvents tbFirstName As System.Windows.Forms.TextBox
    Friend WithEvents tbLastName As System.Windows.Forms.TextBox
    Friend WithEvents lblMiddleName As System.Windows.Forms.Label
    Friend WithEvents lblFirstName As System.Windows.Forms.Label
    Friend WithEvents lblLastName As System.Windows.Forms.Label
    ''' <summary>
    ''' The five TabPage fields are declared on their own, so code can select or remove a page by
    ''' reference instead of by index in this tab control.
    ''' </summary>
    Friend WithEvents tcProps As System.Windows.Forms.TabControl
    Friend WithEvents tabAddresses As System.Windows.Forms.TabPage
    Friend WithEvents linkCorAddress As System.Windows.Forms.LinkLabel
    Friend WithEvents cmbDefaultAddress As System.Windows.Forms.ComboBox
    Friend WithEvents lblDefaultAddress As System.Windows.Forms.Label
    Friend WithEvents gbManagerHomeAddress As System.Windows.Forms.GroupBox
    Friend WithEvents tbHomeAddress As System.Windows.Forms.TextBox
    Friend WithEvents lblHomeAddress As System.Windows.Forms.Label
    Friend WithEvents tbHomeCity As System.Windows.Forms.TextBox
    Friend WithEvents lblHomeCity As System.Windows.Forms.Label
    Friend WithEvents tbHomeIndex As System.Windows.Forms.TextBox
    Friend WithEvents lblHomeIndex As System.Windows.Forms.Label

    ''' <summary>
    ''' Starts False, and nothing in these declarations sets it.
    ''' </summary>
    Protected IsModified As Boolean

    ''' <summary>
    ''' ManagerData, DocumentData, HeaderData and PropsTable are Nothing until assigned, so any
    ''' member access before that throws NullReferenceException.
    ''' </summary>
    Protected ManagerData As ManagerDS

    Protected DocumentData As DocumentDS

    Protected HeaderData As HeaderDS

    Protected PropsTable As InternalDS.PropsDataTable

    Protected IsCustomer As Boolean

    Protected HasPhoto As Boolean

    ''' <summary>
    ''' Nothing until assigned; its element type comes from the Interop.Probili.efrsb namespace.
    ''' </summary>
    Protected SroList As IList(Of Interop.Probili.efrsb.СРО)

    Private Const PromptInsuranceData As String = "Кликните, чтобы указать данные договора страхования ответственности"

    Private Const ExpiredInsuranceMessage As String = "Истек срок договора страхования ответственности"

    ''' <summary>
    ''' Needs two arguments for {0} and {1}: String.Format given only one throws FormatException,
    ''' while extra arguments are ignored.
    ''' </summary>
    Private Const InsuranceContractFormat As String = "Договор страхования ответственности с {0} {1}"

    ''' <summary>
    ''' Private, unlike the Protected flags above, so derived forms cannot read it directly; it
    ''' starts False.
    ''' </summary>
    Private _hasSign As Boolean

End Class
End Namespace
