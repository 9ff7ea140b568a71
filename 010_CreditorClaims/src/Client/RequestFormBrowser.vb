' Opens the request form in a browser page, choosing the start address by login state. Once a page
' finishes loading, a click handler is attached to the page's close element. That handler reads an
' action code from a hidden page element and, when the code is 1, issues the request-history
' command through the main controller. Dispose detaches both subscriptions.
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.Analytics.API

Namespace Client
Public Class RequestFormBrowser
    Inherits CreditorClaims.ExternalBrowserControl

    Private _shadowClickElement As System.Windows.Forms.HtmlElement = Nothing

    Public Event RequestHasBeenSent As RequestSentHandler

    Public Sub New()
        MyBase.New()

        Dim _token As String
        _token = CreditorClaims.LicenseService.License.license_id

        ' Logged-in users go to the personal page path and others to the general link, each with
        ' the license id as the token.
        If AnalyticsAPI.Instance.CheckAuth() Then
            Me.LinkSite = New Uri(String.Format("{0}?token={1}", APIStorageLinks.ServerAddressPlusCustomPath("/user/personal/"), _token))
        Else
            Me.LinkSite = New Uri(String.Format("{0}/?token={1}", APIStorageLinks.LinkUrl, _token))
        End If

        Me.ContentViewToolbar.Hide()

        AddHandler Browser.ProgressChanged, AddressOf Browser_ProgressChanged
    End Sub

    Private Sub Browser_ProgressChanged(sender As Object, e As WebBrowserProgressChangedEventArgs)
        ' ProgressChanged fires repeatedly; only the step where progress reaches its maximum
        ' attaches the handler.
        If e.CurrentProgress = e.MaximumProgress Then
            AttachCloseElementHandler()
        End If
    End Sub

    Private Sub AttachCloseElementHandler()
        If Not Browser.Document Is Nothing Then
            _shadowClickElement = Browser.Document.GetElementById("pau-request-close")

            If Not _shadowClickElement Is Nothing Then
                ' Removing first leaves a single subscription even when the page completes loading
                ' more than once.
                RemoveHandler _shadowClickElement.Click, AddressOf AnalyticsStatus
                AddHandler _shadowClickElement.Click, AddressOf AnalyticsStatus
            End If
        End If
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            RemoveHandler Browser.ProgressChanged, AddressOf Browser_ProgressChanged

            If Not _shadowClickElement Is Nothing Then
                RemoveHandler _shadowClickElement.Click, AddressOf AnalyticsStatus
            End If
        End If

        MyBase.Dispose(disposing)
    End Sub

    Private Sub AnalyticsStatus(sender As Object, e As HtmlElementEventArgs)
        ' Cancels the element's default click behaviour in the page.
        e.ReturnValue = False

        Dim _hidden As HtmlElement
        ' Stays 1 when the hidden element is absent; a non-numeric value makes Convert.ToInt32
        ' throw.
        Dim action As Integer = 1

        _hidden = Browser.Document.GetElementById("pau-action-request")
        If Not _hidden Is Nothing Then
            action = Convert.ToInt32(_hidden.GetAttribute("value"))
        End If

        If (action = 1) Then
            GARTAROBaseController.Instance.DoCommand("AnalyticsRequestHistory")
        End If

    End Sub

    Public Delegate Sub RequestSentHandler(ByVal sender As Object, ByVal action As Integer)

End Class
End Namespace
