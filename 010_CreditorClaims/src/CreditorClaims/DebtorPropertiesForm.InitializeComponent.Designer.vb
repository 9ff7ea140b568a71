Imports GARTARO.Data.CS.PassportDocument.Controls

Namespace CreditorClaims
Partial Class DebtorPropertiesForm
    Inherits System.Windows.Forms.Form

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DebtorPropertiesForm))
        Dim PassportInfo3 As GALRIRIX.GARTARO.Domain.PassportDocument.PassportInfo = New GALRIRIX.GARTARO.Domain.PassportDocument.PassportInfo()
        Dim PassportInfo4 As GALRIRIX.GARTARO.Domain.PassportDocument.PassportInfo = New GALRIRIX.GARTARO.Domain.PassportDocument.PassportInfo()
        Me.BottomPanel = New System.Windows.Forms.Panel()
        Me.btnExtractFromEGRUL = New System.Windows.Forms.Button()
        Me.PackageSpousesWardsButton = New System.Windows.Forms.Button()
        Me.btnPrint = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.tipValidation = New System.Windows.Forms.ToolTip(Me.Components)
        Me.ChangeCategoryToolTip = New System.Windows.Forms.ToolTip(Me.Components)
        Me.btnChangeCategory = New BuilderIconButton()
        Me.ButtonImageList = New System.Windows.Forms.ImageList(Me.Components)
        Me.PreviousNamesToolTip = New System.Windows.Forms.ToolTip(Me.Components)
        Me.tabPreviousNames = New System.Windows.Forms.TabPage()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.lnkPreviousPassport = New GARTARO.Data.CS.PassportDocument.Controls.PassportLinkLabel()
        Me.mtbBirthDate1 = New System.Windows.Forms.MaskedTextBox()
        Me.PreviousBirthDatePicker = New GALRIRIX.GARTARO.Common.DatePicker()
        Me.tbBirthPlace = New System.Windows.Forms.TextBox()
        Me.BirthPlaceLabel = New System.Windows.Forms.Label()
        Me.PreviousBirthDateLabel = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.panelPreviousNamesFields = New System.Windows.Forms.Panel()
        Me.ctlPreviousFIO5 = New PersonNameInput()
        Me.ctlPreviousFIO4 = New PersonNameInput()
        Me.ctlPreviousFIO3 = New PersonNameInput()
        Me.ctlPreviousFIO2 = New PersonNameInput()
        Me.ctlPreviousFIO1 = New PersonNameInput()
        Me.panelFormulationExample = New System.Windows.Forms.Panel()
        Me.FormulationExampleBox = New System.Windows.Forms.TextBox()
        Me.FormulationExampleLabel = New System.Windows.Forms.Label()
        Me.tabPropsPhysical = New System.Windows.Forms.TabPage()
        Me.UcPhysicalProps1 = New PhysicalPropsControl()
        Me.tabPropsGeneralPhysical = New System.Windows.Forms.TabPage()
        Me.ButtonsFlowPanel = New System.Windows.Forms.FlowLayoutPanel()
        Me.PassportDataTable = New System.Windows.Forms.TableLayoutPanel()
        Me.PhysicalPassportDataLabel = New System.Windows.Forms.Label()
        Me.CopyPassportLink = New System.Windows.Forms.LinkLabel()
        Me.lnkPassport = New GARTARO.Data.CS.PassportDocument.Controls.PassportLinkLabel()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.PhysicalBirthDateLabel = New System.Windows.Forms.Label()
        Me.PhysicalBirthDatePicker = New GALRIRIX.GARTARO.Common.DatePicker()
        Me.tbPhysicalPlaceBirth = New System.Windows.Forms.TextBox()
        Me.PhysicalBirthPlaceLabel = New System.Windows.Forms.Label()
        Me.mtbPhysicalDateBirth = New System.Windows.Forms.MaskedTextBox()
        Me.PhysicalStatusLabel = New System.Windows.Forms.Label()
        Me.PhysicalStatusPanel = New System.Windows.Forms.Panel()
        Me.rbIsEmployable = New System.Windows.Forms.RadioButton()
        Me.rbIsPensioner = New System.Windows.Forms.RadioButton()
        Me.mtbPhysicalSNILS = New System.Windows.Forms.MaskedTextBox()
        Me.tbPhysicalOGRN = New System.Windows.Forms.TextBox()
        Me.tbPhysicalINN = New System.Windows.Forms.TextBox()
        Me.tbPhysicalFirstName = New System.Windows.Forms.TextBox()
        Me.tbPhysicalMiddlename = New System.Windows.Forms.TextBox()
        Me.tbPhysicalLastName = New System.Windows.Forms.TextBox()
        Me.PhysicalOgrnLabel = New System.Windows.Forms.Label()
        Me.PhysicalSnilsLabel = New System.Windows.Forms.Label()
        Me.PhysicalInnLabel = New System.Windows.Forms.Label()
        Me.rbPhysicalWoman = New System.Windows.Forms.RadioButton()
        Me.rbPhysicalMan = New System.Windows.Forms.RadioButton()
        Me.PhysicalSexLabel = New System.Windows.Forms.Label()
        Me.PhysicalLastNameLabel = New System.Windows.Forms.Label()
        Me.PhysicalFirstNameLabel = New System.Windows.Forms.Label()
        Me.PhysicalMiddleNameLabel = New System.Windows.Forms.Label()
        Me.SearchAccountBox = New System.Windows.Forms.TextBox()
        Me.SearchAccountLabel = New System.Windows.Forms.Label()
        Me.tabAccount = New System.Windows.Forms.TabPage()
        Me.btnImportAccounts = New System.Windows.Forms.Button()
        Me.menuGenerateAccountRequest = New MenuButton()
        Me.btnCards = New System.Windows.Forms.Button()
        Me.NoteLabel = New System.Windows.Forms.Label()
        Me.NoteBox = New System.Windows.Forms.TextBox()
        Me.AccountAddButton = New System.Windows.Forms.Button()
        Me.mnuBtnAccountType = New MenuButton()
        Me.lstAccounts = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.btnAccountProps = New System.Windows.Forms.Button()
        Me.AccountDeleteButton = New System.Windows.Forms.Button()
        Me.tabAddress = New System.Windows.Forms.TabPage()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.txtAddress2 = New System.Windows.Forms.TextBox()
        Me.Address2Label = New System.Windows.Forms.Label()
        Me.txtCity2 = New System.Windows.Forms.TextBox()
        Me.City2Label = New System.Windows.Forms.Label()
        Me.cmbRegion2 = New System.Windows.Forms.ComboBox()
        Me.Region2Label = New System.Windows.Forms.Label()
        Me.txtIndex2 = New System.Windows.Forms.TextBox()
        Me.Index2Label = New System.Windows.Forms.Label()
        Me.CopyRealAddressLink = New System.Windows.Forms.LinkLabel()
        Me.chbCopy = New System.Windows.Forms.CheckBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.txtAddress = New System.Windows.Forms.TextBox()
        Me.AddressLabel = New System.Windows.Forms.Label()
        Me.txtCity = New System.Windows.Forms.TextBox()
        Me.CityLabel = New System.Windows.Forms.Label()
        Me.cmbRegion = New System.Windows.Forms.ComboBox()
        Me.RegionLabel = New System.Windows.Forms.Label()
        Me.txtIndex = New System.Windows.Forms.TextBox()
        Me.IndexLabel = New System.Windows.Forms.Label()
        Me.CopyRegAddressLink = New System.Windows.Forms.LinkLabel()
        Me.ctlPhonePicker = New GALRIRIX.GARTARO.Common.PhonePicker()
        Me.tabProps = New System.Windows.Forms.TabControl()
        Me.tabPropsGeneral = New System.Windows.Forms.TabPage()
        Me.txtRegPFR = New System.Windows.Forms.TextBox()
        Me.txtRegFSS = New System.Windows.Forms.TextBox()
        Me.txtTerritoryFactor = New System.Windows.Forms.TextBox()
        Me.mtbEGRULExclusionDate = New System.Windows.Forms.MaskedTextBox()
        Me.txtEGRULExclusionNumber = New System.Windows.Forms.TextBox()
        Me.txtFullName = New System.Windows.Forms.TextBox()
        Me.txtOkpo = New System.Windows.Forms.TextBox()
        Me.txtOkved = New System.Windows.Forms.TextBox()
        Me.txtOgrn = New System.Windows.Forms.TextBox()
        Me.txtActivity = New System.Windows.Forms.TextBox()
        Me.KppBox2 = New System.Windows.Forms.TextBox()
        Me.txtINN = New System.Windows.Forms.TextBox()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.txtEmployer = New System.Windows.Forms.TextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.llDeptorWorker = New System.Windows.Forms.LinkLabel()
        Me.DatePicker1 = New GALRIRIX.GARTARO.Common.DatePicker()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.DateLabel = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.linkIFNS = New GALRIRIX.GARTARO.UIBase.UCObjectPicker()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.cmbCategory = New System.Windows.Forms.ComboBox()
        Me.CategoryLabel = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.label10 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.cbSecurityLevels = New System.Windows.Forms.ComboBox()
        Me.SecurityLabel = New System.Windows.Forms.Label()
        Me.rbTypeFizlico = New System.Windows.Forms.RadioButton()
        Me.txtManagerMiddleName = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.txtManagerLastName = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txtManagerFirstName = New System.Windows.Forms.TextBox()
        Me.rbTypeUrlico = New System.Windows.Forms.RadioButton()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.lblMName = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblName = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.CopyPassportToolTip = New System.Windows.Forms.ToolTip(Me.Components)
        Me.BottomPanel.SuspendLayout()
        Me.tabPreviousNames.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.panelPreviousNamesFields.SuspendLayout()
        Me.panelFormulationExample.SuspendLayout()
        Me.tabPropsPhysical.SuspendLayout()
        Me.tabPropsGeneralPhysical.SuspendLayout()
        Me.ButtonsFlowPanel.SuspendLayout()
        Me.PassportDataTable.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.PhysicalStatusPanel.SuspendLayout()
        Me.tabAccount.SuspendLayout()
        Me.tabAddress.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.tabProps.SuspendLayout()
        Me.tabPropsGeneral.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'BottomPanel
        '
        Me.BottomPanel.Controls.Add(Me.btnExtractFromEGRUL)
        Me.BottomPanel.Controls.Add(Me.PackageSpousesWardsButton)
        Me.BottomPanel.Controls.Add(Me.btnPrint)
        Me.BottomPanel.Controls.Add(Me.btnCancel)
        Me.BottomPanel.Controls.Add(Me.btnOk)
        Me.BottomPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BottomPanel.Location = New System.Drawing.Point(4, 444)
        Me.BottomPanel.Name = "Panel1"
        Me.BottomPanel.Size = New System.Drawing.Size(634, 36)
        Me.BottomPanel.TabIndex = 6
        '
        'btnExtractFromEGRUL
        '
        Me.btnExtractFromEGRUL.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnExtractFromEGRUL.Location = New System.Drawing.Point(269, 8)
        Me.btnExtractFromEGRUL.Name = "btnExtractFromEGRUL"
        Me.btnExtractFromEGRUL.Size = New System.Drawing.Size(152, 23)
        Me.btnExtractFromEGRUL.TabIndex = 20
        Me.btnExtractFromEGRUL.Text = "Cправка по предприятию"
        Me.btnExtractFromEGRUL.UseVisualStyleBackColor = True
        '
        'PackageSpousesWardsButton
        '
        Me.PackageSpousesWardsButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.PackageSpousesWardsButton.BackColor = System.Drawing.Color.FromArgb(CType(CType(217, Byte), Integer), CType(CType(69, Byte), Integer), CType(CType(74, Byte), Integer))
        Me.PackageSpousesWardsButton.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(217, Byte), Integer), CType(CType(69, Byte), Integer), CType(CType(74, Byte), Integer))
        Me.PackageSpousesWardsButton.FlatAppearance.BorderSize = 0
        Me.PackageSpousesWardsButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.PackageSpousesWardsButton.ForeColor = System.Drawing.SystemColors.Control
        Me.PackageSpousesWardsButton.Location = New System.Drawing.Point(16, 8)
        Me.PackageSpousesWardsButton.Name = "btnPackageSpousesWards"
        Me.PackageSpousesWardsButton.Size = New System.Drawing.Size(168, 24)
        Me.PackageSpousesWardsButton.TabIndex = 26
        Me.PackageSpousesWardsButton.Text = "Пакет запросов по супругам"
        Me.PackageSpousesWardsButton.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.PackageSpousesWardsButton.UseCompatibleTextRendering = True
        Me.PackageSpousesWardsButton.UseVisualStyleBackColor = False
        Me.PackageSpousesWardsButton.Visible = False
        '
        'btnPrint
        '
        Me.btnPrint.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnPrint.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnPrint.Location = New System.Drawing.Point(164, 8)
        Me.btnPrint.Name = "btnPrint"
        Me.btnPrint.Size = New System.Drawing.Size(96, 24)
        Me.btnPrint.TabIndex = 25
        Me.btnPrint.Text = "Печать"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(534, 7)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 24)
        Me.btnCancel.TabIndex = 24
        Me.btnCancel.Text = "Отмена"
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOk.Location = New System.Drawing.Point(437, 7)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(96, 24)
        Me.btnOk.TabIndex = 23
        Me.btnOk.Text = "ОК"
        '
        'tipValidation
        '
        Me.tipValidation.AutoPopDelay = 5000
        Me.tipValidation.InitialDelay = 500
        Me.tipValidation.ReshowDelay = 500
        '
        'ChangeCategoryToolTip
        '
        Me.ChangeCategoryToolTip.AutoPopDelay = 5000
        Me.ChangeCategoryToolTip.InitialDelay = 500
        Me.ChangeCategoryToolTip.ReshowDelay = 500
        '
        'btnChangeCategory
        '
        Me.btnChangeCategory.Location = New System.Drawing.Point(583, 352)
        Me.btnChangeCategory.Name = "btnChangeCategory"
        Me.btnChangeCategory.Size = New System.Drawing.Size(26, 24)
        Me.btnChangeCategory.TabIndex = 22
        Me.ChangeCategoryToolTip.SetToolTip(Me.btnChangeCategory, "Установить/отменить категорию должника 'застройщик'")
        Me.btnChangeCategory.UseVisualStyleBackColor = True
        '
        'ButtonImageList
        '
        Me.ButtonImageList.ImageStream = CType(resources.GetObject("imglButton.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ButtonImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.ButtonImageList.Images.SetKeyName(0, "")
        Me.ButtonImageList.Images.SetKeyName(1, "")
        '
        'tabPreviousNames
        '
        Me.tabPreviousNames.BackColor = System.Drawing.SystemColors.Control
        Me.tabPreviousNames.Controls.Add(Me.Panel2)
        Me.tabPreviousNames.Controls.Add(Me.panelPreviousNamesFields)
        Me.tabPreviousNames.Controls.Add(Me.panelFormulationExample)
        Me.tabPreviousNames.Location = New System.Drawing.Point(4, 24)
        Me.tabPreviousNames.Name = "tabPreviousNames"
        Me.tabPreviousNames.Padding = New System.Windows.Forms.Padding(3)
        Me.tabPreviousNames.Size = New System.Drawing.Size(626, 412)
        Me.tabPreviousNames.TabIndex = 5
        Me.tabPreviousNames.Text = "Предыдущие данные ФЛ"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.lnkPreviousPassport)
        Me.Panel2.Controls.Add(Me.mtbBirthDate1)
        Me.Panel2.Controls.Add(Me.PreviousBirthDatePicker)
        Me.Panel2.Controls.Add(Me.tbBirthPlace)
        Me.Panel2.Controls.Add(Me.BirthPlaceLabel)
        Me.Panel2.Controls.Add(Me.PreviousBirthDateLabel)
        Me.Panel2.Controls.Add(Me.Label21)
        Me.Panel2.Location = New System.Drawing.Point(4, 247)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(610, 132)
        Me.Panel2.TabIndex = 12
        '
        'lnkPreviousPassport
        '
        Me.lnkPreviousPassport.AutoSize = True
        Me.lnkPreviousPassport.IsShortMode = True
        Me.lnkPreviousPassport.Location = New System.Drawing.Point(11, 19)
        Me.lnkPreviousPassport.MaximumSize = New System.Drawing.Size(570, 26)
        Me.lnkPreviousPassport.Name = "lnkPreviousPassport"
        PassportInfo3.BirthDate = Nothing
        PassportInfo3.BirthPlace = ""
        PassportInfo3.GivenBy = ""
        PassportInfo3.GivenCode = ""
        PassportInfo3.GivenDate = Nothing
        PassportInfo3.Number = ""
        PassportInfo3.Serial = ""
        Me.lnkPreviousPassport.Passport = PassportInfo3
        Me.lnkPreviousPassport.Size = New System.Drawing.Size(181, 13)
        Me.lnkPreviousPassport.SupportIsActive = False
        Me.lnkPreviousPassport.TabIndex = 1
        Me.lnkPreviousPassport.TabStop = True
        Me.lnkPreviousPassport.Text = "Кликните, чтобы указать данные"
        Me.lnkPreviousPassport.Token = Nothing
        '
        'mtbBirthDate1
        '
        Me.mtbBirthDate1.Location = New System.Drawing.Point(111, 37)
        Me.mtbBirthDate1.Mask = "00/00/0000"
        Me.mtbBirthDate1.Name = "mtbBirthDate1"
        Me.mtbBirthDate1.Size = New System.Drawing.Size(100, 21)
        Me.mtbBirthDate1.TabIndex = 8
        Me.mtbBirthDate1.ValidatingType = GetType(Date)
        '
        'PreviousBirthDatePicker
        '
        Me.PreviousBirthDatePicker.DateFormat = GALRIRIX.GARTARO.Common.Util.DateFormat.ddMMyyyy
        Me.PreviousBirthDatePicker.Location = New System.Drawing.Point(217, 37)
        Me.PreviousBirthDatePicker.Name = "dpBirthDate2"
        Me.PreviousBirthDatePicker.Size = New System.Drawing.Size(16, 16)
        Me.PreviousBirthDatePicker.TabIndex = 11
        '
        'tbBirthPlace
        '
        Me.tbBirthPlace.Location = New System.Drawing.Point(111, 62)
        Me.tbBirthPlace.Name = "tbBirthPlace"
        Me.tbBirthPlace.Size = New System.Drawing.Size(485, 21)
        Me.tbBirthPlace.TabIndex = 10
        '
        'BirthPlaceLabel
        '
        Me.BirthPlaceLabel.AutoSize = True
        Me.BirthPlaceLabel.Location = New System.Drawing.Point(9, 65)
        Me.BirthPlaceLabel.Name = "Label25"
        Me.BirthPlaceLabel.Size = New System.Drawing.Size(96, 13)
        Me.BirthPlaceLabel.TabIndex = 9
        Me.BirthPlaceLabel.Text = "Место рождения:"
        Me.BirthPlaceLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'PreviousBirthDateLabel
        '
        Me.PreviousBirthDateLabel.AutoSize = True
        Me.PreviousBirthDateLabel.Location = New System.Drawing.Point(16, 40)
        Me.PreviousBirthDateLabel.Name = "previousBirthDate"
        Me.PreviousBirthDateLabel.Size = New System.Drawing.Size(91, 13)
        Me.PreviousBirthDateLabel.TabIndex = 7
        Me.PreviousBirthDateLabel.Text = "Дата рождения:"
        Me.PreviousBirthDateLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label21.Location = New System.Drawing.Point(11, 4)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(215, 13)
        Me.Label21.TabIndex = 0
        Me.Label21.Text = "Предыдущие паспортные данные:"
        '
        'panelPreviousNamesFields
        '
        Me.panelPreviousNamesFields.Controls.Add(Me.ctlPreviousFIO5)
        Me.panelPreviousNamesFields.Controls.Add(Me.ctlPreviousFIO4)
        Me.panelPreviousNamesFields.Controls.Add(Me.ctlPreviousFIO3)
        Me.panelPreviousNamesFields.Controls.Add(Me.ctlPreviousFIO2)
        Me.panelPreviousNamesFields.Controls.Add(Me.ctlPreviousFIO1)
        Me.panelPreviousNamesFields.Location = New System.Drawing.Point(6, 11)
        Me.panelPreviousNamesFields.Name = "panelPreviousNamesFields"
        Me.panelPreviousNamesFields.Size = New System.Drawing.Size(608, 125)
        Me.panelPreviousNamesFields.TabIndex = 11
        '
        'ctlPreviousFIO5
        '
        Me.ctlPreviousFIO5.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.ctlPreviousFIO5.Location = New System.Drawing.Point(0, 96)
        Me.ctlPreviousFIO5.Name = "ctlPreviousFIO5"
        Me.ctlPreviousFIO5.PLastName = ""
        Me.ctlPreviousFIO5.PMiddleName = ""
        Me.ctlPreviousFIO5.PName = ""
        Me.ctlPreviousFIO5.Size = New System.Drawing.Size(605, 27)
        Me.ctlPreviousFIO5.TabIndex = 4
        '
        'ctlPreviousFIO4
        '
        Me.ctlPreviousFIO4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.ctlPreviousFIO4.Location = New System.Drawing.Point(0, 72)
        Me.ctlPreviousFIO4.Name = "ctlPreviousFIO4"
        Me.ctlPreviousFIO4.PLastName = ""
        Me.ctlPreviousFIO4.PMiddleName = ""
        Me.ctlPreviousFIO4.PName = ""
        Me.ctlPreviousFIO4.Size = New System.Drawing.Size(605, 27)
        Me.ctlPreviousFIO4.TabIndex = 3
        '
        'ctlPreviousFIO3
        '
        Me.ctlPreviousFIO3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.ctlPreviousFIO3.Location = New System.Drawing.Point(0, 48)
        Me.ctlPreviousFIO3.Name = "ctlPreviousFIO3"
        Me.ctlPreviousFIO3.PLastName = ""
        Me.ctlPreviousFIO3.PMiddleName = ""
        Me.ctlPreviousFIO3.PName = ""
        Me.ctlPreviousFIO3.Size = New System.Drawing.Size(605, 27)
        Me.ctlPreviousFIO3.TabIndex = 2
        '
        'ctlPreviousFIO2
        '
        Me.ctlPreviousFIO2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.ctlPreviousFIO2.Location = New System.Drawing.Point(0, 24)
        Me.ctlPreviousFIO2.Name = "ctlPreviousFIO2"
        Me.ctlPreviousFIO2.PLastName = ""
        Me.ctlPreviousFIO2.PMiddleName = ""
        Me.ctlPreviousFIO2.PName = ""
        Me.ctlPreviousFIO2.Size = New System.Drawing.Size(605, 27)
        Me.ctlPreviousFIO2.TabIndex = 1
        '
        'ctlPreviousFIO1
        '
        Me.ctlPreviousFIO1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.ctlPreviousFIO1.Location = New System.Drawing.Point(0, 0)
        Me.ctlPreviousFIO1.Name = "ctlPreviousFIO1"
        Me.ctlPreviousFIO1.PLastName = ""
        Me.ctlPreviousFIO1.PMiddleName = ""
        Me.ctlPreviousFIO1.PName = ""
        Me.ctlPreviousFIO1.Size = New System.Drawing.Size(605, 27)
        Me.ctlPreviousFIO1.TabIndex = 0
        '
        'panelFormulationExample
        '
        Me.panelFormulationExample.Controls.Add(Me.FormulationExampleBox)
        Me.panelFormulationExample.Controls.Add(Me.FormulationExampleLabel)
        Me.panelFormulationExample.Location = New System.Drawing.Point(6, 140)
        Me.panelFormulationExample.Name = "panelFormulationExample"
        Me.panelFormulationExample.Size = New System.Drawing.Size(608, 100)
        Me.panelFormulationExample.TabIndex = 5
        '
        'FormulationExampleBox
        '
        Me.FormulationExampleBox.Location = New System.Drawing.Point(9, 21)
        Me.FormulationExampleBox.Multiline = True
        Me.FormulationExampleBox.Name = "txtFormulationExample"
        Me.FormulationExampleBox.ReadOnly = True
        Me.FormulationExampleBox.Size = New System.Drawing.Size(585, 67)
        Me.FormulationExampleBox.TabIndex = 5
        '
        'FormulationExampleLabel
        '
        Me.FormulationExampleLabel.AutoSize = True
        Me.FormulationExampleLabel.Location = New System.Drawing.Point(6, 5)
        Me.FormulationExampleLabel.Name = "lblFormulationExample"
        Me.FormulationExampleLabel.Size = New System.Drawing.Size(280, 13)
        Me.FormulationExampleLabel.TabIndex = 4
        Me.FormulationExampleLabel.Text = "Пример формулировки, которая будет сформирована"
        '
        'tabPropsPhysical
        '
        Me.tabPropsPhysical.BackColor = System.Drawing.SystemColors.Control
        Me.tabPropsPhysical.Controls.Add(Me.UcPhysicalProps1)
        Me.tabPropsPhysical.Location = New System.Drawing.Point(4, 24)
        Me.tabPropsPhysical.Name = "tabPropsPhysical"
        Me.tabPropsPhysical.Size = New System.Drawing.Size(626, 412)
        Me.tabPropsPhysical.TabIndex = 4
        Me.tabPropsPhysical.Text = "Данные по ФЛ"
        '
        'UcPhysicalProps1
        '
        Me.UcPhysicalProps1.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.UcPhysicalProps1.Content = Nothing
        Me.UcPhysicalProps1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UcPhysicalProps1.Location = New System.Drawing.Point(0, 0)
        Me.UcPhysicalProps1.Margin = New System.Windows.Forms.Padding(0, 3, 0, 3)
        Me.UcPhysicalProps1.Name = "UcPhysicalProps1"
        Me.UcPhysicalProps1.PathToIndex = Nothing
        Me.UcPhysicalProps1.Size = New System.Drawing.Size(626, 412)
        Me.UcPhysicalProps1.TabIndex = 0
        '
        'tabPropsGeneralPhysical
        '
        Me.tabPropsGeneralPhysical.BackColor = System.Drawing.SystemColors.Control
        Me.tabPropsGeneralPhysical.Controls.Add(Me.ButtonsFlowPanel)
        Me.tabPropsGeneralPhysical.Controls.Add(Me.mtbPhysicalSNILS)
        Me.tabPropsGeneralPhysical.Controls.Add(Me.tbPhysicalOGRN)
        Me.tabPropsGeneralPhysical.Controls.Add(Me.tbPhysicalINN)
        Me.tabPropsGeneralPhysical.Controls.Add(Me.tbPhysicalFirstName)
        Me.tabPropsGeneralPhysical.Controls.Add(Me.tbPhysicalMiddlename)
        Me.tabPropsGeneralPhysical.Controls.Add(Me.tbPhysicalLastName)
        Me.tabPropsGeneralPhysical.Controls.Add(Me.PhysicalOgrnLabel)
        Me.tabPropsGeneralPhysical.Controls.Add(Me.PhysicalSnilsLabel)
        Me.tabPropsGeneralPhysical.Controls.Add(Me.PhysicalInnLabel)
        Me.tabPropsGeneralPhysical.Controls.Add(Me.rbPhysicalWoman)
        Me.tabPropsGeneralPhysical.Controls.Add(Me.rbPhysicalMan)
        Me.tabPropsGeneralPhysical.Controls.Add(Me.PhysicalSexLabel)
        Me.tabPropsGeneralPhysical.Controls.Add(Me.PhysicalLastNameLabel)
        Me.tabPropsGeneralPhysical.Controls.Add(Me.PhysicalFirstNameLabel)
        Me.tabPropsGeneralPhysical.Controls.Add(Me.PhysicalMiddleNameLabel)
        Me.tabPropsGeneralPhysical.Location = New System.Drawing.Point(4, 24)
        Me.tabPropsGeneralPhysical.Name = "tabPropsGeneralPhysical"
        Me.tabPropsGeneralPhysical.Padding = New System.Windows.Forms.Padding(3)
        Me.tabPropsGeneralPhysical.Size = New System.Drawing.Size(626, 412)
        Me.tabPropsGeneralPhysical.TabIndex = 3
        Me.tabPropsGeneralPhysical.Text = "Общие"
        '
        'ButtonsFlowPanel
        '
        Me.ButtonsFlowPanel.Controls.Add(Me.PassportDataTable)
        Me.ButtonsFlowPanel.Controls.Add(Me.lnkPassport)
        Me.ButtonsFlowPanel.Controls.Add(Me.Panel3)
        Me.ButtonsFlowPanel.Controls.Add(Me.PhysicalStatusLabel)
        Me.ButtonsFlowPanel.Controls.Add(Me.PhysicalStatusPanel)
        Me.ButtonsFlowPanel.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.ButtonsFlowPanel.Location = New System.Drawing.Point(14, 196)
        Me.ButtonsFlowPanel.Name = "FlowLayoutPanel1"
        Me.ButtonsFlowPanel.Size = New System.Drawing.Size(579, 210)
        Me.ButtonsFlowPanel.TabIndex = 42
        '
        'PassportDataTable
        '
        Me.PassportDataTable.ColumnCount = 2
        Me.PassportDataTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.PassportDataTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.PassportDataTable.Controls.Add(Me.PhysicalPassportDataLabel, 0, 0)
        Me.PassportDataTable.Controls.Add(Me.CopyPassportLink, 1, 0)
        Me.PassportDataTable.Location = New System.Drawing.Point(3, 3)
        Me.PassportDataTable.Name = "tblPassportData"
        Me.PassportDataTable.RowCount = 1
        Me.PassportDataTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.PassportDataTable.Size = New System.Drawing.Size(570, 23)
        Me.PassportDataTable.TabIndex = 43
        '
        'PhysicalPassportDataLabel
        '
        Me.PhysicalPassportDataLabel.AutoSize = True
        Me.PhysicalPassportDataLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.PhysicalPassportDataLabel.Location = New System.Drawing.Point(3, 0)
        Me.PhysicalPassportDataLabel.Name = "lblPhysicalPasswordData"
        Me.PhysicalPassportDataLabel.Size = New System.Drawing.Size(133, 13)
        Me.PhysicalPassportDataLabel.TabIndex = 27
        Me.PhysicalPassportDataLabel.Text = "Паспортные данные:"
        '
        'CopyPassportLink
        '
        Me.CopyPassportLink.AutoSize = True
        Me.CopyPassportLink.LinkColor = System.Drawing.Color.FromArgb(CType(CType(80, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(80, Byte), Integer))
        Me.CopyPassportLink.Location = New System.Drawing.Point(142, 0)
        Me.CopyPassportLink.Name = "linkCopyPassport"
        Me.CopyPassportLink.Size = New System.Drawing.Size(180, 13)
        Me.CopyPassportLink.TabIndex = 28
        Me.CopyPassportLink.TabStop = True
        Me.CopyPassportLink.Text = "Скопировать паспортные данные"
        Me.CopyPassportToolTip.SetToolTip(Me.CopyPassportLink, "Скопировать паспортные данные")
        '
        'lnkPassport
        '
        Me.lnkPassport.AutoSize = True
        Me.lnkPassport.IsShortMode = True
        Me.lnkPassport.Location = New System.Drawing.Point(3, 29)
        Me.lnkPassport.MaximumSize = New System.Drawing.Size(570, 26)
        Me.lnkPassport.Name = "lnkPassport"
        PassportInfo4.BirthDate = Nothing
        PassportInfo4.BirthPlace = ""
        PassportInfo4.GivenBy = ""
        PassportInfo4.GivenCode = ""
        PassportInfo4.GivenDate = Nothing
        PassportInfo4.Number = ""
        PassportInfo4.Serial = ""
        Me.lnkPassport.Passport = PassportInfo4
        Me.lnkPassport.Size = New System.Drawing.Size(181, 13)
        Me.lnkPassport.SupportIsActive = False
        Me.lnkPassport.TabIndex = 41
        Me.lnkPassport.TabStop = True
        Me.lnkPassport.Text = "Кликните, чтобы указать данные"
        Me.lnkPassport.Token = Nothing
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.PhysicalBirthDateLabel)
        Me.Panel3.Controls.Add(Me.PhysicalBirthDatePicker)
        Me.Panel3.Controls.Add(Me.tbPhysicalPlaceBirth)
        Me.Panel3.Controls.Add(Me.PhysicalBirthPlaceLabel)
        Me.Panel3.Controls.Add(Me.mtbPhysicalDateBirth)
        Me.Panel3.Location = New System.Drawing.Point(3, 45)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(576, 72)
        Me.Panel3.TabIndex = 42
        '
        'PhysicalBirthDateLabel
        '
        Me.PhysicalBirthDateLabel.AutoSize = True
        Me.PhysicalBirthDateLabel.Location = New System.Drawing.Point(12, 6)
        Me.PhysicalBirthDateLabel.Name = "lblPhysicalDateBirth"
        Me.PhysicalBirthDateLabel.Size = New System.Drawing.Size(91, 13)
        Me.PhysicalBirthDateLabel.TabIndex = 32
        Me.PhysicalBirthDateLabel.Text = "Дата рождения:"
        Me.PhysicalBirthDateLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'PhysicalBirthDatePicker
        '
        Me.PhysicalBirthDatePicker.DateFormat = GALRIRIX.GARTARO.Common.Util.DateFormat.ddMMyyyy
        Me.PhysicalBirthDatePicker.Location = New System.Drawing.Point(211, 5)
        Me.PhysicalBirthDatePicker.Name = "dpPhysicalDateBirth"
        Me.PhysicalBirthDatePicker.Size = New System.Drawing.Size(16, 16)
        Me.PhysicalBirthDatePicker.TabIndex = 17
        '
        'tbPhysicalPlaceBirth
        '
        Me.tbPhysicalPlaceBirth.Location = New System.Drawing.Point(103, 31)
        Me.tbPhysicalPlaceBirth.MaxLength = 255
        Me.tbPhysicalPlaceBirth.Multiline = True
        Me.tbPhysicalPlaceBirth.Name = "tbPhysicalPlaceBirth"
        Me.tbPhysicalPlaceBirth.Size = New System.Drawing.Size(467, 34)
        Me.tbPhysicalPlaceBirth.TabIndex = 18
        '
        'PhysicalBirthPlaceLabel
        '
        Me.PhysicalBirthPlaceLabel.AutoSize = True
        Me.PhysicalBirthPlaceLabel.Location = New System.Drawing.Point(4, 32)
        Me.PhysicalBirthPlaceLabel.Name = "lblPhysicalPlaceBirth"
        Me.PhysicalBirthPlaceLabel.Size = New System.Drawing.Size(96, 13)
        Me.PhysicalBirthPlaceLabel.TabIndex = 35
        Me.PhysicalBirthPlaceLabel.Text = "Место рождения:"
        Me.PhysicalBirthPlaceLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'mtbPhysicalDateBirth
        '
        Me.mtbPhysicalDateBirth.Location = New System.Drawing.Point(103, 4)
        Me.mtbPhysicalDateBirth.Mask = "00/00/0000"
        Me.mtbPhysicalDateBirth.Name = "mtbPhysicalDateBirth"
        Me.mtbPhysicalDateBirth.Size = New System.Drawing.Size(105, 21)
        Me.mtbPhysicalDateBirth.TabIndex = 16
        Me.mtbPhysicalDateBirth.ValidatingType = GetType(Date)
        '
        'PhysicalStatusLabel
        '
        Me.PhysicalStatusLabel.AutoSize = True
        Me.PhysicalStatusLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.PhysicalStatusLabel.Location = New System.Drawing.Point(3, 125)
        Me.PhysicalStatusLabel.Margin = New System.Windows.Forms.Padding(3, 5, 3, 0)
        Me.PhysicalStatusLabel.Name = "lblStatusPhysical"
        Me.PhysicalStatusLabel.Size = New System.Drawing.Size(125, 13)
        Me.PhysicalStatusLabel.TabIndex = 27
        Me.PhysicalStatusLabel.Text = "Статус гражданина"
        '
        'PhysicalStatusPanel
        '
        Me.PhysicalStatusPanel.Controls.Add(Me.rbIsEmployable)
        Me.PhysicalStatusPanel.Controls.Add(Me.rbIsPensioner)
        Me.PhysicalStatusPanel.Location = New System.Drawing.Point(101, 141)
        Me.PhysicalStatusPanel.Margin = New System.Windows.Forms.Padding(101, 3, 3, 3)
        Me.PhysicalStatusPanel.Name = "PanelWithStatusPhysical"
        Me.PhysicalStatusPanel.Size = New System.Drawing.Size(264, 29)
        Me.PhysicalStatusPanel.TabIndex = 40
        '
        'rbIsEmployable
        '
        Me.rbIsEmployable.AutoSize = True
        Me.rbIsEmployable.Location = New System.Drawing.Point(3, 4)
        Me.rbIsEmployable.Name = "rbIsEmployable"
        Me.rbIsEmployable.Size = New System.Drawing.Size(110, 17)
        Me.rbIsEmployable.TabIndex = 38
        Me.rbIsEmployable.TabStop = True
        Me.rbIsEmployable.Text = "Трудоспособный"
        Me.rbIsEmployable.UseVisualStyleBackColor = True
        '
        'rbIsPensioner
        '
        Me.rbIsPensioner.AutoSize = True
        Me.rbIsPensioner.Location = New System.Drawing.Point(131, 4)
        Me.rbIsPensioner.Name = "rbIsPensioner"
        Me.rbIsPensioner.Size = New System.Drawing.Size(79, 17)
        Me.rbIsPensioner.TabIndex = 39
        Me.rbIsPensioner.TabStop = True
        Me.rbIsPensioner.Text = "Пенсионер"
        Me.rbIsPensioner.UseVisualStyleBackColor = True
        '
        'mtbPhysicalSNILS
        '
        Me.mtbPhysicalSNILS.Location = New System.Drawing.Point(296, 142)
        Me.mtbPhysicalSNILS.Mask = "000-000-000 00"
        Me.mtbPhysicalSNILS.Name = "mtbPhysicalSNILS"
        Me.mtbPhysicalSNILS.Size = New System.Drawing.Size(140, 21)
        Me.mtbPhysicalSNILS.TabIndex = 10
        '
        'tbPhysicalOGRN
        '
        Me.tbPhysicalOGRN.Location = New System.Drawing.Point(123, 169)
        Me.tbPhysicalOGRN.MaxLength = 15
        Me.tbPhysicalOGRN.Name = "tbPhysicalOGRN"
        Me.tbPhysicalOGRN.Size = New System.Drawing.Size(105, 21)
        Me.tbPhysicalOGRN.TabIndex = 11
        Me.tbPhysicalOGRN.WordWrap = False
        '
        'tbPhysicalINN
        '
        Me.tbPhysicalINN.Location = New System.Drawing.Point(123, 141)
        Me.tbPhysicalINN.MaxLength = 12
        Me.tbPhysicalINN.Name = "tbPhysicalINN"
        Me.tbPhysicalINN.Size = New System.Drawing.Size(105, 21)
        Me.tbPhysicalINN.TabIndex = 9
        Me.tbPhysicalINN.WordWrap = False
        '
        'tbPhysicalFirstName
        '
        Me.tbPhysicalFirstName.Location = New System.Drawing.Point(123, 50)
        Me.tbPhysicalFirstName.MaxLength = 50
        Me.tbPhysicalFirstName.Name = "tbPhysicalFirstName"
        Me.tbPhysicalFirstName.Size = New System.Drawing.Size(180, 21)
        Me.tbPhysicalFirstName.TabIndex = 5
        Me.tbPhysicalFirstName.WordWrap = False
        '
        'tbPhysicalMiddlename
        '
        Me.tbPhysicalMiddlename.Location = New System.Drawing.Point(123, 77)
        Me.tbPhysicalMiddlename.MaxLength = 50
        Me.tbPhysicalMiddlename.Name = "tbPhysicalMiddlename"
        Me.tbPhysicalMiddlename.Size = New System.Drawing.Size(180, 21)
        Me.tbPhysicalMiddlename.TabIndex = 6
        Me.tbPhysicalMiddlename.WordWrap = False
        '
        'tbPhysicalLastName
        '
        Me.tbPhysicalLastName.Location = New System.Drawing.Point(123, 21)
        Me.tbPhysicalLastName.MaxLength = 50
        Me.tbPhysicalLastName.Name = "tbPhysicalLastName"
        Me.tbPhysicalLastName.Size = New System.Drawing.Size(180, 21)
        Me.tbPhysicalLastName.TabIndex = 4
        Me.tbPhysicalLastName.WordWrap = False
        '
        'PhysicalOgrnLabel
        '
        Me.PhysicalOgrnLabel.AutoSize = True
        Me.PhysicalOgrnLabel.Location = New System.Drawing.Point(65, 170)
        Me.PhysicalOgrnLabel.Name = "lblPhysicalOGRN"
        Me.PhysicalOgrnLabel.Size = New System.Drawing.Size(52, 13)
        Me.PhysicalOgrnLabel.TabIndex = 23
        Me.PhysicalOgrnLabel.Text = "ОГРНИП:"
        Me.PhysicalOgrnLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'PhysicalSnilsLabel
        '
        Me.PhysicalSnilsLabel.AutoSize = True
        Me.PhysicalSnilsLabel.Location = New System.Drawing.Point(244, 142)
        Me.PhysicalSnilsLabel.Name = "lblPhysicalSNILS"
        Me.PhysicalSnilsLabel.Size = New System.Drawing.Size(46, 13)
        Me.PhysicalSnilsLabel.TabIndex = 21
        Me.PhysicalSnilsLabel.Text = "СНИЛС:"
        Me.PhysicalSnilsLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'PhysicalInnLabel
        '
        Me.PhysicalInnLabel.AutoSize = True
        Me.PhysicalInnLabel.Location = New System.Drawing.Point(85, 142)
        Me.PhysicalInnLabel.Name = "lblPhysicalINN"
        Me.PhysicalInnLabel.Size = New System.Drawing.Size(35, 13)
        Me.PhysicalInnLabel.TabIndex = 19
        Me.PhysicalInnLabel.Text = "ИНН: "
        Me.PhysicalInnLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'rbPhysicalWoman
        '
        Me.rbPhysicalWoman.AutoSize = True
        Me.rbPhysicalWoman.Location = New System.Drawing.Point(200, 109)
        Me.rbPhysicalWoman.Name = "rbPhysicalWoman"
        Me.rbPhysicalWoman.Size = New System.Drawing.Size(70, 17)
        Me.rbPhysicalWoman.TabIndex = 8
        Me.rbPhysicalWoman.Text = "Женский"
        Me.rbPhysicalWoman.UseVisualStyleBackColor = True
        '
        'rbPhysicalMan
        '
        Me.rbPhysicalMan.AutoSize = True
        Me.rbPhysicalMan.Checked = True
        Me.rbPhysicalMan.Location = New System.Drawing.Point(124, 109)
        Me.rbPhysicalMan.Name = "rbPhysicalMan"
        Me.rbPhysicalMan.Size = New System.Drawing.Size(70, 17)
        Me.rbPhysicalMan.TabIndex = 7
        Me.rbPhysicalMan.TabStop = True
        Me.rbPhysicalMan.Text = "Мужской"
        Me.rbPhysicalMan.UseVisualStyleBackColor = True
        '
        'PhysicalSexLabel
        '
        Me.PhysicalSexLabel.AutoSize = True
        Me.PhysicalSexLabel.Location = New System.Drawing.Point(90, 109)
        Me.PhysicalSexLabel.Name = "lblPhysicalSex"
        Me.PhysicalSexLabel.Size = New System.Drawing.Size(30, 13)
        Me.PhysicalSexLabel.TabIndex = 7
        Me.PhysicalSexLabel.Text = "Пол:"
        Me.PhysicalSexLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'PhysicalLastNameLabel
        '
        Me.PhysicalLastNameLabel.AutoSize = True
        Me.PhysicalLastNameLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.PhysicalLastNameLabel.Location = New System.Drawing.Point(57, 24)
        Me.PhysicalLastNameLabel.Name = "lblPhysicalLastName"
        Me.PhysicalLastNameLabel.Size = New System.Drawing.Size(63, 13)
        Me.PhysicalLastNameLabel.TabIndex = 3
        Me.PhysicalLastNameLabel.Text = "Фамилия: "
        '
        'PhysicalFirstNameLabel
        '
        Me.PhysicalFirstNameLabel.AutoSize = True
        Me.PhysicalFirstNameLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.PhysicalFirstNameLabel.Location = New System.Drawing.Point(84, 53)
        Me.PhysicalFirstNameLabel.Name = "lblPhysicalFirstName"
        Me.PhysicalFirstNameLabel.Size = New System.Drawing.Size(36, 13)
        Me.PhysicalFirstNameLabel.TabIndex = 2
        Me.PhysicalFirstNameLabel.Text = "Имя: "
        '
        'PhysicalMiddleNameLabel
        '
        Me.PhysicalMiddleNameLabel.AutoSize = True
        Me.PhysicalMiddleNameLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.PhysicalMiddleNameLabel.Location = New System.Drawing.Point(51, 80)
        Me.PhysicalMiddleNameLabel.Name = "lblPhysicalMiddleName"
        Me.PhysicalMiddleNameLabel.Size = New System.Drawing.Size(69, 13)
        Me.PhysicalMiddleNameLabel.TabIndex = 1
        Me.PhysicalMiddleNameLabel.Text = "Отчество: "
        '
        'SearchAccountBox
        '
        Me.SearchAccountBox.Location = New System.Drawing.Point(112, 8)
        Me.SearchAccountBox.Name = "tbSearchDebtorAccount"
        Me.SearchAccountBox.Size = New System.Drawing.Size(263, 21)
        Me.SearchAccountBox.TabIndex = 225
        Me.SearchAccountBox.Text = "Введите наименование банка или номер счета"
        '
        'SearchAccountLabel
        '
        Me.SearchAccountLabel.AutoSize = True
        Me.SearchAccountLabel.Location = New System.Drawing.Point(12, 11)
        Me.SearchAccountLabel.Name = "lblSearchDebtorAccount"
        Me.SearchAccountLabel.Size = New System.Drawing.Size(94, 13)
        Me.SearchAccountLabel.TabIndex = 224
        Me.SearchAccountLabel.Text = "Поиск по счетам:"
        '
        'tabAccount
        '
        Me.tabAccount.Controls.Add(Me.btnImportAccounts)
        Me.tabAccount.Controls.Add(Me.SearchAccountBox)
        Me.tabAccount.Controls.Add(Me.SearchAccountLabel)
        Me.tabAccount.Controls.Add(Me.menuGenerateAccountRequest)
        Me.tabAccount.Controls.Add(Me.btnCards)
        Me.tabAccount.Controls.Add(Me.NoteLabel)
        Me.tabAccount.Controls.Add(Me.NoteBox)
        Me.tabAccount.Controls.Add(Me.AccountAddButton)
        Me.tabAccount.Controls.Add(Me.mnuBtnAccountType)
        Me.tabAccount.Controls.Add(Me.lstAccounts)
        Me.tabAccount.Controls.Add(Me.btnAccountProps)
        Me.tabAccount.Controls.Add(Me.AccountDeleteButton)
        Me.tabAccount.Location = New System.Drawing.Point(4, 24)
        Me.tabAccount.Name = "tabAccount"
        Me.tabAccount.Size = New System.Drawing.Size(626, 412)
        Me.tabAccount.TabIndex = 1
        Me.tabAccount.Text = " Счета "
        '
        'btnImportAccounts
        '
        Me.btnImportAccounts.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnImportAccounts.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnImportAccounts.Location = New System.Drawing.Point(12, 374)
        Me.btnImportAccounts.Name = "btnImportAccounts"
        Me.btnImportAccounts.Size = New System.Drawing.Size(318, 24)
        Me.btnImportAccounts.TabIndex = 27
        Me.btnImportAccounts.Text = "Вставить таблицу из буфера обмена (Excel)"
        '
        'menuGenerateAccountRequest
        '
        Me.menuGenerateAccountRequest.BackColor = System.Drawing.Color.FromArgb(CType(CType(217, Byte), Integer), CType(CType(69, Byte), Integer), CType(CType(74, Byte), Integer))
        Me.menuGenerateAccountRequest.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.menuGenerateAccountRequest.ForeColor = System.Drawing.SystemColors.Control
        Me.menuGenerateAccountRequest.Location = New System.Drawing.Point(12, 344)
        Me.menuGenerateAccountRequest.Name = "menuGenerateAccountRequest"
        Me.menuGenerateAccountRequest.Size = New System.Drawing.Size(221, 24)
        Me.menuGenerateAccountRequest.TabIndex = 223
        Me.menuGenerateAccountRequest.Text = "Сформировать документы"
        Me.menuGenerateAccountRequest.UseVisualStyleBackColor = False
        '
        'btnCards
        '
        Me.btnCards.BackColor = System.Drawing.Color.FromArgb(CType(CType(211, Byte), Integer), CType(CType(58, Byte), Integer), CType(CType(63, Byte), Integer))
        Me.btnCards.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(173, Byte), Integer), CType(CType(173, Byte), Integer), CType(CType(173, Byte), Integer))
        Me.btnCards.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCards.ForeColor = System.Drawing.SystemColors.Control
        Me.btnCards.Location = New System.Drawing.Point(504, 314)
        Me.btnCards.Name = "btnCards"
        Me.btnCards.Size = New System.Drawing.Size(96, 24)
        Me.btnCards.TabIndex = 215
        Me.btnCards.Text = "Карты"
        Me.btnCards.UseVisualStyleBackColor = False
        Me.btnCards.Visible = False
        '
        'NoteLabel
        '
        Me.NoteLabel.Location = New System.Drawing.Point(12, 297)
        Me.NoteLabel.Name = "Label6"
        Me.NoteLabel.Size = New System.Drawing.Size(100, 12)
        Me.NoteLabel.TabIndex = 214
        Me.NoteLabel.Text = "Примечания:"
        '
        'NoteBox
        '
        Me.NoteBox.Location = New System.Drawing.Point(12, 317)
        Me.NoteBox.Name = "txtNote"
        Me.NoteBox.ReadOnly = True
        Me.NoteBox.Size = New System.Drawing.Size(484, 21)
        Me.NoteBox.TabIndex = 213
        '
        'AccountAddButton
        '
        Me.AccountAddButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.AccountAddButton.Location = New System.Drawing.Point(504, 33)
        Me.AccountAddButton.Name = "btnAccountAdd"
        Me.AccountAddButton.Size = New System.Drawing.Size(96, 24)
        Me.AccountAddButton.TabIndex = 2
        Me.AccountAddButton.Text = "Добавить"
        '
        'mnuBtnAccountType
        '
        Me.mnuBtnAccountType.Location = New System.Drawing.Point(505, 130)
        Me.mnuBtnAccountType.Name = "mnuBtnAccountType"
        Me.mnuBtnAccountType.Size = New System.Drawing.Size(94, 24)
        Me.mnuBtnAccountType.TabIndex = 220
        Me.mnuBtnAccountType.Text = "Назначить"
        '
        'lstAccounts
        '
        Me.lstAccounts.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3})
        Me.lstAccounts.FullRowSelect = True
        Me.lstAccounts.HideSelection = False
        Me.lstAccounts.Location = New System.Drawing.Point(12, 33)
        Me.lstAccounts.MultiSelect = False
        Me.lstAccounts.Name = "lstAccounts"
        Me.lstAccounts.Size = New System.Drawing.Size(484, 256)
        Me.lstAccounts.TabIndex = 0
        Me.lstAccounts.UseCompatibleStateImageBehavior = False
        Me.lstAccounts.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Банк"
        Me.ColumnHeader1.Width = 220
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Номер счета"
        Me.ColumnHeader2.Width = 160
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Назначение"
        Me.ColumnHeader3.Width = 100
        '
        'btnAccountProps
        '
        Me.btnAccountProps.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnAccountProps.Location = New System.Drawing.Point(504, 65)
        Me.btnAccountProps.Name = "btnAccountProps"
        Me.btnAccountProps.Size = New System.Drawing.Size(96, 24)
        Me.btnAccountProps.TabIndex = 3
        Me.btnAccountProps.Text = "Изменить"
        '
        'AccountDeleteButton
        '
        Me.AccountDeleteButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.AccountDeleteButton.Location = New System.Drawing.Point(504, 97)
        Me.AccountDeleteButton.Name = "btnAccountDel"
        Me.AccountDeleteButton.Size = New System.Drawing.Size(96, 24)
        Me.AccountDeleteButton.TabIndex = 4
        Me.AccountDeleteButton.Text = "Удалить"
        '
        'tabAddress
        '
        Me.tabAddress.Controls.Add(Me.GroupBox3)
        Me.tabAddress.Controls.Add(Me.GroupBox1)
        Me.tabAddress.Controls.Add(Me.ctlPhonePicker)
        Me.tabAddress.Location = New System.Drawing.Point(4, 24)
        Me.tabAddress.Name = "tabAddress"
        Me.tabAddress.Size = New System.Drawing.Size(626, 412)
        Me.tabAddress.TabIndex = 2
        Me.tabAddress.Text = " Контактная информация "
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.txtAddress2)
        Me.GroupBox3.Controls.Add(Me.Address2Label)
        Me.GroupBox3.Controls.Add(Me.txtCity2)
        Me.GroupBox3.Controls.Add(Me.City2Label)
        Me.GroupBox3.Controls.Add(Me.cmbRegion2)
        Me.GroupBox3.Controls.Add(Me.Region2Label)
        Me.GroupBox3.Controls.Add(Me.txtIndex2)
        Me.GroupBox3.Controls.Add(Me.Index2Label)
        Me.GroupBox3.Controls.Add(Me.CopyRealAddressLink)
        Me.GroupBox3.Controls.Add(Me.chbCopy)
        Me.GroupBox3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox3.Location = New System.Drawing.Point(8, 150)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(600, 150)
        Me.GroupBox3.TabIndex = 40
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = " Фактический адрес "
        '
        'txtAddress2
        '
        Me.txtAddress2.Location = New System.Drawing.Point(137, 108)
        Me.txtAddress2.Name = "txtAddress2"
        Me.txtAddress2.Size = New System.Drawing.Size(428, 21)
        Me.txtAddress2.TabIndex = 59
        '
        'Address2Label
        '
        Me.Address2Label.AutoSize = True
        Me.Address2Label.Location = New System.Drawing.Point(43, 111)
        Me.Address2Label.Name = "lblAddress2"
        Me.Address2Label.Size = New System.Drawing.Size(83, 13)
        Me.Address2Label.TabIndex = 58
        Me.Address2Label.Text = "Адрес (улица):"
        '
        'txtCity2
        '
        Me.txtCity2.Location = New System.Drawing.Point(137, 84)
        Me.txtCity2.Name = "txtCity2"
        Me.txtCity2.Size = New System.Drawing.Size(428, 21)
        Me.txtCity2.TabIndex = 57
        '
        'City2Label
        '
        Me.City2Label.AutoSize = True
        Me.City2Label.Location = New System.Drawing.Point(20, 87)
        Me.City2Label.Name = "lblCity2"
        Me.City2Label.Size = New System.Drawing.Size(106, 13)
        Me.City2Label.TabIndex = 56
        Me.City2Label.Text = "Населенный пункт:"
        '
        'cmbRegion2
        '
        Me.cmbRegion2.FormattingEnabled = True
        Me.cmbRegion2.Location = New System.Drawing.Point(137, 60)
        Me.cmbRegion2.Name = "cmbRegion2"
        Me.cmbRegion2.Size = New System.Drawing.Size(428, 21)
        Me.cmbRegion2.TabIndex = 55
        '
        'Region2Label
        '
        Me.Region2Label.AutoSize = True
        Me.Region2Label.Location = New System.Drawing.Point(54, 63)
        Me.Region2Label.Name = "lblRegion2"
        Me.Region2Label.Size = New System.Drawing.Size(72, 13)
        Me.Region2Label.TabIndex = 54
        Me.Region2Label.Text = "Субъект РФ:"
        '
        'txtIndex2
        '
        Me.txtIndex2.Location = New System.Drawing.Point(137, 36)
        Me.txtIndex2.Name = "txtIndex2"
        Me.txtIndex2.Size = New System.Drawing.Size(67, 21)
        Me.txtIndex2.TabIndex = 53
        '
        'Index2Label
        '
        Me.Index2Label.AutoSize = True
        Me.Index2Label.Location = New System.Drawing.Point(78, 39)
        Me.Index2Label.Name = "lblIndex2"
        Me.Index2Label.Size = New System.Drawing.Size(48, 13)
        Me.Index2Label.TabIndex = 52
        Me.Index2Label.Text = "Индекс:"
        '
        'CopyRealAddressLink
        '
        Me.CopyRealAddressLink.AutoSize = True
        Me.CopyRealAddressLink.Location = New System.Drawing.Point(417, 129)
        Me.CopyRealAddressLink.Name = "lnkCopyFullRealAddress"
        Me.CopyRealAddressLink.Size = New System.Drawing.Size(148, 13)
        Me.CopyRealAddressLink.TabIndex = 22
        Me.CopyRealAddressLink.TabStop = True
        Me.CopyRealAddressLink.Text = "Скопировать полный адрес"
        '
        'chbCopy
        '
        Me.chbCopy.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chbCopy.Location = New System.Drawing.Point(137, 15)
        Me.chbCopy.Name = "chbCopy"
        Me.chbCopy.Size = New System.Drawing.Size(268, 15)
        Me.chbCopy.TabIndex = 51
        Me.chbCopy.Text = "Фактический адрес совпадает с юридическим"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.txtAddress)
        Me.GroupBox1.Controls.Add(Me.AddressLabel)
        Me.GroupBox1.Controls.Add(Me.txtCity)
        Me.GroupBox1.Controls.Add(Me.CityLabel)
        Me.GroupBox1.Controls.Add(Me.cmbRegion)
        Me.GroupBox1.Controls.Add(Me.RegionLabel)
        Me.GroupBox1.Controls.Add(Me.txtIndex)
        Me.GroupBox1.Controls.Add(Me.IndexLabel)
        Me.GroupBox1.Controls.Add(Me.CopyRegAddressLink)
        Me.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox1.Location = New System.Drawing.Point(8, 9)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(600, 137)
        Me.GroupBox1.TabIndex = 10
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = " Юридический адрес "
        '
        'txtAddress
        '
        Me.txtAddress.Location = New System.Drawing.Point(137, 90)
        Me.txtAddress.Name = "txtAddress"
        Me.txtAddress.Size = New System.Drawing.Size(428, 21)
        Me.txtAddress.TabIndex = 29
        '
        'AddressLabel
        '
        Me.AddressLabel.AutoSize = True
        Me.AddressLabel.Location = New System.Drawing.Point(43, 93)
        Me.AddressLabel.Name = "lblAddress"
        Me.AddressLabel.Size = New System.Drawing.Size(83, 13)
        Me.AddressLabel.TabIndex = 28
        Me.AddressLabel.Text = "Адрес (улица):"
        '
        'txtCity
        '
        Me.txtCity.Location = New System.Drawing.Point(137, 66)
        Me.txtCity.Name = "txtCity"
        Me.txtCity.Size = New System.Drawing.Size(428, 21)
        Me.txtCity.TabIndex = 27
        '
        'CityLabel
        '
        Me.CityLabel.AutoSize = True
        Me.CityLabel.Location = New System.Drawing.Point(20, 69)
        Me.CityLabel.Name = "lblCity"
        Me.CityLabel.Size = New System.Drawing.Size(106, 13)
        Me.CityLabel.TabIndex = 26
        Me.CityLabel.Text = "Населенный пункт:"
        '
        'cmbRegion
        '
        Me.cmbRegion.FormattingEnabled = True
        Me.cmbRegion.Location = New System.Drawing.Point(137, 42)
        Me.cmbRegion.Name = "cmbRegion"
        Me.cmbRegion.Size = New System.Drawing.Size(428, 21)
        Me.cmbRegion.TabIndex = 25
        '
        'RegionLabel
        '
        Me.RegionLabel.AutoSize = True
        Me.RegionLabel.Location = New System.Drawing.Point(54, 45)
        Me.RegionLabel.Name = "lblRegion"
        Me.RegionLabel.Size = New System.Drawing.Size(72, 13)
        Me.RegionLabel.TabIndex = 24
        Me.RegionLabel.Text = "Субъект РФ:"
        '
        'txtIndex
        '
        Me.txtIndex.Location = New System.Drawing.Point(137, 18)
        Me.txtIndex.Name = "txtIndex"
        Me.txtIndex.Size = New System.Drawing.Size(67, 21)
        Me.txtIndex.TabIndex = 23
        '
        'IndexLabel
        '
        Me.IndexLabel.AutoSize = True
        Me.IndexLabel.Location = New System.Drawing.Point(78, 21)
        Me.IndexLabel.Name = "lblIndex"
        Me.IndexLabel.Size = New System.Drawing.Size(48, 13)
        Me.IndexLabel.TabIndex = 22
        Me.IndexLabel.Text = "Индекс:"
        '
        'CopyRegAddressLink
        '
        Me.CopyRegAddressLink.AutoSize = True
        Me.CopyRegAddressLink.Location = New System.Drawing.Point(417, 116)
        Me.CopyRegAddressLink.Name = "lnkCopyFullRegAddress"
        Me.CopyRegAddressLink.Size = New System.Drawing.Size(148, 13)
        Me.CopyRegAddressLink.TabIndex = 21
        Me.CopyRegAddressLink.TabStop = True
        Me.CopyRegAddressLink.Text = "Скопировать полный адрес"
        '
        'ctlPhonePicker
        '
        Me.ctlPhonePicker.CellPhone = ""
        Me.ctlPhonePicker.Email = ""
        Me.ctlPhonePicker.Fax = ""
        Me.ctlPhonePicker.Location = New System.Drawing.Point(31, 304)
        Me.ctlPhonePicker.Name = "ctlPhonePicker"
        Me.ctlPhonePicker.Phone = ""
        Me.ctlPhonePicker.PhoneCode = ""
        Me.ctlPhonePicker.Size = New System.Drawing.Size(500, 76)
        Me.ctlPhonePicker.TabIndex = 60
        '
        'tabProps
        '
        Me.tabProps.Controls.Add(Me.tabPropsGeneral)
        Me.tabProps.Controls.Add(Me.tabAddress)
        Me.tabProps.Controls.Add(Me.tabAccount)
        Me.tabProps.Controls.Add(Me.tabPropsGeneralPhysical)
        Me.tabProps.Controls.Add(Me.tabPropsPhysical)
        Me.tabProps.Controls.Add(Me.tabPreviousNames)
        Me.tabProps.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.tabProps.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabProps.ItemSize = New System.Drawing.Size(52, 20)
        Me.tabProps.Location = New System.Drawing.Point(4, 4)
        Me.tabProps.Name = "tabProps"
        Me.tabProps.SelectedIndex = 0
        Me.tabProps.Size = New System.Drawing.Size(634, 440)
        Me.tabProps.TabIndex = 5
        '
        'tabPropsGeneral
        '
        Me.tabPropsGeneral.Controls.Add(Me.txtRegPFR)
        Me.tabPropsGeneral.Controls.Add(Me.txtRegFSS)
        Me.tabPropsGeneral.Controls.Add(Me.txtTerritoryFactor)
        Me.tabPropsGeneral.Controls.Add(Me.mtbEGRULExclusionDate)
        Me.tabPropsGeneral.Controls.Add(Me.txtEGRULExclusionNumber)
        Me.tabPropsGeneral.Controls.Add(Me.txtFullName)
        Me.tabPropsGeneral.Controls.Add(Me.txtOkpo)
        Me.tabPropsGeneral.Controls.Add(Me.txtOkved)
        Me.tabPropsGeneral.Controls.Add(Me.txtOgrn)
        Me.tabPropsGeneral.Controls.Add(Me.txtActivity)
        Me.tabPropsGeneral.Controls.Add(Me.KppBox2)
        Me.tabPropsGeneral.Controls.Add(Me.txtINN)
        Me.tabPropsGeneral.Controls.Add(Me.txtName)
        Me.tabPropsGeneral.Controls.Add(Me.txtEmployer)
        Me.tabPropsGeneral.Controls.Add(Me.Label19)
        Me.tabPropsGeneral.Controls.Add(Me.Label20)
        Me.tabPropsGeneral.Controls.Add(Me.btnChangeCategory)
        Me.tabPropsGeneral.Controls.Add(Me.Label16)
        Me.tabPropsGeneral.Controls.Add(Me.llDeptorWorker)
        Me.tabPropsGeneral.Controls.Add(Me.DatePicker1)
        Me.tabPropsGeneral.Controls.Add(Me.Label8)
        Me.tabPropsGeneral.Controls.Add(Me.DateLabel)
        Me.tabPropsGeneral.Controls.Add(Me.Label14)
        Me.tabPropsGeneral.Controls.Add(Me.linkIFNS)
        Me.tabPropsGeneral.Controls.Add(Me.Label9)
        Me.tabPropsGeneral.Controls.Add(Me.cmbCategory)
        Me.tabPropsGeneral.Controls.Add(Me.CategoryLabel)
        Me.tabPropsGeneral.Controls.Add(Me.Label4)
        Me.tabPropsGeneral.Controls.Add(Me.label10)
        Me.tabPropsGeneral.Controls.Add(Me.Label2)
        Me.tabPropsGeneral.Controls.Add(Me.Label18)
        Me.tabPropsGeneral.Controls.Add(Me.Label13)
        Me.tabPropsGeneral.Controls.Add(Me.GroupBox2)
        Me.tabPropsGeneral.Controls.Add(Me.lblMName)
        Me.tabPropsGeneral.Controls.Add(Me.Label1)
        Me.tabPropsGeneral.Controls.Add(Me.lblName)
        Me.tabPropsGeneral.Controls.Add(Me.Label17)
        Me.tabPropsGeneral.Location = New System.Drawing.Point(4, 24)
        Me.tabPropsGeneral.Name = "tabPropsGeneral"
        Me.tabPropsGeneral.Size = New System.Drawing.Size(626, 412)
        Me.tabPropsGeneral.TabIndex = 0
        Me.tabPropsGeneral.Text = " Общие "
        '
        'txtRegPFR
        '
        Me.txtRegPFR.Location = New System.Drawing.Point(246, 222)
        Me.txtRegPFR.MaxLength = 50
        Me.txtRegPFR.Name = "txtRegPFR"
        Me.txtRegPFR.Size = New System.Drawing.Size(105, 21)
        Me.txtRegPFR.TabIndex = 13
        Me.txtRegPFR.WordWrap = False
        '
        'txtRegFSS
        '
        Me.txtRegFSS.Location = New System.Drawing.Point(73, 222)
        Me.txtRegFSS.MaxLength = 15
        Me.txtRegFSS.Name = "txtRegFSS"
        Me.txtRegFSS.Size = New System.Drawing.Size(105, 21)
        Me.txtRegFSS.TabIndex = 12
        Me.txtRegFSS.WordWrap = False
        '
        'txtTerritoryFactor
        '
        Me.txtTerritoryFactor.Location = New System.Drawing.Point(493, 327)
        Me.txtTerritoryFactor.MaxLength = 50
        Me.txtTerritoryFactor.Name = "txtTerritoryFactor"
        Me.txtTerritoryFactor.Size = New System.Drawing.Size(116, 21)
        Me.txtTerritoryFactor.TabIndex = 20
        Me.txtTerritoryFactor.WordWrap = False
        '
        'mtbEGRULExclusionDate
        '
        Me.mtbEGRULExclusionDate.Location = New System.Drawing.Point(229, 272)
        Me.mtbEGRULExclusionDate.Mask = "00/00/0000"
        Me.mtbEGRULExclusionDate.Name = "mtbEGRULExclusionDate"
        Me.mtbEGRULExclusionDate.Size = New System.Drawing.Size(80, 21)
        Me.mtbEGRULExclusionDate.TabIndex = 16
        Me.mtbEGRULExclusionDate.ValidatingType = GetType(Date)
        '
        'txtEGRULExclusionNumber
        '
        Me.txtEGRULExclusionNumber.Location = New System.Drawing.Point(57, 272)
        Me.txtEGRULExclusionNumber.MaxLength = 20
        Me.txtEGRULExclusionNumber.Name = "txtEGRULExclusionNumber"
        Me.txtEGRULExclusionNumber.Size = New System.Drawing.Size(105, 21)
        Me.txtEGRULExclusionNumber.TabIndex = 15
        '
        'txtFullName
        '
        Me.txtFullName.Location = New System.Drawing.Point(12, 36)
        Me.txtFullName.MaxLength = 255
        Me.txtFullName.Name = "txtFullName"
        Me.txtFullName.Size = New System.Drawing.Size(339, 21)
        Me.txtFullName.TabIndex = 1
        Me.txtFullName.WordWrap = False
        '
        'txtOkpo
        '
        Me.txtOkpo.Location = New System.Drawing.Point(246, 195)
        Me.txtOkpo.MaxLength = 32676
        Me.txtOkpo.Name = "txtOkpo"
        Me.txtOkpo.Size = New System.Drawing.Size(105, 21)
        Me.txtOkpo.TabIndex = 11
        Me.txtOkpo.WordWrap = False
        '
        'txtOkved
        '
        Me.txtOkved.AcceptsReturn = True
        Me.txtOkved.Location = New System.Drawing.Point(357, 211)
        Me.txtOkved.Multiline = True
        Me.txtOkved.Name = "txtOkved"
        Me.txtOkved.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtOkved.Size = New System.Drawing.Size(256, 77)
        Me.txtOkved.TabIndex = 14
        '
        'txtOgrn
        '
        Me.txtOgrn.Location = New System.Drawing.Point(73, 195)
        Me.txtOgrn.MaxLength = 15
        Me.txtOgrn.Name = "txtOgrn"
        Me.txtOgrn.Size = New System.Drawing.Size(105, 21)
        Me.txtOgrn.TabIndex = 10
        Me.txtOgrn.WordWrap = False
        '
        'txtActivity
        '
        Me.txtActivity.Location = New System.Drawing.Point(145, 301)
        Me.txtActivity.MaxLength = 255
        Me.txtActivity.Name = "txtActivity"
        Me.txtActivity.Size = New System.Drawing.Size(464, 21)
        Me.txtActivity.TabIndex = 18
        Me.txtActivity.WordWrap = False
        '
        'KppBox2
        '
        Me.KppBox2.Location = New System.Drawing.Point(246, 168)
        Me.KppBox2.MaxLength = 9
        Me.KppBox2.Name = "txtKPP"
        Me.KppBox2.Size = New System.Drawing.Size(105, 21)
        Me.KppBox2.TabIndex = 9
        Me.KppBox2.WordWrap = False
        '
        'txtINN
        '
        Me.txtINN.Location = New System.Drawing.Point(73, 168)
        Me.txtINN.MaxLength = 12
        Me.txtINN.Name = "txtINN"
        Me.txtINN.Size = New System.Drawing.Size(105, 21)
        Me.txtINN.TabIndex = 8
        Me.txtINN.WordWrap = False
        '
        'txtName
        '
        Me.txtName.Location = New System.Drawing.Point(12, 76)
        Me.txtName.MaxLength = 255
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(339, 21)
        Me.txtName.TabIndex = 3
        Me.txtName.WordWrap = False
        '
        'txtEmployer
        '
        Me.txtEmployer.Location = New System.Drawing.Point(145, 327)
        Me.txtEmployer.MaxLength = 50
        Me.txtEmployer.Name = "txtEmployer"
        Me.txtEmployer.Size = New System.Drawing.Size(100, 21)
        Me.txtEmployer.TabIndex = 19
        Me.txtEmployer.WordWrap = False
        '
        'Label19
        '
        Me.Label19.Location = New System.Drawing.Point(184, 225)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(56, 14)
        Me.Label19.TabIndex = 35
        Me.Label19.Text = "р.н. ПФР:"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label20
        '
        Me.Label20.Location = New System.Drawing.Point(11, 225)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(56, 14)
        Me.Label20.TabIndex = 33
        Me.Label20.Text = "р.н. ФСС:"
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(357, 331)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(136, 14)
        Me.Label16.TabIndex = 31
        Me.Label16.Text = "Районный коэффициент:"
        '
        'llDeptorWorker
        '
        Me.llDeptorWorker.AutoSize = True
        Me.llDeptorWorker.Location = New System.Drawing.Point(420, 171)
        Me.llDeptorWorker.Name = "llDeptorWorker"
        Me.llDeptorWorker.Size = New System.Drawing.Size(131, 13)
        Me.llDeptorWorker.TabIndex = 5
        Me.llDeptorWorker.TabStop = True
        Me.llDeptorWorker.Text = "Работники предприятия"
        '
        'DatePicker1
        '
        Me.DatePicker1.DateFormat = GALRIRIX.GARTARO.Common.Util.DateFormat.ddMMyyyy
        Me.DatePicker1.Location = New System.Drawing.Point(315, 272)
        Me.DatePicker1.Name = "DatePicker1"
        Me.DatePicker1.Size = New System.Drawing.Size(16, 16)
        Me.DatePicker1.TabIndex = 17
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(13, 276)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(41, 16)
        Me.Label8.TabIndex = 29
        Me.Label8.Text = "Номер:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'DateLabel
        '
        Me.DateLabel.Location = New System.Drawing.Point(186, 276)
        Me.DateLabel.Name = "Label7"
        Me.DateLabel.Size = New System.Drawing.Size(36, 16)
        Me.DateLabel.TabIndex = 28
        Me.DateLabel.Text = "Дата:"
        Me.DateLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label14
        '
        Me.Label14.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label14.Location = New System.Drawing.Point(13, 255)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(256, 16)
        Me.Label14.TabIndex = 24
        Me.Label14.Text = "Свидетельство об исключении из ЕГРЮЛ"
        '
        'linkIFNS
        '
        Me.linkIFNS.BackColor = System.Drawing.Color.Transparent
        Me.linkIFNS.Location = New System.Drawing.Point(12, 122)
        Me.linkIFNS.Margin = New System.Windows.Forms.Padding(2)
        Me.linkIFNS.Name = "linkIFNS"
        Me.linkIFNS.Size = New System.Drawing.Size(339, 21)
        Me.linkIFNS.TabIndex = 7
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(12, 106)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(40, 14)
        Me.Label9.TabIndex = 22
        Me.Label9.Text = "ИФНС:"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmbCategory
        '
        Me.cmbCategory.Location = New System.Drawing.Point(145, 353)
        Me.cmbCategory.MaxLength = 100
        Me.cmbCategory.Name = "cmbCategory"
        Me.cmbCategory.Size = New System.Drawing.Size(432, 21)
        Me.cmbCategory.TabIndex = 21
        '
        'CategoryLabel
        '
        Me.CategoryLabel.Location = New System.Drawing.Point(18, 357)
        Me.CategoryLabel.Name = "Label3"
        Me.CategoryLabel.Size = New System.Drawing.Size(120, 14)
        Me.CategoryLabel.TabIndex = 19
        Me.CategoryLabel.Text = "Категория должника:"
        Me.CategoryLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(196, 198)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(44, 14)
        Me.Label4.TabIndex = 17
        Me.Label4.Text = "ОКПО:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'label10
        '
        Me.label10.Location = New System.Drawing.Point(357, 191)
        Me.label10.Name = "label10"
        Me.label10.Size = New System.Drawing.Size(48, 14)
        Me.label10.TabIndex = 15
        Me.label10.Text = "ОКВЭД: "
        Me.label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(27, 198)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(40, 14)
        Me.Label2.TabIndex = 13
        Me.Label2.Text = "ОГРН:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label18
        '
        Me.Label18.Location = New System.Drawing.Point(13, 305)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(126, 14)
        Me.Label18.TabIndex = 11
        Me.Label18.Text = "Виды деятельности: "
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(208, 171)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(32, 14)
        Me.Label13.TabIndex = 7
        Me.Label13.Text = "КПП: "
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.cbSecurityLevels)
        Me.GroupBox2.Controls.Add(Me.SecurityLabel)
        Me.GroupBox2.Controls.Add(Me.rbTypeFizlico)
        Me.GroupBox2.Controls.Add(Me.txtManagerMiddleName)
        Me.GroupBox2.Controls.Add(Me.Label12)
        Me.GroupBox2.Controls.Add(Me.txtManagerLastName)
        Me.GroupBox2.Controls.Add(Me.Label11)
        Me.GroupBox2.Controls.Add(Me.txtManagerFirstName)
        Me.GroupBox2.Controls.Add(Me.rbTypeUrlico)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox2.Location = New System.Drawing.Point(357, 20)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(260, 147)
        Me.GroupBox2.TabIndex = 4
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Руководитель предприятия"
        '
        'cbSecurityLevels
        '
        Me.cbSecurityLevels.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbSecurityLevels.Location = New System.Drawing.Point(64, 119)
        Me.cbSecurityLevels.Name = "cbSecurityLevels"
        Me.cbSecurityLevels.Size = New System.Drawing.Size(188, 21)
        Me.cbSecurityLevels.TabIndex = 6
        '
        'SecurityLabel
        '
        Me.SecurityLabel.Location = New System.Drawing.Point(8, 114)
        Me.SecurityLabel.Name = "Label15"
        Me.SecurityLabel.Size = New System.Drawing.Size(56, 23)
        Me.SecurityLabel.TabIndex = 8
        Me.SecurityLabel.Text = "Форма допуска:"
        Me.SecurityLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'rbTypeFizlico
        '
        Me.rbTypeFizlico.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbTypeFizlico.Location = New System.Drawing.Point(64, 15)
        Me.rbTypeFizlico.Name = "rbTypeFizlico"
        Me.rbTypeFizlico.Size = New System.Drawing.Size(84, 24)
        Me.rbTypeFizlico.TabIndex = 1
        Me.rbTypeFizlico.Text = "Физич. лицо"
        '
        'txtManagerMiddleName
        '
        Me.txtManagerMiddleName.Location = New System.Drawing.Point(64, 88)
        Me.txtManagerMiddleName.MaxLength = 50
        Me.txtManagerMiddleName.Name = "txtManagerMiddleName"
        Me.txtManagerMiddleName.Size = New System.Drawing.Size(188, 21)
        Me.txtManagerMiddleName.TabIndex = 5
        Me.txtManagerMiddleName.WordWrap = False
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(4, 90)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(60, 14)
        Me.Label12.TabIndex = 6
        Me.Label12.Text = "Отчество: "
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtManagerLastName
        '
        Me.txtManagerLastName.Location = New System.Drawing.Point(64, 40)
        Me.txtManagerLastName.MaxLength = 50
        Me.txtManagerLastName.Name = "txtManagerLastName"
        Me.txtManagerLastName.Size = New System.Drawing.Size(188, 21)
        Me.txtManagerLastName.TabIndex = 3
        Me.txtManagerLastName.WordWrap = False
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(8, 42)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(56, 14)
        Me.Label11.TabIndex = 2
        Me.Label11.Text = "Фамилия: "
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtManagerFirstName
        '
        Me.txtManagerFirstName.Location = New System.Drawing.Point(64, 64)
        Me.txtManagerFirstName.MaxLength = 150
        Me.txtManagerFirstName.Name = "txtManagerFirstName"
        Me.txtManagerFirstName.Size = New System.Drawing.Size(188, 21)
        Me.txtManagerFirstName.TabIndex = 4
        Me.txtManagerFirstName.WordWrap = False
        '
        'rbTypeUrlico
        '
        Me.rbTypeUrlico.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbTypeUrlico.Location = New System.Drawing.Point(156, 15)
        Me.rbTypeUrlico.Name = "rbTypeUrlico"
        Me.rbTypeUrlico.Size = New System.Drawing.Size(96, 24)
        Me.rbTypeUrlico.TabIndex = 2
        Me.rbTypeUrlico.Text = "Юридич. лицо"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(4, 66)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(60, 14)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "Имя:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblMName
        '
        Me.lblMName.Location = New System.Drawing.Point(35, 171)
        Me.lblMName.Name = "lblMName"
        Me.lblMName.Size = New System.Drawing.Size(32, 14)
        Me.lblMName.TabIndex = 5
        Me.lblMName.Text = "ИНН: "
        Me.lblMName.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label1.Location = New System.Drawing.Point(10, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(97, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Наименование: "
        '
        'lblName
        '
        Me.lblName.AutoSize = True
        Me.lblName.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblName.Location = New System.Drawing.Point(14, 60)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(179, 13)
        Me.lblName.TabIndex = 2
        Me.lblName.Text = "Сокращенное наименование: "
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(12, 331)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(126, 14)
        Me.Label17.TabIndex = 9
        Me.Label17.Text = "Кол-во работников: "
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'DebtorPropertiesForm
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(642, 484)
        Me.Controls.Add(Me.tabProps)
        Me.Controls.Add(Me.BottomPanel)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormDeptorProps"
        Me.Padding = New System.Windows.Forms.Padding(4)
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Свойства предприятия"
        Me.BottomPanel.ResumeLayout(False)
        Me.tabPreviousNames.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.panelPreviousNamesFields.ResumeLayout(False)
        Me.panelFormulationExample.ResumeLayout(False)
        Me.panelFormulationExample.PerformLayout()
        Me.tabPropsPhysical.ResumeLayout(False)
        Me.tabPropsGeneralPhysical.ResumeLayout(False)
        Me.tabPropsGeneralPhysical.PerformLayout()
        Me.ButtonsFlowPanel.ResumeLayout(False)
        Me.ButtonsFlowPanel.PerformLayout()
        Me.PassportDataTable.ResumeLayout(False)
        Me.PassportDataTable.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.PhysicalStatusPanel.ResumeLayout(False)
        Me.PhysicalStatusPanel.PerformLayout()
        Me.tabAccount.ResumeLayout(False)
        Me.tabAccount.PerformLayout()
        Me.tabAddress.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.tabProps.ResumeLayout(False)
        Me.tabPropsGeneral.ResumeLayout(False)
        Me.tabPropsGeneral.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
