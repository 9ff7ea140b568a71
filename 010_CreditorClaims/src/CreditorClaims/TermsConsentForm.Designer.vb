Imports GALRIRIX.GARTARO.WebForms

Namespace CreditorClaims
    Partial Public Class TermsConsentForm
        Inherits WebBrowserFormBase

        Public Sub InitializeLayout()
            SuspendLayout()
            ClientSize = New Size(575, 220)
            MaximizeBox = False
            MinimizeBox = False
            FormBorderStyle = FormBorderStyle.FixedDialog
            Name = "Создание процедуры"
            StartPosition = FormStartPosition.CenterScreen
            ResumeLayout(False)
        End Sub

    End Class
End Namespace
