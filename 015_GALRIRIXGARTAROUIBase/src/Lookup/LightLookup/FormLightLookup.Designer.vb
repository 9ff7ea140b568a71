Namespace Lookup.LightLookup
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormLightLookup
    Inherits BaseLookupForm

    'Форма переопределяет dispose для очистки списка компонентов.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.pnlTopBase = New System.Windows.Forms.Panel
        Me.pnlSearch = New System.Windows.Forms.Panel
        Me.pbButtonSearch = New System.Windows.Forms.PictureBox
        Me.ContentViewToolbar = New Xceed.SmartUI.Controls.ToolBar.SmartToolBar(Me.components)
        Me.pnlBottomBase = New System.Windows.Forms.Panel
        Me.lnkCreate = New System.Windows.Forms.LinkLabel
        Me.btnOk = New System.Windows.Forms.Button
        Me.pnlMiddleBase = New System.Windows.Forms.Panel
        Me.ContentViewGrid = New GALRIRIX.GARTARO.UIBase.BaseXceedListControl
        Me.pnlTopBase.SuspendLayout()
        Me.pnlSearch.SuspendLayout()
        CType(Me.pbButtonSearch, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ContentViewToolbar, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBottomBase.SuspendLayout()
        Me.pnlMiddleBase.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlTopBase
        '
        Me.pnlTopBase.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlTopBase.BackColor = System.Drawing.SystemColors.Control
        Me.pnlTopBase.Controls.Add(Me.pnlSearch)
        Me.pnlTopBase.ForeColor = System.Drawing.SystemColors.Control
        Me.pnlTopBase.Location = New System.Drawing.Point(0, 0)
        Me.pnlTopBase.Name = "pnlTopBase"
        Me.pnlTopBase.Size = New System.Drawing.Size(540, 70)
        Me.pnlTopBase.TabIndex = 8
        '
        'pnlSearch
        '
        Me.pnlSearch.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlSearch.BackColor = System.Drawing.Color.White
        Me.pnlSearch.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlSearch.Controls.Add(Me.pbButtonSearch)
        Me.pnlSearch.Controls.Add(Me.ContentViewToolbar)
        Me.pnlSearch.Location = New System.Drawing.Point(18, 18)
        Me.pnlSearch.Margin = New System.Windows.Forms.Padding(18)
        Me.pnlSearch.Name = "pnlSearch"
        Me.pnlSearch.Size = New System.Drawing.Size(504, 34)
        Me.pnlSearch.TabIndex = 6
        '
        'pbButtonSearch
        '
        Me.pbButtonSearch.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.pbButtonSearch.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbButtonSearch.BackColor = System.Drawing.Color.Transparent
        Me.pbButtonSearch.Location = New System.Drawing.Point(429, -1)
        Me.pbButtonSearch.Name = "pbButtonSearch"
        Me.pbButtonSearch.Size = New System.Drawing.Size(82, 33)
        Me.pbButtonSearch.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pbButtonSearch.TabIndex = 1
        Me.pbButtonSearch.TabStop = False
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
        Me.ContentViewToolbar.Size = New System.Drawing.Size(502, 26)
        Me.ContentViewToolbar.TabIndex = 0
        Me.ContentViewToolbar.TabStop = True
        Me.ContentViewToolbar.Text = "ContentViewToolbar"
        '
        'pnlBottomBase
        '
        Me.pnlBottomBase.BackColor = System.Drawing.SystemColors.Control
        Me.pnlBottomBase.Controls.Add(Me.lnkCreate)
        Me.pnlBottomBase.Controls.Add(Me.btnOk)
        Me.pnlBottomBase.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlBottomBase.Location = New System.Drawing.Point(0, 415)
        Me.pnlBottomBase.Name = "pnlBottomBase"
        Me.pnlBottomBase.Size = New System.Drawing.Size(539, 46)
        Me.pnlBottomBase.TabIndex = 9
        '
        'lnkCreate
        '
        Me.lnkCreate.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lnkCreate.AutoSize = True
        Me.lnkCreate.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lnkCreate.LinkColor = System.Drawing.Color.Blue
        Me.lnkCreate.Location = New System.Drawing.Point(330, 14)
        Me.lnkCreate.Name = "lnkCreate"
        Me.lnkCreate.Size = New System.Drawing.Size(79, 18)
        Me.lnkCreate.TabIndex = 13
        Me.lnkCreate.TabStop = True
        Me.lnkCreate.Text = "Создать..."
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOk.AutoSize = True
        Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOk.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.btnOk.Location = New System.Drawing.Point(432, 8)
        Me.btnOk.Margin = New System.Windows.Forms.Padding(20, 3, 20, 3)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(90, 32)
        Me.btnOk.TabIndex = 10
        Me.btnOk.Text = "Выбрать"
        '
        'pnlMiddleBase
        '
        Me.pnlMiddleBase.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlMiddleBase.BackColor = System.Drawing.SystemColors.Control
        Me.pnlMiddleBase.Controls.Add(Me.ContentViewGrid)
        Me.pnlMiddleBase.Location = New System.Drawing.Point(0, 72)
        Me.pnlMiddleBase.Name = "pnlMiddleBase"
        Me.pnlMiddleBase.Size = New System.Drawing.Size(540, 343)
        Me.pnlMiddleBase.TabIndex = 10
        '
        'ContentViewGrid
        '
        Me.ContentViewGrid.BackColor = System.Drawing.SystemColors.Control
        Me.ContentViewGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ContentViewGrid.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.ContentViewGrid.ForeColor = System.Drawing.SystemColors.Control
        Me.ContentViewGrid.Location = New System.Drawing.Point(0, 0)
        Me.ContentViewGrid.Name = "ContentViewGrid"
        Me.ContentViewGrid.Size = New System.Drawing.Size(540, 343)
        Me.ContentViewGrid.TabIndex = 4
        '
        'FormLightLookup
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.LightGray
        Me.ClientSize = New System.Drawing.Size(539, 461)
        Me.Controls.Add(Me.pnlMiddleBase)
        Me.Controls.Add(Me.pnlBottomBase)
        Me.Controls.Add(Me.pnlTopBase)
        Me.KeyPreview = True
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(555, 500)
        Me.Name = "FormLightLookup"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Выбор..."
        Me.pnlTopBase.ResumeLayout(False)
        Me.pnlSearch.ResumeLayout(False)
        CType(Me.pbButtonSearch, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ContentViewToolbar, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBottomBase.ResumeLayout(False)
        Me.pnlBottomBase.PerformLayout()
        Me.pnlMiddleBase.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlTopBase As System.Windows.Forms.Panel
    Friend WithEvents pnlBottomBase As System.Windows.Forms.Panel
    Friend WithEvents lnkCreate As System.Windows.Forms.LinkLabel
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents pnlMiddleBase As System.Windows.Forms.Panel
    Friend WithEvents ContentViewGrid As GALRIRIX.GARTARO.UIBase.BaseXceedListControl
    Friend WithEvents pnlSearch As System.Windows.Forms.Panel
    Friend WithEvents pbButtonSearch As System.Windows.Forms.PictureBox
    Friend WithEvents ContentViewToolbar As Xceed.SmartUI.Controls.ToolBar.SmartToolBar
End Class
End Namespace
