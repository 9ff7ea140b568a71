Namespace GALRIRIX.GARTARO.Interop
Partial Class FormImportFromAuction
    Inherits System.Windows.Forms.Form

    'Форма переопределяет метод Dispose для очистки списка компонентов.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents pnlTop As System.Windows.Forms.Panel
    Friend WithEvents lblStepDesc As System.Windows.Forms.Label
    Friend WithEvents lblStepSubDesc As System.Windows.Forms.Label
    Friend WithEvents pbGrayTop As System.Windows.Forms.PictureBox
    Friend WithEvents pbWhiteTop As System.Windows.Forms.PictureBox
    Friend WithEvents pnlPage1 As System.Windows.Forms.Panel
    Friend WithEvents btnNext As System.Windows.Forms.Button
    Friend WithEvents btnBack As System.Windows.Forms.Button
    Friend WithEvents pbWhiteBottom As System.Windows.Forms.PictureBox
    Friend WithEvents pbGrayBottom As System.Windows.Forms.PictureBox
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents pnlBottom As System.Windows.Forms.Panel
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents OpenDialog As System.Windows.Forms.OpenFileDialog
    Public WithEvents TextBoxPathExcel As System.Windows.Forms.TextBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FormImportFromAuction))
        Me.pnlTop = New System.Windows.Forms.Panel
        Me.lblStepSubDesc = New System.Windows.Forms.Label
        Me.lblStepDesc = New System.Windows.Forms.Label
        Me.pbGrayTop = New System.Windows.Forms.PictureBox
        Me.pbWhiteTop = New System.Windows.Forms.PictureBox
        Me.pnlPage1 = New System.Windows.Forms.Panel
        Me.Button1 = New System.Windows.Forms.Button
        Me.TextBoxPathExcel = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.btnNext = New System.Windows.Forms.Button
        Me.btnBack = New System.Windows.Forms.Button
        Me.pbWhiteBottom = New System.Windows.Forms.PictureBox
        Me.pbGrayBottom = New System.Windows.Forms.PictureBox
        Me.btnCancel = New System.Windows.Forms.Button
        Me.pnlBottom = New System.Windows.Forms.Panel
        Me.OpenDialog = New System.Windows.Forms.OpenFileDialog
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.PictureBox2 = New System.Windows.Forms.PictureBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.ProgressBar = New System.Windows.Forms.ProgressBar
        Me.Label1 = New System.Windows.Forms.Label
        Me.LabelInfo = New System.Windows.Forms.Label
        Me.pnlPage3 = New System.Windows.Forms.Panel
        Me.pnlTop.SuspendLayout()
        Me.pnlPage1.SuspendLayout()
        Me.pnlBottom.SuspendLayout()
        Me.pnlPage3.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlTop
        '
        Me.pnlTop.BackColor = System.Drawing.SystemColors.Window
        Me.pnlTop.Controls.Add(Me.lblStepSubDesc)
        Me.pnlTop.Controls.Add(Me.lblStepDesc)
        Me.pnlTop.Controls.Add(Me.pbGrayTop)
        Me.pnlTop.Controls.Add(Me.pbWhiteTop)
        Me.pnlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlTop.Location = New System.Drawing.Point(0, 0)
        Me.pnlTop.Name = "pnlTop"
        Me.pnlTop.Size = New System.Drawing.Size(604, 60)
        Me.pnlTop.TabIndex = 4
        '
        'lblStepSubDesc
        '
        Me.lblStepSubDesc.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblStepSubDesc.Location = New System.Drawing.Point(58, 28)
        Me.lblStepSubDesc.Name = "lblStepSubDesc"
        Me.lblStepSubDesc.Size = New System.Drawing.Size(518, 28)
        Me.lblStepSubDesc.TabIndex = 6
        Me.lblStepSubDesc.Text = "[Описание шага]"
        Me.lblStepSubDesc.UseMnemonic = False
        '
        'lblStepDesc
        '
        Me.lblStepDesc.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblStepDesc.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblStepDesc.Location = New System.Drawing.Point(29, 12)
        Me.lblStepDesc.Name = "lblStepDesc"
        Me.lblStepDesc.Size = New System.Drawing.Size(456, 16)
        Me.lblStepDesc.TabIndex = 5
        Me.lblStepDesc.Text = "[Описание шага]"
        Me.lblStepDesc.UseMnemonic = False
        '
        'pbGrayTop
        '
        Me.pbGrayTop.BackColor = System.Drawing.SystemColors.ControlDark
        Me.pbGrayTop.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pbGrayTop.Location = New System.Drawing.Point(0, 58)
        Me.pbGrayTop.Name = "pbGrayTop"
        Me.pbGrayTop.Size = New System.Drawing.Size(604, 1)
        Me.pbGrayTop.TabIndex = 3
        Me.pbGrayTop.TabStop = False
        '
        'pbWhiteTop
        '
        Me.pbWhiteTop.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.pbWhiteTop.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pbWhiteTop.Location = New System.Drawing.Point(0, 59)
        Me.pbWhiteTop.Name = "pbWhiteTop"
        Me.pbWhiteTop.Size = New System.Drawing.Size(604, 1)
        Me.pbWhiteTop.TabIndex = 2
        Me.pbWhiteTop.TabStop = False
        '
        'pnlPage1
        '
        Me.pnlPage1.Controls.Add(Me.Button1)
        Me.pnlPage1.Controls.Add(Me.TextBoxPathExcel)
        Me.pnlPage1.Controls.Add(Me.Label5)
        Me.pnlPage1.Controls.Add(Me.Label4)
        Me.pnlPage1.Location = New System.Drawing.Point(0, 60)
        Me.pnlPage1.Name = "pnlPage1"
        Me.pnlPage1.Size = New System.Drawing.Size(605, 228)
        Me.pnlPage1.TabIndex = 8
        '
        'Button1
        '
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Button1.Location = New System.Drawing.Point(488, 170)
        Me.Button1.Name = "Button1"
        Me.Button1.TabIndex = 12
        Me.Button1.Text = "Выбрать"
        '
        'TextBoxPathExcel
        '
        Me.TextBoxPathExcel.Location = New System.Drawing.Point(32, 170)
        Me.TextBoxPathExcel.Name = "TextBoxPathExcel"
        Me.TextBoxPathExcel.Size = New System.Drawing.Size(448, 21)
        Me.TextBoxPathExcel.TabIndex = 10
        Me.TextBoxPathExcel.Text = ""
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label5.Location = New System.Drawing.Point(32, 30)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(339, 17)
        Me.Label5.TabIndex = 8
        Me.Label5.Text = "Мастер импортирует данные из программы «Формула торгов»."
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label4.Location = New System.Drawing.Point(32, 150)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(193, 17)
        Me.Label4.TabIndex = 11
        Me.Label4.Text = "Укажите путь до пакета с файлами:"
        '
        'btnNext
        '
        Me.btnNext.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnNext.Location = New System.Drawing.Point(394, 16)
        Me.btnNext.Name = "btnNext"
        Me.btnNext.Size = New System.Drawing.Size(91, 23)
        Me.btnNext.TabIndex = 3
        Me.btnNext.Text = "&Далее >"
        '
        'btnBack
        '
        Me.btnBack.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnBack.Location = New System.Drawing.Point(302, 16)
        Me.btnBack.Name = "btnBack"
        Me.btnBack.Size = New System.Drawing.Size(92, 23)
        Me.btnBack.TabIndex = 2
        Me.btnBack.Text = "< &Назад"
        '
        'pbWhiteBottom
        '
        Me.pbWhiteBottom.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.pbWhiteBottom.Dock = System.Windows.Forms.DockStyle.Top
        Me.pbWhiteBottom.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.pbWhiteBottom.Location = New System.Drawing.Point(0, 1)
        Me.pbWhiteBottom.Name = "pbWhiteBottom"
        Me.pbWhiteBottom.Size = New System.Drawing.Size(604, 1)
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
        Me.pbGrayBottom.Size = New System.Drawing.Size(604, 1)
        Me.pbGrayBottom.TabIndex = 0
        Me.pbGrayBottom.TabStop = False
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(499, 16)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(91, 23)
        Me.btnCancel.TabIndex = 4
        Me.btnCancel.Text = "Отмена"
        '
        'pnlBottom
        '
        Me.pnlBottom.Controls.Add(Me.btnNext)
        Me.pnlBottom.Controls.Add(Me.btnBack)
        Me.pnlBottom.Controls.Add(Me.pbWhiteBottom)
        Me.pnlBottom.Controls.Add(Me.pbGrayBottom)
        Me.pnlBottom.Controls.Add(Me.btnCancel)
        Me.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlBottom.Location = New System.Drawing.Point(0, 292)
        Me.pnlBottom.Name = "pnlBottom"
        Me.pnlBottom.Size = New System.Drawing.Size(604, 48)
        Me.pnlBottom.TabIndex = 0
        '
        'OpenDialog
        '
        Me.OpenDialog.DefaultExt = "zpc"
        Me.OpenDialog.Filter = "Zpc files (*.zpc)|*.zpc"
        Me.OpenDialog.RestoreDirectory = True
        Me.OpenDialog.Title = "Импортирование данных"
        '
        'ImageList1
        '
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        '
        'PictureBox2
        '
        Me.PictureBox2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.PictureBox2.Location = New System.Drawing.Point(60, 88)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(16, 16)
        Me.PictureBox2.TabIndex = 16
        Me.PictureBox2.TabStop = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label3.Location = New System.Drawing.Point(80, 88)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(135, 17)
        Me.Label3.TabIndex = 15
        Me.Label3.Text = "Импортирование данных"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label2.Location = New System.Drawing.Point(80, 64)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(83, 17)
        Me.Label2.TabIndex = 14
        Me.Label2.Text = "Анализ данных"
        '
        'PictureBox1
        '
        Me.PictureBox1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.PictureBox1.Location = New System.Drawing.Point(60, 64)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(16, 16)
        Me.PictureBox1.TabIndex = 13
        Me.PictureBox1.TabStop = False
        '
        'ProgressBar
        '
        Me.ProgressBar.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.ProgressBar.Location = New System.Drawing.Point(28, 189)
        Me.ProgressBar.Name = "ProgressBar"
        Me.ProgressBar.Size = New System.Drawing.Size(560, 21)
        Me.ProgressBar.TabIndex = 3
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label1.Location = New System.Drawing.Point(28, 36)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(336, 23)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Подождите, пока закончатся все этапы импорта:"
        '
        'LabelInfo
        '
        Me.LabelInfo.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.LabelInfo.Location = New System.Drawing.Point(28, 168)
        Me.LabelInfo.Name = "LabelInfo"
        Me.LabelInfo.Size = New System.Drawing.Size(560, 16)
        Me.LabelInfo.TabIndex = 5
        '
        'pnlPage3
        '
        Me.pnlPage3.Controls.Add(Me.PictureBox2)
        Me.pnlPage3.Controls.Add(Me.Label3)
        Me.pnlPage3.Controls.Add(Me.Label2)
        Me.pnlPage3.Controls.Add(Me.PictureBox1)
        Me.pnlPage3.Controls.Add(Me.ProgressBar)
        Me.pnlPage3.Controls.Add(Me.Label1)
        Me.pnlPage3.Controls.Add(Me.LabelInfo)
        Me.pnlPage3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.pnlPage3.Location = New System.Drawing.Point(0, 60)
        Me.pnlPage3.Name = "pnlPage3"
        Me.pnlPage3.Size = New System.Drawing.Size(605, 228)
        Me.pnlPage3.TabIndex = 7
        '
        'FormImportFromAuction
        '
        Me.AcceptButton = Me.btnNext
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(604, 340)
        Me.Controls.Add(Me.pnlBottom)
        Me.Controls.Add(Me.pnlTop)
        Me.Controls.Add(Me.pnlPage3)
        Me.Controls.Add(Me.pnlPage1)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormImportFromAuction"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Экспорт в «Формулу торгов»"
        Me.pnlTop.ResumeLayout(False)
        Me.pnlPage1.ResumeLayout(False)
        Me.pnlBottom.ResumeLayout(False)
        Me.pnlPage3.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
#Region "Wizard - implementation"
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents ProgressBar As System.Windows.Forms.ProgressBar
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents LabelInfo As System.Windows.Forms.Label
    Friend WithEvents pnlPage3 As System.Windows.Forms.Panel
#End Region
End Class
End Namespace
