Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ProcedureMoveForm
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents btnMove As System.Windows.Forms.Button
    Friend WithEvents panMain As System.Windows.Forms.Panel
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lblCombo As System.Windows.Forms.Label
    Friend WithEvents cmbProcList As System.Windows.Forms.ComboBox
    Friend WithEvents lblText As System.Windows.Forms.Label

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnMove = New System.Windows.Forms.Button()
        Me.panMain = New System.Windows.Forms.Panel()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.lblCombo = New System.Windows.Forms.Label()
        Me.cmbProcList = New System.Windows.Forms.ComboBox()
        Me.lblText = New System.Windows.Forms.Label()
        Me.panMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnMove
        '
        Me.btnMove.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnMove.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnMove.Enabled = False
        Me.btnMove.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnMove.Location = New System.Drawing.Point(206, 5)
        Me.btnMove.Name = "btnMove"
        Me.btnMove.Size = New System.Drawing.Size(96, 24)
        Me.btnMove.TabIndex = 0
        Me.btnMove.Text = "ОК"
        '
        'panMain
        '
        Me.panMain.Controls.Add(Me.btnCancel)
        Me.panMain.Controls.Add(Me.btnMove)
        Me.panMain.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panMain.Location = New System.Drawing.Point(0, 147)
        Me.panMain.Name = "panMain"
        Me.panMain.Size = New System.Drawing.Size(414, 36)
        Me.panMain.TabIndex = 3
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(310, 5)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 24)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Отмена"
        '
        'lblCombo
        '
        Me.lblCombo.Enabled = False
        Me.lblCombo.Location = New System.Drawing.Point(8, 8)
        Me.lblCombo.Name = "lblCombo"
        Me.lblCombo.Size = New System.Drawing.Size(169, 21)
        Me.lblCombo.TabIndex = 0
        Me.lblCombo.Text = "Перевести в процедуру:"
        Me.lblCombo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmbProcList
        '
        Me.cmbProcList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbProcList.Enabled = False
        Me.cmbProcList.Location = New System.Drawing.Point(8, 28)
        Me.cmbProcList.Name = "cmbProcList"
        Me.cmbProcList.Size = New System.Drawing.Size(305, 21)
        Me.cmbProcList.TabIndex = 1
        '
        'lblText
        '
        Me.lblText.Location = New System.Drawing.Point(8, 64)
        Me.lblText.Name = "lblText"
        Me.lblText.Size = New System.Drawing.Size(396, 53)
        Me.lblText.TabIndex = 2
        '
        'FormProcedureMove
        '
        Me.AcceptButton = Me.btnMove
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(414, 183)
        Me.Controls.Add(Me.cmbProcList)
        Me.Controls.Add(Me.lblText)
        Me.Controls.Add(Me.panMain)
        Me.Controls.Add(Me.lblCombo)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormProcedureMove"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Перевод процедуры"
        Me.panMain.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
