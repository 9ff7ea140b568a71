Partial Class MainForm
    Inherits System.Windows.Forms.Form

#Region "Disposing"
    ' Освобождение занятых классом ресурсов.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Освобождаем используемые контейнеры.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If

        ' Освобождение ресурсов базового класса.
        MyBase.Dispose(disposing)
    End Sub

#End Region

    ' Контейнер компонентов.
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents ctlLeftPanel As System.Windows.Forms.Panel
    Friend WithEvents cltStatus As System.Windows.Forms.StatusBar
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents btnFilterApply As System.Windows.Forms.Button
    Friend WithEvents btnFilterReset As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents cmbFilterRegion As System.Windows.Forms.ComboBox
    Friend WithEvents cmbFilterSubRegion As System.Windows.Forms.ComboBox
    Friend WithEvents txtFilterName As System.Windows.Forms.TextBox
    Friend WithEvents txtFilterIndex As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents btnNew As System.Windows.Forms.Button
    Friend WithEvents btnEdit As System.Windows.Forms.Button
    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents ContextMenu1 As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuSettlementNew As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSettlementProps As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSettlementDelete As System.Windows.Forms.MenuItem
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents ctlGrid As SelectableGrid
    Friend WithEvents splitter As System.Windows.Forms.Splitter

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.ctlLeftPanel = New System.Windows.Forms.Panel
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.txtFilterName = New System.Windows.Forms.TextBox
        Me.cmbFilterRegion = New System.Windows.Forms.ComboBox
        Me.btnFilterApply = New System.Windows.Forms.Button
        Me.btnFilterReset = New System.Windows.Forms.Button
        Me.cmbFilterSubRegion = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtFilterIndex = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.btnDelete = New System.Windows.Forms.Button
        Me.btnEdit = New System.Windows.Forms.Button
        Me.btnNew = New System.Windows.Forms.Button
        Me.cltStatus = New System.Windows.Forms.StatusBar
        Me.ContextMenu1 = New System.Windows.Forms.ContextMenu
        Me.mnuSettlementNew = New System.Windows.Forms.MenuItem
        Me.mnuSettlementProps = New System.Windows.Forms.MenuItem
        Me.mnuSettlementDelete = New System.Windows.Forms.MenuItem
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.ctlGrid = New SelectableGrid
        Me.splitter = New System.Windows.Forms.Splitter
        Me.ctlLeftPanel.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.ctlGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ctlLeftPanel
        '
        Me.ctlLeftPanel.BackColor = System.Drawing.SystemColors.Control
        Me.ctlLeftPanel.Controls.Add(Me.GroupBox1)
        Me.ctlLeftPanel.Controls.Add(Me.Panel2)
        Me.ctlLeftPanel.Controls.Add(Me.GroupBox2)
        Me.ctlLeftPanel.Dock = System.Windows.Forms.DockStyle.Left
        Me.ctlLeftPanel.DockPadding.All = 8
        Me.ctlLeftPanel.Location = New System.Drawing.Point(0, 0)
        Me.ctlLeftPanel.Name = "ctlLeftPanel"
        Me.ctlLeftPanel.Size = New System.Drawing.Size(240, 560)
        Me.ctlLeftPanel.TabIndex = 0
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.txtFilterName)
        Me.GroupBox1.Controls.Add(Me.cmbFilterRegion)
        Me.GroupBox1.Controls.Add(Me.btnFilterApply)
        Me.GroupBox1.Controls.Add(Me.btnFilterReset)
        Me.GroupBox1.Controls.Add(Me.cmbFilterSubRegion)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.txtFilterIndex)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox1.Location = New System.Drawing.Point(8, 128)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(224, 256)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Поиск / фильтр"
        '
        'txtFilterName
        '
        Me.txtFilterName.Location = New System.Drawing.Point(12, 124)
        Me.txtFilterName.MaxLength = 60
        Me.txtFilterName.Name = "txtFilterName"
        Me.txtFilterName.Size = New System.Drawing.Size(200, 21)
        Me.txtFilterName.TabIndex = 4
        Me.txtFilterName.Text = ""
        '
        'cmbFilterRegion
        '
        Me.cmbFilterRegion.Location = New System.Drawing.Point(12, 36)
        Me.cmbFilterRegion.MaxLength = 41
        Me.cmbFilterRegion.Name = "cmbFilterRegion"
        Me.cmbFilterRegion.Size = New System.Drawing.Size(200, 21)
        Me.cmbFilterRegion.TabIndex = 3
        '
        'btnFilterApply
        '
        Me.btnFilterApply.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnFilterApply.Location = New System.Drawing.Point(12, 216)
        Me.btnFilterApply.Name = "btnFilterApply"
        Me.btnFilterApply.Size = New System.Drawing.Size(96, 23)
        Me.btnFilterApply.TabIndex = 1
        Me.btnFilterApply.Text = "Найти"
        '
        'btnFilterReset
        '
        Me.btnFilterReset.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnFilterReset.Location = New System.Drawing.Point(116, 216)
        Me.btnFilterReset.Name = "btnFilterReset"
        Me.btnFilterReset.Size = New System.Drawing.Size(96, 23)
        Me.btnFilterReset.TabIndex = 1
        Me.btnFilterReset.Text = "Сбросить"
        '
        'cmbFilterSubRegion
        '
        Me.cmbFilterSubRegion.Location = New System.Drawing.Point(12, 80)
        Me.cmbFilterSubRegion.MaxLength = 36
        Me.cmbFilterSubRegion.Name = "cmbFilterSubRegion"
        Me.cmbFilterSubRegion.Size = New System.Drawing.Size(200, 21)
        Me.cmbFilterSubRegion.TabIndex = 3
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(111, 17)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Субъект РФ, регион:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 64)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(39, 17)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Район:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 108)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(105, 17)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Населенный пункт:"
        '
        'txtFilterIndex
        '
        Me.txtFilterIndex.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtFilterIndex.Location = New System.Drawing.Point(12, 168)
        Me.txtFilterIndex.MaxLength = 6
        Me.txtFilterIndex.Name = "txtFilterIndex"
        Me.txtFilterIndex.Size = New System.Drawing.Size(72, 21)
        Me.txtFilterIndex.TabIndex = 4
        Me.txtFilterIndex.Text = ""
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 152)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(99, 17)
        Me.Label4.TabIndex = 2
        Me.Label4.Text = "Почтовый индекс:"
        '
        'Panel2
        '
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel2.Location = New System.Drawing.Point(8, 120)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(224, 8)
        Me.Panel2.TabIndex = 4
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.btnDelete)
        Me.GroupBox2.Controls.Add(Me.btnEdit)
        Me.GroupBox2.Controls.Add(Me.btnNew)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox2.Location = New System.Drawing.Point(8, 8)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(224, 112)
        Me.GroupBox2.TabIndex = 3
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Список"
        '
        'btnDelete
        '
        Me.btnDelete.Enabled = False
        Me.btnDelete.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnDelete.Location = New System.Drawing.Point(16, 76)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(192, 23)
        Me.btnDelete.TabIndex = 5
        Me.btnDelete.Text = "Удалить"
        '
        'btnEdit
        '
        Me.btnEdit.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnEdit.Location = New System.Drawing.Point(16, 48)
        Me.btnEdit.Name = "btnEdit"
        Me.btnEdit.Size = New System.Drawing.Size(192, 23)
        Me.btnEdit.TabIndex = 4
        Me.btnEdit.Text = "Редактировать"
        '
        'btnNew
        '
        Me.btnNew.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnNew.Location = New System.Drawing.Point(16, 20)
        Me.btnNew.Name = "btnNew"
        Me.btnNew.Size = New System.Drawing.Size(192, 23)
        Me.btnNew.TabIndex = 3
        Me.btnNew.Text = "Новая запись…"
        '
        'cltStatus
        '
        Me.cltStatus.Location = New System.Drawing.Point(0, 560)
        Me.cltStatus.Name = "cltStatus"
        Me.cltStatus.Size = New System.Drawing.Size(868, 22)
        Me.cltStatus.TabIndex = 1
        '
        'ContextMenu1
        '
        Me.ContextMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuSettlementNew, Me.mnuSettlementProps, Me.mnuSettlementDelete})
        '
        'mnuSettlementNew
        '
        Me.mnuSettlementNew.Index = 0
        Me.mnuSettlementNew.Text = "Новая запись…"
        '
        'mnuSettlementProps
        '
        Me.mnuSettlementProps.DefaultItem = True
        Me.mnuSettlementProps.Index = 1
        Me.mnuSettlementProps.Text = "Редактировать"
        '
        'mnuSettlementDelete
        '
        Me.mnuSettlementDelete.Index = 2
        Me.mnuSettlementDelete.Text = "Удалить"
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.ctlGrid)
        Me.Panel1.Location = New System.Drawing.Point(244, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(624, 560)
        Me.Panel1.TabIndex = 3
        '
        'ctlGrid
        '
        Me.ctlGrid.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.ctlGrid.BackgroundColor = System.Drawing.SystemColors.Window
        Me.ctlGrid.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ctlGrid.CaptionBackColor = System.Drawing.SystemColors.Control
        Me.ctlGrid.CaptionForeColor = System.Drawing.SystemColors.ControlText
        Me.ctlGrid.ContextMenu = Me.ContextMenu1
        Me.ctlGrid.DataMember = ""
        Me.ctlGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlGrid.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.ctlGrid.Location = New System.Drawing.Point(0, 0)
        Me.ctlGrid.Name = "ctlGrid"
        Me.ctlGrid.ReadOnly = True
        Me.ctlGrid.RowHeaderWidth = 16
        Me.ctlGrid.Size = New System.Drawing.Size(620, 556)
        Me.ctlGrid.TabIndex = 3
        '
        'splitter
        '
        Me.splitter.BackColor = System.Drawing.SystemColors.Control
        Me.splitter.Cursor = System.Windows.Forms.Cursors.VSplit
        Me.splitter.Enabled = False
        Me.splitter.Location = New System.Drawing.Point(240, 0)
        Me.splitter.MinExtra = 0
        Me.splitter.MinSize = 0
        Me.splitter.Name = "splitter"
        Me.splitter.Size = New System.Drawing.Size(3, 560)
        Me.splitter.TabIndex = 4
        Me.splitter.TabStop = False
        '
        'FormMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.ClientSize = New System.Drawing.Size(868, 582)
        Me.Controls.Add(Me.splitter)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.ctlLeftPanel)
        Me.Controls.Add(Me.cltStatus)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Name = "FormMain"
        Me.Text = "Справочник населенных пунктов"
        Me.ctlLeftPanel.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        CType(Me.ctlGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
