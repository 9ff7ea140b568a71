Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ReadOnlyMessageForm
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
        Me.tblMessage = New System.Windows.Forms.TableLayoutPanel()
        Me.pbIcon = New System.Windows.Forms.PictureBox()
        Me.linkMessageText = New System.Windows.Forms.LinkLabel()
        Me.pnlButtons = New System.Windows.Forms.Panel()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.tblMessage.SuspendLayout()
        CType(Me.pbIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'tblMessage
        '
        Me.tblMessage.BackColor = System.Drawing.Color.White
        Me.tblMessage.ColumnCount = 2
        Me.tblMessage.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 52.0!))
        Me.tblMessage.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblMessage.Controls.Add(Me.pbIcon, 0, 0)
        Me.tblMessage.Controls.Add(Me.linkMessageText, 1, 0)
        Me.tblMessage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblMessage.Location = New System.Drawing.Point(0, 0)
        Me.tblMessage.Margin = New System.Windows.Forms.Padding(3, 3, 3, 10)
        Me.tblMessage.Name = "tblMessage"
        Me.tblMessage.RowCount = 1
        Me.tblMessage.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblMessage.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tblMessage.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tblMessage.Size = New System.Drawing.Size(382, 166)
        Me.tblMessage.TabIndex = 0
        '
        'pbIcon
        '
        Me.pbIcon.Location = New System.Drawing.Point(10, 10)
        Me.pbIcon.Margin = New System.Windows.Forms.Padding(10, 10, 0, 0)
        Me.pbIcon.Name = "pbIcon"
        Me.pbIcon.Size = New System.Drawing.Size(32, 32)
        Me.pbIcon.TabIndex = 0
        Me.pbIcon.TabStop = False
        '
        'linkMessageText
        '
        Me.linkMessageText.AutoSize = True
        Me.linkMessageText.Location = New System.Drawing.Point(52, 8)
        Me.linkMessageText.Margin = New System.Windows.Forms.Padding(0, 8, 10, 10)
        Me.linkMessageText.Name = "linkMessageText"
        Me.linkMessageText.Size = New System.Drawing.Size(0, 15)
        Me.linkMessageText.TabIndex = 2
        '
        'pnlButtons
        '
        Me.pnlButtons.Controls.Add(Me.btnOK)
        Me.pnlButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlButtons.Location = New System.Drawing.Point(0, 130)
        Me.pnlButtons.Name = "pnlButtons"
        Me.pnlButtons.Size = New System.Drawing.Size(382, 36)
        Me.pnlButtons.TabIndex = 1
        '
        'btnOK
        '
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Location = New System.Drawing.Point(298, 7)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 1
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'FormProcedureReadonlyMessage
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.btnOK
        Me.ClientSize = New System.Drawing.Size(382, 166)
        Me.Controls.Add(Me.pnlButtons)
        Me.Controls.Add(Me.tblMessage)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormProcedureReadonlyMessage"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "FormProcedureReadonlyMessage"
        Me.tblMessage.ResumeLayout(False)
        Me.tblMessage.PerformLayout()
        CType(Me.pbIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlButtons.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents tblMessage As TableLayoutPanel
    Friend WithEvents pbIcon As PictureBox
    Friend WithEvents linkMessageText As LinkLabel
    Friend WithEvents pnlButtons As Panel
    Friend WithEvents btnOK As Button
End Class
End Namespace
