' Saves the debtor edited in this form and holds the form's smaller helpers. SaveDebtor reads the
' controls and asks the user to confirm when another debtor with the same name and INN exists. It
' then writes every field into the single row _deptorDataSet.Deptor(0) and either creates the
' debtor together with its account rows or updates it. Afterwards it refreshes PhysicalModel and
' renames procedure folders when the name changed. HasChanges picks the physical-person fields or
' the organisation fields throughout, and the other helpers serve the physical-props comparison,
' bank account statuses, the fact address, the IFNS picker and the workers' dismissal date.
Imports GARTARO.Domain.Debtor.BankAccount
Imports Interop.Datamart
Imports Newtonsoft.Json
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Domain.Debtor
Imports GALRIRIX.GARTARO.FM
Imports GALRIRIX.GARTARO.Reports.BO
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Debtors
Imports System.Web.Script.Serialization

Namespace CreditorClaims
Partial Public Class DebtorPropertiesForm
	Inherits Form
	Implements IExternalDebtor

	''' <summary>
	''' Failure or refusal is signalled by setting DialogResult to None so the dialog stays open. On
	''' success DialogResult is left untouched.
	''' </summary>
	Private Sub SaveDebtor()
		Cursor = Cursors.WaitCursor
		Dim debtorName As String = String.Empty
		If HasChanges Then
			' With last name "Ivanov", first name "Ivan" and an empty middle name, the format
			' gives "Ivanov Ivan " and the second Trim leaves "Ivanov Ivan".
			debtorName = String.Format("{0} {1} {2}", tbPhysicalLastName.Text.Trim(), tbPhysicalFirstName.Text.Trim(), tbPhysicalMiddlename.Text.Trim())
			debtorName = debtorName.Trim()
		Else
			debtorName = txtName.Text.Trim()
		End If

		Try
			' check the need to create with exists by name and INN
			If IsLoaded Then
				' A new debtor counts against the licence's limit of the manager's debtors.
				If Not ProcedureSelectionForm.IsCheckLicenzeLimit(DebtorId) Then
					Alert.Warning(Me, ProcedureSelectionForm.LicenceLimitWarning)
					Me.DialogResult = DialogResult.None
					Return
				End If
				' check exists by name and INN
				Dim foundByInn As DeptorDS = DeptorBO.GetByNameByInn(DebtorId, debtorName, If(HasChanges, tbPhysicalINN.Text.Trim(), txtINN.Text.Trim()), Nothing)
				If foundByInn.Deptor.Count > 0 Then
					If Not Alert.YesNo(Me, DeptorBO.PrepareMessage(foundByInn, debtorName) + vbCrLf + "Создать новое предприятие?") Then
						Me.DialogResult = DialogResult.None
						Return
					End If
				End If
			Else
				' when update compare with previous name
				If debtorName <> _deptorDataSet.Deptor(0).name Then
					Dim foundOthers As DeptorDS = DeptorBO.GetByNameByInn(DebtorId, debtorName, If(HasChanges, tbPhysicalINN.Text.Trim(), txtINN.Text.Trim()), DebtorAccountId)
					If foundOthers.Deptor.Count > 0 Then
						If Not Alert.YesNo(Me, DeptorBO.PrepareMessage(foundOthers, debtorName) + vbCrLf + String.Format("Изменить название {0}?", IIf(HasChanges, "гражданина", "предприятия"))) Then
							Me.DialogResult = DialogResult.None
							Return
						End If
					End If
				End If
			End If

			' The first non-deleted account row whose is_active is null or true is chosen, so a
			' null flag counts as active. Its account and contact go onto the debtor row, and
			' without one both are written empty.
			Dim activeAccount As DeptorAccountDS.DeptorAccountRow = Nothing
			For Each accountRow As DeptorAccountDS.DeptorAccountRow In DebtorAccountData.DeptorAccount
				If accountRow.RowState <> DataRowState.Deleted AndAlso (accountRow.Isis_activeNull OrElse accountRow.is_active) Then
					activeAccount = accountRow
					Exit For
				End If
			Next

			Dim deptorRow As DeptorDS.DeptorRow = _deptorDataSet.Deptor(0)
			' The stored name is captured before the row is overwritten; it is compared with
			' debtorName at the end to decide on renaming procedure folders.
			Dim old_name As String = deptorRow.name

			DBCommon.SetDbValue(deptorRow, "phone_code", ctlPhonePicker.PhoneCode, DBCommon.DBTypeEnum.DbString)
			DBCommon.SetDbValue(deptorRow, "phone", ctlPhonePicker.Phone, DBCommon.DBTypeEnum.DbString)
			DBCommon.SetDbValue(deptorRow, "fax", ctlPhonePicker.Fax, DBCommon.DBTypeEnum.DbString)
			DBCommon.SetDbValue(deptorRow, "celphone", ctlPhonePicker.CellPhone, DBCommon.DBTypeEnum.DbString)
			DBCommon.SetDbValue(deptorRow, "post_index", txtIndex.Text, DBCommon.DBTypeEnum.DbString)
			DBCommon.SetDbValue(deptorRow, "region1", cmbRegion.Text, DBCommon.DBTypeEnum.DbString)
			DBCommon.SetDbValue(deptorRow, "city", txtCity.Text, DBCommon.DBTypeEnum.DbString)
			DBCommon.SetDbValue(deptorRow, "a_address", txtAddress.Text, DBCommon.DBTypeEnum.DbString)

			' A region picked from the list wins. Otherwise id_region is cleared and the typed
			' text is looked up, and the code is stored only if it parses as an integer, e.g. "77"
			' gives 77 while a non-numeric code leaves the column null.
			If cmbRegion.SelectedIndex <> -1 Then
				DBCommon.SetDbValue(deptorRow, "id_region", CStr(cmbRegion.SelectedValue), DBCommon.DBTypeEnum.DbNumber)
			Else
				deptorRow.Setid_regionNull()
				Dim regionCode As String = RegionAddressHelper.CodeByRegion(cmbRegion.Text, False)
				If Not String.IsNullOrEmpty(regionCode) Then
					Dim regionId As Integer = -1
					If Integer.TryParse(regionCode, regionId) Then
						DBCommon.SetDbValue(deptorRow, "id_region", CStr(regionId), DBCommon.DBTypeEnum.DbNumber)
					End If
				End If
			End If

			DBCommon.SetDbValue(deptorRow, "post_index2", txtIndex2.Text, DBCommon.DBTypeEnum.DbString)
			DBCommon.SetDbValue(deptorRow, "region2", cmbRegion2.Text, DBCommon.DBTypeEnum.DbString)
			DBCommon.SetDbValue(deptorRow, "city2", txtCity2.Text, DBCommon.DBTypeEnum.DbString)
			DBCommon.SetDbValue(deptorRow, "a_address2", txtAddress2.Text, DBCommon.DBTypeEnum.DbString)

			' The fact address region follows the same rule as the registration region, writing
			' id_region_fact instead.
			If cmbRegion2.SelectedIndex <> -1 Then
				DBCommon.SetDbValue(deptorRow, "id_region_fact", CStr(cmbRegion2.SelectedValue), DBCommon.DBTypeEnum.DbNumber)
			Else
				deptorRow.Setid_region_factNull()
				Dim regionCode As String = RegionAddressHelper.CodeByRegion(cmbRegion2.Text, False)
				If Not String.IsNullOrEmpty(regionCode) Then
					Dim regionId As Integer = -1
					If Integer.TryParse(regionCode, regionId) Then
						DBCommon.SetDbValue(deptorRow, "id_region_fact", CStr(regionId), DBCommon.DBTypeEnum.DbNumber)
					End If
				End If
			End If

			If Not IsNothing(activeAccount) Then
				DBCommon.SetDbValue(deptorRow, "account", activeAccount.account, DBCommon.DBTypeEnum.DbString)
				DBCommon.SetDbValue(deptorRow, "account_contact_id", Util.FormatGuid(activeAccount.account_contact_id), DBCommon.DBTypeEnum.DbGuid)
			Else
				DBCommon.SetDbValue(deptorRow, "account", "", DBCommon.DBTypeEnum.DbString)
				DBCommon.SetDbValue(deptorRow, "account_contact_id", "", DBCommon.DBTypeEnum.DbGuid)
			End If

			DBCommon.SetDbValue(deptorRow, "fss_reg", txtRegFSS.Text.Trim(), DBCommon.DBTypeEnum.DbString)
			DBCommon.SetDbValue(deptorRow, "pfr_reg", txtRegPFR.Text.Trim(), DBCommon.DBTypeEnum.DbString)
			DBCommon.SetDbValue(deptorRow, "okved", txtOkved.Text.Trim(), DBCommon.DBTypeEnum.DbString)
			DBCommon.SetDbValue(deptorRow, "okpo", txtOkpo.Text.Trim(), DBCommon.DBTypeEnum.DbString)
			' Manager type is "1" when rbTypeFizlico is checked and "2" otherwise.
			DBCommon.SetDbValue(deptorRow, "manager_type", CStr(IIf(rbTypeFizlico.Checked, "1", "2")), DBCommon.DBTypeEnum.DbNumber)
			DBCommon.SetDbValue(deptorRow, "manager_middlename", txtManagerMiddleName.Text, DBCommon.DBTypeEnum.DbString)
			DBCommon.SetDbValue(deptorRow, "employer", txtEmployer.Text, DBCommon.DBTypeEnum.DbNumber)
			DBCommon.SetDbValue(deptorRow, "activity", txtActivity.Text, DBCommon.DBTypeEnum.DbString)
			If linkIFNS.Tag Is Nothing Then
				DBCommon.SetDbValue(deptorRow, "ifns_id", "", DBCommon.DBTypeEnum.DbGuid)
			Else
				DBCommon.SetDbValue(deptorRow, "ifns_id", Util.FormatGuid(CType(linkIFNS.Tag, Guid)), DBCommon.DBTypeEnum.DbGuid)
			End If
			DBCommon.SetDbValue(deptorRow, "egrulexclusionnumber", txtEGRULExclusionNumber.Text.Trim(), DBCommon.DBTypeEnum.DbString)
			' The masks' dates are read as the validation reads them (Mono's MaskedTextBox has no ValidateText).
			DBCommon.SetDbValue(deptorRow, "egrulexclusiondate", If(GALRIRIX.GARTARO.Common.Validation.ValidationContext.DateIsValid(mtbEGRULExclusionDate, False), mtbEGRULExclusionDate.Text, String.Empty), DBCommon.DBTypeEnum.DBDate)
			DBCommon.SetDbValue(deptorRow, "territoryfactor", txtTerritoryFactor.Text.Trim(), DBCommon.DBTypeEnum.DbCurrency)
			Dim securityLevel As DBCommon.SecurityLevels
			' Any exception while resolving the selected level name, e.g. an unknown name, falls
			' back to the Open level instead of aborting the save.
			Try
				securityLevel = DBCommon.SecurityLevelByName(CStr(cbSecurityLevels.SelectedItem))
			Catch
				securityLevel = DBCommon.SecurityLevels.Open
			End Try
			DBCommon.SetDbValue(deptorRow, "securitylevel", CInt(securityLevel).ToString(), DBCommon.DBTypeEnum.DbNumber)
			DBCommon.SetDbValue(deptorRow, "first_name", tbPhysicalFirstName.Text, DBCommon.DBTypeEnum.DbString)
			DBCommon.SetDbValue(deptorRow, "last_name", tbPhysicalLastName.Text, DBCommon.DBTypeEnum.DbString)
			DBCommon.SetDbValue(deptorRow, "middle_name", tbPhysicalMiddlename.Text, DBCommon.DBTypeEnum.DbString)
			DBCommon.SetDbValue(deptorRow, "sex", rbPhysicalMan.Checked.ToString(), DBCommon.DBTypeEnum.DbBoolean)
			DBCommon.SetDbValue(deptorRow, "is_employable", rbIsEmployable.Checked.ToString(), DBCommon.DBTypeEnum.DbBoolean)
			DBCommon.SetDbValue(deptorRow, "is_pensioner", rbIsPensioner.Checked.ToString(), DBCommon.DBTypeEnum.DbBoolean)
			Dim snils As String = Nothing
			' SNILS stays Nothing unless the mask is complete, so a partly typed number is not
			' stored.
			If mtbPhysicalSNILS.MaskCompleted Then
				snils = mtbPhysicalSNILS.Text
			End If

			DBCommon.SetDbValue(deptorRow, "snils", snils, DBCommon.DBTypeEnum.DbString)
			DBCommon.SetDbValue(deptorRow, "passport_series", lnkPassport.Passport.Serial, DBCommon.DBTypeEnum.DbString)
			DBCommon.SetDbValue(deptorRow, "passport_number", lnkPassport.Passport.Number, DBCommon.DBTypeEnum.DbString)
			DBCommon.SetDbValue(deptorRow, "passport_code", lnkPassport.Passport.GivenCode, DBCommon.DBTypeEnum.DbString)
			DBCommon.SetDbValue(deptorRow, "passport_given", lnkPassport.Passport.GivenBy, DBCommon.DBTypeEnum.DbString)
			' The passport date is written as a short date string in the current culture, or as an
			' empty string when there is no date.
			DBCommon.SetDbValue(deptorRow, "passport_date", If(lnkPassport.Passport.GivenDate.HasValue, lnkPassport.Passport.GivenDate.GetValueOrDefault().ToShortDateString(), String.Empty), DBCommon.DBTypeEnum.DBDate)
			DBCommon.SetDbValue(deptorRow, "date_birth", If(GALRIRIX.GARTARO.Common.Validation.ValidationContext.DateIsValid(mtbPhysicalDateBirth, False), mtbPhysicalDateBirth.Text, String.Empty), DBCommon.DBTypeEnum.DBDate)
			DBCommon.SetDbValue(deptorRow, "place_birth", tbPhysicalPlaceBirth.Text, DBCommon.DBTypeEnum.DbString)
			DBCommon.SetDbValue(deptorRow, "email", ctlPhonePicker.Email, DBCommon.DBTypeEnum.DbString)
			' Previous names and passports are stored as JSON text from JavaScriptSerializer,
			' while the physical props below are read back with Newtonsoft.
			Dim previousFioJson As String = New JavaScriptSerializer().Serialize(CollectPreviousFios())
			DBCommon.SetDbValue(deptorRow, "previous_fio_list", previousFioJson, DBCommon.DBTypeEnum.DbString)
			Dim previousPassportJson As String = New JavaScriptSerializer().Serialize(CollectPreviousPassports())
			DBCommon.SetDbValue(deptorRow, "previous_passport_info", previousPassportJson, DBCommon.DBTypeEnum.DbString)

			' With HasChanges the name comes from the person's name parts and kpp is not written.
			' Otherwise name, fullname and kpp come from the organisation fields, and
			' manager_lastname is kept only for the rbTypeFizlico type.
			If HasChanges Then
				DBCommon.SetDbValue(deptorRow, "category", "Физическое лицо", DBCommon.DBTypeEnum.DbString)
				' fullname is built from the row's first, middle and last name columns, so those
				' must have been written before this line.
				deptorRow.fullname = StringUtils.FullName(deptorRow.first_name, deptorRow.middle_name, deptorRow.last_name)
				deptorRow.name = deptorRow.fullname
				deptorRow.manager_firstname = txtManagerFirstName.Text
				DBCommon.SetDbValue(deptorRow, "manager_type", CStr(IIf(rbTypeFizlico.Checked, "1", "2")), DBCommon.DBTypeEnum.DbNumber)
				deptorRow.Setmanager_lastnameNull()
				DBCommon.SetDbValue(deptorRow, "inn", tbPhysicalINN.Text.Trim(), DBCommon.DBTypeEnum.DbString)
				DBCommon.SetDbValue(deptorRow, "ogrn", tbPhysicalOGRN.Text.Trim(), DBCommon.DBTypeEnum.DbString)

				DBCommon.SetDbValue(deptorRow, "json", UcPhysicalProps1.Content, DBCommon.DBTypeEnum.DbString)
			Else
				DBCommon.SetDbValue(deptorRow, "category", cmbCategory.Text, DBCommon.DBTypeEnum.DbString)
				DBCommon.SetDbValue(deptorRow, "kpp", KppBox2.Text.Trim(), DBCommon.DBTypeEnum.DbString)
				DBCommon.SetDbValue(deptorRow, "inn", txtINN.Text.Trim(), DBCommon.DBTypeEnum.DbString)
				DBCommon.SetDbValue(deptorRow, "ogrn", txtOgrn.Text.Trim(), DBCommon.DBTypeEnum.DbString)
				DBCommon.SetDbValue(deptorRow, "name", txtName.Text.Trim(), DBCommon.DBTypeEnum.DbString)
				DBCommon.SetDbValue(deptorRow, "fullname", txtFullName.Text.Trim(), DBCommon.DBTypeEnum.DbString)
				If rbTypeFizlico.Checked Then
					DBCommon.SetDbValue(deptorRow, "manager_firstname", txtManagerFirstName.Text, DBCommon.DBTypeEnum.DbString)
					DBCommon.SetDbValue(deptorRow, "manager_lastname", txtManagerLastName.Text, DBCommon.DBTypeEnum.DbString)
				Else
					DBCommon.SetDbValue(deptorRow, "manager_firstname", txtManagerFirstName.Text, DBCommon.DBTypeEnum.DbString)
					deptorRow.Setmanager_lastnameNull()
				End If
			End If

			' Create returns the new id. Live account rows are re-pointed to it so they belong to
			' the new debtor, and stored with it; deleted rows are left alone.
			If IsLoaded Then
				' manager_id is set only when creating, tying the new debtor to the current
				' manager.
				deptorRow.manager_id = GartaroState.Manager_ID
				Dim newDeptorId As Guid = DeptorBO.Create(_deptorDataSet)
				For Each accountRow As DeptorAccountDS.DeptorAccountRow In DebtorAccountData.DeptorAccount
					If accountRow.RowState <> DataRowState.Deleted Then
						accountRow.deptor_id = newDeptorId
					End If
				Next
				DeptorAccountBO.UpdateAll(DebtorAccountData)
			Else
				' Update saves only the debtor data set. Account rows are stored only on the
				' create path.
				DeptorBO.Update(_deptorDataSet)
			End If

			If HasChanges Then
				' PhysicalModel is refreshed from the saved content, so later
				' IsPhysicalModelChanged calls compare against what was just stored.
				PhysicalModel = JsonConvert.DeserializeObject(Of DebtorPhysicalModel)(UcPhysicalProps1.Content)
			End If

			' The names are compared in normalized form, so names whose normalized forms match
			' cause no rename. The new folder path uses deptorRow.name, which on the organisation
			' path is the trimmed txtName.
			If Util.NormalizeFileName(old_name) <> Util.NormalizeFileName(debtorName) Then
				' Each procedure linked to this debtor has its folder moved from the old-name path
				' to the new-name path.
				Dim mpDS As ManagerProcedureDS = ManagerProcedureBO.GetByDeptorId(deptorRow.deptor_id, CType(Nothing, IDbTransaction))
				For Each procedureRow As ManagerProcedureDS.ManagerProcedureRow In mpDS.ManagerProcedure
					Dim oldProcPath As String = CommonFM.GetProcFolderPathByNameDeptor(procedureRow.manager_id, old_name, procedureRow.procedure_id)
					Dim newProcPath As String = CommonFM.GetProcFolderPathByNameDeptor(procedureRow.manager_id, deptorRow.name, procedureRow.procedure_id)
					FileStorageBO.RenameProcedureFolder(oldProcPath, newProcPath)
				Next
			End If
			Return
		Catch ex As Exception
			Alert.ShowErrorBox(ex)
			Me.DialogResult = DialogResult.None
		Finally
			' Finally restores the cursor also for the early Returns inside the Try.
			Cursor = Cursors.Default
		End Try

	End Sub

	''' <summary>
	''' Only spouses, dependents and incomes are compared: first by count, then element by element
	''' with Equals in order, so reordering counts as a change. The first difference returns True,
	''' and PhysicalModel must already be set.
	''' </summary>
	Private Function IsPhysicalModelChanged() As Boolean
		Dim currentModel As DebtorPhysicalModel = JsonConvert.DeserializeObject(Of DebtorPhysicalModel)(UcPhysicalProps1.Content)

		If PhysicalModel.spouses.Count = currentModel.spouses.Count Then
			For i As Integer = 0 To PhysicalModel.spouses.Count - 1
				If Not PhysicalModel.spouses(i).Equals(currentModel.spouses(i)) Then
					Return True
				End If
			Next
		Else
			Return True
		End If

		If PhysicalModel.dependents.Count = currentModel.dependents.Count Then
			For i As Integer = 0 To PhysicalModel.dependents.Count - 1
				If Not PhysicalModel.dependents(i).Equals(currentModel.dependents(i)) Then
					Return True
				End If
			Next
		Else
			Return True
		End If

		If PhysicalModel.incomes.Count = currentModel.incomes.Count Then
			For i As Integer = 0 To PhysicalModel.incomes.Count - 1
				If Not PhysicalModel.incomes(i).Equals(currentModel.incomes(i)) Then
					Return True
				End If
			Next
		Else
			Return True
		End If

		Return False
	End Function

	' Print
	Private Sub OnPrintReportClicked(sender As Object, e As EventArgs) Handles btnPrint.Click
		ReportBO.PrintDeptor(DebtorAccountId)
		' After the print request, a Datamart statistic section is sent through the main menu
		' controller.
		CType(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(CType(111, DMStatisticSections))
	End Sub

	''' <summary>
	''' False (no mismatch) only for the three status and flag pairs: "Открыт" with neither flag,
	''' "Заблокирован" with only is_blocked, and "Закрыт" with only is_close. Any other status text,
	''' or a row with both flags set, gives True.
	''' </summary>
	Private Function IsBankAccountStatusMismatch(bankAccount As DebtorBankAccount, accountRow As DeptorAccountDS.DeptorAccountRow) As Boolean
		If bankAccount.BankAccountStatus = "Открыт" AndAlso (Not accountRow.is_close) AndAlso (Not accountRow.is_blocked) Then
			Return False
		ElseIf bankAccount.BankAccountStatus = "Заблокирован" AndAlso (Not accountRow.is_close) AndAlso (accountRow.is_blocked) Then
			Return False
		ElseIf bankAccount.BankAccountStatus = "Закрыт" AndAlso (accountRow.is_close) AndAlso (Not accountRow.is_blocked) Then
			Return False
		Else
			Return True
		End If
	End Function

	Private Sub ShowAccountStatusChangedInfo(accountRow As DeptorAccountDS.DeptorAccountRow)
		' The notice appears only when bank cards exist for this account number under the current
		' DebtorAccountId.
		Dim bankCards As DebtorBankCardDS = DebtorBankCardBO.GetByAccountNumber(accountRow.account, DebtorAccountId)
		If bankCards.DebtorBankCard.Count <> 0 Then
			Alert.Info(Me, "Статус банковского счета был изменен." + vbCrLf + "Для изменения состояния карт, привязанных к данному счету, перейдите к списку банковских карт должника.")
		End If
	End Sub

	''' <summary>
	''' Скопировать адрес регистрации в адрес в чек боксе
	''' </summary>
	Private Sub OnCopyAddressCheckedChanged(sender As Object, e As EventArgs) Handles chbCopy.CheckedChanged
		' Checking locks the fact address fields and fills them from the registration address.
		' Unchecking unlocks them but keeps the copied values.
		txtIndex2.ReadOnly = chbCopy.Checked
		If chbCopy.Checked Then
			txtIndex2.BackColor = SystemColors.Control
		Else
			txtIndex2.BackColor = SystemColors.Window
		End If
		cmbRegion2.Enabled = Not chbCopy.Checked
		txtCity2.ReadOnly = chbCopy.Checked
		txtAddress2.ReadOnly = chbCopy.Checked
		If chbCopy.Checked Then
			CopyRegistrationAddress()
		End If
	End Sub

	Private Sub CopyRegistrationAddress()
		' The copy is a one-time snapshot; later edits to the registration address are not
		' mirrored.
		txtIndex2.Text = txtIndex.Text
		cmbRegion2.Text = cmbRegion.Text
		txtCity2.Text = txtCity.Text
		txtAddress2.Text = txtAddress.Text
	End Sub

	Private Function IsFactAddressSameAsRegistration() As Boolean
		' The texts are compared exactly, so case or spacing differences count as different. All
		' four comparisons are always evaluated.
		Return txtIndex2.Text = txtIndex.Text And cmbRegion2.Text = cmbRegion.Text And txtCity2.Text = txtCity.Text And txtAddress2.Text = txtAddress.Text
	End Function


	''' <summary>
	''' Выбран контакт
	''' </summary>
	Private Sub SetIfnsLink(sender As UCObjectPicker, row As DataRow) Handles linkIFNS.Selected
		Dim contactRow As ContactDS.ContactRow = CType(row, ContactDS.ContactRow)
		linkIFNS.txtText.Text = contactRow.lastname
		' The contact id kept in Tag is read back as a Guid by SaveDebtor for ifns_id. An empty
		' Tag saves an empty value.
		linkIFNS.Tag = contactRow.contact_id
	End Sub

	Private Sub OnIfnsLinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles llDeptorWorker.LinkClicked
		' After the modal workers dialog closes, only date_dismissal_workers is re-read from the
		' database into the in-memory row, so other unsaved edits on the row survive. A null in
		' the database clears the local value.
		Dim workersForm As New Global.C.ArbitrMainForm(DebtorAccountId, ProjectGroupId)
		workersForm.ShowDialog()
		If _deptorDataSet.Deptor.Count > 0 Then
			Dim reloaded As DeptorDS = DeptorBO.GetById(_deptorDataSet.Deptor(0).deptor_id)
			If reloaded.Deptor.Count > 0 Then
				If Not reloaded.Deptor(0).Isdate_dismissal_workersNull Then
					_deptorDataSet.Deptor(0).date_dismissal_workers = reloaded.Deptor(0).date_dismissal_workers
				Else
					If Not _deptorDataSet.Deptor(0).Isdate_dismissal_workersNull Then
						_deptorDataSet.Deptor(0).Setdate_dismissal_workersNull()
					End If
				End If
			End If
		End If
	End Sub

	''' <summary>
	''' One handler serves both buttons and forces exactly one of them checked, with Man taking
	''' priority when it is checked.
	''' </summary>
	Private Sub OnPhysicalGenderChanged(sender As Object, e As EventArgs) Handles rbPhysicalWoman.CheckedChanged, rbPhysicalMan.CheckedChanged
		If rbPhysicalMan.Checked Then
			rbPhysicalWoman.Checked = False
			rbPhysicalMan.Checked = True
		Else
			rbPhysicalMan.Checked = False
			rbPhysicalWoman.Checked = True
		End If
	End Sub

End Class
End Namespace
