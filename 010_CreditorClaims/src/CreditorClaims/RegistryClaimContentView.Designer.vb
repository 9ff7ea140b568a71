Namespace CreditorClaims
Partial Class RegistryClaimContentView

    Private Sub InitializeComponent()
        Me.Name = "RegistryClaimContentView"
    End Sub

End Class
End Namespace
