Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormBuildingImportFromClipboard
    Inherits System.Windows.Forms.Form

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
        Me.bCancel = New System.Windows.Forms.Button()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.tipValidation = New System.Windows.Forms.ToolTip(Me.components)
        Me.txtClaimReason = New System.Windows.Forms.TextBox()
        Me.lblClaimReason = New System.Windows.Forms.Label()
        Me.btnSetDefaultClaimReason = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.rbImportUnlive = New System.Windows.Forms.RadioButton()
        Me.rbImportLive = New System.Windows.Forms.RadioButton()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'bCancel
        '
        Me.bCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.bCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.bCancel.Location = New System.Drawing.Point(376, 166)
        Me.bCancel.Name = "bCancel"
        Me.bCancel.Size = New System.Drawing.Size(96, 24)
        Me.bCancel.TabIndex = 10
        Me.bCancel.Text = "Отмена"
        Me.bCancel.UseVisualStyleBackColor = True
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOk.Location = New System.Drawing.Point(241, 166)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(129, 24)
        Me.btnOk.TabIndex = 11
        Me.btnOk.Text = "Начать импорт"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'tipValidation
        '
        Me.tipValidation.AutoPopDelay = 5000
        Me.tipValidation.InitialDelay = 500
        Me.tipValidation.ReshowDelay = 500
        '
        'txtClaimReason
        '
        Me.txtClaimReason.Location = New System.Drawing.Point(12, 30)
        Me.txtClaimReason.Name = "txtClaimReason"
        Me.txtClaimReason.Size = New System.Drawing.Size(457, 20)
        Me.txtClaimReason.TabIndex = 16
        '
        'lblClaimReason
        '
        Me.lblClaimReason.AutoSize = True
        Me.lblClaimReason.Location = New System.Drawing.Point(12, 9)
        Me.lblClaimReason.Name = "lblClaimReason"
        Me.lblClaimReason.Size = New System.Drawing.Size(233, 13)
        Me.lblClaimReason.TabIndex = 17
        Me.lblClaimReason.Text = "Основание включения требований в реестр:"
        '
        'btnSetDefaultClaimReason
        '
        Me.btnSetDefaultClaimReason.Location = New System.Drawing.Point(12, 56)
        Me.btnSetDefaultClaimReason.Name = "btnSetDefaultClaimReason"
        Me.btnSetDefaultClaimReason.Size = New System.Drawing.Size(358, 23)
        Me.btnSetDefaultClaimReason.TabIndex = 18
        Me.btnSetDefaultClaimReason.Text = "Вернуть формулировку основания включения по умолчанию"
        Me.btnSetDefaultClaimReason.UseVisualStyleBackColor = True
        Me.btnSetDefaultClaimReason.Visible = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.rbImportUnlive)
        Me.GroupBox1.Controls.Add(Me.rbImportLive)
        Me.GroupBox1.Location = New System.Drawing.Point(15, 85)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(457, 68)
        Me.GroupBox1.TabIndex = 19
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Варианты импорта"
        '
        'rbImportUnlive
        '
        Me.rbImportUnlive.AutoSize = True
        Me.rbImportUnlive.Location = New System.Drawing.Point(6, 42)
        Me.rbImportUnlive.Name = "rbImportUnlive"
        Me.rbImportUnlive.Size = New System.Drawing.Size(174, 17)
        Me.rbImportUnlive.TabIndex = 1
        Me.rbImportUnlive.Text = "Импорт нежилых помещений"
        Me.rbImportUnlive.UseVisualStyleBackColor = True
        '
        'rbImportLive
        '
        Me.rbImportLive.AutoSize = True
        Me.rbImportLive.Checked = True
        Me.rbImportLive.Location = New System.Drawing.Point(6, 19)
        Me.rbImportLive.Name = "rbImportLive"
        Me.rbImportLive.Size = New System.Drawing.Size(162, 17)
        Me.rbImportLive.TabIndex = 0
        Me.rbImportLive.TabStop = True
        Me.rbImportLive.Text = "Импорт жилых помещений"
        Me.rbImportLive.UseVisualStyleBackColor = True
        '
        'FormBuildingImportFromClipboard
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.bCancel
        Me.ClientSize = New System.Drawing.Size(484, 202)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.btnSetDefaultClaimReason)
        Me.Controls.Add(Me.lblClaimReason)
        Me.Controls.Add(Me.txtClaimReason)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.bCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormBuildingImportFromClipboard"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Импорт реестра жилых помещений из Excel через буфер обмена"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents bCancel As System.Windows.Forms.Button
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents tipValidation As System.Windows.Forms.ToolTip
    Friend WithEvents txtClaimReason As Windows.Forms.TextBox
    Friend WithEvents lblClaimReason As Windows.Forms.Label
    Friend WithEvents btnSetDefaultClaimReason As Windows.Forms.Button
    Friend WithEvents GroupBox1 As Windows.Forms.GroupBox
    Friend WithEvents rbImportUnlive As Windows.Forms.RadioButton
    Friend WithEvents rbImportLive As Windows.Forms.RadioButton
End Class
End Namespace
