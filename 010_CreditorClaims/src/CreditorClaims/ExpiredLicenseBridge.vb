' Scripting object for the expired-license page: ClickBuy calls LicenseChecker.kvd and ignores any
' exception it throws, and GetInfoEmail returns the configured info address.
Imports GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal

Namespace CreditorClaims
Public Class ExpiredLicenseBridge
    Implements IBridgeExpiredLicense

    Public Sub ClickBuy() Implements IBridgeExpiredLicense.ClickBuy

        Try
            LicenseChecker.kvd()
        Catch

        End Try
    End Sub

    Public Function GetInfoEmail() As String Implements IBridgeExpiredLicense.GetInfoEmail
        Return GALRIRIX.GARTARO.Common.Settings.Instance.InfoEmail
    End Function
End Class
End Namespace
