Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UpdateNotificationForm
    Inherits System.Windows.Forms.Form

    'Форма переопределяет метод Dispose для очистки списка компонентов.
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lnkRunUpdate = New System.Windows.Forms.LinkLabel()
        Me.lnkClose = New System.Windows.Forms.LinkLabel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label1.Location = New System.Drawing.Point(4, 16)
        Me.Label1.Margin = New System.Windows.Forms.Padding(0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(299, 14)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Вам доступно обновление до версии 3.12.0.1"
        '
        'lnkRunUpdate
        '
        Me.lnkRunUpdate.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.lnkRunUpdate.AutoSize = True
        Me.lnkRunUpdate.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lnkRunUpdate.Location = New System.Drawing.Point(9, 4)
        Me.lnkRunUpdate.MinimumSize = New System.Drawing.Size(57, 13)
        Me.lnkRunUpdate.Name = "lnkRunUpdate"
        Me.lnkRunUpdate.Size = New System.Drawing.Size(57, 13)
        Me.lnkRunUpdate.TabIndex = 1
        Me.lnkRunUpdate.TabStop = True
        Me.lnkRunUpdate.Text = "Обновить"
        '
        'lnkClose
        '
        Me.lnkClose.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.lnkClose.AutoSize = True
        Me.lnkClose.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lnkClose.Location = New System.Drawing.Point(249, 4)
        Me.lnkClose.Name = "lnkClose"
        Me.lnkClose.Size = New System.Drawing.Size(51, 13)
        Me.lnkClose.TabIndex = 2
        Me.lnkClose.TabStop = True
        Me.lnkClose.Text = "Закрыть"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.lnkRunUpdate)
        Me.Panel1.Controls.Add(Me.lnkClose)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 38)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(308, 28)
        Me.Panel1.TabIndex = 3
        '
        'FormUpdateNotification
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(308, 66)
        Me.ControlBox = False
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximumSize = New System.Drawing.Size(324, 105)
        Me.MinimumSize = New System.Drawing.Size(314, 105)
        Me.Name = "FormUpdateNotification"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Доступно обновление"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label1 As Label
    Friend WithEvents lnkRunUpdate As LinkLabel
    Friend WithEvents lnkClose As LinkLabel
    Friend WithEvents Panel1 As Panel
End Class
End Namespace
