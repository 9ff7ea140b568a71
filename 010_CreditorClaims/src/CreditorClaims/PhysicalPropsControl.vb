''' <summary>
''' The debtor page (spouses, dependents, incomes) in a browser on the citizen's tab of
''' DebtorPropertiesForm: LoadBrowser() opens PathToIndex; Content is the page's data (its getContent()),
''' or, without a page, the stored data that the form's LoadDebtor gives.
''' </summary>
Public Class PhysicalPropsControl
    Inherits UserControl

    Friend WithEvents webBrowser As New WebBrowser With {.Dock = DockStyle.Fill, .IsWebBrowserContextMenuEnabled = False}
    Private _content As String

    Public Sub New()
        Controls.Add(webBrowser)
    End Sub

    Public Property PathToIndex As String

    ''' <summary>The browser that shows the page (the page's ajax calls answer into it).</summary>
    Public ReadOnly Property Browser As WebBrowser
        Get
            Return webBrowser
        End Get
    End Property

    ''' <summary>Opens the page, when it is installed.</summary>
    Public Sub LoadBrowser()
        If Not String.IsNullOrEmpty(PathToIndex) AndAlso IO.File.Exists(PathToIndex) Then webBrowser.Navigate(New Uri(PathToIndex))
    End Sub

    Public Property Content As String
        Get
            If webBrowser.Document IsNot Nothing AndAlso webBrowser.ReadyState = WebBrowserReadyState.Complete Then
                Dim pageContent = webBrowser.Document.InvokeScript("getContent")
                If pageContent IsNot Nothing Then Return CStr(pageContent)
            End If
            Dim debtor = TryCast(webBrowser.ObjectForScripting, GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Debtors.IExternalDebtor)
            If _content Is Nothing AndAlso debtor IsNot Nothing Then Return debtor.LoadDebtor()
            Return _content
        End Get
        Set(ByVal value As String)
            _content = value
        End Set
    End Property
End Class
