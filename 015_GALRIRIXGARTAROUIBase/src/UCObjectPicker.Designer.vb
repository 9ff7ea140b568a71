<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UCObjectPicker
	Inherits System.Windows.Forms.UserControl

	''' <summary> 
	''' Требуется переменная конструктора.
	''' </summary>
	Private components As System.ComponentModel.IContainer

	''' <summary> 
	''' Освободить все используемые ресурсы.
	''' </summary>
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		Try
			If disposing AndAlso (components IsNot Nothing) Then
				components.Dispose()
			End If
		Finally
			MyBase.Dispose(disposing)
		End Try
	End Sub

#Region "Код, автоматически созданный конструктором форм Windows"

	''' <summary> 
	''' Обязательный метод поддержки конструктора - не изменяйте
	''' содержимое данного метода при помощи редактора кода.
	''' </summary>
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.txtText = New System.Windows.Forms.TextBox
		Me.lnkOpen = New System.Windows.Forms.LinkLabel
		Me.SuspendLayout()
		'
		'txtText
		'
		Me.txtText.Dock = System.Windows.Forms.DockStyle.Fill
		Me.txtText.Location = New System.Drawing.Point(0, 0)
		Me.txtText.Margin = New System.Windows.Forms.Padding(2)
		Me.txtText.MaxLength = 255
		Me.txtText.Name = "txtText"
		Me.txtText.Size = New System.Drawing.Size(98, 20)
		Me.txtText.TabIndex = 0
		'
		'lnkOpen
		'
		Me.lnkOpen.AutoSize = True
		Me.lnkOpen.Dock = System.Windows.Forms.DockStyle.Right
		Me.lnkOpen.Location = New System.Drawing.Point(98, 0)
		Me.lnkOpen.Margin = New System.Windows.Forms.Padding(0)
		Me.lnkOpen.Name = "lnkOpen"
		Me.lnkOpen.Padding = New System.Windows.Forms.Padding(3, 3, 0, 0)
		Me.lnkOpen.Size = New System.Drawing.Size(60, 16)
		Me.lnkOpen.TabIndex = 1
		Me.lnkOpen.TabStop = True
		Me.lnkOpen.Text = "Выбрать…"
		'
		'UCObjectPicker
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.Color.Transparent
		Me.Controls.Add(Me.txtText)
		Me.Controls.Add(Me.lnkOpen)
		Me.Margin = New System.Windows.Forms.Padding(2)
		Me.Name = "UCObjectPicker"
		Me.Size = New System.Drawing.Size(158, 16)
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub

	Public WithEvents lnkOpen As System.Windows.Forms.LinkLabel
	Public WithEvents txtText As System.Windows.Forms.TextBox

#End Region
End Class
