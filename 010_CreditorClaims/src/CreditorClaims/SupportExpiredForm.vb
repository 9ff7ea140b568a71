' Shows a dialog that a button closes and whose link sends the user to the support site through
' LicenseChecker.
Imports GALRIRIX.GARTARO.Common
Namespace CreditorClaims
Public Class SupportExpiredForm

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    Private Sub LinkLabel2_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel2.LinkClicked
        LicenseChecker.VisitSupportSite()
    End Sub

End Class
End Namespace
