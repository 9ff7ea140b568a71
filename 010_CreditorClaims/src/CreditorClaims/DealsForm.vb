' Hosts the deals page in an embedded browser sized for the screen DPI, and hands the page a
' DealsScriptBridge so its script can call back into the application. Before the form closes, it
' asks the page's SaveJsonToDataBase script function to run.
Imports GALRIRIX.GARTARO.WebForms.Helpers

Namespace CreditorClaims
Public Class DealsForm

    Sub New()

        ' Этот вызов является обязательным для конструктора.
        InitializeComponent()

        ' Base height and width in pixels at 96 DPI. They scale only up, never down: at 144 DPI
        ' the factor is 1.5, giving a client size of 1845 by 1050.
        Dim windowWidth As Integer = 700
        Dim widthIndent As Integer = 1230
        Using g = CreateGraphics()
            Dim dpi As Integer = g.DpiX
            Dim delta As Double = 1

            If dpi > 96 Then
                delta = dpi / 96
            End If

            windowWidth = windowWidth * delta
            widthIndent = widthIndent * delta
        End Using

        ClientSize = New System.Drawing.Size(widthIndent, windowWidth)
        MaximizeBox = True
        MinimizeBox = False
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent

        WebBrowser1.ObjectForScripting = New DealsScriptBridge(Me)
        WebBrowser1.ScriptErrorsSuppressed = True
        WebBrowser1.IsWebBrowserContextMenuEnabled = False
        WebBrowser1.AllowWebBrowserDrop = False
        WebBrowser1.Navigate(PathHelper.DealsIndex)

    End Sub

    Private Sub Form_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing

        Dim d = WebBrowser1.Document
        ' Guards against closing before any document has loaded, when there is no page to call
        ' into.
        If (Not d Is Nothing) Then
            d.InvokeScript("SaveJsonToDataBase")
        End If

    End Sub
End Class
End Namespace
