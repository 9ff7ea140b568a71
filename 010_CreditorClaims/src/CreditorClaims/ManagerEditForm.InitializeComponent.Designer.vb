Namespace CreditorClaims
Partial Class ManagerEditForm
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ManagerEditForm))
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.imgArrows = New System.Windows.Forms.ImageList(Me._components)
        Me.ttValidation = New System.Windows.Forms.ToolTip(Me._components)
        Me.OpenLogoDialog = New System.Windows.Forms.OpenFileDialog()
        Me.OpenFotoDialog = New System.Windows.Forms.OpenFileDialog()
        Me.ttPopupHelp = New System.Windows.Forms.ToolTip(Me._components)
        Me.linkOpenInsurance = New System.Windows.Forms.LinkLabel()
        Me.tabAuthData = New System.Windows.Forms.TabPage()
        Me.GroupBox9 = New System.Windows.Forms.GroupBox()
        Me.linkPostSetting = New System.Windows.Forms.LinkLabel()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.tBoxRussianPostToken = New System.Windows.Forms.TextBox()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.tBoxRussianPostPass = New System.Windows.Forms.TextBox()
        Me.tBoxRussianPostLogin = New System.Windows.Forms.TextBox()
        Me.GroupBoxDordador = New System.Windows.Forms.GroupBox()
        Me.linkDordadorRu = New System.Windows.Forms.LinkLabel()
        Me.linkDatamart = New System.Windows.Forms.LinkLabel()
        Me.rbManager = New System.Windows.Forms.RadioButton()
        Me.rbCustomer = New System.Windows.Forms.RadioButton()
        Me.lblDordadorPassword = New System.Windows.Forms.Label()
        Me.lblDordadorLogin = New System.Windows.Forms.Label()
        Me.tbDordadorPassword = New System.Windows.Forms.TextBox()
        Me.tbDordadorLogin = New System.Windows.Forms.TextBox()
        Me.GroupBox13 = New System.Windows.Forms.GroupBox()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.tBoxArbitrPass = New System.Windows.Forms.TextBox()
        Me.tBoxArbitrLogin = New System.Windows.Forms.TextBox()
        Me.GroupBox12 = New System.Windows.Forms.GroupBox()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.tBoxAnltksPass = New System.Windows.Forms.TextBox()
        Me.tBoxAnltkslogin = New System.Windows.Forms.TextBox()
        Me.GroupBox11 = New System.Windows.Forms.GroupBox()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.tBoxEfirPass = New System.Windows.Forms.TextBox()
        Me.tBoxEfirLogin = New System.Windows.Forms.TextBox()
        Me.tabParams = New System.Windows.Forms.TabPage()
        Me.linkShowHeaderPreview = New System.Windows.Forms.LinkLabel()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.lblNewSize = New System.Windows.Forms.Label()
        Me.lblInitSize = New System.Windows.Forms.Label()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.lblNewSizePrompt = New System.Windows.Forms.Label()
        Me.lblInitSizePrompt = New System.Windows.Forms.Label()
        Me.pnlPreview = New System.Windows.Forms.Panel()
        Me.pbLogoPreview = New System.Windows.Forms.PictureBox()
        Me.cmbScaleFactors = New System.Windows.Forms.ComboBox()
        Me.lblPreview = New System.Windows.Forms.Label()
        Me.btnLogoSelect = New System.Windows.Forms.Button()
        Me.lblHeader = New System.Windows.Forms.Label()
        Me.cmbHeaders = New System.Windows.Forms.ComboBox()
        Me.btnResetLogo = New System.Windows.Forms.Button()
        Me.tabInfo = New System.Windows.Forms.TabPage()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.tbPassportGiven = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.tbPassportNumber = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.tbPassportSeries = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.tbDiplomaNumber = New System.Windows.Forms.TextBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.tabPropsGeneral = New System.Windows.Forms.TabPage()
        Me.tlpTabPropsGeneral = New System.Windows.Forms.TableLayoutPanel()
        Me.gbManagerLegalAddress = New System.Windows.Forms.GroupBox()
        Me.tlpManagerLegalAddress = New System.Windows.Forms.TableLayoutPanel()
        Me.tbLegalAddress = New System.Windows.Forms.TextBox()
        Me.lblLegalAddress = New System.Windows.Forms.Label()
        Me.tbLegalCity = New System.Windows.Forms.TextBox()
        Me.tbLegalRegion = New System.Windows.Forms.TextBox()
        Me.lblLegalIndex = New System.Windows.Forms.Label()
        Me.lblLegalCity = New System.Windows.Forms.Label()
        Me.tbLegalIndex = New System.Windows.Forms.TextBox()
        Me.lblLegalRegion = New System.Windows.Forms.Label()
        Me.gbSROInfo = New System.Windows.Forms.GroupBox()
        Me.tlpSROInfo = New System.Windows.Forms.TableLayoutPanel()
        Me.lblSROOgrn = New System.Windows.Forms.Label()
        Me.tbShortSRO = New System.Windows.Forms.TextBox()
        Me.tbSROOgrn = New System.Windows.Forms.TextBox()
        Me.lblShortSRO = New System.Windows.Forms.Label()
        Me.tbMemberOf = New System.Windows.Forms.TextBox()
        Me.cmbSRO = New System.Windows.Forms.ComboBox()
        Me.lblMemberNo = New System.Windows.Forms.Label()
        Me.tbMemberNo = New System.Windows.Forms.TextBox()
        Me.lblSRO = New System.Windows.Forms.Label()
        Me.linkSROAddress = New System.Windows.Forms.LinkLabel()
        Me.lblMemberOf = New System.Windows.Forms.Label()
        Me.lblSROInn = New System.Windows.Forms.Label()
        Me.lblSROAddress = New System.Windows.Forms.Label()
        Me.pvSROAddress = New GALRIRIX.GARTARO.Common.PointValidate()
        Me.tbSROInn = New System.Windows.Forms.TextBox()
        Me.btnPrintEnvelope = New System.Windows.Forms.Button()
        Me.tlpManagerInfo = New System.Windows.Forms.TableLayoutPanel()
        Me.linkOpenEfir = New System.Windows.Forms.LinkLabel()
        Me.gbManagerPhoto = New System.Windows.Forms.GroupBox()
        Me.tlpManagerPhoto = New System.Windows.Forms.TableLayoutPanel()
        Me.linkManagerPhoto = New System.Windows.Forms.LinkLabel()
        Me.pbManagerPhoto = New System.Windows.Forms.PictureBox()
        Me.tbManagerEfirRegNum = New System.Windows.Forms.TextBox()
        Me.cmbManagerGender = New System.Windows.Forms.ComboBox()
        Me.tbMiddleName = New System.Windows.Forms.TextBox()
        Me.lblLastName = New System.Windows.Forms.Label()
        Me.lblManagerEfirNum = New System.Windows.Forms.Label()
        Me.lblInn = New System.Windows.Forms.Label()
        Me.tbInn = New System.Windows.Forms.TextBox()
        Me.tbSnils = New System.Windows.Forms.MaskedTextBox()
        Me.lblManagerGender = New System.Windows.Forms.Label()
        Me.lblMiddleName = New System.Windows.Forms.Label()
        Me.lblFirstName = New System.Windows.Forms.Label()
        Me.lblSnils = New System.Windows.Forms.Label()
        Me.tbLastName = New System.Windows.Forms.TextBox()
        Me.tbFirstName = New System.Windows.Forms.TextBox()
        Me.tcProps = New System.Windows.Forms.TabControl()
        Me.tabAddresses = New System.Windows.Forms.TabPage()
        Me.tlpTabManagerContactInfo = New System.Windows.Forms.TableLayoutPanel()
        Me.gbManagerHomeAddress = New System.Windows.Forms.GroupBox()
        Me.tlpManagerHomeAddress = New System.Windows.Forms.TableLayoutPanel()
        Me.tbHomeIndex = New System.Windows.Forms.TextBox()
        Me.tbHomeAddress = New System.Windows.Forms.TextBox()
        Me.tbHomeRegion = New System.Windows.Forms.TextBox()
        Me.tbHomeCity = New System.Windows.Forms.TextBox()
        Me.lblHomeRegion = New System.Windows.Forms.Label()
        Me.lblHomeAddress = New System.Windows.Forms.Label()
        Me.lblHomeIndex = New System.Windows.Forms.Label()
        Me.lblHomeCity = New System.Windows.Forms.Label()
        Me.gbAdditionInformation = New System.Windows.Forms.GroupBox()
        Me.tlpManagerContactInfo = New System.Windows.Forms.TableLayoutPanel()
        Me.tbEmail = New System.Windows.Forms.TextBox()
        Me.lblEmail = New System.Windows.Forms.Label()
        Me.tbCell = New System.Windows.Forms.TextBox()
        Me.tbFax = New System.Windows.Forms.TextBox()
        Me.lblPhone = New System.Windows.Forms.Label()
        Me.lblFax = New System.Windows.Forms.Label()
        Me.tbPhone = New System.Windows.Forms.TextBox()
        Me.lblCell = New System.Windows.Forms.Label()
        Me.tlpCorAddress = New System.Windows.Forms.TableLayoutPanel()
        Me.cmbDefaultAddress = New System.Windows.Forms.ComboBox()
        Me.tlpReceptionTimeEnd = New System.Windows.Forms.TableLayoutPanel()
        Me.tbReceptionTimeEnd = New System.Windows.Forms.TextBox()
        Me.dtpReceptionTimeEnd = New System.Windows.Forms.DateTimePicker()
        Me.tlpReceptionTimeBegin = New System.Windows.Forms.TableLayoutPanel()
        Me.tbReceptionTimeBegin = New System.Windows.Forms.TextBox()
        Me.dtpReceptionTimeBegin = New System.Windows.Forms.DateTimePicker()
        Me.lblReceptionTimeEnd = New System.Windows.Forms.Label()
        Me.lblReceptionTime = New System.Windows.Forms.Label()
        Me.lblReceptionTimeBegin = New System.Windows.Forms.Label()
        Me.lblDefaultAddress = New System.Windows.Forms.Label()
        Me.lblCorAddress = New System.Windows.Forms.Label()
        Me.linkCorAddress = New System.Windows.Forms.LinkLabel()
        Me.tabSign = New System.Windows.Forms.TabPage()
        Me.tlpTabSignature = New System.Windows.Forms.TableLayoutPanel()
        Me.gbSignIs = New System.Windows.Forms.GroupBox()
        Me.lblSignIsNotLoaded = New System.Windows.Forms.Label()
        Me.pbManagerSign = New System.Windows.Forms.PictureBox()
        Me.linkSignAddHelp = New System.Windows.Forms.LinkLabel()
        Me.linkSignFileAction = New System.Windows.Forms.LinkLabel()
        Me.tlpMain = New System.Windows.Forms.TableLayoutPanel()
        Me.tlpButtons = New System.Windows.Forms.TableLayoutPanel()
        Me.tabAuthData.SuspendLayout()
        Me.GroupBox9.SuspendLayout()
        Me.GroupBoxDordador.SuspendLayout()
        Me.GroupBox13.SuspendLayout()
        Me.GroupBox12.SuspendLayout()
        Me.GroupBox11.SuspendLayout()
        Me.tabParams.SuspendLayout()
        Me.pnlPreview.SuspendLayout()
        CType(Me.pbLogoPreview, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabInfo.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.tabPropsGeneral.SuspendLayout()
        Me.tlpTabPropsGeneral.SuspendLayout()
        Me.gbManagerLegalAddress.SuspendLayout()
        Me.tlpManagerLegalAddress.SuspendLayout()
        Me.gbSROInfo.SuspendLayout()
        Me.tlpSROInfo.SuspendLayout()
        Me.tlpManagerInfo.SuspendLayout()
        Me.gbManagerPhoto.SuspendLayout()
        Me.tlpManagerPhoto.SuspendLayout()
        CType(Me.pbManagerPhoto, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tcProps.SuspendLayout()
        Me.tabAddresses.SuspendLayout()
        Me.tlpTabManagerContactInfo.SuspendLayout()
        Me.gbManagerHomeAddress.SuspendLayout()
        Me.tlpManagerHomeAddress.SuspendLayout()
        Me.gbAdditionInformation.SuspendLayout()
        Me.tlpManagerContactInfo.SuspendLayout()
        Me.tlpCorAddress.SuspendLayout()
        Me.tlpReceptionTimeEnd.SuspendLayout()
        Me.tlpReceptionTimeBegin.SuspendLayout()
        Me.tabSign.SuspendLayout()
        Me.tlpTabSignature.SuspendLayout()
        Me.gbSignIs.SuspendLayout()
        CType(Me.pbManagerSign, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tlpMain.SuspendLayout()
        Me.tlpButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(573, 5)
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(5, 5, 15, 5)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 24)
        Me.btnCancel.TabIndex = 12
        Me.btnCancel.Text = "Отмена"
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOk.Location = New System.Drawing.Point(467, 5)
        Me.btnOk.Margin = New System.Windows.Forms.Padding(5)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(96, 24)
        Me.btnOk.TabIndex = 11
        Me.btnOk.Text = "ОК"
        '
        'imgArrows
        '
        Me.imgArrows.ImageStream = CType(resources.GetObject("imgArrows.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgArrows.TransparentColor = System.Drawing.Color.Transparent
        Me.imgArrows.Images.SetKeyName(0, "")
        Me.imgArrows.Images.SetKeyName(1, "")
        '
        'ttValidation
        '
        Me.ttValidation.AutoPopDelay = 5000
        Me.ttValidation.InitialDelay = 500
        Me.ttValidation.ReshowDelay = 500
        '
        'OpenLogoDialog
        '
        Me.OpenLogoDialog.Filter = "Графические файлы (*.gif;*.jpg;*.png)|*.gif;*.jpg;*.png"
        '
        'OpenFotoDialog
        '
        Me.OpenFotoDialog.Filter = "Графические файлы (*.gif;*.jpg;*.png;*.bmp)|*.gif;*.jpg;*.png;*.bmp"
        '
        'linkOpenInsurance
        '
        Me.linkOpenInsurance.AutoEllipsis = True
        Me.linkOpenInsurance.AutoSize = True
        Me.linkOpenInsurance.LinkArea = New System.Windows.Forms.LinkArea(0, 700)
        Me.linkOpenInsurance.Location = New System.Drawing.Point(6, 137)
        Me.linkOpenInsurance.MaximumSize = New System.Drawing.Size(635, 18)
        Me.linkOpenInsurance.Name = "linkOpenInsurance"
        Me.linkOpenInsurance.Size = New System.Drawing.Size(397, 18)
        Me.linkOpenInsurance.TabIndex = 0
        Me.linkOpenInsurance.TabStop = True
        Me.linkOpenInsurance.Text = "Кликните, чтобы указать данные догворора страхования ответственности."
        Me.linkOpenInsurance.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ttPopupHelp.SetToolTip(Me.linkOpenInsurance, "Кликните, чтобы указать данные догворора страхования ответственности.")
        Me.linkOpenInsurance.UseCompatibleTextRendering = True
        '
        'tabAuthData
        '
        Me.tabAuthData.BackColor = System.Drawing.SystemColors.Control
        Me.tabAuthData.Controls.Add(Me.GroupBox9)
        Me.tabAuthData.Controls.Add(Me.GroupBoxDordador)
        Me.tabAuthData.Controls.Add(Me.GroupBox13)
        Me.tabAuthData.Controls.Add(Me.GroupBox12)
        Me.tabAuthData.Controls.Add(Me.GroupBox11)
        Me.tabAuthData.Location = New System.Drawing.Point(4, 24)
        Me.tabAuthData.Margin = New System.Windows.Forms.Padding(0)
        Me.tabAuthData.Name = "tabAuthData"
        Me.tabAuthData.Size = New System.Drawing.Size(676, 409)
        Me.tabAuthData.TabIndex = 4
        Me.tabAuthData.Text = "Учетные данные"
        '
        'GroupBox9
        '
        Me.GroupBox9.Controls.Add(Me.linkPostSetting)
        Me.GroupBox9.Controls.Add(Me.Label39)
        Me.GroupBox9.Controls.Add(Me.tBoxRussianPostToken)
        Me.GroupBox9.Controls.Add(Me.Label37)
        Me.GroupBox9.Controls.Add(Me.Label38)
        Me.GroupBox9.Controls.Add(Me.tBoxRussianPostPass)
        Me.GroupBox9.Controls.Add(Me.tBoxRussianPostLogin)
        Me.GroupBox9.Location = New System.Drawing.Point(365, 23)
        Me.GroupBox9.Name = "GroupBox9"
        Me.GroupBox9.Size = New System.Drawing.Size(263, 122)
        Me.GroupBox9.TabIndex = 5
        Me.GroupBox9.TabStop = False
        Me.GroupBox9.Text = "Почта России"
        '
        'linkPostSetting
        '
        Me.linkPostSetting.AutoSize = True
        Me.linkPostSetting.Location = New System.Drawing.Point(57, 98)
        Me.linkPostSetting.Name = "linkPostSetting"
        Me.linkPostSetting.Size = New System.Drawing.Size(69, 13)
        Me.linkPostSetting.TabIndex = 28
        Me.linkPostSetting.TabStop = True
        Me.linkPostSetting.Text = "Как узнать?"
        '
        'Label39
        '
        Me.Label39.AutoSize = True
        Me.Label39.Location = New System.Drawing.Point(6, 78)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(41, 13)
        Me.Label39.TabIndex = 27
        Me.Label39.Text = "Токен:"
        '
        'tBoxRussianPostToken
        '
        Me.tBoxRussianPostToken.Location = New System.Drawing.Point(58, 75)
        Me.tBoxRussianPostToken.Name = "tBoxRussianPostToken"
        Me.tBoxRussianPostToken.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.tBoxRussianPostToken.Size = New System.Drawing.Size(199, 21)
        Me.tBoxRussianPostToken.TabIndex = 3
        '
        'Label37
        '
        Me.Label37.AutoSize = True
        Me.Label37.Location = New System.Drawing.Point(6, 51)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(48, 13)
        Me.Label37.TabIndex = 25
        Me.Label37.Text = "Пароль:"
        '
        'Label38
        '
        Me.Label38.AutoSize = True
        Me.Label38.Location = New System.Drawing.Point(6, 25)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(41, 13)
        Me.Label38.TabIndex = 25
        Me.Label38.Text = "Логин:"
        '
        'tBoxRussianPostPass
        '
        Me.tBoxRussianPostPass.Location = New System.Drawing.Point(58, 48)
        Me.tBoxRussianPostPass.Name = "tBoxRussianPostPass"
        Me.tBoxRussianPostPass.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.tBoxRussianPostPass.Size = New System.Drawing.Size(199, 21)
        Me.tBoxRussianPostPass.TabIndex = 2
        '
        'tBoxRussianPostLogin
        '
        Me.tBoxRussianPostLogin.Location = New System.Drawing.Point(58, 22)
        Me.tBoxRussianPostLogin.Name = "tBoxRussianPostLogin"
        Me.tBoxRussianPostLogin.Size = New System.Drawing.Size(199, 21)
        Me.tBoxRussianPostLogin.TabIndex = 1
        '
        'GroupBoxDordador
        '
        Me.GroupBoxDordador.Controls.Add(Me.linkDordadorRu)
        Me.GroupBoxDordador.Controls.Add(Me.linkDatamart)
        Me.GroupBoxDordador.Controls.Add(Me.rbManager)
        Me.GroupBoxDordador.Controls.Add(Me.rbCustomer)
        Me.GroupBoxDordador.Controls.Add(Me.lblDordadorPassword)
        Me.GroupBoxDordador.Controls.Add(Me.lblDordadorLogin)
        Me.GroupBoxDordador.Controls.Add(Me.tbDordadorPassword)
        Me.GroupBoxDordador.Controls.Add(Me.tbDordadorLogin)
        Me.GroupBoxDordador.Location = New System.Drawing.Point(21, 296)
        Me.GroupBoxDordador.Name = "GroupBoxDordador"
        Me.GroupBoxDordador.Size = New System.Drawing.Size(624, 75)
        Me.GroupBoxDordador.TabIndex = 4
        Me.GroupBoxDordador.TabStop = False
        Me.GroupBoxDordador.Text = "Витрина данных ПАУ"
        '
        'linkDordadorRu
        '
        Me.linkDordadorRu.AutoSize = True
        Me.linkDordadorRu.Location = New System.Drawing.Point(505, 28)
        Me.linkDordadorRu.Name = "linkDordadorRu"
        Me.linkDordadorRu.Size = New System.Drawing.Size(102, 13)
        Me.linkDordadorRu.TabIndex = 20
        Me.linkDordadorRu.TabStop = True
        Me.linkDordadorRu.Text = "кабинета на portal.example"
        '
        'linkDatamart
        '
        Me.linkDatamart.AutoSize = True
        Me.linkDatamart.Location = New System.Drawing.Point(496, 54)
        Me.linkDatamart.Name = "linkDatamart"
        Me.linkDatamart.Size = New System.Drawing.Size(115, 13)
        Me.linkDatamart.TabIndex = 21
        Me.linkDatamart.TabStop = True
        Me.linkDatamart.Text = "Витрине данных ПАУ"
        '
        'rbManager
        '
        Me.rbManager.AutoSize = True
        Me.rbManager.Location = New System.Drawing.Point(273, 52)
        Me.rbManager.Name = "rbManager"
        Me.rbManager.Size = New System.Drawing.Size(221, 17)
        Me.rbManager.TabIndex = 19
        Me.rbManager.Tag = "mng:_"
        Me.rbManager.Text = "Войти как АУ с паролем, выданным на"
        Me.rbManager.UseVisualStyleBackColor = True
        '
        'rbCustomer
        '
        Me.rbCustomer.AutoSize = True
        Me.rbCustomer.Checked = True
        Me.rbCustomer.Location = New System.Drawing.Point(273, 26)
        Me.rbCustomer.Name = "rbCustomer"
        Me.rbCustomer.Size = New System.Drawing.Size(231, 17)
        Me.rbCustomer.TabIndex = 18
        Me.rbCustomer.TabStop = True
        Me.rbCustomer.Tag = "cst:_"
        Me.rbCustomer.Text = "Войти как покупатель ПАУ с паролем от"
        Me.rbCustomer.UseVisualStyleBackColor = True
        '
        'lblDordadorPassword
        '
        Me.lblDordadorPassword.AutoSize = True
        Me.lblDordadorPassword.Location = New System.Drawing.Point(6, 51)
        Me.lblDordadorPassword.Name = "lblDordadorPassword"
        Me.lblDordadorPassword.Size = New System.Drawing.Size(48, 13)
        Me.lblDordadorPassword.TabIndex = 0
        Me.lblDordadorPassword.Text = "Пароль:"
        '
        'lblDordadorLogin
        '
        Me.lblDordadorLogin.AutoSize = True
        Me.lblDordadorLogin.Location = New System.Drawing.Point(7, 25)
        Me.lblDordadorLogin.Name = "lblDordadorLogin"
        Me.lblDordadorLogin.Size = New System.Drawing.Size(41, 13)
        Me.lblDordadorLogin.TabIndex = 0
        Me.lblDordadorLogin.Text = "Логин:"
        '
        'tbDordadorPassword
        '
        Me.tbDordadorPassword.Location = New System.Drawing.Point(54, 48)
        Me.tbDordadorPassword.MaxLength = 50
        Me.tbDordadorPassword.Name = "tbDordadorPassword"
        Me.tbDordadorPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.tbDordadorPassword.Size = New System.Drawing.Size(203, 21)
        Me.tbDordadorPassword.TabIndex = 2
        '
        'tbDordadorLogin
        '
        Me.tbDordadorLogin.Location = New System.Drawing.Point(54, 22)
        Me.tbDordadorLogin.MaxLength = 50
        Me.tbDordadorLogin.Name = "tbDordadorLogin"
        Me.tbDordadorLogin.Size = New System.Drawing.Size(203, 21)
        Me.tbDordadorLogin.TabIndex = 1
        '
        'GroupBox13
        '
        Me.GroupBox13.Controls.Add(Me.Label35)
        Me.GroupBox13.Controls.Add(Me.Label31)
        Me.GroupBox13.Controls.Add(Me.tBoxArbitrPass)
        Me.GroupBox13.Controls.Add(Me.tBoxArbitrLogin)
        Me.GroupBox13.Location = New System.Drawing.Point(21, 205)
        Me.GroupBox13.Name = "GroupBox13"
        Me.GroupBox13.Size = New System.Drawing.Size(263, 75)
        Me.GroupBox13.TabIndex = 3
        Me.GroupBox13.TabStop = False
        Me.GroupBox13.Text = "Арбитр"
        '
        'Label35
        '
        Me.Label35.AutoSize = True
        Me.Label35.Location = New System.Drawing.Point(6, 51)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(48, 13)
        Me.Label35.TabIndex = 26
        Me.Label35.Text = "Пароль:"
        '
        'Label31
        '
        Me.Label31.AutoSize = True
        Me.Label31.Location = New System.Drawing.Point(7, 25)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(41, 13)
        Me.Label31.TabIndex = 27
        Me.Label31.Text = "Логин:"
        '
        'tBoxArbitrPass
        '
        Me.tBoxArbitrPass.Location = New System.Drawing.Point(54, 48)
        Me.tBoxArbitrPass.Name = "tBoxArbitrPass"
        Me.tBoxArbitrPass.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.tBoxArbitrPass.Size = New System.Drawing.Size(203, 21)
        Me.tBoxArbitrPass.TabIndex = 2
        '
        'tBoxArbitrLogin
        '
        Me.tBoxArbitrLogin.Location = New System.Drawing.Point(54, 22)
        Me.tBoxArbitrLogin.Name = "tBoxArbitrLogin"
        Me.tBoxArbitrLogin.Size = New System.Drawing.Size(203, 21)
        Me.tBoxArbitrLogin.TabIndex = 1
        '
        'GroupBox12
        '
        Me.GroupBox12.Controls.Add(Me.Label34)
        Me.GroupBox12.Controls.Add(Me.Label16)
        Me.GroupBox12.Controls.Add(Me.tBoxAnltksPass)
        Me.GroupBox12.Controls.Add(Me.tBoxAnltkslogin)
        Me.GroupBox12.Location = New System.Drawing.Point(21, 114)
        Me.GroupBox12.Name = "GroupBox12"
        Me.GroupBox12.Size = New System.Drawing.Size(263, 74)
        Me.GroupBox12.TabIndex = 2
        Me.GroupBox12.TabStop = False
        Me.GroupBox12.Text = "Аналитикс"
        '
        'Label34
        '
        Me.Label34.AutoSize = True
        Me.Label34.Location = New System.Drawing.Point(6, 51)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(48, 13)
        Me.Label34.TabIndex = 26
        Me.Label34.Text = "Пароль:"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(6, 25)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(41, 13)
        Me.Label16.TabIndex = 26
        Me.Label16.Text = "Логин:"
        '
        'tBoxAnltksPass
        '
        Me.tBoxAnltksPass.Location = New System.Drawing.Point(58, 48)
        Me.tBoxAnltksPass.Name = "tBoxAnltksPass"
        Me.tBoxAnltksPass.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.tBoxAnltksPass.Size = New System.Drawing.Size(199, 21)
        Me.tBoxAnltksPass.TabIndex = 2
        '
        'tBoxAnltkslogin
        '
        Me.tBoxAnltkslogin.Location = New System.Drawing.Point(58, 22)
        Me.tBoxAnltkslogin.Name = "tBoxAnltkslogin"
        Me.tBoxAnltkslogin.Size = New System.Drawing.Size(199, 21)
        Me.tBoxAnltkslogin.TabIndex = 1
        '
        'GroupBox11
        '
        Me.GroupBox11.Controls.Add(Me.Label33)
        Me.GroupBox11.Controls.Add(Me.Label4)
        Me.GroupBox11.Controls.Add(Me.tBoxEfirPass)
        Me.GroupBox11.Controls.Add(Me.tBoxEfirLogin)
        Me.GroupBox11.Location = New System.Drawing.Point(21, 23)
        Me.GroupBox11.Name = "GroupBox11"
        Me.GroupBox11.Size = New System.Drawing.Size(263, 74)
        Me.GroupBox11.TabIndex = 1
        Me.GroupBox11.TabStop = False
        Me.GroupBox11.Text = "ЕФРСБ"
        '
        'Label33
        '
        Me.Label33.AutoSize = True
        Me.Label33.Location = New System.Drawing.Point(6, 51)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(48, 13)
        Me.Label33.TabIndex = 25
        Me.Label33.Text = "Пароль:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(6, 25)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(41, 13)
        Me.Label4.TabIndex = 25
        Me.Label4.Text = "Логин:"
        '
        'tBoxEfirPass
        '
        Me.tBoxEfirPass.Location = New System.Drawing.Point(58, 48)
        Me.tBoxEfirPass.Name = "tBoxEfirPass"
        Me.tBoxEfirPass.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.tBoxEfirPass.Size = New System.Drawing.Size(199, 21)
        Me.tBoxEfirPass.TabIndex = 2
        '
        'tBoxEfirLogin
        '
        Me.tBoxEfirLogin.Location = New System.Drawing.Point(58, 22)
        Me.tBoxEfirLogin.Name = "tBoxEfirLogin"
        Me.tBoxEfirLogin.Size = New System.Drawing.Size(199, 21)
        Me.tBoxEfirLogin.TabIndex = 1
        '
        'tabParams
        '
        Me.tabParams.Controls.Add(Me.linkShowHeaderPreview)
        Me.tabParams.Controls.Add(Me.Label28)
        Me.tabParams.Controls.Add(Me.GroupBox5)
        Me.tabParams.Controls.Add(Me.Label27)
        Me.tabParams.Controls.Add(Me.lblNewSize)
        Me.tabParams.Controls.Add(Me.lblInitSize)
        Me.tabParams.Controls.Add(Me.Label26)
        Me.tabParams.Controls.Add(Me.lblNewSizePrompt)
        Me.tabParams.Controls.Add(Me.lblInitSizePrompt)
        Me.tabParams.Controls.Add(Me.pnlPreview)
        Me.tabParams.Controls.Add(Me.cmbScaleFactors)
        Me.tabParams.Controls.Add(Me.lblPreview)
        Me.tabParams.Controls.Add(Me.btnLogoSelect)
        Me.tabParams.Controls.Add(Me.lblHeader)
        Me.tabParams.Controls.Add(Me.cmbHeaders)
        Me.tabParams.Controls.Add(Me.btnResetLogo)
        Me.tabParams.Location = New System.Drawing.Point(4, 24)
        Me.tabParams.Margin = New System.Windows.Forms.Padding(0)
        Me.tabParams.Name = "tabParams"
        Me.tabParams.Size = New System.Drawing.Size(676, 409)
        Me.tabParams.TabIndex = 2
        Me.tabParams.Text = " Заголовок и логотип "
        '
        'linkShowHeaderPreview
        '
        Me.linkShowHeaderPreview.AutoSize = True
        Me.linkShowHeaderPreview.Location = New System.Drawing.Point(301, 12)
        Me.linkShowHeaderPreview.Name = "linkShowHeaderPreview"
        Me.linkShowHeaderPreview.Size = New System.Drawing.Size(92, 13)
        Me.linkShowHeaderPreview.TabIndex = 14
        Me.linkShowHeaderPreview.TabStop = True
        Me.linkShowHeaderPreview.Text = "Предпросмотр..."
        Me.linkShowHeaderPreview.Visible = False
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label28.Location = New System.Drawing.Point(12, 36)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(58, 13)
        Me.Label28.TabIndex = 3
        Me.Label28.Text = "Логотип "
        '
        'GroupBox5
        '
        Me.GroupBox5.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox5.Location = New System.Drawing.Point(12, 37)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(632, 8)
        Me.GroupBox5.TabIndex = 2
        Me.GroupBox5.TabStop = False
        '
        'Label27
        '
        Me.Label27.ForeColor = System.Drawing.SystemColors.GrayText
        Me.Label27.Location = New System.Drawing.Point(533, 356)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(112, 16)
        Me.Label27.TabIndex = 0
        Me.Label27.Text = "от 10 до 500%"
        Me.Label27.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblNewSize
        '
        Me.lblNewSize.Location = New System.Drawing.Point(176, 352)
        Me.lblNewSize.Name = "lblNewSize"
        Me.lblNewSize.Size = New System.Drawing.Size(168, 16)
        Me.lblNewSize.TabIndex = 12
        '
        'lblInitSize
        '
        Me.lblInitSize.Location = New System.Drawing.Point(176, 332)
        Me.lblInitSize.Name = "lblInitSize"
        Me.lblInitSize.Size = New System.Drawing.Size(168, 16)
        Me.lblInitSize.TabIndex = 10
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Location = New System.Drawing.Point(513, 336)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(56, 13)
        Me.Label26.TabIndex = 13
        Me.Label26.Text = "Масштаб:"
        Me.Label26.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblNewSizePrompt
        '
        Me.lblNewSizePrompt.AutoSize = True
        Me.lblNewSizePrompt.Location = New System.Drawing.Point(12, 352)
        Me.lblNewSizePrompt.Name = "lblNewSizePrompt"
        Me.lblNewSizePrompt.Size = New System.Drawing.Size(113, 13)
        Me.lblNewSizePrompt.TabIndex = 11
        Me.lblNewSizePrompt.Text = "Размер в документе:"
        Me.lblNewSizePrompt.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblInitSizePrompt
        '
        Me.lblInitSizePrompt.AutoSize = True
        Me.lblInitSizePrompt.Location = New System.Drawing.Point(12, 332)
        Me.lblInitSizePrompt.Name = "lblInitSizePrompt"
        Me.lblInitSizePrompt.Size = New System.Drawing.Size(124, 13)
        Me.lblInitSizePrompt.TabIndex = 9
        Me.lblInitSizePrompt.Text = "Оригинальный размер:"
        Me.lblInitSizePrompt.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pnlPreview
        '
        Me.pnlPreview.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.pnlPreview.AutoScroll = True
        Me.pnlPreview.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlPreview.Controls.Add(Me.pbLogoPreview)
        Me.pnlPreview.Location = New System.Drawing.Point(17, 82)
        Me.pnlPreview.Name = "pnlPreview"
        Me.pnlPreview.Size = New System.Drawing.Size(630, 244)
        Me.pnlPreview.TabIndex = 5
        '
        'pbLogoPreview
        '
        Me.pbLogoPreview.Location = New System.Drawing.Point(0, 0)
        Me.pbLogoPreview.Name = "pbLogoPreview"
        Me.pbLogoPreview.Size = New System.Drawing.Size(108, 72)
        Me.pbLogoPreview.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbLogoPreview.TabIndex = 5
        Me.pbLogoPreview.TabStop = False
        '
        'cmbScaleFactors
        '
        Me.cmbScaleFactors.Items.AddRange(New Object() {"500%", "400%", "300%", "200%", "150%", "140%", "130%", "125%", "120%", "110%", "100%", "90%", "80%", "75%", "70%", "60%", "50%", "40%", "30%", "25%", "20%", "10%"})
        Me.cmbScaleFactors.Location = New System.Drawing.Point(581, 332)
        Me.cmbScaleFactors.Name = "cmbScaleFactors"
        Me.cmbScaleFactors.Size = New System.Drawing.Size(64, 21)
        Me.cmbScaleFactors.TabIndex = 6
        '
        'lblPreview
        '
        Me.lblPreview.AutoSize = True
        Me.lblPreview.Location = New System.Drawing.Point(12, 58)
        Me.lblPreview.Name = "lblPreview"
        Me.lblPreview.Size = New System.Drawing.Size(155, 13)
        Me.lblPreview.TabIndex = 7
        Me.lblPreview.Text = "Предварительный просмотр:"
        '
        'btnLogoSelect
        '
        Me.btnLogoSelect.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnLogoSelect.Location = New System.Drawing.Point(260, 52)
        Me.btnLogoSelect.Name = "btnLogoSelect"
        Me.btnLogoSelect.Size = New System.Drawing.Size(164, 24)
        Me.btnLogoSelect.TabIndex = 3
        Me.btnLogoSelect.Text = "Выбрать логотип…"
        '
        'lblHeader
        '
        Me.lblHeader.AutoSize = True
        Me.lblHeader.Location = New System.Drawing.Point(12, 12)
        Me.lblHeader.Name = "lblHeader"
        Me.lblHeader.Size = New System.Drawing.Size(106, 13)
        Me.lblHeader.TabIndex = 0
        Me.lblHeader.Text = "Шаблон заголовка:"
        '
        'cmbHeaders
        '
        Me.cmbHeaders.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbHeaders.Location = New System.Drawing.Point(124, 9)
        Me.cmbHeaders.Name = "cmbHeaders"
        Me.cmbHeaders.Size = New System.Drawing.Size(164, 21)
        Me.cmbHeaders.TabIndex = 1
        '
        'btnResetLogo
        '
        Me.btnResetLogo.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnResetLogo.Location = New System.Drawing.Point(436, 52)
        Me.btnResetLogo.Name = "btnResetLogo"
        Me.btnResetLogo.Size = New System.Drawing.Size(164, 24)
        Me.btnResetLogo.TabIndex = 4
        Me.btnResetLogo.Text = "Убрать логотип"
        '
        'tabInfo
        '
        Me.tabInfo.Controls.Add(Me.linkOpenInsurance)
        Me.tabInfo.Controls.Add(Me.GroupBox2)
        Me.tabInfo.Controls.Add(Me.tbDiplomaNumber)
        Me.tabInfo.Controls.Add(Me.Label23)
        Me.tabInfo.Location = New System.Drawing.Point(4, 24)
        Me.tabInfo.Margin = New System.Windows.Forms.Padding(0)
        Me.tabInfo.Name = "tabInfo"
        Me.tabInfo.Size = New System.Drawing.Size(676, 409)
        Me.tabInfo.TabIndex = 3
        Me.tabInfo.Text = " Сведения "
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.tbPassportGiven)
        Me.GroupBox2.Controls.Add(Me.Label12)
        Me.GroupBox2.Controls.Add(Me.tbPassportNumber)
        Me.GroupBox2.Controls.Add(Me.Label11)
        Me.GroupBox2.Controls.Add(Me.tbPassportSeries)
        Me.GroupBox2.Controls.Add(Me.Label10)
        Me.GroupBox2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox2.Location = New System.Drawing.Point(8, 4)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(645, 88)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Паспорт"
        '
        'tbPassportGiven
        '
        Me.tbPassportGiven.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbPassportGiven.Location = New System.Drawing.Point(67, 51)
        Me.tbPassportGiven.MaxLength = 255
        Me.tbPassportGiven.Name = "tbPassportGiven"
        Me.tbPassportGiven.Size = New System.Drawing.Size(570, 21)
        Me.tbPassportGiven.TabIndex = 3
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.BackColor = System.Drawing.Color.Transparent
        Me.Label12.Location = New System.Drawing.Point(21, 54)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(44, 13)
        Me.Label12.TabIndex = 4
        Me.Label12.Text = "Выдан:"
        '
        'tbPassportNumber
        '
        Me.tbPassportNumber.Location = New System.Drawing.Point(237, 24)
        Me.tbPassportNumber.MaxLength = 6
        Me.tbPassportNumber.Name = "tbPassportNumber"
        Me.tbPassportNumber.Size = New System.Drawing.Size(112, 21)
        Me.tbPassportNumber.TabIndex = 2
        Me.tbPassportNumber.WordWrap = False
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.BackColor = System.Drawing.Color.Transparent
        Me.Label11.Location = New System.Drawing.Point(192, 27)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(42, 13)
        Me.Label11.TabIndex = 2
        Me.Label11.Text = "Номер:"
        '
        'tbPassportSeries
        '
        Me.tbPassportSeries.Location = New System.Drawing.Point(67, 24)
        Me.tbPassportSeries.MaxLength = 4
        Me.tbPassportSeries.Name = "tbPassportSeries"
        Me.tbPassportSeries.Size = New System.Drawing.Size(72, 21)
        Me.tbPassportSeries.TabIndex = 1
        Me.tbPassportSeries.WordWrap = False
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.BackColor = System.Drawing.Color.Transparent
        Me.Label10.Location = New System.Drawing.Point(23, 27)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(42, 13)
        Me.Label10.TabIndex = 0
        Me.Label10.Text = "Серия:"
        '
        'tbDiplomaNumber
        '
        Me.tbDiplomaNumber.Location = New System.Drawing.Point(245, 98)
        Me.tbDiplomaNumber.MaxLength = 50
        Me.tbDiplomaNumber.Name = "tbDiplomaNumber"
        Me.tbDiplomaNumber.Size = New System.Drawing.Size(400, 21)
        Me.tbDiplomaNumber.TabIndex = 3
        Me.tbDiplomaNumber.WordWrap = False
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.BackColor = System.Drawing.Color.Transparent
        Me.Label23.Location = New System.Drawing.Point(6, 101)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(162, 13)
        Me.Label23.TabIndex = 2
        Me.Label23.Text = "Свидетельство о подготовке:"
        '
        'tabPropsGeneral
        '
        Me.tabPropsGeneral.Controls.Add(Me.tlpTabPropsGeneral)
        Me.tabPropsGeneral.Location = New System.Drawing.Point(4, 24)
        Me.tabPropsGeneral.Margin = New System.Windows.Forms.Padding(0)
        Me.tabPropsGeneral.Name = "tabPropsGeneral"
        Me.tabPropsGeneral.Size = New System.Drawing.Size(676, 409)
        Me.tabPropsGeneral.TabIndex = 0
        Me.tabPropsGeneral.Text = "Обязательные"
        '
        'tlpTabPropsGeneral
        '
        Me.tlpTabPropsGeneral.AutoSize = True
        Me.tlpTabPropsGeneral.ColumnCount = 1
        Me.tlpTabPropsGeneral.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpTabPropsGeneral.Controls.Add(Me.gbManagerLegalAddress, 0, 1)
        Me.tlpTabPropsGeneral.Controls.Add(Me.gbSROInfo, 0, 2)
        Me.tlpTabPropsGeneral.Controls.Add(Me.tlpManagerInfo, 0, 0)
        Me.tlpTabPropsGeneral.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpTabPropsGeneral.Location = New System.Drawing.Point(0, 0)
        Me.tlpTabPropsGeneral.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpTabPropsGeneral.Name = "tlpTabPropsGeneral"
        Me.tlpTabPropsGeneral.RowCount = 4
        Me.tlpTabPropsGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpTabPropsGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpTabPropsGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpTabPropsGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpTabPropsGeneral.Size = New System.Drawing.Size(676, 409)
        Me.tlpTabPropsGeneral.TabIndex = 4
        '
        'gbManagerLegalAddress
        '
        Me.gbManagerLegalAddress.AutoSize = True
        Me.gbManagerLegalAddress.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.gbManagerLegalAddress.Controls.Add(Me.tlpManagerLegalAddress)
        Me.gbManagerLegalAddress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbManagerLegalAddress.Location = New System.Drawing.Point(5, 117)
        Me.gbManagerLegalAddress.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.gbManagerLegalAddress.Name = "gbManagerLegalAddress"
        Me.gbManagerLegalAddress.Size = New System.Drawing.Size(666, 120)
        Me.gbManagerLegalAddress.TabIndex = 9
        Me.gbManagerLegalAddress.TabStop = False
        Me.gbManagerLegalAddress.Text = "Юридический адрес"
        '
        'tlpManagerLegalAddress
        '
        Me.tlpManagerLegalAddress.AutoSize = True
        Me.tlpManagerLegalAddress.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tlpManagerLegalAddress.ColumnCount = 4
        Me.tlpManagerLegalAddress.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 146.0!))
        Me.tlpManagerLegalAddress.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 126.0!))
        Me.tlpManagerLegalAddress.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.tlpManagerLegalAddress.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpManagerLegalAddress.Controls.Add(Me.tbLegalAddress, 1, 2)
        Me.tlpManagerLegalAddress.Controls.Add(Me.lblLegalAddress, 0, 2)
        Me.tlpManagerLegalAddress.Controls.Add(Me.tbLegalCity, 1, 1)
        Me.tlpManagerLegalAddress.Controls.Add(Me.tbLegalRegion, 3, 0)
        Me.tlpManagerLegalAddress.Controls.Add(Me.lblLegalIndex, 0, 0)
        Me.tlpManagerLegalAddress.Controls.Add(Me.lblLegalCity, 0, 1)
        Me.tlpManagerLegalAddress.Controls.Add(Me.tbLegalIndex, 1, 0)
        Me.tlpManagerLegalAddress.Controls.Add(Me.lblLegalRegion, 2, 0)
        Me.tlpManagerLegalAddress.Dock = System.Windows.Forms.DockStyle.Top
        Me.tlpManagerLegalAddress.Location = New System.Drawing.Point(3, 17)
        Me.tlpManagerLegalAddress.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpManagerLegalAddress.Name = "tlpManagerLegalAddress"
        Me.tlpManagerLegalAddress.RowCount = 3
        Me.tlpManagerLegalAddress.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27.0!))
        Me.tlpManagerLegalAddress.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27.0!))
        Me.tlpManagerLegalAddress.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 46.0!))
        Me.tlpManagerLegalAddress.Size = New System.Drawing.Size(660, 100)
        Me.tlpManagerLegalAddress.TabIndex = 4
        '
        'tbLegalAddress
        '
        Me.tlpManagerLegalAddress.SetColumnSpan(Me.tbLegalAddress, 3)
        Me.tbLegalAddress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbLegalAddress.Location = New System.Drawing.Point(149, 57)
        Me.tbLegalAddress.MaxLength = 255
        Me.tbLegalAddress.Multiline = True
        Me.tbLegalAddress.Name = "tbLegalAddress"
        Me.tbLegalAddress.Size = New System.Drawing.Size(508, 40)
        Me.tbLegalAddress.TabIndex = 4
        '
        'lblLegalAddress
        '
        Me.lblLegalAddress.AutoSize = True
        Me.lblLegalAddress.BackColor = System.Drawing.Color.Transparent
        Me.lblLegalAddress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblLegalAddress.Location = New System.Drawing.Point(2, 59)
        Me.lblLegalAddress.Margin = New System.Windows.Forms.Padding(2, 5, 2, 2)
        Me.lblLegalAddress.Name = "lblLegalAddress"
        Me.lblLegalAddress.Size = New System.Drawing.Size(142, 39)
        Me.lblLegalAddress.TabIndex = 6
        Me.lblLegalAddress.Text = "Адрес (улица):"
        Me.lblLegalAddress.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'tbLegalCity
        '
        Me.tlpManagerLegalAddress.SetColumnSpan(Me.tbLegalCity, 3)
        Me.tbLegalCity.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbLegalCity.Location = New System.Drawing.Point(149, 30)
        Me.tbLegalCity.MaxLength = 100
        Me.tbLegalCity.Name = "tbLegalCity"
        Me.tbLegalCity.Size = New System.Drawing.Size(508, 21)
        Me.tbLegalCity.TabIndex = 3
        Me.tbLegalCity.WordWrap = False
        '
        'tbLegalRegion
        '
        Me.tbLegalRegion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbLegalRegion.Location = New System.Drawing.Point(325, 3)
        Me.tbLegalRegion.MaxLength = 100
        Me.tbLegalRegion.Name = "tbLegalRegion"
        Me.tbLegalRegion.Size = New System.Drawing.Size(332, 21)
        Me.tbLegalRegion.TabIndex = 2
        Me.tbLegalRegion.WordWrap = False
        '
        'lblLegalIndex
        '
        Me.lblLegalIndex.AutoSize = True
        Me.lblLegalIndex.BackColor = System.Drawing.Color.Transparent
        Me.lblLegalIndex.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblLegalIndex.Location = New System.Drawing.Point(2, 2)
        Me.lblLegalIndex.Margin = New System.Windows.Forms.Padding(2)
        Me.lblLegalIndex.Name = "lblLegalIndex"
        Me.lblLegalIndex.Size = New System.Drawing.Size(142, 23)
        Me.lblLegalIndex.TabIndex = 0
        Me.lblLegalIndex.Text = "Индекс:"
        Me.lblLegalIndex.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblLegalCity
        '
        Me.lblLegalCity.AutoSize = True
        Me.lblLegalCity.BackColor = System.Drawing.Color.Transparent
        Me.lblLegalCity.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblLegalCity.Location = New System.Drawing.Point(2, 29)
        Me.lblLegalCity.Margin = New System.Windows.Forms.Padding(2)
        Me.lblLegalCity.Name = "lblLegalCity"
        Me.lblLegalCity.Size = New System.Drawing.Size(142, 23)
        Me.lblLegalCity.TabIndex = 4
        Me.lblLegalCity.Text = "Населенный пункт:"
        Me.lblLegalCity.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tbLegalIndex
        '
        Me.tbLegalIndex.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbLegalIndex.Location = New System.Drawing.Point(149, 3)
        Me.tbLegalIndex.MaxLength = 6
        Me.tbLegalIndex.Name = "tbLegalIndex"
        Me.tbLegalIndex.Size = New System.Drawing.Size(120, 21)
        Me.tbLegalIndex.TabIndex = 1
        Me.tbLegalIndex.WordWrap = False
        '
        'lblLegalRegion
        '
        Me.lblLegalRegion.AutoSize = True
        Me.lblLegalRegion.BackColor = System.Drawing.Color.Transparent
        Me.lblLegalRegion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblLegalRegion.Location = New System.Drawing.Point(274, 2)
        Me.lblLegalRegion.Margin = New System.Windows.Forms.Padding(2)
        Me.lblLegalRegion.Name = "lblLegalRegion"
        Me.lblLegalRegion.Size = New System.Drawing.Size(46, 23)
        Me.lblLegalRegion.TabIndex = 2
        Me.lblLegalRegion.Text = "Регион:"
        Me.lblLegalRegion.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'gbSROInfo
        '
        Me.gbSROInfo.AutoSize = True
        Me.gbSROInfo.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.gbSROInfo.Controls.Add(Me.tlpSROInfo)
        Me.gbSROInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbSROInfo.Location = New System.Drawing.Point(5, 242)
        Me.gbSROInfo.Margin = New System.Windows.Forms.Padding(5)
        Me.gbSROInfo.Name = "gbSROInfo"
        Me.gbSROInfo.Size = New System.Drawing.Size(666, 149)
        Me.gbSROInfo.TabIndex = 10
        Me.gbSROInfo.TabStop = False
        Me.gbSROInfo.Text = "Информация о СРО"
        '
        'tlpSROInfo
        '
        Me.tlpSROInfo.AutoSize = True
        Me.tlpSROInfo.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tlpSROInfo.ColumnCount = 9
        Me.tlpSROInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 144.0!))
        Me.tlpSROInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 14.0!))
        Me.tlpSROInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 64.0!))
        Me.tlpSROInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 48.0!))
        Me.tlpSROInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 106.0!))
        Me.tlpSROInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpSROInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 81.0!))
        Me.tlpSROInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 56.0!))
        Me.tlpSROInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 126.0!))
        Me.tlpSROInfo.Controls.Add(Me.lblSROOgrn, 3, 2)
        Me.tlpSROInfo.Controls.Add(Me.tbShortSRO, 6, 0)
        Me.tlpSROInfo.Controls.Add(Me.tbSROOgrn, 4, 2)
        Me.tlpSROInfo.Controls.Add(Me.lblShortSRO, 4, 0)
        Me.tlpSROInfo.Controls.Add(Me.tbMemberOf, 1, 1)
        Me.tlpSROInfo.Controls.Add(Me.cmbSRO, 1, 0)
        Me.tlpSROInfo.Controls.Add(Me.lblMemberNo, 5, 2)
        Me.tlpSROInfo.Controls.Add(Me.tbMemberNo, 8, 2)
        Me.tlpSROInfo.Controls.Add(Me.lblSRO, 0, 0)
        Me.tlpSROInfo.Controls.Add(Me.linkSROAddress, 2, 3)
        Me.tlpSROInfo.Controls.Add(Me.lblMemberOf, 0, 1)
        Me.tlpSROInfo.Controls.Add(Me.lblSROInn, 0, 2)
        Me.tlpSROInfo.Controls.Add(Me.lblSROAddress, 0, 3)
        Me.tlpSROInfo.Controls.Add(Me.pvSROAddress, 1, 3)
        Me.tlpSROInfo.Controls.Add(Me.tbSROInn, 1, 2)
        Me.tlpSROInfo.Controls.Add(Me.btnPrintEnvelope, 7, 3)
        Me.tlpSROInfo.Dock = System.Windows.Forms.DockStyle.Top
        Me.tlpSROInfo.Location = New System.Drawing.Point(3, 17)
        Me.tlpSROInfo.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpSROInfo.Name = "tlpSROInfo"
        Me.tlpSROInfo.RowCount = 4
        Me.tlpSROInfo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27.0!))
        Me.tlpSROInfo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 46.0!))
        Me.tlpSROInfo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27.0!))
        Me.tlpSROInfo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 29.0!))
        Me.tlpSROInfo.Size = New System.Drawing.Size(660, 129)
        Me.tlpSROInfo.TabIndex = 4
        '
        'lblSROOgrn
        '
        Me.lblSROOgrn.AutoSize = True
        Me.lblSROOgrn.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblSROOgrn.Location = New System.Drawing.Point(224, 75)
        Me.lblSROOgrn.Margin = New System.Windows.Forms.Padding(2)
        Me.lblSROOgrn.Name = "lblSROOgrn"
        Me.lblSROOgrn.Size = New System.Drawing.Size(44, 23)
        Me.lblSROOgrn.TabIndex = 4
        Me.lblSROOgrn.Text = "ОГРН:"
        Me.lblSROOgrn.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tbShortSRO
        '
        Me.tlpSROInfo.SetColumnSpan(Me.tbShortSRO, 3)
        Me.tbShortSRO.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbShortSRO.Location = New System.Drawing.Point(400, 3)
        Me.tbShortSRO.MaxLength = 255
        Me.tbShortSRO.Name = "tbShortSRO"
        Me.tbShortSRO.Size = New System.Drawing.Size(257, 21)
        Me.tbShortSRO.TabIndex = 2
        '
        'tbSROOgrn
        '
        Me.tbSROOgrn.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbSROOgrn.Location = New System.Drawing.Point(273, 76)
        Me.tbSROOgrn.MaxLength = 15
        Me.tbSROOgrn.Name = "tbSROOgrn"
        Me.tbSROOgrn.Size = New System.Drawing.Size(100, 21)
        Me.tbSROOgrn.TabIndex = 5
        Me.tbSROOgrn.WordWrap = False
        '
        'lblShortSRO
        '
        Me.lblShortSRO.AutoSize = True
        Me.tlpSROInfo.SetColumnSpan(Me.lblShortSRO, 2)
        Me.lblShortSRO.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblShortSRO.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblShortSRO.Location = New System.Drawing.Point(272, 2)
        Me.lblShortSRO.Margin = New System.Windows.Forms.Padding(2)
        Me.lblShortSRO.Name = "lblShortSRO"
        Me.lblShortSRO.Size = New System.Drawing.Size(123, 23)
        Me.lblShortSRO.TabIndex = 0
        Me.lblShortSRO.Text = "Сокр. наименование:"
        Me.lblShortSRO.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tbMemberOf
        '
        Me.tlpSROInfo.SetColumnSpan(Me.tbMemberOf, 8)
        Me.tbMemberOf.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbMemberOf.Location = New System.Drawing.Point(147, 30)
        Me.tbMemberOf.MaxLength = 255
        Me.tbMemberOf.Multiline = True
        Me.tbMemberOf.Name = "tbMemberOf"
        Me.tbMemberOf.Size = New System.Drawing.Size(510, 40)
        Me.tbMemberOf.TabIndex = 3
        '
        'cmbSRO
        '
        Me.tlpSROInfo.SetColumnSpan(Me.cmbSRO, 3)
        Me.cmbSRO.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmbSRO.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSRO.FormattingEnabled = True
        Me.cmbSRO.Location = New System.Drawing.Point(147, 3)
        Me.cmbSRO.Name = "cmbSRO"
        Me.cmbSRO.Size = New System.Drawing.Size(120, 21)
        Me.cmbSRO.TabIndex = 1
        '
        'lblMemberNo
        '
        Me.lblMemberNo.AutoSize = True
        Me.tlpSROInfo.SetColumnSpan(Me.lblMemberNo, 3)
        Me.lblMemberNo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblMemberNo.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblMemberNo.Location = New System.Drawing.Point(378, 75)
        Me.lblMemberNo.Margin = New System.Windows.Forms.Padding(2)
        Me.lblMemberNo.Name = "lblMemberNo"
        Me.lblMemberNo.Size = New System.Drawing.Size(154, 23)
        Me.lblMemberNo.TabIndex = 23
        Me.lblMemberNo.Text = "Номер и дата регистрации:"
        Me.lblMemberNo.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tbMemberNo
        '
        Me.tbMemberNo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbMemberNo.Location = New System.Drawing.Point(537, 76)
        Me.tbMemberNo.MaxLength = 50
        Me.tbMemberNo.Name = "tbMemberNo"
        Me.tbMemberNo.Size = New System.Drawing.Size(120, 21)
        Me.tbMemberNo.TabIndex = 6
        Me.tbMemberNo.WordWrap = False
        '
        'lblSRO
        '
        Me.lblSRO.AutoSize = True
        Me.lblSRO.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblSRO.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblSRO.Location = New System.Drawing.Point(2, 2)
        Me.lblSRO.Margin = New System.Windows.Forms.Padding(2)
        Me.lblSRO.Name = "lblSRO"
        Me.lblSRO.Size = New System.Drawing.Size(140, 23)
        Me.lblSRO.TabIndex = 22
        Me.lblSRO.Text = "Выбор СРО:"
        Me.lblSRO.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'linkSROAddress
        '
        Me.linkSROAddress.AutoEllipsis = True
        Me.tlpSROInfo.SetColumnSpan(Me.linkSROAddress, 5)
        Me.linkSROAddress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.linkSROAddress.Location = New System.Drawing.Point(160, 102)
        Me.linkSROAddress.Margin = New System.Windows.Forms.Padding(2)
        Me.linkSROAddress.Name = "linkSROAddress"
        Me.linkSROAddress.Size = New System.Drawing.Size(316, 25)
        Me.linkSROAddress.TabIndex = 7
        Me.linkSROAddress.TabStop = True
        Me.linkSROAddress.Text = "Введите адрес СРО"
        Me.linkSROAddress.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblMemberOf
        '
        Me.lblMemberOf.AutoSize = True
        Me.lblMemberOf.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblMemberOf.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblMemberOf.Location = New System.Drawing.Point(2, 32)
        Me.lblMemberOf.Margin = New System.Windows.Forms.Padding(2, 5, 2, 2)
        Me.lblMemberOf.Name = "lblMemberOf"
        Me.lblMemberOf.Size = New System.Drawing.Size(140, 39)
        Me.lblMemberOf.TabIndex = 0
        Me.lblMemberOf.Text = "Наименование:"
        Me.lblMemberOf.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblSROInn
        '
        Me.lblSROInn.AutoSize = True
        Me.lblSROInn.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblSROInn.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblSROInn.Location = New System.Drawing.Point(2, 75)
        Me.lblSROInn.Margin = New System.Windows.Forms.Padding(2)
        Me.lblSROInn.Name = "lblSROInn"
        Me.lblSROInn.Size = New System.Drawing.Size(140, 23)
        Me.lblSROInn.TabIndex = 2
        Me.lblSROInn.Text = "ИНН:"
        Me.lblSROInn.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblSROAddress
        '
        Me.lblSROAddress.AutoSize = True
        Me.lblSROAddress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblSROAddress.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblSROAddress.Location = New System.Drawing.Point(2, 102)
        Me.lblSROAddress.Margin = New System.Windows.Forms.Padding(2)
        Me.lblSROAddress.Name = "lblSROAddress"
        Me.lblSROAddress.Size = New System.Drawing.Size(140, 25)
        Me.lblSROAddress.TabIndex = 2
        Me.lblSROAddress.Text = "Адрес:"
        Me.lblSROAddress.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'pvSROAddress
        '
        Me.pvSROAddress.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.pvSROAddress.AutoSize = True
        Me.pvSROAddress.BackColor = System.Drawing.Color.Transparent
        Me.pvSROAddress.Location = New System.Drawing.Point(144, 108)
        Me.pvSROAddress.Margin = New System.Windows.Forms.Padding(0)
        Me.pvSROAddress.Name = "pvSROAddress"
        Me.pvSROAddress.Size = New System.Drawing.Size(14, 12)
        Me.pvSROAddress.TabIndex = 20
        '
        'tbSROInn
        '
        Me.tlpSROInfo.SetColumnSpan(Me.tbSROInn, 2)
        Me.tbSROInn.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbSROInn.Location = New System.Drawing.Point(147, 76)
        Me.tbSROInn.MaxLength = 12
        Me.tbSROInn.Name = "tbSROInn"
        Me.tbSROInn.Size = New System.Drawing.Size(72, 21)
        Me.tbSROInn.TabIndex = 4
        Me.tbSROInn.WordWrap = False
        '
        'btnPrintEnvelope
        '
        Me.tlpSROInfo.SetColumnSpan(Me.btnPrintEnvelope, 2)
        Me.btnPrintEnvelope.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnPrintEnvelope.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnPrintEnvelope.Location = New System.Drawing.Point(481, 103)
        Me.btnPrintEnvelope.Name = "btnPrintEnvelope"
        Me.btnPrintEnvelope.Size = New System.Drawing.Size(176, 23)
        Me.btnPrintEnvelope.TabIndex = 8
        Me.btnPrintEnvelope.Text = "Печать конверта на адрес СРО"
        '
        'tlpManagerInfo
        '
        Me.tlpManagerInfo.AutoSize = True
        Me.tlpManagerInfo.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tlpManagerInfo.ColumnCount = 7
        Me.tlpManagerInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 93.0!))
        Me.tlpManagerInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 59.0!))
        Me.tlpManagerInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 126.0!))
        Me.tlpManagerInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.tlpManagerInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpManagerInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 65.0!))
        Me.tlpManagerInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 126.0!))
        Me.tlpManagerInfo.Controls.Add(Me.linkOpenEfir, 4, 4)
        Me.tlpManagerInfo.Controls.Add(Me.gbManagerPhoto, 0, 0)
        Me.tlpManagerInfo.Controls.Add(Me.tbManagerEfirRegNum, 6, 3)
        Me.tlpManagerInfo.Controls.Add(Me.cmbManagerGender, 6, 2)
        Me.tlpManagerInfo.Controls.Add(Me.tbMiddleName, 6, 1)
        Me.tlpManagerInfo.Controls.Add(Me.lblLastName, 1, 1)
        Me.tlpManagerInfo.Controls.Add(Me.lblManagerEfirNum, 3, 3)
        Me.tlpManagerInfo.Controls.Add(Me.lblInn, 1, 2)
        Me.tlpManagerInfo.Controls.Add(Me.tbInn, 2, 2)
        Me.tlpManagerInfo.Controls.Add(Me.tbSnils, 4, 2)
        Me.tlpManagerInfo.Controls.Add(Me.lblManagerGender, 5, 2)
        Me.tlpManagerInfo.Controls.Add(Me.lblMiddleName, 5, 1)
        Me.tlpManagerInfo.Controls.Add(Me.lblFirstName, 3, 1)
        Me.tlpManagerInfo.Controls.Add(Me.lblSnils, 3, 2)
        Me.tlpManagerInfo.Controls.Add(Me.tbLastName, 2, 1)
        Me.tlpManagerInfo.Controls.Add(Me.tbFirstName, 4, 1)
        Me.tlpManagerInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpManagerInfo.Location = New System.Drawing.Point(0, 0)
        Me.tlpManagerInfo.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpManagerInfo.Name = "tlpManagerInfo"
        Me.tlpManagerInfo.RowCount = 5
        Me.tlpManagerInfo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpManagerInfo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27.0!))
        Me.tlpManagerInfo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27.0!))
        Me.tlpManagerInfo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27.0!))
        Me.tlpManagerInfo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 16.0!))
        Me.tlpManagerInfo.Size = New System.Drawing.Size(676, 117)
        Me.tlpManagerInfo.TabIndex = 4
        '
        'linkOpenEfir
        '
        Me.linkOpenEfir.AutoSize = True
        Me.linkOpenEfir.BackColor = System.Drawing.Color.Transparent
        Me.tlpManagerInfo.SetColumnSpan(Me.linkOpenEfir, 2)
        Me.linkOpenEfir.Cursor = System.Windows.Forms.Cursors.Hand
        Me.linkOpenEfir.Dock = System.Windows.Forms.DockStyle.Fill
        Me.linkOpenEfir.Location = New System.Drawing.Point(328, 101)
        Me.linkOpenEfir.Margin = New System.Windows.Forms.Padding(0)
        Me.linkOpenEfir.Name = "linkOpenEfir"
        Me.linkOpenEfir.Size = New System.Drawing.Size(222, 16)
        Me.linkOpenEfir.TabIndex = 8
        Me.linkOpenEfir.TabStop = True
        Me.linkOpenEfir.Text = "Открыть реестр АУ на ЕФРСБ"
        Me.linkOpenEfir.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'gbManagerPhoto
        '
        Me.gbManagerPhoto.Controls.Add(Me.tlpManagerPhoto)
        Me.gbManagerPhoto.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbManagerPhoto.Location = New System.Drawing.Point(5, 5)
        Me.gbManagerPhoto.Margin = New System.Windows.Forms.Padding(5, 5, 0, 0)
        Me.gbManagerPhoto.Name = "gbManagerPhoto"
        Me.tlpManagerInfo.SetRowSpan(Me.gbManagerPhoto, 5)
        Me.gbManagerPhoto.Size = New System.Drawing.Size(88, 112)
        Me.gbManagerPhoto.TabIndex = 0
        Me.gbManagerPhoto.TabStop = False
        Me.gbManagerPhoto.Text = "Фотография"
        '
        'tlpManagerPhoto
        '
        Me.tlpManagerPhoto.ColumnCount = 3
        Me.tlpManagerPhoto.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpManagerPhoto.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpManagerPhoto.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.00001!))
        Me.tlpManagerPhoto.Controls.Add(Me.linkManagerPhoto, 0, 3)
        Me.tlpManagerPhoto.Controls.Add(Me.pbManagerPhoto, 1, 1)
        Me.tlpManagerPhoto.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpManagerPhoto.Location = New System.Drawing.Point(3, 17)
        Me.tlpManagerPhoto.Name = "tlpManagerPhoto"
        Me.tlpManagerPhoto.RowCount = 4
        Me.tlpManagerPhoto.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.tlpManagerPhoto.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpManagerPhoto.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.tlpManagerPhoto.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.tlpManagerPhoto.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpManagerPhoto.Size = New System.Drawing.Size(82, 92)
        Me.tlpManagerPhoto.TabIndex = 12
        '
        'linkManagerPhoto
        '
        Me.tlpManagerPhoto.SetColumnSpan(Me.linkManagerPhoto, 3)
        Me.linkManagerPhoto.Dock = System.Windows.Forms.DockStyle.Fill
        Me.linkManagerPhoto.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.linkManagerPhoto.Location = New System.Drawing.Point(2, 73)
        Me.linkManagerPhoto.Margin = New System.Windows.Forms.Padding(2)
        Me.linkManagerPhoto.Name = "linkManagerPhoto"
        Me.linkManagerPhoto.Size = New System.Drawing.Size(78, 17)
        Me.linkManagerPhoto.TabIndex = 2
        Me.linkManagerPhoto.TabStop = True
        Me.linkManagerPhoto.Text = "Сбросить"
        Me.linkManagerPhoto.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pbManagerPhoto
        '
        Me.pbManagerPhoto.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.pbManagerPhoto.BackColor = System.Drawing.Color.Transparent
        Me.pbManagerPhoto.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pbManagerPhoto.Location = New System.Drawing.Point(11, 4)
        Me.pbManagerPhoto.Margin = New System.Windows.Forms.Padding(0)
        Me.pbManagerPhoto.Name = "pbManagerPhoto"
        Me.pbManagerPhoto.Size = New System.Drawing.Size(59, 59)
        Me.pbManagerPhoto.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.pbManagerPhoto.TabIndex = 0
        Me.pbManagerPhoto.TabStop = False
        '
        'tbManagerEfirRegNum
        '
        Me.tbManagerEfirRegNum.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbManagerEfirRegNum.Location = New System.Drawing.Point(553, 77)
        Me.tbManagerEfirRegNum.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.tbManagerEfirRegNum.MaxLength = 20
        Me.tbManagerEfirRegNum.Name = "tbManagerEfirRegNum"
        Me.tbManagerEfirRegNum.Size = New System.Drawing.Size(120, 21)
        Me.tbManagerEfirRegNum.TabIndex = 7
        Me.tbManagerEfirRegNum.WordWrap = False
        '
        'cmbManagerGender
        '
        Me.cmbManagerGender.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmbManagerGender.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbManagerGender.FormattingEnabled = True
        Me.cmbManagerGender.Items.AddRange(New Object() {"Мужской", "Женский"})
        Me.cmbManagerGender.Location = New System.Drawing.Point(553, 50)
        Me.cmbManagerGender.Name = "cmbManagerGender"
        Me.cmbManagerGender.Size = New System.Drawing.Size(120, 21)
        Me.cmbManagerGender.TabIndex = 6
        '
        'tbMiddleName
        '
        Me.tbMiddleName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbMiddleName.Location = New System.Drawing.Point(553, 23)
        Me.tbMiddleName.MaxLength = 50
        Me.tbMiddleName.Name = "tbMiddleName"
        Me.tbMiddleName.ReadOnly = True
        Me.tbMiddleName.Size = New System.Drawing.Size(120, 21)
        Me.tbMiddleName.TabIndex = 3
        Me.tbMiddleName.WordWrap = False
        '
        'lblLastName
        '
        Me.lblLastName.AutoSize = True
        Me.lblLastName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblLastName.Location = New System.Drawing.Point(95, 22)
        Me.lblLastName.Margin = New System.Windows.Forms.Padding(2)
        Me.lblLastName.Name = "lblLastName"
        Me.lblLastName.Size = New System.Drawing.Size(55, 23)
        Me.lblLastName.TabIndex = 0
        Me.lblLastName.Text = "Фамилия:"
        Me.lblLastName.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblManagerEfirNum
        '
        Me.lblManagerEfirNum.AutoSize = True
        Me.lblManagerEfirNum.BackColor = System.Drawing.SystemColors.Control
        Me.tlpManagerInfo.SetColumnSpan(Me.lblManagerEfirNum, 3)
        Me.lblManagerEfirNum.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblManagerEfirNum.Location = New System.Drawing.Point(280, 76)
        Me.lblManagerEfirNum.Margin = New System.Windows.Forms.Padding(2, 2, 2, 0)
        Me.lblManagerEfirNum.Name = "lblManagerEfirNum"
        Me.lblManagerEfirNum.Size = New System.Drawing.Size(268, 25)
        Me.lblManagerEfirNum.TabIndex = 6
        Me.lblManagerEfirNum.Text = "Регистрационный номер в Росреестре:"
        Me.lblManagerEfirNum.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblInn
        '
        Me.lblInn.AutoSize = True
        Me.lblInn.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblInn.Location = New System.Drawing.Point(95, 49)
        Me.lblInn.Margin = New System.Windows.Forms.Padding(2)
        Me.lblInn.Name = "lblInn"
        Me.lblInn.Size = New System.Drawing.Size(55, 23)
        Me.lblInn.TabIndex = 24
        Me.lblInn.Text = "ИНН:"
        Me.lblInn.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tbInn
        '
        Me.tbInn.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbInn.Location = New System.Drawing.Point(155, 50)
        Me.tbInn.MaxLength = 12
        Me.tbInn.Name = "tbInn"
        Me.tbInn.Size = New System.Drawing.Size(120, 21)
        Me.tbInn.TabIndex = 4
        Me.tbInn.WordWrap = False
        '
        'tbSnils
        '
        Me.tbSnils.AsciiOnly = True
        Me.tbSnils.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbSnils.Location = New System.Drawing.Point(331, 50)
        Me.tbSnils.Mask = "000-000-000 00"
        Me.tbSnils.Name = "tbSnils"
        Me.tbSnils.Size = New System.Drawing.Size(151, 21)
        Me.tbSnils.TabIndex = 5
        '
        'lblManagerGender
        '
        Me.lblManagerGender.AutoSize = True
        Me.lblManagerGender.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblManagerGender.Location = New System.Drawing.Point(487, 49)
        Me.lblManagerGender.Margin = New System.Windows.Forms.Padding(2)
        Me.lblManagerGender.Name = "lblManagerGender"
        Me.lblManagerGender.Size = New System.Drawing.Size(61, 23)
        Me.lblManagerGender.TabIndex = 22
        Me.lblManagerGender.Text = "Пол:"
        Me.lblManagerGender.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblMiddleName
        '
        Me.lblMiddleName.AutoSize = True
        Me.lblMiddleName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblMiddleName.Location = New System.Drawing.Point(487, 22)
        Me.lblMiddleName.Margin = New System.Windows.Forms.Padding(2)
        Me.lblMiddleName.Name = "lblMiddleName"
        Me.lblMiddleName.Size = New System.Drawing.Size(61, 23)
        Me.lblMiddleName.TabIndex = 4
        Me.lblMiddleName.Text = "Отчество:"
        Me.lblMiddleName.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblFirstName
        '
        Me.lblFirstName.AutoSize = True
        Me.lblFirstName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblFirstName.Location = New System.Drawing.Point(280, 22)
        Me.lblFirstName.Margin = New System.Windows.Forms.Padding(2)
        Me.lblFirstName.Name = "lblFirstName"
        Me.lblFirstName.Size = New System.Drawing.Size(46, 23)
        Me.lblFirstName.TabIndex = 2
        Me.lblFirstName.Text = "Имя:"
        Me.lblFirstName.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblSnils
        '
        Me.lblSnils.AutoSize = True
        Me.lblSnils.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblSnils.Location = New System.Drawing.Point(280, 49)
        Me.lblSnils.Margin = New System.Windows.Forms.Padding(2)
        Me.lblSnils.Name = "lblSnils"
        Me.lblSnils.Size = New System.Drawing.Size(46, 23)
        Me.lblSnils.TabIndex = 25
        Me.lblSnils.Text = "СНИЛС:"
        Me.lblSnils.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tbLastName
        '
        Me.tbLastName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbLastName.Location = New System.Drawing.Point(155, 23)
        Me.tbLastName.MaxLength = 50
        Me.tbLastName.Name = "tbLastName"
        Me.tbLastName.ReadOnly = True
        Me.tbLastName.Size = New System.Drawing.Size(120, 21)
        Me.tbLastName.TabIndex = 1
        Me.tbLastName.WordWrap = False
        '
        'tbFirstName
        '
        Me.tbFirstName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbFirstName.Location = New System.Drawing.Point(331, 23)
        Me.tbFirstName.MaxLength = 50
        Me.tbFirstName.Name = "tbFirstName"
        Me.tbFirstName.ReadOnly = True
        Me.tbFirstName.Size = New System.Drawing.Size(151, 21)
        Me.tbFirstName.TabIndex = 2
        Me.tbFirstName.WordWrap = False
        '
        'tcProps
        '
        Me.tcProps.Controls.Add(Me.tabPropsGeneral)
        Me.tcProps.Controls.Add(Me.tabAddresses)
        Me.tcProps.Controls.Add(Me.tabInfo)
        Me.tcProps.Controls.Add(Me.tabParams)
        Me.tcProps.Controls.Add(Me.tabSign)
        Me.tcProps.Controls.Add(Me.tabAuthData)
        Me.tcProps.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tcProps.ItemSize = New System.Drawing.Size(52, 20)
        Me.tcProps.Location = New System.Drawing.Point(0, 0)
        Me.tcProps.Margin = New System.Windows.Forms.Padding(0)
        Me.tcProps.Name = "tcProps"
        Me.tcProps.SelectedIndex = 0
        Me.tcProps.Size = New System.Drawing.Size(684, 437)
        Me.tcProps.TabIndex = 0
        '
        'tabAddresses
        '
        Me.tabAddresses.Controls.Add(Me.tlpTabManagerContactInfo)
        Me.tabAddresses.Location = New System.Drawing.Point(4, 24)
        Me.tabAddresses.Margin = New System.Windows.Forms.Padding(0)
        Me.tabAddresses.Name = "tabAddresses"
        Me.tabAddresses.Size = New System.Drawing.Size(676, 409)
        Me.tabAddresses.TabIndex = 1
        Me.tabAddresses.Text = " Контактная информация "
        '
        'tlpTabManagerContactInfo
        '
        Me.tlpTabManagerContactInfo.AutoSize = True
        Me.tlpTabManagerContactInfo.ColumnCount = 1
        Me.tlpTabManagerContactInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpTabManagerContactInfo.Controls.Add(Me.gbManagerHomeAddress, 0, 1)
        Me.tlpTabManagerContactInfo.Controls.Add(Me.gbAdditionInformation, 0, 0)
        Me.tlpTabManagerContactInfo.Controls.Add(Me.tlpCorAddress, 0, 2)
        Me.tlpTabManagerContactInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpTabManagerContactInfo.Location = New System.Drawing.Point(0, 0)
        Me.tlpTabManagerContactInfo.Name = "tlpTabManagerContactInfo"
        Me.tlpTabManagerContactInfo.RowCount = 4
        Me.tlpTabManagerContactInfo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpTabManagerContactInfo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpTabManagerContactInfo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpTabManagerContactInfo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpTabManagerContactInfo.Size = New System.Drawing.Size(676, 409)
        Me.tlpTabManagerContactInfo.TabIndex = 4
        '
        'gbManagerHomeAddress
        '
        Me.gbManagerHomeAddress.AutoSize = True
        Me.gbManagerHomeAddress.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.gbManagerHomeAddress.Controls.Add(Me.tlpManagerHomeAddress)
        Me.gbManagerHomeAddress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbManagerHomeAddress.Location = New System.Drawing.Point(5, 143)
        Me.gbManagerHomeAddress.Margin = New System.Windows.Forms.Padding(5)
        Me.gbManagerHomeAddress.Name = "gbManagerHomeAddress"
        Me.gbManagerHomeAddress.Size = New System.Drawing.Size(666, 153)
        Me.gbManagerHomeAddress.TabIndex = 2
        Me.gbManagerHomeAddress.TabStop = False
        Me.gbManagerHomeAddress.Text = "Домашний адрес"
        '
        'tlpManagerHomeAddress
        '
        Me.tlpManagerHomeAddress.AutoSize = True
        Me.tlpManagerHomeAddress.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tlpManagerHomeAddress.ColumnCount = 4
        Me.tlpManagerHomeAddress.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 140.0!))
        Me.tlpManagerHomeAddress.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 126.0!))
        Me.tlpManagerHomeAddress.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.tlpManagerHomeAddress.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpManagerHomeAddress.Controls.Add(Me.tbHomeIndex, 1, 0)
        Me.tlpManagerHomeAddress.Controls.Add(Me.tbHomeAddress, 1, 2)
        Me.tlpManagerHomeAddress.Controls.Add(Me.tbHomeRegion, 3, 0)
        Me.tlpManagerHomeAddress.Controls.Add(Me.tbHomeCity, 1, 1)
        Me.tlpManagerHomeAddress.Controls.Add(Me.lblHomeRegion, 2, 0)
        Me.tlpManagerHomeAddress.Controls.Add(Me.lblHomeAddress, 0, 2)
        Me.tlpManagerHomeAddress.Controls.Add(Me.lblHomeIndex, 0, 0)
        Me.tlpManagerHomeAddress.Controls.Add(Me.lblHomeCity, 0, 1)
        Me.tlpManagerHomeAddress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpManagerHomeAddress.Location = New System.Drawing.Point(3, 17)
        Me.tlpManagerHomeAddress.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpManagerHomeAddress.Name = "tlpManagerHomeAddress"
        Me.tlpManagerHomeAddress.RowCount = 3
        Me.tlpManagerHomeAddress.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27.0!))
        Me.tlpManagerHomeAddress.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27.0!))
        Me.tlpManagerHomeAddress.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 79.0!))
        Me.tlpManagerHomeAddress.Size = New System.Drawing.Size(660, 133)
        Me.tlpManagerHomeAddress.TabIndex = 5
        '
        'tbHomeIndex
        '
        Me.tbHomeIndex.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbHomeIndex.Location = New System.Drawing.Point(143, 3)
        Me.tbHomeIndex.MaxLength = 6
        Me.tbHomeIndex.Name = "tbHomeIndex"
        Me.tbHomeIndex.Size = New System.Drawing.Size(120, 21)
        Me.tbHomeIndex.TabIndex = 1
        Me.tbHomeIndex.WordWrap = False
        '
        'tbHomeAddress
        '
        Me.tlpManagerHomeAddress.SetColumnSpan(Me.tbHomeAddress, 3)
        Me.tbHomeAddress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbHomeAddress.Location = New System.Drawing.Point(143, 57)
        Me.tbHomeAddress.MaxLength = 255
        Me.tbHomeAddress.Multiline = True
        Me.tbHomeAddress.Name = "tbHomeAddress"
        Me.tbHomeAddress.Size = New System.Drawing.Size(514, 73)
        Me.tbHomeAddress.TabIndex = 4
        '
        'tbHomeRegion
        '
        Me.tbHomeRegion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbHomeRegion.Location = New System.Drawing.Point(319, 3)
        Me.tbHomeRegion.MaxLength = 100
        Me.tbHomeRegion.Name = "tbHomeRegion"
        Me.tbHomeRegion.Size = New System.Drawing.Size(338, 21)
        Me.tbHomeRegion.TabIndex = 2
        Me.tbHomeRegion.WordWrap = False
        '
        'tbHomeCity
        '
        Me.tlpManagerHomeAddress.SetColumnSpan(Me.tbHomeCity, 3)
        Me.tbHomeCity.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbHomeCity.Location = New System.Drawing.Point(143, 30)
        Me.tbHomeCity.MaxLength = 100
        Me.tbHomeCity.Name = "tbHomeCity"
        Me.tbHomeCity.Size = New System.Drawing.Size(514, 21)
        Me.tbHomeCity.TabIndex = 3
        Me.tbHomeCity.WordWrap = False
        '
        'lblHomeRegion
        '
        Me.lblHomeRegion.AutoSize = True
        Me.lblHomeRegion.BackColor = System.Drawing.Color.Transparent
        Me.lblHomeRegion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblHomeRegion.Location = New System.Drawing.Point(268, 2)
        Me.lblHomeRegion.Margin = New System.Windows.Forms.Padding(2)
        Me.lblHomeRegion.Name = "lblHomeRegion"
        Me.lblHomeRegion.Size = New System.Drawing.Size(46, 23)
        Me.lblHomeRegion.TabIndex = 2
        Me.lblHomeRegion.Text = "Регион:"
        Me.lblHomeRegion.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblHomeAddress
        '
        Me.lblHomeAddress.AutoSize = True
        Me.lblHomeAddress.BackColor = System.Drawing.Color.Transparent
        Me.lblHomeAddress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblHomeAddress.Location = New System.Drawing.Point(2, 59)
        Me.lblHomeAddress.Margin = New System.Windows.Forms.Padding(2, 5, 2, 2)
        Me.lblHomeAddress.Name = "lblHomeAddress"
        Me.lblHomeAddress.Size = New System.Drawing.Size(136, 72)
        Me.lblHomeAddress.TabIndex = 6
        Me.lblHomeAddress.Text = "Адрес (улица):"
        Me.lblHomeAddress.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblHomeIndex
        '
        Me.lblHomeIndex.AutoSize = True
        Me.lblHomeIndex.BackColor = System.Drawing.Color.Transparent
        Me.lblHomeIndex.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblHomeIndex.Location = New System.Drawing.Point(2, 2)
        Me.lblHomeIndex.Margin = New System.Windows.Forms.Padding(2)
        Me.lblHomeIndex.Name = "lblHomeIndex"
        Me.lblHomeIndex.Size = New System.Drawing.Size(136, 23)
        Me.lblHomeIndex.TabIndex = 0
        Me.lblHomeIndex.Text = "Индекс:"
        Me.lblHomeIndex.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblHomeCity
        '
        Me.lblHomeCity.AutoSize = True
        Me.lblHomeCity.BackColor = System.Drawing.Color.Transparent
        Me.lblHomeCity.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblHomeCity.Location = New System.Drawing.Point(2, 29)
        Me.lblHomeCity.Margin = New System.Windows.Forms.Padding(2)
        Me.lblHomeCity.Name = "lblHomeCity"
        Me.lblHomeCity.Size = New System.Drawing.Size(136, 23)
        Me.lblHomeCity.TabIndex = 4
        Me.lblHomeCity.Text = "Населенный пункт:"
        Me.lblHomeCity.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'gbAdditionInformation
        '
        Me.gbAdditionInformation.AutoSize = True
        Me.gbAdditionInformation.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.gbAdditionInformation.Controls.Add(Me.tlpManagerContactInfo)
        Me.gbAdditionInformation.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbAdditionInformation.Location = New System.Drawing.Point(5, 5)
        Me.gbAdditionInformation.Margin = New System.Windows.Forms.Padding(5)
        Me.gbAdditionInformation.Name = "gbAdditionInformation"
        Me.gbAdditionInformation.Size = New System.Drawing.Size(666, 128)
        Me.gbAdditionInformation.TabIndex = 1
        Me.gbAdditionInformation.TabStop = False
        Me.gbAdditionInformation.Text = "Дополнительные сведения"
        '
        'tlpManagerContactInfo
        '
        Me.tlpManagerContactInfo.AutoSize = True
        Me.tlpManagerContactInfo.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tlpManagerContactInfo.ColumnCount = 4
        Me.tlpManagerContactInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 140.0!))
        Me.tlpManagerContactInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 126.0!))
        Me.tlpManagerContactInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 123.0!))
        Me.tlpManagerContactInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpManagerContactInfo.Controls.Add(Me.tbEmail, 1, 3)
        Me.tlpManagerContactInfo.Controls.Add(Me.lblEmail, 0, 3)
        Me.tlpManagerContactInfo.Controls.Add(Me.tbCell, 1, 2)
        Me.tlpManagerContactInfo.Controls.Add(Me.tbFax, 1, 1)
        Me.tlpManagerContactInfo.Controls.Add(Me.lblPhone, 0, 0)
        Me.tlpManagerContactInfo.Controls.Add(Me.lblFax, 0, 1)
        Me.tlpManagerContactInfo.Controls.Add(Me.tbPhone, 1, 0)
        Me.tlpManagerContactInfo.Controls.Add(Me.lblCell, 0, 2)
        Me.tlpManagerContactInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpManagerContactInfo.Location = New System.Drawing.Point(3, 17)
        Me.tlpManagerContactInfo.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpManagerContactInfo.Name = "tlpManagerContactInfo"
        Me.tlpManagerContactInfo.RowCount = 4
        Me.tlpManagerContactInfo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27.0!))
        Me.tlpManagerContactInfo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27.0!))
        Me.tlpManagerContactInfo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27.0!))
        Me.tlpManagerContactInfo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27.0!))
        Me.tlpManagerContactInfo.Size = New System.Drawing.Size(660, 108)
        Me.tlpManagerContactInfo.TabIndex = 4
        '
        'tbEmail
        '
        Me.tlpManagerContactInfo.SetColumnSpan(Me.tbEmail, 2)
        Me.tbEmail.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbEmail.Location = New System.Drawing.Point(143, 84)
        Me.tbEmail.MaxLength = 50
        Me.tbEmail.Name = "tbEmail"
        Me.tbEmail.Size = New System.Drawing.Size(243, 21)
        Me.tbEmail.TabIndex = 4
        Me.tbEmail.WordWrap = False
        '
        'lblEmail
        '
        Me.lblEmail.AutoSize = True
        Me.lblEmail.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblEmail.Location = New System.Drawing.Point(2, 83)
        Me.lblEmail.Margin = New System.Windows.Forms.Padding(2)
        Me.lblEmail.Name = "lblEmail"
        Me.lblEmail.Size = New System.Drawing.Size(136, 23)
        Me.lblEmail.TabIndex = 15
        Me.lblEmail.Text = "Эл. почта:"
        Me.lblEmail.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tbCell
        '
        Me.tbCell.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbCell.Location = New System.Drawing.Point(143, 57)
        Me.tbCell.MaxLength = 25
        Me.tbCell.Name = "tbCell"
        Me.tbCell.Size = New System.Drawing.Size(120, 21)
        Me.tbCell.TabIndex = 3
        Me.tbCell.WordWrap = False
        '
        'tbFax
        '
        Me.tbFax.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbFax.Location = New System.Drawing.Point(143, 30)
        Me.tbFax.MaxLength = 25
        Me.tbFax.Name = "tbFax"
        Me.tbFax.Size = New System.Drawing.Size(120, 21)
        Me.tbFax.TabIndex = 2
        Me.tbFax.WordWrap = False
        '
        'lblPhone
        '
        Me.lblPhone.AutoSize = True
        Me.lblPhone.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblPhone.Location = New System.Drawing.Point(2, 2)
        Me.lblPhone.Margin = New System.Windows.Forms.Padding(2)
        Me.lblPhone.Name = "lblPhone"
        Me.lblPhone.Size = New System.Drawing.Size(136, 23)
        Me.lblPhone.TabIndex = 9
        Me.lblPhone.Text = "Телефон:"
        Me.lblPhone.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblFax
        '
        Me.lblFax.AutoSize = True
        Me.lblFax.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblFax.Location = New System.Drawing.Point(2, 29)
        Me.lblFax.Margin = New System.Windows.Forms.Padding(2)
        Me.lblFax.Name = "lblFax"
        Me.lblFax.Size = New System.Drawing.Size(136, 23)
        Me.lblFax.TabIndex = 13
        Me.lblFax.Text = "Факс:"
        Me.lblFax.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tbPhone
        '
        Me.tbPhone.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbPhone.Location = New System.Drawing.Point(143, 3)
        Me.tbPhone.MaxLength = 25
        Me.tbPhone.Name = "tbPhone"
        Me.tbPhone.Size = New System.Drawing.Size(120, 21)
        Me.tbPhone.TabIndex = 1
        Me.tbPhone.WordWrap = False
        '
        'lblCell
        '
        Me.lblCell.AutoSize = True
        Me.lblCell.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblCell.Location = New System.Drawing.Point(2, 56)
        Me.lblCell.Margin = New System.Windows.Forms.Padding(2)
        Me.lblCell.Name = "lblCell"
        Me.lblCell.Size = New System.Drawing.Size(136, 23)
        Me.lblCell.TabIndex = 11
        Me.lblCell.Text = "Моб.:"
        Me.lblCell.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tlpCorAddress
        '
        Me.tlpCorAddress.AutoSize = True
        Me.tlpCorAddress.ColumnCount = 7
        Me.tlpCorAddress.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpCorAddress.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpCorAddress.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpCorAddress.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpCorAddress.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpCorAddress.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpCorAddress.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpCorAddress.Controls.Add(Me.cmbDefaultAddress, 1, 3)
        Me.tlpCorAddress.Controls.Add(Me.tlpReceptionTimeEnd, 5, 0)
        Me.tlpCorAddress.Controls.Add(Me.tlpReceptionTimeBegin, 3, 0)
        Me.tlpCorAddress.Controls.Add(Me.lblReceptionTimeEnd, 4, 0)
        Me.tlpCorAddress.Controls.Add(Me.lblReceptionTime, 0, 0)
        Me.tlpCorAddress.Controls.Add(Me.lblReceptionTimeBegin, 2, 0)
        Me.tlpCorAddress.Controls.Add(Me.lblDefaultAddress, 0, 3)
        Me.tlpCorAddress.Controls.Add(Me.lblCorAddress, 0, 2)
        Me.tlpCorAddress.Controls.Add(Me.linkCorAddress, 1, 2)
        Me.tlpCorAddress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpCorAddress.Location = New System.Drawing.Point(5, 306)
        Me.tlpCorAddress.Margin = New System.Windows.Forms.Padding(5, 5, 8, 5)
        Me.tlpCorAddress.Name = "tlpCorAddress"
        Me.tlpCorAddress.RowCount = 4
        Me.tlpCorAddress.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpCorAddress.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpCorAddress.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpCorAddress.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpCorAddress.Size = New System.Drawing.Size(663, 98)
        Me.tlpCorAddress.TabIndex = 3
        '
        'cmbDefaultAddress
        '
        Me.tlpCorAddress.SetColumnSpan(Me.cmbDefaultAddress, 6)
        Me.cmbDefaultAddress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmbDefaultAddress.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDefaultAddress.ItemHeight = 13
        Me.cmbDefaultAddress.Items.AddRange(New Object() {"Юридический адрес", "Домашний адрес", "Адрес для направления корреспонденции"})
        Me.cmbDefaultAddress.Location = New System.Drawing.Point(196, 74)
        Me.cmbDefaultAddress.Name = "cmbDefaultAddress"
        Me.cmbDefaultAddress.Size = New System.Drawing.Size(464, 21)
        Me.cmbDefaultAddress.TabIndex = 6
        '
        'tlpReceptionTimeEnd
        '
        Me.tlpReceptionTimeEnd.AutoSize = True
        Me.tlpReceptionTimeEnd.ColumnCount = 1
        Me.tlpReceptionTimeEnd.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpReceptionTimeEnd.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpReceptionTimeEnd.Controls.Add(Me.tbReceptionTimeEnd, 0, 0)
        Me.tlpReceptionTimeEnd.Controls.Add(Me.dtpReceptionTimeEnd, 0, 1)
        Me.tlpReceptionTimeEnd.Location = New System.Drawing.Point(356, 0)
        Me.tlpReceptionTimeEnd.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpReceptionTimeEnd.Name = "tlpReceptionTimeEnd"
        Me.tlpReceptionTimeEnd.RowCount = 2
        Me.tlpReceptionTimeEnd.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpReceptionTimeEnd.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpReceptionTimeEnd.Size = New System.Drawing.Size(61, 54)
        Me.tlpReceptionTimeEnd.TabIndex = 8
        '
        'tbReceptionTimeEnd
        '
        Me.tbReceptionTimeEnd.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbReceptionTimeEnd.Location = New System.Drawing.Point(3, 3)
        Me.tbReceptionTimeEnd.Name = "tbReceptionTimeEnd"
        Me.tbReceptionTimeEnd.Size = New System.Drawing.Size(55, 21)
        Me.tbReceptionTimeEnd.TabIndex = 4
        '
        'dtpReceptionTimeEnd
        '
        Me.dtpReceptionTimeEnd.CustomFormat = "HH:mm tt"
        Me.dtpReceptionTimeEnd.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dtpReceptionTimeEnd.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpReceptionTimeEnd.Location = New System.Drawing.Point(3, 30)
        Me.dtpReceptionTimeEnd.Name = "dtpReceptionTimeEnd"
        Me.dtpReceptionTimeEnd.ShowUpDown = True
        Me.dtpReceptionTimeEnd.Size = New System.Drawing.Size(55, 21)
        Me.dtpReceptionTimeEnd.TabIndex = 4
        Me.dtpReceptionTimeEnd.Visible = False
        '
        'tlpReceptionTimeBegin
        '
        Me.tlpReceptionTimeBegin.AutoSize = True
        Me.tlpReceptionTimeBegin.ColumnCount = 1
        Me.tlpReceptionTimeBegin.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpReceptionTimeBegin.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpReceptionTimeBegin.Controls.Add(Me.tbReceptionTimeBegin, 0, 0)
        Me.tlpReceptionTimeBegin.Controls.Add(Me.dtpReceptionTimeBegin, 0, 1)
        Me.tlpReceptionTimeBegin.Location = New System.Drawing.Point(272, 0)
        Me.tlpReceptionTimeBegin.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpReceptionTimeBegin.Name = "tlpReceptionTimeBegin"
        Me.tlpReceptionTimeBegin.RowCount = 2
        Me.tlpReceptionTimeBegin.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpReceptionTimeBegin.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpReceptionTimeBegin.Size = New System.Drawing.Size(61, 54)
        Me.tlpReceptionTimeBegin.TabIndex = 69
        '
        'tbReceptionTimeBegin
        '
        Me.tbReceptionTimeBegin.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbReceptionTimeBegin.Location = New System.Drawing.Point(3, 3)
        Me.tbReceptionTimeBegin.Name = "tbReceptionTimeBegin"
        Me.tbReceptionTimeBegin.Size = New System.Drawing.Size(55, 21)
        Me.tbReceptionTimeBegin.TabIndex = 3
        '
        'dtpReceptionTimeBegin
        '
        Me.dtpReceptionTimeBegin.CustomFormat = "HH:mm tt"
        Me.dtpReceptionTimeBegin.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dtpReceptionTimeBegin.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpReceptionTimeBegin.Location = New System.Drawing.Point(3, 30)
        Me.dtpReceptionTimeBegin.Name = "dtpReceptionTimeBegin"
        Me.dtpReceptionTimeBegin.ShowUpDown = True
        Me.dtpReceptionTimeBegin.Size = New System.Drawing.Size(55, 21)
        Me.dtpReceptionTimeBegin.TabIndex = 3
        Me.dtpReceptionTimeBegin.Visible = False
        '
        'lblReceptionTimeEnd
        '
        Me.lblReceptionTimeEnd.AutoSize = True
        Me.lblReceptionTimeEnd.BackColor = System.Drawing.Color.Transparent
        Me.lblReceptionTimeEnd.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblReceptionTimeEnd.Location = New System.Drawing.Point(335, 2)
        Me.lblReceptionTimeEnd.Margin = New System.Windows.Forms.Padding(2)
        Me.lblReceptionTimeEnd.Name = "lblReceptionTimeEnd"
        Me.lblReceptionTimeEnd.Size = New System.Drawing.Size(19, 50)
        Me.lblReceptionTimeEnd.TabIndex = 68
        Me.lblReceptionTimeEnd.Text = "по"
        Me.lblReceptionTimeEnd.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblReceptionTime
        '
        Me.lblReceptionTime.AutoSize = True
        Me.lblReceptionTime.BackColor = System.Drawing.Color.Transparent
        Me.tlpCorAddress.SetColumnSpan(Me.lblReceptionTime, 2)
        Me.lblReceptionTime.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblReceptionTime.Location = New System.Drawing.Point(2, 2)
        Me.lblReceptionTime.Margin = New System.Windows.Forms.Padding(2)
        Me.lblReceptionTime.Name = "lblReceptionTime"
        Me.lblReceptionTime.Size = New System.Drawing.Size(252, 50)
        Me.lblReceptionTime.TabIndex = 8
        Me.lblReceptionTime.Text = "Приёмное время (ознакомления с материалами):"
        Me.lblReceptionTime.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblReceptionTimeBegin
        '
        Me.lblReceptionTimeBegin.AutoSize = True
        Me.lblReceptionTimeBegin.BackColor = System.Drawing.Color.Transparent
        Me.lblReceptionTimeBegin.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblReceptionTimeBegin.Location = New System.Drawing.Point(258, 2)
        Me.lblReceptionTimeBegin.Margin = New System.Windows.Forms.Padding(2)
        Me.lblReceptionTimeBegin.Name = "lblReceptionTimeBegin"
        Me.lblReceptionTimeBegin.Size = New System.Drawing.Size(12, 50)
        Me.lblReceptionTimeBegin.TabIndex = 69
        Me.lblReceptionTimeBegin.Text = "с"
        Me.lblReceptionTimeBegin.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblDefaultAddress
        '
        Me.lblDefaultAddress.AutoSize = True
        Me.lblDefaultAddress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDefaultAddress.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblDefaultAddress.Location = New System.Drawing.Point(2, 73)
        Me.lblDefaultAddress.Margin = New System.Windows.Forms.Padding(2)
        Me.lblDefaultAddress.Name = "lblDefaultAddress"
        Me.lblDefaultAddress.Size = New System.Drawing.Size(189, 23)
        Me.lblDefaultAddress.TabIndex = 4
        Me.lblDefaultAddress.Text = "Рабочий адрес управляющего:"
        Me.lblDefaultAddress.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblCorAddress
        '
        Me.lblCorAddress.AutoSize = True
        Me.lblCorAddress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblCorAddress.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblCorAddress.Location = New System.Drawing.Point(2, 56)
        Me.lblCorAddress.Margin = New System.Windows.Forms.Padding(2)
        Me.lblCorAddress.Name = "lblCorAddress"
        Me.lblCorAddress.Size = New System.Drawing.Size(189, 13)
        Me.lblCorAddress.TabIndex = 7
        Me.lblCorAddress.Text = "Адрес для корреспонденции:"
        Me.lblCorAddress.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'linkCorAddress
        '
        Me.linkCorAddress.AutoSize = True
        Me.tlpCorAddress.SetColumnSpan(Me.linkCorAddress, 6)
        Me.linkCorAddress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.linkCorAddress.Location = New System.Drawing.Point(195, 56)
        Me.linkCorAddress.Margin = New System.Windows.Forms.Padding(2)
        Me.linkCorAddress.Name = "linkCorAddress"
        Me.linkCorAddress.Size = New System.Drawing.Size(466, 13)
        Me.linkCorAddress.TabIndex = 5
        Me.linkCorAddress.TabStop = True
        Me.linkCorAddress.Text = "Введите адрес для корреспонденции"
        '
        'tabSign
        '
        Me.tabSign.BackColor = System.Drawing.SystemColors.Control
        Me.tabSign.Controls.Add(Me.tlpTabSignature)
        Me.tabSign.Location = New System.Drawing.Point(4, 24)
        Me.tabSign.Name = "tabSign"
        Me.tabSign.Size = New System.Drawing.Size(676, 409)
        Me.tabSign.TabIndex = 5
        Me.tabSign.Text = "Подпись"
        '
        'tlpTabSignature
        '
        Me.tlpTabSignature.AutoSize = True
        Me.tlpTabSignature.ColumnCount = 1
        Me.tlpTabSignature.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpTabSignature.Controls.Add(Me.gbSignIs, 0, 1)
        Me.tlpTabSignature.Controls.Add(Me.linkSignAddHelp, 0, 4)
        Me.tlpTabSignature.Controls.Add(Me.linkSignFileAction, 0, 2)
        Me.tlpTabSignature.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpTabSignature.Location = New System.Drawing.Point(0, 0)
        Me.tlpTabSignature.Name = "tlpTabSignature"
        Me.tlpTabSignature.RowCount = 5
        Me.tlpTabSignature.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpTabSignature.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpTabSignature.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpTabSignature.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpTabSignature.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpTabSignature.Size = New System.Drawing.Size(676, 409)
        Me.tlpTabSignature.TabIndex = 4
        '
        'gbSignIs
        '
        Me.gbSignIs.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.gbSignIs.Controls.Add(Me.lblSignIsNotLoaded)
        Me.gbSignIs.Controls.Add(Me.pbManagerSign)
        Me.gbSignIs.Location = New System.Drawing.Point(149, 76)
        Me.gbSignIs.Name = "gbSignIs"
        Me.gbSignIs.Size = New System.Drawing.Size(378, 221)
        Me.gbSignIs.TabIndex = 2
        Me.gbSignIs.TabStop = False
        Me.gbSignIs.Text = "Скан подписи для факсимильного воспроизведения (см ст.160 ГК РФ)"
        '
        'lblSignIsNotLoaded
        '
        Me.lblSignIsNotLoaded.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblSignIsNotLoaded.Location = New System.Drawing.Point(3, 17)
        Me.lblSignIsNotLoaded.Name = "lblSignIsNotLoaded"
        Me.lblSignIsNotLoaded.Size = New System.Drawing.Size(372, 201)
        Me.lblSignIsNotLoaded.TabIndex = 5
        Me.lblSignIsNotLoaded.Text = "Изображение не загружено"
        Me.lblSignIsNotLoaded.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pbManagerSign
        '
        Me.pbManagerSign.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pbManagerSign.Location = New System.Drawing.Point(3, 17)
        Me.pbManagerSign.Name = "pbManagerSign"
        Me.pbManagerSign.Size = New System.Drawing.Size(372, 201)
        Me.pbManagerSign.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.pbManagerSign.TabIndex = 0
        Me.pbManagerSign.TabStop = False
        '
        'linkSignAddHelp
        '
        Me.linkSignAddHelp.AutoSize = True
        Me.linkSignAddHelp.Location = New System.Drawing.Point(5, 391)
        Me.linkSignAddHelp.Margin = New System.Windows.Forms.Padding(5)
        Me.linkSignAddHelp.Name = "linkSignAddHelp"
        Me.linkSignAddHelp.Size = New System.Drawing.Size(263, 13)
        Me.linkSignAddHelp.TabIndex = 1
        Me.linkSignAddHelp.TabStop = True
        Me.linkSignAddHelp.Text = "Инструкция по добавлению подписи в документы"
        '
        'linkSignFileAction
        '
        Me.linkSignFileAction.Dock = System.Windows.Forms.DockStyle.Fill
        Me.linkSignFileAction.Location = New System.Drawing.Point(3, 300)
        Me.linkSignFileAction.Name = "linkSignFileAction"
        Me.linkSignFileAction.Size = New System.Drawing.Size(670, 13)
        Me.linkSignFileAction.TabIndex = 4
        Me.linkSignFileAction.TabStop = True
        Me.linkSignFileAction.Text = "Загрузить"
        Me.linkSignFileAction.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'tlpMain
        '
        Me.tlpMain.AutoSize = True
        Me.tlpMain.ColumnCount = 1
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMain.Controls.Add(Me.tlpButtons, 0, 1)
        Me.tlpMain.Controls.Add(Me.tcProps, 0, 0)
        Me.tlpMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpMain.Location = New System.Drawing.Point(0, 0)
        Me.tlpMain.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpMain.Name = "tlpMain"
        Me.tlpMain.RowCount = 2
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.Size = New System.Drawing.Size(684, 471)
        Me.tlpMain.TabIndex = 3
        '
        'tlpButtons
        '
        Me.tlpButtons.AutoSize = True
        Me.tlpButtons.ColumnCount = 2
        Me.tlpButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpButtons.Controls.Add(Me.btnOk, 0, 0)
        Me.tlpButtons.Controls.Add(Me.btnCancel, 1, 0)
        Me.tlpButtons.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpButtons.Location = New System.Drawing.Point(0, 437)
        Me.tlpButtons.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpButtons.Name = "tlpButtons"
        Me.tlpButtons.RowCount = 1
        Me.tlpButtons.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpButtons.Size = New System.Drawing.Size(684, 34)
        Me.tlpButtons.TabIndex = 0
        '
        'FormManagerProps
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSize = True
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(684, 471)
        Me.Controls.Add(Me.tlpMain)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormManagerProps"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Свойства управляющего"
        Me.tabAuthData.ResumeLayout(False)
        Me.GroupBox9.ResumeLayout(False)
        Me.GroupBox9.PerformLayout()
        Me.GroupBoxDordador.ResumeLayout(False)
        Me.GroupBoxDordador.PerformLayout()
        Me.GroupBox13.ResumeLayout(False)
        Me.GroupBox13.PerformLayout()
        Me.GroupBox12.ResumeLayout(False)
        Me.GroupBox12.PerformLayout()
        Me.GroupBox11.ResumeLayout(False)
        Me.GroupBox11.PerformLayout()
        Me.tabParams.ResumeLayout(False)
        Me.tabParams.PerformLayout()
        Me.pnlPreview.ResumeLayout(False)
        Me.pnlPreview.PerformLayout()
        CType(Me.pbLogoPreview, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabInfo.ResumeLayout(False)
        Me.tabInfo.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.tabPropsGeneral.ResumeLayout(False)
        Me.tabPropsGeneral.PerformLayout()
        Me.tlpTabPropsGeneral.ResumeLayout(False)
        Me.tlpTabPropsGeneral.PerformLayout()
        Me.gbManagerLegalAddress.ResumeLayout(False)
        Me.gbManagerLegalAddress.PerformLayout()
        Me.tlpManagerLegalAddress.ResumeLayout(False)
        Me.tlpManagerLegalAddress.PerformLayout()
        Me.gbSROInfo.ResumeLayout(False)
        Me.gbSROInfo.PerformLayout()
        Me.tlpSROInfo.ResumeLayout(False)
        Me.tlpSROInfo.PerformLayout()
        Me.tlpManagerInfo.ResumeLayout(False)
        Me.tlpManagerInfo.PerformLayout()
        Me.gbManagerPhoto.ResumeLayout(False)
        Me.tlpManagerPhoto.ResumeLayout(False)
        CType(Me.pbManagerPhoto, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tcProps.ResumeLayout(False)
        Me.tabAddresses.ResumeLayout(False)
        Me.tabAddresses.PerformLayout()
        Me.tlpTabManagerContactInfo.ResumeLayout(False)
        Me.tlpTabManagerContactInfo.PerformLayout()
        Me.gbManagerHomeAddress.ResumeLayout(False)
        Me.gbManagerHomeAddress.PerformLayout()
        Me.tlpManagerHomeAddress.ResumeLayout(False)
        Me.tlpManagerHomeAddress.PerformLayout()
        Me.gbAdditionInformation.ResumeLayout(False)
        Me.gbAdditionInformation.PerformLayout()
        Me.tlpManagerContactInfo.ResumeLayout(False)
        Me.tlpManagerContactInfo.PerformLayout()
        Me.tlpCorAddress.ResumeLayout(False)
        Me.tlpCorAddress.PerformLayout()
        Me.tlpReceptionTimeEnd.ResumeLayout(False)
        Me.tlpReceptionTimeEnd.PerformLayout()
        Me.tlpReceptionTimeBegin.ResumeLayout(False)
        Me.tlpReceptionTimeBegin.PerformLayout()
        Me.tabSign.ResumeLayout(False)
        Me.tabSign.PerformLayout()
        Me.tlpTabSignature.ResumeLayout(False)
        Me.tlpTabSignature.PerformLayout()
        Me.gbSignIs.ResumeLayout(False)
        CType(Me.pbManagerSign, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tlpMain.ResumeLayout(False)
        Me.tlpMain.PerformLayout()
        Me.tlpButtons.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
