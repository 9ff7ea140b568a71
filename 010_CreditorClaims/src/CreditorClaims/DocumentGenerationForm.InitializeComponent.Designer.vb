Namespace CreditorClaims
Partial Class DocumentGenerationForm
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DocumentGenerationForm))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.btnOk = New FormButton()
        Me.tabProps = New System.Windows.Forms.TabControl()
        Me.tabDoc = New System.Windows.Forms.TabPage()
        Me.pnlParams = New System.Windows.Forms.Panel()
        Me.ctlParamGrid = New GALRIRIX.GARTARO.UIBase.BaseXceedListControl()
        Me.PanelDocs = New System.Windows.Forms.Panel()
        Me.ehDocs = New System.Windows.Forms.Integration.ElementHost()
        Me.btnOpen = New FormButton()
        Me.flPanelDocsParams = New System.Windows.Forms.FlowLayoutPanel()
        Me.cbCopyFile = New System.Windows.Forms.CheckBox()
        Me.cbMailOut = New System.Windows.Forms.CheckBox()
        Me.cbAddManagerSign = New System.Windows.Forms.CheckBox()
        Me.tabGeneral = New System.Windows.Forms.TabPage()
        Me.Panel8 = New System.Windows.Forms.Panel()
        Me.Panel10 = New System.Windows.Forms.Panel()
        Me.Panel12 = New System.Windows.Forms.Panel()
        Me.Panel18 = New System.Windows.Forms.Panel()
        Me.txtDescription = New System.Windows.Forms.TextBox()
        Me.Panel17 = New System.Windows.Forms.Panel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Panel13 = New System.Windows.Forms.Panel()
        Me.Panel20 = New System.Windows.Forms.Panel()
        Me.chkHided = New System.Windows.Forms.CheckBox()
        Me.lblHided = New System.Windows.Forms.Label()
        Me.dpDeadline = New GALRIRIX.GARTARO.Common.DatePicker()
        Me.lnkDeadlineMod = New System.Windows.Forms.LinkLabel()
        Me.txtDeadline = New System.Windows.Forms.TextBox()
        Me.lblDeadlineDescription = New System.Windows.Forms.Label()
        Me.Panel19 = New System.Windows.Forms.Panel()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Panel11 = New System.Windows.Forms.Panel()
        Me.Panel15 = New System.Windows.Forms.Panel()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.Panel16 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Panel14 = New System.Windows.Forms.Panel()
        Me.chkDone = New System.Windows.Forms.CheckBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Panel9 = New System.Windows.Forms.Panel()
        Me.DocumentsList = New Global.DocumentChanges()
        Me.tabArchive = New System.Windows.Forms.TabPage()
        Me.ctlArchiveGrid = New ClickEditDataGrid()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.ctlToolBar = New System.Windows.Forms.ToolBar()
        Me.btnOpenDocument = New System.Windows.Forms.ToolBarButton()
        Me.btnDeleteDocument = New System.Windows.Forms.ToolBarButton()
        Me.btnRenameDocument = New System.Windows.Forms.ToolBarButton()
        Me.ToolBarButton4 = New System.Windows.Forms.ToolBarButton()
        Me.btnCreateMailOut = New System.Windows.Forms.ToolBarButton()
        Me.ToolBarButton6 = New System.Windows.Forms.ToolBarButton()
        Me.btnCopyDocument = New System.Windows.Forms.ToolBarButton()
        Me.ToolBarButton8 = New System.Windows.Forms.ToolBarButton()
        Me.btnRefresh = New System.Windows.Forms.ToolBarButton()
        Me.btnSort = New System.Windows.Forms.ToolBarButton()
        Me.mnuSortPopup = New System.Windows.Forms.ContextMenu()
        Me.tabReport = New System.Windows.Forms.TabPage()
        Me.Panel26 = New System.Windows.Forms.Panel()
        Me.Panel29 = New System.Windows.Forms.Panel()
        Me.txtActionReport = New System.Windows.Forms.TextBox()
        Me.Panel28 = New System.Windows.Forms.Panel()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Panel24 = New System.Windows.Forms.Panel()
        Me.dpDate_Done = New GALRIRIX.GARTARO.Common.DatePicker()
        Me.txtDate_Done = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Panel27 = New System.Windows.Forms.Panel()
        Me.chkDoneClone = New System.Windows.Forms.CheckBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.tabRecommendation = New System.Windows.Forms.TabPage()
        Me.txtRecomendation = New System.Windows.Forms.TextBox()
        Me.tipValidation = New System.Windows.Forms.ToolTip(Me._components)
        Me.Panel1.SuspendLayout()
        Me.Panel7.SuspendLayout()
        Me.tabProps.SuspendLayout()
        Me.tabDoc.SuspendLayout()
        Me.pnlParams.SuspendLayout()
        Me.PanelDocs.SuspendLayout()
        Me.flPanelDocsParams.SuspendLayout()
        Me.tabGeneral.SuspendLayout()
        Me.Panel8.SuspendLayout()
        Me.Panel10.SuspendLayout()
        Me.Panel12.SuspendLayout()
        Me.Panel18.SuspendLayout()
        Me.Panel17.SuspendLayout()
        Me.Panel13.SuspendLayout()
        Me.Panel20.SuspendLayout()
        Me.Panel19.SuspendLayout()
        Me.Panel11.SuspendLayout()
        Me.Panel15.SuspendLayout()
        Me.Panel16.SuspendLayout()
        Me.Panel14.SuspendLayout()
        Me.Panel9.SuspendLayout()
        Me.tabArchive.SuspendLayout()
        CType(Me.ctlArchiveGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel3.SuspendLayout()
        Me.tabReport.SuspendLayout()
        Me.Panel26.SuspendLayout()
        Me.Panel29.SuspendLayout()
        Me.Panel28.SuspendLayout()
        Me.Panel24.SuspendLayout()
        Me.Panel27.SuspendLayout()
        Me.tabRecommendation.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Panel7)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(4, 446)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(616, 36)
        Me.Panel1.TabIndex = 23
        '
        'Panel7
        '
        Me.Panel7.Controls.Add(Me.btnOk)
        Me.Panel7.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel7.Location = New System.Drawing.Point(512, 0)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(104, 36)
        Me.Panel7.TabIndex = 9
        '
        'btnOk
        '
        Me.btnOk.ActionImage = Nothing
        Me.btnOk.ActionImageHover = Nothing
        Me.btnOk.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.btnOk.AutoSize = True
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.Font = New System.Drawing.Font("Segoe UI", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.btnOk.Location = New System.Drawing.Point(20, 5)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(80, 29)
        Me.btnOk.TabIndex = 95
        Me.btnOk.Text = "Закрыть"
        '
        'tabProps
        '
        Me.tabProps.Controls.Add(Me.tabDoc)
        Me.tabProps.Controls.Add(Me.tabGeneral)
        Me.tabProps.Controls.Add(Me.tabArchive)
        Me.tabProps.Controls.Add(Me.tabReport)
        Me.tabProps.Controls.Add(Me.tabRecommendation)
        Me.tabProps.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabProps.ItemSize = New System.Drawing.Size(0, 20)
        Me.tabProps.Location = New System.Drawing.Point(4, 4)
        Me.tabProps.Name = "tabProps"
        Me.tabProps.SelectedIndex = 0
        Me.tabProps.Size = New System.Drawing.Size(616, 442)
        Me.tabProps.TabIndex = 0
        '
        'tabDoc
        '
        Me.tabDoc.Controls.Add(Me.pnlParams)
        Me.tabDoc.Controls.Add(Me.PanelDocs)
        Me.tabDoc.Location = New System.Drawing.Point(4, 24)
        Me.tabDoc.Name = "tabDoc"
        Me.tabDoc.Size = New System.Drawing.Size(608, 414)
        Me.tabDoc.TabIndex = 1
        Me.tabDoc.Text = " Документы "
        '
        'pnlParams
        '
        Me.pnlParams.BackColor = System.Drawing.Color.White
        Me.pnlParams.Controls.Add(Me.ctlParamGrid)
        Me.pnlParams.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlParams.Location = New System.Drawing.Point(0, 100)
        Me.pnlParams.Name = "pnlParams"
        Me.pnlParams.Padding = New System.Windows.Forms.Padding(20, 10, 0, 0)
        Me.pnlParams.Size = New System.Drawing.Size(608, 314)
        Me.pnlParams.TabIndex = 3
        '
        'ctlParamGrid
        '
        Me.ctlParamGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlParamGrid.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.ctlParamGrid.Location = New System.Drawing.Point(20, 10)
        Me.ctlParamGrid.Name = "ctlParamGrid"
        Me.ctlParamGrid.Size = New System.Drawing.Size(588, 304)
        Me.ctlParamGrid.TabIndex = 1
        '
        'PanelDocs
        '
        Me.PanelDocs.Controls.Add(Me.ehDocs)
        Me.PanelDocs.Controls.Add(Me.btnOpen)
        Me.PanelDocs.Controls.Add(Me.flPanelDocsParams)
        Me.PanelDocs.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelDocs.Location = New System.Drawing.Point(0, 0)
        Me.PanelDocs.Name = "PanelDocs"
        Me.PanelDocs.Padding = New System.Windows.Forms.Padding(8, 6, 0, 0)
        Me.PanelDocs.Size = New System.Drawing.Size(608, 100)
        Me.PanelDocs.TabIndex = 0
        '
        'ehDocs
        '
        Me.ehDocs.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ehDocs.Location = New System.Drawing.Point(21, 11)
        Me.ehDocs.Name = "ehDocs"
        Me.ehDocs.Size = New System.Drawing.Size(439, 36)
        Me.ehDocs.TabIndex = 5
        Me.ehDocs.Child = Nothing
        '
        'btnOpen
        '
        Me.btnOpen.ActionImage = CType(resources.GetObject("btnOpen.ActionImage"), System.Drawing.Image)
        Me.btnOpen.ActionImageHover = CType(resources.GetObject("btnOpen.ActionImageHover"), System.Drawing.Image)
        Me.btnOpen.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOpen.AutoSize = True
        Me.btnOpen.Font = New System.Drawing.Font("Segoe UI", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.btnOpen.Location = New System.Drawing.Point(470, 14)
        Me.btnOpen.Name = "btnOpen"
        Me.btnOpen.Size = New System.Drawing.Size(122, 29)
        Me.btnOpen.TabIndex = 4
        Me.btnOpen.Text = "Открыть…"
        '
        'flPanelDocsParams
        '
        Me.flPanelDocsParams.Controls.Add(Me.cbCopyFile)
        Me.flPanelDocsParams.Controls.Add(Me.cbMailOut)
        Me.flPanelDocsParams.Controls.Add(Me.cbAddManagerSign)
        Me.flPanelDocsParams.Location = New System.Drawing.Point(0, 40)
        Me.flPanelDocsParams.Name = "flPanelDocsParams"
        Me.flPanelDocsParams.Padding = New System.Windows.Forms.Padding(8, 6, 0, 0)
        Me.flPanelDocsParams.Size = New System.Drawing.Size(608, 84)
        Me.flPanelDocsParams.TabIndex = 0
        '
        'cbCopyFile
        '
        Me.cbCopyFile.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbCopyFile.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.cbCopyFile.Location = New System.Drawing.Point(11, 9)
        Me.cbCopyFile.Name = "cbCopyFile"
        Me.cbCopyFile.Size = New System.Drawing.Size(280, 20)
        Me.cbCopyFile.TabIndex = 3
        Me.cbCopyFile.Text = "Сохранить в файловом хранилище"
        '
        'cbMailOut
        '
        Me.cbMailOut.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbMailOut.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.cbMailOut.Location = New System.Drawing.Point(344, 9)
        Me.cbMailOut.Margin = New System.Windows.Forms.Padding(50, 3, 3, 3)
        Me.cbMailOut.Name = "cbMailOut"
        Me.cbMailOut.Size = New System.Drawing.Size(260, 20)
        Me.cbMailOut.TabIndex = 4
        Me.cbMailOut.Text = "Добавить в делопроизводство"
        '
        'cbAddManagerSign
        '
        Me.cbAddManagerSign.AutoSize = True
        Me.cbAddManagerSign.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbAddManagerSign.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.cbAddManagerSign.Location = New System.Drawing.Point(11, 35)
        Me.cbAddManagerSign.Name = "cbAddManagerSign"
        Me.cbAddManagerSign.Size = New System.Drawing.Size(163, 22)
        Me.cbAddManagerSign.TabIndex = 5
        Me.cbAddManagerSign.Text = "Добавить подпись АУ"
        Me.cbAddManagerSign.UseVisualStyleBackColor = True
        '
        'tabGeneral
        '
        Me.tabGeneral.Controls.Add(Me.Panel8)
        Me.tabGeneral.Location = New System.Drawing.Point(4, 24)
        Me.tabGeneral.Name = "tabGeneral"
        Me.tabGeneral.Size = New System.Drawing.Size(608, 414)
        Me.tabGeneral.TabIndex = 0
        Me.tabGeneral.Text = " Мероприятие "
        '
        'Panel8
        '
        Me.Panel8.Controls.Add(Me.Panel10)
        Me.Panel8.Controls.Add(Me.Panel9)
        Me.Panel8.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel8.Location = New System.Drawing.Point(0, 0)
        Me.Panel8.Name = "Panel8"
        Me.Panel8.Padding = New System.Windows.Forms.Padding(5)
        Me.Panel8.Size = New System.Drawing.Size(608, 414)
        Me.Panel8.TabIndex = 1
        '
        'Panel10
        '
        Me.Panel10.Controls.Add(Me.Panel12)
        Me.Panel10.Controls.Add(Me.Panel13)
        Me.Panel10.Controls.Add(Me.Panel11)
        Me.Panel10.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel10.Location = New System.Drawing.Point(5, 5)
        Me.Panel10.Name = "Panel10"
        Me.Panel10.Size = New System.Drawing.Size(598, 232)
        Me.Panel10.TabIndex = 1
        '
        'Panel12
        '
        Me.Panel12.Controls.Add(Me.Panel18)
        Me.Panel12.Controls.Add(Me.Panel17)
        Me.Panel12.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel12.Location = New System.Drawing.Point(0, 40)
        Me.Panel12.Name = "Panel12"
        Me.Panel12.Size = New System.Drawing.Size(598, 140)
        Me.Panel12.TabIndex = 3
        '
        'Panel18
        '
        Me.Panel18.Controls.Add(Me.txtDescription)
        Me.Panel18.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel18.Location = New System.Drawing.Point(68, 0)
        Me.Panel18.Name = "Panel18"
        Me.Panel18.Size = New System.Drawing.Size(530, 140)
        Me.Panel18.TabIndex = 5
        '
        'txtDescription
        '
        Me.txtDescription.AcceptsReturn = True
        Me.txtDescription.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtDescription.Location = New System.Drawing.Point(0, 0)
        Me.txtDescription.Multiline = True
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.ReadOnly = True
        Me.txtDescription.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtDescription.Size = New System.Drawing.Size(530, 140)
        Me.txtDescription.TabIndex = 1
        '
        'Panel17
        '
        Me.Panel17.Controls.Add(Me.Label2)
        Me.Panel17.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel17.Location = New System.Drawing.Point(0, 0)
        Me.Panel17.Name = "Panel17"
        Me.Panel17.Size = New System.Drawing.Size(68, 140)
        Me.Panel17.TabIndex = 4
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Location = New System.Drawing.Point(9, 3)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(63, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Описание: "
        '
        'Panel13
        '
        Me.Panel13.Controls.Add(Me.Panel20)
        Me.Panel13.Controls.Add(Me.Panel19)
        Me.Panel13.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel13.Location = New System.Drawing.Point(0, 180)
        Me.Panel13.Name = "Panel13"
        Me.Panel13.Size = New System.Drawing.Size(598, 52)
        Me.Panel13.TabIndex = 4
        '
        'Panel20
        '
        Me.Panel20.Controls.Add(Me.chkHided)
        Me.Panel20.Controls.Add(Me.lblHided)
        Me.Panel20.Controls.Add(Me.dpDeadline)
        Me.Panel20.Controls.Add(Me.lnkDeadlineMod)
        Me.Panel20.Controls.Add(Me.txtDeadline)
        Me.Panel20.Controls.Add(Me.lblDeadlineDescription)
        Me.Panel20.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel20.Location = New System.Drawing.Point(68, 0)
        Me.Panel20.Name = "Panel20"
        Me.Panel20.Padding = New System.Windows.Forms.Padding(0, 0, 0, 5)
        Me.Panel20.Size = New System.Drawing.Size(530, 52)
        Me.Panel20.TabIndex = 7
        '
        'chkHided
        '
        Me.chkHided.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkHided.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkHided.Location = New System.Drawing.Point(465, 8)
        Me.chkHided.Name = "chkHided"
        Me.chkHided.Size = New System.Drawing.Size(16, 16)
        Me.chkHided.TabIndex = 8
        '
        'lblHided
        '
        Me.lblHided.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblHided.AutoSize = True
        Me.lblHided.BackColor = System.Drawing.SystemColors.Control
        Me.lblHided.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblHided.Location = New System.Drawing.Point(370, 8)
        Me.lblHided.Name = "lblHided"
        Me.lblHided.Size = New System.Drawing.Size(82, 13)
        Me.lblHided.TabIndex = 16
        Me.lblHided.Text = "Пропустить: "
        '
        'dpDeadline
        '
        Me.dpDeadline.DateFormat = GALRIRIX.GARTARO.Common.Util.DateFormat.DD_MM_YYYY
        Me.dpDeadline.Location = New System.Drawing.Point(99, 5)
        Me.dpDeadline.Name = "dpDeadline"
        Me.dpDeadline.Size = New System.Drawing.Size(16, 16)
        Me.dpDeadline.TabIndex = 5
        Me.dpDeadline.Visible = False
        '
        'lnkDeadlineMod
        '
        Me.lnkDeadlineMod.AutoSize = True
        Me.lnkDeadlineMod.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lnkDeadlineMod.Location = New System.Drawing.Point(99, 7)
        Me.lnkDeadlineMod.Name = "lnkDeadlineMod"
        Me.lnkDeadlineMod.Size = New System.Drawing.Size(55, 13)
        Me.lnkDeadlineMod.TabIndex = 6
        Me.lnkDeadlineMod.TabStop = True
        Me.lnkDeadlineMod.Text = "Изменить"
        '
        'txtDeadline
        '
        Me.txtDeadline.Location = New System.Drawing.Point(0, 4)
        Me.txtDeadline.Name = "txtDeadline"
        Me.txtDeadline.ReadOnly = True
        Me.txtDeadline.Size = New System.Drawing.Size(96, 21)
        Me.txtDeadline.TabIndex = 1
        '
        'lblDeadlineDescription
        '
        Me.lblDeadlineDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDeadlineDescription.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblDeadlineDescription.Location = New System.Drawing.Point(3, 26)
        Me.lblDeadlineDescription.Name = "lblDeadlineDescription"
        Me.lblDeadlineDescription.Size = New System.Drawing.Size(520, 30)
        Me.lblDeadlineDescription.TabIndex = 17
        Me.lblDeadlineDescription.Text = "Deadline Desc"
        '
        'Panel19
        '
        Me.Panel19.Controls.Add(Me.Label5)
        Me.Panel19.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel19.Location = New System.Drawing.Point(0, 0)
        Me.Panel19.Name = "Panel19"
        Me.Panel19.Size = New System.Drawing.Size(68, 52)
        Me.Panel19.TabIndex = 6
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(2, 7)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(66, 13)
        Me.Label5.TabIndex = 7
        Me.Label5.Text = "Срок/Дата:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel11
        '
        Me.Panel11.Controls.Add(Me.Panel15)
        Me.Panel11.Controls.Add(Me.Panel16)
        Me.Panel11.Controls.Add(Me.Panel14)
        Me.Panel11.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel11.Location = New System.Drawing.Point(0, 0)
        Me.Panel11.Name = "Panel11"
        Me.Panel11.Size = New System.Drawing.Size(598, 40)
        Me.Panel11.TabIndex = 2
        '
        'Panel15
        '
        Me.Panel15.Controls.Add(Me.txtName)
        Me.Panel15.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel15.Location = New System.Drawing.Point(68, 0)
        Me.Panel15.Name = "Panel15"
        Me.Panel15.Padding = New System.Windows.Forms.Padding(0, 8, 0, 0)
        Me.Panel15.Size = New System.Drawing.Size(378, 40)
        Me.Panel15.TabIndex = 2
        '
        'txtName
        '
        Me.txtName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtName.Location = New System.Drawing.Point(0, 8)
        Me.txtName.Name = "txtName"
        Me.txtName.ReadOnly = True
        Me.txtName.Size = New System.Drawing.Size(378, 21)
        Me.txtName.TabIndex = 3
        '
        'Panel16
        '
        Me.Panel16.Controls.Add(Me.Label1)
        Me.Panel16.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel16.Location = New System.Drawing.Point(0, 0)
        Me.Panel16.Name = "Panel16"
        Me.Panel16.Size = New System.Drawing.Size(68, 40)
        Me.Panel16.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(10, 11)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(62, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Название: "
        '
        'Panel14
        '
        Me.Panel14.Controls.Add(Me.chkDone)
        Me.Panel14.Controls.Add(Me.Label4)
        Me.Panel14.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel14.Location = New System.Drawing.Point(446, 0)
        Me.Panel14.Name = "Panel14"
        Me.Panel14.Size = New System.Drawing.Size(152, 40)
        Me.Panel14.TabIndex = 3
        '
        'chkDone
        '
        Me.chkDone.AutoSize = True
        Me.chkDone.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkDone.Location = New System.Drawing.Point(61, 9)
        Me.chkDone.Name = "chkDone"
        Me.chkDone.Size = New System.Drawing.Size(76, 18)
        Me.chkDone.TabIndex = 4
        Me.chkDone.Text = "Сделано"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.SystemColors.Control
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label4.Location = New System.Drawing.Point(5, 11)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(54, 13)
        Me.Label4.TabIndex = 5
        Me.Label4.Text = "Статус: "
        '
        'Panel9
        '
        Me.Panel9.Controls.Add(Me.DocumentsList)
        Me.Panel9.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel9.Location = New System.Drawing.Point(5, 237)
        Me.Panel9.Name = "Panel9"
        Me.Panel9.Size = New System.Drawing.Size(598, 172)
        Me.Panel9.TabIndex = 16
        '
        'DocumentsList
        '
        Me.DocumentsList.AutoScroll = True
        Me.DocumentsList.AutoSize = True
        Me.DocumentsList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DocumentsList.Location = New System.Drawing.Point(0, 0)
        Me.DocumentsList.Name = "DocumentsList"
        Me.DocumentsList.Size = New System.Drawing.Size(598, 172)
        Me.DocumentsList.TabIndex = 20
        '
        'tabArchive
        '
        Me.tabArchive.Controls.Add(Me.ctlArchiveGrid)
        Me.tabArchive.Controls.Add(Me.Panel3)
        Me.tabArchive.Location = New System.Drawing.Point(4, 24)
        Me.tabArchive.Name = "tabArchive"
        Me.tabArchive.Padding = New System.Windows.Forms.Padding(4)
        Me.tabArchive.Size = New System.Drawing.Size(608, 414)
        Me.tabArchive.TabIndex = 2
        Me.tabArchive.Text = " Архив документов "
        '
        'ctlArchiveGrid
        '
        Me.ctlArchiveGrid.BackgroundColor = System.Drawing.SystemColors.Window
        Me.ctlArchiveGrid.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ctlArchiveGrid.CaptionBackColor = System.Drawing.SystemColors.Control
        Me.ctlArchiveGrid.CaptionVisible = False
        Me.ctlArchiveGrid.DataMember = ""
        Me.ctlArchiveGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlArchiveGrid.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.ctlArchiveGrid.Location = New System.Drawing.Point(4, 32)
        Me.ctlArchiveGrid.Name = "ctlArchiveGrid"
        Me.ctlArchiveGrid.ParentRowsVisible = False
        Me.ctlArchiveGrid.ReadOnly = True
        Me.ctlArchiveGrid.RowHeaderWidth = 10
        Me.ctlArchiveGrid.SelectionBackColor = System.Drawing.SystemColors.Control
        Me.ctlArchiveGrid.Size = New System.Drawing.Size(600, 378)
        Me.ctlArchiveGrid.TabIndex = 7
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.ctlToolBar)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel3.Location = New System.Drawing.Point(4, 4)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(600, 28)
        Me.Panel3.TabIndex = 8
        '
        'ctlToolBar
        '
        Me.ctlToolBar.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
        Me.ctlToolBar.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.btnOpenDocument, Me.btnDeleteDocument, Me.btnRenameDocument, Me.ToolBarButton4, Me.btnCreateMailOut, Me.ToolBarButton6, Me.btnCopyDocument, Me.ToolBarButton8, Me.btnRefresh, Me.btnSort})
        Me.ctlToolBar.ButtonSize = New System.Drawing.Size(20, 20)
        Me.ctlToolBar.Divider = False
        Me.ctlToolBar.DropDownArrows = True
        Me.ctlToolBar.Location = New System.Drawing.Point(0, 0)
        Me.ctlToolBar.Name = "ctlToolBar"
        Me.ctlToolBar.ShowToolTips = True
        Me.ctlToolBar.Size = New System.Drawing.Size(600, 26)
        Me.ctlToolBar.TabIndex = 2
        Me.ctlToolBar.Wrappable = False
        '
        'btnOpenDocument
        '
        Me.btnOpenDocument.ImageIndex = 2
        Me.btnOpenDocument.Name = "btnOpenDocument"
        Me.btnOpenDocument.Tag = "OpenDocument"
        Me.btnOpenDocument.ToolTipText = "Открыть документ"
        '
        'btnDeleteDocument
        '
        Me.btnDeleteDocument.ImageIndex = 3
        Me.btnDeleteDocument.Name = "btnDeleteDocument"
        Me.btnDeleteDocument.Tag = "DeleteDocument"
        Me.btnDeleteDocument.ToolTipText = "Удалить документ"
        '
        'btnRenameDocument
        '
        Me.btnRenameDocument.ImageIndex = 6
        Me.btnRenameDocument.Name = "btnRenameDocument"
        Me.btnRenameDocument.Tag = "RenameDocument"
        Me.btnRenameDocument.ToolTipText = "Переименовать документ"
        '
        'ToolBarButton4
        '
        Me.ToolBarButton4.Name = "ToolBarButton4"
        Me.ToolBarButton4.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'btnCreateMailOut
        '
        Me.btnCreateMailOut.ImageIndex = 4
        Me.btnCreateMailOut.Name = "btnCreateMailOut"
        Me.btnCreateMailOut.Tag = "CreateMailOut"
        Me.btnCreateMailOut.ToolTipText = "Создать запись в делопроизводстве"
        '
        'ToolBarButton6
        '
        Me.ToolBarButton6.Name = "ToolBarButton6"
        Me.ToolBarButton6.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'btnCopyDocument
        '
        Me.btnCopyDocument.ImageIndex = 5
        Me.btnCopyDocument.Name = "btnCopyDocument"
        Me.btnCopyDocument.Tag = "CopyDocument"
        Me.btnCopyDocument.ToolTipText = "Скопировать документ в файловое хранилище"
        '
        'ToolBarButton8
        '
        Me.ToolBarButton8.Name = "ToolBarButton8"
        Me.ToolBarButton8.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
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
        'tabReport
        '
        Me.tabReport.Controls.Add(Me.Panel26)
        Me.tabReport.Controls.Add(Me.Panel24)
        Me.tabReport.Location = New System.Drawing.Point(4, 24)
        Me.tabReport.Name = "tabReport"
        Me.tabReport.Size = New System.Drawing.Size(608, 414)
        Me.tabReport.TabIndex = 4
        Me.tabReport.Text = " Отчет мероприятия "
        '
        'Panel26
        '
        Me.Panel26.Controls.Add(Me.Panel29)
        Me.Panel26.Controls.Add(Me.Panel28)
        Me.Panel26.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel26.Location = New System.Drawing.Point(0, 45)
        Me.Panel26.Name = "Panel26"
        Me.Panel26.Padding = New System.Windows.Forms.Padding(5, 0, 5, 5)
        Me.Panel26.Size = New System.Drawing.Size(608, 369)
        Me.Panel26.TabIndex = 2
        '
        'Panel29
        '
        Me.Panel29.Controls.Add(Me.txtActionReport)
        Me.Panel29.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel29.Location = New System.Drawing.Point(93, 0)
        Me.Panel29.Name = "Panel29"
        Me.Panel29.Size = New System.Drawing.Size(510, 364)
        Me.Panel29.TabIndex = 1
        '
        'txtActionReport
        '
        Me.txtActionReport.AcceptsReturn = True
        Me.txtActionReport.AcceptsTab = True
        Me.txtActionReport.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtActionReport.Location = New System.Drawing.Point(0, 0)
        Me.txtActionReport.MaxLength = 65535
        Me.txtActionReport.Multiline = True
        Me.txtActionReport.Name = "txtActionReport"
        Me.txtActionReport.ReadOnly = True
        Me.txtActionReport.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtActionReport.Size = New System.Drawing.Size(510, 364)
        Me.txtActionReport.TabIndex = 7
        Me.txtActionReport.TabStop = False
        Me.txtActionReport.Text = ""
        '
        'Panel28
        '
        Me.Panel28.Controls.Add(Me.Label10)
        Me.Panel28.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel28.Location = New System.Drawing.Point(5, 0)
        Me.Panel28.Name = "Panel28"
        Me.Panel28.Size = New System.Drawing.Size(88, 364)
        Me.Panel28.TabIndex = 0
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label10.Location = New System.Drawing.Point(36, 7)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(46, 13)
        Me.Label10.TabIndex = 0
        Me.Label10.Text = "Отчет:"
        '
        'Panel24
        '
        Me.Panel24.Controls.Add(Me.dpDate_Done)
        Me.Panel24.Controls.Add(Me.txtDate_Done)
        Me.Panel24.Controls.Add(Me.Label3)
        Me.Panel24.Controls.Add(Me.Panel27)
        Me.Panel24.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel24.Location = New System.Drawing.Point(0, 0)
        Me.Panel24.Name = "Panel24"
        Me.Panel24.Padding = New System.Windows.Forms.Padding(5, 5, 5, 0)
        Me.Panel24.Size = New System.Drawing.Size(608, 45)
        Me.Panel24.TabIndex = 1
        '
        'dpDate_Done
        '
        Me.dpDate_Done.DateFormat = GALRIRIX.GARTARO.Common.Util.DateFormat.DD_MM_YYYY
        Me.dpDate_Done.Location = New System.Drawing.Point(302, 15)
        Me.dpDate_Done.Name = "dpDate_Done"
        Me.dpDate_Done.Size = New System.Drawing.Size(16, 16)
        Me.dpDate_Done.TabIndex = 2
        '
        'txtDate_Done
        '
        Me.txtDate_Done.Location = New System.Drawing.Point(200, 13)
        Me.txtDate_Done.Name = "txtDate_Done"
        Me.txtDate_Done.Size = New System.Drawing.Size(96, 21)
        Me.txtDate_Done.TabIndex = 1
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label3.Location = New System.Drawing.Point(96, 16)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(102, 13)
        Me.Label3.TabIndex = 17
        Me.Label3.Text = "Дата исполнения: "
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel27
        '
        Me.Panel27.Controls.Add(Me.chkDoneClone)
        Me.Panel27.Controls.Add(Me.Label9)
        Me.Panel27.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel27.Location = New System.Drawing.Point(451, 5)
        Me.Panel27.Name = "Panel27"
        Me.Panel27.Size = New System.Drawing.Size(152, 40)
        Me.Panel27.TabIndex = 3
        '
        'chkDoneClone
        '
        Me.chkDoneClone.AutoSize = True
        Me.chkDoneClone.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkDoneClone.Location = New System.Drawing.Point(71, 9)
        Me.chkDoneClone.Name = "chkDoneClone"
        Me.chkDoneClone.Size = New System.Drawing.Size(76, 18)
        Me.chkDoneClone.TabIndex = 4
        Me.chkDoneClone.Text = "Сделано"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label9.Location = New System.Drawing.Point(11, 11)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(54, 13)
        Me.Label9.TabIndex = 5
        Me.Label9.Text = "Статус: "
        '
        'tabRecommendation
        '
        Me.tabRecommendation.Controls.Add(Me.txtRecomendation)
        Me.tabRecommendation.Location = New System.Drawing.Point(4, 24)
        Me.tabRecommendation.Name = "tabRecommendation"
        Me.tabRecommendation.Padding = New System.Windows.Forms.Padding(4)
        Me.tabRecommendation.Size = New System.Drawing.Size(608, 414)
        Me.tabRecommendation.TabIndex = 3
        Me.tabRecommendation.Text = " Рекомендации "
        '
        'txtRecomendation
        '
        Me.txtRecomendation.AcceptsReturn = True
        Me.txtRecomendation.AcceptsTab = True
        Me.txtRecomendation.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtRecomendation.Location = New System.Drawing.Point(4, 4)
        Me.txtRecomendation.Multiline = True
        Me.txtRecomendation.Name = "txtRecomendation"
        Me.txtRecomendation.ReadOnly = True
        Me.txtRecomendation.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtRecomendation.Size = New System.Drawing.Size(600, 406)
        Me.txtRecomendation.TabIndex = 1
        Me.txtRecomendation.TabStop = False
        '
        'tipValidation
        '
        Me.tipValidation.AutoPopDelay = 5000
        Me.tipValidation.InitialDelay = 500
        Me.tipValidation.ReshowDelay = 500
        '
        'FormActionProps
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.btnOk
        Me.ClientSize = New System.Drawing.Size(624, 486)
        Me.Controls.Add(Me.tabProps)
        Me.Controls.Add(Me.Panel1)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(500, 400)
        Me.Name = "FormActionProps"
        Me.Padding = New System.Windows.Forms.Padding(4)
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Мероприятие"
        Me.Panel1.ResumeLayout(False)
        Me.Panel7.ResumeLayout(False)
        Me.Panel7.PerformLayout()
        Me.tabProps.ResumeLayout(False)
        Me.tabDoc.ResumeLayout(False)
        Me.pnlParams.ResumeLayout(False)
        Me.PanelDocs.ResumeLayout(False)
        Me.PanelDocs.PerformLayout()
        Me.flPanelDocsParams.ResumeLayout(False)
        Me.flPanelDocsParams.PerformLayout()
        Me.tabGeneral.ResumeLayout(False)
        Me.Panel8.ResumeLayout(False)
        Me.Panel10.ResumeLayout(False)
        Me.Panel12.ResumeLayout(False)
        Me.Panel18.ResumeLayout(False)
        Me.Panel18.PerformLayout()
        Me.Panel17.ResumeLayout(False)
        Me.Panel17.PerformLayout()
        Me.Panel13.ResumeLayout(False)
        Me.Panel20.ResumeLayout(False)
        Me.Panel20.PerformLayout()
        Me.Panel19.ResumeLayout(False)
        Me.Panel19.PerformLayout()
        Me.Panel11.ResumeLayout(False)
        Me.Panel15.ResumeLayout(False)
        Me.Panel15.PerformLayout()
        Me.Panel16.ResumeLayout(False)
        Me.Panel16.PerformLayout()
        Me.Panel14.ResumeLayout(False)
        Me.Panel14.PerformLayout()
        Me.Panel9.ResumeLayout(False)
        Me.Panel9.PerformLayout()
        Me.tabArchive.ResumeLayout(False)
        CType(Me.ctlArchiveGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.tabReport.ResumeLayout(False)
        Me.Panel26.ResumeLayout(False)
        Me.Panel29.ResumeLayout(False)
        Me.Panel29.PerformLayout()
        Me.Panel28.ResumeLayout(False)
        Me.Panel28.PerformLayout()
        Me.Panel24.ResumeLayout(False)
        Me.Panel24.PerformLayout()
        Me.Panel27.ResumeLayout(False)
        Me.Panel27.PerformLayout()
        Me.tabRecommendation.ResumeLayout(False)
        Me.tabRecommendation.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
