Partial Class AuthorControl
  Inherits System.Windows.Forms.UserControl

  Protected Overrides Sub Dispose(disposing As Boolean)
    If disposing AndAlso (Not (components) Is Nothing) Then
      components.Dispose()
    End If
    MyBase.Dispose(disposing)
  End Sub

  Private components As System.ComponentModel.IContainer

  Friend WithEvents txtAuthor As System.Windows.Forms.TextBox
  Friend WithEvents lblAuthor As System.Windows.Forms.Label
  Friend WithEvents bUsers As System.Windows.Forms.Button

  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.txtAuthor = New System.Windows.Forms.TextBox()
    Me.lblAuthor = New System.Windows.Forms.Label()
    Me.bUsers = New System.Windows.Forms.Button()
    Me.SuspendLayout()
    '
    'txtAuthor
    '
    Me.txtAuthor.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
          Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.txtAuthor.Location = New System.Drawing.Point(80, 10)
    Me.txtAuthor.Name = "txtAuthor"
    Me.txtAuthor.ReadOnly = True
    Me.txtAuthor.Size = New System.Drawing.Size(195, 20)
    Me.txtAuthor.TabIndex = 11
    Me.txtAuthor.Text = ""
    '
    'lblAuthor
    '
    Me.lblAuthor.AutoSize = True
    Me.lblAuthor.FlatStyle = System.Windows.Forms.FlatStyle.System
    Me.lblAuthor.Location = New System.Drawing.Point(8, 12)
    Me.lblAuthor.Name = "lblAuthor"
    Me.lblAuthor.Size = New System.Drawing.Size(67, 16)
    Me.lblAuthor.TabIndex = 10
    Me.lblAuthor.Text = "Создатель: "
    '
    'bUsers
    '
    Me.bUsers.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.bUsers.FlatStyle = System.Windows.Forms.FlatStyle.System
    Me.bUsers.Location = New System.Drawing.Point(275, 10)
    Me.bUsers.Name = "bUsers"
    Me.bUsers.Size = New System.Drawing.Size(21, 21)
    Me.bUsers.TabIndex = 12
    Me.bUsers.Text = "…"
    '
    'AuthorControl
    '
    Me.Controls.Add(Me.txtAuthor)
    Me.Controls.Add(Me.lblAuthor)
    Me.Controls.Add(Me.bUsers)
    Me.Name = "AuthorControl"
    Me.Size = New System.Drawing.Size(312, 40)
    Me.ResumeLayout(False)

  End Sub

End Class
