Namespace AgreementSigning
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AgreementSigningForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AgreementSigningForm))
        Me.lblTextTitle = New System.Windows.Forms.Label()
        Me.txtManagerLastName = New System.Windows.Forms.TextBox()
        Me.lblManagerLastName = New System.Windows.Forms.Label()
        Me.txtManagerEmail = New System.Windows.Forms.TextBox()
        Me.lblManagerEmail = New System.Windows.Forms.Label()
        Me.txtManagerEfirNum = New System.Windows.Forms.TextBox()
        Me.txtPhone = New System.Windows.Forms.MaskedTextBox()
        Me.lblManagerPhone = New System.Windows.Forms.Label()
        Me.btnOpen = New System.Windows.Forms.Button()
        Me.btnSend = New System.Windows.Forms.Button()
        Me.checkBoxOk = New System.Windows.Forms.CheckBox()
        Me.txtManagerFirstName = New System.Windows.Forms.TextBox()
        Me.txtManagerMiddleName = New System.Windows.Forms.TextBox()
        Me.lblManagerFirstName = New System.Windows.Forms.Label()
        Me.lblManagerMiddleName = New System.Windows.Forms.Label()
        Me.lblDocumentText = New System.Windows.Forms.Label()
        Me.txtSelectedCert = New System.Windows.Forms.TextBox()
        Me.lblSelectedCert = New System.Windows.Forms.Label()
        Me.lnkSelectCert = New System.Windows.Forms.LinkLabel()
        Me.tipValidation = New System.Windows.Forms.ToolTip(Me.components)
        Me.txtAgreement = New System.Windows.Forms.TextBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.LinkLabel2 = New System.Windows.Forms.LinkLabel()
        Me.SuspendLayout()
        '
        'lblTextTitle
        '
        Me.lblTextTitle.AutoSize = True
        Me.lblTextTitle.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblTextTitle.Location = New System.Drawing.Point(100, 52)
        Me.lblTextTitle.Name = "lblTextTitle"
        Me.lblTextTitle.Size = New System.Drawing.Size(511, 23)
        Me.lblTextTitle.TabIndex = 1
        Me.lblTextTitle.Text = "Подписание заявление о присоединении к соглашению "
        '
        'txtManagerLastName
        '
        Me.txtManagerLastName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtManagerLastName.Font = New System.Drawing.Font("Segoe UI", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.txtManagerLastName.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txtManagerLastName.Location = New System.Drawing.Point(12, 135)
        Me.txtManagerLastName.Name = "txtManagerLastName"
        Me.txtManagerLastName.Size = New System.Drawing.Size(224, 33)
        Me.txtManagerLastName.TabIndex = 1
        '
        'lblManagerLastName
        '
        Me.lblManagerLastName.AutoSize = True
        Me.lblManagerLastName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblManagerLastName.Location = New System.Drawing.Point(10, 115)
        Me.lblManagerLastName.Name = "lblManagerLastName"
        Me.lblManagerLastName.Size = New System.Drawing.Size(55, 13)
        Me.lblManagerLastName.TabIndex = 3
        Me.lblManagerLastName.Text = "Фамилия:"
        '
        'txtManagerEmail
        '
        Me.txtManagerEmail.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtManagerEmail.Font = New System.Drawing.Font("Segoe UI", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.txtManagerEmail.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txtManagerEmail.Location = New System.Drawing.Point(242, 193)
        Me.txtManagerEmail.Name = "txtManagerEmail"
        Me.txtManagerEmail.Size = New System.Drawing.Size(224, 33)
        Me.txtManagerEmail.TabIndex = 5
        '
        'lblManagerEmail
        '
        Me.lblManagerEmail.AutoSize = True
        Me.lblManagerEmail.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblManagerEmail.Location = New System.Drawing.Point(242, 173)
        Me.lblManagerEmail.Name = "lblManagerEmail"
        Me.lblManagerEmail.Size = New System.Drawing.Size(111, 13)
        Me.lblManagerEmail.TabIndex = 5
        Me.lblManagerEmail.Text = "Электронная почта:"
        '
        'txtManagerEfirNum
        '
        Me.txtManagerEfirNum.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtManagerEfirNum.Font = New System.Drawing.Font("Segoe UI", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.txtManagerEfirNum.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txtManagerEfirNum.Location = New System.Drawing.Point(472, 193)
        Me.txtManagerEfirNum.Name = "txtManagerEfirNum"
        Me.txtManagerEfirNum.Size = New System.Drawing.Size(224, 33)
        Me.txtManagerEfirNum.TabIndex = 6
        '
        'txtPhone
        '
        Me.txtPhone.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtPhone.Font = New System.Drawing.Font("Segoe UI", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPhone.Location = New System.Drawing.Point(12, 193)
        Me.txtPhone.Mask = "+7(999) 999-99-99"
        Me.txtPhone.Name = "txtPhone"
        Me.txtPhone.Size = New System.Drawing.Size(224, 33)
        Me.txtPhone.TabIndex = 4
        '
        'lblManagerPhone
        '
        Me.lblManagerPhone.AutoSize = True
        Me.lblManagerPhone.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblManagerPhone.Location = New System.Drawing.Point(10, 173)
        Me.lblManagerPhone.Name = "lblManagerPhone"
        Me.lblManagerPhone.Size = New System.Drawing.Size(55, 13)
        Me.lblManagerPhone.TabIndex = 10
        Me.lblManagerPhone.Text = "Телефон:"
        '
        'btnOpen
        '
        Me.btnOpen.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnOpen.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.btnOpen.Location = New System.Drawing.Point(642, 75)
        Me.btnOpen.Name = "btnOpen"
        Me.btnOpen.Size = New System.Drawing.Size(130, 23)
        Me.btnOpen.TabIndex = 11
        Me.btnOpen.Text = "Открыть соглашение"
        Me.btnOpen.UseVisualStyleBackColor = True
        '
        'btnSend
        '
        Me.btnSend.BackColor = System.Drawing.Color.Green
        Me.btnSend.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSend.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.btnSend.ForeColor = System.Drawing.Color.White
        Me.btnSend.Location = New System.Drawing.Point(232, 566)
        Me.btnSend.Name = "btnSend"
        Me.btnSend.Size = New System.Drawing.Size(540, 31)
        Me.btnSend.TabIndex = 9
        Me.btnSend.Text = "Подписать, отправить и перейти к подписанию заявления о вступлении в профсоюз " & _
    "→" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.btnSend.UseVisualStyleBackColor = False
        '
        'checkBoxOk
        '
        Me.checkBoxOk.AutoSize = True
        Me.checkBoxOk.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.checkBoxOk.Location = New System.Drawing.Point(12, 231)
        Me.checkBoxOk.Name = "checkBoxOk"
        Me.checkBoxOk.Size = New System.Drawing.Size(252, 25)
        Me.checkBoxOk.TabIndex = 7
        Me.checkBoxOk.Text = "Да, мои данные указаны верно"
        Me.checkBoxOk.UseVisualStyleBackColor = True
        '
        'txtManagerFirstName
        '
        Me.txtManagerFirstName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtManagerFirstName.Font = New System.Drawing.Font("Segoe UI", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.txtManagerFirstName.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txtManagerFirstName.Location = New System.Drawing.Point(242, 135)
        Me.txtManagerFirstName.Name = "txtManagerFirstName"
        Me.txtManagerFirstName.Size = New System.Drawing.Size(224, 33)
        Me.txtManagerFirstName.TabIndex = 2
        '
        'txtManagerMiddleName
        '
        Me.txtManagerMiddleName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtManagerMiddleName.Font = New System.Drawing.Font("Segoe UI", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.txtManagerMiddleName.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txtManagerMiddleName.Location = New System.Drawing.Point(472, 135)
        Me.txtManagerMiddleName.Name = "txtManagerMiddleName"
        Me.txtManagerMiddleName.Size = New System.Drawing.Size(224, 33)
        Me.txtManagerMiddleName.TabIndex = 3
        '
        'lblManagerFirstName
        '
        Me.lblManagerFirstName.AutoSize = True
        Me.lblManagerFirstName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblManagerFirstName.Location = New System.Drawing.Point(242, 115)
        Me.lblManagerFirstName.Name = "lblManagerFirstName"
        Me.lblManagerFirstName.Size = New System.Drawing.Size(30, 13)
        Me.lblManagerFirstName.TabIndex = 21
        Me.lblManagerFirstName.Text = "Имя:"
        '
        'lblManagerMiddleName
        '
        Me.lblManagerMiddleName.AutoSize = True
        Me.lblManagerMiddleName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblManagerMiddleName.Location = New System.Drawing.Point(472, 115)
        Me.lblManagerMiddleName.Name = "lblManagerMiddleName"
        Me.lblManagerMiddleName.Size = New System.Drawing.Size(60, 13)
        Me.lblManagerMiddleName.TabIndex = 22
        Me.lblManagerMiddleName.Text = "Отчество:"
        '
        'lblDocumentText
        '
        Me.lblDocumentText.AutoSize = True
        Me.lblDocumentText.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblDocumentText.Location = New System.Drawing.Point(290, 248)
        Me.lblDocumentText.Name = "lblDocumentText"
        Me.lblDocumentText.Size = New System.Drawing.Size(199, 23)
        Me.lblDocumentText.TabIndex = 23
        Me.lblDocumentText.Text = "Документ на подпись"
        '
        'txtSelectedCert
        '
        Me.txtSelectedCert.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtSelectedCert.Font = New System.Drawing.Font("Segoe UI", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.txtSelectedCert.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txtSelectedCert.Location = New System.Drawing.Point(12, 527)
        Me.txtSelectedCert.Name = "txtSelectedCert"
        Me.txtSelectedCert.ReadOnly = True
        Me.txtSelectedCert.Size = New System.Drawing.Size(694, 33)
        Me.txtSelectedCert.TabIndex = 25
        Me.txtSelectedCert.Text = "Выберите сертификат..."
        '
        'lblSelectedCert
        '
        Me.lblSelectedCert.AutoSize = True
        Me.lblSelectedCert.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblSelectedCert.Location = New System.Drawing.Point(9, 511)
        Me.lblSelectedCert.Name = "lblSelectedCert"
        Me.lblSelectedCert.Size = New System.Drawing.Size(187, 13)
        Me.lblSelectedCert.TabIndex = 24
        Me.lblSelectedCert.Text = "Сертификат электронной подписи:"
        '
        'lnkSelectCert
        '
        Me.lnkSelectCert.AutoSize = True
        Me.lnkSelectCert.Location = New System.Drawing.Point(712, 538)
        Me.lnkSelectCert.Name = "lnkSelectCert"
        Me.lnkSelectCert.Size = New System.Drawing.Size(60, 13)
        Me.lnkSelectCert.TabIndex = 8
        Me.lnkSelectCert.TabStop = True
        Me.lnkSelectCert.Text = "Выбрать..."
        '
        'tipValidation
        '
        Me.tipValidation.AutoPopDelay = 5000
        Me.tipValidation.InitialDelay = 500
        Me.tipValidation.ReshowDelay = 500
        '
        'txtAgreement
        '
        Me.txtAgreement.Font = New System.Drawing.Font("Courier New", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.txtAgreement.Location = New System.Drawing.Point(12, 281)
        Me.txtAgreement.Multiline = True
        Me.txtAgreement.Name = "txtAgreement"
        Me.txtAgreement.ReadOnly = True
        Me.txtAgreement.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtAgreement.Size = New System.Drawing.Size(760, 220)
        Me.txtAgreement.TabIndex = 26
        Me.txtAgreement.Text = resources.GetString("txtAgreement.Text")
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.Green
        Me.Panel1.Location = New System.Drawing.Point(8, 277)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(768, 228)
        Me.Panel1.TabIndex = 27
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label2.Location = New System.Drawing.Point(109, 75)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(493, 23)
        Me.Label2.TabIndex = 31
        Me.Label2.Text = "об использовании аналога собственноручной подписи"
        '
        'LinkLabel1
        '
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.LinkLabel1.LinkArea = New System.Windows.Forms.LinkArea(0, 100)
        Me.LinkLabel1.Location = New System.Drawing.Point(44, 16)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(691, 20)
        Me.LinkLabel1.TabIndex = 32
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "Для вступления в профсоюз нужно подписать заявление о вступлении аналогом собств" & _
    "енноручной подписи!"
        Me.LinkLabel1.UseCompatibleTextRendering = True
        '
        'LinkLabel2
        '
        Me.LinkLabel2.AutoSize = True
        Me.LinkLabel2.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.LinkLabel2.LinkArea = New System.Windows.Forms.LinkArea(13, 20)
        Me.LinkLabel2.Location = New System.Drawing.Point(472, 173)
        Me.LinkLabel2.Name = "LinkLabel2"
        Me.LinkLabel2.Size = New System.Drawing.Size(189, 18)
        Me.LinkLabel2.TabIndex = 33
        Me.LinkLabel2.TabStop = True
        Me.LinkLabel2.Text = "Рег. номер в реестре АУ на ЕФРСБ:"
        Me.LinkLabel2.UseCompatibleTextRendering = True
        '
        'AgreementSigningForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(784, 609)
        Me.Controls.Add(Me.LinkLabel2)
        Me.Controls.Add(Me.LinkLabel1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtAgreement)
        Me.Controls.Add(Me.lnkSelectCert)
        Me.Controls.Add(Me.txtSelectedCert)
        Me.Controls.Add(Me.lblSelectedCert)
        Me.Controls.Add(Me.lblDocumentText)
        Me.Controls.Add(Me.lblManagerMiddleName)
        Me.Controls.Add(Me.lblManagerFirstName)
        Me.Controls.Add(Me.txtManagerMiddleName)
        Me.Controls.Add(Me.txtManagerFirstName)
        Me.Controls.Add(Me.btnOpen)
        Me.Controls.Add(Me.btnSend)
        Me.Controls.Add(Me.checkBoxOk)
        Me.Controls.Add(Me.lblManagerPhone)
        Me.Controls.Add(Me.txtPhone)
        Me.Controls.Add(Me.txtManagerEfirNum)
        Me.Controls.Add(Me.txtManagerEmail)
        Me.Controls.Add(Me.lblManagerEmail)
        Me.Controls.Add(Me.txtManagerLastName)
        Me.Controls.Add(Me.lblManagerLastName)
        Me.Controls.Add(Me.lblTextTitle)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormClubAU2"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Подписание заявление о присоединении к соглашению об использовании аналога собст" & _
    "венноручной подписи"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblTextTitle As System.Windows.Forms.Label
    Friend WithEvents txtManagerLastName As System.Windows.Forms.TextBox
    Friend WithEvents lblManagerLastName As System.Windows.Forms.Label
    Friend WithEvents txtManagerEmail As System.Windows.Forms.TextBox
    Friend WithEvents lblManagerEmail As System.Windows.Forms.Label
    Friend WithEvents txtManagerEfirNum As System.Windows.Forms.TextBox
    Friend WithEvents txtPhone As MaskedTextBox
    Friend WithEvents lblManagerPhone As Label
    Friend WithEvents btnOpen As System.Windows.Forms.Button
    Friend WithEvents btnSend As System.Windows.Forms.Button
    Friend WithEvents checkBoxOk As System.Windows.Forms.CheckBox
    Friend WithEvents txtManagerFirstName As System.Windows.Forms.TextBox
    Friend WithEvents txtManagerMiddleName As System.Windows.Forms.TextBox
    Friend WithEvents lblManagerFirstName As System.Windows.Forms.Label
    Friend WithEvents lblManagerMiddleName As System.Windows.Forms.Label
    Friend WithEvents lblDocumentText As System.Windows.Forms.Label
    Friend WithEvents txtSelectedCert As TextBox
    Friend WithEvents lblSelectedCert As Label
    Friend WithEvents lnkSelectCert As LinkLabel
    Friend WithEvents tipValidation As ToolTip
    Friend WithEvents txtAgreement As TextBox
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Label2 As Label
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents LinkLabel2 As System.Windows.Forms.LinkLabel
End Class
End Namespace
