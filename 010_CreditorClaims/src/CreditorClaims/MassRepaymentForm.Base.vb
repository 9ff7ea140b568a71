' Supplies the form's name key "massRepayment" and closes the form when CloseForm is called.
Namespace CreditorClaims
    Partial Class MassRepaymentForm

        Public Overrides Function GetFormName() As String
            Return "massRepayment"
        End Function

        Public Overrides Sub CloseForm()
            Close()
        End Sub

    End Class
End Namespace
