Namespace CreditorClaims
Partial Class CreditorClaimForm3
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents tabMain As System.Windows.Forms.TabControl
    Friend WithEvents tbpGeneral As System.Windows.Forms.TabPage
    Friend WithEvents panTop As System.Windows.Forms.Panel
    Friend WithEvents panMain As System.Windows.Forms.Panel
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents lblClaimDate As System.Windows.Forms.Label
    Friend WithEvents txtClaim As System.Windows.Forms.TextBox
    Friend WithEvents lblClaim As System.Windows.Forms.Label
    Friend WithEvents lblClaimSumTitle As System.Windows.Forms.Label
    Friend WithEvents DatePicker2 As GALRIRIX.GARTARO.Common.DatePicker
    Friend WithEvents ilsCommands As System.Windows.Forms.ImageList
    Friend WithEvents tipValidation As System.Windows.Forms.ToolTip
    Friend WithEvents mnuSortPopup As System.Windows.Forms.ContextMenu
    Friend WithEvents ToolBarButton7 As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnAdd As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnChange As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnDel As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnRefresh As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnSort As System.Windows.Forms.ToolBarButton
    Friend WithEvents txtClaimSum As GALRIRIX.GARTARO.Common.CurrencyTextBox
    Friend WithEvents mtbClaimDate As System.Windows.Forms.MaskedTextBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents lblClaimSum As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents lblPaidSum As System.Windows.Forms.Label
    Friend WithEvents lblRestSum As System.Windows.Forms.Label
    Friend WithEvents linkCreditor As GALRIRIX.GARTARO.UIBase.UCObjectPicker
    Friend WithEvents ToolBarButton4 As System.Windows.Forms.ToolBarButton
    Friend WithEvents lblCommitment As System.Windows.Forms.Label
    Friend WithEvents lblCreditor As System.Windows.Forms.Label
    Friend WithEvents lblClaimSumUnits As System.Windows.Forms.Label
    Friend WithEvents pvCreditor As GALRIRIX.GARTARO.Common.PointValidate
    Friend WithEvents txtNumberLine As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents linkEditContact As System.Windows.Forms.LinkLabel
    Friend WithEvents cbCommitment As GALRIRIX.GARTARO.UIBase.Lookup.ListLookup.UCListLookup
    Friend WithEvents ctlToolBar As System.Windows.Forms.ToolBar
    Friend WithEvents lblHistory As System.Windows.Forms.Label
    Friend WithEvents linkSetToday As System.Windows.Forms.LinkLabel
    Friend WithEvents linkSetManagerData As System.Windows.Forms.LinkLabel
    Friend WithEvents linkAccountTransaction As System.Windows.Forms.LinkLabel
    Friend WithEvents dgvHist As System.Windows.Forms.DataGridView
    Friend WithEvents lblClaimProcedure As System.Windows.Forms.Label

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CreditorClaimForm3))
        Me.tabMain = New System.Windows.Forms.TabControl()
        Me.tbpGeneral = New System.Windows.Forms.TabPage()
        Me.dgvHist = New System.Windows.Forms.DataGridView()
        Me.lblHistory = New System.Windows.Forms.Label()
        Me.panTop = New System.Windows.Forms.Panel()
        Me.linkAccountTransaction = New System.Windows.Forms.LinkLabel()
        Me.linkSetManagerData = New System.Windows.Forms.LinkLabel()
        Me.linkSetToday = New System.Windows.Forms.LinkLabel()
        Me.lblClaimProcedure = New System.Windows.Forms.Label()
        Me.cbCommitment = New GALRIRIX.GARTARO.UIBase.Lookup.ListLookup.UCListLookup()
        Me.linkEditContact = New System.Windows.Forms.LinkLabel()
        Me.lblCommitment = New System.Windows.Forms.Label()
        Me.pvCreditor = New GALRIRIX.GARTARO.Common.PointValidate()
        Me.linkCreditor = New GALRIRIX.GARTARO.UIBase.UCObjectPicker()
        Me.lblCreditor = New System.Windows.Forms.Label()
        Me.txtNumberLine = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.lblClaimDate = New System.Windows.Forms.Label()
        Me.mtbClaimDate = New System.Windows.Forms.MaskedTextBox()
        Me.DatePicker2 = New GALRIRIX.GARTARO.Common.DatePicker()
        Me.lblClaimSumTitle = New System.Windows.Forms.Label()
        Me.txtClaimSum = New GALRIRIX.GARTARO.Common.CurrencyTextBox()
        Me.lblClaimSumUnits = New System.Windows.Forms.Label()
        Me.txtClaim = New System.Windows.Forms.TextBox()
        Me.lblClaim = New System.Windows.Forms.Label()
        Me.ctlToolBar = New System.Windows.Forms.ToolBar()
        Me.btnAdd = New System.Windows.Forms.ToolBarButton()
        Me.btnChange = New System.Windows.Forms.ToolBarButton()
        Me.btnDel = New System.Windows.Forms.ToolBarButton()
        Me.ToolBarButton7 = New System.Windows.Forms.ToolBarButton()
        Me.btnRefresh = New System.Windows.Forms.ToolBarButton()
        Me.btnSort = New System.Windows.Forms.ToolBarButton()
        Me.mnuSortPopup = New System.Windows.Forms.ContextMenu()
        Me.ilsCommands = New System.Windows.Forms.ImageList(Me.components)
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lblRestSum = New System.Windows.Forms.Label()
        Me.lblPaidSum = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.lblClaimSum = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.ToolBarButton4 = New System.Windows.Forms.ToolBarButton()
        Me.panMain = New System.Windows.Forms.Panel()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.tipValidation = New System.Windows.Forms.ToolTip(Me.components)
        Me.tabMain.SuspendLayout()
        Me.tbpGeneral.SuspendLayout()
        CType(Me.dgvHist, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panTop.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.panMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'tabMain
        '
        Me.tabMain.Controls.Add(Me.tbpGeneral)
        Me.tabMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabMain.ItemSize = New System.Drawing.Size(52, 20)
        Me.tabMain.Location = New System.Drawing.Point(4, 4)
        Me.tabMain.Name = "tabMain"
        Me.tabMain.SelectedIndex = 0
        Me.tabMain.ShowToolTips = True
        Me.tabMain.Size = New System.Drawing.Size(674, 413)
        Me.tabMain.TabIndex = 0
        '
        'tbpGeneral
        '
        Me.tbpGeneral.Controls.Add(Me.dgvHist)
        Me.tbpGeneral.Controls.Add(Me.lblHistory)
        Me.tbpGeneral.Controls.Add(Me.panTop)
        Me.tbpGeneral.Controls.Add(Me.txtClaim)
        Me.tbpGeneral.Controls.Add(Me.lblClaim)
        Me.tbpGeneral.Controls.Add(Me.ctlToolBar)
        Me.tbpGeneral.Controls.Add(Me.Panel1)
        Me.tbpGeneral.Location = New System.Drawing.Point(4, 24)
        Me.tbpGeneral.Name = "tbpGeneral"
        Me.tbpGeneral.Size = New System.Drawing.Size(666, 385)
        Me.tbpGeneral.TabIndex = 0
        Me.tbpGeneral.Text = " Общее "
        '
        'dgvHist
        '
        Me.dgvHist.AllowUserToAddRows = False
        Me.dgvHist.AllowUserToDeleteRows = False
        Me.dgvHist.AllowUserToResizeColumns = False
        Me.dgvHist.AllowUserToResizeRows = False
        Me.dgvHist.BackgroundColor = System.Drawing.SystemColors.Window
        Me.dgvHist.BorderStyle = System.Windows.Forms.BorderStyle.None
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        Me.dgvHist.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.dgvHist.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.ControlLight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.Color.DarkRed
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvHist.DefaultCellStyle = DataGridViewCellStyle2
        Me.dgvHist.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.dgvHist.EnableHeadersVisualStyles = False
        Me.dgvHist.Location = New System.Drawing.Point(5, 215)
        Me.dgvHist.MultiSelect = False
        Me.dgvHist.Name = "dgvHist"
        Me.dgvHist.ReadOnly = True
        Me.dgvHist.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        Me.dgvHist.RowHeadersVisible = False
        Me.dgvHist.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.dgvHist.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvHist.Size = New System.Drawing.Size(655, 121)
        Me.dgvHist.TabIndex = 30
        '
        'lblHistory
        '
        Me.lblHistory.AutoSize = True
        Me.lblHistory.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblHistory.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblHistory.Location = New System.Drawing.Point(8, 164)
        Me.lblHistory.Name = "lblHistory"
        Me.lblHistory.Size = New System.Drawing.Size(71, 13)
        Me.lblHistory.TabIndex = 29
        Me.lblHistory.Text = "Погашение"
        '
        'panTop
        '
        Me.panTop.Controls.Add(Me.linkAccountTransaction)
        Me.panTop.Controls.Add(Me.linkSetManagerData)
        Me.panTop.Controls.Add(Me.linkSetToday)
        Me.panTop.Controls.Add(Me.lblClaimProcedure)
        Me.panTop.Controls.Add(Me.cbCommitment)
        Me.panTop.Controls.Add(Me.linkEditContact)
        Me.panTop.Controls.Add(Me.lblCommitment)
        Me.panTop.Controls.Add(Me.pvCreditor)
        Me.panTop.Controls.Add(Me.linkCreditor)
        Me.panTop.Controls.Add(Me.lblCreditor)
        Me.panTop.Controls.Add(Me.txtNumberLine)
        Me.panTop.Controls.Add(Me.Label9)
        Me.panTop.Controls.Add(Me.lblClaimDate)
        Me.panTop.Controls.Add(Me.mtbClaimDate)
        Me.panTop.Controls.Add(Me.DatePicker2)
        Me.panTop.Controls.Add(Me.lblClaimSumTitle)
        Me.panTop.Controls.Add(Me.txtClaimSum)
        Me.panTop.Controls.Add(Me.lblClaimSumUnits)
        Me.panTop.Location = New System.Drawing.Point(0, 0)
        Me.panTop.Name = "panTop"
        Me.panTop.Size = New System.Drawing.Size(663, 130)
        Me.panTop.TabIndex = 1
        '
        'linkAccountTransaction
        '
        Me.linkAccountTransaction.AutoSize = True
        Me.linkAccountTransaction.Location = New System.Drawing.Point(277, 84)
        Me.linkAccountTransaction.Name = "linkAccountTransaction"
        Me.linkAccountTransaction.Size = New System.Drawing.Size(177, 13)
        Me.linkAccountTransaction.TabIndex = 33
        Me.linkAccountTransaction.TabStop = True
        Me.linkAccountTransaction.Text = "Связанный расход со средств АУ"
        '
        'linkSetManagerData
        '
        Me.linkSetManagerData.AutoSize = True
        Me.linkSetManagerData.Location = New System.Drawing.Point(534, 11)
        Me.linkSetManagerData.Name = "linkSetManagerData"
        Me.linkSetManagerData.Size = New System.Drawing.Size(126, 13)
        Me.linkSetManagerData.TabIndex = 32
        Me.linkSetManagerData.TabStop = True
        Me.linkSetManagerData.Text = "Заполнить данными АУ"
        '
        'linkSetToday
        '
        Me.linkSetToday.AutoSize = True
        Me.linkSetToday.Location = New System.Drawing.Point(269, 59)
        Me.linkSetToday.Name = "linkSetToday"
        Me.linkSetToday.Size = New System.Drawing.Size(50, 13)
        Me.linkSetToday.TabIndex = 30
        Me.linkSetToday.TabStop = True
        Me.linkSetToday.Text = "Сегодня"
        '
        'lblClaimProcedure
        '
        Me.lblClaimProcedure.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblClaimProcedure.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblClaimProcedure.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.lblClaimProcedure.Location = New System.Drawing.Point(325, 59)
        Me.lblClaimProcedure.Name = "lblClaimProcedure"
        Me.lblClaimProcedure.Size = New System.Drawing.Size(332, 13)
        Me.lblClaimProcedure.TabIndex = 29
        Me.lblClaimProcedure.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'cbCommitment
        '
        Me.cbCommitment.Location = New System.Drawing.Point(152, 104)
        Me.cbCommitment.Name = "cbCommitment"
        Me.cbCommitment.Size = New System.Drawing.Size(505, 21)
        Me.cbCommitment.TabIndex = 28
        '
        'linkEditContact
        '
        Me.linkEditContact.AutoSize = True
        Me.linkEditContact.Location = New System.Drawing.Point(470, 31)
        Me.linkEditContact.Name = "linkEditContact"
        Me.linkEditContact.Size = New System.Drawing.Size(98, 13)
        Me.linkEditContact.TabIndex = 3
        Me.linkEditContact.TabStop = True
        Me.linkEditContact.Text = "Редактировать..."
        '
        'lblCommitment
        '
        Me.lblCommitment.AutoSize = True
        Me.lblCommitment.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblCommitment.Location = New System.Drawing.Point(8, 107)
        Me.lblCommitment.Name = "lblCommitment"
        Me.lblCommitment.Size = New System.Drawing.Size(71, 13)
        Me.lblCommitment.TabIndex = 25
        Me.lblCommitment.Text = "Назначение:"
        '
        'pvCreditor
        '
        Me.pvCreditor.Location = New System.Drawing.Point(129, 11)
        Me.pvCreditor.Name = "pvCreditor"
        Me.pvCreditor.Size = New System.Drawing.Size(11, 14)
        Me.pvCreditor.TabIndex = 1
        Me.pvCreditor.TabStop = False
        Me.pvCreditor.Visible = False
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
        'txtNumberLine
        '
        Me.txtNumberLine.Location = New System.Drawing.Point(152, 32)
        Me.txtNumberLine.MaxLength = 8
        Me.txtNumberLine.Name = "txtNumberLine"
        Me.txtNumberLine.ReadOnly = True
        Me.txtNumberLine.Size = New System.Drawing.Size(92, 21)
        Me.txtNumberLine.TabIndex = 8
        '
        'Label9
        '
        Me.Label9.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label9.AutoSize = True
        Me.Label9.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label9.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label9.Location = New System.Drawing.Point(8, 35)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(137, 13)
        Me.Label9.TabIndex = 7
        Me.Label9.Text = "№ п/п (номер записи):"
        '
        'lblClaimDate
        '
        Me.lblClaimDate.AutoSize = True
        Me.lblClaimDate.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblClaimDate.Location = New System.Drawing.Point(8, 59)
        Me.lblClaimDate.Name = "lblClaimDate"
        Me.lblClaimDate.Size = New System.Drawing.Size(117, 13)
        Me.lblClaimDate.TabIndex = 11
        Me.lblClaimDate.Text = "Дата возникновения:"
        '
        'mtbClaimDate
        '
        Me.mtbClaimDate.Location = New System.Drawing.Point(152, 56)
        Me.mtbClaimDate.Mask = "00/00/0000"
        Me.mtbClaimDate.Name = "mtbClaimDate"
        Me.mtbClaimDate.Size = New System.Drawing.Size(92, 21)
        Me.mtbClaimDate.TabIndex = 12
        '
        'DatePicker2
        '
        Me.DatePicker2.DateFormat = GALRIRIX.GARTARO.Common.Util.DateFormat.ShortDate
        Me.DatePicker2.Location = New System.Drawing.Point(248, 57)
        Me.DatePicker2.Name = "DatePicker2"
        Me.DatePicker2.Size = New System.Drawing.Size(16, 16)
        Me.DatePicker2.TabIndex = 13
        '
        'lblClaimSumTitle
        '
        Me.lblClaimSumTitle.AutoSize = True
        Me.lblClaimSumTitle.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblClaimSumTitle.Location = New System.Drawing.Point(8, 83)
        Me.lblClaimSumTitle.Name = "lblClaimSumTitle"
        Me.lblClaimSumTitle.Size = New System.Drawing.Size(109, 13)
        Me.lblClaimSumTitle.TabIndex = 14
        Me.lblClaimSumTitle.Text = "Размер требования:"
        '
        'txtClaimSum
        '
        Me.txtClaimSum.Location = New System.Drawing.Point(152, 80)
        Me.txtClaimSum.MaxLength = 18
        Me.txtClaimSum.Name = "txtClaimSum"
        Me.txtClaimSum.Size = New System.Drawing.Size(92, 21)
        Me.txtClaimSum.TabIndex = 15
        Me.txtClaimSum.Text = "0,00"
        Me.txtClaimSum.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblClaimSumUnits
        '
        Me.lblClaimSumUnits.AutoSize = True
        Me.lblClaimSumUnits.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblClaimSumUnits.Location = New System.Drawing.Point(248, 84)
        Me.lblClaimSumUnits.Name = "lblClaimSumUnits"
        Me.lblClaimSumUnits.Size = New System.Drawing.Size(29, 13)
        Me.lblClaimSumUnits.TabIndex = 16
        Me.lblClaimSumUnits.Text = "руб."
        '
        'txtClaim
        '
        Me.txtClaim.Location = New System.Drawing.Point(152, 131)
        Me.txtClaim.Name = "txtClaim"
        Me.txtClaim.Size = New System.Drawing.Size(505, 21)
        Me.txtClaim.TabIndex = 28
        '
        'lblClaim
        '
        Me.lblClaim.AutoSize = True
        Me.lblClaim.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblClaim.Location = New System.Drawing.Point(8, 134)
        Me.lblClaim.Name = "lblClaim"
        Me.lblClaim.Size = New System.Drawing.Size(146, 13)
        Me.lblClaim.TabIndex = 27
        Me.lblClaim.Text = "Основание возникновения:"
        '
        'ctlToolBar
        '
        Me.ctlToolBar.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
        Me.ctlToolBar.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.btnAdd, Me.btnChange, Me.btnDel, Me.ToolBarButton7, Me.btnRefresh, Me.btnSort})
        Me.ctlToolBar.ButtonSize = New System.Drawing.Size(23, 22)
        Me.ctlToolBar.Divider = False
        Me.ctlToolBar.Dock = System.Windows.Forms.DockStyle.None
        Me.ctlToolBar.DropDownArrows = True
        Me.ctlToolBar.ImageList = Me.ilsCommands
        Me.ctlToolBar.Location = New System.Drawing.Point(5, 180)
        Me.ctlToolBar.Name = "ctlToolBar"
        Me.ctlToolBar.ShowToolTips = True
        Me.ctlToolBar.Size = New System.Drawing.Size(655, 30)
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
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.lblRestSum)
        Me.Panel1.Controls.Add(Me.lblPaidSum)
        Me.Panel1.Controls.Add(Me.Label15)
        Me.Panel1.Controls.Add(Me.Label14)
        Me.Panel1.Controls.Add(Me.lblClaimSum)
        Me.Panel1.Controls.Add(Me.Label12)
        Me.Panel1.Location = New System.Drawing.Point(0, 340)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(666, 24)
        Me.Panel1.TabIndex = 14
        '
        'lblRestSum
        '
        Me.lblRestSum.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblRestSum.Location = New System.Drawing.Point(512, 5)
        Me.lblRestSum.Name = "lblRestSum"
        Me.lblRestSum.Size = New System.Drawing.Size(100, 14)
        Me.lblRestSum.TabIndex = 5
        Me.lblRestSum.Text = "0,00"
        '
        'lblPaidSum
        '
        Me.lblPaidSum.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblPaidSum.Location = New System.Drawing.Point(327, 5)
        Me.lblPaidSum.Name = "lblPaidSum"
        Me.lblPaidSum.Size = New System.Drawing.Size(100, 14)
        Me.lblPaidSum.TabIndex = 4
        Me.lblPaidSum.Text = "0,00"
        '
        'Label15
        '
        Me.Label15.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label15.Location = New System.Drawing.Point(448, 5)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(64, 18)
        Me.Label15.TabIndex = 3
        Me.Label15.Text = "Остаток:"
        '
        'Label14
        '
        Me.Label14.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label14.Location = New System.Drawing.Point(251, 5)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(76, 18)
        Me.Label14.TabIndex = 2
        Me.Label14.Text = "Погашено:"
        '
        'lblClaimSum
        '
        Me.lblClaimSum.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblClaimSum.Location = New System.Drawing.Point(144, 5)
        Me.lblClaimSum.Name = "lblClaimSum"
        Me.lblClaimSum.Size = New System.Drawing.Size(100, 14)
        Me.lblClaimSum.TabIndex = 1
        Me.lblClaimSum.Text = "0,00"
        '
        'Label12
        '
        Me.Label12.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label12.Location = New System.Drawing.Point(8, 5)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(132, 18)
        Me.Label12.TabIndex = 0
        Me.Label12.Text = "Сумма требования:"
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
        'ToolBarButton4
        '
        Me.ToolBarButton4.Name = "ToolBarButton4"
        Me.ToolBarButton4.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'panMain
        '
        Me.panMain.Controls.Add(Me.btnOK)
        Me.panMain.Controls.Add(Me.btnCancel)
        Me.panMain.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panMain.Location = New System.Drawing.Point(4, 417)
        Me.panMain.Name = "panMain"
        Me.panMain.Size = New System.Drawing.Size(674, 36)
        Me.panMain.TabIndex = 1
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOK.Location = New System.Drawing.Point(472, 8)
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
        Me.btnCancel.Location = New System.Drawing.Point(578, 8)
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
        'CreditorClaimForm3
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(682, 457)
        Me.Controls.Add(Me.tabMain)
        Me.Controls.Add(Me.panMain)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormCreditorClaimCurProps"
        Me.Padding = New System.Windows.Forms.Padding(4)
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Требование"
        Me.tabMain.ResumeLayout(False)
        Me.tbpGeneral.ResumeLayout(False)
        Me.tbpGeneral.PerformLayout()
        CType(Me.dgvHist, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panTop.ResumeLayout(False)
        Me.panTop.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.panMain.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
