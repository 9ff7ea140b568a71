Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ClubAuMessengerForm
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
		Me.browserClubAU = New System.Windows.Forms.WebBrowser()
		Me.btnClose = New System.Windows.Forms.Button()
		Me.btnMinimize = New System.Windows.Forms.Button()
		Me.lblHeader = New System.Windows.Forms.Label()
		Me.btnFormViewType = New System.Windows.Forms.Button()
		Me.btnChangeAuthData = New System.Windows.Forms.Button()
		Me.pnlTop = New System.Windows.Forms.Panel()
		Me.pictureLogo = New System.Windows.Forms.PictureBox()
		Me.pnlTop.SuspendLayout()
		CType(Me.pictureLogo, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'browserClubAU
		'
		Me.browserClubAU.AllowWebBrowserDrop = False
		Me.browserClubAU.Dock = System.Windows.Forms.DockStyle.Fill
		Me.browserClubAU.IsWebBrowserContextMenuEnabled = False
		Me.browserClubAU.Location = New System.Drawing.Point(0, 34)
		Me.browserClubAU.MinimumSize = New System.Drawing.Size(20, 20)
		Me.browserClubAU.Name = "browserClubAU"
		Me.browserClubAU.ScriptErrorsSuppressed = True
		Me.browserClubAU.ScrollBarsEnabled = False
		Me.browserClubAU.Size = New System.Drawing.Size(314, 400)
		Me.browserClubAU.TabIndex = 1
		Me.browserClubAU.Url = New System.Uri("", System.UriKind.Relative)
		'
		'btnClose
		'
		Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.btnClose.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
		Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.btnClose.FlatAppearance.BorderSize = 0
		Me.btnClose.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.btnClose.ForeColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(190, Byte), Integer), CType(CType(190, Byte), Integer))
		Me.btnClose.Location = New System.Drawing.Point(279, 7)
		Me.btnClose.Name = "btnClose"
		Me.btnClose.Size = New System.Drawing.Size(20, 20)
		Me.btnClose.TabIndex = 0
		Me.btnClose.TabStop = False
		Me.btnClose.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
		Me.btnClose.UseVisualStyleBackColor = False
		'
		'btnMinimize
		'
		Me.btnMinimize.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.btnMinimize.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
		Me.btnMinimize.FlatAppearance.BorderSize = 0
		Me.btnMinimize.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.btnMinimize.ForeColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(190, Byte), Integer), CType(CType(190, Byte), Integer))
		Me.btnMinimize.Location = New System.Drawing.Point(215, 7)
		Me.btnMinimize.Name = "btnMinimize"
		Me.btnMinimize.Size = New System.Drawing.Size(20, 20)
		Me.btnMinimize.TabIndex = 1
		Me.btnMinimize.TabStop = False
		Me.btnMinimize.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
		Me.btnMinimize.UseVisualStyleBackColor = False
		'
		'lblHeader
		'
		Me.lblHeader.AutoSize = True
		Me.lblHeader.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
		Me.lblHeader.Location = New System.Drawing.Point(34, 9)
		Me.lblHeader.Name = "lblHeader"
		Me.lblHeader.Size = New System.Drawing.Size(52, 15)
		Me.lblHeader.TabIndex = 2
		Me.lblHeader.Text = "Клуб АУ"
		'
		'btnFormViewType
		'
		Me.btnFormViewType.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.btnFormViewType.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
		Me.btnFormViewType.FlatAppearance.BorderSize = 0
		Me.btnFormViewType.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.btnFormViewType.ForeColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(190, Byte), Integer), CType(CType(190, Byte), Integer))
		Me.btnFormViewType.Location = New System.Drawing.Point(247, 7)
		Me.btnFormViewType.Name = "btnFormViewType"
		Me.btnFormViewType.Size = New System.Drawing.Size(20, 20)
		Me.btnFormViewType.TabIndex = 3
		Me.btnFormViewType.TabStop = False
		Me.btnFormViewType.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
		Me.btnFormViewType.UseVisualStyleBackColor = False
		'
		'btnChangeAuthData
		'
		Me.btnChangeAuthData.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
		Me.btnChangeAuthData.FlatAppearance.BorderSize = 0
		Me.btnChangeAuthData.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.btnChangeAuthData.ForeColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(190, Byte), Integer), CType(CType(190, Byte), Integer))
		Me.btnChangeAuthData.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
		Me.btnChangeAuthData.Location = New System.Drawing.Point(94, 7)
		Me.btnChangeAuthData.Name = "btnChangeAuthData"
		Me.btnChangeAuthData.Size = New System.Drawing.Size(20, 20)
		Me.btnChangeAuthData.TabIndex = 4
		Me.btnChangeAuthData.TabStop = False
		Me.btnChangeAuthData.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		Me.btnChangeAuthData.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
		Me.btnChangeAuthData.UseVisualStyleBackColor = False
		'
		'pnlTop
		'
		Me.pnlTop.BackColor = System.Drawing.SystemColors.Window
		Me.pnlTop.Controls.Add(Me.pictureLogo)
		Me.pnlTop.Controls.Add(Me.btnChangeAuthData)
		Me.pnlTop.Controls.Add(Me.btnFormViewType)
		Me.pnlTop.Controls.Add(Me.lblHeader)
		Me.pnlTop.Controls.Add(Me.btnMinimize)
		Me.pnlTop.Controls.Add(Me.btnClose)
		Me.pnlTop.Dock = System.Windows.Forms.DockStyle.Top
		Me.pnlTop.Location = New System.Drawing.Point(0, 0)
		Me.pnlTop.Name = "pnlTop"
		Me.pnlTop.Size = New System.Drawing.Size(314, 34)
		Me.pnlTop.TabIndex = 0
		'
		'pictureLogo
		'
		Me.pictureLogo.Location = New System.Drawing.Point(5, 5)
		Me.pictureLogo.Name = "pictureLogo"
		Me.pictureLogo.Size = New System.Drawing.Size(25, 25)
		Me.pictureLogo.TabIndex = 2
		Me.pictureLogo.TabStop = False
		'
		'ClubAuMessengerForm
		'
		Me.AccessibleRole = System.Windows.Forms.AccessibleRole.Client
		Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
		Me.ClientSize = New System.Drawing.Size(314, 434)
		Me.ControlBox = False
		Me.Controls.Add(Me.browserClubAU)
		Me.Controls.Add(Me.pnlTop)
		Me.MaximizeBox = False
		Me.Name = "FormClubAUMessenger"
		Me.ShowIcon = False
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
		Me.pnlTop.ResumeLayout(False)
		Me.pnlTop.PerformLayout()
		CType(Me.pictureLogo, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents browserClubAU As System.Windows.Forms.WebBrowser
	Friend WithEvents btnClose As System.Windows.Forms.Button
	Friend WithEvents btnMinimize As System.Windows.Forms.Button
	Friend WithEvents lblHeader As System.Windows.Forms.Label
    Friend WithEvents btnFormViewType As System.Windows.Forms.Button
    Friend WithEvents btnChangeAuthData As System.Windows.Forms.Button
    Friend WithEvents pnlTop As System.Windows.Forms.Panel
    Friend WithEvents pictureLogo As System.Windows.Forms.PictureBox
End Class
End Namespace
