' Shows request history in a browser page: the constructor points it at the request-history link
' with the license id appended as a token query parameter, and hides the view toolbar.
Imports GALRIRIX.GARTARO.Analytics.API

Namespace CardIndex
Public Class RequestHistoryBrowser
    Inherits CreditorClaims.ExternalBrowserControl

    Public Event RequestHasBeenSent As RequestHistorySentHandler

    Public Sub New()
        MyBase.New()

        Dim _token As String
        _token = CreditorClaims.LicenseService.License.license_id

        Me.LinkSite = New Uri(String.Format("{0}/?token={1}", APIStorageLinks.GetLinkRequestHistory(), _token))
        Me.ContentViewToolbar.Hide()
    End Sub

    Public Delegate Sub RequestHistorySentHandler(ByVal sender As Object, ByVal action As Integer)
End Class
End Namespace
