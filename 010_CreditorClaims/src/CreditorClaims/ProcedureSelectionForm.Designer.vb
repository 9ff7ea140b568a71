Namespace CreditorClaims
Partial Class ProcedureSelectionForm

    Public Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'ProcedureSelectionForm
        '
        Me.ClientSize = New System.Drawing.Size(820, 592)
        Me.MinimumSize = New System.Drawing.Size(820, 592)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.MaximizeBox = True
        Me.MinimizeBox = False
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.Name = "Выбор процедуры для регистрации"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
