Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TransferWarningForm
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
        Me.tlpMain = New System.Windows.Forms.TableLayoutPanel()
        Me.tlpMessage = New System.Windows.Forms.TableLayoutPanel()
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.cbDoNotShowAgain = New System.Windows.Forms.CheckBox()
        Me.linkFormProperties = New System.Windows.Forms.LinkLabel()
        Me.pbIcon = New System.Windows.Forms.PictureBox()
        Me.tlpButtons = New System.Windows.Forms.TableLayoutPanel()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.tlpMain.SuspendLayout()
        Me.tlpMessage.SuspendLayout()
        CType(Me.pbIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tlpButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'tlpMain
        '
        Me.tlpMain.AutoSize = True
        Me.tlpMain.ColumnCount = 1
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpMain.Controls.Add(Me.tlpMessage, 0, 0)
        Me.tlpMain.Controls.Add(Me.tlpButtons, 0, 1)
        Me.tlpMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpMain.Location = New System.Drawing.Point(0, 0)
        Me.tlpMain.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpMain.Name = "tlpMain"
        Me.tlpMain.RowCount = 2
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.Size = New System.Drawing.Size(464, 152)
        Me.tlpMain.TabIndex = 1
        '
        'tlpMessage
        '
        Me.tlpMessage.AutoSize = True
        Me.tlpMessage.BackColor = System.Drawing.Color.White
        Me.tlpMessage.ColumnCount = 2
        Me.tlpMessage.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpMessage.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMessage.Controls.Add(Me.lblMessage, 1, 0)
        Me.tlpMessage.Controls.Add(Me.cbDoNotShowAgain, 1, 1)
        Me.tlpMessage.Controls.Add(Me.linkFormProperties, 1, 2)
        Me.tlpMessage.Controls.Add(Me.pbIcon, 0, 0)
        Me.tlpMessage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpMessage.Location = New System.Drawing.Point(0, 0)
        Me.tlpMessage.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpMessage.Name = "tlpMessage"
        Me.tlpMessage.RowCount = 3
        Me.tlpMessage.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMessage.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMessage.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMessage.Size = New System.Drawing.Size(464, 119)
        Me.tlpMessage.TabIndex = 1
        '
        'lblMessage
        '
        Me.lblMessage.AutoSize = True
        Me.lblMessage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblMessage.Location = New System.Drawing.Point(67, 15)
        Me.lblMessage.Margin = New System.Windows.Forms.Padding(10, 15, 10, 10)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(387, 49)
        Me.lblMessage.TabIndex = 1
        Me.lblMessage.Text = "В итоговых суммах учитываются переносы денежных средств между счетами должника. Ч" & _
            "тобы это изменить укажите соответствующую настройку в Параметрах генерации отчет" & _
            "ов"
        Me.lblMessage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cbDoNotShowAgain
        '
        Me.cbDoNotShowAgain.AutoSize = True
        Me.cbDoNotShowAgain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cbDoNotShowAgain.Location = New System.Drawing.Point(67, 74)
        Me.cbDoNotShowAgain.Margin = New System.Windows.Forms.Padding(10, 0, 10, 5)
        Me.cbDoNotShowAgain.Name = "cbDoNotShowAgain"
        Me.cbDoNotShowAgain.Size = New System.Drawing.Size(387, 17)
        Me.cbDoNotShowAgain.TabIndex = 4
        Me.cbDoNotShowAgain.Text = "Не показывать больше"
        Me.cbDoNotShowAgain.UseVisualStyleBackColor = True
        '
        'linkFormProperties
        '
        Me.linkFormProperties.AutoSize = True
        Me.linkFormProperties.Location = New System.Drawing.Point(67, 96)
        Me.linkFormProperties.Margin = New System.Windows.Forms.Padding(10, 0, 0, 10)
        Me.linkFormProperties.Name = "linkFormProperties"
        Me.linkFormProperties.Size = New System.Drawing.Size(209, 13)
        Me.linkFormProperties.TabIndex = 5
        Me.linkFormProperties.TabStop = True
        Me.linkFormProperties.Text = "Открыть параметры генерации отчетов"
        '
        'pbIcon
        '
        Me.pbIcon.Location = New System.Drawing.Point(20, 23)
        Me.pbIcon.Margin = New System.Windows.Forms.Padding(20, 23, 5, 10)
        Me.pbIcon.Name = "pbIcon"
        Me.pbIcon.Size = New System.Drawing.Size(32, 32)
        Me.pbIcon.TabIndex = 0
        Me.pbIcon.TabStop = False
        '
        'tlpButtons
        '
        Me.tlpButtons.ColumnCount = 4
        Me.tlpButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpButtons.Controls.Add(Me.btnOK, 3, 0)
        Me.tlpButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.tlpButtons.Location = New System.Drawing.Point(3, 122)
        Me.tlpButtons.Name = "tlpButtons"
        Me.tlpButtons.RowCount = 1
        Me.tlpButtons.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpButtons.Size = New System.Drawing.Size(458, 27)
        Me.tlpButtons.TabIndex = 4
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnOK.Location = New System.Drawing.Point(380, 3)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 21)
        Me.btnOK.TabIndex = 3
        Me.btnOK.Text = "ОК"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'TransferWarningForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(464, 152)
        Me.Controls.Add(Me.tlpMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormManagerFinReportTransferWarning"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "FormManagerFinReportTransferWarning"
        Me.tlpMain.ResumeLayout(False)
        Me.tlpMain.PerformLayout()
        Me.tlpMessage.ResumeLayout(False)
        Me.tlpMessage.PerformLayout()
        CType(Me.pbIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tlpButtons.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents tlpMain As System.Windows.Forms.TableLayoutPanel
    Private WithEvents tlpMessage As System.Windows.Forms.TableLayoutPanel
    Private WithEvents pbIcon As System.Windows.Forms.PictureBox
    Private WithEvents lblMessage As System.Windows.Forms.Label
    Private WithEvents cbDoNotShowAgain As System.Windows.Forms.CheckBox
    Private WithEvents tlpButtons As System.Windows.Forms.TableLayoutPanel
    Private WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents linkFormProperties As System.Windows.Forms.LinkLabel
End Class
End Namespace
