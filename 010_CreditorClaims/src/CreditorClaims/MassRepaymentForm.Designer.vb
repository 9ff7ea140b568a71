Namespace CreditorClaims
    Partial Class MassRepaymentForm
        Inherits GALRIRIX.GARTARO.WebForms.WebBrowserFormBase

#Region "Код, автоматически создаваемый конструктором форм"

        Private Sub InitializeComponent()
            Me.SuspendLayout()
            '
            'FormMassRepayment
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0F, 13.0F)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
            Me.ClientSize = New System.Drawing.Size(1024, 621)
            Me.MinimumSize = Me.Size
            Me.Name = "FormMassRepayment"
            Me.Text = "Массовое погашение требований"
            Me.MinimizeBox = False

            Me.ResumeLayout(False)

        End Sub

#End Region

    End Class
End Namespace
