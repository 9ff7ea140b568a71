Namespace CreditorClaims
Partial Class InterpolateDatesForm
    Inherits System.Windows.Forms.Form

    ' <summary>
    ' Required designer variable.
    ' </summary>
    Private components As System.ComponentModel.IContainer

    ' <summary>
    ' Clean up any resources being used.
    ' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ' <summary>
    ' Required method for Designer support - do not modify
    ' the contents of this method with the code editor.
    ' </summary>
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.btnInterpolate = New System.Windows.Forms.Button()
        Me.panMain = New System.Windows.Forms.Panel()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.lblCombo = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtDateFrom = New System.Windows.Forms.TextBox()
        Me.comboDate = New System.Windows.Forms.ComboBox()
        Me.txtDateTo = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.panMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnInterpolate
        '
        Me.btnInterpolate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnInterpolate.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnInterpolate.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnInterpolate.Location = New System.Drawing.Point(163, 5)
        Me.btnInterpolate.Name = "btnInterpolate"
        Me.btnInterpolate.Size = New System.Drawing.Size(96, 24)
        Me.btnInterpolate.TabIndex = 40
        Me.btnInterpolate.Text = "ОК"
        '
        'panMain
        '
        Me.panMain.Controls.Add(Me.btnCancel)
        Me.panMain.Controls.Add(Me.btnInterpolate)
        Me.panMain.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panMain.Location = New System.Drawing.Point(0, 100)
        Me.panMain.Name = "panMain"
        Me.panMain.Size = New System.Drawing.Size(370, 40)
        Me.panMain.TabIndex = 100
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(268, 5)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 24)
        Me.btnCancel.TabIndex = 50
        Me.btnCancel.Text = "Отмена"
        '
        'lblCombo
        '
        Me.lblCombo.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblCombo.Location = New System.Drawing.Point(16, 12)
        Me.lblCombo.Name = "lblCombo"
        Me.lblCombo.Size = New System.Drawing.Size(148, 21)
        Me.lblCombo.TabIndex = 0
        Me.lblCombo.Text = "Предыдущая дата:"
        Me.lblCombo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label1.Location = New System.Drawing.Point(16, 36)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(92, 21)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Дата:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtDateFrom
        '
        Me.txtDateFrom.Enabled = False
        Me.txtDateFrom.Location = New System.Drawing.Point(200, 12)
        Me.txtDateFrom.MaxLength = 255
        Me.txtDateFrom.Name = "txtDateFrom"
        Me.txtDateFrom.Size = New System.Drawing.Size(140, 21)
        Me.txtDateFrom.TabIndex = 1
        Me.txtDateFrom.Text = ""
        '
        'comboDate
        '
        Me.comboDate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboDate.Location = New System.Drawing.Point(200, 36)
        Me.comboDate.Name = "comboDate"
        Me.comboDate.Size = New System.Drawing.Size(140, 21)
        Me.comboDate.TabIndex = 3
        '
        'txtDateTo
        '
        Me.txtDateTo.Enabled = False
        Me.txtDateTo.Location = New System.Drawing.Point(200, 60)
        Me.txtDateTo.MaxLength = 255
        Me.txtDateTo.Name = "txtDateTo"
        Me.txtDateTo.Size = New System.Drawing.Size(140, 21)
        Me.txtDateTo.TabIndex = 5
        Me.txtDateTo.Text = ""
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label2.Location = New System.Drawing.Point(16, 60)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(136, 21)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Последующая дата:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'FormFinanalizDataInterpolate
        '
        Me.AcceptButton = Me.btnInterpolate
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(370, 140)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtDateTo)
        Me.Controls.Add(Me.txtDateFrom)
        Me.Controls.Add(Me.lblCombo)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.comboDate)
        Me.Controls.Add(Me.panMain)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormFinanalizDataInterpolate"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Расчет средних"
        Me.panMain.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents panMain As System.Windows.Forms.Panel
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lblCombo As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnInterpolate As System.Windows.Forms.Button
    Friend WithEvents txtDateFrom As System.Windows.Forms.TextBox
    Friend WithEvents comboDate As System.Windows.Forms.ComboBox
    Friend WithEvents txtDateTo As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
End Class
End Namespace
