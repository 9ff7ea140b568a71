' Fills the debtor properties dialog from one stored debtor row, checks the input and guards the
' save. LoadDebtorFields fetches the row by DebtorAccountId into _deptorDataSet. It copies the
' row's columns into both the enterprise controls and the citizen controls. HasChanges picks the
' window title there and the set of rules in ValidateInput. OnPhysicalFormChanged runs on almost
' every edit: once IsLoaded is set it may tick the pensioner flag from the birth date, and it
' always re-enables OK from ValidateInput. ApplyPersonTypeLayout rearranges the manager fields
' when the type radios change, and OnSaveClicked checks the update permission in enterprise mode
' before SaveDebtor.
Imports GARTARO.Common.CS
Imports GARTARO.UserPermission
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Common.Validation
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Debtors


Namespace CreditorClaims
Partial Public Class DebtorPropertiesForm
    Inherits System.Windows.Forms.Form
    Implements IExternalDebtor

#Region "Fields"
#End Region

#Region "Controls"
    Friend WithEvents mtbPhysicalSNILS As Windows.Forms.MaskedTextBox
    Friend WithEvents tbPhysicalPlaceBirth As Windows.Forms.TextBox
    Friend WithEvents mtbPhysicalDateBirth As Windows.Forms.MaskedTextBox
    Friend WithEvents tbPhysicalOGRN As Windows.Forms.TextBox
    Friend WithEvents tbPhysicalINN As Windows.Forms.TextBox
    Friend WithEvents rbPhysicalWoman As Windows.Forms.RadioButton
    Friend WithEvents rbPhysicalMan As Windows.Forms.RadioButton
    Friend WithEvents rbIsEmployable As Windows.Forms.RadioButton
    Friend WithEvents rbIsPensioner As Windows.Forms.RadioButton
    Friend WithEvents txtAddress As Windows.Forms.TextBox
    Friend WithEvents txtCity As Windows.Forms.TextBox
    Friend WithEvents txtIndex As Windows.Forms.TextBox
    Friend WithEvents txtAddress2 As Windows.Forms.TextBox
    Friend WithEvents txtCity2 As Windows.Forms.TextBox
    Friend WithEvents txtIndex2 As Windows.Forms.TextBox
    Friend WithEvents txtRegPFR As Windows.Forms.TextBox
    Friend WithEvents txtRegFSS As Windows.Forms.TextBox
    Friend WithEvents txtTerritoryFactor As Windows.Forms.TextBox
    Friend WithEvents mtbEGRULExclusionDate As Windows.Forms.MaskedTextBox
    Friend WithEvents txtEGRULExclusionNumber As Windows.Forms.TextBox
    Friend WithEvents txtOkpo As Windows.Forms.TextBox
    Friend WithEvents txtOkved As Windows.Forms.TextBox
    Friend WithEvents txtOgrn As Windows.Forms.TextBox
    Friend WithEvents txtActivity As Windows.Forms.TextBox
    Friend WithEvents txtINN As Windows.Forms.TextBox
    Friend WithEvents txtEmployer As Windows.Forms.TextBox
    Friend WithEvents linkIFNS As GALRIRIX.GARTARO.UIBase.UCObjectPicker
    Friend WithEvents txtManagerMiddleName As Windows.Forms.TextBox
    Friend WithEvents Label12 As Windows.Forms.Label
    Friend WithEvents txtManagerLastName As Windows.Forms.TextBox
    Friend WithEvents Label11 As Windows.Forms.Label
    Friend WithEvents txtManagerFirstName As Windows.Forms.TextBox
    Friend WithEvents rbTypeUrlico As Windows.Forms.RadioButton
    Friend WithEvents Label5 As Windows.Forms.Label
    ''' <summary>
    ''' Holds the passport as one PassportInfo object. Its PassportSavedByForm event also reruns
    ''' ApplyPersonTypeLayout.
    ''' </summary>
    Friend WithEvents lnkPassport As GARTARO.Data.CS.PassportDocument.Controls.PassportLinkLabel
    ''' <summary>
    ''' This tooltip is handed to the ValidationContext built in ValidateInput.
    ''' </summary>
    Friend WithEvents tipValidation As Windows.Forms.ToolTip
#End Region

#Region "Methods"

    Private Sub LoadDebtorFields()

        ' The whole dataset is kept in _deptorDataSet, and ValidateInput runs its category rule
        ' only once this is set. Only the first Deptor row is used; an empty result makes
        ' ElementAt throw.
        _deptorDataSet = BO.DeptorBO.GetById(DebtorAccountId)
        Dim deptor = _deptorDataSet.Deptor.ElementAt(0)

        ' True gives the citizen caption and False the enterprise caption. ValidateInput splits
        ' its rules on the same flag.
        If HasChanges Then
            Me.Text = "Свойства гражданина — " & deptor.name
        Else
            Me.Text = "Свойства предприятия — " & deptor.name
        End If

        Me.txtFullName.Text = DBCommon.StringDBValue(deptor, "fullname")
        Me.txtName.Text = DBCommon.StringDBValue(deptor, "name")

        ' Не вырывать категорию у агентов застройщика
        Me.cmbCategory.Enabled = Not BO.DeptorBO.IsBuilder(Me.DeptorRow)
        Me.cmbCategory.Text = DBCommon.StringDBValue(deptor, "category")

        Me.txtINN.Text = DBCommon.StringDBValue(deptor, "inn")
        Me.KppBox2.Text = DBCommon.StringDBValue(deptor, "kpp")

        Me.txtRegFSS.Text = DBCommon.StringDBValue(deptor, "fss_reg")
        Me.txtRegPFR.Text = DBCommon.StringDBValue(deptor, "pfr_reg")

        ' A manager_type of 2 selects the legal-entity manager. Any other value, including the
        ' default 0 used for a missing value, selects the physical person. Checking either radio
        ' raises CheckedChanged, so ApplyPersonTypeLayout rearranges the manager fields at once.
        If DBCommon.IntDBValue(deptor, "manager_type", 0) = 2 Then
            Me.rbTypeUrlico.Checked = True
        Else
            Me.rbTypeFizlico.Checked = True
        End If

        Me.ctlPhonePicker.PhoneCode = DBCommon.StringDBValue(deptor, "phone_code")
        Me.ctlPhonePicker.Phone = DBCommon.StringDBValue(deptor, "phone")
        Me.ctlPhonePicker.Fax = DBCommon.StringDBValue(deptor, "fax")
        Me.ctlPhonePicker.CellPhone = DBCommon.StringDBValue(deptor, "celphone")
        Me.ctlPhonePicker.Email = DBCommon.StringDBValue(deptor, "email")

        Me.txtIndex.Text = DBCommon.StringDBValue(deptor, "post_index")

        ' A stored region id that RegionByCode recognises is shown as a fixed list choice, padded
        ' to two digits (5 becomes "05") to match the combo values. Otherwise the box is made
        ' editable and the region1 name is looked up. A found code switches the box back to a
        ' fixed list. An unknown name is kept as free text.
        If Not deptor.Isid_regionNull() AndAlso Not String.IsNullOrEmpty(GALRIRIX.GARTARO.Data.RegionAddressHelper.RegionByCode(CInt(deptor.id_region))) Then
            Me.cmbRegion.DropDownStyle = ComboBoxStyle.DropDownList
            Me.cmbRegion.SelectedValue = String.Format("{0:00}", deptor.id_region)
        Else
            Me.cmbRegion.DropDownStyle = ComboBoxStyle.DropDown
            Dim code = GALRIRIX.GARTARO.Data.RegionAddressHelper.CodeByRegion(DBCommon.StringDBValue(deptor, "region1"), False)
            If Not String.IsNullOrEmpty(code) Then
                Me.cmbRegion.DropDownStyle = ComboBoxStyle.DropDownList
                Me.cmbRegion.SelectedValue = String.Format("{0:00}", code)
            Else
                'Вместо этого используем значение напрямую.
                Me.cmbRegion.SelectedValue = DBCommon.StringDBValue(deptor, "region1")
                ' Text is set as well because the name may match no item value; the editable style
                ' still lets the box show it.
                Me.cmbRegion.Text = DBCommon.StringDBValue(deptor, "region1")
            End If
        End If

        Me.txtCity.Text = DBCommon.StringDBValue(deptor, "city")
        Me.txtAddress.Text = DBCommon.StringDBValue(deptor, "a_address")


        Me.txtIndex2.Text = DBCommon.StringDBValue(deptor, "post_index2")

        ' Same resolution for the actual address, using id_region_fact and region2.
        If Not deptor.Isid_region_factNull() AndAlso Not String.IsNullOrEmpty(GALRIRIX.GARTARO.Data.RegionAddressHelper.RegionByCode(CInt(deptor.id_region_fact))) Then
            Me.cmbRegion2.DropDownStyle = ComboBoxStyle.DropDownList
            Me.cmbRegion2.SelectedValue = String.Format("{0:00}", deptor.id_region_fact)
        Else
            Me.cmbRegion2.DropDownStyle = ComboBoxStyle.DropDown
            Dim code = GALRIRIX.GARTARO.Data.RegionAddressHelper.CodeByRegion(DBCommon.StringDBValue(deptor, "region2"), False)
            If Not String.IsNullOrEmpty(code) Then
                Me.cmbRegion2.DropDownStyle = ComboBoxStyle.DropDownList
                Me.cmbRegion2.SelectedValue = String.Format("{0:00}", code)
            Else
                'Вместо этого используем значение напрямую.
                Me.cmbRegion2.SelectedValue = DBCommon.StringDBValue(deptor, "region2")
                Me.cmbRegion2.Text = DBCommon.StringDBValue(deptor, "region2")
            End If
        End If


        Me.txtCity2.Text = DBCommon.StringDBValue(deptor, "city2")
        Me.txtAddress2.Text = DBCommon.StringDBValue(deptor, "a_address2")


        Me.txtOgrn.Text = DBCommon.StringDBValue(deptor, "ogrn")
        Me.txtOkved.Text = DBCommon.StringDBValue(deptor, "okved")
        Me.txtOkpo.Text = DBCommon.StringDBValue(deptor, "okpo")
        Me.txtManagerFirstName.Text = DBCommon.StringDBValue(deptor, "manager_firstname")
        Me.txtManagerLastName.Text = DBCommon.StringDBValue(deptor, "manager_lastname")
        Me.txtManagerMiddleName.Text = DBCommon.StringDBValue(deptor, "manager_middlename")

        ' employer is read as an integer column. ValidateInput accepts 0 to 32767 for this box.
        Me.txtEmployer.Text = DBCommon.StringDBValue(deptor, "employer", DBCommon.DBTypeEnum.t_Integer)
        Me.txtActivity.Text = DBCommon.StringDBValue(deptor, "activity")

        ' The tax office picker is filled only when ifns_id is set: the contact's lastname goes
        ' into the text and its contact_id into Tag. The contact is fetched twice, and Contact(0)
        ' throws if no row comes back.
        If Not deptor.Isifns_idNull() Then
            linkIFNS.txtText.Text = BO.ContactBO.GetById(deptor.ifns_id).Contact(0).lastname
            linkIFNS.Tag = BO.ContactBO.GetById(deptor.ifns_id).Contact(0).contact_id
        End If

        Me.txtEGRULExclusionNumber.Text = DBCommon.StringDBValue(deptor, "egrulexclusionnumber")
        ' Util.MinDate is treated like a null, so either leaves the mask empty.
        If (deptor.IsegrulexclusiondateNull OrElse deptor.egrulexclusiondate = Util.MinDate) Then
            Me.mtbEGRULExclusionDate.Text = ""
        Else
            Me.mtbEGRULExclusionDate.Text = Util.GetDate(DBCommon.DateDBValue(deptor, "egrulexclusiondate"))
        End If

        ' With no stored level, the first list entry is chosen. Otherwise the item that
        ' DBCommon.SecurityLevel returns for the stored value is selected.
        If (deptor.IssecuritylevelNull) Then
            cbSecurityLevels.SelectedIndex = 0
        Else
            cbSecurityLevels.SelectedItem = DBCommon.SecurityLevel(deptor.securitylevel)
        End If

        If (deptor.IsterritoryfactorNull) Then
            ApplyDefaultTerritoryFactor(deptor)
        Else
            Me.txtTerritoryFactor.Text = DBCommon.StringDBValue(deptor, "territoryfactor", DBCommon.DBTypeEnum.t_Double)
        End If

        'Физическое лицо:
        Me.mtbPhysicalDateBirth.Text = DBCommon.StringDBValue(deptor, "date_birth", DBCommon.DBTypeEnum.t_Date)

        ' passport_date stays Nothing when the column is null, so PassportInfo receives no date
        ' rather than a default one.
        Dim passportDate As New Nullable(Of Date)
        If Not deptor.Ispassport_dateNull() Then passportDate = deptor.passport_date

        Dim passport = New GALRIRIX.GARTARO.Domain.PassportDocument.PassportInfo With {
            .Serial = DBCommon.StringDBValue(deptor, "passport_series"),
            .Number = DBCommon.StringDBValue(deptor, "passport_number"),
            .GivenCode = DBCommon.StringDBValue(deptor, "passport_code"),
            .GivenBy = DBCommon.StringDBValue(deptor, "passport_given"),
            .GivenDate = passportDate
        }
        Me.lnkPassport.Passport = passport

        Me.tbPhysicalFirstName.Text = DBCommon.StringDBValue(deptor, "first_name")
        ' The citizen INN and OGRN boxes take the same inn and ogrn columns as the enterprise
        ' boxes, so both views start equal.
        Me.tbPhysicalINN.Text = Me.txtINN.Text
        Me.tbPhysicalLastName.Text = DBCommon.StringDBValue(deptor, "last_name")
        Me.tbPhysicalMiddlename.Text = DBCommon.StringDBValue(deptor, "middle_name")
        Me.tbPhysicalOGRN.Text = Me.txtOgrn.Text
        Me.tbPhysicalPlaceBirth.Text = DBCommon.StringDBValue(deptor, "place_birth")
        Me.mtbPhysicalSNILS.Text = DBCommon.StringDBValue(deptor, "snils")
        ' These columns are read as text and converted with CBool. A text CBool cannot read, such
        ' as an empty string, raises InvalidCastException. Only the man radio is set here from
        ' sex.
        Me.rbPhysicalMan.Checked = CBool(DBCommon.StringDBValue(deptor, "sex"))
        Me.rbIsEmployable.Checked = CBool(DBCommon.StringDBValue(deptor, "is_employable"))
        Me.rbIsPensioner.Checked = CBool(DBCommon.StringDBValue(deptor, "is_pensioner"))
        LoadPreviousFios(deptor)
    End Sub

    ''' <summary>
    ''' Задать территориальный коэффициент.
    ''' </summary>
    Private Sub ApplyDefaultTerritoryFactor(deptor As DeptorDS.DeptorRow)

        ' The 1 is written into the row itself, not only into the box, so the loaded row already
        ' carries the default.
        deptor.territoryfactor = 1
        Me.txtTerritoryFactor.Text = deptor.territoryfactor.ToString()
    End Sub

    ''' <summary>
    ''' Проверка корректности данных на форме.
    ''' </summary>
    Private Function ValidateInput() As Boolean

        ' One context gathers every check below, and Validated at the end reports the combined
        ' result.
        Dim validation As New ValidationContext(tipValidation)

        ' HasChanges False runs the enterprise rules and True runs the citizen rules. The index,
        ' previous-name and second-index checks after the branch run in both cases.
        If Not HasChanges Then ' Юридическое лицо:

            validation.ValidateRequired(Me.txtName)
            validation.ValidateRequired(Me.txtFullName)
            validation.ValidateRequired(Me.txtINN)
            ' The employee count must be an integer from 0 to Int16.MaxValue (32767).
            validation.ValidateInteger(Me.txtEmployer, 0, Int16.MaxValue)
            validation.ValidateOGRN(Me.txtOgrn)
            ' OKPO must be 8 to 10 digits only: 12345678 passes, while 1234567 or 1234567A fail.
            validation.ValidateRegEx(Me.txtOkpo, "^\d{8,10}$", "Введенное значение не является ОКПО")
            validation.ValidateINN(Me.txtINN)
            validation.ValidateDate(Me.mtbEGRULExclusionDate, True)
            validation.ValidateRequired(Me.txtTerritoryFactor)
            ' The factor must be present and parse as a double of 0 or more.
            validation.ValidateDouble(Me.txtTerritoryFactor, 0, Double.MaxValue)

            ' IsBuilder reads DeptorRow, so the rule waits for the dataset. It targets a debtor
            ' that is not already a builder whose category text is exactly "застройщик", and only
            ' while IsLoaded is False.
            If _deptorDataSet IsNot Nothing Then
                validation.ValidateIf(Me.cmbCategory, (
                    Not IsLoaded AndAlso Not BO.DeptorBO.IsBuilder(Me.DeptorRow) AndAlso cmbCategory.Text = "застройщик"),
                    "Для изменения категории на 'застройщик', воспользуйтесь соответствующей командой на панели инструментов раздела предприятий")
            End If

        Else ' Физическое лицо:

            validation.ValidateRequired(Me.tbPhysicalLastName)
            validation.ValidateRequired(Me.tbPhysicalFirstName)
            validation.MarkValid(Me.tbPhysicalMiddlename) 'без проверки Отчество
            validation.ValidateRequired(Me.tbPhysicalINN, -1, True)
            validation.ValidateINN(Me.tbPhysicalINN)
            validation.ValidateSNILS(Me.mtbPhysicalSNILS)
            validation.ValidateOGRN(Me.tbPhysicalOGRN)
            validation.MarkValid(Me.tbPhysicalPlaceBirth) 'без проверки Место рождения
            validation.ValidateDate(Me.mtbPhysicalDateBirth, True)
            ' The earlier birth date box is checked only when it holds more than its empty mask "
            ' .  ." text. Otherwise ValidateIf is given False, so that box is not flagged.
            If Not String.IsNullOrWhiteSpace(mtbBirthDate1.Text) AndAlso mtbBirthDate1.Text <> "  .  ." Then
                validation.ValidateDate(Me.mtbBirthDate1, True)
            Else
                validation.ValidateIf(Me.mtbBirthDate1, False, "Валидно")
            End If

        End If

        ' The postal index must be exactly six digits: 123456 passes and 12345 fails.
        validation.ValidateRegEx(Me.txtIndex, "^\d{6}$", "Введенное значение не является почтовым индексом")
        ' Each of the five previous-name controls adds its own checks to the same context.
        Dim previousFIOs = {
            ctlPreviousFIO1, ctlPreviousFIO2, ctlPreviousFIO3, ctlPreviousFIO4, ctlPreviousFIO5
        }
        For Each previousFIO As PersonNameInput In previousFIOs
            previousFIO.ValidateFields(validation)
        Next

        ' The second index is checked only while chbCopy is not ticked.
        If Not Me.chbCopy.Checked Then
            validation.ValidateRegEx(Me.txtIndex2, "^\d{6}$", "Введенное значение не является почтовым индексом")
        End If

        Return validation.Validated

    End Function


    'Если человек в возраста мужчины >=65 или женщины >=63, то выделяем его как пенсионер (для репозитория)
    Private Sub OnPhysicalFormChanged(sender As Object, e As EventArgs) Handles ctlPreviousFIO5.FIOChanged, _
     ctlPreviousFIO4.FIOChanged, ctlPreviousFIO3.FIOChanged, ctlPreviousFIO2.FIOChanged, ctlPreviousFIO1.FIOChanged, _
     mtbPhysicalSNILS.TextChanged, tbPhysicalPlaceBirth.TextChanged, mtbPhysicalDateBirth.TextChanged, tbPhysicalOGRN.TextChanged, _
     tbPhysicalINN.TextChanged, tbPhysicalFirstName.TextChanged, tbPhysicalMiddlename.TextChanged, tbPhysicalLastName.TextChanged, _
     mtbBirthDate1.TextChanged, txtAddress.TextChanged, txtCity.TextChanged, txtIndex.TextChanged, _
     txtAddress2.TextChanged, txtCity2.TextChanged, cmbRegion2.TextChanged, txtIndex2.TextChanged, _
     txtTerritoryFactor.TextChanged, mtbEGRULExclusionDate.TextChanged, _
     txtFullName.TextChanged, txtOkpo.TextChanged, txtOgrn.TextChanged, txtActivity.TextChanged, txtINN.TextChanged, txtName.TextChanged, _
     txtEmployer.TextChanged, cmbCategory.TextChanged, rbTypeFizlico.Click, txtManagerLastName.TextChanged, txtManagerFirstName.TextChanged, rbTypeUrlico.Click

        ' The age check is skipped for partial or empty input (the date read as the validation
        ' reads it: Mono's MaskedTextBox has no ValidateText).
        If IsLoaded AndAlso ValidationContext.DateIsValid(mtbPhysicalDateBirth, False) Then
            ' DateDiff with DateInterval.Year counts calendar-year boundaries, not full years. For
            ' a birth date of 31.12.1960 it gives 65 on 01.01.2025, although the person is still
            ' 64, so one year is taken off until this year's birthday has come.
            Dim birthDate = CDate(mtbPhysicalDateBirth.Text)
            Dim age = DateDiff(DateInterval.Year, birthDate, DateTime.Today)
            If birthDate.AddYears(CInt(age)) > DateTime.Today Then age -= 1
            ' With the corrected age, a man born in June and checked in March of the year he turns
            ' 65 counts as 64 and is not flagged; from his birthday on he is. The flag is only
            ' ever set here, never cleared. If neither sex radio is checked, the flag is left
            ' unchanged.
            If (rbPhysicalMan.Checked AndAlso age >= 65) OrElse
               (rbPhysicalWoman.Checked AndAlso age >= 63) Then

                rbIsPensioner.Checked = True
            End If
        End If
        ' This line runs on every handled event, even before IsLoaded is set, so OK is enabled
        ' only while all ValidateInput rules pass.
        btnOk.Enabled = ValidateInput()
    End Sub
#End Region

    ''' <summary>
    ''' For a physical manager, it shows the last-name and middle-name fields and places the
    ''' first-name box 3 pixels below the last-name box, labelled "Имя:". Otherwise it hides them
    ''' and moves the first-name box, labelled "Название:", up into the last-name position. In both
    ''' layouts the label sits 4 pixels below its box's top.
    ''' </summary>
    Private Sub ApplyPersonTypeLayout(sender As Object, e As EventArgs) Handles rbTypeFizlico.CheckedChanged, rbTypeUrlico.CheckedChanged, lnkPassport.PassportSavedByForm


        If rbTypeFizlico.Checked Then
            txtManagerLastName.Visible = True
            Label11.Visible = True
            Label5.Text = "Имя:"
            txtManagerFirstName.Top = txtManagerLastName.Top + txtManagerLastName.Height + 3
            Label5.Top = txtManagerFirstName.Top + 4
            txtManagerMiddleName.Visible = True
            Label12.Visible = True
        Else
            txtManagerLastName.Visible = False
            Label11.Visible = False
            Label5.Text = "Название:"
            txtManagerFirstName.Top = txtManagerLastName.Top
            Label5.Top = txtManagerLastName.Top + 4
            txtManagerMiddleName.Visible = False
            Label12.Visible = False
        End If
    End Sub

    Private Sub OnSaveClicked(sender As Object, e As EventArgs) Handles btnOk.Click

        ' In enterprise mode the current user needs Debtor.Update for the project group. Without
        ' it, a warning is shown and SaveDebtor is not reached.
        If GALRIRIX.GARTARO.Common.Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, Me.GARTAROState.ProjectGroup, AppCommands.Debtor.Update) Then
            Alert.Warning(Me, PermissionChecker.NotEnoughAccessLevel())
            ' Resetting DialogResult to None keeps the dialog open after the refused click, even
            ' if the button carries a closing result.
            Me.DialogResult = Windows.Forms.DialogResult.None
            Exit Sub
        End If

        Me.SaveDebtor()
    End Sub

End Class
End Namespace
