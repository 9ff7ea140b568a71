Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PartSelectForm
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer
    <DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
    Friend WithEvents btnOk As Button
    Friend WithEvents btnCancel As Button
    Friend WithEvents lblPart As Label
    Friend WithEvents rbPawn As RadioButton
    Friend WithEvents rbNotPawn As RadioButton
    Friend WithEvents rbFine As RadioButton

    <DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.lblPart = New System.Windows.Forms.Label()
        Me.rbPawn = New System.Windows.Forms.RadioButton()
        Me.rbNotPawn = New System.Windows.Forms.RadioButton()
        Me.rbFine = New System.Windows.Forms.RadioButton()
        Me.SuspendLayout()
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOk.Location = New System.Drawing.Point(155, 115)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(96, 24)
        Me.btnOk.TabIndex = 1
        Me.btnOk.Text = "OK"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(257, 115)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 24)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Отмена"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'lblPart
        '
        Me.lblPart.AutoSize = True
        Me.lblPart.Location = New System.Drawing.Point(12, 9)
        Me.lblPart.Name = "lblPart"
        Me.lblPart.Size = New System.Drawing.Size(346, 13)
        Me.lblPart.TabIndex = 3
        Me.lblPart.Text = "Выберите часть очереди, в которую хотите перенести требование:"
        '
        'rbPawn
        '
        Me.rbPawn.AutoSize = True
        Me.rbPawn.Location = New System.Drawing.Point(15, 35)
        Me.rbPawn.Name = "rbPawn"
        Me.rbPawn.Size = New System.Drawing.Size(144, 17)
        Me.rbPawn.TabIndex = 4
        Me.rbPawn.TabStop = True
        Me.rbPawn.Text = "Обеспеченное залогом"
        Me.rbPawn.UseVisualStyleBackColor = True
        '
        'rbNotPawn
        '
        Me.rbNotPawn.AutoSize = True
        Me.rbNotPawn.Location = New System.Drawing.Point(15, 58)
        Me.rbNotPawn.Name = "rbNotPawn"
        Me.rbNotPawn.Size = New System.Drawing.Size(159, 17)
        Me.rbNotPawn.TabIndex = 5
        Me.rbNotPawn.TabStop = True
        Me.rbNotPawn.Text = "Не обеспеченное залогом"
        Me.rbNotPawn.UseVisualStyleBackColor = True
        '
        'rbFine
        '
        Me.rbFine.AutoSize = True
        Me.rbFine.Location = New System.Drawing.Point(15, 81)
        Me.rbFine.Name = "rbFine"
        Me.rbFine.Size = New System.Drawing.Size(124, 17)
        Me.rbFine.TabIndex = 6
        Me.rbFine.TabStop = True
        Me.rbFine.Text = "Штрафные санкции"
        Me.rbFine.UseVisualStyleBackColor = True
        '
        'FormMoveClaimSelectOtherPart
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(363, 149)
        Me.Controls.Add(Me.rbFine)
        Me.Controls.Add(Me.rbNotPawn)
        Me.Controls.Add(Me.rbPawn)
        Me.Controls.Add(Me.lblPart)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOk)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormMoveClaimSelectOtherPart"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Перенос требования в другую часть очереди"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
