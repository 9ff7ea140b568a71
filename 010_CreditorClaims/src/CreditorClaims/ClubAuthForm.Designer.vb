Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ClubAuthForm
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
        Me.lblClubAUPassword = New System.Windows.Forms.Label()
        Me.lblClubAULogin = New System.Windows.Forms.Label()
        Me.txtClubAUPassword = New System.Windows.Forms.TextBox()
        Me.txtClubAULogin = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.chbAutoLogin = New System.Windows.Forms.CheckBox()
        Me.chbSaveToBase = New System.Windows.Forms.CheckBox()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblClubAUPassword
        '
        Me.lblClubAUPassword.AutoSize = True
        Me.lblClubAUPassword.Location = New System.Drawing.Point(19, 64)
        Me.lblClubAUPassword.Name = "lblClubAUPassword"
        Me.lblClubAUPassword.Size = New System.Drawing.Size(48, 13)
        Me.lblClubAUPassword.TabIndex = 3
        Me.lblClubAUPassword.Text = "Пароль:"
        '
        'lblClubAULogin
        '
        Me.lblClubAULogin.AutoSize = True
        Me.lblClubAULogin.Location = New System.Drawing.Point(20, 38)
        Me.lblClubAULogin.Name = "lblClubAULogin"
        Me.lblClubAULogin.Size = New System.Drawing.Size(41, 13)
        Me.lblClubAULogin.TabIndex = 4
        Me.lblClubAULogin.Text = "Логин:"
        '
        'txtClubAUPassword
        '
        Me.txtClubAUPassword.Location = New System.Drawing.Point(67, 61)
        Me.txtClubAUPassword.MaxLength = 50
        Me.txtClubAUPassword.Name = "txtClubAUPassword"
        Me.txtClubAUPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtClubAUPassword.Size = New System.Drawing.Size(203, 20)
        Me.txtClubAUPassword.TabIndex = 6
        '
        'txtClubAULogin
        '
        Me.txtClubAULogin.Location = New System.Drawing.Point(67, 35)
        Me.txtClubAULogin.MaxLength = 50
        Me.txtClubAULogin.Name = "txtClubAULogin"
        Me.txtClubAULogin.Size = New System.Drawing.Size(203, 20)
        Me.txtClubAULogin.TabIndex = 5
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(20, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(199, 13)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "Введите данные для входа в клуб АУ:"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.btnCancel)
        Me.Panel1.Controls.Add(Me.btnOk)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 142)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(290, 36)
        Me.Panel1.TabIndex = 8
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(184, 6)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 24)
        Me.btnCancel.TabIndex = 12
        Me.btnCancel.Text = "Отмена"
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOk.Location = New System.Drawing.Point(82, 6)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(96, 24)
        Me.btnOk.TabIndex = 11
        Me.btnOk.Text = "Сохранить"
        '
        'chbAutoLogin
        '
        Me.chbAutoLogin.AutoSize = True
        Me.chbAutoLogin.Checked = True
        Me.chbAutoLogin.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chbAutoLogin.Location = New System.Drawing.Point(23, 115)
        Me.chbAutoLogin.Name = "chbAutoLogin"
        Me.chbAutoLogin.Size = New System.Drawing.Size(136, 17)
        Me.chbAutoLogin.TabIndex = 9
        Me.chbAutoLogin.Text = "Автоматический вход"
        Me.chbAutoLogin.UseVisualStyleBackColor = True
        '
        'chbSaveToBase
        '
        Me.chbSaveToBase.AutoSize = True
        Me.chbSaveToBase.Checked = True
        Me.chbSaveToBase.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chbSaveToBase.Location = New System.Drawing.Point(23, 92)
        Me.chbSaveToBase.Name = "chbSaveToBase"
        Me.chbSaveToBase.Size = New System.Drawing.Size(155, 17)
        Me.chbSaveToBase.TabIndex = 10
        Me.chbSaveToBase.Text = "Сохранить данные в ПАУ"
        Me.chbSaveToBase.UseVisualStyleBackColor = True
        '
        'FormAuthClubAU
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(290, 178)
        Me.Controls.Add(Me.chbSaveToBase)
        Me.Controls.Add(Me.chbAutoLogin)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lblClubAUPassword)
        Me.Controls.Add(Me.lblClubAULogin)
        Me.Controls.Add(Me.txtClubAUPassword)
        Me.Controls.Add(Me.txtClubAULogin)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormAuthClubAU"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Учётные данные клуба АУ"
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblClubAUPassword As Label
    Friend WithEvents lblClubAULogin As Label
    Friend WithEvents txtClubAUPassword As TextBox
    Friend WithEvents txtClubAULogin As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents Panel1 As Panel
    Friend WithEvents btnCancel As Button
    Friend WithEvents btnOk As Button
    Friend WithEvents chbAutoLogin As CheckBox
    Friend WithEvents chbSaveToBase As CheckBox
End Class
End Namespace
