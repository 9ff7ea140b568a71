' Saves a creditor claim form and handles its toolbar commands. On save, SaveClaimFields copies
' the form into the claim row and can first record a change log from BuildChangeLog.
' CalculateBuildingTotals recomputes the running totals of the claim's construction object into
' form fields, and SaveBuildingTotals must run after it because it writes those fields back.
' EnsureCreditorRegistry links the claim to a registry row, and SaveCreditorContact creates or
' updates the creditor contact. Toolbar clicks pass the button tag string to ExecuteCommand, which
' is gated by IsCommandEnabled using the selection count that UpdateButtonStates stores.
Option Explicit On

Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO

Imports GARTARO.UserPermission

Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.UIBase.Lookup
Imports GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Creditor

Namespace CreditorClaims

Partial Public Class CreditorClaimForm
    Inherits Form
    Implements IExternalCreditor

#Region "private methods"
    ''' <summary>
    ''' Compares the stored claim row with the current form values and returns one text that
    ''' describes every difference, with each part after the first joined by ", ". Each detected
    ''' difference also sets _isInitialized to True. For example, a stored building_sum of 100 and a
    ''' form value of "150" append both amounts formatted by Util.FormatCurrency.
    ''' </summary>
    Private Function BuildChangeLog(ByVal claim As CreditorRegistryDS.CreditorClaimRow, ByVal reason As String) As String
        Dim s As String = String.Empty

        ' The log starts either with the unchanged creditor name or with an old-to-new creditor
        ' phrase.
        If claim._name.Equals(linkCreditor.txtText.Text) Then
            s += "Требование кредитора " & claim._name
        Else
            s += "Изменили кредитора: " & claim._name _
                & " на " & linkCreditor.txtText.Text

            _isInitialized = True
        End If

        If Not _includeReason.Equals(linkBuilding.ComboBox.Text) Then
            s += ", изменили объект строительства с """ & _includeReason _
                & """ на """ & linkBuilding.ComboBox.Text & """"

            _isInitialized = True
        End If

        ' CDbl throws on empty or non-numeric text, so both sum fields must hold numbers before
        ' this is called.
        Dim buildingSum As Double = CDbl(txtBuildingSum.Text)
        If Convert.ToDouble(claim.building_sum) <> buildingSum Then
            s += ", изменили сумму, уплаченную застройщику: " & Util.FormatCurrency(claim.building_sum) _
                & " на " & Util.FormatCurrency(buildingSum)
            _isInitialized = True
        End If

        Dim buildingRest As Double = CDbl(txtBuildingRest.Text)
        If Convert.ToDouble(claim.building_rest) <> buildingRest Then
            s += ", изменили размер неисполненных обязательств: " & Util.FormatCurrency(claim.building_rest) _
                & " на " & Util.FormatCurrency(buildingRest)
            _isInitialized = True
        End If

        If Not claim.building_info.Equals(txtBuildingInfo.Text) Then
            s += ", изменили сведения о помещении: " & claim.building_info _
            & " на " & txtBuildingInfo.Text

            _isInitialized = True
        End If

        If Not claim.reason.Equals(reason) Then
            s += ", изменили основание включения: " & claim.reason _
            & " на " & reason

            _isInitialized = True
        End If

        ' When no inclusion date is stored, a change is logged only if the form holds a valid
        ' date. Otherwise the stored short date string is compared as text, so a different display
        ' format also counts as a change.
        If claim.Isdate_inNull Then
            If Validation.ValidationContext.DateIsValid(txtDateIn, False) Then
                s += ", изменили дату включения на " & txtDateIn.Text
                _isInitialized = True
            End If
        Else
            If Not claim.date_in.ToShortDateString.Equals(txtDateIn.Text) Then
                s += ", изменили дату включения: " & claim.date_in.ToShortDateString _
                    & " на " & txtDateIn.Text

                _isInitialized = True
            End If
        End If

        If Not claim.exclude_reason.Equals(txtExcludeReason.Text) Then
            s += ", изменили основание исключения: " & claim.exclude_reason _
            & " на " & txtExcludeReason.Text

            _isInitialized = True
        End If

        If claim.Isexclude_dateNull Then
            If Validation.ValidationContext.DateIsValid(txtExcludeDate, False) Then
                s += ", изменили дату исключения на " & txtExcludeDate.Text
                _isInitialized = True
            End If
        Else
            If Not claim.exclude_date.ToShortDateString.Equals(txtExcludeDate.Text) Then
                s += ", изменили дату исключения: " & claim.exclude_date.ToShortDateString _
                    & " на " & txtExcludeDate.Text

                _isInitialized = True
            End If
        End If

        Return s
    End Function

    ''' <summary>
    ''' Recomputes the totals of the selected construction object only for a new claim or a root,
    ''' non-archive claim. Example: the object holds 1000/400 and the stored included claim holds
    ''' 200/100 with no exclude date. Both stay on the same object, so the base becomes 800/300.
    ''' Checking include but not exclude with 250 and 150 on the form gives 1050/450 in
    ''' _buildingSumValue and _buildingRestValue.
    ''' </summary>
    Private Sub CalculateBuildingTotals()
        Dim needProcessIsExcludeChanged As Boolean = _
             _originalDataSet IsNot Nothing _
             AndAlso _originalDataSet.CreditorClaim.Count > 0

        Dim isExcludeChanged As Boolean = False

        Dim beforeBuildingSum, beforeBuildingRest As Decimal

        beforeBuildingSum = 0
        beforeBuildingRest = 0

        If needProcessIsExcludeChanged Then
            Dim dr As CreditorRegistryDS.CreditorClaimRow = _originalDataSet.CreditorClaim(0)

            ' A claim whose claim_id equals its root_id and is not archived is the editable head
            ' record, the same test CanEditClaim uses.
            isExcludeChanged = dr.claim_id = dr.root_id AndAlso _
                               Not dr.is_archive

            ' так как при исключении сумма и сумма неисполнения обнуляются
            If Not IsNew AndAlso dr.include AndAlso dr.Isexclude_dateNull Then
                ' Null stored amounts count as 0 so they subtract nothing from the object totals.
                beforeBuildingSum = If(dr.Isbuilding_sumNull, 0, dr.building_sum)
                beforeBuildingRest = If(dr.Isbuilding_restNull, 0, dr.building_rest)
            End If
        End If

        If IsNew OrElse isExcludeChanged Then
            Dim sum As Decimal = 0
            Dim rest As Decimal = 0

            Dim buildingId As Guid = GetBuildingId()

            Dim buildingData As BuildingDS = BuildingBO.GetById(buildingId)

            ' If the object is not found, sum and rest stay 0 and only the form amounts are added.
            If buildingData.Building.Count > 0 Then
                Dim buildRow As BuildingDS.BuildingRow = buildingData.Building(0)

                sum = buildRow.building_sum
                rest = buildRow.building_rest

                If Not IsNew AndAlso buildingId = _buildingId Then
                    sum = sum - beforeBuildingSum
                    rest = rest - beforeBuildingRest
                End If
            End If

            ' When the claim moves to another object, the previous object's totals drop this
            ' claim's old amounts. They are kept in _previousSum and _previousRest for
            ' SaveBuildingTotals.
            If Not IsNew AndAlso Not buildingId = _buildingId Then
                ' получим сумму по предыдущему объекту строительства
                Dim ds As BuildingDS = BuildingBO.GetById(_buildingId)
                If ds.Building.Count > 0 Then
                    Dim dr As BuildingDS.BuildingRow = ds.Building(0)

                    _previousSum = dr.building_sum
                    _previousRest = dr.building_rest

                    _previousSum -= beforeBuildingSum
                    _previousRest -= beforeBuildingRest
                End If
            End If

            ' Excluded or not-included claims add nothing, so their amounts leave the object
            ' totals.
            If cbInclude.Checked AndAlso Not cbExclude.Checked Then
                If Not String.IsNullOrEmpty(txtBuildingSum.Text) Then
                    sum += CDbl(txtBuildingSum.Text)
                End If

                If Not String.IsNullOrEmpty(txtBuildingRest.Text) Then
                    rest += CDbl(txtBuildingRest.Text)
                End If
            End If

            _buildingSumValue = sum
            _buildingRestValue = rest
        End If
    End Sub

    ''' <summary>
    ''' Returns True for a new claim, or when the first original claim row is a root record that is
    ''' not archived. With no original rows, result keeps its default False.
    ''' </summary>
    Private Function CanEditClaim() As Boolean
        Dim result As Boolean

        If _originalDataSet IsNot Nothing AndAlso _originalDataSet.CreditorClaim.Count > 0 Then
            Dim dr As CreditorRegistryDS.CreditorClaimRow = _originalDataSet.CreditorClaim(0)

            result = dr.claim_id = dr.root_id AndAlso Not dr.is_archive
        End If

        Return result OrElse IsNew
    End Function

    ' обновление сумм объекта строительства
    Private Sub SaveBuildingTotals(ByVal isBuildingIdChanged As Boolean)
        ' Requires CalculateBuildingTotals to have run first, since this writes its stored fields.
        ' Building(0) throws if the object no longer exists; that error is wrapped with the outer
        ' message.
        Try
            ' обновляем текущий объект строительства
            Dim ds As BuildingDS = BuildingBO.GetById(GetBuildingId())

            Dim dr As BuildingDS.BuildingRow = ds.Building(0)
            dr.building_sum = _buildingSumValue
            dr.building_rest = _buildingRestValue

            BuildingBO.Update(ds)

            ' The current object is updated before the previous one, so a failure here leaves the
            ' current object's new totals already sent. The inner wrapped exception is caught and
            ' wrapped again by the outer handler.
            Try
                ' обновляем предыдущий объект строительства
                If isBuildingIdChanged Then
                    Dim ds1 As BuildingDS = BuildingBO.GetById(_buildingId)

                    Dim dr1 As BuildingDS.BuildingRow = ds1.Building(0)
                    dr1.building_sum = _previousSum
                    dr1.building_rest = _previousRest

                    BuildingBO.Update(ds1)
                End If
            Catch ex As Exception
                Throw New Exception("Ошибка при обновлении общих сумм по предыдущему объекту строительства", ex)
            End Try
        Catch ex As Exception
            Throw New Exception("Ошибка при обновлении общих сумм по объекту строительства", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Copies form fields into the claim row. The change log is built first because BuildChangeLog
    ''' compares the row's old values with the form, and those values are overwritten below. The log
    ''' is only built for an existing claim, with no pending changes flagged, and when the logging
    ''' setting is on.
    ''' </summary>
    Private Sub SaveClaimFields(ByVal claim As CreditorRegistryDS.CreditorClaimRow, _
                                ByVal unusedFlag As Boolean, ByVal reason As String, _
                                ByVal updateAddedTime As Boolean)

        If Not IsNew AndAlso Not _hasChanges AndAlso _
            Settings.Instance.ASaveLog Then

            _logDetails = BuildChangeLog(claim, reason)

        End If

        DBCommon.SetDbValue(claim, "claim_no", txtClaimNo.Text, DBCommon.DBTypeEnum.nvarchar)
        claim.include = cbInclude.Checked

        DBCommon.SetDbValue(claim, "date_in", txtDateIn.Text, DBCommon.DBTypeEnum.datetime)
        DBCommon.SetDbValue(claim, "reason", reason, DBCommon.DBTypeEnum.ntext)


        DBCommon.SetDbValue(claim, "building_sum", txtBuildingSum.Text, DBCommon.DBTypeEnum.money)
        DBCommon.SetDbValue(claim, "building_rest", txtBuildingRest.Text, DBCommon.DBTypeEnum.money)
        DBCommon.SetDbValue(claim, "building_info", txtBuildingInfo.Text, DBCommon.DBTypeEnum.ntext)

        ' A claim that is not included gets no line number. When chkCreateArch is checked, the
        ' next line number field is used instead of the current one.
        If claim.include Then
            If chkCreateArch.Checked Then
                DBCommon.SetDbValue(claim, "number_line", txtNumberLineNext.Text, DBCommon.DBTypeEnum.nvarchar)
            Else
                DBCommon.SetDbValue(claim, "number_line", txtNumberLine.Text, DBCommon.DBTypeEnum.nvarchar)
            End If
        Else
            claim.Setnumber_lineNull()
        End If

        ' Percentage rate and period are always cleared on save.
        claim.Setperc_rateNull()
        claim.Setperc_periodNull()

        DBCommon.SetDbValue(claim, "claim", txtClaim.Text, DBCommon.DBTypeEnum.ntext)
        DBCommon.SetDbValue(claim, "note", txtNote.Text, DBCommon.DBTypeEnum.ntext)
        DBCommon.SetDbValue(claim, "comment", txtComment.Text, DBCommon.DBTypeEnum.ntext)

        ' The added timestamp is set for new claims, or when the caller asks for it on an edit.
        If IsNew OrElse updateAddedTime Then
            claim.datetime_added = DateTime.Now.ToString
        End If

        ' Exclusion data is kept only on the first record of a chain (no root or root equals
        ' itself). Other rows, or an unchecked exclude box, have both exclusion fields cleared.
        If cbExclude.Checked AndAlso (claim.Isroot_idNull OrElse claim.root_id = claim.claim_id) Then        'только для 1-й записи
            DBCommon.SetDbValue(claim, "exclude_date", txtExcludeDate.Text, DBCommon.DBTypeEnum.datetime)
            DBCommon.SetDbValue(claim, "exclude_reason", txtExcludeReason.Text, DBCommon.DBTypeEnum.ntext)
        Else
            claim.Setexclude_dateNull()
            claim.Setexclude_reasonNull()
        End If
    End Sub

    ''' <summary>
    ''' сохранение кредитора
    ''' </summary>
    Private Sub SaveCreditorContact()
        ' Builds or updates the creditor contact from the form. linkCreditor.Tag must hold a GUID
        ' string, because New Guid throws otherwise. A found contact is updated. A new one is
        ' created only if no contact with the same full name, or then short name, exists, or if
        ' ResolveDuplicateContact returns False.
        LoadCreditorFromContent()

        If Not IsNothing(_creditor) Then
            Dim foundDS As ContactDS = ContactBO.GetById(New Guid(linkCreditor.Tag.ToString), Nothing)

            Dim regContactDr As ContactDS.ContactRow
            Dim ownerDS As New ContactDS

            'Если редактируем контрагента, то будет найден
            If foundDS.Contact.Count > 0 Then
                regContactDr = foundDS.Contact(0)
            Else
                regContactDr = ContactBO.NewContactRow(ownerDS)
            End If

            CreditorContactMapper.ApplyCreditor(regContactDr, _contactDetails, _creditor)

            Dim alertShow As Boolean = False

            If foundDS.Contact.Count = 0 Then
                Dim contactName As String = String.Empty
                If Not regContactDr.IsContactFullNameNull Then
                    contactName = regContactDr.ContactFullName
                End If

                Dim dsByName As ContactDS = ContactBO.ExistsByName(contactName, Guid.Empty)
                If dsByName.Contact.Count > 0 Then
                    ' ResolveDuplicateContact decides whether a clash stops the save. A True
                    ' result skips both creation and relinking below.
                    alertShow = ResolveDuplicateContact(dsByName, Nothing, "", "", regContactDr)
                Else
                    Dim datasetByShortName As ContactDS = ContactBO.ExistsByShortName(contactName, Guid.Empty)
                    If datasetByShortName.Contact.Count > 0 Then
                        alertShow = ResolveDuplicateContact(datasetByShortName, Nothing, "", "", regContactDr)
                    End If
                End If

                If Not alertShow Then
                    ' добавление
                    ownerDS.Contact.AddContactRow(regContactDr)
                    ContactBO.Create(ownerDS, Nothing)
                    ContactLogger.LogContact(regContactDr, "", _manProcId)
                End If
            Else
                ' изменение
                ContactBO.Update(foundDS, regContactDr, Guid.Empty, Nothing)
                ContactLogger.LogContact(regContactDr, "", _manProcId)
            End If

            ' The link shows the short name when present, otherwise the full name, and the claim
            ' row takes the contact id.
            If Not alertShow Then
                If (regContactDr.IsshortnameNull()) OrElse (String.IsNullOrEmpty(regContactDr.shortname)) Then
                    linkCreditor.SetValue(regContactDr.ContactFullName, regContactDr.contact_id)
                Else
                    linkCreditor.SetValue(regContactDr.shortname, regContactDr.contact_id)
                End If

                _claimDataSet.CreditorClaim(0)._contact_id = regContactDr.contact_id
            End If

            ' Runs even when a duplicate prevented creation.
            RefreshCreditorNumber()
        End If
    End Sub

    ''' <summary>
    ''' Finds or creates the registry row for this proceeding, contact and building, then points the
    ''' claim at it. registryDS is filled by reference and always ends with at least one row, which
    ''' the queue copy relies on.
    ''' </summary>
    Private Sub EnsureCreditorRegistry(ByVal claim As CreditorRegistryDS.CreditorClaimRow, _
                             ByVal contactId As Guid, ByVal buildId As Guid, _
                             ByRef registryDS As CreditorRegistryDS)

        CreditorRegistryBO.GetByCreditorForBuildings(_manProcId, contactId, buildId, registryDS, False, Nothing)

        If registryDS.CreditorRegistry.Count = 0 Then
            ' A new registry row gets a creditor number, and a line number only if the claim is
            ' included.
            Dim dr_reg As CreditorRegistryDS.CreditorRegistryRow = CreditorRegistryBO.NewCreditorRegistryRow(registryDS)

            dr_reg.creditor_no = CreditorRegistryBO.GetNextCreditorNumberForBuilding(_manProcId, contactId, buildId, Nothing)

            If cbInclude.Checked Then
                dr_reg.number_line = CreditorRegistryBO.GetNextNumberLine(_manProcId, _claimKind, _claimSubKind, buildId, Nothing)
            End If

            DBCommon.SetDbValue(dr_reg, "date_in", txtDateIn.Text, DBCommon.DBTypeEnum.datetime)

            dr_reg.contact_id = contactId
            dr_reg.queue = _claimKind
            dr_reg.part = _claimSubKind
            dr_reg.manproc_id = _manProcId
            dr_reg.building_id = buildId

            registryDS.CreditorRegistry.AddCreditorRegistryRow(dr_reg)
            claim.registry_id = dr_reg.registry_id
        Else
            Dim dr_reg As CreditorRegistryDS.CreditorRegistryRow = registryDS.CreditorRegistry(0)
            ' LoadDataRow with True copies the found row into the original data set as an
            ' unchanged row.
            _originalDataSet.CreditorRegistry.LoadDataRow(dr_reg.ItemArray, True)

            claim.registry_id = dr_reg.registry_id

            ' For an included claim the registry keeps the earliest inclusion date. With 10.03
            ' stored, a form date of 01.03 replaces it and 15.03 does not. Missing creditor or
            ' line numbers are generated.
            If cbInclude.Checked Then
                If dr_reg.Isdate_inNull Then
                    DBCommon.SetDbValue(dr_reg, "date_in", txtDateIn.Text, DBCommon.DBTypeEnum.datetime)
                Else
                    'если новая дата включения меньше существующей, то обновляем
                    Dim date_in As Date = Util.ParseDate(txtDateIn.Text, Util.DateFormat.Short)
                    If date_in < dr_reg.date_in Then
                        DBCommon.SetDbValue(dr_reg, "date_in", txtDateIn.Text, DBCommon.DBTypeEnum.datetime)
                    End If
                End If

                If dr_reg.Iscreditor_noNull OrElse String.IsNullOrEmpty(CType(dr_reg.creditor_no, String)) Then
                    dr_reg.creditor_no = CreditorRegistryBO.GetNextCreditorNumberForBuilding(_manProcId, contactId, buildId, Nothing)
                End If

                If dr_reg.Isnumber_lineNull OrElse String.IsNullOrEmpty(CType(dr_reg.number_line, String)) Then
                    dr_reg.number_line = CreditorRegistryBO.GetNextNumberLine(_manProcId, _claimKind, _claimSubKind, buildId, Nothing)
                End If
            End If
        End If

        ' The claim takes its queue from the registry row, whether new or found, and loses any
        ' claim reference.
        claim._queue = registryDS.CreditorRegistry(0).queue

        claim.Setclaim_ref_idNull()
    End Sub

    ''' <summary>
    ''' Both toolbars route through the button Tag string, so each tag must match a case in
    ''' ExecuteCommand.
    ''' </summary>
    Private Sub OnToolBarButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles ctlToolBar.ButtonClick, ctlCoOwnersToolbar.ButtonClick
        ExecuteCommand(CType(e.Button.Tag, String))
    End Sub

    ''' <summary>
    ''' ChangeRecord needs exactly one selected history row, DelRecord at least one, and every other
    ''' tag is always enabled. It reads _selectedIndex, which only UpdateButtonStates refreshes.
    ''' </summary>
    Private Function IsCommandEnabled(ByVal tagControl As String) As Boolean
        Dim oneSelected As Boolean = _selectedIndex > 0
        Dim onlyOneSelected As Boolean = _selectedIndex = 1
        Dim result As Boolean = True

        Select Case tagControl
            Case "ChangeRecord"
                result = onlyOneSelected
            Case "DelRecord"
                result = oneSelected
        End Select

        Return result
    End Function

    ''' <summary>
    ''' Refreshes the selection count first, because IsCommandEnabled depends on it. Co-owner
    ''' buttons are disabled for archived claims. This needs the claim data set to hold a row.
    ''' </summary>
    Private Sub UpdateButtonStates()
        _selectedIndex = CountSelectedRows(ctlHistoryGrid)

        Dim tb As ToolBarButton

        For Each tb In ctlToolBar.Buttons
            tb.Enabled = IsCommandEnabled(CType(tb.Tag, String))
        Next

        For Each tb In ctlCoOwnersToolbar.Buttons
            tb.Enabled = IsCommandEnabled(CType(tb.Tag, String))
        Next

        Dim isArchiveClaim As Boolean = _claimDataSet.CreditorClaim(0).is_archive

        btnDelCoOwner.Enabled = lstCoOwners.Items.Count > 0 AndAlso lstCoOwners.SelectedIndex > -1 AndAlso Not isArchiveClaim
        btnAddCoOwner.Enabled = Not isArchiveClaim
    End Sub

    ''' <summary>
    ''' Получить количество выделенных объектов в таблице
    ''' </summary>
    Private Function CountSelectedRows(ByVal gr As DataGrid) As Integer
        ' Counts highlighted rows. Errors from IsSelected are swallowed per row. With nothing
        ' highlighted but a current row, it returns 1. Example: five rows, none highlighted,
        ' cursor on row 2, gives 1, so ChangeRecord is enabled.
        Dim result As Integer

        If gr.DataSource IsNot Nothing Then
            Dim totalCount As Integer = Me.BindingContext(gr.DataSource).Count
            Dim tmpResult As Integer = 0

            For i As Integer = 0 To totalCount - 1
                Try
                    If gr.IsSelected(i) Then
                        tmpResult += 1
                    End If
                Catch
                End Try
            Next

            If tmpResult = 0 AndAlso gr.CurrentRowIndex >= 0 Then
                tmpResult = 1
            End If

            result = tmpResult
        Else
            result = 0
        End If

        Return result
    End Function

    ''' <summary>
    ''' Disabled commands return silently. Errors, including the NotSupportedException for an
    ''' unknown tag, are shown in an error box. Button states are refreshed afterwards in every
    ''' case.
    ''' </summary>
    Private Sub ExecuteCommand(ByVal toolbarTagAction As String)
        Try
            If Not IsCommandEnabled(toolbarTagAction) Then
                Return
            End If

            Select Case toolbarTagAction
                Case "AddRecord" : OpenRepaymentDialog(True)
                Case "ChangeRecord" : OpenRepaymentDialog(False)
                Case "DelRecord" : DeleteHistoryRecord()
                ' History is sorted by inclusion date, then line number, then history id.
                Case "Sort" : ApplySort(_claimDataSet.CreditorClaimHistory, String.Format("{0},{1},{2}", _
                                                        "date_in", _
                                                        "number_line", _
                                                        "hist_id"), False)
                Case "Refresh" : LoadClaimHistory()
                Case "AddCoOwner" : AddCoOwner()
                Case "DelCoOwner" : RemoveSelectedCoOwner()
                Case Else : Throw New NotSupportedException("Unknown command")
            End Select
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
        End Try

        UpdateButtonStates()
    End Sub

    ''' <summary>
    ''' For a new record, the enterprise permission check and the history-count rule must both pass,
    ''' and hist_id stays an empty Guid. For an edit, the first selected history row is used. The
    ''' history is reloaded only when the dialog returns OK.
    ''' </summary>
    Private Sub OpenRepaymentDialog(Optional ByVal addRecord As Boolean = False)
        Dim hist_id As System.Guid = Nothing

        If addRecord Then
            Try
                If Common.g_IsEnterprise Then
                    If Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(
                        GartaroState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
                        Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                        Exit Sub
                    End If
                End If
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                Alert.ShowErrorBox(ex)
                Exit Sub
            End Try

            If Not CreditorClaimHistoryBO.IsValidCreateHistory(_claimId, Nothing) Then
                Alert.Warning(Me, "Нельзя создавать больше одного погашения по требованию о передаче жилого помещения.")
                Exit Sub
            End If
        Else
            'Редактирование записи
            ' берется первая выбранная запись

            Dim showMsg As Boolean = True
            hist_id = GetSelectedClaimId(ctlHistoryGrid, showMsg)
        End If

        Dim ds As New AccountDS
        Dim f As New ClaimHistoryDialog(hist_id, _claimId, Nothing, ds, _manProcId, Guid.Empty)

        If f.ShowDialog = DialogResult.OK Then
            LoadClaimHistory()
        End If
    End Sub

    ''' <summary>
    ''' Deletes the selected history record after an enterprise permission check and a Yes answer,
    ''' then reloads the history.
    ''' </summary>
    Private Sub DeleteHistoryRecord()
        Try
            If Common.g_IsEnterprise Then
                If Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(
                    GartaroState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Delete) Then
                    Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                    Exit Sub
                End If
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Alert.ShowErrorBox(ex)
            Exit Sub
        End Try

        Dim showMsg As Boolean = True
        Dim obj As Guid = GetSelectedClaimId(ctlHistoryGrid, showMsg)
        Dim msg As String = "Вы действительно хотите удалить выделенную запись о погашении?"

        If Alert.YesNo(Me, msg) Then
            CreditorClaimHistoryBO.Delete(obj)

            LoadClaimHistory()
        End If
    End Sub

    ''' <summary>
    ''' Removes the selected co-owner after a permission check and confirmation. The id list and
    ''' list box are parallel by index, so the id is removed first, while SelectedIndex still points
    ''' at the right entry. AddCoOwner rejects duplicates, so Remove takes the matching id.
    ''' </summary>
    Private Sub RemoveSelectedCoOwner()
        ' спросить о удалении совладельца требования
        Dim msg As String

        Try
            If Common.g_IsEnterprise Then
                If Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(
                    GartaroState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Delete) Then
                    Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                    Exit Sub
                End If
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Alert.ShowErrorBox(ex)
            Exit Sub
        End Try

        msg = "Вы действительно хотите удалить совладельца требования?"

        If Alert.YesNo(Me, msg) Then
            _coOwnerIds.Remove(_coOwnerIds.Item(lstCoOwners.SelectedIndex))
            lstCoOwners.Items.RemoveAt(lstCoOwners.SelectedIndex)
        End If
    End Sub

    ''' <summary>
    ''' Deletes a single co-owner claim through the list-based delete. The cursor is restored on
    ''' success and failure, and errors are rethrown as BOException.
    ''' </summary>
    Private Sub DeleteCoOwnerClaim(ByVal claim As CreditorRegistryDS.CreditorClaimRow)
        Me.Cursor = Cursors.WaitCursor

        Try
            If claim IsNot Nothing Then
                Dim arl As New List(Of CreditorRegistryDS.CreditorClaimRow)

                arl.Add(claim)
                CreditorClaimBO.Delete(arl, _allowEditing)

                lstCoOwners.SelectedIndex = lstCoOwners.Items.Count - 1
            End If

            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            Throw New BOException("Ошибка при удалении совладельца", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Lets the user pick a contact and adds it as co-owner after an update-permission check. The
    ''' main creditor and existing co-owners are rejected. The name and id are appended in parallel.
    ''' </summary>
    Private Sub AddCoOwner()
        Try
            If Common.g_IsEnterprise Then
                If Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(
                    GartaroState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Update) Then
                    Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                    Exit Sub
                End If
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Alert.ShowErrorBox(ex)
            Exit Sub
        End Try

        Dim SEC As New StandartLookup.FormLookup(New LookupSettings("Выбор кредитора", _
                        LSuiteFilters.CreditorsAndContacts, TypeLookup.Classic))
        If SEC.ShowDialog() = DialogResult.OK AndAlso SEC.MyState.SelectItem IsNot Nothing Then
            Dim contact_id As Guid = New Guid(SEC.MyState.SelectItem(0).ToString)

            If contact_id = _claimDataSet.CreditorClaim(0)._contact_id _
                OrElse _coOwnerIds.Contains(contact_id) Then
                Alert.Info(Me, "Нельзя добавить контрагента, уже являющегося сокредитором требования!")
            Else
                Dim dr_cont As ContactDS.ContactRow = ContactBO.GetById(contact_id, Nothing).Contact(0)

                lstCoOwners.Items.Add(dr_cont.ContactFullName)
                _coOwnerIds.Add(contact_id)

                Dim claim As CreditorRegistryDS.CreditorClaimRow = _claimDataSet.CreditorClaim(0)

                ' A claim gets a new group id the first time a co-owner is added, if it had none.
                If claim.Isclaim_group_idNull Then
                    claim.claim_group_id = Guid.NewGuid
                End If

                ' Only the local variable is cleared; the row stays in the data set.
                claim = Nothing

                lstCoOwners.SelectedIndex = lstCoOwners.Items.Count - 1
            End If
        End If
    End Sub
#End Region
End Class
End Namespace
