Namespace CreditorClaims
Partial Public Class ProcedureExchangeForm

    Public Sub InitializeComponent()
        Me.SuspendLayout()
        Me.ClientSize = New System.Drawing.Size(784, 560)
        If System.Windows.Forms.Screen.FromControl(Me).WorkingArea.Height < 720 Then
            Me.Height = System.Windows.Forms.Screen.FromControl(Me).WorkingArea.Height
            Me.Width = Me.Width + 20
        End If
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(0, 0)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "RegisterExchangeProcedureForm"
        Me.ResumeLayout(False)
    End Sub

End Class
End Namespace
