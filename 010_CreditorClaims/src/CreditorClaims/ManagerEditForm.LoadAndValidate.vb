' Loads a manager record into the edit form, fills its controls, and keeps the OK button tied to
' field validation. The constructors set the manager Guid and mode flags. On Load, OnFormLoad
' scales the tab headers for DPI, then either builds a fresh ManagerDS row when the Guid is empty
' or calls LoadManagerData, which reads the stored row into the controls and then calls
' LoadHeaders and SetReceptionTimes. ManagerData, HeaderData, DocumentData, LogoPath and HasPhoto
' are form state that later handlers read. ValidateInput builds a new ValidationContext on each
' call and is rerun from OnFormLoad and the text-change handlers, so btnOk follows the current
' entries.
Imports GALRIRIX.GARTARO

Namespace CreditorClaims
Partial Public Class ManagerEditForm
    Inherits Form

    ''' <summary>
    ''' Gives the first Manager row of ManagerData, so it is only usable once OnFormLoad has created
    ''' or loaded ManagerData, which always holds exactly one row for this form.
    ''' </summary>
    Public ReadOnly Property ManagerPropsRow As Data.ManagerDS.ManagerRow
        Get
            Return ManagerData.Manager(0)
        End Get
    End Property


    ''' <summary>
    ''' Initializes a new instance of the ManagerEditForm class.
    ''' </summary>
    ''' <param name="managerId">Идентификатор управляющего, если пустой Guid - 
    ''' то новый управляющий.</param>
    Public Sub New(managerId As Guid, Optional customerMode As Boolean = False)
        ' An empty Guid makes OnFormLoad treat the form as a new manager. In customer mode
        ' IsProjectGroupLocked becomes False, which is what lets OnFormClosing ask before the form
        ' closes.
        Me.New()
        ManagerGuid = managerId
        IsCustomer = customerMode
        IsProjectGroupLocked = Not customerMode
        HasPhoto = False
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the ManagerEditForm class.
    ''' </summary>
    ''' <param name="managerId">Идентификатор управляющего, если пустой Guid - 
    ''' то новый управляющий.</param>
    Public Sub New(managerId As Guid, tabName As String)
        ' Same setup as the customer-mode constructor with customer mode off.
        Me.New()
        ManagerGuid = managerId
        IsCustomer = False
        IsProjectGroupLocked = Not IsCustomer
        HasPhoto = False
        ' When a tab name is given, every tab is disabled and only the matching one is re-enabled
        ' and selected. A name that matches no Case leaves all tabs disabled. An empty or Nothing
        ' name leaves the tabs untouched.
        If Not String.IsNullOrEmpty(tabName) Then
            For Each tpPage As TabPage In tcProps.TabPages
                tpPage.Enabled = False
            Next
            Select Case tabName
                Case "MainTab"
                    tabPropsGeneral.Enabled = True
                    tcProps.SelectedTab = tabPropsGeneral
                    Exit Sub
                Case "ManagerAddressTab"
                    tabAddresses.Enabled = True
                    tcProps.SelectedTab = tabAddresses
                    Exit Sub
                Case "InfoTab"
                    tabInfo.Enabled = True
                    tcProps.SelectedTab = tabInfo
                    Exit Sub
                Case "ParamTab"
                    tabParams.Enabled = True
                    tcProps.SelectedTab = tabParams
                    Exit Sub
                Case "AuthTab"
                    tabAuthData.Enabled = True
                    tcProps.SelectedTab = tabAuthData
                    Exit Sub
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Grows the tab header height by the ratio of the screen DPI to 96 and adds the same number of
    ''' pixels to the form height, so the client area keeps its size. For example, at 144 DPI the
    ''' factor is 1.5, a 20-pixel header becomes 30, and the form grows by 10.
    ''' </summary>
    Private Sub ScaleForDpi()
        Using graphics As System.Drawing.Graphics = CreateGraphics()
            Dim factor As Double = graphics.DpiX / 96
            ' A zero factor would collapse the tab headers to zero size, so scaling is skipped.
            If factor = 0 Then
                Exit Sub
            End If
            Dim oldHeight = tcProps.ItemSize.Height
            tcProps.ItemSize = New Size(tcProps.ItemSize.Width * factor, oldHeight * factor)
            Dim delta As Double = tcProps.ItemSize.Height - oldHeight
            Me.Height += delta
        End Using
    End Sub

    Private Sub OnFormLoad(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ScaleForDpi()
        ' IsModified doubles as the new-manager flag here: an empty Guid means there is no stored
        ' row, so the form starts as modified.
        IsModified = (ManagerGuid = Guid.Empty)

        If IsModified Then
            Me.Text = "Свойства управляющего - Новый управляющий"
            ManagerData = New Data.ManagerDS
            ' The row comes from ManagerBO.NewManagerRow and must be added to the table before
            ' LoadHeaders, ValidateInput or ManagerPropsRow read Manager(0).
            Dim newManagerRow As Data.ManagerDS.ManagerRow = Data.BO.ManagerBO.NewManagerRow(ManagerData)
            ManagerData.Manager.AddManagerRow(newManagerRow)
            LoadHeaders()
            btnPrintEnvelope.Enabled = False
            cmbManagerGender.SelectedIndex = 0
            tbLastName.Select()
            cmbDefaultAddress.SelectedIndex = 0
            SetReceptionTimes(newManagerRow)
        Else
            LoadManagerData()

            tbInn.Select()
        End If
        ' Superusers get the name fields and the Efir registration number as editable, but for an
        ' existing manager the block below disables the name fields anyway.
        If GartaroState.IsSuperuser Then
            tbLastName.ReadOnly = False
            tbFirstName.ReadOnly = False
            tbMiddleName.ReadOnly = False
            tbManagerEfirRegNum.ReadOnly = False
        End If
        If Not IsModified Then
            tbLastName.Enabled = False
            tbFirstName.Enabled = False
            tbMiddleName.Enabled = False

            ' For an existing manager, the Efir registration number can only be entered while it
            ' is still empty. Once it is filled, the field is locked and the link that opens Efir
            ' is hidden.
            If tbManagerEfirRegNum.Text = String.Empty Then
                Me.linkOpenEfir.Visible = True
                tbManagerEfirRegNum.Enabled = True
                tbManagerEfirRegNum.Select()
            Else
                Me.linkOpenEfir.Visible = False
                tbManagerEfirRegNum.Enabled = False
            End If

        End If

        ' Zoom defaults to 100 and is replaced by the header's logo_zoom when a header row exists
        ' and the value is not null. It is shown as text with a percent sign, for example 150
        ' becomes "150%", the form ValidateInput accepts.
        Dim logoZoom As Long = 100
        Dim headerDs As Data.HeaderDS = Data.BO.HeaderBO.GetByID(ManagerGuid)
        If headerDs.Header.Count > 0 AndAlso Not headerDs.Header(0).Islogo_zoomNull() Then
            logoZoom = headerDs.Header(0).logo_zoom
        End If
        cmbScaleFactors.Text = logoZoom.ToString() & "%"

        UpdateLogoPreview()

        ' The SRO list is only loaded when it is still Nothing or empty, so reopening with a
        ' filled list skips the reload.
        If SroList Is Nothing OrElse SroList.Count = 0 Then
            LoadSroList()
        End If

        If IsCustomer Then
            ApplyGenderFromMiddleName()
        End If
        ' Runs last so that the OK button reflects every value filled in above.
        btnOk.Enabled = ValidateInput()
    End Sub

    Private Sub OnFormClosing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Only a customer-mode form with the project group unlocked prompts here. Closing is
        ' cancelled whenever Common.Alert.OkCancel returns True.
        If IsCustomer AndAlso Not IsProjectGroupLocked Then
            e.Cancel = Common.Alert.OkCancel(Me, "Для продолжения работы необходимо заполнить все обязательные свойства " _
                & "управляющего. Эти данные необходимы для корректной генерации документов." & vbCrLf _
                & vbCrLf & "Нажмите ОК для продолжения, либо Отменить для завершения работы.")
        End If

    End Sub
    Private Sub LoadManagerData()
        ' Reads the stored manager by Guid and copies each column into its control. The text
        ' fields go through DBCommon.StringDBValue by column name rather than through the typed
        ' row properties.
        ManagerData = Data.BO.ManagerBO.GetById(ManagerGuid)
        Dim manRow As Data.ManagerDS.ManagerRow = ManagerData.Manager(0)
        Me.Text = "Свойства управляющего - " & _
                Common.StringUtils.FullName( _
                Data.DBCommon.StringDBValue(manRow, "firstname"), _
                Data.DBCommon.StringDBValue(manRow, "middlename"), _
                Data.DBCommon.StringDBValue(manRow, "lastname"))
        tbLastName.Text = Data.DBCommon.StringDBValue(manRow, "lastname")
        tbFirstName.Text = Data.DBCommon.StringDBValue(manRow, "firstname")
        tbMiddleName.Text = Data.DBCommon.StringDBValue(manRow, "middlename")
        ' A true sex value selects index 0, the male entry. Any other value selects index 1.
        If Data.DBCommon.BoolDBValue(manRow, "sex") Then
            cmbManagerGender.SelectedIndex = 0 'male
        Else
            cmbManagerGender.SelectedIndex = 1
        End If
        tbPhone.Text = Data.DBCommon.StringDBValue(manRow, "phone")
        tbCell.Text = Data.DBCommon.StringDBValue(manRow, "celphone")
        tbFax.Text = Data.DBCommon.StringDBValue(manRow, "fax")
        tbEmail.Text = Data.DBCommon.StringDBValue(manRow, "email")
        tbMemberOf.Text = Data.DBCommon.StringDBValue(manRow, "memberof")
        tbSROInn.Text = Data.DBCommon.StringDBValue(manRow, "sro_inn")
        tbSROOgrn.Text = Data.DBCommon.StringDBValue(manRow, "sro_ogrn")
        tbMemberNo.Text = Data.DBCommon.StringDBValue(manRow, "member_no")
        tbShortSRO.Text = Data.DBCommon.StringDBValue(manRow, "shortsro")

        tbLegalRegion.Text = Data.DBCommon.StringDBValue(manRow, "a_region")
        tbLegalIndex.Text = Data.DBCommon.StringDBValue(manRow, "a_index")
        tbLegalCity.Text = Data.DBCommon.StringDBValue(manRow, "a_city")
        tbLegalAddress.Text = Data.DBCommon.StringDBValue(manRow, "a_address")

        tbPassportSeries.Text = Data.DBCommon.StringDBValue(manRow, "passport_series")
        tbPassportNumber.Text = Data.DBCommon.StringDBValue(manRow, "passport_number")
        tbPassportGiven.Text = Data.DBCommon.StringDBValue(manRow, "passport_given")
        tbHomeRegion.Text = Data.DBCommon.StringDBValue(manRow, "h_region")
        tbHomeIndex.Text = Data.DBCommon.StringDBValue(manRow, "h_index")
        tbHomeCity.Text = Data.DBCommon.StringDBValue(manRow, "h_city")
        tbHomeAddress.Text = Data.DBCommon.StringDBValue(manRow, "h_address")

        Dim nameIns = Data.DBCommon.StringDBValue(manRow, "ensurence_name")
        Dim numberIns = Data.DBCommon.StringDBValue(manRow, "ensurence_number")

        Dim insJson = Data.DBCommon.StringDBValue(manRow, "insurance_json")


        ' The separate insurance name and number columns take precedence. Only when both are empty
        ' is insurance_json used. An empty value or "[]" shows the prompt to enter insurance data.
        If String.IsNullOrEmpty(nameIns) And String.IsNullOrEmpty(numberIns) Then
            If String.IsNullOrEmpty(insJson) Or insJson = $"[]" Then
                linkOpenInsurance.Text = "Кликните, чтобы указать данные договора страхования ответственности"
            Else
                ' SetListJson stores the parsed list on the shared CommonInsurance type, and
                ' GetFreshInsurance then picks from that list. Nothing from it produces the
                ' expired-contract text.
                GARTARO.Data.CS.Managers.Insurance.Models.CommonInsurance.SetListJson(insJson)
                Dim insur = GARTARO.Data.CS.Managers.Insurance.Models.CommonInsurance.GetFreshInsurance()
                If insur Is Nothing Then
                    linkOpenInsurance.Text = "Истек срок договора страхования ответственности"
                Else
                    linkOpenInsurance.Text = $"Договор страхования ответственности с {insur.Name} {insur.Number}"
                End If
            End If
        Else
            linkOpenInsurance.Text = $"Договор страхования ответственности с {nameIns} {numberIns}"
        End If

        ' The tooltip repeats the link text so that long insurance descriptions can still be read
        ' in full.
        ttPopupHelp.SetToolTip(linkOpenInsurance, linkOpenInsurance.Text)

        tbDiplomaNumber.Text = Data.DBCommon.StringDBValue(manRow, "diploma_number")
        tbInn.Text = Data.DBCommon.StringDBValue(manRow, "inn")
        tbSnils.Text = Data.DBCommon.StringDBValue(manRow, "snils")

        tBoxAnltkslogin.Text = Data.DBCommon.StringDBValue(manRow, "analitics_login")
        ' A null or empty stored value clears the box. Only non-empty values are passed through
        ' Common.Util.DecriptString. The Arbitr, Efir and rsit password fields below follow the
        ' same pattern.
        If (manRow.Isanalitics_pswdNull OrElse String.IsNullOrEmpty(manRow.analitics_pswd)) Then
            tBoxAnltksPass.Text = String.Empty
        Else
            tBoxAnltksPass.Text = Common.Util.DecriptString(Data.DBCommon.StringDBValue(manRow, "analitics_pswd"))
        End If

        tBoxArbitrLogin.Text = Data.DBCommon.StringDBValue(manRow, "arbitr_login")
        If (manRow.Isarbitr_passNull OrElse String.IsNullOrEmpty(manRow.arbitr_pass)) Then
            tBoxArbitrPass.Text = String.Empty
        Else
            tBoxArbitrPass.Text = Common.Util.DecriptString(Data.DBCommon.StringDBValue(manRow, "arbitr_pass"))
        End If
        tBoxEfirLogin.Text = Data.DBCommon.StringDBValue(manRow, "efir_login")
        If (manRow.Isefir_pswdNull OrElse String.IsNullOrEmpty(manRow.efir_pswd)) Then
            tBoxEfirPass.Text = String.Empty
        Else
            tBoxEfirPass.Text = Common.Util.DecriptString(Data.DBCommon.StringDBValue(manRow, "efir_pswd"))
        End If


        tBoxRussianPostLogin.Text = Data.DBCommon.StringDBValue(manRow, "russian_post_login")

        ' The Russian Post password and token are only passed to DecriptString when non-empty.
        ' Otherwise the empty stored value is shown as is.
        tBoxRussianPostPass.Text = If(Data.DBCommon.StringDBValue(manRow, "russian_post_password") <> String.Empty, Common.Util.DecriptString(Data.DBCommon.StringDBValue(manRow, "russian_post_password")), Data.DBCommon.StringDBValue(manRow, "russian_post_password"))

        tBoxRussianPostToken.Text = If(Data.DBCommon.StringDBValue(manRow, "russian_post_token") <> String.Empty, Common.Util.DecriptString(Data.DBCommon.StringDBValue(manRow, "russian_post_token")), Data.DBCommon.StringDBValue(manRow, "russian_post_token"))

        If Not manRow.Isrsit_loginNull Then
            ' When rsit_login starts with the Tag of rbManager or rbCustomer, the first five
            ' characters are dropped from the shown login and the matching radio button is
            ' checked. Any other login is shown whole and the radio buttons are left as they were.
            If manRow.rsit_login.StartsWith(CStr(rbManager.Tag)) OrElse manRow.rsit_login.StartsWith(CStr(rbCustomer.Tag)) Then
                tbDordadorLogin.Text = Data.DBCommon.StringDBValue(manRow, "rsit_login").Substring(5)

                rbManager.Checked = manRow.rsit_login.StartsWith(CStr(rbManager.Tag))
                rbCustomer.Checked = manRow.rsit_login.StartsWith(CStr(rbCustomer.Tag))
            Else
                tbDordadorLogin.Text = Data.DBCommon.StringDBValue(manRow, "rsit_login")
            End If
        End If

        If (manRow.Isrsit_passwordNull OrElse String.IsNullOrEmpty(manRow.rsit_password)) Then
            tbDordadorPassword.Text = String.Empty
        Else
            tbDordadorPassword.Text = Common.Util.DecriptString(Data.DBCommon.StringDBValue(manRow, "rsit_password"))
        End If
        tbManagerEfirRegNum.Text = Data.DBCommon.StringDBValue(manRow, "efir_regnum")

        If Not manRow.Iscorresp_address_jsonNull Then
            ' The correspondence address is rebuilt from its JSON through AddressModel. An empty
            ' full address shows the prompt, and one longer than 65 characters is cut to its first
            ' 65 plus "...". For example, a 100-character address shows as 68 characters.
            Dim addressModel As New Model.Base.AddressModel(manRow.corresp_address_json)
            Dim showedAddress As String = addressModel.полныйАдрес
            If showedAddress.Length = 0 Then
                showedAddress = "Введите адрес для направления корреспонденции"
            ElseIf showedAddress.Length > 65 Then
                showedAddress = addressModel.полныйАдрес.Substring(0, 65)
                showedAddress &= "..."
            End If
            linkCorAddress.Text = showedAddress
        Else
            linkCorAddress.Text = "Введите адрес для направления корреспонденции"
        End If

        If Not manRow.Issro_address_jsonNull Then
            ' The SRO address link is not truncated. The tooltip gets the raw full address, which
            ' may be empty even when the link shows the prompt.
            Dim sroModel As New Model.Base.AddressModel(manRow.sro_address_json)
            Dim showedAddress As String = sroModel.полныйАдрес
            If showedAddress.Length = 0 Then
                showedAddress = "Введите адрес СРО"
            End If

            ttPopupHelp.SetToolTip(linkSROAddress, sroModel.полныйАдрес)
            linkSROAddress.Text = showedAddress
        Else
            linkSROAddress.Text = "Введите адрес СРО"
        End If

        ' HasPhoto records whether a stored photo exists, so other code can tell the default image
        ' from a real one. The photo is decoded from the row's bytes through a MemoryStream.
        If manRow.Isfoto_imageNull Then
            HasPhoto = False
            ShowDefaultPhoto()
            ShowUploadPhotoLabels()
        Else
            HasPhoto = True
            Dim ms As New IO.MemoryStream(manRow.foto_image)
            pbManagerPhoto.Image = System.Drawing.Image.FromStream(ms)
            ShowResetPhotoLabels()
        End If

        ' _hasSign follows the same rule for the signature, and UpdateSignatureView is called in
        ' both cases so that the view matches the flag.
        If manRow.Issign_imageNull Then
            _hasSign = False
        Else
            _hasSign = True
            Dim ms2 As New IO.MemoryStream(manRow.sign_image)
            pbManagerSign.Image = System.Drawing.Image.FromStream(ms2)
        End If
        UpdateSignatureView(_hasSign)

        ' The stored default_post_address value becomes the combo index, with 0 passed as the
        ' fallback argument.
        cmbDefaultAddress.SelectedIndex = Data.DBCommon.IntDBValue(manRow, "default_post_address", 0)

        LoadHeaders()

        SetReceptionTimes(manRow)
    End Sub

    Private Sub SetReceptionTimes(row As Data.ManagerDS.ManagerRow)
        ' A stored time whose short form is 00:00 counts as unset and is replaced by the 10:00
        ' default. The end time below defaults to 18:00 the same way. The pickers take the time as
        ' their value (Mono's DateTimePicker parses Text with its custom format only).
        If row.Isreception_time_beginNull OrElse
            row.reception_time_begin.ToShortTimeString().Equals("00:00") Then
            Me.dtpReceptionTimeBegin.Format = DateTimePickerFormat.Custom
            Me.dtpReceptionTimeBegin.CustomFormat = "HH:mm tt"
            Me.dtpReceptionTimeBegin.Value = Date.Today.AddHours(10)
            Me.tbReceptionTimeBegin.Text = "10:00"
        Else
            ' A non-default stored time keeps only its time of day on today's date. For example,
            ' 09:30 sets the picker to today at 09:30 and the text box to the "HH:mm tt" form of
            ' that time.
            Me.dtpReceptionTimeBegin.Value = Date.Today.Add(row.reception_time_begin.TimeOfDay)
            Me.tbReceptionTimeBegin.Text = Format(row.reception_time_begin, "HH:mm tt")
        End If

        If row.Isreception_time_endNull OrElse
            row.reception_time_end.ToShortTimeString().Equals("00:00") Then
            Me.dtpReceptionTimeEnd.Format = DateTimePickerFormat.Custom
            Me.dtpReceptionTimeEnd.CustomFormat = "HH:mm tt"
            Me.dtpReceptionTimeEnd.Value = Date.Today.AddHours(18)
            Me.tbReceptionTimeEnd.Text = "18:00"
        Else
            Me.dtpReceptionTimeEnd.Value = Date.Today.Add(row.reception_time_end.TimeOfDay)
            Me.tbReceptionTimeEnd.Text = Format(row.reception_time_end, "HH:mm tt")
        End If
    End Sub

    ''' <summary>
    ''' Binds the header combo to all document headers, then selects the manager's own header
    ''' document when one exists. For a new manager, the empty Guid is used for the header lookup.
    ''' </summary>
    Private Sub LoadHeaders()
        DocumentData = Data.BO.DocumentBO.GetHeaders()
        HeaderData = Data.BO.HeaderBO.GetByID(ManagerGuid)
        cmbHeaders.Items.Clear()
        cmbHeaders.DataSource = DocumentData.Document
        cmbHeaders.ValueMember = "document_id"
        cmbHeaders.DisplayMember = "name"

        If HeaderData.Header.Count > 0 Then
            cmbHeaders.SelectedValue = HeaderData.Header(0).document_id
            btnResetLogo.Enabled = Not HeaderData.Header(0).dont_use_logo

            If Not HeaderData.Header(0).IslogoNull Then
                ' The logo file name is resolved inside the configured temp folder, and that full
                ' path is kept in LogoPath.
                LogoPath = System.IO.Path.Combine(Common.Settings.Instance.TempFolder, HeaderData.Header(0).logo)
            Else
                btnResetLogo.Enabled = False

            End If
            ' This final assignment overrides the two above, so when a header row exists, the
            ' reset button's state depends only on whether LogoPath is non-empty.
            btnResetLogo.Enabled = LogoPath <> String.Empty
        End If
    End Sub

    ''' <summary>
    ''' Checks every rule on the same context and returns its combined Validated flag. Each rule
    ''' marks its own control through ttValidation, so one failure does not stop the others from
    ''' being checked.
    ''' </summary>
    Private Function ValidateInput() As Boolean
        Dim validator = New Common.Validation.ValidationContext(ttValidation)

        validator.ValidateRequired(tbLastName)
        validator.ValidateRequired(tbFirstName)

        validator.ValidateRequired(tbLegalIndex)
        validator.ValidateRequired(tbLegalCity)

        validator.ValidateRequired(tbMemberOf)
        validator.ValidateRequired(tbMemberNo)
        validator.ValidateRequired(tbManagerEfirRegNum)

        ' The postal index must be exactly six digits. The home index is only pattern-checked, not
        ' required.
        validator.ValidateRegEx(tbLegalIndex, "^\d{6}$", "Введенное значение не является индексом")
        validator.ValidateRegEx(tbHomeIndex, "^\d{6}$", "Введенное значение не является индексом")

        ' Zoom is only checked while the parameters tab is enabled. The pattern allows two or
        ' three digits with an optional percent sign, and the parsed number must be between 10 and
        ' 500. For example, "600%" passes the pattern but fails the range check, "5" fails the
        ' pattern, and text that Long.Parse rejects is caught and marked as an error.
        If tabParams.Enabled Then
            If cmbScaleFactors.Enabled Then
                validator.ValidateRequired(cmbScaleFactors)
                validator.ValidateRegEx(cmbScaleFactors, "^\d{2,3}%?$", "Введенное значение должно быть целым числом в интервале от 10 до 500")
                Try
                    Dim newZoom As Long = Long.Parse(cmbScaleFactors.Text.Replace("%", ""))
                    If newZoom > 500 OrElse newZoom < 10 Then
                        validator.MarkError(cmbScaleFactors, "Введенное значение должно быть целым числом в интервале от 10 до 500")
                    End If
                Catch ex As Exception
                    validator.MarkError(cmbScaleFactors, "Введенное значение должно быть целым числом в интервале от 10 до 500")
                End Try
            Else
                ' A disabled zoom box is forced back to "100%" and marked valid, so it never
                ' blocks OK.
                cmbScaleFactors.Text = "100%"
                validator.MarkValid(cmbScaleFactors)
            End If
        End If

        validator.ValidateRequired(tbInn)
        validator.ValidateINN(tbInn)
        validator.ValidateSNILS(tbSnils)
        validator.ValidateINN(tbSROInn)
        validator.ValidateOGRN(tbSROOgrn)

        ' The begin and end reception time boxes are checked as a pair, each with its own message.
        validator.ValidateTimeRange(Me.tbReceptionTimeBegin, Me.tbReceptionTimeEnd, "Начальное время должно быть не больше чем конечное.", "Конечное время должно быть не меньше чем начальное.")

        If Not IsNothing(ManagerData) Then
            ' The SRO address requirement is judged from the sro_address column of the loaded row,
            ' not from the link text, and pvSROAddress shows the same result.
            Dim sroAddress As String = Data.DBCommon.StringDBValue(ManagerData.Manager(0), "sro_address")
            validator.ValidateRequired(linkSROAddress, sroAddress)

            Me.pvSROAddress.ControlValidate(sroAddress.Length > 0)
        End If

        Return validator.Validated
    End Function

    ''' <summary>
    ''' Any of these controls changing reruns the whole validation and updates btnOk.
    ''' </summary>
    Private Sub OnValidationChanged(sender As Object, e As EventArgs) Handles cmbScaleFactors.TextChanged, tbHomeIndex.TextChanged, tbManagerEfirRegNum.TextChanged, linkSROAddress.TextChanged,
        tbSROInn.TextChanged, tbSROOgrn.TextChanged, tbInn.TextChanged, tbSnils.TextChanged, tbMemberNo.TextChanged, tbLegalCity.TextChanged, tbLegalIndex.TextChanged
        btnOk.Enabled = ValidateInput()
    End Sub

    Private Sub OnTextBoxChanged(sender As TextBox, e As EventArgs)
        Dim tb As TextBox = sender
        Dim newTextValue As String = tb.Text
        ' The text goes through ClearControlCharInString and is written back before revalidating.
        ' This handler has no Handles clause here, so it only runs where it is attached elsewhere.
        Common.StringUtils.ClearControlCharInString(newTextValue)
        tb.Text = newTextValue
        btnOk.Enabled = ValidateInput()
    End Sub

    Private Function HasLowAccessLevel() As Boolean
        ' Access levels of 1 or below count as low. For example, 0 and 1 return True and 2 returns
        ' False.
        Return (GartaroState.AccessLevel <= 1)
    End Function

End Class
End Namespace
