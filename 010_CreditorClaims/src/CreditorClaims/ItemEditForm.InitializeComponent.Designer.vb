Namespace CreditorClaims
Partial Public Class ItemEditForm
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container
        Dim resources As New System.ComponentModel.ComponentResourceManager(GetType(ItemEditForm))
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.cbContinueCreation = New System.Windows.Forms.CheckBox
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnOk = New System.Windows.Forms.Button
        Me.imgArrows = New System.Windows.Forms.ImageList(Me._components)
        Me.tipValidation = New System.Windows.Forms.ToolTip(Me._components)
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabGeneral = New System.Windows.Forms.TabPage
        Me.pvClaims = New GALRIRIX.GARTARO.Common.PointValidate
        Me.pvGroup = New GALRIRIX.GARTARO.Common.PointValidate
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.pnlObject = New System.Windows.Forms.Panel
        Me.cbOwnedByMortgagee = New System.Windows.Forms.CheckBox
        Me.cbAtBalance = New System.Windows.Forms.CheckBox
        Me.cbIsAvailable = New System.Windows.Forms.CheckBox
        Me.txtWriteOffReason = New System.Windows.Forms.TextBox
        Me.Label23 = New System.Windows.Forms.Label
        Me.dtpWriteOffDate = New GALRIRIX.GARTARO.Common.DatePicker
        Me.Label22 = New System.Windows.Forms.Label
        Me.mtbWriteOffDate = New System.Windows.Forms.MaskedTextBox
        Me.cbIsWriteOff = New System.Windows.Forms.CheckBox
        Me.cmbClaim = New System.Windows.Forms.ComboBox
        Me.lblItemDeptosit = New System.Windows.Forms.Label
        Me.cbItemDeposit = New System.Windows.Forms.CheckBox
        Me.cbExclude = New System.Windows.Forms.CheckBox
        Me.cbQuantityUnit = New System.Windows.Forms.ComboBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.txtPriceEstimation = New System.Windows.Forms.TextBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.txtPricePermanent = New System.Windows.Forms.TextBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.txtPriceBalance = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.txtQuantity = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.txtMadeYear = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.txtInventoryNumber = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.cbItemSold = New System.Windows.Forms.CheckBox
        Me.ItemSold1 = New ItemSoldControl
        Me.ItemOwnedbyMortgagee = New MortgageeItemEditor
        Me.pnlMoney = New System.Windows.Forms.Panel
        Me.Label21 = New System.Windows.Forms.Label
        Me.comboType6Types = New System.Windows.Forms.ComboBox
        Me.comboValuta = New System.Windows.Forms.ComboBox
        Me.Label19 = New System.Windows.Forms.Label
        Me.txtSum = New System.Windows.Forms.TextBox
        Me.Label18 = New System.Windows.Forms.Label
        Me.lstAccount = New System.Windows.Forms.ListBox
        Me.Label15 = New System.Windows.Forms.Label
        Me.cmbAssestTag = New System.Windows.Forms.ComboBox
        Me.comboGroups = New System.Windows.Forms.ComboBox
        Me.Label13 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtName = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtItemNumber = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.newPreview = New System.Windows.Forms.PictureBox
        Me.previewHandlerHost = New GALRIRIX.GARTARO.Common.CS.UI.DocumentPreview.PreviewHandlerHost()
        Me.txtSpisokFotografij = New System.Windows.Forms.Label
        Me.cbPredprosmotr = New System.Windows.Forms.CheckBox
        Me.lstAttachedFiles = New System.Windows.Forms.ListBox
        Me.tbPhotoBar = New System.Windows.Forms.ToolBar
        Me.tbAddNewPhoto = New System.Windows.Forms.ToolBarButton
        Me.tbDelPhoto = New System.Windows.Forms.ToolBarButton
        Me.tbShow = New System.Windows.Forms.ToolBarButton
        Me.tbOpenFileFolder = New System.Windows.Forms.ToolBarButton
        Me.PhotoImageList = New System.Windows.Forms.ImageList(Me._components)
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.txtComment = New System.Windows.Forms.TextBox
        Me.TabPageForRealEstate = New System.Windows.Forms.TabPage
        Me.panelRealEstate = New System.Windows.Forms.Panel
        Me.txtAddressObject = New System.Windows.Forms.TextBox
        Me.lblAddressObject = New System.Windows.Forms.Label
        Me.lblAppointmentObject = New System.Windows.Forms.Label
        Me.comboAppointmentObject = New System.Windows.Forms.ComboBox
        Me.lblDateReg = New System.Windows.Forms.Label
        Me.mtbDateReg = New System.Windows.Forms.MaskedTextBox
        Me.lblDateRegTerminationRight = New System.Windows.Forms.Label
        Me.mtbDateRegTerminationRight = New System.Windows.Forms.MaskedTextBox
        Me.lblFoundationReg = New System.Windows.Forms.Label
        Me.txtFoundationReg = New System.Windows.Forms.TextBox
        Me.lblKadastrNumber = New System.Windows.Forms.Label
        Me.txtKadastNumber = New System.Windows.Forms.TextBox
        Me.lblNumberReg = New System.Windows.Forms.Label
        Me.txtNumberReg = New System.Windows.Forms.TextBox
        Me.lblRestrictionRight = New System.Windows.Forms.Label
        Me.comboRestrictionRight = New System.Windows.Forms.ComboBox
        Me.lblSquareObject = New System.Windows.Forms.Label
        Me.txtSquareObject = New System.Windows.Forms.TextBox
        Me.lblSquareObject2 = New System.Windows.Forms.Label
        Me.lblVidRight = New System.Windows.Forms.Label
        Me.comboVidRight = New System.Windows.Forms.ComboBox
        Me.dtpDateReg = New GALRIRIX.GARTARO.Common.DatePicker
        Me.dtpDateRegTerminationRight = New GALRIRIX.GARTARO.Common.DatePicker
        Me.TabBiddingPreparation = New System.Windows.Forms.TabPage
        Me.tblBiddingPreparation = New System.Windows.Forms.TableLayoutPanel
        Me.pnlRegion = New System.Windows.Forms.Panel
        Me.lblRegion = New System.Windows.Forms.Label
        Me.cmbRegion = New System.Windows.Forms.ComboBox
        Me.biddingPreparationPage = New gartaro.datamart.UCExposure
        Me.odOpenPhoto = New System.Windows.Forms.OpenFileDialog
        Me.Panel1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabGeneral.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.pnlObject.SuspendLayout()
        Me.pnlMoney.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        CType(Me.newPreview, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage2.SuspendLayout()
        Me.TabPageForRealEstate.SuspendLayout()
        Me.panelRealEstate.SuspendLayout()
        Me.TabBiddingPreparation.SuspendLayout()
        Me.tblBiddingPreparation.SuspendLayout()
        Me.pnlRegion.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.cbContinueCreation)
        Me.Panel1.Controls.Add(Me.btnCancel)
        Me.Panel1.Controls.Add(Me.btnOk)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(4, 480)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(650, 36)
        Me.Panel1.TabIndex = 8
        '
        'cbContinueCreation
        '
        Me.cbContinueCreation.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbContinueCreation.Location = New System.Drawing.Point(256, 8)
        Me.cbContinueCreation.Name = "cbContinueCreation"
        Me.cbContinueCreation.Size = New System.Drawing.Size(188, 24)
        Me.cbContinueCreation.TabIndex = 30
        Me.cbContinueCreation.Text = "Продолжить создание объектов"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(552, 8)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 24)
        Me.btnCancel.TabIndex = 35
        Me.btnCancel.Text = "Отмена"
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOk.Location = New System.Drawing.Point(448, 8)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(96, 24)
        Me.btnOk.TabIndex = 32
        Me.btnOk.Text = "ОК"
        '
        'imgArrows
        '
        Me.imgArrows.ImageStream = CType(resources.GetObject("imgArrows.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgArrows.TransparentColor = System.Drawing.Color.Transparent
        Me.imgArrows.Images.SetKeyName(0, "")
        Me.imgArrows.Images.SetKeyName(1, "")
        '
        'tipValidation
        '
        Me.tipValidation.AutoPopDelay = 5000
        Me.tipValidation.InitialDelay = 500
        Me.tipValidation.ReshowDelay = 500
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabGeneral)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPageForRealEstate)
        Me.TabControl1.Controls.Add(Me.TabBiddingPreparation)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(4, 4)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(650, 476)
        Me.TabControl1.TabIndex = 0
        '
        'TabGeneral
        '
        Me.TabGeneral.Controls.Add(Me.pvClaims)
        Me.TabGeneral.Controls.Add(Me.pvGroup)
        Me.TabGeneral.Controls.Add(Me.GroupBox1)
        Me.TabGeneral.Controls.Add(Me.cmbAssestTag)
        Me.TabGeneral.Controls.Add(Me.comboGroups)
        Me.TabGeneral.Controls.Add(Me.Label13)
        Me.TabGeneral.Controls.Add(Me.Label3)
        Me.TabGeneral.Controls.Add(Me.txtName)
        Me.TabGeneral.Controls.Add(Me.Label2)
        Me.TabGeneral.Controls.Add(Me.txtItemNumber)
        Me.TabGeneral.Controls.Add(Me.Label1)
        Me.TabGeneral.Controls.Add(Me.Label14)
        Me.TabGeneral.Location = New System.Drawing.Point(4, 22)
        Me.TabGeneral.Name = "TabGeneral"
        Me.TabGeneral.Size = New System.Drawing.Size(642, 450)
        Me.TabGeneral.TabIndex = 0
        Me.TabGeneral.Text = "Общие"
        '
        'pvClaims
        '
        Me.pvClaims.Enabled = False
        Me.pvClaims.Location = New System.Drawing.Point(374, 242)
        Me.pvClaims.Name = "pvClaims"
        Me.pvClaims.Size = New System.Drawing.Size(11, 14)
        Me.pvClaims.TabIndex = 75
        Me.pvClaims.Visible = False
        '
        'pvGroup
        '
        Me.pvGroup.Location = New System.Drawing.Point(120, 81)
        Me.pvGroup.Name = "pvGroup"
        Me.pvGroup.Size = New System.Drawing.Size(11, 14)
        Me.pvGroup.TabIndex = 74
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.pnlObject)
        Me.GroupBox1.Controls.Add(Me.pnlMoney)
        Me.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox1.Location = New System.Drawing.Point(8, 106)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(631, 344)
        Me.GroupBox1.TabIndex = 73
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Информация по объекту"
        '
        'pnlObject
        '
        Me.pnlObject.Controls.Add(Me.cbOwnedByMortgagee)
        Me.pnlObject.Controls.Add(Me.cbAtBalance)
        Me.pnlObject.Controls.Add(Me.cbIsAvailable)
        Me.pnlObject.Controls.Add(Me.txtWriteOffReason)
        Me.pnlObject.Controls.Add(Me.Label23)
        Me.pnlObject.Controls.Add(Me.dtpWriteOffDate)
        Me.pnlObject.Controls.Add(Me.Label22)
        Me.pnlObject.Controls.Add(Me.mtbWriteOffDate)
        Me.pnlObject.Controls.Add(Me.cbIsWriteOff)
        Me.pnlObject.Controls.Add(Me.cmbClaim)
        Me.pnlObject.Controls.Add(Me.lblItemDeptosit)
        Me.pnlObject.Controls.Add(Me.cbItemDeposit)
        Me.pnlObject.Controls.Add(Me.cbExclude)
        Me.pnlObject.Controls.Add(Me.cbQuantityUnit)
        Me.pnlObject.Controls.Add(Me.Label11)
        Me.pnlObject.Controls.Add(Me.txtPriceEstimation)
        Me.pnlObject.Controls.Add(Me.Label12)
        Me.pnlObject.Controls.Add(Me.Label9)
        Me.pnlObject.Controls.Add(Me.txtPricePermanent)
        Me.pnlObject.Controls.Add(Me.Label10)
        Me.pnlObject.Controls.Add(Me.Label8)
        Me.pnlObject.Controls.Add(Me.txtPriceBalance)
        Me.pnlObject.Controls.Add(Me.Label7)
        Me.pnlObject.Controls.Add(Me.txtQuantity)
        Me.pnlObject.Controls.Add(Me.Label6)
        Me.pnlObject.Controls.Add(Me.txtMadeYear)
        Me.pnlObject.Controls.Add(Me.Label5)
        Me.pnlObject.Controls.Add(Me.txtInventoryNumber)
        Me.pnlObject.Controls.Add(Me.Label4)
        Me.pnlObject.Controls.Add(Me.cbItemSold)
        Me.pnlObject.Controls.Add(Me.ItemSold1)
        Me.pnlObject.Controls.Add(Me.ItemOwnedbyMortgagee)
        Me.pnlObject.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlObject.Location = New System.Drawing.Point(3, 17)
        Me.pnlObject.Name = "pnlObject"
        Me.pnlObject.Size = New System.Drawing.Size(625, 324)
        Me.pnlObject.TabIndex = 7
        Me.pnlObject.Text = "Информация по объекту"
        '
        'cbOwnedByMortgagee
        '
        Me.cbOwnedByMortgagee.AutoSize = True
        Me.cbOwnedByMortgagee.Location = New System.Drawing.Point(356, 143)
        Me.cbOwnedByMortgagee.Name = "cbOwnedByMortgagee"
        Me.cbOwnedByMortgagee.Size = New System.Drawing.Size(250, 17)
        Me.cbOwnedByMortgagee.TabIndex = 70
        Me.cbOwnedByMortgagee.Text = "Объект оставлен за залоговым кредитором"
        Me.cbOwnedByMortgagee.UseVisualStyleBackColor = True
        '
        'cbAtBalance
        '
        Me.cbAtBalance.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbAtBalance.Location = New System.Drawing.Point(356, 56)
        Me.cbAtBalance.Name = "cbAtBalance"
        Me.cbAtBalance.Size = New System.Drawing.Size(300, 16)
        Me.cbAtBalance.TabIndex = 16
        Me.cbAtBalance.Text = "Состоит на балансе"
        '
        'cbIsAvailable
        '
        Me.cbIsAvailable.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbIsAvailable.Location = New System.Drawing.Point(356, 32)
        Me.cbIsAvailable.Name = "cbIsAvailable"
        Me.cbIsAvailable.Size = New System.Drawing.Size(300, 16)
        Me.cbIsAvailable.TabIndex = 15
        Me.cbIsAvailable.Text = "Имеется в наличии"
        '
        'txtWriteOffReason
        '
        Me.txtWriteOffReason.Location = New System.Drawing.Point(120, 228)
        Me.txtWriteOffReason.MaxLength = 255
        Me.txtWriteOffReason.Name = "txtWriteOffReason"
        Me.txtWriteOffReason.Size = New System.Drawing.Size(172, 21)
        Me.txtWriteOffReason.TabIndex = 13
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label23.Location = New System.Drawing.Point(8, 232)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(69, 13)
        Me.Label23.TabIndex = 65
        Me.Label23.Text = "Основание: "
        '
        'dtpWriteOffDate
        '
        Me.dtpWriteOffDate.DateFormat = GALRIRIX.GARTARO.Common.Util.DateFormat.REVERSE
        Me.dtpWriteOffDate.Enabled = False
        Me.dtpWriteOffDate.Location = New System.Drawing.Point(244, 205)
        Me.dtpWriteOffDate.Name = "dtpWriteOffDate"
        Me.dtpWriteOffDate.Size = New System.Drawing.Size(16, 16)
        Me.dtpWriteOffDate.TabIndex = 64
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label22.Location = New System.Drawing.Point(8, 204)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(89, 13)
        Me.Label22.TabIndex = 63
        Me.Label22.Text = "Дата списания: "
        '
        'mtbWriteOffDate
        '
        Me.mtbWriteOffDate.Enabled = False
        Me.mtbWriteOffDate.Location = New System.Drawing.Point(120, 204)
        Me.mtbWriteOffDate.Mask = "00/00/0000"
        Me.mtbWriteOffDate.Name = "mtbWriteOffDate"
        Me.mtbWriteOffDate.Size = New System.Drawing.Size(120, 21)
        Me.mtbWriteOffDate.TabIndex = 12
        '
        'cbIsWriteOff
        '
        Me.cbIsWriteOff.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbIsWriteOff.Location = New System.Drawing.Point(120, 184)
        Me.cbIsWriteOff.Name = "cbIsWriteOff"
        Me.cbIsWriteOff.Size = New System.Drawing.Size(96, 16)
        Me.cbIsWriteOff.TabIndex = 11
        Me.cbIsWriteOff.Text = "Объект списан"
        '
        'cmbClaim
        '
        Me.cmbClaim.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbClaim.Enabled = False
        Me.cmbClaim.Location = New System.Drawing.Point(376, 116)
        Me.cmbClaim.Name = "cmbClaim"
        Me.cmbClaim.Size = New System.Drawing.Size(240, 21)
        Me.cmbClaim.TabIndex = 18
        '
        'lblItemDeptosit
        '
        Me.lblItemDeptosit.AutoSize = True
        Me.lblItemDeptosit.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblItemDeptosit.Location = New System.Drawing.Point(376, 100)
        Me.lblItemDeptosit.Name = "lblItemDeptosit"
        Me.lblItemDeptosit.Size = New System.Drawing.Size(101, 13)
        Me.lblItemDeptosit.TabIndex = 24
        Me.lblItemDeptosit.Text = "Залог кредитора: "
        '
        'cbItemDeposit
        '
        Me.cbItemDeposit.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbItemDeposit.Location = New System.Drawing.Point(356, 80)
        Me.cbItemDeposit.Name = "cbItemDeposit"
        Me.cbItemDeposit.Size = New System.Drawing.Size(296, 16)
        Me.cbItemDeposit.TabIndex = 17
        Me.cbItemDeposit.Text = "Объект залога"
        '
        'cbExclude
        '
        Me.cbExclude.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbExclude.Location = New System.Drawing.Point(356, 8)
        Me.cbExclude.Name = "cbExclude"
        Me.cbExclude.Size = New System.Drawing.Size(276, 16)
        Me.cbExclude.TabIndex = 14
        Me.cbExclude.Text = "Объект не включается в конкурсную массу"
        '
        'cbQuantityUnit
        '
        Me.cbQuantityUnit.Items.AddRange(New Object() {"шт.", "м.", "кв.м.", "куб.м.", "л.", "кг.", "т.", "руб."})
        Me.cbQuantityUnit.Location = New System.Drawing.Point(240, 56)
        Me.cbQuantityUnit.MaxLength = 16
        Me.cbQuantityUnit.Name = "cbQuantityUnit"
        Me.cbQuantityUnit.Size = New System.Drawing.Size(52, 21)
        Me.cbQuantityUnit.TabIndex = 7
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label11.Location = New System.Drawing.Point(244, 148)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(29, 13)
        Me.Label11.TabIndex = 19
        Me.Label11.Text = "руб."
        '
        'txtPriceEstimation
        '
        Me.txtPriceEstimation.Location = New System.Drawing.Point(120, 144)
        Me.txtPriceEstimation.MaxLength = 18
        Me.txtPriceEstimation.Name = "txtPriceEstimation"
        Me.txtPriceEstimation.Size = New System.Drawing.Size(116, 21)
        Me.txtPriceEstimation.TabIndex = 10
        Me.txtPriceEstimation.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label12.Location = New System.Drawing.Point(8, 148)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(119, 13)
        Me.Label12.TabIndex = 20
        Me.Label12.Text = "Рыночная стоимость: "
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label9.Location = New System.Drawing.Point(244, 124)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(29, 13)
        Me.Label9.TabIndex = 16
        Me.Label9.Text = "руб."
        '
        'txtPricePermanent
        '
        Me.txtPricePermanent.Location = New System.Drawing.Point(120, 120)
        Me.txtPricePermanent.MaxLength = 18
        Me.txtPricePermanent.Name = "txtPricePermanent"
        Me.txtPricePermanent.Size = New System.Drawing.Size(116, 21)
        Me.txtPricePermanent.TabIndex = 9
        Me.txtPricePermanent.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label10.Location = New System.Drawing.Point(8, 124)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(104, 13)
        Me.Label10.TabIndex = 18
        Me.Label10.Text = "Остат. стоимость: "
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label8.Location = New System.Drawing.Point(244, 96)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(29, 13)
        Me.Label8.TabIndex = 13
        Me.Label8.Text = "руб."
        '
        'txtPriceBalance
        '
        Me.txtPriceBalance.Location = New System.Drawing.Point(120, 96)
        Me.txtPriceBalance.MaxLength = 18
        Me.txtPriceBalance.Name = "txtPriceBalance"
        Me.txtPriceBalance.Size = New System.Drawing.Size(116, 21)
        Me.txtPriceBalance.TabIndex = 8
        Me.txtPriceBalance.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label7.Location = New System.Drawing.Point(8, 100)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(103, 13)
        Me.Label7.TabIndex = 16
        Me.Label7.Text = "Первонач. стоим.: "
        '
        'txtQuantity
        '
        Me.txtQuantity.Location = New System.Drawing.Point(120, 56)
        Me.txtQuantity.MaxLength = 18
        Me.txtQuantity.Name = "txtQuantity"
        Me.txtQuantity.Size = New System.Drawing.Size(116, 21)
        Me.txtQuantity.TabIndex = 6
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label6.Location = New System.Drawing.Point(8, 58)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(74, 13)
        Me.Label6.TabIndex = 12
        Me.Label6.Text = "Количество: "
        '
        'txtMadeYear
        '
        Me.txtMadeYear.Location = New System.Drawing.Point(120, 32)
        Me.txtMadeYear.MaxLength = 4
        Me.txtMadeYear.Name = "txtMadeYear"
        Me.txtMadeYear.Size = New System.Drawing.Size(76, 21)
        Me.txtMadeYear.TabIndex = 5
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label5.Location = New System.Drawing.Point(8, 34)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(79, 13)
        Me.Label5.TabIndex = 10
        Me.Label5.Text = "Год выпуска: "
        '
        'txtInventoryNumber
        '
        Me.txtInventoryNumber.Location = New System.Drawing.Point(120, 8)
        Me.txtInventoryNumber.MaxLength = 50
        Me.txtInventoryNumber.Name = "txtInventoryNumber"
        Me.txtInventoryNumber.Size = New System.Drawing.Size(172, 21)
        Me.txtInventoryNumber.TabIndex = 4
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label4.Location = New System.Drawing.Point(8, 10)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(116, 13)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "Инвентарный номер: "
        '
        'cbItemSold
        '
        Me.cbItemSold.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbItemSold.Location = New System.Drawing.Point(356, 176)
        Me.cbItemSold.Name = "cbItemSold"
        Me.cbItemSold.Size = New System.Drawing.Size(276, 16)
        Me.cbItemSold.TabIndex = 19
        Me.cbItemSold.Text = "Объект продан"
        '
        'ItemSold1
        '
        Me.ItemSold1.AutoSize = True
        Me.ItemSold1.ItemSold = False
        Me.ItemSold1.Location = New System.Drawing.Point(356, 198)
        Me.ItemSold1.Name = "ItemSold1"
        Me.ItemSold1.PriceSold = "0,00"
        Me.ItemSold1.Size = New System.Drawing.Size(275, 126)
        Me.ItemSold1.SoldContractNumber = ""
        Me.ItemSold1.SoldDate = "  .  ."
        Me.ItemSold1.TabIndex = 69
        '
        'ItemOwnedbyMortgagee
        '
        Me.ItemOwnedbyMortgagee.AutoSize = True
        Me.ItemOwnedbyMortgagee.Location = New System.Drawing.Point(356, 163)
        Me.ItemOwnedbyMortgagee.Name = "ItemOwnedbyMortgagee"
        Me.ItemOwnedbyMortgagee.OwnedByMortgagee = False
        Me.ItemOwnedbyMortgagee.PriceOwned = "0,00"
        Me.ItemOwnedbyMortgagee.ReasonOwned = ""
        Me.ItemOwnedbyMortgagee.Size = New System.Drawing.Size(252, 54)
        Me.ItemOwnedbyMortgagee.TabIndex = 69
        '
        'pnlMoney
        '
        Me.pnlMoney.Controls.Add(Me.Label21)
        Me.pnlMoney.Controls.Add(Me.comboType6Types)
        Me.pnlMoney.Controls.Add(Me.comboValuta)
        Me.pnlMoney.Controls.Add(Me.Label19)
        Me.pnlMoney.Controls.Add(Me.txtSum)
        Me.pnlMoney.Controls.Add(Me.Label18)
        Me.pnlMoney.Controls.Add(Me.lstAccount)
        Me.pnlMoney.Controls.Add(Me.Label15)
        Me.pnlMoney.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlMoney.Location = New System.Drawing.Point(3, 17)
        Me.pnlMoney.Name = "pnlMoney"
        Me.pnlMoney.Size = New System.Drawing.Size(625, 324)
        Me.pnlMoney.TabIndex = 58
        Me.pnlMoney.Text = "Информация по объекту"
        Me.pnlMoney.Visible = False
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label21.Location = New System.Drawing.Point(8, 36)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(33, 13)
        Me.Label21.TabIndex = 26
        Me.Label21.Text = "Тип: "
        Me.Label21.Visible = False
        '
        'comboType6Types
        '
        Me.comboType6Types.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboType6Types.Items.AddRange(New Object() {"Денежные средства в кассе", "Денежные средства на расчетных счетах", "Прочие денежные средства"})
        Me.comboType6Types.Location = New System.Drawing.Point(124, 32)
        Me.comboType6Types.Name = "comboType6Types"
        Me.comboType6Types.Size = New System.Drawing.Size(236, 21)
        Me.comboType6Types.TabIndex = 24
        Me.comboType6Types.Visible = False
        '
        'comboValuta
        '
        Me.comboValuta.Items.AddRange(New Object() {"рубль", "доллар", "евро"})
        Me.comboValuta.Location = New System.Drawing.Point(440, 4)
        Me.comboValuta.Name = "comboValuta"
        Me.comboValuta.Size = New System.Drawing.Size(132, 21)
        Me.comboValuta.TabIndex = 22
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(331, 7)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(113, 13)
        Me.Label19.TabIndex = 21
        Me.Label19.Text = "Единица измерения: "
        '
        'txtSum
        '
        Me.txtSum.Location = New System.Drawing.Point(124, 4)
        Me.txtSum.Name = "txtSum"
        Me.txtSum.Size = New System.Drawing.Size(180, 21)
        Me.txtSum.TabIndex = 20
        Me.txtSum.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label18.Location = New System.Drawing.Point(8, 7)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(50, 13)
        Me.Label18.TabIndex = 19
        Me.Label18.Text = "Сумма: "
        '
        'lstAccount
        '
        Me.lstAccount.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstAccount.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.lstAccount.Enabled = False
        Me.lstAccount.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lstAccount.ItemHeight = 16
        Me.lstAccount.Location = New System.Drawing.Point(131, 60)
        Me.lstAccount.Name = "lstAccount"
        Me.lstAccount.Size = New System.Drawing.Size(448, 132)
        Me.lstAccount.TabIndex = 25
        Me.lstAccount.Visible = False
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(8, 63)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(99, 13)
        Me.Label15.TabIndex = 70
        Me.Label15.Text = "Банковский счет: "
        Me.Label15.Visible = False
        '
        'cmbAssestTag
        '
        Me.cmbAssestTag.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAssestTag.Enabled = False
        Me.cmbAssestTag.Location = New System.Drawing.Point(448, 78)
        Me.cmbAssestTag.Name = "cmbAssestTag"
        Me.cmbAssestTag.Size = New System.Drawing.Size(184, 21)
        Me.cmbAssestTag.TabIndex = 72
        '
        'comboGroups
        '
        Me.comboGroups.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboGroups.Location = New System.Drawing.Point(132, 78)
        Me.comboGroups.Name = "comboGroups"
        Me.comboGroups.Size = New System.Drawing.Size(236, 21)
        Me.comboGroups.TabIndex = 3
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label13.Location = New System.Drawing.Point(8, 82)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(54, 13)
        Me.Label13.TabIndex = 2
        Me.Label13.Text = "Группа: "
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.GrayText
        Me.Label3.Location = New System.Drawing.Point(217, 58)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(340, 13)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "(Наименование, назначение и краткая характеристика объекта)"
        '
        'txtName
        '
        Me.txtName.Location = New System.Drawing.Point(132, 36)
        Me.txtName.MaxLength = 255
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(500, 21)
        Me.txtName.TabIndex = 2
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label2.Location = New System.Drawing.Point(8, 40)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(97, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Наименование: "
        '
        'txtItemNumber
        '
        Me.txtItemNumber.Location = New System.Drawing.Point(132, 12)
        Me.txtItemNumber.MaxLength = 8
        Me.txtItemNumber.Name = "txtItemNumber"
        Me.txtItemNumber.Size = New System.Drawing.Size(76, 21)
        Me.txtItemNumber.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label1.Location = New System.Drawing.Point(8, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(50, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Номер: "
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label14.Location = New System.Drawing.Point(384, 82)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(66, 13)
        Me.Label14.TabIndex = 70
        Me.Label14.Text = "Подгруппа:"
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.newPreview)
        Me.TabPage1.Controls.Add(Me.previewHandlerHost)
        Me.TabPage1.Controls.Add(Me.txtSpisokFotografij)
        Me.TabPage1.Controls.Add(Me.cbPredprosmotr)
        Me.TabPage1.Controls.Add(Me.lstAttachedFiles)
        Me.TabPage1.Controls.Add(Me.tbPhotoBar)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Size = New System.Drawing.Size(685, 444)
        Me.TabPage1.TabIndex = 1
        Me.TabPage1.Text = "Фотографии"
        '
        'newPreview
        '
        Me.newPreview.Location = New System.Drawing.Point(206, 48)
        Me.newPreview.Name = "newPreview"
        Me.newPreview.Size = New System.Drawing.Size(424, 342)
        Me.newPreview.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.newPreview.TabIndex = 0
        Me.newPreview.TabStop = False
        '
        'previewHandlerHost
        '
        Me.previewHandlerHost.Location = New System.Drawing.Point(206, 48)
        Me.previewHandlerHost.Name = "previewHandlerHost"
        Me.previewHandlerHost.Size = New System.Drawing.Size(424, 342)
        Me.previewHandlerHost.TabIndex = 1
        '
        'txtSpisokFotografij
        '
        Me.txtSpisokFotografij.Location = New System.Drawing.Point(8, 32)
        Me.txtSpisokFotografij.Name = "txtSpisokFotografij"
        Me.txtSpisokFotografij.Size = New System.Drawing.Size(192, 16)
        Me.txtSpisokFotografij.TabIndex = 4
        Me.txtSpisokFotografij.Text = "Список фотографий"
        '
        'cbPredprosmotr
        '
        Me.cbPredprosmotr.Checked = True
        Me.cbPredprosmotr.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbPredprosmotr.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbPredprosmotr.Location = New System.Drawing.Point(8, 392)
        Me.cbPredprosmotr.Name = "cbPredprosmotr"
        Me.cbPredprosmotr.Size = New System.Drawing.Size(104, 16)
        Me.cbPredprosmotr.TabIndex = 3
        Me.cbPredprosmotr.Text = "Предпросмотр"
        '
        'lstAttachedFiles
        '
        Me.lstAttachedFiles.Location = New System.Drawing.Point(8, 48)
        Me.lstAttachedFiles.Name = "lstAttachedFiles"
        Me.lstAttachedFiles.Size = New System.Drawing.Size(192, 342)
        Me.lstAttachedFiles.TabIndex = 1
        '
        'tbPhotoBar
        '
        Me.tbPhotoBar.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
        Me.tbPhotoBar.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.tbAddNewPhoto, Me.tbDelPhoto, Me.tbShow, Me.tbOpenFileFolder})
        Me.tbPhotoBar.DropDownArrows = True
        Me.tbPhotoBar.ImageList = Me.PhotoImageList
        Me.tbPhotoBar.Location = New System.Drawing.Point(0, 0)
        Me.tbPhotoBar.Name = "tbPhotoBar"
        Me.tbPhotoBar.ShowToolTips = True
        Me.tbPhotoBar.Size = New System.Drawing.Size(685, 32)
        Me.tbPhotoBar.TabIndex = 0
        '
        'tbAddNewPhoto
        '
        Me.tbAddNewPhoto.ImageIndex = 0
        Me.tbAddNewPhoto.Name = "tbAddNewPhoto"
        Me.tbAddNewPhoto.ToolTipText = "Добавить фотографии"
        '
        'tbDelPhoto
        '
        Me.tbDelPhoto.ImageIndex = 1
        Me.tbDelPhoto.Name = "tbDelPhoto"
        Me.tbDelPhoto.ToolTipText = "Удалить фотографию(клавиша Delete)"
        '
        'tbShow
        '
        Me.tbShow.ImageIndex = 2
        Me.tbShow.Name = "tbShow"
        Me.tbShow.ToolTipText = "Просмотр фотографии"
        '
        'tbOpenFileFolder
        '
        Me.tbOpenFileFolder.ImageIndex = 3
        Me.tbOpenFileFolder.Name = "tbOpenFileFolder"
        Me.tbOpenFileFolder.ToolTipText = "Открыть папку с фото"
        '
        'PhotoImageList
        '
        Me.PhotoImageList.ImageStream = CType(resources.GetObject("PhotoImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.PhotoImageList.TransparentColor = System.Drawing.Color.Magenta
        Me.PhotoImageList.Images.SetKeyName(0, "")
        Me.PhotoImageList.Images.SetKeyName(1, "")
        Me.PhotoImageList.Images.SetKeyName(2, "")
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.txtComment)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Size = New System.Drawing.Size(685, 444)
        Me.TabPage2.TabIndex = 2
        Me.TabPage2.Text = "Примечание"
        '
        'txtComment
        '
        Me.txtComment.AcceptsReturn = True
        Me.txtComment.AcceptsTab = True
        Me.txtComment.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtComment.Location = New System.Drawing.Point(0, 0)
        Me.txtComment.MaxLength = 0
        Me.txtComment.Multiline = True
        Me.txtComment.Name = "txtComment"
        Me.txtComment.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtComment.Size = New System.Drawing.Size(685, 444)
        Me.txtComment.TabIndex = 32
        '
        'TabPageForRealEstate
        '
        Me.TabPageForRealEstate.Controls.Add(Me.panelRealEstate)
        Me.TabPageForRealEstate.Location = New System.Drawing.Point(4, 22)
        Me.TabPageForRealEstate.Name = "TabPageForRealEstate"
        Me.TabPageForRealEstate.Size = New System.Drawing.Size(685, 444)
        Me.TabPageForRealEstate.TabIndex = 3
        Me.TabPageForRealEstate.Text = "Информация об объекте"
        '
        'panelRealEstate
        '
        Me.panelRealEstate.Controls.Add(Me.txtAddressObject)
        Me.panelRealEstate.Controls.Add(Me.lblAddressObject)
        Me.panelRealEstate.Controls.Add(Me.lblAppointmentObject)
        Me.panelRealEstate.Controls.Add(Me.comboAppointmentObject)
        Me.panelRealEstate.Controls.Add(Me.lblDateReg)
        Me.panelRealEstate.Controls.Add(Me.mtbDateReg)
        Me.panelRealEstate.Controls.Add(Me.lblDateRegTerminationRight)
        Me.panelRealEstate.Controls.Add(Me.mtbDateRegTerminationRight)
        Me.panelRealEstate.Controls.Add(Me.lblFoundationReg)
        Me.panelRealEstate.Controls.Add(Me.txtFoundationReg)
        Me.panelRealEstate.Controls.Add(Me.lblKadastrNumber)
        Me.panelRealEstate.Controls.Add(Me.txtKadastNumber)
        Me.panelRealEstate.Controls.Add(Me.lblNumberReg)
        Me.panelRealEstate.Controls.Add(Me.txtNumberReg)
        Me.panelRealEstate.Controls.Add(Me.lblRestrictionRight)
        Me.panelRealEstate.Controls.Add(Me.comboRestrictionRight)
        Me.panelRealEstate.Controls.Add(Me.lblSquareObject)
        Me.panelRealEstate.Controls.Add(Me.txtSquareObject)
        Me.panelRealEstate.Controls.Add(Me.lblSquareObject2)
        Me.panelRealEstate.Controls.Add(Me.lblVidRight)
        Me.panelRealEstate.Controls.Add(Me.comboVidRight)
        Me.panelRealEstate.Controls.Add(Me.dtpDateReg)
        Me.panelRealEstate.Controls.Add(Me.dtpDateRegTerminationRight)
        Me.panelRealEstate.Location = New System.Drawing.Point(4, 17)
        Me.panelRealEstate.Name = "panelRealEstate"
        Me.panelRealEstate.Size = New System.Drawing.Size(635, 390)
        Me.panelRealEstate.TabIndex = 71
        '
        'txtAddressObject
        '
        Me.txtAddressObject.Location = New System.Drawing.Point(183, 91)
        Me.txtAddressObject.Name = "txtAddressObject"
        Me.txtAddressObject.Size = New System.Drawing.Size(438, 21)
        Me.txtAddressObject.TabIndex = 88
        '
        'lblAddressObject
        '
        Me.lblAddressObject.Location = New System.Drawing.Point(11, 94)
        Me.lblAddressObject.Name = "lblAddressObject"
        Me.lblAddressObject.Size = New System.Drawing.Size(91, 18)
        Me.lblAddressObject.TabIndex = 87
        Me.lblAddressObject.Text = "Адрес объекта"
        '
        'lblAppointmentObject
        '
        Me.lblAppointmentObject.Location = New System.Drawing.Point(11, 37)
        Me.lblAppointmentObject.Name = "lblAppointmentObject"
        Me.lblAppointmentObject.Size = New System.Drawing.Size(115, 20)
        Me.lblAppointmentObject.TabIndex = 82
        Me.lblAppointmentObject.Text = "Назначение объекта"
        '
        'comboAppointmentObject
        '
        Me.comboAppointmentObject.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboAppointmentObject.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.comboAppointmentObject.IntegralHeight = False
        Me.comboAppointmentObject.Location = New System.Drawing.Point(183, 34)
        Me.comboAppointmentObject.Name = "comboAppointmentObject"
        Me.comboAppointmentObject.Size = New System.Drawing.Size(438, 21)
        Me.comboAppointmentObject.TabIndex = 83
        '
        'lblDateReg
        '
        Me.lblDateReg.Location = New System.Drawing.Point(11, 168)
        Me.lblDateReg.Name = "lblDateReg"
        Me.lblDateReg.Size = New System.Drawing.Size(132, 17)
        Me.lblDateReg.TabIndex = 90
        Me.lblDateReg.Text = "Дата гос. регистрации"
        '
        'mtbDateReg
        '
        Me.mtbDateReg.Location = New System.Drawing.Point(183, 165)
        Me.mtbDateReg.Mask = "00/00/0000"
        Me.mtbDateReg.Name = "mtbDateReg"
        Me.mtbDateReg.Size = New System.Drawing.Size(100, 21)
        Me.mtbDateReg.TabIndex = 91
        '
        'lblDateRegTerminationRight
        '
        Me.lblDateRegTerminationRight.Location = New System.Drawing.Point(11, 252)
        Me.lblDateRegTerminationRight.Name = "lblDateRegTerminationRight"
        Me.lblDateRegTerminationRight.Size = New System.Drawing.Size(132, 31)
        Me.lblDateRegTerminationRight.TabIndex = 97
        Me.lblDateRegTerminationRight.Text = "Дата гос. регистрации прекращения права"
        '
        'mtbDateRegTerminationRight
        '
        Me.mtbDateRegTerminationRight.Location = New System.Drawing.Point(183, 252)
        Me.mtbDateRegTerminationRight.Mask = "00/00/0000"
        Me.mtbDateRegTerminationRight.Name = "mtbDateRegTerminationRight"
        Me.mtbDateRegTerminationRight.Size = New System.Drawing.Size(98, 21)
        Me.mtbDateRegTerminationRight.TabIndex = 98
        '
        'lblFoundationReg
        '
        Me.lblFoundationReg.Location = New System.Drawing.Point(11, 226)
        Me.lblFoundationReg.Name = "lblFoundationReg"
        Me.lblFoundationReg.Size = New System.Drawing.Size(156, 16)
        Me.lblFoundationReg.TabIndex = 95
        Me.lblFoundationReg.Text = "Основание гос. регистрации"
        '
        'txtFoundationReg
        '
        Me.txtFoundationReg.Location = New System.Drawing.Point(183, 223)
        Me.txtFoundationReg.Name = "txtFoundationReg"
        Me.txtFoundationReg.Size = New System.Drawing.Size(438, 21)
        Me.txtFoundationReg.TabIndex = 96
        '
        'lblKadastrNumber
        '
        Me.lblKadastrNumber.Location = New System.Drawing.Point(11, 10)
        Me.lblKadastrNumber.Name = "lblKadastrNumber"
        Me.lblKadastrNumber.Size = New System.Drawing.Size(156, 20)
        Me.lblKadastrNumber.TabIndex = 80
        Me.lblKadastrNumber.Text = "Кадастровый номер объекта"
        '
        'txtKadastNumber
        '
        Me.txtKadastNumber.Location = New System.Drawing.Point(183, 6)
        Me.txtKadastNumber.Name = "txtKadastNumber"
        Me.txtKadastNumber.Size = New System.Drawing.Size(115, 21)
        Me.txtKadastNumber.TabIndex = 81
        '
        'lblNumberReg
        '
        Me.lblNumberReg.Location = New System.Drawing.Point(11, 197)
        Me.lblNumberReg.Name = "lblNumberReg"
        Me.lblNumberReg.Size = New System.Drawing.Size(132, 16)
        Me.lblNumberReg.TabIndex = 93
        Me.lblNumberReg.Text = "Номер гос. регистрации"
        '
        'txtNumberReg
        '
        Me.txtNumberReg.Location = New System.Drawing.Point(183, 194)
        Me.txtNumberReg.Name = "txtNumberReg"
        Me.txtNumberReg.Size = New System.Drawing.Size(244, 21)
        Me.txtNumberReg.TabIndex = 94
        '
        'lblRestrictionRight
        '
        Me.lblRestrictionRight.Location = New System.Drawing.Point(11, 303)
        Me.lblRestrictionRight.Name = "lblRestrictionRight"
        Me.lblRestrictionRight.Size = New System.Drawing.Size(112, 18)
        Me.lblRestrictionRight.TabIndex = 100
        Me.lblRestrictionRight.Text = "Ограничение права"
        '
        'comboRestrictionRight
        '
        Me.comboRestrictionRight.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.comboRestrictionRight.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboRestrictionRight.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.comboRestrictionRight.IntegralHeight = False
        Me.comboRestrictionRight.Items.AddRange(New Object() {"", "ипотека, возникающая на основании договора и в силу закона (ст. 11 Федерального закона от 16.07.1998 №102-ФЗ «Об ипотеке (залоге недвижимости»))", "доверительное управление (ст. 1017 ГК РФ)", "рента (ст. 586 ГК РФ)", "аресты и запрещения на заключение сделок (ст.ст. 1, 28 Закона о регистрации)", "права требования, предъявленные в судебном порядке (ст. 28 Закона о регистрации)", "решения об изъятии земельного участка (п. 4 ст. 279 ГК РФ)", "частные, публичные сервитуты (ст. 23 Земельного кодекса Российской Федерации (далее – ЗК РФ)", "особые условия использования земельных участков и режим хозяйственной деятельности в охранных, санитарно-защитных зонах (ст. 56 ЗК РФ)", resources.GetString("comboRestrictionRight.Items"), resources.GetString("comboRestrictionRight.Items1"), "иные ограничения использования земельных участков в случаях, установленных ЗК РФ и ГК РФ, иными федеральными законами"})
        Me.comboRestrictionRight.Location = New System.Drawing.Point(183, 300)
        Me.comboRestrictionRight.Name = "comboRestrictionRight"
        Me.comboRestrictionRight.Size = New System.Drawing.Size(437, 22)
        Me.comboRestrictionRight.TabIndex = 101
        '
        'lblSquareObject
        '
        Me.lblSquareObject.Location = New System.Drawing.Point(11, 65)
        Me.lblSquareObject.Name = "lblSquareObject"
        Me.lblSquareObject.Size = New System.Drawing.Size(107, 20)
        Me.lblSquareObject.TabIndex = 84
        Me.lblSquareObject.Text = "Площадь объекта"
        '
        'txtSquareObject
        '
        Me.txtSquareObject.Location = New System.Drawing.Point(183, 63)
        Me.txtSquareObject.Name = "txtSquareObject"
        Me.txtSquareObject.Size = New System.Drawing.Size(61, 21)
        Me.txtSquareObject.TabIndex = 85
        Me.txtSquareObject.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblSquareObject2
        '
        Me.lblSquareObject2.Location = New System.Drawing.Point(249, 66)
        Me.lblSquareObject2.Name = "lblSquareObject2"
        Me.lblSquareObject2.Size = New System.Drawing.Size(48, 19)
        Me.lblSquareObject2.TabIndex = 86
        Me.lblSquareObject2.Text = "кв. м."
        '
        'lblVidRight
        '
        Me.lblVidRight.Location = New System.Drawing.Point(11, 139)
        Me.lblVidRight.Name = "lblVidRight"
        Me.lblVidRight.Size = New System.Drawing.Size(138, 18)
        Me.lblVidRight.TabIndex = 88
        Me.lblVidRight.Text = "Вид права, доля в праве"
        '
        'comboVidRight
        '
        Me.comboVidRight.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboVidRight.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.comboVidRight.IntegralHeight = False
        Me.comboVidRight.Items.AddRange(New Object() {"", "Собственность (индивидуальная)", "Долевая собственность", "Совместная собственность", "Хозяйственное ведение", "Оперативное управление", "Пожизненное наследуемое владение", "Постоянное (бессрочное) пользование", "Аренда", "Концессия"})
        Me.comboVidRight.Location = New System.Drawing.Point(183, 136)
        Me.comboVidRight.Name = "comboVidRight"
        Me.comboVidRight.Size = New System.Drawing.Size(244, 21)
        Me.comboVidRight.TabIndex = 89
        '
        'dtpDateReg
        '
        Me.dtpDateReg.DateFormat = GALRIRIX.GARTARO.Common.Util.DateFormat.REVERSE
        Me.dtpDateReg.Location = New System.Drawing.Point(289, 167)
        Me.dtpDateReg.Name = "dtpDateReg"
        Me.dtpDateReg.Size = New System.Drawing.Size(16, 16)
        Me.dtpDateReg.TabIndex = 92
        '
        'dtpDateRegTerminationRight
        '
        Me.dtpDateRegTerminationRight.DateFormat = GALRIRIX.GARTARO.Common.Util.DateFormat.REVERSE
        Me.dtpDateRegTerminationRight.Location = New System.Drawing.Point(289, 253)
        Me.dtpDateRegTerminationRight.Name = "dtpDateRegTerminationRight"
        Me.dtpDateRegTerminationRight.Size = New System.Drawing.Size(16, 16)
        Me.dtpDateRegTerminationRight.TabIndex = 99
        '
        'TabBiddingPreparation
        '
        Me.TabBiddingPreparation.Controls.Add(Me.tblBiddingPreparation)
        Me.TabBiddingPreparation.Location = New System.Drawing.Point(4, 22)
        Me.TabBiddingPreparation.Name = "TabBiddingPreparation"
        Me.TabBiddingPreparation.Size = New System.Drawing.Size(685, 444)
        Me.TabBiddingPreparation.TabIndex = 4
        Me.TabBiddingPreparation.Text = "Подготовка к торгам"
        '
        'tblBiddingPreparation
        '
        Me.tblBiddingPreparation.ColumnCount = 1
        Me.tblBiddingPreparation.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblBiddingPreparation.Controls.Add(Me.biddingPreparationPage, 0, 0)
        Me.tblBiddingPreparation.Controls.Add(Me.pnlRegion, 0, 1)
        Me.tblBiddingPreparation.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblBiddingPreparation.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.tblBiddingPreparation.Location = New System.Drawing.Point(0, 0)
        Me.tblBiddingPreparation.Name = "tblBiddingPreparation"
        Me.tblBiddingPreparation.RowCount = 2
        Me.tblBiddingPreparation.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblBiddingPreparation.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblBiddingPreparation.Size = New System.Drawing.Size(685, 444)
        Me.tblBiddingPreparation.TabIndex = 3
        '
        'pnlRegion
        '
        Me.pnlRegion.Controls.Add(Me.lblRegion)
        Me.pnlRegion.Controls.Add(Me.cmbRegion)
        Me.pnlRegion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlRegion.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.pnlRegion.Location = New System.Drawing.Point(0, 411)
        Me.pnlRegion.Margin = New System.Windows.Forms.Padding(0, 0, 0, 5)
        Me.pnlRegion.MinimumSize = New System.Drawing.Size(183, 28)
        Me.pnlRegion.Name = "pnlRegion"
        Me.pnlRegion.Size = New System.Drawing.Size(685, 28)
        Me.pnlRegion.TabIndex = 2
        '
        'lblRegion
        '
        Me.lblRegion.AutoSize = True
        Me.lblRegion.Location = New System.Drawing.Point(3, 1)
        Me.lblRegion.Name = "lblRegion"
        Me.lblRegion.Padding = New System.Windows.Forms.Padding(0, 5, 0, 0)
        Me.lblRegion.Size = New System.Drawing.Size(144, 18)
        Me.lblRegion.TabIndex = 0
        Me.lblRegion.Text = "Местоположение объекта:"
        '
        'cmbRegion
        '
        Me.cmbRegion.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbRegion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRegion.DropDownWidth = 292
        Me.cmbRegion.FormattingEnabled = True
        Me.cmbRegion.Location = New System.Drawing.Point(172, 3)
        Me.cmbRegion.Name = "cmbRegion"
        Me.cmbRegion.Size = New System.Drawing.Size(510, 21)
        Me.cmbRegion.TabIndex = 1
        '
        'biddingPreparationPage
        '
        Me.biddingPreparationPage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.biddingPreparationPage.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.biddingPreparationPage.Location = New System.Drawing.Point(3, 3)
        Me.biddingPreparationPage.MinimumSize = New System.Drawing.Size(400, 250)
        Me.biddingPreparationPage.Name = "biddingPreparationPage"
        Me.biddingPreparationPage.Size = New System.Drawing.Size(636, 371)
        Me.biddingPreparationPage.TabIndex = 3
        '
        'odOpenPhoto
        '
        Me.odOpenPhoto.Filter = "Файлы рисунков (*.BMP;*.JPG;*.JPEG;*.PNG;*.GIF;*.TIFF;*.TGA;*.PDF;*.DOCX;*.DOC;)|*" & _
            ".BMP;*.JPG;*.JPEG;*.PNG;*.GIF;*.TIFF;*.TGA;*.PDF;*.DOCX;*.DOC;"
        Me.odOpenPhoto.Multiselect = True
        '
        'FormItemProps
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(658, 520)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.Panel1)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormItemProps"
        Me.Padding = New System.Windows.Forms.Padding(4)
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Panel1.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabGeneral.ResumeLayout(False)
        Me.TabGeneral.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.pnlObject.ResumeLayout(False)
        Me.pnlObject.PerformLayout()
        Me.pnlMoney.ResumeLayout(False)
        Me.pnlMoney.PerformLayout()
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        CType(Me.newPreview, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.TabPageForRealEstate.ResumeLayout(False)
        Me.panelRealEstate.ResumeLayout(False)
        Me.panelRealEstate.PerformLayout()
        Me.TabBiddingPreparation.ResumeLayout(False)
        Me.tblBiddingPreparation.ResumeLayout(False)
        Me.pnlRegion.ResumeLayout(False)
        Me.pnlRegion.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
