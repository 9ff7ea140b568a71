' Form that tells the user a feature is unavailable, either in the trial build or without active
' technical support, and offers links to buy or pay. The constructor first sets text and widths
' for the trial or support case, then applies DPI scaling, so the chosen sizes are scaled too.
' Link and button handlers open the site, a mail client or the purchase flow.
Namespace CreditorClaims
Public Class SupportRequiredForm

    Public Sub New()

        ' Этот вызов является обязательным для конструктора.
        InitializeComponent()

        ' Добавьте все инициализирующие действия после вызова InitializeComponent().
        InitializeText()
        ' Resizes the button only in the trial case. Otherwise the designer size stays.
        InitializeSize()
        ' Must run after InitializeText and InitializeSize so the widths they set are scaled with
        ' the rest.
        AdjustAutoScaling()
    End Sub

    Private Sub AdjustAutoScaling()
        Dim dpiScale As Single = GetWindowsScale()
        ' Only a scale above 1 changes anything. A scale below 1 also leaves the form as designed.
        If dpiScale = 1 Then
            Return
        End If

        If dpiScale > 1 Then
            Me.Scale(New SizeF(dpiScale, dpiScale))
            ' After scaling, the second link is placed right after the first link's right edge.
            Me.linkProfileRsitrRu.Left = GetRight(Me.linkDordadorRu)

            ' If the scaled form is taller than the screen's working area, it is maximized so it
            ' fits.
            If Screen.FromControl(Me).WorkingArea.Height < Me.ClientSize.Height Then
                Me.MaximizeBox = True
                WindowState = FormWindowState.Maximized
            End If
        End If
    End Sub

    Private Function GetWindowsScale() As Single
        Dim res As Single

        Using g As Graphics = Me.CreateGraphics()
            ' Dividing by 96 gives the factor against standard DPI. For example, 144 DPI gives
            ' 1.5.
            res = g.DpiX / 96.0F
        End Using
        Return res
    End Function

    Private Sub InitializeText()
        If StartupModule.PendingConfig.IsTrial Then
            lblTitle.Text = "Данная функция недоступна в триальной версии программы"
            linkProfileRsitrRu.Visible = False
            linkDordadorRu.Text = "Вы можете приобрести продукт «Помощник арбитражного управляющего» на сайте vendor.example."
            ' The clickable span is set separately for each text variant, so it has to be changed
            ' whenever that text changes.
            linkDordadorRu.LinkArea = New LinkArea(75, 14)
            Width = 606
        Else
            lblTitle.Text = "Данная функция недоступна без действующей технической поддержки"
            linkProfileRsitrRu.Visible = True
            linkDordadorRu.Text = "Оплатить услугу можно на сайте vendor.example"
            linkDordadorRu.LinkArea = New LinkArea(31, 14)
            Width = 586
        End If
    End Sub

    Private Sub InitializeSize()
        If StartupModule.PendingConfig.IsTrial Then
            btnOk.Text = "Купить программу ПАУ"
            btnOk.Size = New Size(165, 24)
        End If
    End Sub

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        LicenseChecker.ShowAPTOnline()
        GartaroState.ActivateMainWindow()
    End Sub

    Private Sub linkSupport_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkSupport.LinkClicked
        Process.Start("mailto:" & GALRIRIX.GARTARO.Common.Settings.Instance.InfoEmail)
    End Sub
    Private Sub linkDordadorRu_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkDordadorRu.LinkClicked
        ShellOpenSiteDordadorRu("https://vendor.example/")
    End Sub

    Private Sub linkProfileRsitrRu_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkProfileRsitrRu.LinkClicked
        ShellOpenSiteDordadorRu("https://vendor.example/register/gartaro/supkeys/")
    End Sub

    Private Function GetRight(control As Control) As Integer
        Return control.Left + control.Width
    End Function

    Private Sub ShellOpenSiteDordadorRu(url$)
        Try
            GALRIRIX.GARTARO.Common.WinAPIWrapper.ShellExecute(url)
        Catch ex As Exception
            ' The original exception is kept as the inner exception, and the URL is added to the
            ' message.
            Throw New Exception($"Ошибка при открытии сайта {url}", ex)
        End Try
    End Sub

End Class
End Namespace
