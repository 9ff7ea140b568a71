Imports System.ComponentModel

Namespace CreditorClaims
Partial Class CreditorClaimForm
    Inherits System.Windows.Forms.Form

    Private _components As System.ComponentModel.IContainer

    Friend WithEvents tabMain As System.Windows.Forms.TabControl
    Friend WithEvents tbpGeneral As System.Windows.Forms.TabPage
    Friend WithEvents panTop As System.Windows.Forms.Panel
    Friend WithEvents lblClaimNo As System.Windows.Forms.Label
    Friend WithEvents lblBuildingSum As System.Windows.Forms.Label
    Friend WithEvents txtBuildingSum As GALRIRIX.GARTARO.Common.CurrencyTextBox
    Friend WithEvents lblBuildingSumUnits As System.Windows.Forms.Label
    Friend WithEvents lblBuildingRest As System.Windows.Forms.Label
    Friend WithEvents txtBuildingRest As GALRIRIX.GARTARO.Common.CurrencyTextBox
    Friend WithEvents lblBuildingRestUnits As System.Windows.Forms.Label
    Friend WithEvents lblNote As System.Windows.Forms.Label
    Friend WithEvents lblDateIn As System.Windows.Forms.Label
    Friend WithEvents dtpDateIn As GALRIRIX.GARTARO.Common.DatePicker
    Friend WithEvents lblIncludeReason As System.Windows.Forms.Label
    Friend WithEvents txtClaim As System.Windows.Forms.TextBox
    Friend WithEvents lblClaim As System.Windows.Forms.Label
    Friend WithEvents tbpHistory As System.Windows.Forms.TabPage
    Friend WithEvents btnAdd As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnChange As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnDel As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolBarButton7 As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnRefresh As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnSort As System.Windows.Forms.ToolBarButton
    Friend WithEvents mnuSortPopup As System.Windows.Forms.ContextMenu
    Friend WithEvents ilsCommands As System.Windows.Forms.ImageList
    Friend WithEvents panMain As Panel
    Friend WithEvents btnOK As Button
    Friend WithEvents btnCancel As Button
    Friend WithEvents tipValidation As ToolTip

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CreditorClaimForm))
        Me.tabMain = New System.Windows.Forms.TabControl()
        Me.tbpGeneral = New System.Windows.Forms.TabPage()
        Me.EfrsbMsgLink = New System.Windows.Forms.LinkLabel()
        Me.linkBuilding = New GALRIRIX.GARTARO.UIBase.Lookup.ListLookup.UCListLookup()
        Me.lblBuilding = New System.Windows.Forms.Label()
        Me.panTop = New System.Windows.Forms.Panel()
        Me.lblClaimProcedure = New System.Windows.Forms.Label()
        Me.linkEditContact = New System.Windows.Forms.LinkLabel()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.pvCreditor = New GALRIRIX.GARTARO.Common.PointValidate()
        Me.linkCreditor = New GALRIRIX.GARTARO.UIBase.UCObjectPicker()
        Me.lblCreditor = New System.Windows.Forms.Label()
        Me.txtCreditor_no = New System.Windows.Forms.TextBox()
        Me.txtNumberLineNext = New System.Windows.Forms.TextBox()
        Me.lblNumberLineNext = New System.Windows.Forms.Label()
        Me.txtClaimNo = New System.Windows.Forms.TextBox()
        Me.lblClaimNo = New System.Windows.Forms.Label()
        Me.txtNumberLine = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.lblBuildingSum = New System.Windows.Forms.Label()
        Me.txtBuildingSum = New GALRIRIX.GARTARO.Common.CurrencyTextBox()
        Me.lblBuildingSumUnits = New System.Windows.Forms.Label()
        Me.lblBuildingRest = New System.Windows.Forms.Label()
        Me.txtBuildingRest = New GALRIRIX.GARTARO.Common.CurrencyTextBox()
        Me.lblBuildingRestUnits = New System.Windows.Forms.Label()
        Me.lblBuildingInfo = New System.Windows.Forms.Label()
        Me.txtBuildingInfo = New System.Windows.Forms.TextBox()
        Me.grpArch = New System.Windows.Forms.GroupBox()
        Me.chkCreateArch = New System.Windows.Forms.CheckBox()
        Me.txtNote = New System.Windows.Forms.TextBox()
        Me.lblNote = New System.Windows.Forms.Label()
        Me.grpExclude = New System.Windows.Forms.GroupBox()
        Me.lblExcludeDate = New System.Windows.Forms.Label()
        Me.cbExclude = New System.Windows.Forms.CheckBox()
        Me.txtExcludeDate = New System.Windows.Forms.MaskedTextBox()
        Me.lblExcludeReason = New System.Windows.Forms.Label()
        Me.txtExcludeReason = New System.Windows.Forms.TextBox()
        Me.DatePicker3 = New GALRIRIX.GARTARO.Common.DatePicker()
        Me.grpInclude = New System.Windows.Forms.GroupBox()
        Me.lblDateIncludeReason = New System.Windows.Forms.Label()
        Me.txtDateIncludeReason = New System.Windows.Forms.MaskedTextBox()
        Me.cbInclude = New System.Windows.Forms.CheckBox()
        Me.txtDateIn = New System.Windows.Forms.MaskedTextBox()
        Me.lblDateIn = New System.Windows.Forms.Label()
        Me.dtpDateIn = New GALRIRIX.GARTARO.Common.DatePicker()
        Me.lblIncludeReason = New System.Windows.Forms.Label()
        Me.cbReason = New System.Windows.Forms.ComboBox()
        Me.dateIncludeReason = New GALRIRIX.GARTARO.Common.DatePicker()
        Me.txtClaim = New System.Windows.Forms.TextBox()
        Me.lblClaim = New System.Windows.Forms.Label()
        Me.tbpCreditor = New System.Windows.Forms.TabPage()
        Me.UcCreditor1 = New CreditorControl()
        Me.tbpHistory = New System.Windows.Forms.TabPage()
        Me.ctlHistoryGrid = New ClickEditDataGrid()
        Me.ctlToolBar = New System.Windows.Forms.ToolBar()
        Me.btnAdd = New System.Windows.Forms.ToolBarButton()
        Me.btnChange = New System.Windows.Forms.ToolBarButton()
        Me.btnDel = New System.Windows.Forms.ToolBarButton()
        Me.ToolBarButton7 = New System.Windows.Forms.ToolBarButton()
        Me.btnRefresh = New System.Windows.Forms.ToolBarButton()
        Me.btnSort = New System.Windows.Forms.ToolBarButton()
        Me.mnuSortPopup = New System.Windows.Forms.ContextMenu()
        Me.ilsCommands = New System.Windows.Forms.ImageList(Me._components)
        Me.tbpCoOwners = New System.Windows.Forms.TabPage()
        Me.lblCoOwnersHeading = New System.Windows.Forms.Label()
        Me.lblMainCreditorName = New System.Windows.Forms.Label()
        Me.ctlCoOwnersToolbar = New System.Windows.Forms.ToolBar()
        Me.btnAddCoOwner = New System.Windows.Forms.ToolBarButton()
        Me.btnDelCoOwner = New System.Windows.Forms.ToolBarButton()
        Me.ToolBarButton5 = New System.Windows.Forms.ToolBarButton()
        Me.lstCoOwners = New System.Windows.Forms.ListBox()
        Me.tbpComment = New System.Windows.Forms.TabPage()
        Me.txtComment = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.panMain = New System.Windows.Forms.Panel()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.tipValidation = New System.Windows.Forms.ToolTip(Me._components)
        Me.tabMain.SuspendLayout()
        Me.tbpGeneral.SuspendLayout()
        Me.panTop.SuspendLayout()
        Me.grpArch.SuspendLayout()
        Me.grpExclude.SuspendLayout()
        Me.grpInclude.SuspendLayout()
        Me.tbpCreditor.SuspendLayout()
        Me.tbpHistory.SuspendLayout()
        CType(Me.ctlHistoryGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tbpCoOwners.SuspendLayout()
        Me.tbpComment.SuspendLayout()
        Me.panMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'tabMain
        '
        Me.tabMain.Controls.Add(Me.tbpGeneral)
        Me.tabMain.Controls.Add(Me.tbpCreditor)
        Me.tabMain.Controls.Add(Me.tbpHistory)
        Me.tabMain.Controls.Add(Me.tbpCoOwners)
        Me.tabMain.Controls.Add(Me.tbpComment)
        Me.tabMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabMain.ItemSize = New System.Drawing.Size(52, 20)
        Me.tabMain.Location = New System.Drawing.Point(4, 4)
        Me.tabMain.Name = "tabMain"
        Me.tabMain.SelectedIndex = 0
        Me.tabMain.ShowToolTips = True
        Me.tabMain.Size = New System.Drawing.Size(649, 526)
        Me.tabMain.TabIndex = 0
        '
        'tbpGeneral
        '
        Me.tbpGeneral.Controls.Add(Me.EfrsbMsgLink)
        Me.tbpGeneral.Controls.Add(Me.linkBuilding)
        Me.tbpGeneral.Controls.Add(Me.lblBuilding)
        Me.tbpGeneral.Controls.Add(Me.panTop)
        Me.tbpGeneral.Controls.Add(Me.grpArch)
        Me.tbpGeneral.Controls.Add(Me.grpExclude)
        Me.tbpGeneral.Controls.Add(Me.grpInclude)
        Me.tbpGeneral.Controls.Add(Me.txtClaim)
        Me.tbpGeneral.Controls.Add(Me.lblClaim)
        Me.tbpGeneral.Location = New System.Drawing.Point(4, 24)
        Me.tbpGeneral.Name = "tbpGeneral"
        Me.tbpGeneral.Size = New System.Drawing.Size(641, 498)
        Me.tbpGeneral.TabIndex = 0
        Me.tbpGeneral.Text = " Общее "
        '
        'EfrsbMsgLink
        '
        Me.EfrsbMsgLink.AutoSize = True
        Me.EfrsbMsgLink.Location = New System.Drawing.Point(6, 425)
        Me.EfrsbMsgLink.Name = "EfrsbMsgLink"
        Me.EfrsbMsgLink.Size = New System.Drawing.Size(238, 13)
        Me.EfrsbMsgLink.TabIndex = 301
        Me.EfrsbMsgLink.TabStop = True
        Me.EfrsbMsgLink.Text = "Подать уведомление о требовании на ЕФРСБ"
        '
        'linkBuilding
        '
        Me.linkBuilding.BackColor = System.Drawing.Color.Transparent
        Me.linkBuilding.Location = New System.Drawing.Point(152, 8)
        Me.linkBuilding.Margin = New System.Windows.Forms.Padding(2)
        Me.linkBuilding.Name = "linkBuilding"
        Me.linkBuilding.Size = New System.Drawing.Size(475, 21)
        Me.linkBuilding.TabIndex = 1
        '
        'lblBuilding
        '
        Me.lblBuilding.AutoSize = True
        Me.lblBuilding.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblBuilding.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblBuilding.Location = New System.Drawing.Point(8, 8)
        Me.lblBuilding.Name = "lblBuilding"
        Me.lblBuilding.Size = New System.Drawing.Size(98, 26)
        Me.lblBuilding.TabIndex = 0
        Me.lblBuilding.Text = "Объект" & vbCrLf & "строительства:"
        '
        'panTop
        '
        Me.panTop.Controls.Add(Me.lblClaimProcedure)
        Me.panTop.Controls.Add(Me.linkEditContact)
        Me.panTop.Controls.Add(Me.Label8)
        Me.panTop.Controls.Add(Me.pvCreditor)
        Me.panTop.Controls.Add(Me.linkCreditor)
        Me.panTop.Controls.Add(Me.lblCreditor)
        Me.panTop.Controls.Add(Me.txtCreditor_no)
        Me.panTop.Controls.Add(Me.txtNumberLineNext)
        Me.panTop.Controls.Add(Me.lblNumberLineNext)
        Me.panTop.Controls.Add(Me.txtClaimNo)
        Me.panTop.Controls.Add(Me.lblClaimNo)
        Me.panTop.Controls.Add(Me.txtNumberLine)
        Me.panTop.Controls.Add(Me.Label9)
        Me.panTop.Controls.Add(Me.lblBuildingSum)
        Me.panTop.Controls.Add(Me.txtBuildingSum)
        Me.panTop.Controls.Add(Me.lblBuildingSumUnits)
        Me.panTop.Controls.Add(Me.lblBuildingRest)
        Me.panTop.Controls.Add(Me.txtBuildingRest)
        Me.panTop.Controls.Add(Me.lblBuildingRestUnits)
        Me.panTop.Controls.Add(Me.lblBuildingInfo)
        Me.panTop.Controls.Add(Me.txtBuildingInfo)
        Me.panTop.Location = New System.Drawing.Point(0, 30)
        Me.panTop.Name = "panTop"
        Me.panTop.Size = New System.Drawing.Size(633, 126)
        Me.panTop.TabIndex = 2
        '
        'lblClaimProcedure
        '
        Me.lblClaimProcedure.AutoSize = True
        Me.lblClaimProcedure.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblClaimProcedure.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.lblClaimProcedure.Location = New System.Drawing.Point(270, 83)
        Me.lblClaimProcedure.Name = "lblClaimProcedure"
        Me.lblClaimProcedure.Size = New System.Drawing.Size(0, 13)
        Me.lblClaimProcedure.TabIndex = 29
        Me.lblClaimProcedure.Visible = False
        '
        'linkEditContact
        '
        Me.linkEditContact.AutoSize = True
        Me.linkEditContact.Location = New System.Drawing.Point(470, 35)
        Me.linkEditContact.Name = "linkEditContact"
        Me.linkEditContact.Size = New System.Drawing.Size(98, 13)
        Me.linkEditContact.TabIndex = 3
        Me.linkEditContact.TabStop = True
        Me.linkEditContact.Text = "Редактировать..."
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label8.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label8.Location = New System.Drawing.Point(543, 11)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(24, 13)
        Me.Label8.TabIndex = 3
        Me.Label8.Text = "№:"
        '
        'pvCreditor
        '
        Me.pvCreditor.Location = New System.Drawing.Point(129, 11)
        Me.pvCreditor.Name = "pvCreditor"
        Me.pvCreditor.Size = New System.Drawing.Size(11, 14)
        Me.pvCreditor.TabIndex = 1
        Me.pvCreditor.TabStop = False
        '
        'linkCreditor
        '
        Me.linkCreditor.BackColor = System.Drawing.Color.Transparent
        Me.linkCreditor.Location = New System.Drawing.Point(152, 8)
        Me.linkCreditor.Margin = New System.Windows.Forms.Padding(2)
        Me.linkCreditor.Name = "linkCreditor"
        Me.linkCreditor.Size = New System.Drawing.Size(375, 21)
        Me.linkCreditor.TabIndex = 2
        '
        'lblCreditor
        '
        Me.lblCreditor.AutoSize = True
        Me.lblCreditor.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblCreditor.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblCreditor.Location = New System.Drawing.Point(8, 11)
        Me.lblCreditor.Name = "lblCreditor"
        Me.lblCreditor.Size = New System.Drawing.Size(67, 13)
        Me.lblCreditor.TabIndex = 0
        Me.lblCreditor.Text = "Кредитор:"
        '
        'txtCreditor_no
        '
        Me.txtCreditor_no.Location = New System.Drawing.Point(569, 8)
        Me.txtCreditor_no.MaxLength = 8
        Me.txtCreditor_no.Name = "txtCreditor_no"
        Me.txtCreditor_no.ReadOnly = True
        Me.txtCreditor_no.Size = New System.Drawing.Size(58, 21)
        Me.txtCreditor_no.TabIndex = 4
        '
        'txtNumberLineNext
        '
        Me.txtNumberLineNext.Location = New System.Drawing.Point(527, 56)
        Me.txtNumberLineNext.MaxLength = 8
        Me.txtNumberLineNext.Name = "txtNumberLineNext"
        Me.txtNumberLineNext.Size = New System.Drawing.Size(100, 21)
        Me.txtNumberLineNext.TabIndex = 10
        '
        'lblNumberLineNext
        '
        Me.lblNumberLineNext.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblNumberLineNext.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblNumberLineNext.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblNumberLineNext.Location = New System.Drawing.Point(317, 59)
        Me.lblNumberLineNext.Name = "lblNumberLineNext"
        Me.lblNumberLineNext.Size = New System.Drawing.Size(208, 13)
        Me.lblNumberLineNext.TabIndex = 9
        Me.lblNumberLineNext.Text = "№ п/п (номер измененной записи):"
        '
        'txtClaimNo
        '
        Me.txtClaimNo.Location = New System.Drawing.Point(152, 32)
        Me.txtClaimNo.MaxLength = 8
        Me.txtClaimNo.Name = "txtClaimNo"
        Me.txtClaimNo.Size = New System.Drawing.Size(92, 21)
        Me.txtClaimNo.TabIndex = 6
        '
        'lblClaimNo
        '
        Me.lblClaimNo.AutoSize = True
        Me.lblClaimNo.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblClaimNo.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblClaimNo.Location = New System.Drawing.Point(8, 35)
        Me.lblClaimNo.Name = "lblClaimNo"
        Me.lblClaimNo.Size = New System.Drawing.Size(117, 13)
        Me.lblClaimNo.TabIndex = 5
        Me.lblClaimNo.Text = "Номер по разделу:"
        '
        'txtNumberLine
        '
        Me.txtNumberLine.Location = New System.Drawing.Point(152, 56)
        Me.txtNumberLine.MaxLength = 8
        Me.txtNumberLine.Name = "txtNumberLine"
        Me.txtNumberLine.Size = New System.Drawing.Size(92, 21)
        Me.txtNumberLine.TabIndex = 8
        '
        'Label9
        '
        Me.Label9.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label9.AutoSize = True
        Me.Label9.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label9.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label9.Location = New System.Drawing.Point(8, 59)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(137, 13)
        Me.Label9.TabIndex = 7
        Me.Label9.Text = "№ п/п (номер записи):"
        '
        'lblBuildingSum
        '
        Me.lblBuildingSum.AutoSize = True
        Me.lblBuildingSum.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblBuildingSum.Location = New System.Drawing.Point(8, 83)
        Me.lblBuildingSum.Name = "lblBuildingSum"
        Me.lblBuildingSum.Size = New System.Drawing.Size(130, 13)
        Me.lblBuildingSum.TabIndex = 11
        Me.lblBuildingSum.Text = "Уплачено застройщику:"
        '
        'txtBuildingSum
        '
        Me.txtBuildingSum.Location = New System.Drawing.Point(152, 80)
        Me.txtBuildingSum.MaxLength = 25
        Me.txtBuildingSum.Name = "txtBuildingSum"
        Me.txtBuildingSum.Size = New System.Drawing.Size(92, 21)
        Me.txtBuildingSum.TabIndex = 12
        Me.txtBuildingSum.Text = "0,00"
        Me.txtBuildingSum.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblBuildingSumUnits
        '
        Me.lblBuildingSumUnits.AutoSize = True
        Me.lblBuildingSumUnits.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblBuildingSumUnits.Location = New System.Drawing.Point(248, 83)
        Me.lblBuildingSumUnits.Name = "lblBuildingSumUnits"
        Me.lblBuildingSumUnits.Size = New System.Drawing.Size(29, 13)
        Me.lblBuildingSumUnits.TabIndex = 11
        Me.lblBuildingSumUnits.Text = "руб."
        '
        'lblBuildingRest
        '
        Me.lblBuildingRest.AutoSize = True
        Me.lblBuildingRest.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblBuildingRest.Location = New System.Drawing.Point(303, 83)
        Me.lblBuildingRest.Name = "lblBuildingRest"
        Me.lblBuildingRest.Size = New System.Drawing.Size(201, 13)
        Me.lblBuildingRest.TabIndex = 13
        Me.lblBuildingRest.Text = "Размер неисполненных обязательств:"
        '
        'txtBuildingRest
        '
        Me.txtBuildingRest.Location = New System.Drawing.Point(506, 80)
        Me.txtBuildingRest.MaxLength = 25
        Me.txtBuildingRest.Name = "txtBuildingRest"
        Me.txtBuildingRest.Size = New System.Drawing.Size(96, 21)
        Me.txtBuildingRest.TabIndex = 14
        Me.txtBuildingRest.Text = "0,00"
        Me.txtBuildingRest.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblBuildingRestUnits
        '
        Me.lblBuildingRestUnits.AutoSize = True
        Me.lblBuildingRestUnits.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblBuildingRestUnits.Location = New System.Drawing.Point(606, 83)
        Me.lblBuildingRestUnits.Name = "lblBuildingRestUnits"
        Me.lblBuildingRestUnits.Size = New System.Drawing.Size(29, 13)
        Me.lblBuildingRestUnits.TabIndex = 15
        Me.lblBuildingRestUnits.Text = "руб."
        '
        'lblBuildingInfo
        '
        Me.lblBuildingInfo.AutoSize = True
        Me.lblBuildingInfo.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblBuildingInfo.Location = New System.Drawing.Point(8, 107)
        Me.lblBuildingInfo.Name = "lblBuildingInfo"
        Me.lblBuildingInfo.Size = New System.Drawing.Size(130, 13)
        Me.lblBuildingInfo.TabIndex = 15
        Me.lblBuildingInfo.Text = "Сведения о помещении:"
        '
        'txtBuildingInfo
        '
        Me.txtBuildingInfo.Location = New System.Drawing.Point(152, 104)
        Me.txtBuildingInfo.Name = "txtBuildingInfo"
        Me.txtBuildingInfo.Size = New System.Drawing.Size(476, 21)
        Me.txtBuildingInfo.TabIndex = 17
        '
        'grpArch
        '
        Me.grpArch.Controls.Add(Me.chkCreateArch)
        Me.grpArch.Controls.Add(Me.txtNote)
        Me.grpArch.Controls.Add(Me.lblNote)
        Me.grpArch.Location = New System.Drawing.Point(4, 271)
        Me.grpArch.Name = "grpArch"
        Me.grpArch.Size = New System.Drawing.Size(628, 74)
        Me.grpArch.TabIndex = 6
        Me.grpArch.TabStop = False
        Me.grpArch.Text = "Внесение изменений"
        '
        'chkCreateArch
        '
        Me.chkCreateArch.AutoSize = True
        Me.chkCreateArch.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkCreateArch.Location = New System.Drawing.Point(8, 22)
        Me.chkCreateArch.Name = "chkCreateArch"
        Me.chkCreateArch.Size = New System.Drawing.Size(195, 18)
        Me.chkCreateArch.TabIndex = 0
        Me.chkCreateArch.Text = "Сохранять запись об изменении"
        Me.chkCreateArch.UseVisualStyleBackColor = True
        '
        'txtNote
        '
        Me.txtNote.Location = New System.Drawing.Point(148, 44)
        Me.txtNote.MaxLength = 255
        Me.txtNote.Name = "txtNote"
        Me.txtNote.Size = New System.Drawing.Size(476, 21)
        Me.txtNote.TabIndex = 2
        '
        'lblNote
        '
        Me.lblNote.AutoSize = True
        Me.lblNote.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblNote.Location = New System.Drawing.Point(8, 47)
        Me.lblNote.Name = "lblNote"
        Me.lblNote.Size = New System.Drawing.Size(103, 13)
        Me.lblNote.TabIndex = 1
        Me.lblNote.Text = "Основание и дата:"
        '
        'grpExclude
        '
        Me.grpExclude.Controls.Add(Me.lblExcludeDate)
        Me.grpExclude.Controls.Add(Me.cbExclude)
        Me.grpExclude.Controls.Add(Me.txtExcludeDate)
        Me.grpExclude.Controls.Add(Me.lblExcludeReason)
        Me.grpExclude.Controls.Add(Me.txtExcludeReason)
        Me.grpExclude.Controls.Add(Me.DatePicker3)
        Me.grpExclude.Location = New System.Drawing.Point(4, 348)
        Me.grpExclude.Name = "grpExclude"
        Me.grpExclude.Size = New System.Drawing.Size(628, 74)
        Me.grpExclude.TabIndex = 7
        Me.grpExclude.TabStop = False
        Me.grpExclude.Text = "Исключение из реестра:"
        '
        'lblExcludeDate
        '
        Me.lblExcludeDate.AutoSize = True
        Me.lblExcludeDate.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblExcludeDate.Location = New System.Drawing.Point(462, 22)
        Me.lblExcludeDate.Name = "lblExcludeDate"
        Me.lblExcludeDate.Size = New System.Drawing.Size(37, 13)
        Me.lblExcludeDate.TabIndex = 1
        Me.lblExcludeDate.Text = "Дата:"
        '
        'cbExclude
        '
        Me.cbExclude.AutoSize = True
        Me.cbExclude.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbExclude.Location = New System.Drawing.Point(8, 22)
        Me.cbExclude.Name = "cbExclude"
        Me.cbExclude.Size = New System.Drawing.Size(89, 18)
        Me.cbExclude.TabIndex = 0
        Me.cbExclude.Text = "Исключено"
        '
        'txtExcludeDate
        '
        Me.txtExcludeDate.Location = New System.Drawing.Point(502, 19)
        Me.txtExcludeDate.Mask = "00/00/0000"
        Me.txtExcludeDate.Name = "txtExcludeDate"
        Me.txtExcludeDate.Size = New System.Drawing.Size(100, 21)
        Me.txtExcludeDate.TabIndex = 2
        Me.txtExcludeDate.ValidatingType = GetType(Date)
        '
        'lblExcludeReason
        '
        Me.lblExcludeReason.AutoSize = True
        Me.lblExcludeReason.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblExcludeReason.Location = New System.Drawing.Point(8, 47)
        Me.lblExcludeReason.Name = "lblExcludeReason"
        Me.lblExcludeReason.Size = New System.Drawing.Size(66, 13)
        Me.lblExcludeReason.TabIndex = 4
        Me.lblExcludeReason.Text = "Основание:"
        '
        'txtExcludeReason
        '
        Me.txtExcludeReason.Location = New System.Drawing.Point(148, 44)
        Me.txtExcludeReason.MaxLength = 255
        Me.txtExcludeReason.Name = "txtExcludeReason"
        Me.txtExcludeReason.Size = New System.Drawing.Size(476, 21)
        Me.txtExcludeReason.TabIndex = 5
        '
        'DatePicker3
        '
        Me.DatePicker3.DateFormat = GALRIRIX.GARTARO.Common.Util.DateFormat.ShortDate
        Me.DatePicker3.Location = New System.Drawing.Point(607, 20)
        Me.DatePicker3.Name = "DatePicker3"
        Me.DatePicker3.Size = New System.Drawing.Size(16, 16)
        Me.DatePicker3.TabIndex = 3
        '
        'grpInclude
        '
        Me.grpInclude.Controls.Add(Me.lblDateIncludeReason)
        Me.grpInclude.Controls.Add(Me.txtDateIncludeReason)
        Me.grpInclude.Controls.Add(Me.cbInclude)
        Me.grpInclude.Controls.Add(Me.txtDateIn)
        Me.grpInclude.Controls.Add(Me.lblDateIn)
        Me.grpInclude.Controls.Add(Me.dtpDateIn)
        Me.grpInclude.Controls.Add(Me.lblIncludeReason)
        Me.grpInclude.Controls.Add(Me.cbReason)
        Me.grpInclude.Controls.Add(Me.dateIncludeReason)
        Me.grpInclude.Location = New System.Drawing.Point(4, 184)
        Me.grpInclude.Name = "grpInclude"
        Me.grpInclude.Size = New System.Drawing.Size(628, 88)
        Me.grpInclude.TabIndex = 5
        Me.grpInclude.TabStop = False
        Me.grpInclude.Text = "Включение в реестр"
        '
        'lblDateIncludeReason
        '
        Me.lblDateIncludeReason.AutoSize = True
        Me.lblDateIncludeReason.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblDateIncludeReason.Location = New System.Drawing.Point(483, 65)
        Me.lblDateIncludeReason.Name = "lblDateIncludeReason"
        Me.lblDateIncludeReason.Size = New System.Drawing.Size(19, 13)
        Me.lblDateIncludeReason.TabIndex = 8
        Me.lblDateIncludeReason.Text = "от"
        '
        'txtDateIncludeReason
        '
        Me.txtDateIncludeReason.Location = New System.Drawing.Point(502, 62)
        Me.txtDateIncludeReason.Mask = "00/00/0000"
        Me.txtDateIncludeReason.Name = "txtDateIncludeReason"
        Me.txtDateIncludeReason.Size = New System.Drawing.Size(100, 21)
        Me.txtDateIncludeReason.TabIndex = 7
        Me.txtDateIncludeReason.ValidatingType = GetType(Date)
        '
        'cbInclude
        '
        Me.cbInclude.AutoSize = True
        Me.cbInclude.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbInclude.Location = New System.Drawing.Point(8, 22)
        Me.cbInclude.Name = "cbInclude"
        Me.cbInclude.Size = New System.Drawing.Size(83, 18)
        Me.cbInclude.TabIndex = 0
        Me.cbInclude.Text = "Включено"
        '
        'txtDateIn
        '
        Me.txtDateIn.Location = New System.Drawing.Point(502, 19)
        Me.txtDateIn.Mask = "00/00/0000"
        Me.txtDateIn.Name = "txtDateIn"
        Me.txtDateIn.Size = New System.Drawing.Size(100, 21)
        Me.txtDateIn.TabIndex = 2
        Me.txtDateIn.ValidatingType = GetType(Date)
        '
        'lblDateIn
        '
        Me.lblDateIn.AutoSize = True
        Me.lblDateIn.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblDateIn.Location = New System.Drawing.Point(405, 22)
        Me.lblDateIn.Name = "lblDateIn"
        Me.lblDateIn.Size = New System.Drawing.Size(97, 13)
        Me.lblDateIn.TabIndex = 1
        Me.lblDateIn.Text = "Дата включения:"
        '
        'dtpDateIn
        '
        Me.dtpDateIn.DateFormat = GALRIRIX.GARTARO.Common.Util.DateFormat.ShortDate
        Me.dtpDateIn.Location = New System.Drawing.Point(607, 20)
        Me.dtpDateIn.Name = "dtpDateIn"
        Me.dtpDateIn.Size = New System.Drawing.Size(16, 16)
        Me.dtpDateIn.TabIndex = 3
        '
        'lblIncludeReason
        '
        Me.lblIncludeReason.AutoSize = True
        Me.lblIncludeReason.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblIncludeReason.Location = New System.Drawing.Point(8, 46)
        Me.lblIncludeReason.Name = "lblIncludeReason"
        Me.lblIncludeReason.Size = New System.Drawing.Size(69, 13)
        Me.lblIncludeReason.TabIndex = 4
        Me.lblIncludeReason.Text = "Основание: "
        '
        'cbReason
        '
        Me.cbReason.Location = New System.Drawing.Point(8, 62)
        Me.cbReason.Name = "cbReason"
        Me.cbReason.Size = New System.Drawing.Size(467, 21)
        Me.cbReason.TabIndex = 5
        '
        'dateIncludeReason
        '
        Me.dateIncludeReason.DateFormat = GALRIRIX.GARTARO.Common.Util.DateFormat.ShortDate
        Me.dateIncludeReason.Location = New System.Drawing.Point(607, 63)
        Me.dateIncludeReason.Name = "dateIncludeReason"
        Me.dateIncludeReason.Size = New System.Drawing.Size(16, 16)
        Me.dateIncludeReason.TabIndex = 6
        '
        'txtClaim
        '
        Me.txtClaim.Location = New System.Drawing.Point(152, 158)
        Me.txtClaim.Name = "txtClaim"
        Me.txtClaim.Size = New System.Drawing.Size(476, 21)
        Me.txtClaim.TabIndex = 4
        '
        'lblClaim
        '
        Me.lblClaim.AutoSize = True
        Me.lblClaim.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblClaim.Location = New System.Drawing.Point(8, 161)
        Me.lblClaim.Name = "lblClaim"
        Me.lblClaim.Size = New System.Drawing.Size(146, 13)
        Me.lblClaim.TabIndex = 3
        Me.lblClaim.Text = "Основание возникновения:"
        '
        'tbpCreditor
        '
        Me.tbpCreditor.BackColor = System.Drawing.SystemColors.Control
        Me.tbpCreditor.Controls.Add(Me.UcCreditor1)
        Me.tbpCreditor.Location = New System.Drawing.Point(4, 24)
        Me.tbpCreditor.Name = "tbpCreditor"
        Me.tbpCreditor.Size = New System.Drawing.Size(641, 441)
        Me.tbpCreditor.TabIndex = 3
        Me.tbpCreditor.Text = "Свойства кредитора"
        '
        'UcCreditor1
        '
        Me.UcCreditor1.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.UcCreditor1.Content = Nothing
        Me.UcCreditor1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UcCreditor1.Location = New System.Drawing.Point(0, 0)
        Me.UcCreditor1.Margin = New System.Windows.Forms.Padding(0, 3, 0, 3)
        Me.UcCreditor1.Name = "UcCreditor1"
        Me.UcCreditor1.PathToIndex = Nothing
        Me.UcCreditor1.Size = New System.Drawing.Size(641, 441)
        Me.UcCreditor1.TabIndex = 0
        '
        'tbpHistory
        '
        Me.tbpHistory.Controls.Add(Me.ctlHistoryGrid)
        Me.tbpHistory.Controls.Add(Me.ctlToolBar)
        Me.tbpHistory.Location = New System.Drawing.Point(4, 24)
        Me.tbpHistory.Name = "tbpHistory"
        Me.tbpHistory.Size = New System.Drawing.Size(641, 441)
        Me.tbpHistory.TabIndex = 1
        Me.tbpHistory.Text = " Погашение "
        Me.tbpHistory.Visible = False
        '
        'ctlHistoryGrid
        '
        Me.ctlHistoryGrid.BackgroundColor = System.Drawing.SystemColors.Window
        Me.ctlHistoryGrid.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ctlHistoryGrid.CaptionBackColor = System.Drawing.SystemColors.Control
        Me.ctlHistoryGrid.CaptionVisible = False
        Me.ctlHistoryGrid.DataMember = ""
        Me.ctlHistoryGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlHistoryGrid.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.ctlHistoryGrid.Location = New System.Drawing.Point(0, 30)
        Me.ctlHistoryGrid.Name = "ctlHistoryGrid"
        Me.ctlHistoryGrid.ParentRowsVisible = False
        Me.ctlHistoryGrid.ReadOnly = True
        Me.ctlHistoryGrid.RowHeaderWidth = 10
        Me.ctlHistoryGrid.SelectionBackColor = System.Drawing.SystemColors.Control
        Me.ctlHistoryGrid.Size = New System.Drawing.Size(641, 411)
        Me.ctlHistoryGrid.TabIndex = 15
        '
        'ctlToolBar
        '
        Me.ctlToolBar.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
        Me.ctlToolBar.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.btnAdd, Me.btnChange, Me.btnDel, Me.ToolBarButton7, Me.btnRefresh, Me.btnSort})
        Me.ctlToolBar.ButtonSize = New System.Drawing.Size(23, 22)
        Me.ctlToolBar.Divider = False
        Me.ctlToolBar.DropDownArrows = True
        Me.ctlToolBar.ImageList = Me.ilsCommands
        Me.ctlToolBar.Location = New System.Drawing.Point(0, 0)
        Me.ctlToolBar.Name = "ctlToolBar"
        Me.ctlToolBar.ShowToolTips = True
        Me.ctlToolBar.Size = New System.Drawing.Size(641, 30)
        Me.ctlToolBar.TabIndex = 12
        Me.ctlToolBar.Wrappable = False
        '
        'btnAdd
        '
        Me.btnAdd.ImageIndex = 2
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Tag = "AddRecord"
        Me.btnAdd.ToolTipText = "Добавить запись о погашении"
        '
        'btnChange
        '
        Me.btnChange.ImageIndex = 3
        Me.btnChange.Name = "btnChange"
        Me.btnChange.Tag = "ChangeRecord"
        Me.btnChange.ToolTipText = "Редактировать запись о погашении"
        '
        'btnDel
        '
        Me.btnDel.ImageIndex = 4
        Me.btnDel.Name = "btnDel"
        Me.btnDel.Tag = "DelRecord"
        Me.btnDel.ToolTipText = "Удалить запись о погашении"
        '
        'ToolBarButton7
        '
        Me.ToolBarButton7.Name = "ToolBarButton7"
        Me.ToolBarButton7.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'btnRefresh
        '
        Me.btnRefresh.ImageIndex = 0
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Tag = "Refresh"
        Me.btnRefresh.ToolTipText = "Обновить"
        '
        'btnSort
        '
        Me.btnSort.DropDownMenu = Me.mnuSortPopup
        Me.btnSort.ImageIndex = 1
        Me.btnSort.Name = "btnSort"
        Me.btnSort.Style = System.Windows.Forms.ToolBarButtonStyle.DropDownButton
        Me.btnSort.Tag = "Sort"
        Me.btnSort.ToolTipText = "Сортировка по"
        '
        'ilsCommands
        '
        Me.ilsCommands.ImageStream = CType(resources.GetObject("ilsCommands.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilsCommands.TransparentColor = System.Drawing.Color.Magenta
        Me.ilsCommands.Images.SetKeyName(0, "")
        Me.ilsCommands.Images.SetKeyName(1, "")
        Me.ilsCommands.Images.SetKeyName(2, "")
        Me.ilsCommands.Images.SetKeyName(3, "")
        Me.ilsCommands.Images.SetKeyName(4, "")
        Me.ilsCommands.Images.SetKeyName(5, "")
        '
        'tbpCoOwners
        '
        Me.tbpCoOwners.Controls.Add(Me.lblCoOwnersHeading)
        Me.tbpCoOwners.Controls.Add(Me.lblMainCreditorName)
        Me.tbpCoOwners.Controls.Add(Me.ctlCoOwnersToolbar)
        Me.tbpCoOwners.Controls.Add(Me.lstCoOwners)
        Me.tbpCoOwners.Location = New System.Drawing.Point(4, 24)
        Me.tbpCoOwners.Name = "tbpCoOwners"
        Me.tbpCoOwners.Padding = New System.Windows.Forms.Padding(3)
        Me.tbpCoOwners.Size = New System.Drawing.Size(641, 441)
        Me.tbpCoOwners.TabIndex = 3
        Me.tbpCoOwners.Text = "Совладельцы"
        Me.tbpCoOwners.UseVisualStyleBackColor = True
        Me.tbpCoOwners.Visible = False
        '
        'lblCoOwnersHeading
        '
        Me.lblCoOwnersHeading.AutoSize = True
        Me.lblCoOwnersHeading.Location = New System.Drawing.Point(6, 58)
        Me.lblCoOwnersHeading.Name = "lblCoOwnersHeading"
        Me.lblCoOwnersHeading.Size = New System.Drawing.Size(347, 13)
        Me.lblCoOwnersHeading.TabIndex = 18
        Me.lblCoOwnersHeading.Text = "кредитор по данному требованию вместе со следующими лицами:"
        '
        'lblMainCreditorName
        '
        Me.lblMainCreditorName.AutoSize = True
        Me.lblMainCreditorName.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblMainCreditorName.Location = New System.Drawing.Point(6, 36)
        Me.lblMainCreditorName.Name = "lblMainCreditorName"
        Me.lblMainCreditorName.Size = New System.Drawing.Size(111, 14)
        Me.lblMainCreditorName.TabIndex = 17
        Me.lblMainCreditorName.Text = "Наименование - "
        '
        'ctlCoOwnersToolbar
        '
        Me.ctlCoOwnersToolbar.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
        Me.ctlCoOwnersToolbar.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.btnAddCoOwner, Me.btnDelCoOwner, Me.ToolBarButton5})
        Me.ctlCoOwnersToolbar.ButtonSize = New System.Drawing.Size(23, 22)
        Me.ctlCoOwnersToolbar.Divider = False
        Me.ctlCoOwnersToolbar.DropDownArrows = True
        Me.ctlCoOwnersToolbar.ImageList = Me.ilsCommands
        Me.ctlCoOwnersToolbar.Location = New System.Drawing.Point(3, 3)
        Me.ctlCoOwnersToolbar.Name = "ctlCoOwnersToolbar"
        Me.ctlCoOwnersToolbar.ShowToolTips = True
        Me.ctlCoOwnersToolbar.Size = New System.Drawing.Size(635, 30)
        Me.ctlCoOwnersToolbar.TabIndex = 14
        Me.ctlCoOwnersToolbar.Wrappable = False
        '
        'btnAddCoOwner
        '
        Me.btnAddCoOwner.ImageIndex = 2
        Me.btnAddCoOwner.Name = "btnAddCoOwner"
        Me.btnAddCoOwner.Tag = "AddCoOwner"
        Me.btnAddCoOwner.ToolTipText = "Добавить совладельца"
        '
        'btnDelCoOwner
        '
        Me.btnDelCoOwner.ImageIndex = 4
        Me.btnDelCoOwner.Name = "btnDelCoOwner"
        Me.btnDelCoOwner.Tag = "DelCoOwner"
        Me.btnDelCoOwner.ToolTipText = "Удалить совладельца"
        '
        'ToolBarButton5
        '
        Me.ToolBarButton5.Name = "ToolBarButton5"
        Me.ToolBarButton5.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'lstCoOwners
        '
        Me.lstCoOwners.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstCoOwners.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lstCoOwners.FormattingEnabled = True
        Me.lstCoOwners.ItemHeight = 16
        Me.lstCoOwners.Location = New System.Drawing.Point(0, 81)
        Me.lstCoOwners.Name = "lstCoOwners"
        Me.lstCoOwners.Size = New System.Drawing.Size(639, 356)
        Me.lstCoOwners.TabIndex = 0
        '
        'tbpComment
        '
        Me.tbpComment.Controls.Add(Me.txtComment)
        Me.tbpComment.Location = New System.Drawing.Point(4, 24)
        Me.tbpComment.Name = "tbpComment"
        Me.tbpComment.Size = New System.Drawing.Size(641, 441)
        Me.tbpComment.TabIndex = 4
        Me.tbpComment.Text = "Примечание"
        Me.tbpComment.UseVisualStyleBackColor = True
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
        Me.txtComment.Size = New System.Drawing.Size(641, 441)
        Me.txtComment.TabIndex = 33
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label10.ForeColor = System.Drawing.Color.Red
        Me.Label10.Location = New System.Drawing.Point(73, 0)
        Me.Label10.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(535, 13)
        Me.Label10.TabIndex = 7
        Me.Label10.Text = "Данные изменились, для просмотра процентов надо сохранить форму и открыть заново "
        '
        'panMain
        '
        Me.panMain.Controls.Add(Me.btnOK)
        Me.panMain.Controls.Add(Me.btnCancel)
        Me.panMain.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panMain.Location = New System.Drawing.Point(4, 530)
        Me.panMain.Name = "panMain"
        Me.panMain.Size = New System.Drawing.Size(649, 36)
        Me.panMain.TabIndex = 1
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOK.Location = New System.Drawing.Point(447, 8)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(96, 24)
        Me.btnOK.TabIndex = 0
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(553, 8)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 24)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Отмена"
        '
        'tipValidation
        '
        Me.tipValidation.AutoPopDelay = 5000
        Me.tipValidation.InitialDelay = 500
        Me.tipValidation.ReshowDelay = 500
        '
        'CreditorClaimForm
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(657, 570)
        Me.Controls.Add(Me.tabMain)
        Me.Controls.Add(Me.panMain)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(673, 538)
        Me.Name = "FormCreditorClaimBuildingProps"
        Me.Padding = New System.Windows.Forms.Padding(4)
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Требование"
        Me.tabMain.ResumeLayout(False)
        Me.tbpGeneral.ResumeLayout(False)
        Me.tbpGeneral.PerformLayout()
        Me.panTop.ResumeLayout(False)
        Me.panTop.PerformLayout()
        Me.grpArch.ResumeLayout(False)
        Me.grpArch.PerformLayout()
        Me.grpExclude.ResumeLayout(False)
        Me.grpExclude.PerformLayout()
        Me.grpInclude.ResumeLayout(False)
        Me.grpInclude.PerformLayout()
        Me.tbpCreditor.ResumeLayout(False)
        Me.tbpHistory.ResumeLayout(False)
        Me.tbpHistory.PerformLayout()
        CType(Me.ctlHistoryGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tbpCoOwners.ResumeLayout(False)
        Me.tbpCoOwners.PerformLayout()
        Me.tbpComment.ResumeLayout(False)
        Me.tbpComment.PerformLayout()
        Me.panMain.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub
End Class
End Namespace
