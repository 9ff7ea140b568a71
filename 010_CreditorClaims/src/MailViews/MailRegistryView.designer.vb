Namespace MailViews
Partial Class MailRegistryView
    Inherits CreditorClaims.GridSectionControl

    Private Sub InitializeComponent()
        Me.linkMailOut = New System.Windows.Forms.LinkLabel()
        Me.txtMailOut = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'linkMailOut
        '
        Me.linkMailOut.BackColor = System.Drawing.SystemColors.Window
        Me.linkMailOut.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.linkMailOut.ForeColor = System.Drawing.Color.Red
        Me.linkMailOut.Name = "linkMailOut"
        Me.linkMailOut.AutoSize = True
        Me.linkMailOut.TabIndex = 5
        Me.linkMailOut.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtMailOut
        '
        Me.txtMailOut.BackColor = System.Drawing.SystemColors.Window
        Me.txtMailOut.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.txtMailOut.ForeColor = System.Drawing.Color.Red
        Me.txtMailOut.Name = "txtMailOut"
        Me.txtMailOut.AutoSize = True
        Me.txtMailOut.TabIndex = 5
        Me.txtMailOut.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'MailRegistryContentView
        '
        Me.Controls.Add(Me.linkMailOut)
        Me.Controls.Add(Me.txtMailOut)
        Me.Name = "MailRegistryContentView"
        Me.Controls.SetChildIndex(Me.txtMailOut, 0)
        Me.Controls.SetChildIndex(Me.linkMailOut, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents linkMailOut As System.Windows.Forms.LinkLabel
    Friend WithEvents txtMailOut As System.Windows.Forms.Label
End Class
End Namespace
