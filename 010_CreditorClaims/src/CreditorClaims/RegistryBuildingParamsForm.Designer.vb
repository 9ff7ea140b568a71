Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RegistryBuildingParamsForm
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
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.cbCopyToStorage = New System.Windows.Forms.CheckBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.linkCreditors = New GALRIRIX.GARTARO.UIBase.UCObjectPicker()
        Me.cbIsSingleCreditor = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cbOldRegistryHolder = New System.Windows.Forms.CheckBox()
        Me.txtOldRegistryHolder = New System.Windows.Forms.TextBox()
        Me.txtDate = New System.Windows.Forms.MaskedTextBox()
        Me.DatePicker2 = New GALRIRIX.GARTARO.Common.DatePicker()
        Me.tpValidation = New System.Windows.Forms.ToolTip(Me.components)
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.btnCancel)
        Me.Panel1.Controls.Add(Me.btnOk)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 210)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(491, 38)
        Me.Panel1.TabIndex = 201
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(392, 10)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 24)
        Me.btnCancel.TabIndex = 230
        Me.btnCancel.Text = "Отмена"
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOk.Location = New System.Drawing.Point(290, 10)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(96, 24)
        Me.btnOk.TabIndex = 220
        Me.btnOk.Text = "ОК"
        '
        'cbCopyToStorage
        '
        Me.cbCopyToStorage.Checked = True
        Me.cbCopyToStorage.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbCopyToStorage.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbCopyToStorage.Location = New System.Drawing.Point(12, 183)
        Me.cbCopyToStorage.Name = "cbCopyToStorage"
        Me.cbCopyToStorage.Size = New System.Drawing.Size(467, 20)
        Me.cbCopyToStorage.TabIndex = 13
        Me.cbCopyToStorage.Text = "Сохранить в файловом хранилище"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.Label2)
        Me.Panel2.Controls.Add(Me.linkCreditors)
        Me.Panel2.Controls.Add(Me.cbIsSingleCreditor)
        Me.Panel2.Controls.Add(Me.Label1)
        Me.Panel2.Controls.Add(Me.cbCopyToStorage)
        Me.Panel2.Controls.Add(Me.cbOldRegistryHolder)
        Me.Panel2.Controls.Add(Me.txtOldRegistryHolder)
        Me.Panel2.Controls.Add(Me.txtDate)
        Me.Panel2.Controls.Add(Me.DatePicker2)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(491, 210)
        Me.Panel2.TabIndex = 202
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label2.Location = New System.Drawing.Point(12, 143)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(61, 13)
        Me.Label2.TabIndex = 16
        Me.Label2.Text = "Кредитор:"
        '
        'linkCreditors
        '
        Me.linkCreditors.Location = New System.Drawing.Point(96, 140)
        Me.linkCreditors.Name = "cmbCreditors"
        Me.linkCreditors.Size = New System.Drawing.Size(383, 21)
        Me.linkCreditors.TabIndex = 15
        '
        'cbIsSingleCreditor
        '
        Me.cbIsSingleCreditor.AutoSize = True
        Me.cbIsSingleCreditor.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbIsSingleCreditor.Location = New System.Drawing.Point(12, 117)
        Me.cbIsSingleCreditor.Name = "cbIsSingleCreditor"
        Me.cbIsSingleCreditor.Size = New System.Drawing.Size(197, 18)
        Me.cbIsSingleCreditor.TabIndex = 14
        Me.cbIsSingleCreditor.Text = "Выписка из реестра кредиторов"
        Me.cbIsSingleCreditor.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label1.Location = New System.Drawing.Point(12, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(37, 13)
        Me.Label1.TabIndex = 13
        Me.Label1.Text = "Дата:"
        '
        'cbOldRegistryHolder
        '
        Me.cbOldRegistryHolder.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbOldRegistryHolder.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbOldRegistryHolder.Location = New System.Drawing.Point(12, 47)
        Me.cbOldRegistryHolder.Name = "cbOldRegistryHolder"
        Me.cbOldRegistryHolder.Size = New System.Drawing.Size(467, 20)
        Me.cbOldRegistryHolder.TabIndex = 11
        Me.cbOldRegistryHolder.Text = "Предыдущий реестродержатель"
        '
        'txtOldRegistryHolder
        '
        Me.txtOldRegistryHolder.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtOldRegistryHolder.Enabled = False
        Me.txtOldRegistryHolder.Location = New System.Drawing.Point(12, 73)
        Me.txtOldRegistryHolder.Name = "txtOldRegistryHolder"
        Me.txtOldRegistryHolder.Size = New System.Drawing.Size(467, 21)
        Me.txtOldRegistryHolder.TabIndex = 12
        '
        'txtDate
        '
        Me.txtDate.Location = New System.Drawing.Point(70, 12)
        Me.txtDate.Mask = "00/00/0000"
        Me.txtDate.Name = "txtDate"
        Me.txtDate.Size = New System.Drawing.Size(96, 21)
        Me.txtDate.TabIndex = 9
        Me.txtDate.ValidatingType = GetType(Date)
        '
        'DatePicker2
        '
        Me.DatePicker2.DateFormat = GALRIRIX.GARTARO.Common.Util.DateFormat.Default
        Me.DatePicker2.Location = New System.Drawing.Point(172, 12)
        Me.DatePicker2.Name = "DatePicker2"
        Me.DatePicker2.Size = New System.Drawing.Size(16, 16)
        Me.DatePicker2.TabIndex = 10
        '
        'RegistryBuildingsParams
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(491, 248)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "RegistryBuildingsParams"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Формирование реестра жилых помещений"
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents cbCopyToStorage As System.Windows.Forms.CheckBox
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents txtDate As System.Windows.Forms.MaskedTextBox
    Friend WithEvents DatePicker2 As GALRIRIX.GARTARO.Common.DatePicker
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cbOldRegistryHolder As System.Windows.Forms.CheckBox
    Friend WithEvents txtOldRegistryHolder As System.Windows.Forms.TextBox
    Friend WithEvents tpValidation As System.Windows.Forms.ToolTip
    Friend WithEvents cbIsSingleCreditor As System.Windows.Forms.CheckBox
    Friend WithEvents linkCreditors As GALRIRIX.GARTARO.UIBase.UCObjectPicker
    Friend WithEvents Label2 As System.Windows.Forms.Label
End Class
End Namespace
