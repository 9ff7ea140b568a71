Namespace Lookup.StandartLookup
    Partial Class FormLookup
        Inherits BaseLookupForm

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso Not (components Is Nothing) Then
                components.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

        Private components As System.ComponentModel.IContainer

        ''' <summary>
        ''' Required method for Designer support - do not modify
        ''' the contents of this method with the code editor.
        ''' </summary>
        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container()
            Me.btnOk = New System.Windows.Forms.Button()
            Me.pnl = New System.Windows.Forms.Panel()
            Me.lnkCreate = New System.Windows.Forms.LinkLabel()
            Me.pictureBoxIndicator = New System.Windows.Forms.PictureBox()
            Me.splitContainer = New System.Windows.Forms.SplitContainer()
            Me.labelHelp = New System.Windows.Forms.Label()
            Me.ge = New GALRIRIX.GARTARO.UIBase.Lookup.LookupXceedControl()
            Me.listBoxPreview = New System.Windows.Forms.ListBox()
            Me.basementPanelSearch = New System.Windows.Forms.Panel()
            Me.labelLeftParenthesisIndicator = New System.Windows.Forms.Label()
            Me.labelRightParenthesisIndicator = New System.Windows.Forms.Label()
            Me.linkLabelFilters = New System.Windows.Forms.LinkLabel()
            Me.checkBoxAnalyticsEnable = New System.Windows.Forms.CheckBox()
            Me.labelTitleFilter = New System.Windows.Forms.Label()
            Me.carrierPanelSearch = New System.Windows.Forms.Panel()
            Me.pictureBoxSearchIcon = New System.Windows.Forms.PictureBox()
            Me.ContentViewToolbar = New Xceed.SmartUI.Controls.ToolBar.SmartToolBar(Me.components)
            Me.listBoxFilters = New System.Windows.Forms.ListBox()
            Me.pnl.SuspendLayout()
            CType(Me.pictureBoxIndicator, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.splitContainer.Panel1.SuspendLayout()
            Me.splitContainer.Panel2.SuspendLayout()
            Me.splitContainer.SuspendLayout()
            Me.basementPanelSearch.SuspendLayout()
            Me.carrierPanelSearch.SuspendLayout()
            CType(Me.pictureBoxSearchIcon, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.ContentViewToolbar, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout()
            '
            'btnOk
            '
            Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.btnOk.AutoSize = True
            Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.btnOk.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
            Me.btnOk.Location = New System.Drawing.Point(608, 8)
            Me.btnOk.Margin = New System.Windows.Forms.Padding(20, 3, 20, 3)
            Me.btnOk.Name = "btnOk"
            Me.btnOk.Size = New System.Drawing.Size(90, 32)
            Me.btnOk.TabIndex = 10
            Me.btnOk.Text = "Выбрать"
            '
            'pnl
            '
            Me.pnl.BackColor = System.Drawing.SystemColors.Control
            Me.pnl.Controls.Add(Me.lnkCreate)
            Me.pnl.Controls.Add(Me.btnOk)
            Me.pnl.Dock = System.Windows.Forms.DockStyle.Bottom
            Me.pnl.Location = New System.Drawing.Point(0, 494)
            Me.pnl.Name = "pnl"
            Me.pnl.Size = New System.Drawing.Size(713, 46)
            Me.pnl.TabIndex = 0
            '
            'lnkCreate
            '
            Me.lnkCreate.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.lnkCreate.AutoSize = True
            Me.lnkCreate.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
            Me.lnkCreate.LinkColor = System.Drawing.Color.Blue
            Me.lnkCreate.Location = New System.Drawing.Point(506, 14)
            Me.lnkCreate.Name = "lnkCreate"
            Me.lnkCreate.Size = New System.Drawing.Size(79, 18)
            Me.lnkCreate.TabIndex = 13
            Me.lnkCreate.TabStop = True
            Me.lnkCreate.Text = "Создать..."
            '
            'pictureBoxIndicator
            '
            Me.pictureBoxIndicator.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.pictureBoxIndicator.BackColor = System.Drawing.Color.Transparent
            Me.pictureBoxIndicator.Location = New System.Drawing.Point(607, 60)
            Me.pictureBoxIndicator.Name = "pictureBoxIndicator"
            Me.pictureBoxIndicator.Size = New System.Drawing.Size(10, 10)
            Me.pictureBoxIndicator.TabIndex = 11
            Me.pictureBoxIndicator.TabStop = False
            '
            'splitContainer
            '
            Me.splitContainer.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.splitContainer.BackColor = System.Drawing.SystemColors.Control
            Me.splitContainer.Location = New System.Drawing.Point(0, 85)
            Me.splitContainer.Name = "splitContainer"
            '
            'splitContainer.Panel1
            '
            Me.splitContainer.Panel1.BackColor = System.Drawing.Color.White
            Me.splitContainer.Panel1.Controls.Add(Me.labelHelp)
            Me.splitContainer.Panel1.Controls.Add(Me.ge)
            '
            'splitContainer.Panel2
            '
            Me.splitContainer.Panel2.AutoScroll = True
            Me.splitContainer.Panel2.BackColor = System.Drawing.Color.WhiteSmoke
            Me.splitContainer.Panel2.Controls.Add(Me.listBoxPreview)
            Me.splitContainer.Size = New System.Drawing.Size(713, 409)
            Me.splitContainer.SplitterDistance = 446
            Me.splitContainer.SplitterWidth = 1
            Me.splitContainer.TabIndex = 0
            '
            'labelHelp
            '
            Me.labelHelp.Dock = System.Windows.Forms.DockStyle.Fill
            Me.labelHelp.Font = New System.Drawing.Font("Tahoma", 20.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
            Me.labelHelp.Location = New System.Drawing.Point(0, 0)
            Me.labelHelp.Name = "labelHelp"
            Me.labelHelp.Size = New System.Drawing.Size(446, 409)
            Me.labelHelp.TabIndex = 5
            Me.labelHelp.Text = "labelHelp"
            Me.labelHelp.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
            '
            'ge
            '
            Me.ge.BackColor = System.Drawing.SystemColors.Control
            Me.ge.Dock = System.Windows.Forms.DockStyle.Fill
            Me.ge.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
            Me.ge.ForeColor = System.Drawing.SystemColors.Control
            Me.ge.Location = New System.Drawing.Point(0, 0)
            Me.ge.Name = "ContentViewGrid"
            Me.ge.Size = New System.Drawing.Size(446, 409)
            Me.ge.TabIndex = 3
            '
            'listBoxPreview
            '
            Me.listBoxPreview.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.listBoxPreview.BackColor = System.Drawing.Color.WhiteSmoke
            Me.listBoxPreview.BorderStyle = System.Windows.Forms.BorderStyle.None
            Me.listBoxPreview.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
            Me.listBoxPreview.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
            Me.listBoxPreview.ItemHeight = 16
            Me.listBoxPreview.Location = New System.Drawing.Point(17, 20)
            Me.listBoxPreview.MinimumSize = New System.Drawing.Size(10, 10)
            Me.listBoxPreview.Name = "listBoxPreview"
            Me.listBoxPreview.SelectionMode = System.Windows.Forms.SelectionMode.None
            Me.listBoxPreview.Size = New System.Drawing.Size(232, 96)
            Me.listBoxPreview.TabIndex = 2
            Me.listBoxPreview.TabStop = False
            '
            'basementPanelSearch
            '
            Me.basementPanelSearch.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.basementPanelSearch.BackColor = System.Drawing.SystemColors.Control
            Me.basementPanelSearch.Controls.Add(Me.labelLeftParenthesisIndicator)
            Me.basementPanelSearch.Controls.Add(Me.labelRightParenthesisIndicator)
            Me.basementPanelSearch.Controls.Add(Me.linkLabelFilters)
            Me.basementPanelSearch.Controls.Add(Me.checkBoxAnalyticsEnable)
            Me.basementPanelSearch.Controls.Add(Me.labelTitleFilter)
            Me.basementPanelSearch.Controls.Add(Me.pictureBoxIndicator)
            Me.basementPanelSearch.Controls.Add(Me.carrierPanelSearch)
            Me.basementPanelSearch.ForeColor = System.Drawing.SystemColors.Control
            Me.basementPanelSearch.Location = New System.Drawing.Point(0, 0)
            Me.basementPanelSearch.Name = "basementPanelSearch"
            Me.basementPanelSearch.Size = New System.Drawing.Size(713, 83)
            Me.basementPanelSearch.TabIndex = 6
            '
            'labelLeftParenthesisIndicator
            '
            Me.labelLeftParenthesisIndicator.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.labelLeftParenthesisIndicator.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.labelLeftParenthesisIndicator.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
            Me.labelLeftParenthesisIndicator.ForeColor = System.Drawing.Color.DimGray
            Me.labelLeftParenthesisIndicator.Location = New System.Drawing.Point(597, 57)
            Me.labelLeftParenthesisIndicator.Name = "labelLeftParenthesisIndicator"
            Me.labelLeftParenthesisIndicator.Size = New System.Drawing.Size(10, 19)
            Me.labelLeftParenthesisIndicator.TabIndex = 16
            Me.labelLeftParenthesisIndicator.Text = "("
            Me.labelLeftParenthesisIndicator.TextAlign = System.Drawing.ContentAlignment.MiddleRight
            '
            'labelRightParenthesisIndicator
            '
            Me.labelRightParenthesisIndicator.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.labelRightParenthesisIndicator.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.labelRightParenthesisIndicator.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
            Me.labelRightParenthesisIndicator.ForeColor = System.Drawing.Color.DimGray
            Me.labelRightParenthesisIndicator.Location = New System.Drawing.Point(617, 57)
            Me.labelRightParenthesisIndicator.Name = "labelRightParenthesisIndicator"
            Me.labelRightParenthesisIndicator.Size = New System.Drawing.Size(10, 17)
            Me.labelRightParenthesisIndicator.TabIndex = 15
            Me.labelRightParenthesisIndicator.Text = ")"
            Me.labelRightParenthesisIndicator.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            '
            'linkLabelFilters
            '
            Me.linkLabelFilters.AutoSize = True
            Me.linkLabelFilters.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
            Me.linkLabelFilters.ForeColor = System.Drawing.Color.Blue
            Me.linkLabelFilters.Location = New System.Drawing.Point(183, 56)
            Me.linkLabelFilters.Name = "linkLabelFilters"
            Me.linkLabelFilters.Size = New System.Drawing.Size(85, 15)
            Me.linkLabelFilters.TabIndex = 14
            Me.linkLabelFilters.TabStop = True
            Me.linkLabelFilters.Text = "linkLabelFilters" & Global.Microsoft.VisualBasic.ChrW(128) & Global.Microsoft.VisualBasic.ChrW(128) & Global.Microsoft.VisualBasic.ChrW(128) & Global.Microsoft.VisualBasic.ChrW(128) & Global.Microsoft.VisualBasic.ChrW(128)
            '
            'checkBoxAnalyticsEnable
            '
            Me.checkBoxAnalyticsEnable.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.checkBoxAnalyticsEnable.AutoSize = True
            Me.checkBoxAnalyticsEnable.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
            Me.checkBoxAnalyticsEnable.ForeColor = System.Drawing.Color.DimGray
            Me.checkBoxAnalyticsEnable.Location = New System.Drawing.Point(518, 56)
            Me.checkBoxAnalyticsEnable.Margin = New System.Windows.Forms.Padding(0)
            Me.checkBoxAnalyticsEnable.Name = "checkBoxAnalyticsEnable"
            Me.checkBoxAnalyticsEnable.Size = New System.Drawing.Size(86, 18)
            Me.checkBoxAnalyticsEnable.TabIndex = 12
            Me.checkBoxAnalyticsEnable.Text = "Аналитикс"
            Me.checkBoxAnalyticsEnable.UseVisualStyleBackColor = True
            '
            'labelTitleFilter
            '
            Me.labelTitleFilter.AutoSize = True
            Me.labelTitleFilter.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
            Me.labelTitleFilter.ForeColor = System.Drawing.Color.DimGray
            Me.labelTitleFilter.Location = New System.Drawing.Point(31, 57)
            Me.labelTitleFilter.Name = "labelTitleFilter"
            Me.labelTitleFilter.Size = New System.Drawing.Size(146, 14)
            Me.labelTitleFilter.TabIndex = 7
            Me.labelTitleFilter.Text = "Поиск производится по:"
            '
            'carrierPanelSearch
            '
            Me.carrierPanelSearch.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.carrierPanelSearch.BackColor = System.Drawing.Color.White
            Me.carrierPanelSearch.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            Me.carrierPanelSearch.Controls.Add(Me.pictureBoxSearchIcon)
            Me.carrierPanelSearch.Controls.Add(Me.ContentViewToolbar)
            Me.carrierPanelSearch.Location = New System.Drawing.Point(18, 17)
            Me.carrierPanelSearch.Margin = New System.Windows.Forms.Padding(18)
            Me.carrierPanelSearch.Name = "carrierPanelSearch"
            Me.carrierPanelSearch.Size = New System.Drawing.Size(680, 34)
            Me.carrierPanelSearch.TabIndex = 5
            '
            'pictureBoxSearchIcon
            '
            Me.pictureBoxSearchIcon.AccessibleRole = System.Windows.Forms.AccessibleRole.None
            Me.pictureBoxSearchIcon.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.pictureBoxSearchIcon.BackColor = System.Drawing.Color.Transparent
            Me.pictureBoxSearchIcon.Location = New System.Drawing.Point(605, -1)
            Me.pictureBoxSearchIcon.Name = "pictureBoxSearchIcon"
            Me.pictureBoxSearchIcon.Size = New System.Drawing.Size(82, 33)
            Me.pictureBoxSearchIcon.TabIndex = 1
            Me.pictureBoxSearchIcon.TabStop = False
            '
            'ContentViewToolbar
            '
            Me.ContentViewToolbar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.ContentViewToolbar.BackColor = System.Drawing.Color.White
            Me.ContentViewToolbar.Dock = System.Windows.Forms.DockStyle.None
            Me.ContentViewToolbar.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
            Me.ContentViewToolbar.Location = New System.Drawing.Point(0, 0)
            Me.ContentViewToolbar.Name = "ContentViewToolbar"
            Me.ContentViewToolbar.Size = New System.Drawing.Size(678, 26)
            Me.ContentViewToolbar.TabIndex = 0
            Me.ContentViewToolbar.TabStop = True
            Me.ContentViewToolbar.Text = "ContentViewToolbar"
            '
            'listBoxFilters
            '
            Me.listBoxFilters.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
            Me.listBoxFilters.FormattingEnabled = True
            Me.listBoxFilters.ItemHeight = 14
            Me.listBoxFilters.Location = New System.Drawing.Point(185, 70)
            Me.listBoxFilters.Name = "listBoxFilters"
            Me.listBoxFilters.Size = New System.Drawing.Size(120, 4)
            Me.listBoxFilters.TabIndex = 6
            Me.listBoxFilters.Visible = False
            '
            'FormLookup
            '
            Me.AcceptButton = Me.btnOk
            Me.BackColor = System.Drawing.Color.LightGray
            Me.ClientSize = New System.Drawing.Size(713, 540)
            Me.Controls.Add(Me.listBoxFilters)
            Me.Controls.Add(Me.basementPanelSearch)
            Me.Controls.Add(Me.splitContainer)
            Me.Controls.Add(Me.pnl)
            Me.Font = New System.Drawing.Font("Tahoma", 8.25!)
            Me.KeyPreview = True
            Me.MinimizeBox = False
            Me.MinimumSize = New System.Drawing.Size(550, 550)
            Me.Name = "FormLookup"
            Me.ShowIcon = False
            Me.ShowInTaskbar = False
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            Me.Text = "Выбор…"
            Me.pnl.ResumeLayout(False)
            Me.pnl.PerformLayout()
            CType(Me.pictureBoxIndicator, System.ComponentModel.ISupportInitialize).EndInit()
            Me.splitContainer.Panel1.ResumeLayout(False)
            Me.splitContainer.Panel2.ResumeLayout(False)
            Me.splitContainer.ResumeLayout(False)
            Me.basementPanelSearch.ResumeLayout(False)
            Me.basementPanelSearch.PerformLayout()
            Me.carrierPanelSearch.ResumeLayout(False)
            CType(Me.pictureBoxSearchIcon, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.ContentViewToolbar, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)

        End Sub
        Friend WithEvents pictureBoxIndicator As PictureBox
        Friend WithEvents basementPanelSearch As Panel
        Friend WithEvents lnkCreate As LinkLabel
        Friend WithEvents pictureBoxSearchIcon As PictureBox
        Friend WithEvents carrierPanelSearch As Panel
        Friend WithEvents ContentViewToolbar As Xceed.SmartUI.Controls.ToolBar.SmartToolBar
        Friend WithEvents listBoxPreview As ListBox
        Friend WithEvents labelHelp As Label
        Friend WithEvents checkBoxAnalyticsEnable As CheckBox
        Friend WithEvents labelTitleFilter As Label
        Friend WithEvents listBoxFilters As ListBox
        Friend WithEvents linkLabelFilters As LinkLabel
        Friend WithEvents labelLeftParenthesisIndicator As Label
        Friend WithEvents labelRightParenthesisIndicator As Label
        Friend WithEvents btnOk As System.Windows.Forms.Button
        Friend WithEvents pnl As System.Windows.Forms.Panel
        Friend ge As GALRIRIX.GARTARO.UIBase.Lookup.LookupXceedControl
        Friend WithEvents splitContainer As System.Windows.Forms.SplitContainer
    End Class
End Namespace
