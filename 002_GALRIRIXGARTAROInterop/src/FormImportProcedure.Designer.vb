Namespace GALRIRIX.GARTARO.Interop
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormImportProcedure
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormImportProcedure))
        Me.pnlTop = New System.Windows.Forms.Panel()
        Me.lblStepDesc = New System.Windows.Forms.Label()
        Me.lblSubStepDesc = New System.Windows.Forms.Label()
        Me.pnlWithCheckBox = New System.Windows.Forms.Panel()
        Me.LblManager = New System.Windows.Forms.Label()
        Me.linkChooseManager = New GALRIRIX.GARTARO.UIBase.UCObjectPicker()
        Me.checkBoxRegistryCreditor = New System.Windows.Forms.CheckBox()
        Me.checkBoxCurrentRequest = New System.Windows.Forms.CheckBox()
        Me.linkUnselectAll = New System.Windows.Forms.LinkLabel()
        Me.checkBoxFinAnaliz = New System.Windows.Forms.CheckBox()
        Me.checkBoxIncome = New System.Windows.Forms.CheckBox()
        Me.checkBoxMassa = New System.Windows.Forms.CheckBox()
        Me.checkBoxNote = New System.Windows.Forms.CheckBox()
        Me.checkBoxAssembly = New System.Windows.Forms.CheckBox()
        Me.checkBoxMail = New System.Windows.Forms.CheckBox()
        Me.checkBoxProperties = New System.Windows.Forms.CheckBox()
        Me.linkSelectAll = New System.Windows.Forms.LinkLabel()
        Me.pnlWithProgressbar = New System.Windows.Forms.Panel()
        Me.ProgressBar = New System.Windows.Forms.ProgressBar()
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.TextBoxPath = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.OpenDialog = New System.Windows.Forms.OpenFileDialog()
        Me.pnlBottom = New System.Windows.Forms.Panel()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnNext = New System.Windows.Forms.Button()
        Me.btnBack = New System.Windows.Forms.Button()
        Me.pbWhiteBottom = New System.Windows.Forms.PictureBox()
        Me.pbGrayBottom = New System.Windows.Forms.PictureBox()
        Me.pnlTop.SuspendLayout()
        Me.pnlWithCheckBox.SuspendLayout()
        Me.pnlWithProgressbar.SuspendLayout()
        Me.pnlBottom.SuspendLayout()
        CType(Me.pbWhiteBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbGrayBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlTop
        '
        Me.pnlTop.BackColor = System.Drawing.SystemColors.Window
        Me.pnlTop.Controls.Add(Me.lblStepDesc)
        Me.pnlTop.Controls.Add(Me.lblSubStepDesc)
        Me.pnlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlTop.Location = New System.Drawing.Point(0, 0)
        Me.pnlTop.Name = "pnlTop"
        Me.pnlTop.Size = New System.Drawing.Size(522, 39)
        Me.pnlTop.TabIndex = 4
        '
        'lblStepDesc
        '
        Me.lblStepDesc.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblStepDesc.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblStepDesc.Location = New System.Drawing.Point(21, 7)
        Me.lblStepDesc.Name = "lblStepDesc"
        Me.lblStepDesc.Size = New System.Drawing.Size(456, 16)
        Me.lblStepDesc.TabIndex = 1
        Me.lblStepDesc.Text = "Выберите данные по процедуре для импорта"
        Me.lblStepDesc.UseMnemonic = False
        '
        'lblSubStepDesc
        '
        Me.lblSubStepDesc.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSubStepDesc.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblSubStepDesc.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblSubStepDesc.Location = New System.Drawing.Point(54, 23)
        Me.lblSubStepDesc.Name = "lblSubStepDesc"
        Me.lblSubStepDesc.Size = New System.Drawing.Size(375, 0)
        Me.lblSubStepDesc.TabIndex = 1
        Me.lblSubStepDesc.UseMnemonic = False
        '
        'pnlWithCheckBox
        '
        Me.pnlWithCheckBox.Controls.Add(Me.LblManager)
        Me.pnlWithCheckBox.Controls.Add(Me.linkChooseManager)
        Me.pnlWithCheckBox.Controls.Add(Me.checkBoxRegistryCreditor)
        Me.pnlWithCheckBox.Controls.Add(Me.checkBoxCurrentRequest)
        Me.pnlWithCheckBox.Controls.Add(Me.linkUnselectAll)
        Me.pnlWithCheckBox.Controls.Add(Me.checkBoxFinAnaliz)
        Me.pnlWithCheckBox.Controls.Add(Me.checkBoxIncome)
        Me.pnlWithCheckBox.Controls.Add(Me.checkBoxMassa)
        Me.pnlWithCheckBox.Controls.Add(Me.checkBoxNote)
        Me.pnlWithCheckBox.Controls.Add(Me.checkBoxAssembly)
        Me.pnlWithCheckBox.Controls.Add(Me.checkBoxMail)
        Me.pnlWithCheckBox.Controls.Add(Me.checkBoxProperties)
        Me.pnlWithCheckBox.Controls.Add(Me.linkSelectAll)
        Me.pnlWithCheckBox.Location = New System.Drawing.Point(0, 40)
        Me.pnlWithCheckBox.Name = "pnlWithCheckBox"
        Me.pnlWithCheckBox.Size = New System.Drawing.Size(522, 240)
        Me.pnlWithCheckBox.TabIndex = 17
        '
        'LblManager
        '
        Me.LblManager.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LblManager.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.LblManager.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.LblManager.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LblManager.Location = New System.Drawing.Point(12, 11)
        Me.LblManager.Name = "LblManager"
        Me.LblManager.Size = New System.Drawing.Size(102, 20)
        Me.LblManager.TabIndex = 14
        Me.LblManager.Text = "Управляющий"
        Me.LblManager.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'linkChooseManager
        '
        Me.linkChooseManager.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.linkChooseManager.BackColor = System.Drawing.Color.Transparent
        Me.linkChooseManager.Location = New System.Drawing.Point(119, 11)
        Me.linkChooseManager.Margin = New System.Windows.Forms.Padding(2)
        Me.linkChooseManager.Name = "linkChooseManager"
        Me.linkChooseManager.Size = New System.Drawing.Size(388, 20)
        Me.linkChooseManager.TabIndex = 15
        '
        'checkBoxRegistryCreditor
        '
        Me.checkBoxRegistryCreditor.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.checkBoxRegistryCreditor.Checked = True
        Me.checkBoxRegistryCreditor.CheckState = System.Windows.Forms.CheckState.Checked
        Me.checkBoxRegistryCreditor.Location = New System.Drawing.Point(15, 45)
        Me.checkBoxRegistryCreditor.Name = "checkBoxRegistryCreditor"
        Me.checkBoxRegistryCreditor.Size = New System.Drawing.Size(191, 20)
        Me.checkBoxRegistryCreditor.TabIndex = 18
        Me.checkBoxRegistryCreditor.Text = "Реестр кредиторов"
        Me.checkBoxRegistryCreditor.UseVisualStyleBackColor = True
        '
        'checkBoxCurrentRequest
        '
        Me.checkBoxCurrentRequest.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.checkBoxCurrentRequest.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.checkBoxCurrentRequest.Checked = True
        Me.checkBoxCurrentRequest.CheckState = System.Windows.Forms.CheckState.Checked
        Me.checkBoxCurrentRequest.Location = New System.Drawing.Point(15, 74)
        Me.checkBoxCurrentRequest.Name = "checkBoxCurrentRequest"
        Me.checkBoxCurrentRequest.Size = New System.Drawing.Size(191, 20)
        Me.checkBoxCurrentRequest.TabIndex = 16
        Me.checkBoxCurrentRequest.Text = "Текущие требования"
        Me.checkBoxCurrentRequest.UseVisualStyleBackColor = True
        '
        'linkUnselectAll
        '
        Me.linkUnselectAll.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.linkUnselectAll.Location = New System.Drawing.Point(132, 208)
        Me.linkUnselectAll.Name = "linkUnselectAll"
        Me.linkUnselectAll.Size = New System.Drawing.Size(106, 20)
        Me.linkUnselectAll.TabIndex = 26
        Me.linkUnselectAll.TabStop = True
        Me.linkUnselectAll.Text = "Снять всё"
        '
        'checkBoxFinAnaliz
        '
        Me.checkBoxFinAnaliz.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.checkBoxFinAnaliz.Checked = True
        Me.checkBoxFinAnaliz.CheckState = System.Windows.Forms.CheckState.Checked
        Me.checkBoxFinAnaliz.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.checkBoxFinAnaliz.Location = New System.Drawing.Point(15, 135)
        Me.checkBoxFinAnaliz.Name = "checkBoxFinAnaliz"
        Me.checkBoxFinAnaliz.Size = New System.Drawing.Size(123, 20)
        Me.checkBoxFinAnaliz.TabIndex = 20
        Me.checkBoxFinAnaliz.Text = "Финанализ"
        Me.checkBoxFinAnaliz.UseVisualStyleBackColor = True
        '
        'checkBoxIncome
        '
        Me.checkBoxIncome.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.checkBoxIncome.Checked = True
        Me.checkBoxIncome.CheckState = System.Windows.Forms.CheckState.Checked
        Me.checkBoxIncome.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.checkBoxIncome.Location = New System.Drawing.Point(258, 45)
        Me.checkBoxIncome.Name = "checkBoxIncome"
        Me.checkBoxIncome.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.checkBoxIncome.Size = New System.Drawing.Size(160, 20)
        Me.checkBoxIncome.TabIndex = 21
        Me.checkBoxIncome.Text = "Доходы/Расходы"
        Me.checkBoxIncome.UseVisualStyleBackColor = True
        '
        'checkBoxMassa
        '
        Me.checkBoxMassa.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.checkBoxMassa.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.checkBoxMassa.Checked = True
        Me.checkBoxMassa.CheckState = System.Windows.Forms.CheckState.Checked
        Me.checkBoxMassa.Location = New System.Drawing.Point(15, 105)
        Me.checkBoxMassa.Name = "checkBoxMassa"
        Me.checkBoxMassa.Size = New System.Drawing.Size(168, 20)
        Me.checkBoxMassa.TabIndex = 17
        Me.checkBoxMassa.Text = "Конкурсная масса"
        Me.checkBoxMassa.UseVisualStyleBackColor = True
        '
        'checkBoxNote
        '
        Me.checkBoxNote.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.checkBoxNote.Checked = True
        Me.checkBoxNote.CheckState = System.Windows.Forms.CheckState.Checked
        Me.checkBoxNote.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.checkBoxNote.Location = New System.Drawing.Point(258, 75)
        Me.checkBoxNote.Name = "checkBoxNote"
        Me.checkBoxNote.Size = New System.Drawing.Size(249, 20)
        Me.checkBoxNote.TabIndex = 22
        Me.checkBoxNote.Text = "Примечания (во всех разделах)"
        Me.checkBoxNote.UseVisualStyleBackColor = True
        '
        'checkBoxAssembly
        '
        Me.checkBoxAssembly.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.checkBoxAssembly.Enabled = False
        Me.checkBoxAssembly.ForeColor = System.Drawing.SystemColors.ButtonShadow
        Me.checkBoxAssembly.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.checkBoxAssembly.Location = New System.Drawing.Point(258, 105)
        Me.checkBoxAssembly.Name = "checkBoxAssembly"
        Me.checkBoxAssembly.Size = New System.Drawing.Size(191, 20)
        Me.checkBoxAssembly.TabIndex = 23
        Me.checkBoxAssembly.Text = "Собрания кредиторов"
        Me.checkBoxAssembly.UseVisualStyleBackColor = True
        '
        'checkBoxMail
        '
        Me.checkBoxMail.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.checkBoxMail.Enabled = False
        Me.checkBoxMail.ForeColor = System.Drawing.SystemColors.ButtonShadow
        Me.checkBoxMail.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.checkBoxMail.Location = New System.Drawing.Point(258, 135)
        Me.checkBoxMail.Name = "checkBoxMail"
        Me.checkBoxMail.Size = New System.Drawing.Size(168, 20)
        Me.checkBoxMail.TabIndex = 24
        Me.checkBoxMail.Text = "Делопроизводство"
        Me.checkBoxMail.UseVisualStyleBackColor = True
        '
        'checkBoxProperties
        '
        Me.checkBoxProperties.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.checkBoxProperties.Checked = True
        Me.checkBoxProperties.CheckState = System.Windows.Forms.CheckState.Checked
        Me.checkBoxProperties.Location = New System.Drawing.Point(15, 161)
        Me.checkBoxProperties.Name = "checkBoxProperties"
        Me.checkBoxProperties.Size = New System.Drawing.Size(504, 23)
        Me.checkBoxProperties.TabIndex = 19
        Me.checkBoxProperties.Text = "Текущие свойства контрагентов стирать и брать из файла импорта"
        Me.checkBoxProperties.UseVisualStyleBackColor = True
        '
        'linkSelectAll
        '
        Me.linkSelectAll.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.linkSelectAll.Location = New System.Drawing.Point(12, 208)
        Me.linkSelectAll.Name = "linkSelectAll"
        Me.linkSelectAll.Size = New System.Drawing.Size(99, 20)
        Me.linkSelectAll.TabIndex = 25
        Me.linkSelectAll.TabStop = True
        Me.linkSelectAll.Text = "Выбрать всё"
        '
        'pnlWithProgressbar
        '
        Me.pnlWithProgressbar.Controls.Add(Me.ProgressBar)
        Me.pnlWithProgressbar.Controls.Add(Me.lblInfo)
        Me.pnlWithProgressbar.Location = New System.Drawing.Point(3, 40)
        Me.pnlWithProgressbar.Name = "pnlWithProgressbar"
        Me.pnlWithProgressbar.Size = New System.Drawing.Size(519, 237)
        Me.pnlWithProgressbar.TabIndex = 17
        '
        'ProgressBar
        '
        Me.ProgressBar.Location = New System.Drawing.Point(14, 161)
        Me.ProgressBar.Maximum = 108
        Me.ProgressBar.Name = "ProgressBar"
        Me.ProgressBar.Size = New System.Drawing.Size(483, 27)
        Me.ProgressBar.TabIndex = 18
        '
        'lblInfo
        '
        Me.lblInfo.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblInfo.AutoSize = True
        Me.lblInfo.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblInfo.Location = New System.Drawing.Point(18, 135)
        Me.lblInfo.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(224, 17)
        Me.lblInfo.TabIndex = 3
        Me.lblInfo.Text = "Идет импорт данных из файла...."
        '
        'TextBoxPath
        '
        Me.TextBoxPath.Location = New System.Drawing.Point(32, 170)
        Me.TextBoxPath.Name = "TextBoxPath"
        Me.TextBoxPath.Size = New System.Drawing.Size(448, 22)
        Me.TextBoxPath.TabIndex = 10
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label4.Location = New System.Drawing.Point(32, 150)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(191, 13)
        Me.Label4.TabIndex = 11
        Me.Label4.Text = "Укажите путь до пакета с файлами:"
        '
        'OpenDialog
        '
        Me.OpenDialog.DefaultExt = "xml"
        Me.OpenDialog.Filter = "xml files (*.xml)|*.xml"
        Me.OpenDialog.RestoreDirectory = True
        Me.OpenDialog.Title = "Выберите файл для импорта"
        '
        'pnlBottom
        '
        Me.pnlBottom.Controls.Add(Me.btnCancel)
        Me.pnlBottom.Controls.Add(Me.btnNext)
        Me.pnlBottom.Controls.Add(Me.btnBack)
        Me.pnlBottom.Controls.Add(Me.pbWhiteBottom)
        Me.pnlBottom.Controls.Add(Me.pbGrayBottom)
        Me.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlBottom.Location = New System.Drawing.Point(0, 281)
        Me.pnlBottom.Name = "pnlBottom"
        Me.pnlBottom.Size = New System.Drawing.Size(522, 54)
        Me.pnlBottom.TabIndex = 18
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(390, 13)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(110, 29)
        Me.btnCancel.TabIndex = 7
        Me.btnCancel.Text = "Отмена"
        '
        'btnNext
        '
        Me.btnNext.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnNext.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnNext.Location = New System.Drawing.Point(260, 13)
        Me.btnNext.Name = "btnNext"
        Me.btnNext.Size = New System.Drawing.Size(110, 29)
        Me.btnNext.TabIndex = 6
        Me.btnNext.Text = "&Далее >"
        '
        'btnBack
        '
        Me.btnBack.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnBack.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnBack.Location = New System.Drawing.Point(128, 13)
        Me.btnBack.Name = "btnBack"
        Me.btnBack.Size = New System.Drawing.Size(110, 29)
        Me.btnBack.TabIndex = 5
        Me.btnBack.Text = "< &Назад"
        '
        'pbWhiteBottom
        '
        Me.pbWhiteBottom.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.pbWhiteBottom.Dock = System.Windows.Forms.DockStyle.Top
        Me.pbWhiteBottom.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.pbWhiteBottom.Location = New System.Drawing.Point(0, 1)
        Me.pbWhiteBottom.Name = "pbWhiteBottom"
        Me.pbWhiteBottom.Size = New System.Drawing.Size(522, 1)
        Me.pbWhiteBottom.TabIndex = 1
        Me.pbWhiteBottom.TabStop = False
        '
        'pbGrayBottom
        '
        Me.pbGrayBottom.BackColor = System.Drawing.SystemColors.ControlDark
        Me.pbGrayBottom.Dock = System.Windows.Forms.DockStyle.Top
        Me.pbGrayBottom.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.pbGrayBottom.Location = New System.Drawing.Point(0, 0)
        Me.pbGrayBottom.Name = "pbGrayBottom"
        Me.pbGrayBottom.Size = New System.Drawing.Size(522, 1)
        Me.pbGrayBottom.TabIndex = 0
        Me.pbGrayBottom.TabStop = False
        '
        'FormImportProcedure
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(522, 335)
        Me.Controls.Add(Me.pnlBottom)
        Me.Controls.Add(Me.pnlWithProgressbar)
        Me.Controls.Add(Me.pnlWithCheckBox)
        Me.Controls.Add(Me.pnlTop)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormImportProcedure"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Импорт процедуры"
        Me.pnlTop.ResumeLayout(False)
        Me.pnlWithCheckBox.ResumeLayout(False)
        Me.pnlWithProgressbar.ResumeLayout(False)
        Me.pnlWithProgressbar.PerformLayout()
        Me.pnlBottom.ResumeLayout(False)
        CType(Me.pbWhiteBottom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbGrayBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents pnlTop As System.Windows.Forms.Panel
    Friend WithEvents lblStepDesc As System.Windows.Forms.Label
    Friend WithEvents lblSubStepDesc As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents OpenDialog As System.Windows.Forms.OpenFileDialog
    Public WithEvents TextBoxPath As System.Windows.Forms.TextBox
    Friend WithEvents pnlWithCheckBox As System.Windows.Forms.Panel
    Friend WithEvents pnlBottom As System.Windows.Forms.Panel
    Friend WithEvents pbWhiteBottom As System.Windows.Forms.PictureBox
    Friend WithEvents pbGrayBottom As System.Windows.Forms.PictureBox
    Friend WithEvents btnNext As System.Windows.Forms.Button
    Friend WithEvents btnBack As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents LblManager As System.Windows.Forms.Label
    Friend WithEvents linkChooseManager As GALRIRIX.GARTARO.UIBase.UCObjectPicker
    Friend WithEvents checkBoxRegistryCreditor As System.Windows.Forms.CheckBox
    Friend WithEvents checkBoxCurrentRequest As System.Windows.Forms.CheckBox
    Friend WithEvents linkUnselectAll As System.Windows.Forms.LinkLabel
    Friend WithEvents checkBoxFinAnaliz As System.Windows.Forms.CheckBox
    Friend WithEvents checkBoxIncome As System.Windows.Forms.CheckBox
    Friend WithEvents checkBoxMassa As System.Windows.Forms.CheckBox
    Friend WithEvents checkBoxNote As System.Windows.Forms.CheckBox
    Friend WithEvents checkBoxAssembly As System.Windows.Forms.CheckBox
    Friend WithEvents checkBoxMail As System.Windows.Forms.CheckBox
    Friend WithEvents checkBoxProperties As System.Windows.Forms.CheckBox
    Friend WithEvents pnlWithProgressbar As System.Windows.Forms.Panel
    Friend WithEvents ProgressBar As System.Windows.Forms.ProgressBar
    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents linkSelectAll As System.Windows.Forms.LinkLabel
End Class
End Namespace
