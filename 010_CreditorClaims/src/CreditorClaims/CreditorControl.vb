''' <summary>
''' The creditor editor of the claim forms: a page (PathToIndex) in a browser whose script reaches
''' the form through webBrowser.ObjectForScripting and gives back the edited creditor as JSON (Content).
''' </summary>
Public Class CreditorControl
    Inherits UserControl

    Public WithEvents webBrowser As New WebBrowser With {.Dock = DockStyle.Fill}
    Private _content As String

    Public Property PathToIndex As String

    Public Sub New()
        Controls.Add(webBrowser)
    End Sub

    Public ReadOnly Property Browser As WebBrowser
        Get
            Return webBrowser
        End Get
    End Property

    ''' <summary>The creditor the page holds (its script's getContent); what was set while no page is loaded.</summary>
    Public Property Content As String
        Get
            If webBrowser.Document IsNot Nothing Then
                Dim value As Object = webBrowser.Document.InvokeScript("getContent")
                If value IsNot Nothing Then Return value.ToString()
            End If
            Return _content
        End Get
        Set(ByVal value As String)
            _content = value
        End Set
    End Property

    Public Sub LoadBrowser()
        If Not String.IsNullOrEmpty(PathToIndex) Then webBrowser.Navigate(PathToIndex)
    End Sub

    ''' <summary>Loads the page again; it then asks the form for the creditor anew (LoadCreditor).</summary>
    Public Sub Restart()
        LoadBrowser()
    End Sub

    ''' <summary>Shows the contact just chosen on the form: the reloaded page reads it through LoadCreditor.</summary>
    Public Sub SetCurrentContact()
        Restart()
    End Sub

End Class
