' Code-behind for the manager edit dialog: it copies the form's fields, images and credentials
' into the single manager row, then persists the row, the matching contact and the header logo.
' OnSaveClick does the persisting; the logo, photo, scale and address handlers only change form
' state (LogoPath, HasPhoto, the picture boxes and ManagerData) that OnSaveClick later reads.
' LogoPath is set by the file dialog's FileOk event and cleared by reset or by a failed preview
' load, and UpdateLogoPreview must be rerun after each such change so the scale combo's enabled
' state matches. LoadSroList fills the SRO combo from a remote list and widens its drop-down to
' fit.
Imports System.ComponentModel
Imports System.Drawing.Imaging
Imports System.IO
Imports log4net
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Model.Base
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.WebForms
Imports GALRIRIX.GARTARO.Reports
Imports GALRIRIX.PrintEnvelopeAPI

Namespace CreditorClaims
	Partial Public Class ManagerEditForm
		Inherits Form

		Private Sub OnSaveClick(sender As Object, e As EventArgs) Handles btnOk.Click
			' When HasLowAccessLevel returns False nothing is written; setting DialogResult to
			' None keeps the dialog open instead of letting the OK button close it.
			If Not HasLowAccessLevel() Then
				Alert.ShowAccessDenyMessage()
				DialogResult = DialogResult.None
				Return
			End If

			Cursor = Cursors.WaitCursor
			Try

				LicenseService.SetEfirNumber(tbFirstName.Text, tbLastName.Text, tbMiddleName.Text, tbManagerEfirRegNum.Text)

				Dim manager As ManagerDS.ManagerRow = ManagerData.Manager(0)

				' Index 0 stores True and index 1 stores False; any other index leaves the
				' existing sex value untouched. ShowDefaultPhoto uses the same index 0 for its
				' male placeholder.
				If cmbManagerGender.SelectedIndex = 0 Then DBCommon.SetDbValue(manager, "sex", "True", DBCommon.DBTypeEnum.Boolean)
				If cmbManagerGender.SelectedIndex = 1 Then DBCommon.SetDbValue(manager, "sex", "False", DBCommon.DBTypeEnum.Boolean)

				DBCommon.SetDbValue(manager, "lastname", tbLastName.Text, DBCommon.DBTypeEnum.String)
				DBCommon.SetDbValue(manager, "firstname", tbFirstName.Text, DBCommon.DBTypeEnum.String)
				DBCommon.SetDbValue(manager, "middlename", tbMiddleName.Text, DBCommon.DBTypeEnum.String)
				DBCommon.SetDbValue(manager, "phone", tbPhone.Text, DBCommon.DBTypeEnum.String)
				DBCommon.SetDbValue(manager, "celphone", tbCell.Text, DBCommon.DBTypeEnum.String)
				DBCommon.SetDbValue(manager, "fax", tbFax.Text, DBCommon.DBTypeEnum.String)
				DBCommon.SetDbValue(manager, "email", tbEmail.Text, DBCommon.DBTypeEnum.String)
				DBCommon.SetDbValue(manager, "memberof", tbMemberOf.Text, DBCommon.DBTypeEnum.String)

				DBCommon.SetDbValue(manager, "sro_inn", tbSROInn.Text, DBCommon.DBTypeEnum.String)
				DBCommon.SetDbValue(manager, "sro_ogrn", tbSROOgrn.Text, DBCommon.DBTypeEnum.String)
				DBCommon.SetDbValue(manager, "member_no", tbMemberNo.Text, DBCommon.DBTypeEnum.String)
				DBCommon.SetDbValue(manager, "shortsro", tbShortSRO.Text, DBCommon.DBTypeEnum.String)


				DBCommon.SetDbValue(manager, "a_region", tbLegalRegion.Text, DBCommon.DBTypeEnum.String)
				DBCommon.SetDbValue(manager, "a_index", tbLegalIndex.Text, DBCommon.DBTypeEnum.String)
				DBCommon.SetDbValue(manager, "a_city", tbLegalCity.Text, DBCommon.DBTypeEnum.String)
				DBCommon.SetDbValue(manager, "a_address", tbLegalAddress.Text, DBCommon.DBTypeEnum.String)

				DBCommon.SetDbValue(manager, "passport_series", tbPassportSeries.Text, DBCommon.DBTypeEnum.String)
				DBCommon.SetDbValue(manager, "passport_number", tbPassportNumber.Text, DBCommon.DBTypeEnum.String)
				DBCommon.SetDbValue(manager, "passport_given", tbPassportGiven.Text, DBCommon.DBTypeEnum.String)
				DBCommon.SetDbValue(manager, "h_region", tbHomeRegion.Text, DBCommon.DBTypeEnum.String)
				DBCommon.SetDbValue(manager, "h_index", tbHomeIndex.Text, DBCommon.DBTypeEnum.String)
				DBCommon.SetDbValue(manager, "h_city", tbHomeCity.Text, DBCommon.DBTypeEnum.String)
				DBCommon.SetDbValue(manager, "h_address", tbHomeAddress.Text, DBCommon.DBTypeEnum.String)
				DBCommon.SetDbValue(manager, "diploma_number", tbDiplomaNumber.Text, DBCommon.DBTypeEnum.String)

				' The selected index itself is stored as an integer, so no selection writes -1.
				DBCommon.SetDbValue(manager, "default_post_address", CStr(cmbDefaultAddress.SelectedIndex), DBCommon.DBTypeEnum.Integer)

				DBCommon.SetDbValue(manager, "inn", tbInn.Text, DBCommon.DBTypeEnum.String)

				Dim snils = tbSnils.Text
				Dim snilsTemp = ""
				' The raw text box value, not the snilsTemp output, is stored when validation
				' passes; invalid input clears the column instead of keeping an old value.
				If Validation.ValidationContext.ValidateSNILS(snils, snilsTemp) Then
					DBCommon.SetDbValue(manager, "snils", tbSnils.Text, DBCommon.DBTypeEnum.String)
				Else
					DBCommon.SetDbValue(manager, "snils", String.Empty, DBCommon.DBTypeEnum.String)
				End If

				DBCommon.SetDbValue(manager, "russian_post_login", tBoxRussianPostLogin.Text.Trim(), DBCommon.DBTypeEnum.String)
				' Password and token are encrypted only when non-empty after trimming, so a blank
				' field stores an empty string rather than an encrypted blank. The Efir,
				' analytics, arbiter and new-analytics passwords below are encrypted
				' unconditionally and untrimmed.
				DBCommon.SetDbValue(manager, "russian_post_password", If(tBoxRussianPostPass.Text.Trim <> String.Empty, Util.EncriptString(tBoxRussianPostPass.Text.Trim()), tBoxRussianPostPass.Text.Trim), DBCommon.DBTypeEnum.String)
				DBCommon.SetDbValue(manager, "russian_post_token", If(tBoxRussianPostToken.Text.Trim <> String.Empty, Util.EncriptString(tBoxRussianPostToken.Text.Trim()), tBoxRussianPostToken.Text.Trim), DBCommon.DBTypeEnum.String)

				DBCommon.SetDbValue(manager, "efir_login", tBoxEfirLogin.Text.Trim(), DBCommon.DBTypeEnum.String)
				Dim r = Util.EncriptString(tBoxEfirPass.Text)
				DBCommon.SetDbValue(manager, "efir_pswd", r, DBCommon.DBTypeEnum.String)
				' Computed after the name and other fields above are written, from the row as
				' filled in so far.
				DBCommon.SetDbValue(manager, "filestorage", FileStorageBO.GenerateManagerRootFolderName(manager, Nothing), DBCommon.DBTypeEnum.String)


				'Реквезиты старой аналитики
				DBCommon.SetDbValue(manager, "analitics_login", tBoxAnltkslogin.Text.Trim(), DBCommon.DBTypeEnum.String)
				Dim encryptedAnalyticsPassword = Util.EncriptString(tBoxAnltksPass.Text)
				DBCommon.SetDbValue(manager, "analitics_pswd", encryptedAnalyticsPassword, DBCommon.DBTypeEnum.String)

				'Реквезиты арбитра
				DBCommon.SetDbValue(manager, "arbitr_login", tBoxArbitrLogin.Text.Trim(), DBCommon.DBTypeEnum.String)
				Dim arbp = Util.EncriptString(tBoxArbitrPass.Text)
				DBCommon.SetDbValue(manager, "arbitr_pass", arbp, DBCommon.DBTypeEnum.String)

				'Реквезиты новой аналитики
				Dim rsitLogin = CStr(IIf(rbCustomer.Checked, rbCustomer.Tag, rbManager.Tag)) & tbDordadorLogin.Text.Trim()
				' The login is prefixed with the Tag of whichever radio button is checked,
				' rbCustomer or otherwise rbManager.
				DBCommon.SetDbValue(manager, "rsit_login", rsitLogin, DBCommon.DBTypeEnum.String)
				Dim encryptedDordadorPassword = Util.EncriptString(tbDordadorPassword.Text)
				DBCommon.SetDbValue(manager, "rsit_password", encryptedDordadorPassword, DBCommon.DBTypeEnum.String)

				DBCommon.SetDbValue(manager, "efir_regnum", tbManagerEfirRegNum.Text, DBCommon.DBTypeEnum.String)
				'--------даты
				manager.reception_time_begin = dtpReceptionTimeBegin.Value.ToShortTimeString
				manager.reception_time_end = dtpReceptionTimeEnd.Value.ToShortTimeString


				'---------фотография управляющего
				If HasPhoto Then
					' The photo is stored as JPEG bytes, while the signature below is stored as
					' PNG; without a photo or signature the column is set to NULL.
					Dim imgStream = New MemoryStream()
					pbManagerPhoto.Image.Save(imgStream, ImageFormat.Jpeg)
					manager.foto_image = imgStream.ToArray()
				Else
					manager.Setfoto_imageNull()
				End If

				'---------подпись управляющего
				If _hasSign And Not IsNothing(pbManagerSign.Image) Then
					Dim imgStream = New MemoryStream()
					pbManagerSign.Image.Save(imgStream, ImageFormat.Png)
					manager.sign_image = imgStream.ToArray()
				Else
					manager.Setsign_imageNull()
				End If

				' When IsModified is True a new manager is created and its returned id replaces
				' ManagerGuid; the header lookup below relies on that id, so this must run first.
				If IsModified Then
					ManagerGuid = ManagerBO.Create(ManagerData, LicenseService.License.license_id)
				Else
					ManagerBO.Update(ManagerData)
				End If


				'----- Connection to contact data table
				If IsCustomer OrElse IsModified Then
					' Single quotes in the INN are doubled so the value stays inside the filter
					' literal; a contact is created and the controller refreshed only when no
					' contact with this INN exists.
					Dim conts As ContactDS = BO.ContactBO.GetAll(String.Format("inn = '{0}'", tbInn.Text.Replace("'", "''")))
					If conts.Contact.Rows.Count = 0 Then
						ContactBO.CreateContactOnBasisManager(manager, Nothing)
						GARTAROBaseController.Instance.DoCommand("Refresh")
					End If
				End If

				' Without a logo these defaults reach the header unchanged: empty name, scale 100,
				' zero size and no image data.
				Dim HeaderName As String = String.Empty
				Dim Scale = 100L
				Dim HeaderWidth = 0L
				Dim HeaderHeight = 0L
				Dim LogoData As Byte() = Nothing

				If LogoPath <> String.Empty Then
					' The scale text is parsed by dropping its last character, the percent
					' sign, so "150%" gives 150. If parsing or loading fails, the error is
					' passed on to the outer handler and no header is written.
					Scale = Long.Parse(cmbScaleFactors.Text.Substring(0, cmbScaleFactors.Text.Length - 1))
					Using img = Image.FromFile(LogoPath)
						Dim imgStream = New MemoryStream()
						img.Save(imgStream, ImageFormat.Png)
						LogoData = imgStream.ToArray()
						HeaderName = DateTime.Now.Ticks & ".png"
						' Scaled size uses the parsed percent: a 400x120 logo at 150% gives
						' 600x180; the Double result is rounded into the Long, so 333 at 50%
						' (166.5) becomes 166.
						HeaderWidth = img.Width * Scale / 100
						HeaderHeight = img.Height * Scale / 100
					End Using
				End If


				' - Update Header (created when manager was created)
				Dim headers As HeaderDS = BO.HeaderBO.GetByID(ManagerGuid)
				' The header keyed by the manager id is updated if it exists, otherwise inserted;
				' the fourth argument is True when no logo file is selected.
				If (headers.Header.Count > 0) Then
					BO.HeaderBO.Update(ManagerGuid, cmbHeaders.SelectedValue, HeaderName, LogoPath = String.Empty, Scale, HeaderWidth, HeaderHeight, LogoData)
				Else
					'Create header for manager
					BO.HeaderBO.Insert(ManagerGuid, cmbHeaders.SelectedValue, HeaderName, LogoPath = String.Empty, Scale, HeaderWidth, HeaderHeight, LogoData)
				End If

				' Runs after the header row is written.
				GeneratorUtil.SaveLogoToDisk(ManagerGuid, "", True)

				Cursor = Cursors.Default
				DialogResult = DialogResult.OK
				IsProjectGroupLocked = True

				If TypeOf GARTAROBaseController.Instance Is AnalyticsController Then
					DirectCast(GARTAROBaseController.Instance, AnalyticsController).DoCommand("Refresh")
				End If

			Catch ex As Exception
				' Any failure restores the cursor, shows the error and keeps the dialog open;
				' values already copied into the manager row stay in memory.
				Cursor = Cursors.Default
				Alert.ShowErrorBox(ex)
				DialogResult = DialogResult.None
			End Try
		End Sub

		Private Sub OnBrowseLogoClick(sender As Object, e As EventArgs) Handles btnLogoSelect.Click
			Try
				OpenLogoDialog.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
				' LogoPath changes only through the FileOk handler, so a cancelled dialog keeps
				' the previous path; either way the scale resets to 100% and the preview is
				' redrawn.
				OpenLogoDialog.ShowDialog(Me)

				cmbScaleFactors.Text = "100%"
				UpdateLogoPreview()

				' ValidateInput is rerun because the logo choice can change whether OK is allowed.
				btnResetLogo.Enabled = LogoPath <> String.Empty

				btnOk.Enabled = ValidateInput()
			Catch ex As ArgumentException
				Alert.Warning(Me, LogoPath + vbCrLf + "Неправильное имя файла.")
			End Try
		End Sub

		Private Sub OnLogoDialogFileOk(sender As Object, e As CancelEventArgs) Handles OpenLogoDialog.FileOk
			' FileOk fires only when the user confirms a file, so this is the only place a chosen
			' path enters LogoPath.
			LogoPath = OpenLogoDialog.FileName
		End Sub

		Private Sub UpdateLogoPreview()
			Try
				pnlPreview.AutoScrollPosition = New Point(0, 0)
				' The percent sign is stripped and the number divided by 100, so "150%" gives 1.5;
				' text that is not a number throws and ends in the generic handler with the
				' preview cleared.
				Dim scaleFactor = CDbl(cmbScaleFactors.Text.Replace("%", "")) / 100

				' Scales outside 10%–500% return at once, leaving the current preview and the
				' combo's enabled state unchanged.
				If scaleFactor < 0.1 OrElse scaleFactor > 5 Then
					Return
				End If

				If Not String.IsNullOrEmpty(LogoPath) Then
					Using img = Bitmap.FromFile(LogoPath)
						' The image is redrawn onto a white 24-bit bitmap at the scaled size; a
						' 200x100 logo at 1.5 becomes 300x150.
						Dim outputImage = New Bitmap(CInt(img.Width * scaleFactor), CInt(img.Height * scaleFactor), PixelFormat.Format24bppRgb)
						outputImage.SetResolution(img.HorizontalResolution, img.VerticalResolution)
						Using g = Graphics.FromImage(outputImage)
							g.Clear(Color.White)
							g.ScaleTransform(scaleFactor, scaleFactor)
							g.DrawImage(img, 0, 0)
						End Using

						' A smaller preview is centred in the panel: a 150-pixel-high image in a
						' 200-pixel panel gets Top = 25; a larger one is pinned to 0 so the panel
						' scrolls.
						If outputImage.Height < pnlPreview.Height Then
							pbLogoPreview.Top = (pnlPreview.Height - outputImage.Height) / 2
						Else
							pbLogoPreview.Top = 0
						End If

						If outputImage.Width < pnlPreview.Width Then
							pbLogoPreview.Left = (pnlPreview.Width - outputImage.Width) / 2
						Else
							pbLogoPreview.Left = 0
						End If

						' The old preview bitmap is disposed only after the picture box holds the
						' new one, so the box never shows a disposed image.
						Dim previousPreview = pbLogoPreview.Image
						pbLogoPreview.Image = outputImage
						If previousPreview IsNot Nothing Then previousPreview.Dispose()

						lblInitSize.Text = img.Width & "x" & img.Height & " пикс."
						lblNewSize.Text = Math.Round(img.Width * scaleFactor) & "x" & Math.Round(img.Height * scaleFactor) & " пикс."
					End Using
				End If
			Catch ex2 As OutOfMemoryException
				Alert.Warning(Me, "Не удалось загрузить изображение логотипа из файла " & LogoPath & vbCrLf & "(вожможно изображение имеет неверный формат).")
				LogoPath = ""
				pnlPreview.AutoScrollPosition = New Point(0, 0)
				pbLogoPreview.Image = Nothing
			Catch ex As Exception
				pbLogoPreview.Image = Nothing
			End Try

			' The scale combo is usable only while a preview image exists.
			If pbLogoPreview.Image Is Nothing Then
				cmbScaleFactors.Enabled = False
			Else
				cmbScaleFactors.Enabled = True
			End If
		End Sub

		Private Sub OnUpdateLogoPreview(sender As Object, e As EventArgs) Handles cmbScaleFactors.SelectedIndexChanged
			UpdateLogoPreview()
		End Sub

		Private Sub OnScaleTextValidated(sender As Object, e As EventArgs)
			Try
				' Accepts the same 10–500 range that UpdateLogoPreview enforces; unparsable or
				' out-of-range text is ignored without redrawing.
				Dim newScale As Long = Long.Parse(cmbScaleFactors.Text.Replace("%", ""))
				If newScale > 500 OrElse newScale < 10 Then
					Return
				End If
			Catch
				Return
			End Try
			UpdateLogoPreview()
		End Sub

		Private Sub OnScaleTextLeave(sender As Object, e As EventArgs) Handles cmbScaleFactors.Leave
			Try
				' On leaving the combo, a valid number is normalised back to "N%" (for example
				' "150" becomes "150%"); anything else resets to 100% and redraws.
				Dim newScale As Long = Long.Parse(cmbScaleFactors.Text.Replace("%", ""))
				If newScale < 10 OrElse newScale > 500 Then
					cmbScaleFactors.Text = "100%"
					UpdateLogoPreview()
				Else
					cmbScaleFactors.Text = CStr(newScale)
					cmbScaleFactors.Text = cmbScaleFactors.Text & "%"
				End If
			Catch
				cmbScaleFactors.Text = "100%"
				UpdateLogoPreview()
			End Try
		End Sub

		Private Sub OnResetLogoClick(sender As Object, e As EventArgs) Handles btnResetLogo.Click
			btnResetLogo.Enabled = False
			pbLogoPreview.Enabled = False
			cmbScaleFactors.Enabled = False
			LogoPath = String.Empty
			' With LogoPath and the scale text both empty, UpdateLogoPreview fails to parse the
			' scale, clears the preview in its generic handler and disables the combo; a later
			' save then stores the header without a logo.
			cmbScaleFactors.Text = String.Empty
			UpdateLogoPreview()
			btnOk.Enabled = ValidateInput()

		End Sub
		Private Sub OnPrintEnvelopeClick(sender As Object, e As EventArgs) Handles btnPrintEnvelope.Click
			Dim envArray(0) As GALRIRIX.PrintEnvelope.Data
			envArray(0) = New GALRIRIX.PrintEnvelope.Data
			' Builds a one-envelope batch: the sender side is filled from the current manager's
			' default address, and the recipient name is the short SRO name, falling back to the
			' member-of text when that is empty.
			EnvelopeBuilder.FillEnvelopeAddress(envArray(0), GartaroState.Manager_ID, Guid.Empty, AddressKind.DefaultAddress, "", False)
			envArray(0).ToName = IIf(tbShortSRO.Text.Equals(String.Empty), tbMemberOf.Text, tbShortSRO.Text)
			' The recipient index and address are set only when the SRO address JSON is present;
			' otherwise they keep whatever FillEnvelopeAddress put there.
			If Not ManagerData.Manager(0).Issro_address_jsonNull() Then
				Dim gartaro = New AddressModel(ManagerData.Manager(0).sro_address_json)
				envArray(0).ToIndex = gartaro.индекс
				envArray(0).ToAddr = StringUtils.GetFullSROAddressForEnvelope("", gartaro.субъект.text, gartaro.район.text, gartaro.город.text, gartaro.улица.text, gartaro.дом, gartaro.корпус, gartaro.квартира)
			End If
			GALRIRIX.PrintEnvelopeAPI.PrintEnvelope.ShowPrintPreview(Me, envArray)
		End Sub

		Private Sub OnPhotoPictureClick(sender As System.Object, e As System.EventArgs) Handles pbManagerPhoto.Click
			' The photo picture and its link toggle: with a photo they reset to the placeholder,
			' without one they open the file picker and switch the labels only if a file was
			' loaded.
			If HasPhoto Then
				ShowDefaultPhoto()
				ShowUploadPhotoLabels()
			Else
				If SelectPhotoFile() Then
					ShowResetPhotoLabels()
				End If
			End If
		End Sub

		Private Sub OnPhotoDisplayChanged(sender As System.Object, e As System.EventArgs)
			' Re-picks the placeholder only when no real photo is loaded, so it follows the
			' current gender selection.
			If Not HasPhoto Then
				ShowDefaultPhoto()
			End If
		End Sub

		Private Sub OnPhotoLinkClicked(sender As System.Object, e As LinkLabelLinkClickedEventArgs) Handles linkManagerPhoto.LinkClicked
			If HasPhoto Then
				ShowDefaultPhoto()
				ShowUploadPhotoLabels()
			Else
				If SelectPhotoFile() Then
					ShowResetPhotoLabels()
				End If
			End If
		End Sub

		Private Sub ShowDefaultPhoto()
			' Index 0 selects the male placeholder, any other index the female one; HasPhoto is
			' cleared so the next save writes NULL for the photo.
			If cmbManagerGender.SelectedIndex = 0 Then
				pbManagerPhoto.Image = IconList.GetImage("user_man.png")
			Else
				pbManagerPhoto.Image = IconList.GetImage("user_woman.png")
			End If
			HasPhoto = False
		End Sub

		Private Function SelectPhotoFile() As Boolean
			Dim result As Boolean

			Try
				OpenFotoDialog.InitialDirectory = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Desktop)
				' Returns True only when a file was chosen and loaded; a cancelled dialog, a bad
				' name or an unreadable image return False after any warning.
				Dim res = OpenFotoDialog.ShowDialog(Me)
				If (res = DialogResult.OK) Then
					Dim imageDimensions As Image = Image.FromFile(OpenFotoDialog.FileName)
					Dim imageResizer As ImageResizer = New ImageResizer(33, 33)
					Me.pbManagerPhoto.Image = imageResizer.Resize(imageDimensions)
					' The source image is disposed only when Resize returned a different instance;
					' disposing the one now shown in the picture box would break it.
					If Me.pbManagerPhoto.Image IsNot imageDimensions Then imageDimensions.Dispose()
					Me.HasPhoto = True
					result = True
				Else
					result = False
				End If

			Catch ex2 As ArgumentException
				Alert.Warning(Me, "Неправильное имя файла.")
				result = False

			Catch ex As Exception
				Alert.Warning(Me, "Неправильный формат файла.")
				result = False
			End Try

			Return result
		End Function

		Private Sub ShowUploadPhotoLabels()
			Me.linkManagerPhoto.Text = "Загрузить"
			Me.ttPopupHelp.SetToolTip(Me.linkManagerPhoto, "Выбрать фотографию из файла...")
			Me.ttPopupHelp.SetToolTip(Me.pbManagerPhoto, "Выбрать фотографию из файла...")
		End Sub

		Private Sub ShowResetPhotoLabels()
			Me.linkManagerPhoto.Text = "Сбросить"
			Me.ttPopupHelp.SetToolTip(Me.linkManagerPhoto, "Сбросить фотографию в настройки по умолчанию...")
			Me.ttPopupHelp.SetToolTip(Me.pbManagerPhoto, "Сбросить фотографию в настройки по умолчанию...")
		End Sub

		Private Sub OnEditCorrespondenceAddress(sender As System.Object, e As System.EventArgs) Handles linkCorAddress.Click
			Dim defaultAddress As String = String.Empty
			' The address form opens with the stored correspondence JSON, or an empty string when
			' the column is NULL.
			If Not ManagerData.Manager.Item(0).Iscorresp_address_jsonNull() Then
				defaultAddress = ManagerData.Manager.Item(0).corresp_address_json
			End If

			Dim sroAddressFrom As New ManagerAddressForm(defaultAddress, LicenseService.License.license_id)
			sroAddressFrom.Text = "Адрес для направления корреспонденции"
			If DialogResult.OK = sroAddressFrom.ShowDialog Then
				Try
					Dim oSerializer As New Web.Script.Serialization.JavaScriptSerializer()

					Dim gartaro = sroAddressFrom.AddressModel
					Dim addressText = gartaro.полныйАдрес

					' The link shows the full address up to 65 characters; an 80-character address
					' shows its first 65 plus "...", and an empty one shows a prompt instead.
					If addressText.Length = 0 Then
						addressText = "Введите адрес для направления корреспонденции"
					ElseIf addressText.Length > 65 Then
						addressText = gartaro.полныйАдрес.Substring(0, 65)
						addressText += "..."
					End If

					' Both the address JSON and its full text are written to the row; they are
					' persisted only when the form is saved.
					DBCommon.SetDbValue(ManagerData.Manager.Item(0), "corresp_address_json", sroAddressFrom.AddressModelString, DBCommon.DBTypeEnum.String)
					DBCommon.SetDbValue(Me.ManagerData.Manager(0), "c_address", gartaro.полныйАдрес, DBCommon.DBTypeEnum.String)
					linkCorAddress.Text = addressText
				Catch ex As Exception
					' Any failure here is replaced by a new exception carrying only a fixed
					' message; the original exception is not attached.
					Throw New Exception("Ошибка при сохранении адреса для направлении корреспонденции")
				End Try
			End If
		End Sub

		Private Sub LoadSroList()
			' The base URL is set on the client type before the instance is created.
			Interop.Probili.efrsb.Client.base_url = Settings.Instance.BaseEfrsbUrl
			Dim efrsb = New Interop.Probili.efrsb.Client() With {.license_token = LicenseService.License.license_id}

			Try
				' A failed request is only logged, so SroList keeps its previous value and the
				' combo is left unchanged when that is Nothing.
				SroList = efrsb.Список_СРО_АУ()
			Catch ex As Exception
				_logger.ErrorFormat("url - {0}/gartaro-api.php/sro?auth=(Токен). Произошла ошибка при получении списка СРО АУ - {1}", Interop.Probili.efrsb.Client.base_url, ex)
			End Try

			If SroList IsNot Nothing Then
				' The combo is cleared whenever a list exists, so an empty list leaves it with no
				' items.
				cmbSRO.Items.Clear()
				If SroList.Count <> 0 Then
					Dim g = cmbSRO.CreateGraphics()
					Dim itemFont = cmbSRO.Font
					Dim maxTextWidth As Int32 = cmbSRO.DropDownWidth
					Dim vertScrollBarWidth As Int32 = SystemInformation.VerticalScrollBarWidth
					Dim itemTextWidth As Int32

					' Two spellings of the long partnership form are shortened to "НП" before the
					' text is added and measured.
					For Each sro In SroList
						Dim itemText = sro.Наименование
						itemText = Replace(itemText, "Некоммерческое партнерство", "НП")
						itemText = Replace(itemText, "Некоммерческое Партнёрство", "НП")
						cmbSRO.Items.Add(itemText)
						itemTextWidth = g.MeasureString(itemText, itemFont).Width + vertScrollBarWidth
						If (maxTextWidth < itemTextWidth) Then
							maxTextWidth = itemTextWidth
						End If
					Next
					g.Dispose()
					' The width starts at the current drop-down width and grows to the widest item
					' plus the scroll-bar width, less 15: a 200-pixel drop-down with a widest item
					' of 300 and a 17-pixel scroll bar ends at 302.
					cmbSRO.DropDownWidth = maxTextWidth - 15
					cmbSRO.DropDownHeight = 150
				End If
			End If
		End Sub

	End Class

End Namespace
