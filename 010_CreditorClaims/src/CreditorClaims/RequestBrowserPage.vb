' Shows a web page in the inherited browser control and turns clicks on two page elements into
' .NET events. Each time the browser reports full load progress, the page looks up the elements by
' id and hooks their clicks. The close element raises RequestHasBeenSent with an integer code read
' from a third element, while the other raises OpenDocument. Dispose unhooks the browser and both
' elements.
Namespace CreditorClaims
Public Class RequestBrowserPage
    Inherits ExternalBrowserControl

    Private _requestCloseElement As System.Windows.Forms.HtmlElement = Nothing
    Private _openRequestElement As System.Windows.Forms.HtmlElement = Nothing

    Public Event RequestHasBeenSent As RequestSentHandler
    Public Event OpenDocument As ReloadHandler

    Public Sub New(ByVal url As String)
        MyBase.New()
        ' A null or empty url leaves LinkSite as the base class set it, because the URL setter
        ' would reject such a string.
        If Not String.IsNullOrEmpty(url) Then
            Me.URL = url
        End If
        Me.ContentViewToolbar.Hide()
        AddHandler Me.Browser.ProgressChanged, AddressOf Browser_ProgressChanged
    End Sub

    Private Sub Browser_ProgressChanged(sender As Object, e As WebBrowserProgressChangedEventArgs)
        ' Full progress can be reported more than once for a page, so the subscription step below
        ' must tolerate repeated calls.
        If e.CurrentProgress = e.MaximumProgress Then
            SubscribeToClickPauBtns()
        End If
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            RemoveHandler Me.Browser.ProgressChanged, AddressOf Browser_ProgressChanged

            ' The fields hold only the last elements found, so only those handlers are removed
            ' here.
            If _requestCloseElement IsNot Nothing Then RemoveHandler _requestCloseElement.Click, AddressOf RequestCloseClick
            If _openRequestElement IsNot Nothing Then RemoveHandler _openRequestElement.Click, AddressOf PauOpenReqClick
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private Sub SubscribeToClickPauBtns()
        If Me.Browser.Document Is Nothing Then Exit Sub
        _requestCloseElement = Me.Browser.Document.GetElementById("pau-request-close")
        _openRequestElement = Me.Browser.Document.GetElementById("pau-openreq-action")
        If _requestCloseElement IsNot Nothing Then
            ' Removing before adding keeps one handler per element when full progress repeats;
            ' otherwise one click would raise the event twice.
            RemoveHandler _requestCloseElement.Click, AddressOf RequestCloseClick
            AddHandler _requestCloseElement.Click, AddressOf RequestCloseClick
        End If
        If _openRequestElement IsNot Nothing Then
            RemoveHandler _openRequestElement.Click, AddressOf PauOpenReqClick
            AddHandler _openRequestElement.Click, AddressOf PauOpenReqClick
        End If
    End Sub

    Private Sub RequestCloseClick(sender As Object, e As HtmlElementEventArgs)
        ' Setting ReturnValue to False cancels the element's default action, so the host handles
        ' the click instead of the page.
        e.ReturnValue = False
        Dim codeElement As HtmlElement = Me.Browser.Document.GetElementById("pau-code-request")
        Dim requestCode As Integer = 0
        If codeElement IsNot Nothing Then
            ' An empty or non-numeric value, like a missing element, reports 0.
            If Not Integer.TryParse(codeElement.GetAttribute("value"), requestCode) Then requestCode = 0
        End If
        RaiseEvent RequestHasBeenSent(Me, requestCode)
    End Sub

    Private Sub PauOpenReqClick(sender As Object, e As HtmlElementEventArgs)
        e.ReturnValue = False
        RaiseEvent OpenDocument(Me)
    End Sub

    Public Property URL As String
        Get
            Return Me.LinkSite.OriginalString
        End Get
        Set(value As String)
            ' New Uri throws for relative or malformed text, so callers must pass an absolute
            ' address.
            Me.LinkSite = New Uri(value)
        End Set
    End Property

    Public Delegate Sub RequestSentHandler(sender As Object, requestCode As Integer)

    Public Delegate Sub ReloadHandler(page As Object)
End Class
End Namespace
