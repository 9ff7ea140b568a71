' Dialog that shows the trial-expired page in a browser, with ExpiredLicenseBridge as its script
' object. The dialog is sized for screen DPI and reported to analytics as a screen view.
Imports System.Windows.Forms
Imports GALRIRIX.GARTARO.Analytics
Imports GALRIRIX.GARTARO.WebForms.Helpers

Namespace CreditorClaims
Public Class ExpiredLicenseForm

    Private ReadOnly _licenseInfo As LicenseInfo

    Public Sub New(arbitrManager As LicenseInfo)
        InitializeComponent()

        _licenseInfo = arbitrManager

        WebBrowser1.ObjectForScripting = New ExpiredLicenseBridge()
        WebBrowser1.ScriptErrorsSuppressed = True

        Dim WidthDef = 550
        Dim HeightDef = 500
        Using g As Drawing.Graphics = Me.CreateGraphics()
            Dim dpi = CType(g.DpiX, Integer)
            Dim k = 1.0
            ' The size scales only above 96 DPI; e.g. at 144 DPI k is 1.5, giving 825 by 750,
            ' while lower DPI keeps 550 by 500.
            If dpi > 96 Then
                k = dpi / 96.0
            End If
            WidthDef = WidthDef * k
            HeightDef = HeightDef * k
        End Using
        WebBrowser1.ScrollBarsEnabled = False
        Me.ClientSize = New System.Drawing.Size(WidthDef, HeightDef)
        GoogleAnalytics.Instance().SendScreen(Me.Text)
    End Sub


    Private Sub FormExpiredLicense_Load(sender As Object, e As EventArgs) Handles Me.Load
        WebBrowser1.Navigate(PathHelper.TrialExpiredIndexPath)
    End Sub

End Class
End Namespace
