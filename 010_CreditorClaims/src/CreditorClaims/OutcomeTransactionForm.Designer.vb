Namespace CreditorClaims
    Partial Class OutcomeTransactionForm
        Inherits GALRIRIX.GARTARO.WebForms.WebBrowserFormBase

        Private Sub InitializeComponent()
            Me.SuspendLayout()
            '
            'FormAccountTransactionSummaryOutcomeProps
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
            Me.ClientSize = New System.Drawing.Size(805, 669)
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
            Me.Location = New System.Drawing.Point(0, 0)
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "FormAccountTransactionSummaryOutcomeProps"
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent

            If Me._transactionId.Equals(System.Guid.Empty) Then
                Me.Text = "Регистрация нового расхода"
            Else
                Me.Text = "Свойства операции - расход"
            End If
            Me.ResumeLayout(False)
        End Sub
    End Class
End Namespace
