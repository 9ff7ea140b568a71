Namespace CreditorClaims
Partial Class LicenceManagerForm
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

#Region " Windows Form Designer generated code "

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LicenceManagerForm))
        Me.btnClose = New System.Windows.Forms.Button()
        Me.btnNew = New System.Windows.Forms.Button()
        Me.btnDelete = New System.Windows.Forms.Button()
        Me.btnApply = New System.Windows.Forms.Button()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.btnView = New System.Windows.Forms.Button()
        Me.btnCompoundKey = New System.Windows.Forms.Button()
        Me.lbLicence = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ilsKeys = New System.Windows.Forms.ImageList(Me.components)
        Me.Label1 = New System.Windows.Forms.Label()
        Me.bttnApplySupportKey = New System.Windows.Forms.Button()
        Me.toolTipKeyInfo = New System.Windows.Forms.ToolTip(Me.components)
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lnkSupportEmail = New System.Windows.Forms.LinkLabel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'btnClose
        '
        Me.btnClose.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnClose.Location = New System.Drawing.Point(551, 25)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(105, 24)
        Me.btnClose.TabIndex = 5
        Me.btnClose.Text = "Закрыть"
        '
        'btnNew
        '
        Me.btnNew.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnNew.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnNew.Location = New System.Drawing.Point(8, 202)
        Me.btnNew.Name = "btnNew"
        Me.btnNew.Size = New System.Drawing.Size(534, 24)
        Me.btnNew.TabIndex = 2
        Me.btnNew.Text = "Новый управляющий…"
        '
        'btnDelete
        '
        Me.btnDelete.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.btnDelete.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnDelete.Location = New System.Drawing.Point(551, 109)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(105, 24)
        Me.btnDelete.TabIndex = 7
        Me.btnDelete.Text = "Удалить"
        '
        'btnApply
        '
        Me.btnApply.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnApply.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnApply.Location = New System.Drawing.Point(8, 262)
        Me.btnApply.Name = "btnApply"
        Me.btnApply.Size = New System.Drawing.Size(534, 24)
        Me.btnApply.TabIndex = 4
        Me.btnApply.Text = "Применить ключ регистрации…"
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 300
        '
        'btnView
        '
        Me.btnView.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.btnView.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnView.Location = New System.Drawing.Point(551, 81)
        Me.btnView.Name = "btnView"
        Me.btnView.Size = New System.Drawing.Size(105, 24)
        Me.btnView.TabIndex = 6
        Me.btnView.Text = "Просмотреть"
        '
        'btnCompoundKey
        '
        Me.btnCompoundKey.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnCompoundKey.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCompoundKey.Location = New System.Drawing.Point(8, 232)
        Me.btnCompoundKey.Name = "btnCompoundKey"
        Me.btnCompoundKey.Size = New System.Drawing.Size(534, 24)
        Me.btnCompoundKey.TabIndex = 3
        Me.btnCompoundKey.Text = "Создать составной запрос на регистрацию…"
        '
        'lbLicence
        '
        Me.lbLicence.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2})
        Me.lbLicence.FullRowSelect = True
        Me.lbLicence.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lbLicence.HideSelection = False
        Me.lbLicence.Location = New System.Drawing.Point(8, 24)
        Me.lbLicence.MultiSelect = False
        Me.lbLicence.Name = "lbLicence"
        Me.lbLicence.Size = New System.Drawing.Size(534, 171)
        Me.lbLicence.SmallImageList = Me.ilsKeys
        Me.lbLicence.TabIndex = 1
        Me.lbLicence.UseCompatibleStateImageBehavior = False
        Me.lbLicence.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Ф.И.О управляющего"
        Me.ColumnHeader1.Width = 192
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Состояние ключа"
        Me.ColumnHeader2.Width = 335
        '
        'ilsKeys
        '
        Me.ilsKeys.ImageStream = CType(resources.GetObject("ilsKeys.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilsKeys.TransparentColor = System.Drawing.Color.Transparent
        Me.ilsKeys.Images.SetKeyName(0, "")
        Me.ilsKeys.Images.SetKeyName(1, "")
        Me.ilsKeys.Images.SetKeyName(2, "")
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label1.Location = New System.Drawing.Point(8, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(184, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Ключи и запросы на регистрацию:"
        '
        'bttnApplySupportKey
        '
        Me.bttnApplySupportKey.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.bttnApplySupportKey.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.bttnApplySupportKey.Location = New System.Drawing.Point(8, 292)
        Me.bttnApplySupportKey.Name = "bttnApplySupportKey"
        Me.bttnApplySupportKey.Size = New System.Drawing.Size(534, 24)
        Me.bttnApplySupportKey.TabIndex = 9
        Me.bttnApplySupportKey.Text = "Активировать техническую поддержку…"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(548, 202)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(35, 13)
        Me.Label2.TabIndex = 10
        Me.Label2.Text = "Email:"
        '
        'lnkSupportEmail
        '
        Me.lnkSupportEmail.AutoSize = True
        Me.lnkSupportEmail.Location = New System.Drawing.Point(548, 216)
        Me.lnkSupportEmail.Name = "lnkSupportEmail"
        Me.lnkSupportEmail.Size = New System.Drawing.Size(108, 13)
        Me.lnkSupportEmail.TabIndex = 11
        Me.lnkSupportEmail.TabStop = True
        Me.lnkSupportEmail.Text = Global.GALRIRIX.GARTARO.Common.Settings.Instance.SupportEmail
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(549, 244)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(104, 39)
        Me.Label3.TabIndex = 12
        Me.Label3.Text = "Телефоны:" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "+7 (000) 555 01 01 " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "+7 (000) 555 01 02 "
        '
        'LicenceManagerForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.CancelButton = Me.btnClose
        Me.ClientSize = New System.Drawing.Size(661, 323)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.lnkSupportEmail)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.bttnApplySupportKey)
        Me.Controls.Add(Me.lbLicence)
        Me.Controls.Add(Me.btnCompoundKey)
        Me.Controls.Add(Me.btnView)
        Me.Controls.Add(Me.btnApply)
        Me.Controls.Add(Me.btnDelete)
        Me.Controls.Add(Me.btnNew)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormLicenceManager"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Менеджер ключей регистрации"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents btnNew As System.Windows.Forms.Button
    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents btnApply As System.Windows.Forms.Button
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents btnView As System.Windows.Forms.Button
    Friend WithEvents btnCompoundKey As System.Windows.Forms.Button
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lbLicence As System.Windows.Forms.ListView
    Friend WithEvents bttnApplySupportKey As System.Windows.Forms.Button
    Friend WithEvents toolTipKeyInfo As System.Windows.Forms.ToolTip
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lnkSupportEmail As System.Windows.Forms.LinkLabel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ilsKeys As System.Windows.Forms.ImageList
#End Region

End Class
End Namespace
