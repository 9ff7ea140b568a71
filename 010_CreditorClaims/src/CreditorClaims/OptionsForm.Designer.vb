Namespace CreditorClaims
Partial Class OptionsForm
    Inherits System.Windows.Forms.Form

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If cbShowProcedureContinueHistory IsNot Nothing Then
                RemoveHandler cbShowProcedureContinueHistory.CheckedChanged, AddressOf cbShowProcedureContinueHistory_CheckedChanged
            End If
        Catch ex As Exception

        End Try
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents tabFileStorage As System.Windows.Forms.TabPage
    Friend WithEvents cbUseIE As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBoxInternet As System.Windows.Forms.GroupBox
    Friend WithEvents mtbProxyPassword As System.Windows.Forms.MaskedTextBox
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents tbProxyLogin As System.Windows.Forms.TextBox
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents tbProxyPort As System.Windows.Forms.TextBox
    Friend WithEvents tbProxyServer As System.Windows.Forms.TextBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents rbManualProxy As System.Windows.Forms.RadioButton
    Friend WithEvents rbNoProxy As System.Windows.Forms.RadioButton
    Friend WithEvents TabReport As System.Windows.Forms.TabPage
    Friend WithEvents cbAdvancedQueue1 As System.Windows.Forms.CheckBox
    Friend WithEvents cbAdvancedQueue3 As System.Windows.Forms.CheckBox
    Friend WithEvents cbAdvancedQueue2 As System.Windows.Forms.CheckBox
    Friend WithEvents cbAdvancedQueue4 As System.Windows.Forms.CheckBox
    Friend WithEvents cbTakeSoldPrice As System.Windows.Forms.CheckBox
    Friend WithEvents cbVAT As System.Windows.Forms.CheckBox
    Friend WithEvents cbRegistryOff As System.Windows.Forms.CheckBox
    Friend WithEvents lblManagerActivity As System.Windows.Forms.Label
    Friend WithEvents cbGroupAccountCategory As System.Windows.Forms.CheckBox
    Friend WithEvents tabMargin As System.Windows.Forms.TabPage
    Friend WithEvents cbShowCreditorPercent As System.Windows.Forms.CheckBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents CheckBoxPrintSecretary As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents rbtnStandart As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnAdvanced As System.Windows.Forms.RadioButton
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents txtMarginParagraph As System.Windows.Forms.TextBox
    Friend WithEvents txtGarnitura As System.Windows.Forms.TextBox
    Friend WithEvents txtMarginRight As System.Windows.Forms.TextBox
    Friend WithEvents txtMarginLeft As System.Windows.Forms.TextBox
    Friend WithEvents txtMarginBottom As System.Windows.Forms.TextBox
    Friend WithEvents txtMarginTop As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents btnChooseFont As System.Windows.Forms.Button
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents tabMain As System.Windows.Forms.TabPage
    Friend WithEvents cbIntegrationPEP As System.Windows.Forms.CheckBox
    Friend WithEvents cbUseMorpher As System.Windows.Forms.CheckBox
    Friend WithEvents gbFrom As System.Windows.Forms.GroupBox
    Friend WithEvents rbManagerSRO As System.Windows.Forms.RadioButton
    Friend WithEvents rbManagerDeptor2Short As System.Windows.Forms.RadioButton
    Friend WithEvents rbManagerDeptor2 As System.Windows.Forms.RadioButton
    Friend WithEvents rbDeptorManager As System.Windows.Forms.RadioButton
    Friend WithEvents rbManagerDeptor As System.Windows.Forms.RadioButton
    Friend WithEvents rbDeptor As System.Windows.Forms.RadioButton
    Friend WithEvents rbManager As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents chkPostAddrForm2 As System.Windows.Forms.RadioButton
    Friend WithEvents chkPostAddrForm1 As System.Windows.Forms.RadioButton
    Friend WithEvents cbShowPanel As System.Windows.Forms.CheckBox
    Friend WithEvents cbAskBeforeExit As System.Windows.Forms.CheckBox
    Friend WithEvents tabProperties As System.Windows.Forms.TabControl
    Friend WithEvents gbSingleOrPackage As System.Windows.Forms.GroupBox
    Friend WithEvents rbPackage As System.Windows.Forms.RadioButton
    Friend WithEvents rbSingle As System.Windows.Forms.RadioButton
    Friend WithEvents pictureBoxInternetIndicator As System.Windows.Forms.PictureBox
    Friend WithEvents labelInternetIndicator As System.Windows.Forms.Label
    Friend WithEvents cbGenerateDocsInHtml As System.Windows.Forms.CheckBox
    Friend WithEvents cbGroupAward As System.Windows.Forms.CheckBox
    Friend WithEvents cbGroupCreditorCurClaim As System.Windows.Forms.CheckBox
    Friend WithEvents cbSaveLog As System.Windows.Forms.CheckBox
    Friend WithEvents lnkExcludeLivingeWage As System.Windows.Forms.LinkLabel
    Friend WithEvents btnSelectProgram As System.Windows.Forms.Button
    Friend WithEvents tbProgramPath As System.Windows.Forms.TextBox
    Friend WithEvents cbUseOtherProgram As System.Windows.Forms.CheckBox
    Friend WithEvents cbShowProcedureContinueHistory As System.Windows.Forms.CheckBox
    Friend WithEvents TabAccountsUsing As System.Windows.Forms.TabPage
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents grpAccountSort As System.Windows.Forms.GroupBox
    Friend WithEvents rbOrderByCategory As System.Windows.Forms.RadioButton
    Friend WithEvents rbOrderByAccount As System.Windows.Forms.RadioButton
    Friend WithEvents rbOrderByDate As System.Windows.Forms.RadioButton
    Friend WithEvents cbTypicalFormRD As System.Windows.Forms.CheckBox
    Friend WithEvents iconQuestionTypicalFormRD As System.Windows.Forms.PictureBox
    Friend WithEvents tipQuestion As System.Windows.Forms.ToolTip
    Friend WithEvents gbReportRoubleUnits As System.Windows.Forms.GroupBox
    Friend WithEvents cmbIsUnitThousandPhysical As System.Windows.Forms.ComboBox
    Friend WithEvents lblMoneyUnitPhysical As System.Windows.Forms.Label
    Friend WithEvents cmbIsUnitThousand As System.Windows.Forms.ComboBox
    Friend WithEvents lblMoneyUnit As System.Windows.Forms.Label
    Friend WithEvents iconQuestionTypicalFormRI As System.Windows.Forms.PictureBox
    Friend WithEvents cbTypicalFormRI As System.Windows.Forms.CheckBox
    Friend WithEvents cbConsiderTransferAccountTransactionInTotalSum As System.Windows.Forms.CheckBox
    Friend WithEvents flpTypicalFormRD As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents flpTypicalFormRI As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents flpOtherDataSettings As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents lnkShowManagerReportSettings As System.Windows.Forms.LinkLabel
    Friend WithEvents iconOtherDataSettings As System.Windows.Forms.PictureBox
    Private components As System.ComponentModel.IContainer
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents tipValidation As System.Windows.Forms.ToolTip
    Friend WithEvents dlgChooseFont As System.Windows.Forms.FontDialog

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(OptionsForm))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.tipValidation = New System.Windows.Forms.ToolTip(Me.components)
        Me.dlgChooseFont = New System.Windows.Forms.FontDialog()
        Me.tabFileStorage = New System.Windows.Forms.TabPage()
        Me.cbUseOtherProgram = New System.Windows.Forms.CheckBox()
        Me.btnSelectProgram = New System.Windows.Forms.Button()
        Me.tbProgramPath = New System.Windows.Forms.TextBox()
        Me.cbGenerateDocsInHtml = New System.Windows.Forms.CheckBox()
        Me.cbUseIE = New System.Windows.Forms.CheckBox()
        Me.GroupBoxInternet = New System.Windows.Forms.GroupBox()
        Me.labelInternetIndicator = New System.Windows.Forms.Label()
        Me.pictureBoxInternetIndicator = New System.Windows.Forms.PictureBox()
        Me.mtbProxyPassword = New System.Windows.Forms.MaskedTextBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.tbProxyLogin = New System.Windows.Forms.TextBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.tbProxyPort = New System.Windows.Forms.TextBox()
        Me.tbProxyServer = New System.Windows.Forms.TextBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.rbManualProxy = New System.Windows.Forms.RadioButton()
        Me.rbNoProxy = New System.Windows.Forms.RadioButton()
        Me.TabReport = New System.Windows.Forms.TabPage()
        Me.flpOtherDataSettings = New System.Windows.Forms.FlowLayoutPanel()
        Me.lnkShowManagerReportSettings = New System.Windows.Forms.LinkLabel()
        Me.iconOtherDataSettings = New System.Windows.Forms.PictureBox()
        Me.flpTypicalFormRI = New System.Windows.Forms.FlowLayoutPanel()
        Me.cbTypicalFormRI = New System.Windows.Forms.CheckBox()
        Me.iconQuestionTypicalFormRI = New System.Windows.Forms.PictureBox()
        Me.flpTypicalFormRD = New System.Windows.Forms.FlowLayoutPanel()
        Me.cbTypicalFormRD = New System.Windows.Forms.CheckBox()
        Me.iconQuestionTypicalFormRD = New System.Windows.Forms.PictureBox()
        Me.cbShowProcedureContinueHistory = New System.Windows.Forms.CheckBox()
        Me.cbGroupAward = New System.Windows.Forms.CheckBox()
        Me.cbGroupCreditorCurClaim = New System.Windows.Forms.CheckBox()
        Me.cbAdvancedQueue1 = New System.Windows.Forms.CheckBox()
        Me.cbAdvancedQueue3 = New System.Windows.Forms.CheckBox()
        Me.cbAdvancedQueue2 = New System.Windows.Forms.CheckBox()
        Me.cbAdvancedQueue4 = New System.Windows.Forms.CheckBox()
        Me.cbTakeSoldPrice = New System.Windows.Forms.CheckBox()
        Me.cbVAT = New System.Windows.Forms.CheckBox()
        Me.cbRegistryOff = New System.Windows.Forms.CheckBox()
        Me.lblManagerActivity = New System.Windows.Forms.Label()
        Me.cbGroupAccountCategory = New System.Windows.Forms.CheckBox()
        Me.tabMargin = New System.Windows.Forms.TabPage()
        Me.gbSingleOrPackage = New System.Windows.Forms.GroupBox()
        Me.rbPackage = New System.Windows.Forms.RadioButton()
        Me.rbSingle = New System.Windows.Forms.RadioButton()
        Me.cbShowCreditorPercent = New System.Windows.Forms.CheckBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.CheckBoxPrintSecretary = New System.Windows.Forms.CheckBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.rbtnStandart = New System.Windows.Forms.RadioButton()
        Me.rbtnAdvanced = New System.Windows.Forms.RadioButton()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.txtMarginParagraph = New System.Windows.Forms.TextBox()
        Me.txtGarnitura = New System.Windows.Forms.TextBox()
        Me.txtMarginRight = New System.Windows.Forms.TextBox()
        Me.txtMarginLeft = New System.Windows.Forms.TextBox()
        Me.txtMarginBottom = New System.Windows.Forms.TextBox()
        Me.txtMarginTop = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.btnChooseFont = New System.Windows.Forms.Button()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.tabMain = New System.Windows.Forms.TabPage()
        Me.gbReportRoubleUnits = New System.Windows.Forms.GroupBox()
        Me.cmbIsUnitThousandPhysical = New System.Windows.Forms.ComboBox()
        Me.lblMoneyUnitPhysical = New System.Windows.Forms.Label()
        Me.cmbIsUnitThousand = New System.Windows.Forms.ComboBox()
        Me.lblMoneyUnit = New System.Windows.Forms.Label()
        Me.cbSaveLog = New System.Windows.Forms.CheckBox()
        Me.cbIntegrationPEP = New System.Windows.Forms.CheckBox()
        Me.cbUseMorpher = New System.Windows.Forms.CheckBox()
        Me.gbFrom = New System.Windows.Forms.GroupBox()
        Me.rbManagerSRO = New System.Windows.Forms.RadioButton()
        Me.rbManagerDeptor2Short = New System.Windows.Forms.RadioButton()
        Me.rbManagerDeptor2 = New System.Windows.Forms.RadioButton()
        Me.rbDeptorManager = New System.Windows.Forms.RadioButton()
        Me.rbManagerDeptor = New System.Windows.Forms.RadioButton()
        Me.rbDeptor = New System.Windows.Forms.RadioButton()
        Me.rbManager = New System.Windows.Forms.RadioButton()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.chkPostAddrForm2 = New System.Windows.Forms.RadioButton()
        Me.chkPostAddrForm1 = New System.Windows.Forms.RadioButton()
        Me.cbShowPanel = New System.Windows.Forms.CheckBox()
        Me.cbAskBeforeExit = New System.Windows.Forms.CheckBox()
        Me.tabProperties = New System.Windows.Forms.TabControl()
        Me.TabAccountsUsing = New System.Windows.Forms.TabPage()
        Me.cbConsiderTransferAccountTransactionInTotalSum = New System.Windows.Forms.CheckBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.grpAccountSort = New System.Windows.Forms.GroupBox()
        Me.rbOrderByCategory = New System.Windows.Forms.RadioButton()
        Me.rbOrderByAccount = New System.Windows.Forms.RadioButton()
        Me.rbOrderByDate = New System.Windows.Forms.RadioButton()
        Me.lnkExcludeLivingeWage = New System.Windows.Forms.LinkLabel()
        Me.tipQuestion = New System.Windows.Forms.ToolTip(Me.components)
        Me.Panel1.SuspendLayout()
        Me.tabFileStorage.SuspendLayout()
        Me.GroupBoxInternet.SuspendLayout()
        CType(Me.pictureBoxInternetIndicator, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabReport.SuspendLayout()
        Me.flpOtherDataSettings.SuspendLayout()
        CType(Me.iconOtherDataSettings, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.flpTypicalFormRI.SuspendLayout()
        CType(Me.iconQuestionTypicalFormRI, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.flpTypicalFormRD.SuspendLayout()
        CType(Me.iconQuestionTypicalFormRD, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabMargin.SuspendLayout()
        Me.gbSingleOrPackage.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.tabMain.SuspendLayout()
        Me.gbReportRoubleUnits.SuspendLayout()
        Me.gbFrom.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.tabProperties.SuspendLayout()
        Me.TabAccountsUsing.SuspendLayout()
        Me.grpAccountSort.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.btnCancel)
        Me.Panel1.Controls.Add(Me.btnOk)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(4, 493)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(490, 36)
        Me.Panel1.TabIndex = 2
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(392, 8)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 24)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Отмена"
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOk.Location = New System.Drawing.Point(292, 8)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(96, 24)
        Me.btnOk.TabIndex = 0
        Me.btnOk.Text = "ОК"
        '
        'tipValidation
        '
        Me.tipValidation.AutoPopDelay = 5000
        Me.tipValidation.InitialDelay = 500
        Me.tipValidation.ReshowDelay = 500
        '
        'dlgChooseFont
        '
        Me.dlgChooseFont.Color = System.Drawing.SystemColors.ControlText
        '
        'tabFileStorage
        '
        Me.tabFileStorage.Controls.Add(Me.cbUseOtherProgram)
        Me.tabFileStorage.Controls.Add(Me.btnSelectProgram)
        Me.tabFileStorage.Controls.Add(Me.tbProgramPath)
        Me.tabFileStorage.Controls.Add(Me.cbGenerateDocsInHtml)
        Me.tabFileStorage.Controls.Add(Me.cbUseIE)
        Me.tabFileStorage.Controls.Add(Me.GroupBoxInternet)
        Me.tabFileStorage.Location = New System.Drawing.Point(4, 24)
        Me.tabFileStorage.Name = "tabFileStorage"
        Me.tabFileStorage.Size = New System.Drawing.Size(482, 461)
        Me.tabFileStorage.TabIndex = 3
        Me.tabFileStorage.Text = "Прочие настройки"
        '
        'cbUseOtherProgram
        '
        Me.cbUseOtherProgram.AutoSize = True
        Me.cbUseOtherProgram.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbUseOtherProgram.Location = New System.Drawing.Point(15, 218)
        Me.cbUseOtherProgram.Name = "cbUseOtherProgram"
        Me.cbUseOtherProgram.Size = New System.Drawing.Size(333, 18)
        Me.cbUseOtherProgram.TabIndex = 46
        Me.cbUseOtherProgram.Text = "Для редактирования документов использовать программу"
        Me.cbUseOtherProgram.UseVisualStyleBackColor = True
        '
        'btnSelectProgram
        '
        Me.btnSelectProgram.Enabled = False
        Me.btnSelectProgram.Location = New System.Drawing.Point(390, 242)
        Me.btnSelectProgram.Name = "btnSelectProgram"
        Me.btnSelectProgram.Size = New System.Drawing.Size(87, 21)
        Me.btnSelectProgram.TabIndex = 45
        Me.btnSelectProgram.Text = "Выбрать..."
        Me.btnSelectProgram.UseVisualStyleBackColor = True
        '
        'tbProgramPath
        '
        Me.tbProgramPath.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.tbProgramPath.Location = New System.Drawing.Point(15, 242)
        Me.tbProgramPath.MaxLength = 512
        Me.tbProgramPath.Name = "tbProgramPath"
        Me.tbProgramPath.ReadOnly = True
        Me.tbProgramPath.Size = New System.Drawing.Size(369, 21)
        Me.tbProgramPath.TabIndex = 12
        '
        'cbGenerateDocsInHtml
        '
        Me.cbGenerateDocsInHtml.AutoSize = True
        Me.cbGenerateDocsInHtml.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbGenerateDocsInHtml.Location = New System.Drawing.Point(15, 194)
        Me.cbGenerateDocsInHtml.Name = "cbGenerateDocsInHtml"
        Me.cbGenerateDocsInHtml.Size = New System.Drawing.Size(196, 18)
        Me.cbGenerateDocsInHtml.TabIndex = 44
        Me.cbGenerateDocsInHtml.Text = "Генерировать документы в html"
        Me.cbGenerateDocsInHtml.UseVisualStyleBackColor = True
        '
        'cbUseIE
        '
        Me.cbUseIE.AutoSize = True
        Me.cbUseIE.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbUseIE.Location = New System.Drawing.Point(15, 170)
        Me.cbUseIE.Name = "cbUseIE"
        Me.cbUseIE.Size = New System.Drawing.Size(329, 18)
        Me.cbUseIE.TabIndex = 9
        Me.cbUseIE.Text = "Использовать Internet Explorer как браузер по умолчанию"
        Me.cbUseIE.UseVisualStyleBackColor = True
        '
        'GroupBoxInternet
        '
        Me.GroupBoxInternet.Controls.Add(Me.labelInternetIndicator)
        Me.GroupBoxInternet.Controls.Add(Me.pictureBoxInternetIndicator)
        Me.GroupBoxInternet.Controls.Add(Me.mtbProxyPassword)
        Me.GroupBoxInternet.Controls.Add(Me.Label23)
        Me.GroupBoxInternet.Controls.Add(Me.tbProxyLogin)
        Me.GroupBoxInternet.Controls.Add(Me.Label22)
        Me.GroupBoxInternet.Controls.Add(Me.Label21)
        Me.GroupBoxInternet.Controls.Add(Me.tbProxyPort)
        Me.GroupBoxInternet.Controls.Add(Me.tbProxyServer)
        Me.GroupBoxInternet.Controls.Add(Me.Label20)
        Me.GroupBoxInternet.Controls.Add(Me.rbManualProxy)
        Me.GroupBoxInternet.Controls.Add(Me.rbNoProxy)
        Me.GroupBoxInternet.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBoxInternet.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.GroupBoxInternet.Location = New System.Drawing.Point(8, 3)
        Me.GroupBoxInternet.Name = "GroupBoxInternet"
        Me.GroupBoxInternet.Size = New System.Drawing.Size(469, 161)
        Me.GroupBoxInternet.TabIndex = 8
        Me.GroupBoxInternet.TabStop = False
        Me.GroupBoxInternet.Text = "Настройки сети"
        '
        'labelInternetIndicator
        '
        Me.labelInternetIndicator.AutoSize = True
        Me.labelInternetIndicator.Location = New System.Drawing.Point(23, 142)
        Me.labelInternetIndicator.Name = "labelInternetIndicator"
        Me.labelInternetIndicator.Size = New System.Drawing.Size(0, 13)
        Me.labelInternetIndicator.TabIndex = 11
        '
        'pictureBoxInternetIndicator
        '
        Me.pictureBoxInternetIndicator.Location = New System.Drawing.Point(7, 144)
        Me.pictureBoxInternetIndicator.Name = "pictureBoxInternetIndicator"
        Me.pictureBoxInternetIndicator.Size = New System.Drawing.Size(10, 10)
        Me.pictureBoxInternetIndicator.TabIndex = 10
        Me.pictureBoxInternetIndicator.TabStop = False
        '
        'mtbProxyPassword
        '
        Me.mtbProxyPassword.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.mtbProxyPassword.Location = New System.Drawing.Point(263, 99)
        Me.mtbProxyPassword.Name = "mtbProxyPassword"
        Me.mtbProxyPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.mtbProxyPassword.Size = New System.Drawing.Size(100, 21)
        Me.mtbProxyPassword.TabIndex = 9
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label23.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label23.Location = New System.Drawing.Point(209, 102)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(48, 13)
        Me.Label23.TabIndex = 8
        Me.Label23.Text = "Пароль:"
        '
        'tbProxyLogin
        '
        Me.tbProxyLogin.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.tbProxyLogin.Location = New System.Drawing.Point(88, 99)
        Me.tbProxyLogin.MaxLength = 64
        Me.tbProxyLogin.Name = "tbProxyLogin"
        Me.tbProxyLogin.Size = New System.Drawing.Size(100, 21)
        Me.tbProxyLogin.TabIndex = 7
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label22.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label22.Location = New System.Drawing.Point(44, 102)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(41, 13)
        Me.Label22.TabIndex = 6
        Me.Label22.Text = "Логин:"
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label21.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label21.Location = New System.Drawing.Point(312, 72)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(36, 13)
        Me.Label21.TabIndex = 5
        Me.Label21.Text = "Порт:"
        '
        'tbProxyPort
        '
        Me.tbProxyPort.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.tbProxyPort.Location = New System.Drawing.Point(354, 69)
        Me.tbProxyPort.MaxLength = 6
        Me.tbProxyPort.Name = "tbProxyPort"
        Me.tbProxyPort.Size = New System.Drawing.Size(52, 21)
        Me.tbProxyPort.TabIndex = 4
        '
        'tbProxyServer
        '
        Me.tbProxyServer.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.tbProxyServer.Location = New System.Drawing.Point(88, 69)
        Me.tbProxyServer.MaxLength = 512
        Me.tbProxyServer.Name = "tbProxyServer"
        Me.tbProxyServer.Size = New System.Drawing.Size(218, 21)
        Me.tbProxyServer.TabIndex = 3
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label20.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label20.Location = New System.Drawing.Point(45, 72)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(42, 13)
        Me.Label20.TabIndex = 2
        Me.Label20.Text = "Адрес:"
        '
        'rbManualProxy
        '
        Me.rbManualProxy.AutoSize = True
        Me.rbManualProxy.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbManualProxy.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.rbManualProxy.Location = New System.Drawing.Point(7, 45)
        Me.rbManualProxy.Name = "rbManualProxy"
        Me.rbManualProxy.Size = New System.Drawing.Size(206, 18)
        Me.rbManualProxy.TabIndex = 1
        Me.rbManualProxy.TabStop = True
        Me.rbManualProxy.Text = "Ручная настройка прокси-сервера"
        Me.rbManualProxy.UseVisualStyleBackColor = True
        '
        'rbNoProxy
        '
        Me.rbNoProxy.AutoSize = True
        Me.rbNoProxy.Checked = True
        Me.rbNoProxy.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbNoProxy.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.rbNoProxy.Location = New System.Drawing.Point(7, 21)
        Me.rbNoProxy.Name = "rbNoProxy"
        Me.rbNoProxy.Size = New System.Drawing.Size(86, 18)
        Me.rbNoProxy.TabIndex = 0
        Me.rbNoProxy.TabStop = True
        Me.rbNoProxy.Text = "Без прокси"
        Me.rbNoProxy.UseVisualStyleBackColor = True
        '
        'TabReport
        '
        Me.TabReport.Controls.Add(Me.flpOtherDataSettings)
        Me.TabReport.Controls.Add(Me.flpTypicalFormRI)
        Me.TabReport.Controls.Add(Me.flpTypicalFormRD)
        Me.TabReport.Controls.Add(Me.cbShowProcedureContinueHistory)
        Me.TabReport.Controls.Add(Me.cbGroupAward)
        Me.TabReport.Controls.Add(Me.cbGroupCreditorCurClaim)
        Me.TabReport.Controls.Add(Me.cbAdvancedQueue1)
        Me.TabReport.Controls.Add(Me.cbAdvancedQueue3)
        Me.TabReport.Controls.Add(Me.cbAdvancedQueue2)
        Me.TabReport.Controls.Add(Me.cbAdvancedQueue4)
        Me.TabReport.Controls.Add(Me.cbTakeSoldPrice)
        Me.TabReport.Controls.Add(Me.cbVAT)
        Me.TabReport.Controls.Add(Me.cbRegistryOff)
        Me.TabReport.Controls.Add(Me.lblManagerActivity)
        Me.TabReport.Controls.Add(Me.cbGroupAccountCategory)
        Me.TabReport.Location = New System.Drawing.Point(4, 24)
        Me.TabReport.Name = "TabReport"
        Me.TabReport.Size = New System.Drawing.Size(482, 461)
        Me.TabReport.TabIndex = 2
        Me.TabReport.Text = "Отчет АУ"
        '
        'flpOtherDataSettings
        '
        Me.flpOtherDataSettings.Controls.Add(Me.lnkShowManagerReportSettings)
        Me.flpOtherDataSettings.Controls.Add(Me.iconOtherDataSettings)
        Me.flpOtherDataSettings.Location = New System.Drawing.Point(36, 338)
        Me.flpOtherDataSettings.Name = "flpOtherDataSettings"
        Me.flpOtherDataSettings.Size = New System.Drawing.Size(421, 20)
        Me.flpOtherDataSettings.TabIndex = 52
        '
        'lnkShowManagerReportSettings
        '
        Me.lnkShowManagerReportSettings.AutoSize = True
        Me.lnkShowManagerReportSettings.Location = New System.Drawing.Point(3, 0)
        Me.lnkShowManagerReportSettings.Name = "lnkShowManagerReportSettings"
        Me.lnkShowManagerReportSettings.Size = New System.Drawing.Size(363, 13)
        Me.lnkShowManagerReportSettings.TabIndex = 46
        Me.lnkShowManagerReportSettings.TabStop = True
        Me.lnkShowManagerReportSettings.Text = "Настроить отображение иных сведений в Отчете о деятельности АУ"
        '
        'iconOtherDataSettings
        '
        Me.iconOtherDataSettings.Cursor = System.Windows.Forms.Cursors.Hand
        Me.iconOtherDataSettings.Location = New System.Drawing.Point(369, 0)
        Me.iconOtherDataSettings.Margin = New System.Windows.Forms.Padding(0)
        Me.iconOtherDataSettings.Name = "iconOtherDataSettings"
        Me.iconOtherDataSettings.Size = New System.Drawing.Size(16, 16)
        Me.iconOtherDataSettings.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.iconOtherDataSettings.TabIndex = 50
        Me.iconOtherDataSettings.TabStop = False
        Me.tipQuestion.SetToolTip(Me.iconOtherDataSettings, "Отображение настроек иных сведений предусмотрено только" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "в новой версии отчета АУ, которая открывается в" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "превью формируемого отчета")
        '
        'flpTypicalFormRI
        '
        Me.flpTypicalFormRI.Controls.Add(Me.cbTypicalFormRI)
        Me.flpTypicalFormRI.Controls.Add(Me.iconQuestionTypicalFormRI)
        Me.flpTypicalFormRI.Location = New System.Drawing.Point(24, 315)
        Me.flpTypicalFormRI.Margin = New System.Windows.Forms.Padding(0)
        Me.flpTypicalFormRI.Name = "flpTypicalFormRI"
        Me.flpTypicalFormRI.Size = New System.Drawing.Size(285, 20)
        Me.flpTypicalFormRI.TabIndex = 51
        '
        'cbTypicalFormRI
        '
        Me.cbTypicalFormRI.AutoSize = True
        Me.cbTypicalFormRI.Location = New System.Drawing.Point(0, 0)
        Me.cbTypicalFormRI.Margin = New System.Windows.Forms.Padding(0)
        Me.cbTypicalFormRI.Name = "cbTypicalFormRI"
        Me.cbTypicalFormRI.Size = New System.Drawing.Size(254, 17)
        Me.cbTypicalFormRI.TabIndex = 48
        Me.cbTypicalFormRI.Text = "Формировать типовую форму отчета для РИ"
        Me.cbTypicalFormRI.UseVisualStyleBackColor = True
        '
        'iconQuestionTypicalFormRI
        '
        Me.iconQuestionTypicalFormRI.Cursor = System.Windows.Forms.Cursors.Hand
        Me.iconQuestionTypicalFormRI.Location = New System.Drawing.Point(254, 0)
        Me.iconQuestionTypicalFormRI.Margin = New System.Windows.Forms.Padding(0)
        Me.iconQuestionTypicalFormRI.Name = "iconQuestionTypicalFormRI"
        Me.iconQuestionTypicalFormRI.Size = New System.Drawing.Size(16, 16)
        Me.iconQuestionTypicalFormRI.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.iconQuestionTypicalFormRI.TabIndex = 49
        Me.iconQuestionTypicalFormRI.TabStop = False
        Me.tipQuestion.SetToolTip(Me.iconQuestionTypicalFormRI, resources.GetString("iconQuestionTypicalFormRI.ToolTip"))
        '
        'flpTypicalFormRD
        '
        Me.flpTypicalFormRD.Controls.Add(Me.cbTypicalFormRD)
        Me.flpTypicalFormRD.Controls.Add(Me.iconQuestionTypicalFormRD)
        Me.flpTypicalFormRD.Location = New System.Drawing.Point(24, 292)
        Me.flpTypicalFormRD.Margin = New System.Windows.Forms.Padding(0)
        Me.flpTypicalFormRD.Name = "flpTypicalFormRD"
        Me.flpTypicalFormRD.Size = New System.Drawing.Size(285, 20)
        Me.flpTypicalFormRD.TabIndex = 50
        '
        'cbTypicalFormRD
        '
        Me.cbTypicalFormRD.AutoSize = True
        Me.cbTypicalFormRD.Location = New System.Drawing.Point(0, 0)
        Me.cbTypicalFormRD.Margin = New System.Windows.Forms.Padding(0)
        Me.cbTypicalFormRD.Name = "cbTypicalFormRD"
        Me.cbTypicalFormRD.Size = New System.Drawing.Size(255, 17)
        Me.cbTypicalFormRD.TabIndex = 46
        Me.cbTypicalFormRD.Text = "Формировать типовую форму отчета для РД"
        Me.cbTypicalFormRD.UseVisualStyleBackColor = True
        '
        'iconQuestionTypicalFormRD
        '
        Me.iconQuestionTypicalFormRD.Cursor = System.Windows.Forms.Cursors.Hand
        Me.iconQuestionTypicalFormRD.Location = New System.Drawing.Point(255, 0)
        Me.iconQuestionTypicalFormRD.Margin = New System.Windows.Forms.Padding(0)
        Me.iconQuestionTypicalFormRD.Name = "iconQuestionTypicalFormRD"
        Me.iconQuestionTypicalFormRD.Size = New System.Drawing.Size(16, 16)
        Me.iconQuestionTypicalFormRD.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.iconQuestionTypicalFormRD.TabIndex = 47
        Me.iconQuestionTypicalFormRD.TabStop = False
        Me.tipQuestion.SetToolTip(Me.iconQuestionTypicalFormRD, resources.GetString("iconQuestionTypicalFormRD.ToolTip"))
        '
        'cbShowProcedureContinueHistory
        '
        Me.cbShowProcedureContinueHistory.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbShowProcedureContinueHistory.Location = New System.Drawing.Point(24, 263)
        Me.cbShowProcedureContinueHistory.Name = "cbShowProcedureContinueHistory"
        Me.cbShowProcedureContinueHistory.Size = New System.Drawing.Size(440, 24)
        Me.cbShowProcedureContinueHistory.TabIndex = 44
        Me.cbShowProcedureContinueHistory.Text = "Показывать историю продлений по процедуре"
        '
        'cbGroupAward
        '
        Me.cbGroupAward.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbGroupAward.Location = New System.Drawing.Point(24, 48)
        Me.cbGroupAward.Name = "cbGroupAward"
        Me.cbGroupAward.Size = New System.Drawing.Size(440, 24)
        Me.cbGroupAward.TabIndex = 43
        Me.cbGroupAward.Text = "Группировать вознаграждения арбитражного управляющего"
        '
        'cbGroupCreditorCurClaim
        '
        Me.cbGroupCreditorCurClaim.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbGroupCreditorCurClaim.Location = New System.Drawing.Point(24, 71)
        Me.cbGroupCreditorCurClaim.Name = "cbGroupCreditorCurClaim"
        Me.cbGroupCreditorCurClaim.Size = New System.Drawing.Size(440, 24)
        Me.cbGroupCreditorCurClaim.TabIndex = 43
        Me.cbGroupCreditorCurClaim.Text = "Группировать текущие требования"
        '
        'cbAdvancedQueue1
        '
        Me.cbAdvancedQueue1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbAdvancedQueue1.Location = New System.Drawing.Point(24, 167)
        Me.cbAdvancedQueue1.Name = "cbAdvancedQueue1"
        Me.cbAdvancedQueue1.Size = New System.Drawing.Size(440, 24)
        Me.cbAdvancedQueue1.TabIndex = 41
        Me.cbAdvancedQueue1.Text = "Показывать расшифровку кредиторов первой очереди"
        '
        'cbAdvancedQueue3
        '
        Me.cbAdvancedQueue3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbAdvancedQueue3.Location = New System.Drawing.Point(24, 215)
        Me.cbAdvancedQueue3.Name = "cbAdvancedQueue3"
        Me.cbAdvancedQueue3.Size = New System.Drawing.Size(440, 24)
        Me.cbAdvancedQueue3.TabIndex = 40
        Me.cbAdvancedQueue3.Text = "Показывать расшифровку кредиторов третьей очереди"
        '
        'cbAdvancedQueue2
        '
        Me.cbAdvancedQueue2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbAdvancedQueue2.Location = New System.Drawing.Point(24, 191)
        Me.cbAdvancedQueue2.Name = "cbAdvancedQueue2"
        Me.cbAdvancedQueue2.Size = New System.Drawing.Size(440, 24)
        Me.cbAdvancedQueue2.TabIndex = 39
        Me.cbAdvancedQueue2.Text = "Показывать расшифровку кредиторов второй очереди"
        '
        'cbAdvancedQueue4
        '
        Me.cbAdvancedQueue4.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbAdvancedQueue4.Location = New System.Drawing.Point(24, 239)
        Me.cbAdvancedQueue4.Name = "cbAdvancedQueue4"
        Me.cbAdvancedQueue4.Size = New System.Drawing.Size(440, 24)
        Me.cbAdvancedQueue4.TabIndex = 40
        Me.cbAdvancedQueue4.Text = "Показывать расшифровку кредиторов четвертой очереди"
        '
        'cbTakeSoldPrice
        '
        Me.cbTakeSoldPrice.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbTakeSoldPrice.Location = New System.Drawing.Point(24, 143)
        Me.cbTakeSoldPrice.Name = "cbTakeSoldPrice"
        Me.cbTakeSoldPrice.Size = New System.Drawing.Size(440, 24)
        Me.cbTakeSoldPrice.TabIndex = 38
        Me.cbTakeSoldPrice.Text = "Учитывать цену продажи в рыночной стоимости объектов конкурсной массы"
        '
        'cbVAT
        '
        Me.cbVAT.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbVAT.Location = New System.Drawing.Point(24, 119)
        Me.cbVAT.Name = "cbVAT"
        Me.cbVAT.Size = New System.Drawing.Size(440, 24)
        Me.cbVAT.TabIndex = 34
        Me.cbVAT.Text = "Отображать сведения о НДС"
        '
        'cbRegistryOff
        '
        Me.cbRegistryOff.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbRegistryOff.Location = New System.Drawing.Point(24, 95)
        Me.cbRegistryOff.Name = "cbRegistryOff"
        Me.cbRegistryOff.Size = New System.Drawing.Size(440, 24)
        Me.cbRegistryOff.TabIndex = 33
        Me.cbRegistryOff.Text = "Отображать требования за реестром и перед ликвидационной квотой"
        '
        'lblManagerActivity
        '
        Me.lblManagerActivity.AutoSize = True
        Me.lblManagerActivity.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblManagerActivity.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblManagerActivity.Location = New System.Drawing.Point(8, 8)
        Me.lblManagerActivity.Name = "lblManagerActivity"
        Me.lblManagerActivity.Size = New System.Drawing.Size(159, 13)
        Me.lblManagerActivity.TabIndex = 30
        Me.lblManagerActivity.Text = "Отчет о деятельности АУ"
        '
        'cbGroupAccountCategory
        '
        Me.cbGroupAccountCategory.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbGroupAccountCategory.Location = New System.Drawing.Point(24, 24)
        Me.cbGroupAccountCategory.Name = "cbGroupAccountCategory"
        Me.cbGroupAccountCategory.Size = New System.Drawing.Size(440, 24)
        Me.cbGroupAccountCategory.TabIndex = 27
        Me.cbGroupAccountCategory.Text = "Группировать статьи расходов в отчетах"
        '
        'tabMargin
        '
        Me.tabMargin.Controls.Add(Me.gbSingleOrPackage)
        Me.tabMargin.Controls.Add(Me.cbShowCreditorPercent)
        Me.tabMargin.Controls.Add(Me.Label19)
        Me.tabMargin.Controls.Add(Me.Label18)
        Me.tabMargin.Controls.Add(Me.CheckBoxPrintSecretary)
        Me.tabMargin.Controls.Add(Me.GroupBox1)
        Me.tabMargin.Controls.Add(Me.Label13)
        Me.tabMargin.Controls.Add(Me.txtMarginParagraph)
        Me.tabMargin.Controls.Add(Me.txtGarnitura)
        Me.tabMargin.Controls.Add(Me.txtMarginRight)
        Me.tabMargin.Controls.Add(Me.txtMarginLeft)
        Me.tabMargin.Controls.Add(Me.txtMarginBottom)
        Me.tabMargin.Controls.Add(Me.txtMarginTop)
        Me.tabMargin.Controls.Add(Me.Label11)
        Me.tabMargin.Controls.Add(Me.Label1)
        Me.tabMargin.Controls.Add(Me.Label15)
        Me.tabMargin.Controls.Add(Me.btnChooseFont)
        Me.tabMargin.Controls.Add(Me.Label12)
        Me.tabMargin.Controls.Add(Me.Label9)
        Me.tabMargin.Controls.Add(Me.Label10)
        Me.tabMargin.Controls.Add(Me.Label7)
        Me.tabMargin.Controls.Add(Me.Label8)
        Me.tabMargin.Controls.Add(Me.Label5)
        Me.tabMargin.Controls.Add(Me.Label6)
        Me.tabMargin.Controls.Add(Me.Label4)
        Me.tabMargin.Controls.Add(Me.Label3)
        Me.tabMargin.Controls.Add(Me.Label2)
        Me.tabMargin.Location = New System.Drawing.Point(4, 24)
        Me.tabMargin.Name = "tabMargin"
        Me.tabMargin.Size = New System.Drawing.Size(482, 461)
        Me.tabMargin.TabIndex = 1
        Me.tabMargin.Text = " Генерация документов "
        '
        'gbSingleOrPackage
        '
        Me.gbSingleOrPackage.Controls.Add(Me.rbPackage)
        Me.gbSingleOrPackage.Controls.Add(Me.rbSingle)
        Me.gbSingleOrPackage.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.gbSingleOrPackage.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.gbSingleOrPackage.Location = New System.Drawing.Point(8, 330)
        Me.gbSingleOrPackage.Name = "gbSingleOrPackage"
        Me.gbSingleOrPackage.Size = New System.Drawing.Size(464, 44)
        Me.gbSingleOrPackage.TabIndex = 41
        Me.gbSingleOrPackage.TabStop = False
        Me.gbSingleOrPackage.Text = "Формирование документов для списка адресатов"
        '
        'rbPackage
        '
        Me.rbPackage.AutoSize = True
        Me.rbPackage.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.rbPackage.Location = New System.Drawing.Point(271, 18)
        Me.rbPackage.Name = "rbPackage"
        Me.rbPackage.Size = New System.Drawing.Size(120, 17)
        Me.rbPackage.TabIndex = 1
        Me.rbPackage.Text = "Пакет документов"
        '
        'rbSingle
        '
        Me.rbSingle.AutoSize = True
        Me.rbSingle.Checked = True
        Me.rbSingle.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.rbSingle.Location = New System.Drawing.Point(12, 18)
        Me.rbSingle.Name = "rbSingle"
        Me.rbSingle.Size = New System.Drawing.Size(144, 17)
        Me.rbSingle.TabIndex = 0
        Me.rbSingle.TabStop = True
        Me.rbSingle.Text = "Отдельные документы"
        '
        'cbShowCreditorPercent
        '
        Me.cbShowCreditorPercent.AutoSize = True
        Me.cbShowCreditorPercent.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbShowCreditorPercent.Location = New System.Drawing.Point(24, 300)
        Me.cbShowCreditorPercent.Name = "cbShowCreditorPercent"
        Me.cbShowCreditorPercent.Size = New System.Drawing.Size(248, 18)
        Me.cbShowCreditorPercent.TabIndex = 40
        Me.cbShowCreditorPercent.Text = "Отображать процент голосов кредиторов"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label19.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label19.Location = New System.Drawing.Point(8, 282)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(176, 13)
        Me.Label19.TabIndex = 39
        Me.Label19.Text = "Бюллетени для голосования"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label18.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label18.Location = New System.Drawing.Point(8, 234)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(195, 13)
        Me.Label18.TabIndex = 38
        Me.Label18.Text = "Протокол собрания кредиторов"
        '
        'CheckBoxPrintSecretary
        '
        Me.CheckBoxPrintSecretary.AutoSize = True
        Me.CheckBoxPrintSecretary.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBoxPrintSecretary.Location = New System.Drawing.Point(24, 252)
        Me.CheckBoxPrintSecretary.Name = "CheckBoxPrintSecretary"
        Me.CheckBoxPrintSecretary.Size = New System.Drawing.Size(285, 18)
        Me.CheckBoxPrintSecretary.TabIndex = 37
        Me.CheckBoxPrintSecretary.Text = "Добавлять графы с секретарем и председателем"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.rbtnStandart)
        Me.GroupBox1.Controls.Add(Me.rbtnAdvanced)
        Me.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(8, 180)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(464, 44)
        Me.GroupBox1.TabIndex = 22
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Вид графиков"
        '
        'rbtnStandart
        '
        Me.rbtnStandart.AutoSize = True
        Me.rbtnStandart.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.rbtnStandart.Location = New System.Drawing.Point(121, 18)
        Me.rbtnStandart.Name = "rbtnStandart"
        Me.rbtnStandart.Size = New System.Drawing.Size(95, 17)
        Me.rbtnStandart.TabIndex = 1
        Me.rbtnStandart.Text = "Стандартный"
        '
        'rbtnAdvanced
        '
        Me.rbtnAdvanced.AutoSize = True
        Me.rbtnAdvanced.Checked = True
        Me.rbtnAdvanced.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.rbtnAdvanced.Location = New System.Drawing.Point(12, 18)
        Me.rbtnAdvanced.Name = "rbtnAdvanced"
        Me.rbtnAdvanced.Size = New System.Drawing.Size(90, 17)
        Me.rbtnAdvanced.TabIndex = 0
        Me.rbtnAdvanced.TabStop = True
        Me.rbtnAdvanced.Text = "Улучшенный"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label13.Location = New System.Drawing.Point(276, 155)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(19, 13)
        Me.Label13.TabIndex = 20
        Me.Label13.Text = "пт"
        '
        'txtMarginParagraph
        '
        Me.txtMarginParagraph.Location = New System.Drawing.Point(208, 151)
        Me.txtMarginParagraph.Name = "txtMarginParagraph"
        Me.txtMarginParagraph.Size = New System.Drawing.Size(64, 21)
        Me.txtMarginParagraph.TabIndex = 19
        '
        'txtGarnitura
        '
        Me.txtGarnitura.Location = New System.Drawing.Point(104, 104)
        Me.txtGarnitura.Name = "txtGarnitura"
        Me.txtGarnitura.ReadOnly = True
        Me.txtGarnitura.Size = New System.Drawing.Size(264, 21)
        Me.txtGarnitura.TabIndex = 15
        '
        'txtMarginRight
        '
        Me.txtMarginRight.Location = New System.Drawing.Point(272, 54)
        Me.txtMarginRight.Name = "txtMarginRight"
        Me.txtMarginRight.Size = New System.Drawing.Size(64, 21)
        Me.txtMarginRight.TabIndex = 11
        '
        'txtMarginLeft
        '
        Me.txtMarginLeft.Location = New System.Drawing.Point(272, 30)
        Me.txtMarginLeft.Name = "txtMarginLeft"
        Me.txtMarginLeft.Size = New System.Drawing.Size(64, 21)
        Me.txtMarginLeft.TabIndex = 8
        '
        'txtMarginBottom
        '
        Me.txtMarginBottom.Location = New System.Drawing.Point(88, 54)
        Me.txtMarginBottom.Name = "txtMarginBottom"
        Me.txtMarginBottom.Size = New System.Drawing.Size(64, 21)
        Me.txtMarginBottom.TabIndex = 5
        '
        'txtMarginTop
        '
        Me.txtMarginTop.Location = New System.Drawing.Point(88, 30)
        Me.txtMarginTop.Name = "txtMarginTop"
        Me.txtMarginTop.Size = New System.Drawing.Size(64, 21)
        Me.txtMarginTop.TabIndex = 2
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label11.Location = New System.Drawing.Point(24, 155)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(155, 13)
        Me.Label11.TabIndex = 18
        Me.Label11.Text = "Интервал до и после абзаца:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label1.Location = New System.Drawing.Point(12, 134)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(46, 13)
        Me.Label1.TabIndex = 17
        Me.Label1.Text = "Абзац "
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label15.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label15.Location = New System.Drawing.Point(8, 84)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(106, 13)
        Me.Label15.TabIndex = 13
        Me.Label15.Text = "Основной шрифт "
        '
        'btnChooseFont
        '
        Me.btnChooseFont.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnChooseFont.Location = New System.Drawing.Point(376, 104)
        Me.btnChooseFont.Name = "btnChooseFont"
        Me.btnChooseFont.Size = New System.Drawing.Size(96, 24)
        Me.btnChooseFont.TabIndex = 16
        Me.btnChooseFont.Text = "Выбрать…"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label12.Location = New System.Drawing.Point(24, 108)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(65, 13)
        Me.Label12.TabIndex = 14
        Me.Label12.Text = "Гарнитура:"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label9.Location = New System.Drawing.Point(340, 58)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(18, 13)
        Me.Label9.TabIndex = 12
        Me.Label9.Text = "см"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label10.Location = New System.Drawing.Point(208, 58)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(48, 13)
        Me.Label10.TabIndex = 10
        Me.Label10.Text = "Правое:"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label7.Location = New System.Drawing.Point(340, 34)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(18, 13)
        Me.Label7.TabIndex = 9
        Me.Label7.Text = "см"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label8.Location = New System.Drawing.Point(208, 34)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(42, 13)
        Me.Label8.TabIndex = 7
        Me.Label8.Text = "Левое:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label5.Location = New System.Drawing.Point(156, 58)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(18, 13)
        Me.Label5.TabIndex = 6
        Me.Label5.Text = "см"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label6.Location = New System.Drawing.Point(24, 58)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(50, 13)
        Me.Label6.TabIndex = 4
        Me.Label6.Text = "Нижнее:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label4.Location = New System.Drawing.Point(156, 34)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(18, 13)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "см"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label3.Location = New System.Drawing.Point(24, 34)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(53, 13)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "Верхнее:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label2.Location = New System.Drawing.Point(8, 10)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(108, 13)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Поля документа "
        '
        'tabMain
        '
        Me.tabMain.Controls.Add(Me.gbReportRoubleUnits)
        Me.tabMain.Controls.Add(Me.cbSaveLog)
        Me.tabMain.Controls.Add(Me.cbIntegrationPEP)
        Me.tabMain.Controls.Add(Me.cbUseMorpher)
        Me.tabMain.Controls.Add(Me.gbFrom)
        Me.tabMain.Controls.Add(Me.GroupBox4)
        Me.tabMain.Controls.Add(Me.cbShowPanel)
        Me.tabMain.Controls.Add(Me.cbAskBeforeExit)
        Me.tabMain.Location = New System.Drawing.Point(4, 24)
        Me.tabMain.Name = "tabMain"
        Me.tabMain.Size = New System.Drawing.Size(482, 461)
        Me.tabMain.TabIndex = 0
        Me.tabMain.Text = " Общие "
        '
        'gbReportRoubleUnits
        '
        Me.gbReportRoubleUnits.Controls.Add(Me.cmbIsUnitThousandPhysical)
        Me.gbReportRoubleUnits.Controls.Add(Me.lblMoneyUnitPhysical)
        Me.gbReportRoubleUnits.Controls.Add(Me.cmbIsUnitThousand)
        Me.gbReportRoubleUnits.Controls.Add(Me.lblMoneyUnit)
        Me.gbReportRoubleUnits.Location = New System.Drawing.Point(8, 392)
        Me.gbReportRoubleUnits.Name = "gbReportRoubleUnits"
        Me.gbReportRoubleUnits.Size = New System.Drawing.Size(468, 47)
        Me.gbReportRoubleUnits.TabIndex = 8
        Me.gbReportRoubleUnits.TabStop = False
        Me.gbReportRoubleUnits.Text = "Единицы измерения в отчете АУ и отчете об использовании ДС"
        '
        'cmbIsUnitThousandPhysical
        '
        Me.cmbIsUnitThousandPhysical.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbIsUnitThousandPhysical.Location = New System.Drawing.Point(211, 16)
        Me.cmbIsUnitThousandPhysical.MaxLength = 255
        Me.cmbIsUnitThousandPhysical.Name = "cmbIsUnitThousandPhysical"
        Me.cmbIsUnitThousandPhysical.Size = New System.Drawing.Size(68, 21)
        Me.cmbIsUnitThousandPhysical.TabIndex = 44
        '
        'lblMoneyUnitPhysical
        '
        Me.lblMoneyUnitPhysical.AutoSize = True
        Me.lblMoneyUnitPhysical.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblMoneyUnitPhysical.Location = New System.Drawing.Point(156, 20)
        Me.lblMoneyUnitPhysical.Name = "lblMoneyUnitPhysical"
        Me.lblMoneyUnitPhysical.Size = New System.Drawing.Size(52, 13)
        Me.lblMoneyUnitPhysical.TabIndex = 43
        Me.lblMoneyUnitPhysical.Text = "Для ФЛ: "
        '
        'cmbIsUnitThousand
        '
        Me.cmbIsUnitThousand.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbIsUnitThousand.Location = New System.Drawing.Point(70, 16)
        Me.cmbIsUnitThousand.MaxLength = 255
        Me.cmbIsUnitThousand.Name = "cmbIsUnitThousand"
        Me.cmbIsUnitThousand.Size = New System.Drawing.Size(68, 21)
        Me.cmbIsUnitThousand.TabIndex = 30
        '
        'lblMoneyUnit
        '
        Me.lblMoneyUnit.AutoSize = True
        Me.lblMoneyUnit.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblMoneyUnit.Location = New System.Drawing.Point(10, 20)
        Me.lblMoneyUnit.Name = "lblMoneyUnit"
        Me.lblMoneyUnit.Size = New System.Drawing.Size(54, 13)
        Me.lblMoneyUnit.TabIndex = 29
        Me.lblMoneyUnit.Text = "Для ЮЛ: "
        '
        'cbSaveLog
        '
        Me.cbSaveLog.AutoSize = True
        Me.cbSaveLog.Location = New System.Drawing.Point(16, 368)
        Me.cbSaveLog.Name = "cbSaveLog"
        Me.cbSaveLog.Size = New System.Drawing.Size(237, 17)
        Me.cbSaveLog.TabIndex = 7
        Me.cbSaveLog.Text = "Сохранять данные об изменении записей"
        Me.cbSaveLog.UseVisualStyleBackColor = True
        '
        'cbIntegrationPEP
        '
        Me.cbIntegrationPEP.AutoSize = True
        Me.cbIntegrationPEP.Location = New System.Drawing.Point(16, 344)
        Me.cbIntegrationPEP.Name = "cbIntegrationPEP"
        Me.cbIntegrationPEP.Size = New System.Drawing.Size(341, 17)
        Me.cbIntegrationPEP.TabIndex = 6
        Me.cbIntegrationPEP.Text = "Использовать интеграцию с программой ""Печать конвертов!"""
        Me.cbIntegrationPEP.UseVisualStyleBackColor = True
        '
        'cbUseMorpher
        '
        Me.cbUseMorpher.Checked = True
        Me.cbUseMorpher.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbUseMorpher.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbUseMorpher.Location = New System.Drawing.Point(16, 132)
        Me.cbUseMorpher.Name = "cbUseMorpher"
        Me.cbUseMorpher.Size = New System.Drawing.Size(205, 24)
        Me.cbUseMorpher.TabIndex = 5
        Me.cbUseMorpher.Text = "Включить склонение словоформ"
        '
        'gbFrom
        '
        Me.gbFrom.Controls.Add(Me.rbManagerSRO)
        Me.gbFrom.Controls.Add(Me.rbManagerDeptor2Short)
        Me.gbFrom.Controls.Add(Me.rbManagerDeptor2)
        Me.gbFrom.Controls.Add(Me.rbDeptorManager)
        Me.gbFrom.Controls.Add(Me.rbManagerDeptor)
        Me.gbFrom.Controls.Add(Me.rbDeptor)
        Me.gbFrom.Controls.Add(Me.rbManager)
        Me.gbFrom.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.gbFrom.Location = New System.Drawing.Point(8, 160)
        Me.gbFrom.Name = "gbFrom"
        Me.gbFrom.Size = New System.Drawing.Size(468, 170)
        Me.gbFrom.TabIndex = 3
        Me.gbFrom.TabStop = False
        Me.gbFrom.Text = "Поле ""От кого"" при печати конвертов"
        '
        'rbManagerSRO
        '
        Me.rbManagerSRO.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbManagerSRO.Location = New System.Drawing.Point(12, 147)
        Me.rbManagerSRO.Name = "rbManagerSRO"
        Me.rbManagerSRO.Size = New System.Drawing.Size(374, 20)
        Me.rbManagerSRO.TabIndex = 6
        Me.rbManagerSRO.Text = "От арбитражного управляющего СРО СОКР_НАИМ_СРО ФИО АУ "
        '
        'rbManagerDeptor2Short
        '
        Me.rbManagerDeptor2Short.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbManagerDeptor2Short.Location = New System.Drawing.Point(12, 124)
        Me.rbManagerDeptor2Short.Name = "rbManagerDeptor2Short"
        Me.rbManagerDeptor2Short.Size = New System.Drawing.Size(344, 20)
        Me.rbManagerDeptor2Short.TabIndex = 5
        Me.rbManagerDeptor2Short.Text = "От сокр. должность АУ Предприятие-должник сокр. ФИО АУ"
        '
        'rbManagerDeptor2
        '
        Me.rbManagerDeptor2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbManagerDeptor2.Location = New System.Drawing.Point(12, 102)
        Me.rbManagerDeptor2.Name = "rbManagerDeptor2"
        Me.rbManagerDeptor2.Size = New System.Drawing.Size(344, 20)
        Me.rbManagerDeptor2.TabIndex = 4
        Me.rbManagerDeptor2.Text = "От должность АУ Предприятие-должник сокр. ФИО АУ"
        '
        'rbDeptorManager
        '
        Me.rbDeptorManager.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbDeptorManager.Location = New System.Drawing.Point(12, 80)
        Me.rbDeptorManager.Name = "rbDeptorManager"
        Me.rbDeptorManager.Size = New System.Drawing.Size(344, 20)
        Me.rbDeptorManager.TabIndex = 3
        Me.rbDeptorManager.Text = "От предприятия-должника (Арбитражный управляющий)"
        '
        'rbManagerDeptor
        '
        Me.rbManagerDeptor.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbManagerDeptor.Location = New System.Drawing.Point(12, 58)
        Me.rbManagerDeptor.Name = "rbManagerDeptor"
        Me.rbManagerDeptor.Size = New System.Drawing.Size(360, 20)
        Me.rbManagerDeptor.TabIndex = 2
        Me.rbManagerDeptor.Text = "От арбитражного управляющего (Предприятие-должник)"
        '
        'rbDeptor
        '
        Me.rbDeptor.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbDeptor.Location = New System.Drawing.Point(12, 36)
        Me.rbDeptor.Name = "rbDeptor"
        Me.rbDeptor.Size = New System.Drawing.Size(220, 20)
        Me.rbDeptor.TabIndex = 1
        Me.rbDeptor.Text = "От предприятия-должника"
        '
        'rbManager
        '
        Me.rbManager.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbManager.Location = New System.Drawing.Point(12, 16)
        Me.rbManager.Name = "rbManager"
        Me.rbManager.Size = New System.Drawing.Size(220, 20)
        Me.rbManager.TabIndex = 0
        Me.rbManager.Text = "От арбитражного управляющего"
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.chkPostAddrForm2)
        Me.GroupBox4.Controls.Add(Me.chkPostAddrForm1)
        Me.GroupBox4.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox4.Location = New System.Drawing.Point(8, 56)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(468, 72)
        Me.GroupBox4.TabIndex = 2
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Формат почтового адреса"
        '
        'chkPostAddrForm2
        '
        Me.chkPostAddrForm2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkPostAddrForm2.Location = New System.Drawing.Point(12, 33)
        Me.chkPostAddrForm2.Name = "chkPostAddrForm2"
        Me.chkPostAddrForm2.Size = New System.Drawing.Size(440, 35)
        Me.chkPostAddrForm2.TabIndex = 1
        Me.chkPostAddrForm2.Text = "улица, дом, квартира; населенный пункт, район, регион, индекс (в соответствии с Правилами оказания услуг почтовой связи от 26.09.2000)"
        '
        'chkPostAddrForm1
        '
        Me.chkPostAddrForm1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkPostAddrForm1.Location = New System.Drawing.Point(12, 16)
        Me.chkPostAddrForm1.Name = "chkPostAddrForm1"
        Me.chkPostAddrForm1.Size = New System.Drawing.Size(444, 21)
        Me.chkPostAddrForm1.TabIndex = 0
        Me.chkPostAddrForm1.Text = "индекс, регион, район, населенный пункт, улица, дом, квартира"
        '
        'cbShowPanel
        '
        Me.cbShowPanel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbShowPanel.Location = New System.Drawing.Point(16, 28)
        Me.cbShowPanel.Name = "cbShowPanel"
        Me.cbShowPanel.Size = New System.Drawing.Size(352, 24)
        Me.cbShowPanel.TabIndex = 1
        Me.cbShowPanel.Text = "Показывать полную панель разделов (слева)"
        '
        'cbAskBeforeExit
        '
        Me.cbAskBeforeExit.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbAskBeforeExit.Location = New System.Drawing.Point(16, 6)
        Me.cbAskBeforeExit.Name = "cbAskBeforeExit"
        Me.cbAskBeforeExit.Size = New System.Drawing.Size(348, 24)
        Me.cbAskBeforeExit.TabIndex = 0
        Me.cbAskBeforeExit.Text = "Предупреждать перед закрытием программы"
        '
        'tabProperties
        '
        Me.tabProperties.Controls.Add(Me.tabMain)
        Me.tabProperties.Controls.Add(Me.tabMargin)
        Me.tabProperties.Controls.Add(Me.TabReport)
        Me.tabProperties.Controls.Add(Me.TabAccountsUsing)
        Me.tabProperties.Controls.Add(Me.tabFileStorage)
        Me.tabProperties.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabProperties.ItemSize = New System.Drawing.Size(52, 20)
        Me.tabProperties.Location = New System.Drawing.Point(4, 4)
        Me.tabProperties.Name = "tabProperties"
        Me.tabProperties.SelectedIndex = 0
        Me.tabProperties.Size = New System.Drawing.Size(490, 489)
        Me.tabProperties.TabIndex = 0
        '
        'TabAccountsUsing
        '
        Me.TabAccountsUsing.BackColor = System.Drawing.SystemColors.Control
        Me.TabAccountsUsing.Controls.Add(Me.cbConsiderTransferAccountTransactionInTotalSum)
        Me.TabAccountsUsing.Controls.Add(Me.Label14)
        Me.TabAccountsUsing.Controls.Add(Me.grpAccountSort)
        Me.TabAccountsUsing.Location = New System.Drawing.Point(4, 24)
        Me.TabAccountsUsing.Name = "TabAccountsUsing"
        Me.TabAccountsUsing.Size = New System.Drawing.Size(482, 461)
        Me.TabAccountsUsing.TabIndex = 4
        Me.TabAccountsUsing.Text = "Отчет об исп. ДС"
        '
        'cbConsiderTransferAccountTransactionInTotalSum
        '
        Me.cbConsiderTransferAccountTransactionInTotalSum.AutoSize = True
        Me.cbConsiderTransferAccountTransactionInTotalSum.Location = New System.Drawing.Point(8, 24)
        Me.cbConsiderTransferAccountTransactionInTotalSum.Name = "cbConsiderTransferAccountTransactionInTotalSum"
        Me.cbConsiderTransferAccountTransactionInTotalSum.Size = New System.Drawing.Size(468, 17)
        Me.cbConsiderTransferAccountTransactionInTotalSum.TabIndex = 34
        Me.cbConsiderTransferAccountTransactionInTotalSum.Text = "Учитывать в итоговых суммах переносы денежных средств между счетами должника"
        Me.cbConsiderTransferAccountTransactionInTotalSum.UseVisualStyleBackColor = True
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label14.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label14.Location = New System.Drawing.Point(8, 8)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(269, 13)
        Me.Label14.TabIndex = 33
        Me.Label14.Text = "Отчет об использовании денежных средств"
        '
        'grpAccountSort
        '
        Me.grpAccountSort.Controls.Add(Me.rbOrderByCategory)
        Me.grpAccountSort.Controls.Add(Me.rbOrderByAccount)
        Me.grpAccountSort.Controls.Add(Me.rbOrderByDate)
        Me.grpAccountSort.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpAccountSort.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.grpAccountSort.Location = New System.Drawing.Point(8, 45)
        Me.grpAccountSort.Name = "grpAccountSort"
        Me.grpAccountSort.Size = New System.Drawing.Size(448, 92)
        Me.grpAccountSort.TabIndex = 32
        Me.grpAccountSort.TabStop = False
        Me.grpAccountSort.Text = "Сортировка движения денежных средств"
        '
        'rbOrderByCategory
        '
        Me.rbOrderByCategory.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbOrderByCategory.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.rbOrderByCategory.Location = New System.Drawing.Point(12, 64)
        Me.rbOrderByCategory.Name = "rbOrderByCategory"
        Me.rbOrderByCategory.Size = New System.Drawing.Size(244, 24)
        Me.rbOrderByCategory.TabIndex = 2
        Me.rbOrderByCategory.Text = "По источнику поступления и виду расходов"
        '
        'rbOrderByAccount
        '
        Me.rbOrderByAccount.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbOrderByAccount.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.rbOrderByAccount.Location = New System.Drawing.Point(12, 40)
        Me.rbOrderByAccount.Name = "rbOrderByAccount"
        Me.rbOrderByAccount.Size = New System.Drawing.Size(154, 24)
        Me.rbOrderByAccount.TabIndex = 1
        Me.rbOrderByAccount.Text = "По учётной группе"
        '
        'rbOrderByDate
        '
        Me.rbOrderByDate.Checked = True
        Me.rbOrderByDate.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbOrderByDate.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.rbOrderByDate.Location = New System.Drawing.Point(12, 16)
        Me.rbOrderByDate.Name = "rbOrderByDate"
        Me.rbOrderByDate.Size = New System.Drawing.Size(204, 24)
        Me.rbOrderByDate.TabIndex = 0
        Me.rbOrderByDate.TabStop = True
        Me.rbOrderByDate.Text = "По дате платежа"
        '
        'lnkExcludeLivingeWage
        '
        Me.lnkExcludeLivingeWage.AutoSize = True
        Me.lnkExcludeLivingeWage.Location = New System.Drawing.Point(16, 392)
        Me.lnkExcludeLivingeWage.Name = "lnkExcludeLivingeWage"
        Me.lnkExcludeLivingeWage.Size = New System.Drawing.Size(306, 13)
        Me.lnkExcludeLivingeWage.TabIndex = 8
        Me.lnkExcludeLivingeWage.TabStop = True
        Me.lnkExcludeLivingeWage.Text = "Настройки исключения прожиточного минимума из конкурсной массы"
        '
        'tipQuestion
        '
        Me.tipQuestion.AutomaticDelay = 0
        Me.tipQuestion.AutoPopDelay = 10000
        Me.tipQuestion.InitialDelay = 0
        Me.tipQuestion.ReshowDelay = 0
        '
        'OptionsForm
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(498, 533)
        Me.Controls.Add(Me.tabProperties)
        Me.Controls.Add(Me.Panel1)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormProperties"
        Me.Padding = New System.Windows.Forms.Padding(4)
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Параметры"
        Me.Panel1.ResumeLayout(False)
        Me.tabFileStorage.ResumeLayout(False)
        Me.tabFileStorage.PerformLayout()
        Me.GroupBoxInternet.ResumeLayout(False)
        Me.GroupBoxInternet.PerformLayout()
        CType(Me.pictureBoxInternetIndicator, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabReport.ResumeLayout(False)
        Me.TabReport.PerformLayout()
        Me.flpOtherDataSettings.ResumeLayout(False)
        Me.flpOtherDataSettings.PerformLayout()
        CType(Me.iconOtherDataSettings, System.ComponentModel.ISupportInitialize).EndInit()
        Me.flpTypicalFormRI.ResumeLayout(False)
        Me.flpTypicalFormRI.PerformLayout()
        CType(Me.iconQuestionTypicalFormRI, System.ComponentModel.ISupportInitialize).EndInit()
        Me.flpTypicalFormRD.ResumeLayout(False)
        Me.flpTypicalFormRD.PerformLayout()
        CType(Me.iconQuestionTypicalFormRD, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabMargin.ResumeLayout(False)
        Me.tabMargin.PerformLayout()
        Me.gbSingleOrPackage.ResumeLayout(False)
        Me.gbSingleOrPackage.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.tabMain.ResumeLayout(False)
        Me.tabMain.PerformLayout()
        Me.gbReportRoubleUnits.ResumeLayout(False)
        Me.gbReportRoubleUnits.PerformLayout()
        Me.gbFrom.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.tabProperties.ResumeLayout(False)
        Me.TabAccountsUsing.ResumeLayout(False)
        Me.TabAccountsUsing.PerformLayout()
        Me.grpAccountSort.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
