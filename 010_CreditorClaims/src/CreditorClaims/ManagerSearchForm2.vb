' Shows a fixed-size dialog whose body is a page in an embedded web browser, with the title,
' window size and page chosen by the SearchPage value passed to the constructor. The constructor
' sizes the window for screen DPI, centres PictureBox1, stores the mode and attaches a
' ManagerSearchBridge so page script can reach the form. The Load handler then navigates to the
' page that PathHelper gives for Mode. Pressing Ctrl+Alt+F2 inside the browser replaces this
' dialog with the registration wizard.
Imports System.IO
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.WebForms.Helpers

Namespace CreditorClaims
Partial Public Class ManagerSearchForm2

    Private Const WindowHeight As Integer = 450
    Private Const WindowWidth As Integer = 460
    Private Const WindowHeightManager As Integer = 640
    Private Const WindowWidthManager As Integer = 510


    Public Sub New(Optional ByVal page As SearchPage = SearchPage.Full, Optional ByVal Invoked As Boolean = False)

        InitializeComponent()

        Dim windowHeightScale = WindowHeight
        Dim windowWidthScale = WindowWidth
        ' Full mode uses the larger 510 by 640 client area; the other modes keep 460 by 450.
        If page = SearchPage.Full Then
            Me.Text = "Регистрация программы"
            windowHeightScale = WindowHeightManager
            windowWidthScale = WindowWidthManager
        ElseIf page = SearchPage.BlockingWorkplace Then
            Me.Text = "Перенос рабочего места"
        Else
            Me.Text = "Добавление управляющего"
        End If

        Using g = Me.CreateGraphics()
            Dim DPI = CInt(g.DpiX)
            Dim scaleWin As Double = 1
            ' The size only ever grows: at 144 DPI the factor is 1.5, so the Full dialog becomes
            ' 765 by 960, while below 96 DPI the base size stays.
            If DPI > 96 Then
                scaleWin = DPI / 96
            End If
            windowHeightScale = CInt(windowHeightScale * scaleWin)
            windowWidthScale = CInt(windowWidthScale * scaleWin)

        End Using

        Me.ClientSize = New Size(windowWidthScale, windowHeightScale)
        ' Centring uses the final ClientSize, so it must come after the size is set.
        PictureBox1.Left = ClientSize.Width / 2 - PictureBox1.Width / 2
        PictureBox1.Top = ClientSize.Height / 2 - PictureBox1.Height / 2

        Me.Mode = page
        ' IsAutomatic is Shared, so this value is seen by every instance and stays set after the
        ' form closes.
        IsAutomatic = Invoked

        Me.MaximizeBox = False
        Me.MinimizeBox = False
        FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen

        WebBrowser1.ObjectForScripting = New ManagerSearchBridge(Me)
        WebBrowser1.ScriptErrorsSuppressed = True
        WebBrowser1.ScrollBarsEnabled = False
        WebBrowser1.IsWebBrowserContextMenuEnabled = False
        ResumeLayout(False)
        GALRIRIX.GARTARO.Analytics.GoogleAnalytics.Instance().SendScreen(Me.Text)

    End Sub

    Public Enum SearchPage
        Full
        AdditionManager
        BlockingWorkplace
    End Enum

    Public Mode As SearchPage

    Public Shared IsAutomatic As Boolean

    Private Sub FormManagerSearch_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

        Dim path As String = String.Empty
        ' Any Mode outside the three named values falls back to the Full page path.
        Select Case Mode
            Case SearchPage.Full
                path = PathHelper.ManagerSearchIndexPath
                Exit Select
            Case SearchPage.AdditionManager
                path = PathHelper.AdditionManagerIndexPath
                Exit Select
            Case SearchPage.BlockingWorkplace
                path = PathHelper.BlockingWorkplaceIndexPath
                Exit Select
            Case Else
                path = PathHelper.ManagerSearchIndexPath
                Exit Select
        End Select

        WebBrowser1.Navigate(path)
    End Sub

    Private Sub FormRegistration_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs) Handles WebBrowser1.PreviewKeyDown
        If e.Alt And e.Control And e.KeyCode = Keys.F2 Then
            OpenTrialEdition()
        End If
    End Sub


    ''' <summary>
    ''' The caller of ShowDialog gets Cancel, and the wizard runs modally from here with
    ''' LicenseService.IsSupportActive already set to True.
    ''' </summary>
    Private Sub OpenTrialEdition()
        Me.Visible = False
        Me.Close()
        Me.DialogResult = DialogResult.Cancel

        LicenseService.IsSupportActive = True
        Dim form As New RegistrationWizard()
        form.ShowDialog()
    End Sub

End Class
End Namespace
