' Lets the user edit the program-wide settings held in Settings.Instance and, on OK, writes them
' back and saves them. On load the controls are filled from Settings.Instance, then the margin and
' port fields are validated. Each validation also starts a background check that the internet can
' be reached with the chosen proxy data, and a coloured indicator shows the result. Two things set
' whether OK is enabled: the synchronous validation result and, when a call asks for it, the
' result of that background check. Statistics are sent when certain options are switched on.
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Common.Validation
Imports System.ComponentModel
Imports GALRIRIX.GARTARO.Analytics
Imports GALRIRIX.GARTARO.UIBase

Namespace CreditorClaims
Public Class OptionsForm

    ''' <summary>
    ''' Font face chosen for documents; kept here until OK, because the font dialog only updates the
    ''' form and not the settings.
    ''' </summary>
    Private faceText As String
    ''' <summary>
    ''' Font size in points, rounded and held between 5 and 50 by btnChooseFont_Click, and stored as
    ''' an integer on OK.
    ''' </summary>
    Private sizeText As Single
    ''' <summary>
    ''' Result of the most recent background connection check that finished; set only by the
    ''' completion handler.
    ''' </summary>
    Private IsProxyAccessDataCorrect As Boolean
    ''' <summary>
    ''' Replaced by a new worker on every connection check, so only the newest check can reach the
    ''' form.
    ''' </summary>
    Private proxyCheckWorker As New BackgroundWorker()
    ''' <summary>
    ''' The delegates are kept in fields so the next check can detach them from the old worker
    ''' before it is disposed.
    ''' </summary>
    Private doWorkHandler As DoWorkEventHandler
    Private workCompletedHandler As RunWorkerCompletedEventHandler
    ''' <summary>
    ''' Owned by the form; ShowIndicatorCircle disposes the previous bitmap each time it draws a new
    ''' one.
    ''' </summary>
    Private indicatorBitmap As Bitmap

#Region "Инициализация"

    Sub New()

        ' Этот вызов является обязательным для конструктора
        InitializeComponent()

        ' Добавьте все инициализирующие действия после вызова InitializeComponent().
        If StartupModule.PendingConfig.MaxDeptors = 0 Then
            ' When MaxDeptors is 0, only administrators may change the log-saving option; for any
            ' other value the box is locked for everyone.
            cbSaveLog.Enabled = GartaroState.IsAdmin
        Else
            cbSaveLog.Enabled = False
        End If

        ' Reports the form's title as a screen view to the analytics singleton each time the form
        ' is built.
        GoogleAnalytics.Instance.SendScreen(Me.Text)
    End Sub

    ' при загрузке формы все элементы заполняются текущими значениями
    Private Sub InitValues(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Loading happens in this order: icons, then values from settings, then validation, so the
        ' validation sees the stored values and not the designer defaults.
        GetUsedIcons()

        InitControlEvents()

        ' Passing True lets the connection check's result control OK. The value returned here sets
        ' the button at once, and the completion handler may change it later.
        btnOk.Enabled = DoValidation(True)

    End Sub

    Private Sub GetUsedIcons()
        ' Any failure loading the help icons is ignored, so a missing image cannot stop the dialog
        ' from opening.
        Try
            iconQuestionTypicalFormRD.Image = IconList.GetImage("quest_black.png")
            iconQuestionTypicalFormRI.Image = IconList.GetImage("quest_black.png")
            iconOtherDataSettings.Image = IconList.GetImage("quest_black.png")
        Catch ex As Exception
        End Try
    End Sub

    Public Sub SelectTab(ByVal tabName As String)
        ' Selects the tab page by its name, so a caller can open the dialog on a chosen page.
        tabProperties.SelectTab(tabName)
    End Sub

#End Region

#Region "Обработка изменений интерфейса"

    Private Function GetMoneyUnit() As List(Of KeyValuePair(Of String, Boolean))
        ' Index 0 is the thousands unit (True) and index 1 is plain roubles (False).
        ' InitControlEvents and btnOk_Click both depend on this order.
        Return New List(Of KeyValuePair(Of String, Boolean))(New KeyValuePair(Of String, Boolean)() {
             New KeyValuePair(Of String, Boolean)("тыс. руб.", True),
             New KeyValuePair(Of String, Boolean)("руб.", False)
         })
    End Function

    Private Function GetBindingSource() As BindingSource
        Dim moneyUnit As List(Of KeyValuePair(Of String, Boolean)) = GetMoneyUnit()
        ' A new list and source are built on every call, so the two combos keep separate
        ' positions. If they shared one source, a choice in one combo would also change the other.
        Return New BindingSource() With {.DataSource = moneyUnit}
    End Function

    Private Sub FillMoneyUnitCombo(ByVal comboBox As ComboBox, ByVal source As BindingSource)
        ' Each combo shows the pair's Key text and selects by its Boolean Value.
        comboBox.ValueMember = "Value"
        comboBox.DisplayMember = "Key"
        comboBox.DataSource = source
    End Sub

#End Region

    ''' <summary>
    ''' Their Current items are read on OK to get the chosen units, so they must stay bound to the
    ''' combos for the life of the form.
    ''' </summary>
    Private binding1 As BindingSource = Nothing
    Private binding2 As BindingSource = Nothing

#Region "Инициализация, обработчики и валидация для контролов"

    ''' <summary>
    ''' Copies each stored setting into its control. Assigning Text or Checked here can raise the
    ''' Handles-based change handlers, so validation and connection checks may already run during
    ''' loading.
    ''' </summary>
    Private Sub InitControlEvents()
        ' начальная инициализация 
        cbAskBeforeExit.Checked = Settings.Instance.AAskBeforeExit
        cbShowPanel.Checked = Settings.Instance.AShowPanel
        ' A single stored flag drives both address-form boxes, checking exactly one of the two.
        chkPostAddrForm1.Checked = Not Settings.Instance.ANewPostAddressForm
        chkPostAddrForm2.Checked = Settings.Instance.ANewPostAddressForm
        cbIntegrationPEP.Checked = Settings.Instance.AIntegrationPEP
        cbSaveLog.Checked = Settings.Instance.ASaveLog
        cbGenerateDocsInHtml.Checked = Settings.Instance.AGenerateDocsInHtml

        txtMarginTop.Text = Settings.Instance.APageTop.ToString
        txtMarginBottom.Text = Settings.Instance.APageBottom.ToString
        txtMarginLeft.Text = Settings.Instance.APageLeft.ToString
        txtMarginRight.Text = Settings.Instance.APageRight.ToString
        txtMarginParagraph.Text = Settings.Instance.AParagraphMargin.ToString


        If Settings.Instance.AAdvGraphicView Then
            rbtnAdvanced.Checked = True
        Else
            rbtnStandart.Checked = True
        End If

        If Settings.Instance.ASomeContactInPackage Then
            rbPackage.Checked = True
        Else
            rbSingle.Checked = True
        End If

        CheckBoxPrintSecretary.Checked = Settings.Instance.APrintSecretary

        cbGroupAccountCategory.Checked = Settings.Instance.AGroupAccountCategory
        cbGroupAward.Checked = Settings.Instance.AGroupAward
        cbGroupCreditorCurClaim.Checked = Settings.Instance.AGroupCreditorCurClaim
        rbOrderByDate.Checked = Settings.Instance.AOrderByDateAccountTrans
        rbOrderByAccount.Checked = Settings.Instance.AOrderByAccountTrans
        rbOrderByCategory.Checked = Settings.Instance.AOrderByCategoryAccountTrans

        cbRegistryOff.Checked = Settings.Instance.ARegistryOff
        cbVAT.Checked = Settings.Instance.AVAT

        cbTakeSoldPrice.Checked = Settings.Instance.TakeSoldPrice

        binding1 = GetBindingSource()
        ' The position comes from the boolean: True gives 0, the thousands item, and False gives
        ' 1. It is set before binding so the combo opens on the stored unit.
        binding1.Position = If(Settings.Instance.AIsUnitThousand, 0, 1)
        binding2 = GetBindingSource()
        binding2.Position = If(Settings.Instance.AIsUnitThousandPhysical, 0, 1)

        FillMoneyUnitCombo(cmbIsUnitThousand, binding1)
        FillMoneyUnitCombo(cmbIsUnitThousandPhysical, binding2)

        cbShowCreditorPercent.Checked = Settings.Instance.AShowCreditorPercentsInBulletins

        Select Case Settings.Instance.EnvelopeFrom
            Case Settings.EnvelopeFromEnum.Manager
                rbManager.Checked = True
            Case Settings.EnvelopeFromEnum.Deptor
                rbDeptor.Checked = True
            Case Settings.EnvelopeFromEnum.ManagerDeptor
                rbManagerDeptor.Checked = True
            Case Settings.EnvelopeFromEnum.DeptorManager
                rbDeptorManager.Checked = True
            Case Settings.EnvelopeFromEnum.ManagerDeptor2
                rbManagerDeptor2.Checked = True
            Case Settings.EnvelopeFromEnum.ManagerDeptor2Short
                rbManagerDeptor2Short.Checked = True
            Case Settings.EnvelopeFromEnum.ManagerSRO
                rbManagerSRO.Checked = True
        End Select

        ' Copied into fields so the font dialog can change the pending font without changing the
        ' settings until OK.
        faceText = Settings.Instance.AFontFamily
        sizeText = Settings.Instance.AFontSize
        ' Shown as "face, size", for example "name, 12".
        txtGarnitura.Text = faceText & ", " & sizeText

        cbAdvancedQueue1.Checked = Settings.Instance.AdvancedQueue1
        cbAdvancedQueue2.Checked = Settings.Instance.AdvancedQueue2
        cbAdvancedQueue3.Checked = Settings.Instance.AdvancedQueue3
        cbAdvancedQueue4.Checked = Settings.Instance.AdvancedQueue4
        cbShowProcedureContinueHistory.Checked = Settings.Instance.AShowProcedureContinueHistory
        ' The handler is attached after the stored value is assigned. Otherwise, loading a checked
        ' value would send the statistic as if the user had just turned it on.
        AddHandler cbShowProcedureContinueHistory.CheckedChanged, AddressOf cbShowProcedureContinueHistory_CheckedChanged
        cbUseMorpher.Checked = Settings.Instance.AUseMorpher
        rbNoProxy.Checked = Not Settings.Instance.AUseProxy
        rbManualProxy.Checked = Settings.Instance.AUseProxy
        tbProxyServer.Text = Settings.Instance.AProxyServer
        ' The port is shown as text so that ValidateInteger can check it against 0 to 65535 like
        ' any other typed value.
        tbProxyPort.Text = CStr(Settings.Instance.AProxyPort)
        tbProxyLogin.Text = Settings.Instance.AProxyLogin
        mtbProxyPassword.Text = Settings.Instance.AProxyPassword
        cbUseIE.Checked = Settings.Instance.AUseIE

        cbUseOtherProgram.Checked = Settings.Instance.AUseOtherProgramForDoc
        tbProgramPath.Text = Settings.Instance.AOtherProgramPath

        cbTypicalFormRD.Checked = Settings.Instance.ATypicalManagerReportFormRD
        cbTypicalFormRI.Checked = Settings.Instance.ATypicalManagerReportFormRI
        cbConsiderTransferAccountTransactionInTotalSum.Checked = Settings.Instance.AConsiderTransferAccountTransactionsInTotalSum

    End Sub

    ' проверка настроек подключения к Интернет в фоновом потоке
    Private Overloads Sub DoValidationInBackground(ByVal enableApplying As Boolean, ByVal checkConnection As Boolean)
        ' The current worker is detached and disposed before a new one is built. A check still
        ' running on it can then no longer change the indicator or OK when it finishes.
        proxyCheckWorker.WorkerSupportsCancellation = True
        RemoveHandler proxyCheckWorker.DoWork, doWorkHandler
        RemoveHandler proxyCheckWorker.RunWorkerCompleted, workCompletedHandler
        proxyCheckWorker.Dispose()
        proxyCheckWorker = New BackgroundWorker()
        ' Control values are read here, on the UI thread, into locals that the worker lambda
        ' captures. The worker's own thread must not touch the controls.
        Dim useProxy As Boolean = rbManualProxy.Checked
        Dim proxyServer As String = tbProxyServer.Text.Trim
        Dim proxyPort As String = tbProxyPort.Text.Trim
        Dim proxyLogin As String = tbProxyLogin.Text.Trim
        Dim proxyPassword As String = mtbProxyPassword.Text
        ' В блоке проверки прокси наглухо отключаем кнопку ОК, пока не убедимся в правильности настроек подключения к Интернет.
        If useProxy AndAlso Not checkConnection Then btnOk.Enabled = False
        ShowActivityIndicator()
        doWorkHandler = Sub(sender As Object, e As DoWorkEventArgs)
                            ' The Boolean result of VerifyingAccessLink is passed to the
                            ' completion handler through e.Result.
                            e.Result = Settings.VerifyingAccessLink(useProxy,
                                                                    proxyServer, proxyPort,
                                                                    proxyLogin, proxyPassword, "")
                        End Sub
        AddHandler proxyCheckWorker.DoWork, doWorkHandler
        workCompletedHandler = Sub(sender As Object, e As RunWorkerCompletedEventArgs)
                                   ' An exception in the worker counts as a failed check; e.Result
                                   ' is only read when there was no error.
                                   Me.IsProxyAccessDataCorrect = e.Error Is Nothing AndAlso CBool(e.Result)
                                   If Not Me.IsProxyAccessDataCorrect Then
                                       NetConIndicatiorOnOff()
                                       ' Example: a manual proxy whose check fails leaves OK
                                       ' disabled. With no proxy, a failed check still lets OK
                                       ' follow enableApplying, so settings can be saved offline.
                                       If rbManualProxy.Checked AndAlso Not checkConnection Then
                                           btnOk.Enabled = False
                                       ElseIf Not checkConnection Then
                                           btnOk.Enabled = enableApplying
                                       End If
                                   Else
                                       NetConIndicatiorUp()
                                       ' When checkConnection is True, the check only updates the
                                       ' indicator and the caller keeps control of OK.
                                       If Not checkConnection Then
                                           btnOk.Enabled = enableApplying
                                       End If
                                   End If
                               End Sub
        AddHandler proxyCheckWorker.RunWorkerCompleted, workCompletedHandler
        ' The completion handler runs on the UI thread, so it may set btnOk and the indicator
        ' directly.
        proxyCheckWorker.RunWorkerAsync(Me)
    End Sub

    ' метод проверяет все данные формы
    Private Overloads Function DoValidation(ByVal enableApplying As Boolean) As Boolean
        ' The tooltip component is passed to the context so that invalid fields can be marked for
        ' the user. Validated is True only if every rule below passes.
        Dim validationContext As New ValidationContext(tipValidation)

        ' Page margins must parse as numbers from 0 to 15; the paragraph indent must be a whole
        ' number from 0 to 30.
        validationContext.ValidateDouble(txtMarginTop, 0.0, 15.0)
        validationContext.ValidateDouble(txtMarginBottom, 0.0, 15.0)
        validationContext.ValidateDouble(txtMarginLeft, 0.0, 15.0)
        validationContext.ValidateDouble(txtMarginRight, 0.0, 15.0)
        validationContext.ValidateInteger(txtMarginParagraph, 0, 30)
        validationContext.ValidateInteger(tbProxyPort, 0, 65535)

        ' The flags are inverted on purpose. A call with True lets the connection check control
        ' OK. A call with False only refreshes the indicator and leaves OK to the caller.
        Me.DoValidationInBackground(validationContext.Validated, Not enableApplying)

        Return validationContext.Validated
    End Function

    Private Sub textBox_TextChanged(sender As Object, e As EventArgs) Handles txtMarginParagraph.TextChanged, txtMarginRight.TextChanged, txtMarginLeft.TextChanged, txtMarginBottom.TextChanged, txtMarginTop.TextChanged
        ' Margin edits set OK from the field validation alone, without waiting for the connection
        ' check.
        btnOk.Enabled = DoValidation(False)
    End Sub

    Private Sub proxyTextBox_TextChanged(sender As Object, e As EventArgs) Handles mtbProxyPassword.TextChanged, tbProxyLogin.TextChanged, tbProxyPort.TextChanged, tbProxyServer.TextChanged
        ' The return value is ignored because the connection check's completion handler sets OK.
        DoValidation(True)
    End Sub


#End Region

#Region "Обработчики для контролов вкладки Сеть в окне настроек"

    Private Sub btnChooseFont_Click(sender As Object, e As EventArgs) Handles btnChooseFont.Click
        ' The dialog opens on the current pending font. This temporary Font is disposed after the
        ' dialog closes, whatever the user chose.
        Dim font As New Font(faceText, sizeText)
        dlgChooseFont.Font = font
        dlgChooseFont.FontMustExist = True
        dlgChooseFont.ShowColor = False
        dlgChooseFont.ShowEffects = False
        dlgChooseFont.ShowApply = False
        If (dlgChooseFont.ShowDialog() = DialogResult.OK) Then
            faceText = dlgChooseFont.Font.Name
            ' Math.Round rounds halves to even, so 11.5 points becomes 12 and 12.5 becomes 12. The
            ' result is then held between 5 and 50.
            sizeText = CSng(Math.Round(dlgChooseFont.Font.SizeInPoints))
            If sizeText > 50 Then
                sizeText = 50
            End If
            If sizeText < 5 Then
                sizeText = 5
            End If
            txtGarnitura.Text = faceText & ", " & sizeText
        End If
        font.Dispose()
    End Sub

    Private Sub Protxylay(textbox As Boolean)
        ' The proxy fields can be edited only while a manual proxy is chosen. Revalidation follows
        ' so the check uses the new mode.
        tbProxyServer.Enabled = textbox
        tbProxyPort.Enabled = textbox
        tbProxyLogin.Enabled = textbox
        mtbProxyPassword.Enabled = textbox
        Me.DoValidation(True)
    End Sub

    Private Sub rbNoProxy_CheckedChanged(sender As Object, e As EventArgs) Handles rbNoProxy.CheckedChanged
        ' CheckedChanged fires for the button that was cleared as well as for the one that was
        ' selected. Acting only when checked runs Protxylay once per change.
        If (rbNoProxy.Checked) Then
            Protxylay(False)
        End If
    End Sub

    Private Sub rbManualProxy_CheckedChanged(sender As Object, e As EventArgs) Handles rbManualProxy.CheckedChanged
        If (rbManualProxy.Checked) Then
            Protxylay(True)
        End If
    End Sub

#Region "Обработчики индикатора наличия интернета"

    Private Sub NetConIndicatiorOnOff()
        ShowIndicatorCircle(Color.Red)
        labelInternetIndicator.Text = "Нет соединения с интернетом"
    End Sub

    Private Sub NetConIndicatiorUp()
        ShowIndicatorCircle(Color.LimeGreen)
        labelInternetIndicator.Text = "Есть соединение с интернетом"
    End Sub

    ''' <summary>
    ''' A new bitmap the size of the 10x10 box is drawn with a filled circle: red means no
    ''' connection, green means connected. The bitmap it replaces is released.
    ''' </summary>
    Private Sub ShowIndicatorCircle(ByVal circleColor As Color)
        Dim oldBitmap As Bitmap = indicatorBitmap
        ' A new bitmap matches the indicator's current client size, so the circle fills the box
        ' even if the layout changes it.
        indicatorBitmap = New Bitmap(pictureBoxInternetIndicator.ClientSize.Width, pictureBoxInternetIndicator.ClientSize.Height)
        pictureBoxInternetIndicator.Image = indicatorBitmap
        Using graphics As Graphics = Graphics.FromImage(indicatorBitmap), brush As New SolidBrush(circleColor)
            ' High-quality pixel offset gives smoother edges to the small circle.
            graphics.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality
            graphics.FillEllipse(brush, 0, 0, pictureBoxInternetIndicator.ClientSize.Width, pictureBoxInternetIndicator.ClientSize.Height)
        End Using
        ' The old bitmap is released only after the picture box points to the new one, so the
        ' control never shows a disposed image.
        If oldBitmap IsNot Nothing Then oldBitmap.Dispose()
    End Sub

    Private Sub ShowActivityIndicator()
        ' The animated image stays up until the completion handler draws the red or green circle.
        pictureBoxInternetIndicator.Image = IconList.GetImage("LoadBarMini.gif")
        labelInternetIndicator.Text = "Идёт проверка соединения с интернетом"
    End Sub

#End Region

    Private Sub btnSelectProgram_Click(sender As Object, e As EventArgs) Handles btnSelectProgram.Click
        Using fileDialog As New OpenFileDialog()
            If fileDialog.ShowDialog() = DialogResult.OK Then
                tbProgramPath.Text = fileDialog.FileName
            End If
        End Using
    End Sub

    Private Sub cbUseOtherProgram_CheckedChanged(sender As Object, e As EventArgs) Handles cbUseOtherProgram.CheckedChanged
        ' The browse button can be used only while the option to use another program is checked.
        btnSelectProgram.Enabled = cbUseOtherProgram.Checked
    End Sub

#End Region


#Region "Обработчики"

    Private Sub cbShowProcedureContinueHistory_CheckedChanged(sender As Object, e As EventArgs)

        If cbShowProcedureContinueHistory.Checked Then
            ' Sent only when the box is switched on by the user, since the handler is attached
            ' after loading.
            CType(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(Interop.Datamart.DMStatisticSections.eDMProcedureContinueHistoryInfo)
        End If

    End Sub

    Private Sub lnkShowManagerReportSettings_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) _
        Handles lnkShowManagerReportSettings.LinkClicked
        Dim managerReportForm As New GARTARO.Data.CS.ManagerProcedure.Report.Forms.FormManagerReportSettings()
        managerReportForm.ShowDialog()
    End Sub

    Private Sub QuestionPictureBox_MouseClick(sender As Object, e As MouseEventArgs) Handles iconQuestionTypicalFormRD.MouseClick, iconOtherDataSettings.MouseClick, iconQuestionTypicalFormRI.MouseClick
        ' A left click shows the icon's own tooltip text near the pointer. It is offset by 10
        ' pixels and stays for 10000 ms, and any tooltip already open is hidden first.
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Dim control As Control = TryCast(sender, Control)

            If control IsNot Nothing Then
                Dim toolTipText As String = tipQuestion.GetToolTip(control)

                If Not String.IsNullOrEmpty(toolTipText) Then
                    tipQuestion.Hide(Me)
                    tipQuestion.Show(toolTipText, control, e.X + 10, e.Y + 10, 10000)
                End If
            End If
        End If
    End Sub

    Private Sub QuestionPictureBoxTypicManReportForms_MouseLeave(sender As Object, e As EventArgs) Handles iconQuestionTypicalFormRD.MouseLeave, iconQuestionTypicalFormRI.MouseLeave, iconOtherDataSettings.MouseLeave
        tipQuestion.Hide(Me)
    End Sub

#End Region

#Region "Обработчики для кнопок ОК и отмена на форме"

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        ' The wait cursor is reset in Finally, so it is cleared even if parsing or saving throws.
        Cursor = Cursors.WaitCursor
        Try
            ' Margins are rounded to two decimals, so 1.256 is stored as 1.26. Parsing relies on
            ' the field validation having passed.
            Dim marginTopValue As Double = Math.Round(Double.Parse(txtMarginTop.Text), 2)
            Dim marginBottomValue As Double = Math.Round(Double.Parse(txtMarginBottom.Text), 2)
            Dim marginLeftValue As Double = Math.Round(Double.Parse(txtMarginLeft.Text), 2)
            Dim marginRightValue As Double = Math.Round(Double.Parse(txtMarginRight.Text), 2)
            Dim marginParagraphValue As Integer
            Try
                marginParagraphValue = Integer.Parse(txtMarginParagraph.Text)
            Catch ex As Exception
                marginParagraphValue = Settings.Instance.AParagraphMargin
            End Try

            Settings.Instance.APageTop = marginTopValue
            Settings.Instance.APageBottom = marginBottomValue
            Settings.Instance.APageLeft = marginLeftValue
            Settings.Instance.APageRight = marginRightValue
            Settings.Instance.AParagraphMargin = marginParagraphValue
            Settings.Instance.AFontFamily = faceText
            Settings.Instance.AFontSize = CInt(sizeText)
            Settings.Instance.AAskBeforeExit = cbAskBeforeExit.Checked
            Settings.Instance.AShowPanel = cbShowPanel.Checked
            Settings.Instance.ANewPostAddressForm = chkPostAddrForm2.Checked
            Settings.Instance.APrintSecretary = CheckBoxPrintSecretary.Checked

            Settings.Instance.AGroupAccountCategory = cbGroupAccountCategory.Checked
            Settings.Instance.AGroupAward = cbGroupAward.Checked
            Settings.Instance.AGroupCreditorCurClaim = cbGroupCreditorCurClaim.Checked
            Settings.Instance.ARegistryOff = cbRegistryOff.Checked
            Settings.Instance.AVAT = cbVAT.Checked
            Settings.Instance.AAdvGraphicView = rbtnAdvanced.Checked
            Settings.Instance.ASomeContactInPackage = rbPackage.Checked
            Settings.Instance.AOrderByDateAccountTrans = rbOrderByDate.Checked
            Settings.Instance.AOrderByAccountTrans = rbOrderByAccount.Checked
            Settings.Instance.AOrderByCategoryAccountTrans = rbOrderByCategory.Checked

            ' The chosen unit is read from the binding source's Current pair, not from the combo's
            ' text.
            Settings.Instance.AIsUnitThousand() = CType(binding1.Current, KeyValuePair(Of String, Boolean)).Value
            Settings.Instance.AIsUnitThousandPhysical() = CType(binding2.Current, KeyValuePair(Of String, Boolean)).Value
            Settings.Instance.AShowCreditorPercentsInBulletins = cbShowCreditorPercent.Checked

            Settings.Instance.TakeSoldPrice = cbTakeSoldPrice.Checked
            Settings.Instance.AIntegrationPEP = cbIntegrationPEP.Checked
            Settings.Instance.ASaveLog = cbSaveLog.Checked
            Settings.Instance.AGenerateDocsInHtml = cbGenerateDocsInHtml.Checked
            If rbManager.Checked Then
                Settings.Instance.EnvelopeFrom = Settings.EnvelopeFromEnum.Manager
            ElseIf rbDeptor.Checked Then
                Settings.Instance.EnvelopeFrom = Settings.EnvelopeFromEnum.Deptor
            ElseIf rbManagerDeptor.Checked Then
                Settings.Instance.EnvelopeFrom = Settings.EnvelopeFromEnum.ManagerDeptor
            ElseIf rbDeptorManager.Checked Then
                Settings.Instance.EnvelopeFrom = Settings.EnvelopeFromEnum.DeptorManager
            ElseIf rbManagerDeptor2.Checked Then
                Settings.Instance.EnvelopeFrom = Settings.EnvelopeFromEnum.ManagerDeptor2
            ElseIf rbManagerSRO.Checked Then
                Settings.Instance.EnvelopeFrom = Settings.EnvelopeFromEnum.ManagerSRO
            Else
                Settings.Instance.EnvelopeFrom = Settings.EnvelopeFromEnum.ManagerDeptor2Short
            End If

            Settings.Instance.AdvancedQueue1 = cbAdvancedQueue1.Checked
            Settings.Instance.AdvancedQueue2 = cbAdvancedQueue2.Checked
            Settings.Instance.AdvancedQueue3 = cbAdvancedQueue3.Checked
            Settings.Instance.AdvancedQueue4 = cbAdvancedQueue4.Checked
            Settings.Instance.AShowProcedureContinueHistory = cbShowProcedureContinueHistory.Checked

            Settings.Instance.AUseMorpher = cbUseMorpher.Checked

            Settings.Instance.AUseProxy = Not rbNoProxy.Checked
            ' The proxy details are written only when a proxy is used. Switching to no proxy keeps
            ' the stored server, port and login for later.
            If (Settings.Instance.AUseProxy) Then
                Settings.Instance.AProxyServer = tbProxyServer.Text.Trim
                ' The port was checked as an integer from 0 to 65535, so CInt receives a whole
                ' number.
                Settings.Instance.AProxyPort = CInt(tbProxyPort.Text.Trim)
                Settings.Instance.AProxyLogin = tbProxyLogin.Text.Trim
                Settings.Instance.AProxyPassword = mtbProxyPassword.Text
            End If

            Settings.Instance.AUseIE = cbUseIE.Checked

            Settings.Instance.AOtherProgramPath = tbProgramPath.Text
            Settings.Instance.AUseOtherProgramForDoc = cbUseOtherProgram.Checked

            ' The statistic is sent only when the option changes from off to on. The stored value
            ' must therefore be read before it is overwritten on the next line.
            If (Not Settings.Instance.ATypicalManagerReportFormRD AndAlso cbTypicalFormRD.Checked) Then
                SendPaymentToStat(Interop.Datamart.DMStatisticSections.eDMHelpManagerReportInfo)
            End If
            Settings.Instance.ATypicalManagerReportFormRD = cbTypicalFormRD.Checked

            If (Not Settings.Instance.ATypicalManagerReportFormRI AndAlso cbTypicalFormRI.Checked) Then
                SendPaymentToStat(Interop.Datamart.DMStatisticSections.eDMHelpManagerReportRIInfo)
            End If
            Settings.Instance.ATypicalManagerReportFormRI = cbTypicalFormRI.Checked

            If (Not Settings.Instance.AConsiderTransferAccountTransactionsInTotalSum AndAlso
                cbConsiderTransferAccountTransactionInTotalSum.Checked) Then
                SendPaymentToStat(Interop.Datamart.DMStatisticSections.eDMCashFlowOperations)
            End If
            Settings.Instance.AConsiderTransferAccountTransactionsInTotalSum = cbConsiderTransferAccountTransactionInTotalSum.Checked

            ' Every value is assigned to Settings.Instance before a single Save call writes them
            ' all.
            Settings.Instance.Save()

        Finally
            Cursor = Cursors.Default
        End Try
        ' Reached only if nothing above threw. Setting DialogResult closes a dialog shown with
        ' ShowDialog and reports OK to the caller.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub


    Private Sub SendPaymentToStat(ByVal section As Interop.Datamart.DMStatisticSections)
        ' The base controller singleton is cast to MainMenuController to send the statistic for
        ' the given section.
        CType(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(section)
    End Sub


#End Region

End Class
End Namespace
