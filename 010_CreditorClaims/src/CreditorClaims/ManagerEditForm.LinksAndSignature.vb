' Handles events from the manager edit form's SRO, insurance, reception-time, signature and
' external-link controls. The SRO and insurance handlers write into the first row of
' ManagerData.Manager through SetDbValue, and the insurance editor also saves ManagerData at once
' through BO.ManagerBO.Update. Signature state lives in _hasSign and in _insuranceTitle, which
' holds the chosen file path. SelectSignatureFile and ClearSignature set these together and then
' call UpdateSignatureView, so the link text and the "not loaded" label stay in step. Most
' external links are opened with WinAPIWrapper.ShellExecute; if that throws, the error is logged
' and iexplore.exe is started with the same address.
Imports System.Text.RegularExpressions
Imports GARTARO.Data.CS
Imports GARTARO.Data.CS.Managers.Insurance.Forms
Imports GARTARO.Data.CS.Managers.Insurance.Models
Imports Interop.Datamart
Imports Interop.Instruction
Imports GALRIRIX.GARTARO.Analytics
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.DBCommon
Imports GALRIRIX.GARTARO.Model.Base
Imports GALRIRIX.GARTARO.Reports
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.WebForms

Namespace CreditorClaims
    Partial Public Class ManagerEditForm
        Inherits Form

        Private WithEvents ttPopupHelp As System.Windows.Forms.ToolTip
        Private WithEvents cmbSRO As System.Windows.Forms.ComboBox
        ''' <summary>
        ''' Each reception time has a text box and a date-time picker. The ReceptionTime handlers
        ''' flip their Visible flags in opposite directions, so one of the pair replaces the other.
        ''' </summary>
        Private WithEvents tbReceptionTimeBegin As System.Windows.Forms.TextBox
        Private WithEvents dtpReceptionTimeBegin As System.Windows.Forms.DateTimePicker
        Private WithEvents tbReceptionTimeEnd As System.Windows.Forms.TextBox
        Private WithEvents dtpReceptionTimeEnd As System.Windows.Forms.DateTimePicker
        Private WithEvents rbCustomer As Windows.Forms.RadioButton
        Private WithEvents rbManager As Windows.Forms.RadioButton
        Private WithEvents lblDordadorLogin As Label
        Friend WithEvents linkDordadorRu As System.Windows.Forms.LinkLabel

#Region "Handles"

        Private Sub OnSroChanged(sender As Object, e As EventArgs) _
            Handles cmbSRO.SelectionChangeCommitted
            ' SelectionChangeCommitted fires only on a user choice. Index -1 means nothing is
            ' selected, and it is also the value set below when the user declines the replacement.
            If cmbSRO.SelectedIndex = -1 Then Exit Sub

            ' The question is asked only when the name, short-name or registration field already
            ' has text. Declining clears the selection, so the combo box does not show an SRO
            ' whose data was not applied.
            If (Not String.IsNullOrEmpty(tbMemberOf.Text) Or _
               Not String.IsNullOrEmpty(tbShortSRO.Text) Or _
               Not String.IsNullOrEmpty(tbMemberNo.Text)) AndAlso _
                Not Alert.YesNo(Me, "Заменить информацию о СРО?") Then

                cmbSRO.SelectedIndex = -1

                Exit Sub
            End If

            ' The combo index is used directly as an index into SroList, so the two must list SROs
            ' in the same order.
            Dim sro = SroList(cmbSRO.SelectedIndex)

            tbMemberOf.Text = sro.Наименование
            tbShortSRO.Text = sro.Сокращённое_наименование
            tbMemberNo.Text = sro.Регистрационный_номер & " от " & sro.Дата_регистрации
            tbSROInn.Text = sro.ИНН
            tbSROOgrn.Text = sro.ОГРН

            Dim sroAddress = New AddressModel

            ' The postal code is the first run of six digits; Regex.Match returns an empty Value
            ' when there is none.
            Dim pattern As String = "\d{6}" ' индекс
            sroAddress.индекс = Regex.Match(sro.Адрес, pattern).Value
            ' The street is the address without the code and its following comma, then trimmed.
            ' For example, "123456, ул. Примерная, 1" gives street "ул. Примерная, 1". Without a
            ' code the whole address is used, and a code with no comma after it stays in the
            ' street text.
            sroAddress.улица.text = If(sroAddress.индекс.Length = 0, sro.Адрес, sro.Адрес.Replace(sroAddress.индекс & ",", String.Empty)).Trim
            sroAddress.полныйАдрес = sro.Адрес

            ' Both the JSON of the address model and its plain full text are stored.
            ' OnSroAddressEdit later reads this JSON back to prefill the address editor.
            SetDbValue(ManagerData.Manager(0), "sro_address_json", (New Web.Script.Serialization.JavaScriptSerializer).Serialize(sroAddress))
            SetDbValue(ManagerData.Manager(0), "sro_address", sroAddress.полныйАдрес)

            ' The prompt text is kept for an empty address so the link never shows empty text; the
            ' tooltip below still gets the empty address.
            Dim modelLinkText As String = "Введите адрес СРО"
            If (sroAddress.полныйАдрес.Length > 0) Then
                modelLinkText = sroAddress.полныйАдрес
            End If

            ttPopupHelp.SetToolTip(linkSROAddress, sroAddress.полныйАдрес)

            linkSROAddress.Text = modelLinkText
        End Sub

        Private Sub RefreshInsuranceIfIdle(sender As Object, e As EventArgs) _
          Handles cmbManagerGender.SelectionChangeCommitted
            If Not HasPhoto Then
                ShowDefaultPhoto()
            End If
        End Sub

        Private Sub OnSroAddressEdit(sender As Object, e As EventArgs) _
            Handles linkSROAddress.Click
            Dim addressModelString As String = String.Empty
            If Not ManagerData.Manager(0).Issro_address_jsonNull Then

                addressModelString = ManagerData.Manager(0).sro_address_json
            End If

            Dim frmAddress = New ManagerAddressForm(addressModelString, LicenseService.License.license_id)

            frmAddress.Text = "Адрес СРО"

            ' Nothing is written when the dialog is cancelled. On OK, the returned JSON is parsed
            ' for the full address, and both values go into the manager row.
            If (DialogResult.OK = frmAddress.ShowDialog) Then
                Try
                    Dim addresModel = Newtonsoft.Json.JsonConvert.DeserializeObject(Of AddressModel)(frmAddress.AddressModelString)

                    Dim fullAddress As String = addresModel.полныйАдрес

                    If (fullAddress.Length = 0) Then
                        fullAddress = "Введите адрес СРО"
                    End If

                    SetDbValue(ManagerData.Manager(0), "sro_address_json", frmAddress.AddressModelString)
                    SetDbValue(ManagerData.Manager(0), "sro_address", addresModel.полныйАдрес)

                    linkSROAddress.Text = fullAddress

                Catch ex As Exception
                    ' Any failure in parsing or storing is rethrown as a general SRO address
                    ' conversion error.
                    Throw New Exception("Ошибка при ковертации адреса СРО")
                End Try

            End If
        End Sub

        Private Sub ApplyGenderFromMiddleName() Handles pbManagerPhoto.Click
            Dim isMale As Boolean, isFemale As Boolean
            ' CheckGenderByMiddleName fills isMale and isFemale; when it returns False, the gender
            ' and photo are left untouched. Index 0 is male and 1 is female; if both flags are
            ' set, female wins because it is assigned last.
            If StringUtils.CheckGenderByMiddleName(tbMiddleName.Text, isMale, isFemale) Then
                If isMale Then
                    cmbManagerGender.SelectedIndex = 0
                End If
                If isFemale Then
                    cmbManagerGender.SelectedIndex = 1
                End If
                If Not HasPhoto Then
                    ShowDefaultPhoto()
                End If
            End If
        End Sub

        Private Sub OnMiddleNameChanged(sender As Object, e As EventArgs) _
            Handles tbMiddleName.Leave

            If Not String.IsNullOrEmpty(tbMiddleName.Text) Then

                ApplyGenderFromMiddleName()
            End If
        End Sub

        Private Sub OpenArbitrManagersList(sender As Object, e As LinkLabelLinkClickedEventArgs) _
            Handles linkOpenEfir.LinkClicked
            Process.Start("http://old.bankrot.fedresurs.ru/ArbitrManagersList.aspx")
        End Sub

#Region "ReceptionTime"

        Private Sub ShowReceptionTimeBeginPicker(sender As Object, e As EventArgs) _
            Handles _
            tbReceptionTimeBegin.MouseHover,
            tbReceptionTimeBegin.GotFocus
            tbReceptionTimeBegin.Visible = False
            dtpReceptionTimeBegin.Visible = True
        End Sub

        Private Sub OnReceptionBeginPickerChanged(sender As Object, e As EventArgs) _
            Handles dtpReceptionTimeBegin.ValueChanged
            ' The picker's formatted text is copied back to the text box. The OK button is enabled
            ' only while ValidateInput accepts the form with the new time.
            tbReceptionTimeBegin.Text = dtpReceptionTimeBegin.Text
            btnOk.Enabled = ValidateInput()
        End Sub

        Private Sub ShowReceptionTimeBeginLabel(sender As Object, e As EventArgs) _
            Handles dtpReceptionTimeBegin.MouseLeave
            dtpReceptionTimeBegin.Visible = False
            tbReceptionTimeBegin.Visible = True
        End Sub

        Private Sub ShowReceptionTimeEndPicker(sender As Object, e As EventArgs) _
            Handles tbReceptionTimeEnd.MouseHover, tbReceptionTimeEnd.GotFocus
            tbReceptionTimeEnd.Visible = False
            dtpReceptionTimeEnd.Visible = True
        End Sub

        Private Sub OnReceptionEndPickerChanged(sender As Object, e As EventArgs) _
            Handles dtpReceptionTimeEnd.ValueChanged
            tbReceptionTimeEnd.Text = dtpReceptionTimeEnd.Text
            btnOk.Enabled = ValidateInput()
        End Sub

        Private Sub ShowReceptionTimeEndLabel(sender As Object, e As EventArgs) _
            Handles dtpReceptionTimeEnd.MouseLeave
            dtpReceptionTimeEnd.Visible = False
            tbReceptionTimeEnd.Visible = True
        End Sub

#End Region

#Region "Dordador system"

        Private Sub UpdateLoginLabel()
            ' The customer role asks for a login; any other state, including the manager role,
            ' asks for an email.
            If (rbCustomer.Checked) Then
                lblDordadorLogin.Text = "Логин:"
            Else
                lblDordadorLogin.Text = "Email:"
            End If
        End Sub

        Private Sub OnCustomerRoleChanged(sender As Object, e As EventArgs) _
            Handles rbCustomer.CheckedChanged
            UpdateLoginLabel()
        End Sub

        Private Sub OnArbitrRoleChanged(sender As Object, e As EventArgs) _
            Handles rbManager.CheckedChanged
            UpdateLoginLabel()
        End Sub

        ''' <summary>
        ''' WinAPIWrapper.ShellExecute is tried first; if it throws, the error is logged and the
        ''' same address is opened in iexplore.exe.
        ''' </summary>
        Private Sub OpenDordadorAuth(sender As Object, e As LinkLabelLinkClickedEventArgs) _
            Handles linkDordadorRu.LinkClicked
            Try
                WinAPIWrapper.ShellExecute("https://portal.example/auth/")
            Catch ex As Exception
                _logger.Error(Convert.ToString("Error 2 goto url from LetterEdit for url https://portal.example/auth/"), ex)
                Process.Start("iexplore.exe", "https://portal.example/auth/")
            End Try
        End Sub

        Private Sub OpenDatamart(sender As Object, e As LinkLabelLinkClickedEventArgs) _
            Handles linkDatamart.LinkClicked
            Try
                WinAPIWrapper.ShellExecute("https://portal.example/datamart/ui.php")
            Catch ex As Exception
                _logger.Error(Convert.ToString("Error 2 goto url from LetterEdit for url https://portal.example/datamart/ui.php"), ex)
                Process.Start("iexplore.exe", "https://portal.example/datamart/ui.php")
            End Try
        End Sub

#End Region

        Private Sub OpenRussianPostSettings(sender As Object, e As LinkLabelLinkClickedEventArgs) _
            Handles linkPostSetting.LinkClicked
            Try
                ' The API address is the configured base link plus a fixed fragment. The fallback
                ' opens the settings fragment instead of the specification one, and the log
                ' message names that fallback address.
                Dim linkApi = String.Format("{0}{1}", Settings.Instance.RussianPostSendingLink, "specification#/authorization-token")
                WinAPIWrapper.ShellExecute(linkApi)
            Catch ex As Exception
                _logger.Error(Convert.ToString("Error 2 goto url from LetterEdit for url " & Settings.Instance.RussianPostSendingLink & "settings#/api-settings"), ex)

                Dim linkApi = String.Format(
                "{0}{1}",
                Settings.Instance.RussianPostSendingLink,
                "settings#/api-settings"
                )

                Process.Start("iexplore.exe", linkApi)
            End Try
        End Sub

        Private Sub EditInsurance(sender As Object, e As LinkLabelLinkClickedEventArgs) _
            Handles linkOpenInsurance.LinkClicked
            Dim manager = ManagerData.Manager(0)
            ' StringDBValue reads the insurance JSON from the manager row; it goes to
            ' FormInsuranceMain together with the separate name and number fields.
            Dim insuranceJson = StringDBValue(manager, "insurance_json")

            ' Whether any insurance exists is judged from the link text: the placeholder prompt
            ' sets CommonInsurance.IsNullOrEmptyInsurance to True and any other text sets it to
            ' False. The link text must therefore stay in step with the stored data.
            If (linkOpenInsurance.Text = "Кликните, чтобы указать данные договора страхования ответственности") Then
                CommonInsurance.IsNullOrEmptyInsurance = True
            Else
                CommonInsurance.IsNullOrEmptyInsurance = False
            End If

            Dim formIns = New FormInsuranceMain(insuranceJson, StringDBValue(manager, "ensurence_name"), StringDBValue(manager, "ensurence_number"))
            If formIns.ShowDialog = DialogResult.OK Then
                ' After OK, the link gets one of three texts: the prompt when the JSON is the
                ' empty array "[]", an expiry notice when GetFreshInsurance returns Nothing, or
                ' else the returned contract's name and number.
                SetDbValue(manager, "insurance_json", CommonInsurance.GetJson)
                If (CommonInsurance.GetJson = String.Format("[]")) Then
                    linkOpenInsurance.Text = "Кликните, чтобы указать данные договора страхования ответственности"
                Else
                    Dim insurance = CommonInsurance.GetFreshInsurance
                    If insurance Is Nothing Then
                        linkOpenInsurance.Text = "Истек срок договора страхования ответственности"
                    Else
                        linkOpenInsurance.Text = String.Format("Договор страхования ответственности с {0} {1}", insurance.Name, insurance.Number)
                    End If
                End If
                ttPopupHelp.SetToolTip(linkOpenInsurance, linkOpenInsurance.Text)

                'чистка полей если они заполнены при записи в json
                If Not String.IsNullOrEmpty(StringDBValue(manager, "ensurence_name")) Or
                    Not String.IsNullOrEmpty(StringDBValue(manager, "ensurence_number")) Then

                    ' Once data is kept in the JSON, the separate name and number fields are
                    ' emptied, so the next opening passes them as empty strings.
                    SetDbValue(manager, "ensurence_name", String.Empty)
                    SetDbValue(manager, "ensurence_number", String.Empty)
                End If

                ' The whole ManagerData set is saved right after the insurance dialog, regardless
                ' of how the edit form itself is later closed.
                BO.ManagerBO.Update(ManagerData)
            End If
        End Sub

        Public Function ShowInsuranceTab() As System.Windows.Forms.DialogResult
            ' Tab index 5 is selected before the modal show, so this relies on the tab order of
            ' tcProps; the form opens on its sixth tab.
            tcProps.SelectedIndex = 5
            Return ShowDialog()
        End Function

        Private Sub PreviewHeader(sender As Object, e As LinkLabelLinkClickedEventArgs) _
            Handles linkShowHeaderPreview.LinkClicked
            ' Header numbers start at 1, so the first combo item gives 1; with nothing selected,
            ' the index -1 becomes 0.
            Dim headerIndex = cmbHeaders.SelectedIndex + 1
            Dim frmPreview = New DocumentHeaderPreview.FormHeaderPreview(ManagerPropsRow, headerIndex)
            frmPreview.ShowDialog()
        End Sub

        Private Sub OpenInstructions(sender As Object, e As LinkLabelLinkClickedEventArgs) _
            Handles linkSignAddHelp.LinkClicked

            Dim url = InstructionUrlHelper.GetUrl(InstructionUrlIds.PageProfileSign)
            OpenUrlInBrowser(url)

            ' GARTAROBaseController.Instance must be a MainMenuController, or the cast throws.
            DirectCast(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(DMStatisticSections.Sign)
        End Sub

        ''' <summary>
        ''' On failure, the address and the exception message are logged, then iexplore.exe is
        ''' started with the same address.
        ''' </summary>
        Private Sub OpenUrlInBrowser(url As String)
            Try
                WinAPIWrapper.ShellExecute(url)
            Catch ex As Exception
                _logger.ErrorFormat("Ошибка при открытии сайта URL: {0}, Сообщение об ошибке: {1}", url, ex.Message)
                Process.Start("iexplore.exe", url)
            End Try
        End Sub

        Private Sub OnSignatureLinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) _
            Handles linkSignFileAction.LinkClicked
            ' The same link both loads and removes the signature, depending on _hasSign. The
            ' statistics event is sent after SelectSignatureFile returns, even when the user
            ' cancelled the file dialog.
            If _hasSign Then
                ClearSignature()
            Else
                SelectSignatureFile()
                DirectCast(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(DMStatisticSections.SignAddImage)
            End If
        End Sub

        Private Sub SelectSignatureFile()
            Try
                Dim ofd = New OpenFileDialog()
                ofd.Filter = "Графические файлы (*.gif;*.jpg;*.png)|*.gif;*.jpg;*.png"
                ofd.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
                If ofd.ShowDialog(Me) <> DialogResult.OK Then
                    Return
                End If
                ' The flag and the file path are set and the view updated before loading, so a
                ' load failure can reset all three through ClearSignature.
                _hasSign = True
                _insuranceTitle = ofd.FileName
                UpdateSignatureView(_hasSign)
                LoadSignatureImage()
                GoogleAnalytics.Instance.SendAction(
                    "Подпись",
                    "Загрузить скан подписи",
                    "Загрузка скана подписи"
                    )
            Catch
                ' Exceptions from the dialog or the analytics call end here with a warning;
                ' LoadSignatureImage catches its own errors.
                Alert.Warning(Me, "Ошибка при выборе изображения с подписью")
            End Try
        End Sub

        Private Sub ClearSignature()
            _hasSign = False
            _insuranceTitle = String.Empty
            UpdateSignatureView(_hasSign)
            pbManagerSign.Image = Nothing
        End Sub

        Private Sub UpdateSignatureView(sign_file_loaded As Boolean)
            ' With a signature, the link offers removal and the "not loaded" label is hidden;
            ' without one, it offers loading and shows the label.
            If sign_file_loaded Then
                linkSignFileAction.Text = "Удалить"
                lblSignIsNotLoaded.Visible = False
            Else
                linkSignFileAction.Text = "Загрузить"
                lblSignIsNotLoaded.Visible = True
            End If
        End Sub

        Private Sub LoadSignatureImage()
            Dim scaleFactor As Double
            Try
                Dim img As Image
                ' MakeBackgroundTransparent turns white pixels transparent and replaces img with a
                ' new Bitmap through its ByRef parameter.
                Using original As Image = Image.FromFile(_insuranceTitle)
                    img = original
                    MakeBackgroundTransparent(img)
                End Using

                ' Images wider or taller than 630 pixels are drawn onto a new 32-bit ARGB bitmap
                ' sized by scaleFactor; a factor of 0.5 turns 1260×900 into 630×450. Smaller
                ' images are shown unchanged.
                If img.Width > 630 OrElse img.Height > 630 Then
                    GeneratorUtil.ProportionalScaleImage(img, 630, 630, scaleFactor)
                    Dim result As New Bitmap(CInt(img.Width * scaleFactor), CInt(img.Height * scaleFactor), Imaging.PixelFormat.Format32bppArgb)
                    result.SetResolution(img.HorizontalResolution, img.VerticalResolution)
                    Using g As Graphics = Graphics.FromImage(result)
                        g.Clear(Color.Transparent)
                        g.ScaleTransform(CSng(scaleFactor), CSng(scaleFactor))
                        g.DrawImage(img, 0, 0)
                        pbManagerSign.Image = result
                    End Using
                Else
                    pbManagerSign.Image = img
                End If

            Catch ex As Exception
                ' On any failure the error is logged, the user is warned and the signature is
                ' cleared, so the form does not keep a path to an image it could not show.
                _logger.ErrorFormat("Ошибка при попытке отобразить изображение с подписью: {0}", ex)
                Alert.Warning(Me, "Ошибка при попытке отобразить изображение с подписью")
                ClearSignature()
            End Try
        End Sub

        ''' <summary>
        ''' Works on a new Bitmap copy and hands it back through ImageToConvert. Each pixel is then
        ''' tested on its R, G and B channels only.
        ''' </summary>
        Private Sub ReplaceColor(ByRef ImageToConvert As Image, oldColor As Color, NewColor As Color, _
                                            Optional toBlack As Boolean = True)
            Dim bmp As New Bitmap(ImageToConvert)
            bmp.MakeTransparent()
            For i As Integer = 0 To bmp.Width - 1
                For j As Integer = 0 To bmp.Height - 1
                    Dim pixel As Color = bmp.GetPixel(i, j)
                    If pixel.IsEmpty OrElse pixel.Name = "0" Then
                        pixel = Color.Transparent
                    End If
                    If toBlack Then
                        ' With toBlack, a pixel is replaced only if every channel is at least the
                        ' threshold's. For white (255,255,255), only pure white changes, so
                        ' (254,255,255) stays. Without toBlack, only an exact R, G, B match is
                        ' replaced.
                        If pixel.R < oldColor.R OrElse pixel.G < oldColor.G OrElse pixel.B < oldColor.B Then Continue For
                    Else
                        If pixel.R <> oldColor.R OrElse pixel.G <> oldColor.G OrElse pixel.B <> oldColor.B Then Continue For
                    End If
                    bmp.SetPixel(i, j, NewColor)
                Next
            Next
            ImageToConvert = bmp
        End Sub

        ''' <summary>
        ''' Перевод изображения в прозрачно белое
        ''' </summary>
        ''' <param name="ImageToConvert"></param>
        Private Sub MakeBackgroundTransparent(ByRef ImageToConvert As Image)
            ReplaceColor(ImageToConvert, Color.White, Color.Transparent, True)
        End Sub

        Private Sub MakeForegroundTransparent(ByRef ImageToConvert As Image)
            ReplaceColor(ImageToConvert, Color.Transparent, Color.White, True)
        End Sub

        Private Sub ShowSroListWarning(sender As Object, e As EventArgs) _
            Handles cmbSRO.DropDown

            ' Opening the SRO list shows a notice when the list is Nothing or empty; the SRO
            ' fields can still be filled in by hand.
            If (SroList Is Nothing OrElse (Not SroList.Any)) Then
                Alert.Info(Me,
                           "Не удалось получить список СРО. Пожалуйста, проверьте подключение к интернету или заполните данные СРО самостоятельно."
                           )
            End If
        End Sub

        Private Sub OnNameTextChanged(sender As Object, e As EventArgs) _
            Handles tbMiddleName.TextChanged
            ' These three handlers pass the changed text box to OnTextBoxChanged. The cast holds
            ' because each handler is attached only to a TextBox.
            OnTextBoxChanged(DirectCast(sender, TextBox), e)
        End Sub

        Private Sub OnAddressTextChanged(sender As Object, e As EventArgs) _
            Handles tbFirstName.TextChanged
            OnTextBoxChanged(DirectCast(sender, TextBox), e)
        End Sub

        Private Sub OnCodeTextChanged(sender As Object, e As EventArgs) _
            Handles tbLastName.TextChanged
            OnTextBoxChanged(DirectCast(sender, TextBox), e)
        End Sub

#End Region

    End Class

End Namespace
