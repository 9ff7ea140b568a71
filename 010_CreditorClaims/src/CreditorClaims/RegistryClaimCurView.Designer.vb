Namespace CreditorClaims
Partial Public Class RegistryClaimCurView

    Private Sub InitializeComponent()
        Me.Name = "RegistryClaimCurContentView"
    End Sub

End Class
End Namespace
