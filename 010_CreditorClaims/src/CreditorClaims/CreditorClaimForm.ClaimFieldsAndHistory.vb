' Loads, shows, checks and saves a single creditor claim, and fills its history and co-owner tabs.
' InitializeClaimState has to run before PopulateClaimFields. It fills _claimDataSet and sets
' _isDirty, _isLoaded, _minDate and the exclusion fields, which PopulateClaimFields and
' ValidateClaimForm then read. For a claim that is not its own root, or is archived, those values
' come from the root claim or the previous group, not from the claim itself.
' EnsureRegistryAndAddClaim finds or creates the creditor's registry row for the building, then
' AddClaimToRegistry builds the claim from the form and saves the dataset. LoadClaimHistory fills
' the history table for one claim or a whole group, and the sort-menu methods reorder the grid's
' DataView by column header.
Imports System.Text.RegularExpressions
Imports GALRIRIX.GARTARO
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Common.Validation
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO

Namespace CreditorClaims
Partial Public Class CreditorClaimForm
    Inherits Form
    Implements WebForms.Interfaces.BrowsersExternal.Creditor.IExternalCreditor
#Region "Methods"

    ''' <summary>
    ''' Добавить в реестр
    ''' </summary>
    ''' <param name="contact_id">Идентификатор кредитора</param>
    ''' <param name="on_group">Задать группу требований</param>
    ''' <param name="group_id">Идентификатор группы требований</param>
    ''' <param name="prev_group_id">Идентификатор предыдущей группы требований</param>
    Private Sub EnsureRegistryAndAddClaim(ByVal contact_id As Guid, ByVal on_group As Boolean, Optional ByVal group_id As Guid = Nothing, Optional ByVal prev_group_id As Guid = Nothing)
        Dim buildingId As Guid = GetBuildingId()
        Dim registryDS As New CreditorRegistryDS()
        ' Loads any registry rows this creditor already has for the building in this procedure;
        ' only the first row found is used below.
        CreditorRegistryBO.GetByCreditorForBuildings(_manProcId, contact_id, buildingId, registryDS, False, Nothing)
        ' No registry row yet, so a new one is built. Its number_line is assigned only when the
        ' claim is to be included; otherwise it stays unset.
        If registryDS.CreditorRegistry.Count = 0 Then
            Dim currentRegistry As CreditorRegistryDS.CreditorRegistryRow = CreditorRegistryBO.NewCreditorRegistryRow(registryDS)
            currentRegistry.creditor_no = CreditorRegistryBO.GetNextCreditorNumberForBuilding(_manProcId, contact_id, buildingId, Nothing)
            If Me.cbInclude.Checked Then
                currentRegistry.number_line = CreditorRegistryBO.GetNextNumberLine(_manProcId, _claimKind, _claimSubKind, buildingId, Nothing)
            End If
            DBCommon.SetDbValue(currentRegistry, "date_in", Me.txtDateIn.Text, DBCommon.DBTypeEnum.Date)
            currentRegistry.contact_id = contact_id
            currentRegistry.queue = _claimKind
            currentRegistry.part = _claimSubKind
            currentRegistry.manproc_id = _manProcId
            currentRegistry.building_id = buildingId
            ' The new row is added to the table before AddClaimToRegistry, so the dataset later
            ' passed to Create holds both this registry row and the claim that points at its
            ' registry_id.
            registryDS.CreditorRegistry.AddCreditorRegistryRow(currentRegistry)
            AddClaimToRegistry(registryDS, contact_id, currentRegistry.registry_id, on_group, group_id, prev_group_id)
        Else
            ' The first existing registry row is reused, and its creditor number and line number
            ' are not recalculated here.
            AddClaimToRegistry(registryDS, contact_id, registryDS.CreditorRegistry(0).registry_id, on_group, group_id, prev_group_id)
        End If
    End Sub

    ''' <summary>
    ''' Добавляет требование кредитора в реестр.
    ''' </summary>
    ''' <param name="registryDS">Реестр кредиторов.</param>
    ''' <param name="creditor_id">Идентификатор кредитора.</param>
    ''' <param name="registry_id">Идентификатор реестра кредиторов для объекта строительства.</param>
    ''' <param name="on_group">Задать группу требований.</param>
    ''' <param name="group_id">Идентификатор группы требований.</param>
    ''' <param name="prev_group_id">Идентификатор предыдущей группы требований.</param>
    Private Sub AddClaimToRegistry(ByVal registryDS As CreditorRegistryDS, ByVal creditor_id As Guid, ByVal registry_id As Guid, ByVal on_group As Boolean, ByVal group_id As Guid, ByVal prev_group_id As Guid)
        ' Any failure is caught here and not rethrown. The error is shown and DialogResult is
        ' reset to None, which keeps a modal form open, and the caller carries on without knowing.
        Try
            ' Добавить в реестр
            Dim ccl As CreditorRegistryDS.CreditorClaimRow = CreditorClaimBO.NewCreditorClaimRow(registryDS)
            ' The row joins the table before its fields are set. claim_group_id first takes the
            ' group of the form's own claim and is overwritten below when on_group is set.
            registryDS.CreditorClaim.AddCreditorClaimRow(ccl)
            ccl.registry_id = registry_id
            ccl.claim_group_id = _claimDataSet.CreditorClaim(0).claim_group_id
            ccl._contact_id = creditor_id
            ' The reason text is the reverse of the parsing in PopulateClaimFields. When a
            ' creditor name is set, "АС " (with its trailing space) is replaced by that name.
            ' Because the text is trimmed first, an "АС" at the very end is not replaced. " от
            ' <date>" is appended only when txtDateIncludeReason holds a valid date.
            Dim sType_reason = IIf(Not String.IsNullOrEmpty(_creditorName), Me.cbReason.Text.Trim.Replace("АС ", _creditorName), Me.cbReason.Text).ToString & IIf(ValidationContext.DateIsValid(txtDateIncludeReason, False), " от " & Me.txtDateIncludeReason.Text, String.Empty).ToString
            SaveClaimFields(ccl, False, sType_reason, True)

            ' Group values are written after SaveClaimFields, so these are the ones that reach
            ' Create. Without on_group the claim keeps the form claim's group assigned above.
            If on_group Then
                ccl.claim_group_id = group_id
                ccl.prev_group_id = prev_group_id
            End If
            ' note is blanked on every claim added this way, whatever the form held.
            ccl.note = String.Empty

            CreditorClaimBO.Create(registryDS, String.Empty, Nothing)
        Catch ex As Exception
            DialogResult = DialogResult.None
            Alert.ShowErrorBox(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Получить ИД требования из текущей строки таблицы
    ''' </summary>
    Private Function GetSelectedClaimId(ByVal grid As DataGrid, ByRef is_root As Boolean) As Guid
        ' Moving the binding manager to CurrentRowIndex makes Current the DataRowView shown in
        ' that grid row, in the view's sorted order rather than the table's order.
        Dim gridBM As BindingManagerBase = BindingContext(grid.DataSource)
        Dim index As Integer = grid.CurrentRowIndex
        If index >= 0 Then
            gridBM.Position = index
            Dim drv As DataRowView = gridBM.Current
            ' Columns are read by position: column 0 is returned as the claim id, and is_root is
            ' True when it equals column 8, so the bound table must keep both columns where they
            ' are. With no current row, is_root is left as the caller passed it and Guid.Empty is
            ' returned.
            is_root = CType(drv(0), Guid) = CType(drv(8), Guid)
            Return CType(drv(0), Guid)
        Else
            Return Guid.Empty
        End If
    End Function

    ''' <summary>
    ''' Инициализация требования для добавления/редактирования
    ''' </summary>
    Private Sub InitializeClaimState()
        Dim claim As CreditorRegistryDS.CreditorClaimRow = Nothing
        ' New claim: a fresh row goes into _claimDataSet. With _hasChanges the row starts from the
        ' stored claim _claimId, taking its building fields, queue and part, plus the building and
        ' creditor from that claim's registry row.
        If Me.IsNew Then
            claim = CreditorClaimBO.NewCreditorClaimRow(_claimDataSet)
            'Если после базового при существующем кредиторе
            If _hasChanges Then
                Dim db_ds As New CreditorRegistryDS()
                CreditorClaimBO.GetById(_claimId, db_ds, Nothing)
                Dim cl = db_ds.CreditorClaim(0)
                CreditorClaimBO.CloneBuildingClaimFieldValue(cl, claim)
                Me._claimKind = claim._queue
                Me._claimSubKind = claim._part
                ' The registry row is loaded into the same temporary dataset, so
                ' CreditorRegistry(0) is the registry of the claim just cloned.
                CreditorRegistryBO.GetById(cl.registry_id, db_ds, Nothing)
                Dim r = db_ds.CreditorRegistry(0)
                claim.building_id = r.building_id
                _selectedContactId = r.contact_id
            Else
                ' A claim started from scratch is dated now and marked included by default.
                claim.date_in = Date.Now
                claim.include = True
            End If
            _claimDataSet.CreditorClaim.AddCreditorClaimRow(claim)
            ' Without a chosen creditor the tab set is rebuilt with the creditor tab first, then
            ' general and comment; every other tab is removed from the tab control.
            If _selectedContactId = Guid.Empty Then
                tabMain.Controls.Clear()
                tabMain.Controls.Add(tbpCreditor)
                tabMain.Controls.Add(tbpGeneral)
                tabMain.Controls.Add(tbpComment)
                tbpCreditor.TabIndex = 0
                tbpCreditor.Text = "Создание кредитора"
                tbpGeneral.TabIndex = 1
            End If
            ' Archive creation and the archive and exclude groups do not apply to a claim that is
            ' not yet saved.
            Me.chkCreateArch.Visible = False
            Me.chkCreateArch.Checked = False
            Me.txtComment.Text = String.Empty
            Me.grpArch.Visible = False
            Me.grpExclude.Visible = False
        Else
            ' Загрузить требование для истории
            CreditorClaimBO.GetById(_claimId, _originalDataSet, Nothing)
            ' Загрузить требование для режима редактирования
            CreditorClaimBO.GetById(_claimId, _claimDataSet, Nothing)
            claim = _claimDataSet.CreditorClaim(0)
            ' The _claimKind set here is what LoadClaimHistory checks; a zero queue leaves the
            ' history grid unfilled.
            Me._claimKind = claim._queue
            Me._claimSubKind = claim._part

            ' Creating an archive copy is offered only for a root claim (claim_id equals root_id)
            ' that is included and not itself archived. The creditor link follows the same rule
            ' and is also locked while _isArchived is set.
            Me.chkCreateArch.Visible = (claim.claim_id = claim.root_id) AndAlso claim.include AndAlso Not claim.is_archive

            Me.linkCreditor.Enabled = Me.chkCreateArch.Visible AndAlso Not _isArchived
        End If

        If Me.IsNew Then
            Me.Text = "Новое требование"
        Else
            Dim b As BuildingDS.BuildingRow = BuildingBO.GetByRegistry(claim.registry_id)
            Me.Text = "Требование по: " & b.name
        End If

        If Not IsNew Then
            ' A claim that is not its own root, or is archived, is a change record. _isDirty makes
            ' PopulateClaimFields take the exclusion values, and ValidateClaimForm take the date
            ' limit, from another claim instead of this one.
            If Not (claim.root_id = claim.claim_id) OrElse claim.is_archive Then
                _isDirty = True
                ' Archived grouped claims read those values from the claim in the previous group
                ' and keep the co-owner tab through _isLoaded; all others read them from their
                ' root claim.
                If claim.is_archive AndAlso Not claim.Isclaim_group_idNull Then
                    _isLoaded = True
                    LoadPrevGroupDates(claim.claim_group_id)
                Else
                    LoadClaimDatesById(claim.root_id)
                End If
                Me.Text += " (архивная запись — отметка о внесении изменений)"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads the source claim's limits into form state. A missing date_in becomes Date.MaxValue, so
    ''' the later ValidateDateMax check can never fail. _isValidated is True when that claim has an
    ''' exclude date. _excludeReasonText receives the exclude date as text and _noteText the
    ''' exclusion reason, which PopulateClaimFields puts into txtExcludeDate and txtExcludeReason.
    ''' </summary>
    Private Sub LoadClaimDatesById(ByVal claim_id As Guid)
        Dim db_ds As New CreditorRegistryDS
        CreditorClaimBO.GetById(claim_id, db_ds, Nothing)
        Dim ccloneRow = db_ds.CreditorClaim(0)

        If ccloneRow.Isdate_inNull Then
            _minDate = Date.MaxValue
        Else
            _minDate = ccloneRow.date_in
        End If
        _isValidated = (Not ccloneRow.Isexclude_dateNull)
        _excludeReasonText = DBCommon.StringDBValue(ccloneRow, "exclude_date", DBCommon.DBTypeEnum.Date)
        _noteText = DBCommon.StringDBValue(ccloneRow, "exclude_reason", DBCommon.DBTypeEnum.String)
    End Sub

    ''' <summary>
    ''' Sets the same fields with the same meaning as LoadClaimDatesById, but from the first claim
    ''' GetByPrevGroupId returns for the group.
    ''' </summary>
    Private Sub LoadPrevGroupDates(ByVal group_id As Guid)
        Dim prev_cloneDS As CreditorRegistryDS = CreditorClaimBO.GetByPrevGroupId(_manProcId, group_id, Nothing)
        Dim ccloneRow = prev_cloneDS.CreditorClaim(0)

        If ccloneRow.Isdate_inNull Then
            _minDate = Date.MaxValue
        Else
            _minDate = ccloneRow.date_in
        End If

        _isValidated = (Not ccloneRow.Isexclude_dateNull)
        _excludeReasonText = DBCommon.StringDBValue(ccloneRow, "exclude_date", DBCommon.DBTypeEnum.Date)
        _noteText = DBCommon.StringDBValue(ccloneRow, "exclude_reason", DBCommon.DBTypeEnum.String)
    End Sub

    ''' <summary>
    ''' Инициализация на вкладке Основное/Общее
    ''' </summary>
    Private Sub PopulateClaimFields()
        ' History is hidden for new claims and change records. Co-owners are hidden too, unless
        ' InitializeClaimState marked an archived grouped claim as _isLoaded.
        If IsNew OrElse _hasChanges OrElse _isDirty Then
            tabMain.TabPages.Remove(tbpHistory)
            If Not _isLoaded Then
                tabMain.TabPages.Remove(tbpCoOwners)
            End If
        End If

        Dim claim As CreditorRegistryDS.CreditorClaimRow = _claimDataSet.CreditorClaim(0)
        ' Opens on the creditor tab only when a new claim has no creditor yet.
        tabMain.SelectedTab = IIf(IsNew AndAlso _selectedContactId = Guid.Empty, tbpCreditor, tbpGeneral)

        If _isArbitrMenu Then
            tabMain.TabPages.Remove(tbpCreditor)
        End If
        Me.OnCreateArchiveChanged(Nothing, Nothing)
        ' The handler is attached before txtDateIn is filled below, so that assignment raises
        ' FillNoteText whenever it changes the text.
        If chkCreateArch.Visible Then AddHandler txtDateIn.TextChanged, AddressOf FillNoteText

        Dim creditorDT As CreditorRegistryDS.CreditorClaimDataTable = _claimDataSet.CreditorClaim
        Me.linkCreditor.Init(New UIBase.Lookup.LookupSettings("Выбор кредитора", UIBase.Lookup.LSuiteFilters.CreditorsAndContacts, UIBase.Lookup.TypeLookup.Default), True)
        Me.pvCreditor.Visible = False

        ' _creditorTagEnabled is set True here and later decides whether the creditor lookup is
        ' validated and shown.
        _creditorTagEnabled = True
        Me.linkCreditor.Init(New UIBase.Lookup.LookupSettings("Выбор кредитора", UIBase.Lookup.LSuiteFilters.CreditorsAndContacts, UIBase.Lookup.TypeLookup.Default), True)
        linkBuilding.Init(UIBase.Lookup.LFilters.Building, True, String.Empty, New String() {}, False, -1)

        If IsNew Then
            pvCreditor.Visible = True
            ' For a claim started from a stored one, the building and sums come from the row
            ' InitializeClaimState cloned; its building_id was taken from the stored claim's
            ' registry.
            If _hasChanges Then
                Dim b As BuildingDS.BuildingRow = BuildingBO.GetById(creditorDT(0).building_id).Building(0)
                If Not b Is Nothing Then
                    _buildingId = b.building_id
                    linkBuilding.SetValue(b.name, b.building_id)
                End If
                Me.txtBuildingSum.Text = Util.FormatCurrency(claim.building_sum)
                Me.txtBuildingRest.Text = Util.FormatCurrency(claim.building_rest)
                Me.txtBuildingInfo.Text = DBCommon.StringDBValue(claim, "building_info", DBCommon.DBTypeEnum.String)
            End If
            FillNextClaimNumber()
            FillNextLineNumber()
            ' The short name is preferred; a null or empty one falls back to the full contact
            ' name. Tag carries the contact id that the lookup stands for.
            If Not _selectedContactId = Guid.Empty Then
                Dim creditor = ContactBO.GetById(_selectedContactId, Nothing).Contact(0)
                If Not IsNothing(creditor) Then
                    If creditor.IsshortnameNull OrElse String.IsNullOrEmpty(creditor.shortname) Then
                        Me.linkCreditor.txtText.Text = creditor.ContactFullName
                    Else
                        Me.linkCreditor.txtText.Text = creditor.shortname
                    End If
                    Me.linkCreditor.Tag = _selectedContactId
                End If
            End If
        Else
            ' Existing claim: the creditor name and id come from the claim row's _name and
            ' _contact_id columns, and the building is looked up through the claim's registry.
            Me.linkCreditor.txtText.Text = creditorDT(0)._name
            Me.linkCreditor.Tag = creditorDT(0)._contact_id
            Me.txtClaimNo.Text = DBCommon.StringDBValue(claim, "claim_no", DBCommon.DBTypeEnum.Integer)
            Me.txtCreditor_no.Text = DBCommon.StringDBValue(creditorDT(0), "_creditor_no", DBCommon.DBTypeEnum.String)
            If Not creditorDT(0).Isnumber_lineNull Then
                txtNumberLine.Text = creditorDT(0).number_line.ToString
            End If

            Dim b As BuildingDS.BuildingRow = BuildingBO.GetByRegistry(creditorDT(0).registry_id)
            If Not b Is Nothing Then
                _buildingId = b.building_id
                linkBuilding.SetValue(b.name, b.building_id)
            End If
            Me.txtBuildingSum.Text = Util.FormatCurrency(claim.building_sum)
            Me.txtBuildingRest.Text = Util.FormatCurrency(claim.building_rest)
            Me.txtBuildingInfo.Text = DBCommon.StringDBValue(claim, "building_info", DBCommon.DBTypeEnum.String)
        End If
        Me.cbInclude.Checked = DBCommon.BoolDBValue(claim, "include")
        Me.txtDateIn.Text = DBCommon.StringDBValue(claim, "date_in", DBCommon.DBTypeEnum.Date)
        ' _includeReason takes the building lookup's text as it stands at this point.
        _includeReason = linkBuilding.ComboBox.Text
        Dim reason = DBCommon.StringDBValue(claim, "reason", DBCommon.DBTypeEnum.String)
        If Not String.IsNullOrEmpty(reason) Then
            reason = NormalizeCourtName(reason)
        End If
        ' When the reason contains "от", whitespace and a dd.mm.yyyy-shaped date, the first
        ' date-shaped substring anywhere in the text goes to txtDateIncludeReason, and every "от
        ' <date>" match is cut out of cbReason. A reason shaped like "Решение от dd.mm.yyyy" gives
        ' cbReason "Решение" and puts the date in its own box. A reason without that shape stays
        ' whole in cbReason.
        Dim pattern As New Regex("от\s\d\d\.\d\d\.\d\d\d\d")
        Dim pattern_date As New Regex("\d\d\.\d\d\.\d\d\d\d")
        If pattern.Match(reason).Success Then
            Me.txtDateIncludeReason.Text = pattern_date.Match(reason).Value.ToString
            Me.cbReason.Text = pattern.Replace(reason, "").Trim
        Else
            Me.cbReason.Text = reason
        End If
        Me.txtClaim.Text = DBCommon.StringDBValue(claim, "claim", DBCommon.DBTypeEnum.String)
        Me.txtNote.Text = DBCommon.StringDBValue(claim, "note", DBCommon.DBTypeEnum.String)
        Me.txtComment.Text = DBCommon.StringDBValue(claim, "comment", DBCommon.DBTypeEnum.String)

        ' Inclusion and exclusion can be changed only on a new claim or on a root claim that is
        ' not archived.
        Me.cbInclude.Enabled = IsNew OrElse (claim.claim_id = claim.root_id AndAlso Not claim.is_archive)
        Me.cbExclude.Enabled = Me.cbInclude.Enabled
        Me.txtExcludeDate.Enabled = Me.cbInclude.Enabled
        ' Both handlers run once with the values loaded so far; cbExclude is set only after them.
        OnIncludeChanged(Me, EventArgs.Empty)
        OnExcludeChanged(Me, EventArgs.Empty)
        ' Change records show the exclusion stored on the root or previous-group claim. Other
        ' claims show their own row, and the exclude date and reason are filled only when an
        ' exclude date is stored.
        If _isDirty Then
            cbExclude.Checked = _isValidated
            txtExcludeDate.Text = _excludeReasonText
            txtExcludeReason.Text = _noteText
        Else
            cbExclude.Checked = Not creditorDT(0).Isexclude_dateNull
            If cbExclude.Checked Then
                Me.txtExcludeDate.Text = DBCommon.StringDBValue(claim, "exclude_date", DBCommon.DBTypeEnum.Date)
                Me.txtExcludeReason.Text = DBCommon.StringDBValue(claim, "exclude_reason", DBCommon.DBTypeEnum.String)
            End If
        End If
        creditorDT = Nothing
        ' Reapplied after the handlers and the exclusion setup, so the final enabled state follows
        ' the root-and-not-archived rule.
        cbInclude.Enabled = IsNew OrElse (claim.claim_id = claim.root_id AndAlso Not claim.is_archive)
        linkCreditor.Visible = _creditorTagEnabled
        ' When _isArbitrMenu is set, the form ends in read-only mode.
        If _isArbitrMenu Then
            SetReadOnlyMode()
        End If
    End Sub


    ''' <summary>
    ''' Запрет на редактирование полей.
    ''' </summary>
    Private Sub SetReadOnlyMode()
        ' Locks every editing control, hides the date pickers that could still change dates,
        ' disables the toolbar and history grid, and removes the co-owners tab.
        Me.linkBuilding.Enabled = False
        Me.linkCreditor.Enabled = False
        Me.txtClaimNo.ReadOnly = True
        Me.txtNumberLine.ReadOnly = True
        Me.txtNumberLineNext.ReadOnly = True
        Me.txtBuildingSum.ReadOnly = True
        Me.txtBuildingRest.ReadOnly = True
        Me.txtBuildingInfo.ReadOnly = True
        Me.txtClaim.ReadOnly = True
        Me.cbInclude.Enabled = False
        Me.txtDateIn.ReadOnly = True
        Me.cbReason.Enabled = False
        Me.txtDateIncludeReason.ReadOnly = True
        Me.dtpDateIn.Visible = False
        Me.dateIncludeReason.Visible = False
        Me.chkCreateArch.Enabled = False
        Me.txtNote.ReadOnly = True

        Me.cbExclude.Enabled = False
        Me.txtExcludeDate.ReadOnly = True
        Me.txtExcludeReason.ReadOnly = True
        Me.DatePicker3.Visible = False

        Me.EfrsbMsgLink.Visible = False
        Me.linkEditContact.Visible = False
        Me.ctlToolBar.Enabled = False
        Me.ctlHistoryGrid.Enabled = False
        Me.txtComment.ReadOnly = True
        Me.tabMain.TabPages.Remove(tbpCoOwners)
    End Sub

    Private Function ValidateClaimForm() As Boolean
        Dim vc As New Validation.ValidationContext(tipValidation)
        ' The creditor lookup is required only while _creditorTagEnabled is set, and its result is
        ' also shown on pvCreditor.
        If _creditorTagEnabled Then pvCreditor.ControlValidate(vc.ValidateRequired(Me.linkCreditor.txtText, -1, False))
        vc.ValidateRequired(Me.linkBuilding.ComboBox, -1, False)

        If Me.cbInclude.Checked Then
            vc.ValidateRequired(Me.txtClaimNo, -1, False)
            ' txtDateIn - обязательно к заполнению.
            vc.ValidateRequired(Me.txtDateIn)
            ' Дата включения + основание включения
            vc.ValidateRequired(Me.cbReason, -1, False)
            vc.ValidateDate(Me.txtDateIncludeReason, False)
            ' For a change record whose source claim has no exclude date, date_in may not be later
            ' than that claim's date_in held in _minDate. A missing source date gives
            ' Date.MaxValue, so the check always passes.
            If _isDirty AndAlso Not _isValidated Then
                vc.ValidateDateMax(Me.txtDateIn, _minDate, String.Format("Дата внесения в реестр не может быть больше даты внесения в реестр итогового требования ({0}).", _minDate.ToShortDateString()))
            End If

            'Дата + основание исключения
            If cbExclude.Checked Then
                vc.ValidateRequired(Me.txtExcludeDate)
                vc.ValidateDate(Me.txtExcludeDate, False)
                vc.ValidateRequired(Me.txtExcludeReason, -1, False)
            Else
                ' MarkValid clears any error an earlier check left on these fields while exclusion
                ' is off.
                vc.MarkValid(Me.txtExcludeDate)
                vc.MarkValid(Me.txtExcludeReason)
            End If

        Else
            ' When the claim is not included, every inclusion and exclusion field is marked valid,
            ' even if cbExclude is checked.
            vc.MarkValid(txtClaimNo)
            vc.MarkValid(txtDateIn)
            vc.MarkValid(cbReason)
            vc.MarkValid(txtDateIncludeReason)
            vc.MarkValid(txtExcludeDate)
            vc.MarkValid(txtExcludeReason)
        End If
        ' These format checks run whether or not the claim is included.
        vc.ValidateInteger(Me.txtClaimNo, Integer.MinValue, Integer.MaxValue)
        vc.ValidateDate(Me.txtDateIn, False)

        vc.ValidateRequired(Me.txtBuildingSum, -1, False)
        ' Both sums are required and must lie between 0 and 1.0E+14.
        vc.ValidateCurrency(Me.txtBuildingSum, 0.0, 1.0E+14)
        vc.ValidateRequired(Me.txtBuildingRest, -1, False)
        vc.ValidateCurrency(Me.txtBuildingRest, 0.0, 1.0E+14)

        ' The next line number is checked as an integer only when an archive copy is being
        ' created.
        If Me.chkCreateArch.Checked Then vc.ValidateInteger(Me.txtNumberLineNext, Integer.MinValue, Integer.MaxValue)

        ValidateClaimForm = vc.Validated
    End Function
#End Region


#Region " Вкладка Дополнительно"

    Private Sub RefreshHistory()
        ' Ситуации, когда нам не видно всей истории:
        ' — номер очереди не задан.
        LoadClaimHistory()
    End Sub


    Private Sub LoadClaimHistory()
        ' A claim with no queue (_claimKind 0) gets no history load, and the grid keeps whatever
        ' it showed before.
        If _claimKind = 0 Then
            Exit Sub
        End If

        ' The grid lets go of the table first, so that it is bound anew below and shows the rows refilled.
        Me.ctlHistoryGrid.DataSource = Nothing
        ' Rows from an earlier load are cleared so that repeated refreshes do not stack.
        _claimDataSet.CreditorClaimHistory.Clear()

        Dim cc As CreditorRegistryDS.CreditorClaimRow = _claimDataSet.CreditorClaim(0)
        ' An ungrouped claim loads its own history. A grouped claim loads the history of every
        ' claim in its group into the same table, and keeps the group's claims in
        ' _groupRegistryData for LoadCoOwners.
        If cc.Isclaim_group_idNull() Then
            CreditorClaimHistoryBO.GetListByClaimID(_claimId, Date.MaxValue, _claimDataSet, Nothing)
        Else
            ' Взять для всех требований с заданным claim_group_id снимки истории
            _groupRegistryData = CreditorClaimBO.GetByClaimGroupId(cc.claim_group_id, Nothing)
            For Each crow As CreditorRegistryDS.CreditorClaimRow In _groupRegistryData.CreditorClaim
                CreditorClaimHistoryBO.GetListByClaimID(crow.claim_id, Date.MaxValue, _claimDataSet, Nothing)
            Next
        End If

        Me.ctlHistoryGrid.DataSource = _claimDataSet.CreditorClaimHistory

        ' Button states are updated for the newly bound rows.
        UpdateButtonStates()
    End Sub
    ''' <summary>
    ''' Заполнение вкладки Совладельцы
    ''' </summary>
    Private Sub LoadCoOwners()
        lblMainCreditorName.Text = _claimDataSet.CreditorClaim(0)._name & " - "
        lstCoOwners.Items.Clear()
        _coOwnerIds.Clear()

        ' Co-owners are listed only for a saved claim that belongs to a group. The group's claims
        ' come from _groupRegistryData as LoadClaimHistory left it, so this relies on that load
        ' having run for the same group.
        If _claimId <> Guid.Empty Then
            Dim claimDS As New CreditorRegistryDS()
            ' Восстановить данные по требованию
            CreditorClaimBO.GetById(_claimId, claimDS, Nothing)
            Dim ccl As CreditorRegistryDS.CreditorClaimRow = claimDS.CreditorClaim(0)
            ' Показываем список только для требований в группе
            If Not ccl.Isclaim_group_idNull Then
                For Each clRow As CreditorRegistryDS.CreditorClaimRow In _groupRegistryData.CreditorClaim
                    ' Every group member except this claim is listed. Names and contact ids are
                    ' added in step, so list index i matches _coOwnerIds(i).
                    If Not clRow.claim_id = ccl.claim_id Then
                        lstCoOwners.Items.Add(clRow._name)
                        _coOwnerIds.Add(clRow._contact_id)
                    End If
                Next
                If lstCoOwners.Items.Count > 0 Then
                    lstCoOwners.SelectedIndex = 0
                End If
            End If
        End If

        ' _excludedContactIds is not cleared here, so each call appends the co-owner ids again.
        _excludedContactIds.AddRange(_coOwnerIds)
    End Sub

    ''' <summary>
    ''' Настраиваем контекстное меню на заголовке таблицы
    ''' </summary>
    ''' <param name="grid">Таблица</param>
    ''' <param name="menu">Меню</param>
    ''' <param name="click_handler">Обработчик сортировки</param>
    Private Sub BuildSortMenu(ByVal grid As DataGrid, ByVal menu As ContextMenu, ByVal click_handler As EventHandler)
        ' Формируем меню сортировки
        Dim ts As DataGridTableStyle = grid.TableStyles(0)
        ' Only visible columns (width above 0) get an item, so a zero-width column such as hist_id
        ' is never offered. All items share click_handler and use radio-style checks.
        If Not ts Is Nothing Then
            menu.MenuItems.Clear()
            For Each ColumnStyle As DataGridColumnStyle In ts.GridColumnStyles
                If ColumnStyle.Width > 0 Then
                    Dim Item As New MenuItem(ColumnStyle.HeaderText)
                    Item.RadioCheck = True
                    AddHandler Item.Click, click_handler
                    menu.MenuItems.Add(Item)
                End If
            Next
        End If
    End Sub


    Private Sub RebuildSortMenu(ByVal sender As Object, ByVal e As EventArgs) Handles mnuSortPopup.Popup
        Try
            ' Before the menu opens, the item for the current sort column is checked.
            CheckSortMenuItem(mnuSortPopup, ctlHistoryGrid)
        Catch ex As Exception
            _log.Error("Error", ex)
        End Try
    End Sub

    Private Sub OnSortMenuItemClick(ByVal sender As Object, ByVal e As EventArgs)
        ' Сортировка по столбцу
        Try
            ' The clicked item's text is a column header, which SortGridByHeader maps back to a
            ' column.
            SortGridByHeader(ctlHistoryGrid, DirectCast(sender, MenuItem).Text)
        Catch ex As Exception
            _log.Error("Error", ex)
        End Try
    End Sub


    Private Sub SortGridByHeader(ByVal grid As ClickEditDataGrid, ByVal header_text As String)
        ' Сортировка по столбцу
        Dim ts As DataGridTableStyle = grid.TableStyles(0)
        ' Пробегаем по столбцам таблицы, чтобы найти колонку по заголовку
        Dim cs As DataGridColumnStyle
        ' The first column style with that header decides the sort. The grid's DataSource must be
        ' a DataTable, as LoadClaimHistory binds it.
        For Each cs In ts.GridColumnStyles
            ' Если отображаемый текст (заголовок) соответствует строке сортировки
            If cs.HeaderText = header_text Then
                ' Задаем свойство
                ApplySort(DirectCast(grid.DataSource, DataTable), cs.MappingName)
                Exit For
            End If
        Next
    End Sub

    Private Sub ApplySort(ByVal table As DataTable, ByVal sort_column As String, Optional ByVal toggle As Boolean = True)
        ' Стандартная сортировка
        ' Устанавливаем свойство сортировки
        Dim dv As DataView
        ' The DataView comes from the form's CurrencyManager for the table, the same view the grid
        ' shows, so changing Sort reorders the grid.
        dv = CType(BindingContext(table), CurrencyManager).List
        ' Repeated clicks alternate: first "date_in" (ascending), then "[date_in] DESC", then back
        ' to "date_in", since "[date_in] DESC" no longer equals "date_in". With toggle False the
        ' sort is always ascending.
        If dv.Sort = sort_column AndAlso toggle Then
            dv.Sort = String.Format("[{0}] {1}", sort_column, "DESC")
        Else
            dv.Sort = sort_column
        End If
    End Sub

    Private Sub CheckSortMenuItem(ByVal menu As ContextMenu, ByVal grid As DataGrid)
        ' Обновляем состояние меню после смены текущей строки
        ' Определяем сортируемые столбцы
        Dim drv As DataView = CType(BindingContext(grid.DataSource), CurrencyManager).List
        Dim sort As String = drv.Sort
        ' A descending sort is stored as "[col] DESC", so the name is taken from between the
        ' brackets; an ascending sort is the bare name.
        If sort.StartsWith("[") Then sort = sort.Substring(1, sort.IndexOf("]"c) - 1)
        ' Отмечаем в виде галочек
        Dim ts As DataGridTableStyle = grid.TableStyles(0)
        If Not ts Is Nothing Then
            Dim cs As DataGridColumnStyle

            For Each cs In ts.GridColumnStyles
                ' Only the item whose text matches the sorted column's header is checked. When no
                ' column matches, for example with no sort at all, the checks are left as they
                ' were.
                If cs.MappingName = sort Then
                    For Each mc As MenuItem In menu.MenuItems
                        mc.Checked = (mc.Text = cs.HeaderText)
                    Next

                    Exit For
                End If

            Next
        End If
    End Sub



    ''' <summary>
    ''' Инициализация грида истории изменения требования к кредитору
    ''' </summary>
    Private Sub ConfigureHistoryColumns()
        ' Styles are rebuilt from scratch using the history table's name as mapping, so the grid
        ' applies them when LoadClaimHistory binds that table.
        Me.ctlHistoryGrid.TableStyles.Clear()
        ctlHistoryGrid.ClickEditEnabled = False
        Dim ts As DataGridTableStyle = GridColumnFactory.CreateTableStyle(ctlHistoryGrid, _claimDataSet.CreditorClaimHistory.TableName)
        ts.GridColumnStyles.Clear()

        ' hist_id has width 0, so it stays in the style but is hidden and left out of the sort
        ' menu.
        GridColumnFactory.AddFormattedColumn(ts, "hist_id", "hist_id", 0, DBCommon.DBTypeEnum.ID)
        ' Every visible column routes its cell formatting to OnHistoryCellFormat.
        AddHandler GridColumnFactory.AddFormattedColumn(ts, "№", "number_line", 40, DBCommon.DBTypeEnum.Integer).SetCellFormat, AddressOf OnHistoryCellFormat
        Dim startWidth As Integer = 90
        AddHandler GridColumnFactory.AddFormattedColumn(ts, "Дата внесения", "date_in", startWidth, DBCommon.DBTypeEnum.Date).SetCellFormat, AddressOf OnHistoryCellFormat
        AddHandler GridColumnFactory.AddFormattedColumn(ts, "Дата погашения", "date_paid", startWidth, DBCommon.DBTypeEnum.Date).SetCellFormat, AddressOf OnHistoryCellFormat
        AddHandler GridColumnFactory.AddFormattedColumn(ts, "Информация о погашении", "comment", 220, DBCommon.DBTypeEnum.String).SetCellFormat, AddressOf OnHistoryCellFormat
        AddHandler GridColumnFactory.AddFormattedColumn(ts, "Основание изменения", "note", 180, DBCommon.DBTypeEnum.String).SetCellFormat, AddressOf OnHistoryCellFormat

    End Sub

#End Region

    Private Sub OnHistoryRefresh(ByVal sender As Object, ByVal e As EventArgs) Handles ctlHistoryGrid.CurrentCellChanged
        Try
            ' Button states follow the current history row; errors here are logged rather than
            ' shown.
            UpdateButtonStates()
        Catch ex As Exception
            _log.Error("Error", ex)
        End Try
    End Sub

End Class
End Namespace
