Namespace CreditorClaims
	Partial Class TemplateListForm
		Inherits System.Windows.Forms.Form

		Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing Then
				If Not (components Is Nothing) Then
					components.Dispose()
				End If
			End If
			MyBase.Dispose(disposing)
		End Sub

		'Required by the Windows Form Designer
		Private components As System.ComponentModel.IContainer

		Friend WithEvents Panel1 As System.Windows.Forms.Panel
		Friend WithEvents btnOk As System.Windows.Forms.Button
		Friend WithEvents Panel2 As System.Windows.Forms.Panel
		Friend WithEvents BaseXceedListControl1 As GALRIRIX.GARTARO.UIBase.BaseXceedListControl
		Friend WithEvents SmartToolBar1 As Xceed.SmartUI.Controls.ToolBar.SmartToolBar
		Friend WithEvents btnEnter As System.Windows.Forms.Button

		'NOTE: The following procedure is required by the Windows Form Designer
		'It can be modified using the Windows Form Designer.  
		'Do not modify it using the code editor.
		<System.Diagnostics.DebuggerStepThrough()> _
		Private Sub InitializeComponent()
			Me.components = New System.ComponentModel.Container
			Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(TemplateListForm))
			Me.Panel1 = New System.Windows.Forms.Panel
			Me.btnEnter = New System.Windows.Forms.Button
			Me.btnOk = New System.Windows.Forms.Button
			Me.Panel2 = New System.Windows.Forms.Panel
			Me.SmartToolBar1 = New Xceed.SmartUI.Controls.ToolBar.SmartToolBar(Me.components)
			Me.BaseXceedListControl1 = New GALRIRIX.GARTARO.UIBase.BaseXceedListControl
			Me.Panel1.SuspendLayout()
			Me.Panel2.SuspendLayout()
			CType(Me.SmartToolBar1, System.ComponentModel.ISupportInitialize).BeginInit()
			Me.SuspendLayout()
			'
			'Panel1
			'
			Me.Panel1.Controls.Add(Me.btnEnter)
			Me.Panel1.Controls.Add(Me.btnOk)
			Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
			Me.Panel1.Location = New System.Drawing.Point(0, 514)
			Me.Panel1.Name = "Panel1"
			Me.Panel1.Size = New System.Drawing.Size(794, 40)
			Me.Panel1.TabIndex = 201
			'
			'btnEnter
			'
			Me.btnEnter.Location = New System.Drawing.Point(0, 0)
			Me.btnEnter.Name = "btnEnter"
			Me.btnEnter.Size = New System.Drawing.Size(0, 0)
			Me.btnEnter.TabIndex = 241
			'
			'btnOk
			'
			Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
			Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
			Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
			Me.btnOk.Location = New System.Drawing.Point(690, 8)
			Me.btnOk.Name = "btnOk"
			Me.btnOk.Size = New System.Drawing.Size(96, 24)
			Me.btnOk.TabIndex = 3
			Me.btnOk.Text = "Закрыть"
			'
			'Panel2
			'
			Me.Panel2.Controls.Add(Me.SmartToolBar1)
			Me.Panel2.Dock = System.Windows.Forms.DockStyle.Top
			Me.Panel2.Location = New System.Drawing.Point(0, 0)
			Me.Panel2.Name = "Panel2"
			Me.Panel2.Size = New System.Drawing.Size(794, 32)
			Me.Panel2.TabIndex = 202
			'
			'SmartToolBar1
			'
			Me.SmartToolBar1.BackColor = System.Drawing.SystemColors.Control
			Me.SmartToolBar1.Font = New System.Drawing.Font("Tahoma", 9.75!)
			Me.SmartToolBar1.Location = New System.Drawing.Point(0, 0)
			Me.SmartToolBar1.Name = "SmartToolBar1"
			Me.SmartToolBar1.Size = New System.Drawing.Size(794, 26)
			Me.SmartToolBar1.TabIndex = 1
			Me.SmartToolBar1.TabStop = True
			Me.SmartToolBar1.Text = "SmartToolBar1"
			'
			'BaseXceedListControl1
			'
			Me.BaseXceedListControl1.Dock = System.Windows.Forms.DockStyle.Fill
			Me.BaseXceedListControl1.Location = New System.Drawing.Point(0, 32)
			Me.BaseXceedListControl1.Name = "BaseXceedListControl1"
			Me.BaseXceedListControl1.Size = New System.Drawing.Size(794, 482)
			Me.BaseXceedListControl1.TabIndex = 2
			'
			'FormTemplates
			'
			Me.AcceptButton = Me.btnEnter
			Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
			Me.ClientSize = New System.Drawing.Size(794, 554)
			Me.Controls.Add(Me.BaseXceedListControl1)
			Me.Controls.Add(Me.Panel2)
			Me.Controls.Add(Me.Panel1)
			Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
			Me.MinimumSize = New System.Drawing.Size(800, 578)
			Me.Name = "FormTemplates"
			Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
			Me.Text = "Список шаблонов"
			Me.Panel1.ResumeLayout(False)
			Me.Panel2.ResumeLayout(False)
			CType(Me.SmartToolBar1, System.ComponentModel.ISupportInitialize).EndInit()
			Me.ResumeLayout(False)

		End Sub

	End Class
End Namespace
