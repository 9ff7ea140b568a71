Imports System.Windows.Forms
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.WebForms
Imports GALRIRIX.GARTARO.WebForms.Helpers
Imports GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal
Imports log4net
Imports GALRIRIX.GARTARO.Analytics

Namespace CreditorClaims
''' <summary>
''' Форма уведомления об окончании действия лицензии
''' </summary>
Public Class SubscriptionExpiredForm

    Sub New()

        ' Этот вызов является обязательным для конструктора форм Windows Forms
        InitializeComponent()

        ' Добавляет код инициализации после вызова InitializeComponent().
        WebBrowser1.ObjectForScripting = New SubscriptionExpiredBridge
        WebBrowser1.ScriptErrorsSuppressed = True
        ' Base client size in pixels at 96 DPI. On a 144 DPI screen the scale is 1.5, which gives
        ' 810 by 555.
        Dim defTotalHeigth As Integer = 370
        Dim defTotalWidth As Integer = 540
        Using g = CreateGraphics()
            Dim dpi As Integer = g.DpiX
            Dim scale As Double = 1
            ' Below 96 DPI the scale stays at 1, so the window is never made smaller than the base
            ' size.
            If dpi > 96 Then
                scale = dpi / 96
            End If
            defTotalHeigth *= scale
            defTotalWidth *= scale
        End Using
        WebBrowser1.ScrollBarsEnabled = False 'при наличии скроллов форма раздувается
        ClientSize = New Size(defTotalWidth, defTotalHeigth)
        GoogleAnalytics.Instance.SendScreen(Text)
    End Sub

    Private Sub SubscriptionExpiredForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' The page is loaded only after the constructor has set the scripting bridge.
        WebBrowser1.Navigate(PathHelper.SubscriptionExpiredIndexPath)
    End Sub

 End Class

End Namespace
