' Opens the version-2 card index link in a browser page, with the license id as the token, and
' hides the toolbar.
Imports GALRIRIX.GARTARO.Analytics.API

Namespace Correspondence
Public Class CardIndexBrowser
    Inherits CreditorClaims.ExternalBrowserControl

    Public Sub New()
        MyBase.New()

        Dim _token As String
        _token = CreditorClaims.LicenseService.License.license_id

        Me.LinkSite = New Uri(String.Format("{0}/?token={1}", APIStorageLinks.GetLinkToLinkCardIndexV2(), _token))
        Me.ContentViewToolbar.Hide()

    End Sub

End Class
End Namespace
