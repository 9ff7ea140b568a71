' Hosts an embedded browser for analytics pages. Subclasses set LinkSite in their constructors.
' LoadData then wires navigation and resize handlers, enables error navigation and navigates
' there. Navigating centres and shows the waiting image, and Navigated hides it. RefreshView
' reloads the page unless a required procedure is not selected. Settings saving is an empty hook,
' called on refresh and when focus leaves the control.
Imports GALRIRIX.GARTARO.WebForms.Interfaces
Imports GALRIRIX.GARTARO.UIBase

Namespace CreditorClaims
Public Class ExternalBrowserControl
    Inherits ArbitratorMenu
    Implements IAnalyticsExternal

    Private Shared ReadOnly LOG As log4net.ILog = log4net.LogManager.GetLogger(GetType(ExternalBrowserControl))
    Private Shared ReadOnly PERF_LOG As log4net.ILog = GALRIRIX.GARTARO.Common.OptimizationLog.Log

#Region "Поля"

    Protected _statusImage As Image = IconList.GetImage("group_collapse.png")
    Private size_font As Integer = 14
#End Region

#Region "Конструкторы"
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

#End Region

    Public Property Browser As GALRIRIX.GARTARO.Analytics.Forms.Browser
        Get
            Return _browser
        End Get
        Set(value As GALRIRIX.GARTARO.Analytics.Forms.Browser)
            _browser = value
        End Set
    End Property

    Public ReadOnly Property ProgressBar() As PictureBox
        Get
            Return WaitingImage
        End Get
    End Property

    Public Sub OpenCustomUrl(ByVal url As String) Implements IAnalyticsExternal.OpenCustomUrl
        If Not String.IsNullOrEmpty(url) AndAlso url.StartsWith("https://") Then
            Process.Start(url)
        End If

    End Sub

    Protected Overrides Sub InitView()
    End Sub

    Public Overrides Property Controller As IController
        Get
            ' The getter ignores what the setter stored and always returns the shared analytics
            ' controller.
            Return AnalyticsController.AnalyticsControllerInstance
        End Get
        Set(value As IController)
            MyBase.Controller = value
        End Set
    End Property
    Public Property LinkSite As Uri = Nothing

    Public Overrides Sub LoadData()
        PERF_LOG.InfoFormat("Начало загрузки раздела {0}", Me.GetType().Name)

        ' Handlers are attached before Navigate, so the first navigation already shows and then
        ' hides the waiting image.
        AddHandler _browser.Navigating, AddressOf Me.Browser_Navigating
        AddHandler Me.Resize, AddressOf Me.PanelContent_SizeChanged
        AddHandler _browser.Navigated, AddressOf Me.Browser_Navigated

        Me._browser.SetErrorNavigate()

        Me._browser.Navigate(LinkSite)

        Me._browser.Visible = True
        Me._browser.ScrollBarsEnabled = True
        LOG.Debug("Browser version: " & Me._browser.Version.ToString())


        InitToolbar()
        PERF_LOG.InfoFormat("Конец загрузки раздела {0}", Me.GetType().Name)
    End Sub

    Private Sub Form1_Paint(ByVal sender As Object, ByVal e As PaintEventArgs)
        statusLabel.Font = New Font("Arial", size_font)
        statusLabel.Text = Browser.StatusText
        ' Places the label below the waiting image, a quarter of the image width in from its left
        ' edge and one font size beneath its bottom.
        statusLabel.Location = New Point(Me.WaitingImage.Location.X + Me.WaitingImage.Width / 4, Me.WaitingImage.Location.Y + Me.WaitingImage.Image.Size.Height + size_font)
    End Sub

    Public Sub SetProgressVisible(visible As Boolean)
        Me.WaitingImage.Visible = visible

        ' The status label is hidden whatever value is passed.
        Me.statusLabel.Visible = False


    End Sub

    Private Sub Browser_Navigated(ByVal sender As Object, ByVal e As WebBrowserNavigatedEventArgs)
        SetProgressVisible(False)
    End Sub

    Private Sub PanelContent_SizeChanged(sender As Object, e As EventArgs)
        CenterProgressBar()
    End Sub

    Public Sub CenterProgressBar()
        ' Centres by the image size rather than the picture box: an 800 by 600 control with a 64
        ' by 64 image puts it at (368, 268).
        Me.WaitingImage.Location = New Point(Me.Width / 2 - Me.WaitingImage.Image.Width / 2, Me.Height / 2 - Me.WaitingImage.Image.Height / 2)
    End Sub

    Private Sub Browser_Navigating(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserNavigatingEventArgs)
        CenterProgressBar()
        SetProgressVisible(True)
    End Sub

    Public Overrides Sub SaveSettings()
    End Sub

    Public Overrides Sub RefreshView()
        PERF_LOG.InfoFormat("Начало загрузки интерфейса для {0}", Me.GetType().Name)
        ' In a procedure-dependent section with no procedure selected, an alert is shown and the
        ' browser is not refreshed.
        If GARTAROState.IsProcedureDependent AndAlso Not GARTAROState.IsProcedureSelected Then
            ShowProcedureAlert(True)
        Else
            If Not ContentViewState.ApplyingSettings Then
                SaveSettings()
            End If

            If Not _browser Is Nothing Then
                _browser.Refresh()
            End If

        End If
        PERF_LOG.InfoFormat("Конец загрузки интерфейса для {0}", Me.GetType().Name)
    End Sub

    Private Sub ExternalBrowserControl_Leave(sender As Object, e As EventArgs) Handles MyBase.Leave
        SaveSettings()
    End Sub
End Class
End Namespace
