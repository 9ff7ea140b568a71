Namespace CreditorClaims
    Partial Class ProcedureFinishForm
        Inherits GALRIRIX.GARTARO.WebForms.WebBrowserFormBase

        Private Sub InitializeComponent()
            SuspendLayout()

            MaximizeBox = False
            MinimizeBox = False

            ' не даем возможность растянуть форму, в данный момент так не требуется.( Для Реестра )
            FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog

            StartPosition = FormStartPosition.CenterScreen
            Text = "Завершение регистрации процедуры"

            ClientSize = New Size(600, 550)
            Size = New Size(600, 550)

            AutoScaleMode = AutoScaleMode.Dpi
            AutoScaleDimensions = New SizeF(96.0F, 96.0F)

            ResumeLayout(False)
        End Sub

    End Class
End Namespace
