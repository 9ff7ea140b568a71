Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ManagerLookupForm
    Inherits System.Windows.Forms.Form

    'Форма переопределяет метод Dispose для очистки списка компонентов.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents ManagerSelectorGrid As GALRIRIX.GARTARO.UIBase.BaseXceedListControl
    Friend WithEvents ManagerSelectorToolbar As Xceed.SmartUI.Controls.ToolBar.SmartToolBar

    'Является обязательной для конструктора форм Windows Forms
    'Закройте ее с помощью конструктора форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(ManagerLookupForm))
        Me.ManagerSelectorToolbar = New Xceed.SmartUI.Controls.ToolBar.SmartToolBar(Me.components)
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.ManagerSelectorGrid = New GALRIRIX.GARTARO.UIBase.BaseXceedListControl
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        CType(Me.ManagerSelectorToolbar, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ManagerSelectorToolbar
        '
        Me.ManagerSelectorToolbar.BackColor = System.Drawing.SystemColors.Control
        Me.ManagerSelectorToolbar.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.ManagerSelectorToolbar.Location = New System.Drawing.Point(0, 0)
        Me.ManagerSelectorToolbar.Name = "ManagerSelectorToolbar"
        Me.ManagerSelectorToolbar.Size = New System.Drawing.Size(394, 26)
        Me.ManagerSelectorToolbar.TabIndex = 0
        Me.ManagerSelectorToolbar.TabStop = True
        Me.ManagerSelectorToolbar.Text = "ManagerSelectorToolbar"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.ManagerSelectorGrid)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 26)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(394, 539)
        Me.Panel1.TabIndex = 1
        '
        'ManagerSelectorGrid
        '
        Me.ManagerSelectorGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ManagerSelectorGrid.Location = New System.Drawing.Point(0, 0)
        Me.ManagerSelectorGrid.Name = "ManagerSelectorGrid"
        Me.ManagerSelectorGrid.Size = New System.Drawing.Size(394, 539)
        Me.ManagerSelectorGrid.TabIndex = 1
        '
        'btnOK
        '
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOK.Location = New System.Drawing.Point(0, 0)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(0, 0)
        Me.btnOK.TabIndex = 2
        Me.btnOK.Text = "Button1"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(0, 0)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(0, 0)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Button1"
        '
        'FormManagerLookup
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(394, 565)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.ManagerSelectorToolbar)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(400, 600)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(400, 100)
        Me.Name = "FormManagerLookup"
        Me.ShowInTaskbar = False
        Me.Text = "Выбор управляющего"
        CType(Me.ManagerSelectorToolbar, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
