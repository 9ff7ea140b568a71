Namespace CreditorClaims
Partial Class ProcedureListLookupForm
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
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
    Friend WithEvents ProcedureSelectorGrid As GALRIRIX.GARTARO.UIBase.BaseXceedListControl
    Friend WithEvents ProcedureSelectorToolbar As Xceed.SmartUI.Controls.ToolBar.SmartToolBar
    'NOTE: Для следующей процедуры требуется наличие в форме Windows Forms
    'Для изменения используйте форму Windows Form.  Не изменяйте ее в редакторе исходного текста.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(ProcedureListLookupForm))
        Me.ProcedureSelectorToolbar = New Xceed.SmartUI.Controls.ToolBar.SmartToolBar(Me.components)
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.ProcedureSelectorGrid = New GALRIRIX.GARTARO.UIBase.BaseXceedListControl()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        CType(Me.ProcedureSelectorToolbar, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ProcedureSelectorToolbar
        '
        Me.ProcedureSelectorToolbar.BackColor = System.Drawing.SystemColors.Control
        Me.ProcedureSelectorToolbar.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.ProcedureSelectorToolbar.Location = New System.Drawing.Point(0, 0)
        Me.ProcedureSelectorToolbar.Name = "ProcedureSelectorToolbar"
        Me.ProcedureSelectorToolbar.Size = New System.Drawing.Size(394, 26)
        Me.ProcedureSelectorToolbar.TabIndex = 0
        Me.ProcedureSelectorToolbar.TabStop = True
        Me.ProcedureSelectorToolbar.Text = "ProcedureSelectorToolbar"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.ProcedureSelectorGrid)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 26)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(394, 539)
        Me.Panel1.TabIndex = 1
        '
        'ProcedureSelectorGrid
        '
        Me.ProcedureSelectorGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ProcedureSelectorGrid.Location = New System.Drawing.Point(0, 0)
        Me.ProcedureSelectorGrid.Name = "ProcedureSelectorGrid"
        Me.ProcedureSelectorGrid.Size = New System.Drawing.Size(394, 539)
        Me.ProcedureSelectorGrid.TabIndex = 1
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
        'FormProcedureListLookup
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(394, 565)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.ProcedureSelectorToolbar)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(460, 600)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(460, 100)
        Me.Name = "FormProcedureListLookup"
        Me.ShowInTaskbar = False
        Me.Text = "Выбор шаблона процедуры"
        CType(Me.ProcedureSelectorToolbar, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
