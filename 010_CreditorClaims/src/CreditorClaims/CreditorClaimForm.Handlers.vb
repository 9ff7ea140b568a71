' Runs the creditor-claim dialog: it loads the claim, keeps the OK button in step with validation,
' refills the computed numbers when the creditor or building changes, and saves the claim together
' with its co-owner group rows. Both constructors set the procedure id, the editing flag and, in
' enterprise mode, the project group. The same project group is used later for the permission
' checks in the picker handlers and in OnOkClick. The shared working row is
' _claimDataSet.CreditorClaim(0). SaveClaim checks it against _originalDataSet,
' _groupRegistryData, _coOwnerIds and _excludedContactIds, asks for confirmation where needed, and
' only then writes through the BO classes.
Imports System.Text.RegularExpressions

Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.WebForms
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.UIBase.Lookup.ListLookup

Namespace CreditorClaims
Partial Public Class CreditorClaimForm
    Inherits Form
    Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Creditor.IExternalCreditor

#Region "Declaration"

#End Region

#Region "Constructor"
    ''' <summary>
    ''' Opens an existing claim. A true ChangeData makes IsNew true even when claim_id is set, and
    ''' it picks the creation log text instead of the update text; both texts are set only when
    ''' ASaveLog is on.
    ''' </summary>
    Public Sub New(claim_id As Guid, manproc_id As Guid, ChangeData As Boolean, isArchived As Boolean, Optional isArbitrMenu As Boolean = False)
        MyClass.New()
        If GALRIRIX.GARTARO.Common.Settings.Instance.ASaveLog Then
            If ChangeData Then _logAction = "Создана запись " Else _logAction = "Изменена запись "
        End If
        _hasChanges = ChangeData
        _claimId = claim_id
        _manProcId = manproc_id

        ' Indexing row 0 requires the procedure lookup to return at least one row; with none, the
        ' indexer throws out of the constructor.
        Dim manProcRow = ManagerProcedureBO.GetByManProcId(manproc_id).ManagerProcedure(0)
        _allowEditing = UserProcedureBO.CheckUserProcedure(GartaroState.CurrentUser.Id, manProcRow.manproc_id)

        _isArchived = isArchived
        _isArbitrMenu = isArbitrMenu
        ' The project group is fetched only in enterprise mode, and every permission check in this
        ' file that reads it is gated by the same flag.
        If (Common.g_IsEnterprise) Then
            Me._projectGroup = GARTARO.Data.CS.UserPermission.ProjectGroupController.Instance.GetByManProcId(Me._manProcId)
        End If
    End Sub

    ''' <summary>
    ''' Opens a new claim for a given building: no claim id is set, so IsNew is true, and the claim
    ''' kind and sub-kind are fixed at 100 and 0 for the number lookups.
    ''' </summary>
    Public Sub New(manproc_id As Guid, building_id As Guid)
        MyClass.New()
        If GALRIRIX.GARTARO.Common.Settings.Instance.ASaveLog Then
            _logAction = "Создана запись "
        End If
        ' The form's own DPI is copied into AutoScaleDimensions before ApplyDpiScaling, which
        ' derives its ratio from that height.
        Me.AutoScaleDimensions = Me.CurrentAutoScaleDimensions
        Me.AutoScaleMode = AutoScaleMode.Dpi
        ApplyDpiScaling()
        EfrsbMsgLink.Visible = False
        _manProcId = manproc_id
        _claimKind = 100
        _claimSubKind = 0

        Dim manProcRow = ManagerProcedureBO.GetByManProcId(manproc_id).ManagerProcedure(0)
        _allowEditing = UserProcedureBO.CheckUserProcedure(GartaroState.CurrentUser.Id, manProcRow.manproc_id)

        ' Kept as the fallback for GetBuildingId while the building picker has no Tag; SaveClaim
        ' also compares the picked building against it.
        _buildingId = building_id
        If GALRIRIX.GARTARO.Common.Common.g_IsEnterprise Then
            Me._projectGroup = GARTARO.Data.CS.UserPermission.ProjectGroupController.Instance.GetByManProcId(Me._manProcId)
        End If
    End Sub
#End Region


#Region "Scale"
    ''' <summary>
    ''' The scale is the design height over 96 DPI: at 120 DPI it is 1.25, so a 100x20 tab item
    ''' becomes 125x25. The toolbars only grow in height and keep their widths.
    ''' </summary>
    Private Sub ApplyDpiScaling()
        _dpiScale = Me.AutoScaleDimensions.Height / 96.0F
        _log.InfoFormat("Текущий масштаб: {0}%", _dpiScale * 100.0)
        If (Not _dpiScale.Equals(1.0)) Then
            Dim tabItemWidth As Integer = Me.tabMain.ItemSize.Width
            Dim tabItemHeight As Integer = Me.tabMain.ItemSize.Height
            Me.tabMain.ItemSize = New System.Drawing.Size(CInt(tabItemWidth * _dpiScale), CInt(tabItemHeight * _dpiScale))
            Me.ctlToolBar.Size = New System.Drawing.Size(Me.ctlToolBar.Width, CInt(Me.ctlToolBar.Height * _dpiScale))
            Me.ctlCoOwnersToolbar.Size = New System.Drawing.Size(Me.ctlCoOwnersToolbar.Width, CInt(Me.ctlCoOwnersToolbar.Height * _dpiScale))
        End If
    End Sub
#End Region


#Region "Properties & Methods"

    ''' <summary>
    ''' True for a claim not yet stored, or for one opened with ChangeData; SaveClaim and OnOkClick
    ''' use it to choose between create and update.
    ''' </summary>
    Private ReadOnly Property IsNew() As Boolean
        Get
            Return ((_claimId = Guid.Empty) OrElse _hasChanges)
        End Get
    End Property

#Region "Handles"
    ''' <summary>
    ''' Any exception while loading shows an error box and closes the form, and Finally restores the
    ''' cursor on both paths.
    ''' </summary>
    Private Sub InitializeForm(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Cursor = Cursors.WaitCursor
        Try
            InitializeClaimState()
            FillReasonItems()

            ''Настраиваем историю
            ConfigureHistoryColumns()

            PopulateClaimFields()
            RefreshHistory()
            LoadCoOwners()
            ExecuteCommand("Sort")

            BuildSortMenu(Me.ctlHistoryGrid, Me.mnuSortPopup, AddressOf OnSortMenuItemClick)

            'Настраиваем контрол выбора кредитора
            pvCreditor.ValidMessage = "Поле не может быть пустым"
            ' Setting ObjectForScripting to the form gives script in the page access to this
            ' form's public members; it is set before LoadBrowser so the first loaded page already
            ' has it.
            UcCreditor1.webBrowser.ObjectForScripting = Me
            UcCreditor1.PathToIndex = GALRIRIX.GARTARO.WebForms.Helpers.PathHelper.RegistryIndex
            UcCreditor1.LoadBrowser()
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
            Me.Close()
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Every listed edit re-runs ValidateClaimForm. An exception is only logged, so the OK button
    ''' then keeps its previous state.
    ''' </summary>
    Private Sub UpdateOkState(ByVal sender As Object, ByVal e As EventArgs) Handles txtBuildingSum.TextChanged, txtBuildingRest.TextChanged, txtExcludeReason.TextChanged, txtExcludeDate.TextChanged, txtClaimNo.TextChanged, txtDateIn.TextChanged, cbReason.TextChanged, txtNumberLine.TextChanged, txtNumberLine.ReadOnlyChanged, txtNumberLineNext.TextChanged, txtDateIncludeReason.TextChanged
        Try
            btnOK.Enabled = ValidateClaimForm()
        Catch ex As Exception
            _log.Error("Error", ex)
        End Try
    End Sub
    ''' <summary>
    ''' txtDateIn is also wired to UpdateOkState, so a date change validates twice; this handler
    ''' also refreshes the history first.
    ''' </summary>
    Private Sub RefreshOnChange(ByVal sender As Object, ByVal e As EventArgs) Handles txtDateIn.TextChanged
        Try
            RefreshHistory()
            btnOK.Enabled = ValidateClaimForm()
        Catch ex As Exception
            _log.Error("Error", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Unchecking clears the exclusion date and reason; checking puts today's date in the
    ''' day.month.four-digit-year form.
    ''' </summary>
    Private Sub OnExcludeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cbExclude.CheckedChanged
        If Not cbExclude.Checked Then
            txtExcludeDate.Text = String.Empty
            txtExcludeReason.Text = String.Empty
        Else 'установить текущую датут
            txtExcludeDate.Text = Util.GetDate(Date.Now, Util.DateFormat.d2_m2_y4)
        End If

        Dim creditorClaim = _claimDataSet.CreditorClaim(0)
        ' The exclusion fields are editable only on a root record, where root_id is null or equals
        ' claim_id; on an archive row they stay disabled even when the box is checked.
        txtExcludeDate.Enabled = (cbExclude.Checked AndAlso (creditorClaim.Isroot_idNull() OrElse creditorClaim.root_id = creditorClaim.claim_id))
        txtExcludeReason.Enabled = txtExcludeDate.Enabled
        btnOK.Enabled = ValidateClaimForm()
    End Sub

    ''' <summary>
    ''' Exclusion is only usable while inclusion is both enabled and checked, and the number-line
    ''' box follows the inclusion check.
    ''' </summary>
    Private Sub OnIncludeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cbInclude.CheckedChanged
        cbExclude.Enabled = cbInclude.Enabled AndAlso cbInclude.Checked
        txtExcludeDate.Enabled = cbExclude.Enabled
        txtNumberLine.Enabled = cbInclude.Checked

        Dim creditorClaim = _claimDataSet.CreditorClaim(0)
        If txtNumberLine.Enabled Then
            ' The number line is prefilled only when the box is empty and the stored include flag
            ' is not null. A claim already included with a number gets that number back; otherwise
            ' the next free number is fetched.
            If Not creditorClaim.IsincludeNull AndAlso txtNumberLine.Text = String.Empty Then
                If creditorClaim.include AndAlso Not creditorClaim.Isnumber_lineNull() Then
                    txtNumberLine.Text = creditorClaim.number_line.ToString()
                Else
                    FillNextLineNumber()
                End If
            End If
        Else
            txtNumberLine.Clear()
        End If

        ' Resetting the exclusion box fires OnExcludeChanged when it was checked, which clears the
        ' exclusion date and reason.
        cbExclude.Checked = False

        If Me.cbInclude.Checked = False Then
            chkCreateArch.Checked = False
            txtDateIn.Text = String.Empty
        End If

        ' Turning inclusion on with an empty entry date fills in today's date, which also fires
        ' the validation and history handlers.
        If Me.cbInclude.Checked = True AndAlso String.IsNullOrEmpty(Me.txtDateIn.Text) Then
            Me.txtDateIn.Text =
                System.DateTime.Now.ToShortDateString()
        End If

        ' AndAlso means root_id is only read for a saved claim. The archive option is offered only
        ' for a saved, included root record.
        chkCreateArch.Visible = (Not IsNew AndAlso creditorClaim.root_id = creditorClaim.claim_id AndAlso cbInclude.Checked)
        btnOK.Enabled = ValidateClaimForm()
    End Sub

    ''' <summary>
    ''' In enterprise mode, picking a creditor requires the Update right. A contact already in the
    ''' co-owner list is refused, and the picker keeps its previous creditor.
    ''' </summary>
    Private Sub SelectCreditor(ByVal sender As UCObjectPicker, ByVal row As System.Data.DataRow) Handles linkCreditor.Selected
        Try
            ' если есть доступ к сотруднику, то проверяем на уровень доступа
            If (Common.g_IsEnterprise) Then
                If Not (GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, Me._projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Update)) Then
                    Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
                    Return
                End If
            End If

        Catch ex As Exception
            Alert.ShowErrorBox(ex)
            Return
        End Try

        ' The picker row must be a contact row; any other row type fails this conversion.
        Dim contact As ContactDS.ContactRow = row

        'проверка на сокредитора
        If _coOwnerIds.Count > 0 AndAlso _coOwnerIds.Contains(contact.contact_id) Then
            Alert.Info(Me, "Кредитор " & contact.ContactFullName & " уже является сокредитором по данному требованию!")
            Return
        End If

        'заполнение сведений о кредиторе
        SetPickerContact(linkCreditor, contact)

        ' The creditor number is read back through GetCreditorId, which uses linkCreditor.Tag only
        ' while _creditorTagEnabled is set.
        RefreshCreditorNumber()

        _selectedContactId = contact.contact_id
        LoadCreditor()
        UcCreditor1.LoadBrowser()
        lblMainCreditorName.Text = linkCreditor.txtText.Text & " - "
    End Sub

    Private Sub RefreshCreditorNumber()
        FillCreditorNumber()
        btnOK.Enabled = ValidateClaimForm()
    End Sub

    ''' <summary>
    ''' Same permission gate as SelectCreditor. A new building then overwrites the creditor number,
    ''' the claim number and the line number with values computed for that building.
    ''' </summary>
    Private Sub SelectBuilding(ByVal row As System.Data.DataRow) Handles linkBuilding.Selected
        Try
            ' если есть доступ к сотруднику, то проверяем на уровень доступа
            If (Common.g_IsEnterprise) Then
                If Not (GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, Me._projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Update)) Then
                    Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
                    Return
                End If
            End If
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
            Return
        End Try

        Dim buildingRow As BuildingDS.BuildingRow = row
        Me.linkBuilding.SetValue(buildingRow.name, buildingRow.building_id)
        Me.FillCreditorNumber()
        Me.FillNextClaimNumber()
        Me.FillNextLineNumber()
        Me.btnOK.Enabled = Me.ValidateClaimForm()
    End Sub
#End Region

    ''' <summary>
    ''' Archive mode shows the next-line box and locks the current line number. The entry date
    ''' becomes today, the next line number comes from the BO, and the current number is restored
    ''' from the stored row.
    ''' </summary>
    Private Sub OnCreateArchiveChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkCreateArch.CheckedChanged
        lblNumberLineNext.Visible = chkCreateArch.Checked
        txtNumberLineNext.Visible = chkCreateArch.Checked
        txtNumberLine.ReadOnly = chkCreateArch.Checked

        Dim creditorClaim = _claimDataSet.CreditorClaim(0)
        If chkCreateArch.Checked Then
            txtDateIn.Text = Date.Now.ToShortDateString()
            ' Setting txtNumberLineNext.Text fires FillNoteText, which rebuilds the note from this
            ' number and the entry date.
            txtNumberLineNext.Text = CreditorClaimBO.GetNextNumberLine(_manProcId, _claimKind, _claimSubKind, GetBuildingId(), Nothing).ToString()
            txtNumberLine.Text = DBCommon.StringDBValue(creditorClaim, "number_line", DBCommon.DBTypeEnum.Number)
        Else
            ' Leaving archive mode restores the stored entry date and clears the next-line box.
            txtDateIn.Text = DBCommon.StringDBValue(creditorClaim, "date_in", DBCommon.DBTypeEnum.ShortDate)
            txtNumberLineNext.Clear()
        End If
    End Sub

    ''' <summary>
    ''' The note is rewritten only when it is blank or still ends in a generated signature, so a
    ''' note the user typed is kept.
    ''' </summary>
    Private Sub FillNoteText(ByVal sender As Object, ByVal e As EventArgs) Handles txtNumberLineNext.TextChanged
        If sender IsNot txtDateIn OrElse chkCreateArch.Checked Then
            Dim manager_name = ManagerBO.GetManagerName(ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0).manager_id, True, Nothing, False)
            ' Matches text such as "№12 от dd.mm.yyyy; ________Name X.Y." at the end of the note,
            ' with a two- or four-digit year and dotted date parts.
            Dim pattern = "№\d+\s*от\s*\d{2}\.\d{2}\.(\d{2}|\d{4});\s*\w*\s*\w\.\w\.$"
            If txtNote.Text.Trim.Length = 0 OrElse Regex.IsMatch(txtNote.Text, pattern) Then
                Dim output As Long
                ' A next-line value that is not an integer, or an unparsable entry date, clears
                ' the note rather than leaving a stale signature.
                If Not Long.TryParse(txtNumberLineNext.Text, output) Then
                    txtNote.Clear()
                    Exit Sub
                End If
                Dim outputDate As Date
                If Not Date.TryParse(txtDateIn.Text, outputDate) Then
                    txtNote.Clear()
                    Exit Sub
                End If
                txtNote.Text = String.Format("№{0} от {1}; {2}{3}", output, outputDate.ToShortDateString(), "________", manager_name)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns -1 when either the creditor or the building is unknown; otherwise the number comes
    ''' from the registry for that building.
    ''' </summary>
    Private Function GetCreditorNumber() As Long
        Dim res As Long
        Dim creditorId As Guid = GetCreditorId()
        If (creditorId = Guid.Empty) Then
            res = -1
        Else
            Dim buildingId As Guid = GetBuildingId()
            If (buildingId = Guid.Empty) Then
                res = -1
            Else
                res = CreditorRegistryBO.GetCreditorNumberForBuilding(_manProcId, creditorId, buildingId, Nothing)
            End If
        End If
        Return res
    End Function

    Private Function GetCreditorId() As Guid
        Dim creditorId As Guid
        ' The Tag is used only while _creditorTagEnabled is set. Its string form must parse as a
        ' Guid, or the constructor throws FormatException.
        If (linkCreditor.Tag IsNot Nothing AndAlso _creditorTagEnabled) Then
            creditorId = New Guid(linkCreditor.Tag.ToString())
        Else
            creditorId = Guid.Empty
        End If
        Return creditorId
    End Function

    Private Function GetBuildingId() As Guid
        Dim buildingId As Guid
        ' A building picked in the form takes precedence over the one given to the constructor.
        If (linkBuilding.Tag IsNot Nothing) Then
            buildingId = New Guid(linkBuilding.Tag.ToString())
        Else
            buildingId = _buildingId
        End If
        Return buildingId
    End Function

    Private Sub FillNextLineNumber()
        Dim buildingId As Guid = GetBuildingId()
        ' With no building the box is left untouched. The returned value is assigned to Text
        ' through implicit conversion.
        If (buildingId <> Guid.Empty) Then
            txtNumberLine.Text = CreditorClaimBO.GetNextNumberLine(_manProcId, _claimKind, _
                                            _claimSubKind, buildingId, Nothing)
        End If
    End Sub

    Private Sub FillNextClaimNumber()
        Dim buildingId As Guid = GetBuildingId()
        If buildingId <> Guid.Empty Then
            ' This lookup takes the building before the claim kind, unlike GetNextNumberLine.
            Me.txtClaimNo.Text = CStr(CreditorClaimBO.GetNextNumber(Me._manProcId, buildingId, Me._claimKind, Nothing))
        End If
    End Sub
    Private Sub FillCreditorNumber()
        Dim number As Long = Me.GetCreditorNumber()
        ' Only positive numbers are shown, so both -1 (unknown creditor or building) and 0 clear
        ' the box.
        If number > 0 Then
            txtCreditor_no.Text = number.ToString()
        Else
            txtCreditor_no.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Nothing is saved when the form was opened from the arbitration menu. In enterprise mode, a
    ''' new record needs the Create right and an existing one needs Update.
    ''' </summary>
    Private Sub OnOkClick(sender As Object, e As EventArgs) Handles btnOK.Click
        Try
            If Not Me._isArbitrMenu Then
                If (Common.g_IsEnterprise) Then
                    Dim canSave As Boolean = False
                    If Me.IsNew Then
                        canSave = GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, Me._projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create)
                    Else
                        canSave = GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, Me._projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Update)
                    End If

                    If Not canSave Then
                        Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
                        ' Setting DialogResult to None stops the OK button from closing the
                        ' dialog; every cancelled path in SaveClaim does the same.
                        Me.DialogResult = DialogResult.None
                        Return
                    End If
                End If
                SaveClaim(True)
            End If
        Catch ex As Exception
            ' Any exception from saving keeps the dialog open and shows the error.
            Me.DialogResult = DialogResult.None
            Alert.ShowErrorBox(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Shadows hides any base member with this name. The method fills the claim from the form, asks
    ''' for confirmation on duplicate or out-of-order values, and then creates or updates the claim
    ''' with its co-owner rows.
    ''' </summary>
    Private Shadows Sub SaveClaim(ByVal canClosed As Boolean)
        Me.SaveCreditorContact()
        Dim creditorClaim = _claimDataSet.CreditorClaim(0)

        Dim isGroup As Boolean
        Dim bExecuteArch As Boolean = False ' редактирование всей выбранной группы
        Dim creditorId As Guid
        Dim claimsDs As New CreditorRegistryDS()
        ' AndAlso binds tighter than OrElse, so totals are calculated for a new record, or for a
        ' root record that is not archived.
        If IsNew OrElse creditorClaim.claim_id = creditorClaim.root_id AndAlso Not creditorClaim.is_archive Then
            Me.CalculateBuildingTotals()
        End If
        ' A fresh group id is made on every save, but it is used only when the archive box is
        ' checked.
        Dim newGroupId As Guid = Guid.NewGuid()
        creditorId = Me.GetCreditorId()
        ' When the picker gives no creditor, the contact already stored on the row is kept.
        If creditorId = Guid.Empty AndAlso creditorClaim IsNot Nothing Then
            creditorId = creditorClaim._contact_id
        End If
        creditorClaim._contact_id = creditorId
        ' Group membership is captured before claim_group_id may be replaced or cleared further
        ' down.
        isGroup = Not creditorClaim.Isclaim_group_idNull()
        Dim currentBuildingId As Guid = GetBuildingId()
        ' The chosen reason has "АС " replaced by _creditorName when one is set. The trailing
        ' space is consumed along with it, and only this branch is trimmed. " от " plus the date
        ' is appended only when the inclusion-reason box holds a valid date.
        Dim reasonText As String = IIf(Not String.IsNullOrEmpty(_creditorName), cbReason.Text.Trim().Replace("АС ", _creditorName), cbReason.Text).ToString() &
            IIf(Validation.ValidationContext.DateIsValid(txtDateIncludeReason, False), " от " & txtDateIncludeReason.Text, String.Empty).ToString()

        Dim ds As CreditorRegistryDS 'записи группового требования, для проверки значений
        Dim dsAdd As CreditorRegistryDS
        Dim dsAddClaim As CreditorRegistryDS.CreditorClaimRow
        Dim dsAddSave As CreditorRegistryDS


        'контроль номера требования
        If (IsNew) Then
            ' The duplicate check covers only included root claims of the same building other than
            ' this one. Doubled apostrophes keep the Select filter valid: 12'A becomes '12''A'.
            If Me.txtClaimNo.Text.Length > 0 Then
                CreditorClaimBO.GetByBuilding(currentBuildingId, claimsDs, Nothing)
                If claimsDs.CreditorClaim.Select(String.Format("claim_no='{0}' AND claim_id<>'{1}' AND claim_id=root_id AND include=true",
                                                                    Me.txtClaimNo.Text.Replace("'", "''"), creditorClaim.claim_id)).Length > 0 Then
                    If Not Alert.OkCancel(Me, "В реестре уже существует требование с таким номером" & vbNewLine & "Продолжить создание?") Then
                        Me.DialogResult = DialogResult.None
                        Return
                    End If
                End If
            End If
        Else
            ' For an existing group with excluded co-owners, the active row of each excluded
            ' co-owner is reloaded, given the same form values and saved. The copy taken
            ' beforehand serves as the original for the comparison.
            If (Not creditorClaim.Isclaim_group_idNull() AndAlso _excludedContactIds.Count > 0 AndAlso _coOwnerIds.Count > 0) Then
                bExecuteArch = True
                ds = CreditorClaimBO.GetByClaimGroupId(creditorClaim.claim_group_id, Nothing)
                For Each coown_id As Guid In _coOwnerIds
                    If _excludedContactIds.Contains(coown_id) Then
                        ' FirstOrDefault yields Nothing when that co-owner has no active row, and
                        ' the next line then throws into OnOkClick's handler.
                        Dim row As CreditorRegistryDS.CreditorClaimRow = ds.CreditorClaim.FirstOrDefault(Function(r) _
                             Not r.Isis_archiveNull AndAlso r.is_archive = False AndAlso r._contact_id = coown_id)
                        dsAdd = New CreditorRegistryDS
                        CreditorClaimBO.GetById(row.claim_id, dsAdd, Nothing)

                        dsAddClaim = dsAdd.CreditorClaim(0)
                        dsAddSave = New CreditorRegistryDS
                        ' ImportRow puts a copy of the row into a separate dataset, so it keeps
                        ' the values as they were before SaveClaimFields changes them.
                        dsAddSave.CreditorClaim.ImportRow(dsAddClaim)
                        '
                        Me.EnsureCreditorRegistry(dsAddClaim, coown_id, currentBuildingId, dsAdd)
                        SaveClaimFields(dsAddClaim, canClosed, reasonText, False)
                        '
                        If (chkCreateArch.Checked) Then
                            dsAddClaim.claim_group_id = newGroupId
                            dsAddClaim.prev_group_id = creditorClaim.claim_group_id
                        End If
                        '
                        CreditorClaimBO.UpdateForCoOwners(dsAddClaim, dsAddSave.CreditorClaim(0), chkCreateArch.Checked, dsAdd, Nothing, True)
                    End If
                Next
            Else
                ' An archive record keeps its own claim number, and a number that differs from the
                ' root record's needs confirmation.
                If (creditorClaim.root_id <> creditorClaim.claim_id AndAlso Me.txtClaimNo.Text <> String.Empty) Then
                    claimsDs = New CreditorRegistryDS()
                    CreditorClaimBO.GetById(creditorClaim.root_id, claimsDs, Nothing)
                    If Not claimsDs.CreditorClaim(0).Isclaim_noNull Then
                        If claimsDs.CreditorClaim(0).claim_no.ToString() <> Me.txtClaimNo.Text AndAlso
                                Not Alert.OkCancel(Me, "Номер требования архивной записи не совпадает с номером требования итоговой записи." & vbNewLine & "Продолжить создание?") Then

                            Me.DialogResult = DialogResult.None
                            Return
                        End If
                    End If
                End If
            End If

        End If

        ' Duplicate line numbers are checked only for claims outside a group.
        If (creditorClaim.Isclaim_group_idNull() AndAlso Me.txtNumberLine.Text.Length > 0) Then
            If CreditorClaimBO.IsNumberLineExist(Me._manProcId, currentBuildingId,
                                                 Me._claimKind, Me._claimSubKind,
                                                 creditorClaim.claim_id, Me.txtNumberLine.Text) Then
                If Not Alert.OkCancel(Me, "В реестре уже существует требование с таким номером записи" & vbNewLine & "Продолжить создание?") Then
                    Me.DialogResult = DialogResult.None
                    Return
                End If
            End If
        End If


        If Validation.ValidationContext.DateIsValid(Me.txtDateIn, False) Then
            Dim tmpError As String = String.Empty
            ' The entry date must fall between the previous archive record's date and the next
            ' record's date. Both messages can gather into one confirmation; for example, a date
            ' earlier than the previous one shows the first message only.
            Dim prevDate As Date = CreditorClaimBO.GetPrevDate(creditorClaim, chkCreateArch.Checked)
            Dim nextDate As Date = CreditorClaimBO.GetNextDate(creditorClaim)
            If (prevDate > CDate(txtDateIn.Text)) Then
                tmpError = tmpError & "Дата внесения меньше, чем дата внесения предыдущей архивной записи" & vbNewLine
            End If
            If (nextDate < CDate(txtDateIn.Text)) Then
                tmpError = tmpError & "Дата внесения больше, чем дата внесения следующей записи" & vbNewLine
            End If
            If (tmpError.Length > 0) Then
                If Not (Alert.OkCancel(Me, tmpError & "Продолжить создание?")) Then
                    Me.DialogResult = DialogResult.None
                    Return
                End If
            End If
        End If

        ' The main row is filled only after every confirmation on it has passed, so cancelling
        ' leaves it unchanged.
        EnsureCreditorRegistry(creditorClaim, creditorId, currentBuildingId, Me._claimDataSet)
        SaveClaimFields(creditorClaim, canClosed, reasonText, False)

        If (isGroup) Then
            ' rows holds the other active group records whose contacts are no longer co-owners;
            ' coows holds the co-owners that were not excluded.
            Dim rows As List(Of CreditorRegistryDS.CreditorClaimRow) = _groupRegistryData.CreditorClaim.Where(Function(r) _
                r.claim_id <> creditorClaim.claim_id AndAlso r.is_archive = False AndAlso Not _coOwnerIds.Contains(r._contact_id)).ToList()
            Dim coows As List(Of Guid) = _coOwnerIds.Where(Function(coown) Not _excludedContactIds.Contains(coown)).ToList

            If (chkCreateArch.Checked) Then ' создается новая группа
                Dim dsadd2 As CreditorRegistryDS

                ' prev_group_id links to the old group only if some co-owner or group row is
                ' carried over.
                If (bExecuteArch OrElse rows.Count > 0 OrElse coows.Count > 0) Then
                    creditorClaim.prev_group_id = creditorClaim.claim_group_id
                End If
                creditorClaim.claim_group_id = newGroupId ' создание новой группы

                For Each coown_id In coows
                    EnsureRegistryAndAddClaim(coown_id, _
                                      True, newGroupId, creditorClaim.prev_group_id)

                Next

                Dim dsp As CreditorRegistryDS
                ' In archive mode, each removed co-owner's active row is copied, given the current
                ' note, marked as archive and saved against its unchanged copy.
                For Each claimGroupRow As CreditorRegistryDS.CreditorClaimRow In rows
                    dsadd2 = New CreditorRegistryDS
                    dsadd2.CreditorClaim.ImportRow(claimGroupRow)
                    Dim creditorClaimCO As CreditorRegistryDS.CreditorClaimRow = dsadd2.CreditorClaim(0)
                    dsp = New CreditorRegistryDS
                    dsp.CreditorClaim.ImportRow(claimGroupRow)
                    EnsureCreditorRegistry(creditorClaimCO, claimGroupRow._contact_id, currentBuildingId, dsadd2)
                    DBCommon.SetDbValue(creditorClaimCO, "note", Me.txtNote.Text, DBCommon.DBTypeEnum.Text)
                    creditorClaimCO.is_archive = True

                    CreditorClaimBO.UpdateForCoOwners(creditorClaimCO, dsp.CreditorClaim(0), False, dsadd2, Nothing, True)
                Next
            Else 'новая запись не создется, редактируются только имеющиеся 
                ' Without archive mode, the remaining co-owners get claims with no group ids, and
                ' the rows of removed co-owners are deleted.
                For Each coown_id In coows
                    EnsureRegistryAndAddClaim(coown_id, _
                                      False, Guid.Empty, Guid.Empty)
                Next
                For Each claimGroupRow In rows
                    DeleteCoOwnerClaim(claimGroupRow)
                Next

            End If

        End If

        ' With no co-owners left, claim_group_id is cleared so the claim is no longer stored as a
        ' group record.
        If lstCoOwners.Items.Count = 0 Then
            Me._claimDataSet.CreditorClaim(0)("claim_group_id") = DBNull.Value
        End If

        'редактирование сокредиторов
        Dim coOwnersExecuteByProcedure As Boolean = Me.CanEditClaim()
        Dim coOwnersExecuteByDates As Boolean = (Not Me.IsNew AndAlso Me.GetBuildingId() <> Me._buildingId)

        If (IsNew) Then
            ' создание новой записи
            CreditorClaimBO.Create(Me._claimDataSet, "", Nothing)
            ' Setting _claimId turns IsNew false unless the form was opened with ChangeData, so
            ' every IsNew test that has to see the record as new is taken before this point,
            ' coOwnersExecuteByDates included.
            Me._claimId = creditorClaim.claim_id
            ' The registry row is written only for an included claim that already has an original
            ' registry row to compare against.
            If cbInclude.Checked AndAlso _originalDataSet.CreditorRegistry.Count > 0 Then
                'запись в реестре
                CreditorRegistryBO.Update(_claimDataSet.CreditorRegistry(0), _originalDataSet.CreditorRegistry(0), False, _claimDataSet)
            End If
            ' обновление статистики в Datamart
            DirectCast(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(Interop.Datamart.DMStatisticSections.Creditors)
        Else ' изменение 
            ' Group claims are saved through the co-owner path; others use the general update and
            ' then refresh the registry row.
            If (isGroup) Then
                CreditorClaimBO.UpdateForCoOwners(creditorClaim, _originalDataSet.CreditorClaim(0), chkCreateArch.Checked, Me._claimDataSet, Nothing, True)
            Else
                ' общий метод сохранения записи
                CreditorClaimBO.Update(creditorClaim, _originalDataSet.CreditorClaim(0), chkCreateArch.Checked, Me._claimDataSet, Nothing, True)
                If cbInclude.Checked AndAlso _originalDataSet.CreditorRegistry.Count > 0 Then
                    'запись в реестре
                    Dim creditorRegistry As CreditorRegistryDS.CreditorRegistryRow = _claimDataSet.CreditorRegistry(0)
                    ' Each registry row is made its own root before it is updated.
                    creditorRegistry.root_id = creditorRegistry.registry_id
                    CreditorRegistryBO.Update(creditorRegistry, _originalDataSet.CreditorRegistry(0), False, _claimDataSet)
                End If
            End If
        End If

        ' Building totals are saved only when CanEditClaim allowed it; the date flag says whether
        ' the building changed.
        If (coOwnersExecuteByProcedure) Then
            Me.SaveBuildingTotals(coOwnersExecuteByDates)
        End If

        ' A log entry needs ASaveLog and no debtor limit in the licence.
        If (GALRIRIX.GARTARO.Common.Settings.Instance.ASaveLog AndAlso StartupModule.PendingConfig.MaxDeptors = 0) Then
            WriteLog(creditorClaim)
        End If

    End Sub


#Region "Логирование"
    ''' <summary>
    ''' Details are built only when the action holds the creation text. An update is logged only if
    ''' _isInitialized is already true, and it then reuses the existing _logDetails.
    ''' </summary>
    Private Sub WriteLog(ByVal claim_CreditorClaim As GALRIRIX.GARTARO.Data.CreditorRegistryDS.CreditorClaimRow)
        ' _logAction is appended to on every call, so saving twice on one form repeats the
        ' building text.
        _logAction &= "Требование по """ & linkBuilding.ComboBox.Text & """"
        If (_logAction.Contains("Создана запись ")) Then
            _logDetails = String.Format("Требование кредитора {0}, объект строительства ""{1}"", дата включения: {2}, размер: {3}",
                    linkCreditor.txtText.Text,
                    linkBuilding.ComboBox.Text,
                    txtDateIncludeReason.Text,
                    Util.FormatCurrency(claim_CreditorClaim.building_sum))
            _isInitialized = True
        End If
        If _isInitialized Then
            Dim obj As LogsController = New LogsController
            obj.AddLogsToRow(claim_CreditorClaim, _logAction, _logDetails, GartaroState.CurrentUser.Id, _manProcId, False, True)
            obj.SaveLogsToDB(Nothing)
        End If
    End Sub
#End Region

#End Region

End Class
End Namespace
