' Saves a creditor claim from the form into the claim row held in _registryData, creating it or
' updating it, and carries the same edits to co-owner claims that share its claim group. SaveClaim
' first resolves the contact and runs duplicate and date checks; a cancelled confirmation sets
' DialogResult to None and returns before any claim row is written, though SaveContact has already
' run. It then fills co-owner rows and the main row through ApplyClaimFields and moves grouped
' claims to a fresh group id when an archive record is requested. Finally it persists through
' CreditorClaimBO and CreditorRegistryBO and logs through LogClaimChange.
Imports System.Text.RegularExpressions
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.UIBase
Imports Interop.Datamart
Imports GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Creditor

Namespace CreditorClaims
Partial Public Class CreditorClaimForm2
    Inherits Form
    Implements IExternalCreditor

#Region "Переменные"

#End Region

#Region "Вспомогательные методы"

    ''' <summary>
    ''' saveOption is passed straight through to ApplyClaimFields. The order matters: checks come
    ''' first, co-owner rows are filled before the main row, group ids are rewritten next, and the
    ''' database write is last.
    ''' </summary>
    Private Sub SaveClaim(ByVal saveOption As Boolean)
        FormatClaimSum()
        If Not _isPayerFromClaim Then SaveContact()
        Dim row As CreditorRegistryDS.CreditorClaimRow = _registryData.CreditorClaim(0)
        Dim hasGroup As Boolean
        Dim isCoOwnersUpdated As Boolean = False
        Dim contactId As Guid
        Dim claimsData As New CreditorRegistryDS
        ' Generated once so that co-owner rows, the main row and the percent claim all move into
        ' the same new group when an archive record is made.
        Dim newGroupId = Guid.NewGuid()
        ' The contact chosen on the form wins, and the one already on the row is kept only when
        ' the form gives Guid.Empty.
        contactId = GetContactIdForClaim()
        If contactId = Guid.Empty AndAlso Not row Is Nothing AndAlso Not row.Is_contact_idNull() Then
            contactId = row._contact_id
        End If
        row._contact_id = contactId

        hasGroup = Not row.Isclaim_group_idNull

        ' Built once, so the duplicate filter and every saved row use the same reason text.
        Dim reasonText As String = BuildReasonText()

        'insert
        If IsNew OrElse _forceCreate Then
            ' Loads the procedure's claims into claimsData so the duplicate checks below can run
            ' as in-memory DataTable.Select filters.
            CreditorClaimBO.GetFilteredList(ManprocId, claimsData, 0, 0, False, False, False, Nothing)

            ' Single quotes in the reason are doubled to fit DataTable expression syntax, so
            ' O'Neil becomes O''Neil. The claim_id condition keeps the row being saved from
            ' matching itself.
            Dim sameClaims = claimsData.CreditorClaim.Select(String.Format("_queue='{0}' AND _part='{1}' AND _contact_id='{2}' AND claim_sum='{3}' AND reason='{4}' AND claim_id<>'{5}'", Queue, Part, contactId, ParseAmount(txtClaimSumRub.GetValue, txtClaimSumKop.Text), reasonText.Replace("'", "''"), row.claim_id))
            If sameClaims.Length > 0 AndAlso Not Alert.OkCancel(Me, "В реестре уже существует кредитор с такой суммой и основанием требования" & vbCrLf & "Продолжить создание?") Then
                DialogResult = DialogResult.None

                Exit Sub
            End If

            ' The number check is skipped when Queue is 3. It only counts current root records
            ' (claim_id = root_id) that are included, not archived and not excluded.
            If txtClaimNo.Text.Length > 0 AndAlso Queue <> 3 Then
                Dim sameNumbers = claimsData.CreditorClaim.Select(String.Format("_queue='{0}' AND claim_no='{1}' AND claim_id<>'{2}' AND claim_id=root_id AND include=true AND is_archive=false AND exclude_date IS NULL", Queue, txtClaimNo.Text.Replace("'", "''"), row.claim_id))

                If sameNumbers.Length > 0 AndAlso Not Alert.OkCancel(Me, "В реестре уже существует требование с таким номером" & vbCrLf & "Продолжить создание?") Then
                    DialogResult = DialogResult.None

                    Exit Sub
                End If
            End If
            'update
        ElseIf Not row.Isclaim_group_idNull AndAlso _checkedCoOwnerIds.Count > 0 AndAlso _coOwnerIds.Count > 0 Then
            isCoOwnersUpdated = True
            'update - update(close) archive item
        ElseIf row.root_id <> row.claim_id AndAlso Not (txtClaimNo.Text = String.Empty) Then
            claimsData = New CreditorRegistryDS
            CreditorClaimBO.GetById(row.root_id, claimsData, Nothing)

            ' A root record with no claim number has nothing to compare against.
            If claimsData.CreditorClaim(0).Isclaim_noNull Then
                'skip check
            Else

                If claimsData.CreditorClaim(0).claim_no.ToString <> txtClaimNo.Text Then
                    If Not Alert.OkCancel(Me, "Номер требования архивной записи не совпадает с номером требования итоговой записи." & vbCrLf & "Продолжить создание?") Then
                        DialogResult = DialogResult.None

                        Exit Sub
                    End If
                End If
            End If
        End If

        ' Applies only to claims without a group. The server-side lookup excludes the claim itself
        ' through row.claim_id.
        If row.Isclaim_group_idNull AndAlso txtNumberLine.Text.Length > 0 AndAlso CreditorClaimBO.IsNumberLineExist(ManprocId, Guid.Empty, Queue, Part, row.claim_id, txtNumberLine.Text) Then
            If Not Alert.OkCancel(Me, "В реестре уже существует требование с таким номером записи" & vbCrLf & "Продолжить создание?") Then
                DialogResult = DialogResult.None

                Exit Sub
            End If
        End If


        Dim dateWarnings As String
        Dim prevDate As DateTime
        ' The date checks run only when date_in parses. Both warnings build up in one string, so
        ' one dialog can show both problems.
        If Validation.ValidationContext.DateIsValid(mtbDateIn, False) Then
            dateWarnings = String.Empty
            prevDate = CreditorClaimBO.GetPrevDate(row, chkCreateArch.Checked)
            Dim nextDate As DateTime = CreditorClaimBO.GetNextDate(row)

            If prevDate > CDate(mtbDateIn.Text) Then
                dateWarnings &= "Дата внесения меньше, чем дата внесения предыдущей архивной записи" & vbCrLf
            End If

            If nextDate < CDate(mtbDateIn.Text) Then
                dateWarnings &= "Дата внесения больше, чем дата внесения следующей записи" & vbCrLf
            End If

            If dateWarnings.Length > 0 AndAlso Not Alert.OkCancel(Me, dateWarnings & "Продолжить создание?") Then
                DialogResult = DialogResult.None

                Exit Sub
            End If
        End If


        ' Only co-owners that are both listed and checked are updated. Each claim is reloaded on
        ' its own, and a copy made before editing serves as the original for UpdateForCoOwners.
        If isCoOwnersUpdated Then
            Dim groupClaims = CreditorClaimBO.GetByClaimGroupId(row.claim_group_id, Nothing)

            For Each coOwnerId In _coOwnerIds
                If _checkedCoOwnerIds.Contains(coOwnerId) Then
                    Dim coOwnerClaim = groupClaims.CreditorClaim.FirstOrDefault(Function(p) p._contact_id = coOwnerId)
                    Dim coOwnerData As New CreditorRegistryDS
                    CreditorClaimBO.GetById(coOwnerClaim.claim_id, coOwnerData, Nothing)
                    Dim coOwnerRow = coOwnerData.CreditorClaim(0)
                    Dim originalData = New CreditorRegistryDS
                    ' ImportRow copies the loaded values into a separate dataset, so later edits
                    ' to coOwnerRow leave this snapshot unchanged.
                    originalData.CreditorClaim.ImportRow(coOwnerRow)

                    SyncCreditorRegistry(coOwnerRow, coOwnerId, coOwnerData)
                    ApplyClaimFields(coOwnerRow, saveOption, reasonText, False)

                    ' When an archive record is made, the co-owner joins the new group and keeps
                    ' the old one as prev_group_id.
                    If chkCreateArch.Checked Then
                        coOwnerRow.claim_group_id = newGroupId
                        coOwnerRow.prev_group_id = row.claim_group_id
                    End If
                    CreditorClaimBO.UpdateForCoOwners(coOwnerRow, originalData.CreditorClaim(0), chkCreateArch.Checked, coOwnerData, Nothing, True)
                End If
            Next
        End If
        ' The main row is filled after the co-owner rows, so the _logDetails written by
        ' ApplyClaimFields comes from this call.
        SyncCreditorRegistry(row, contactId, _registryData)
        ApplyClaimFields(row, saveOption, reasonText, False)

        If hasGroup Then
            ' Still the old group id here, because ApplyClaimFields does not touch claim_group_id.
            Dim prevGroupId = row.claim_group_id
            ' Picks non-root rows in the same group from _coOwnerDataSet that are tied to this
            ' claim by contact or by root and have a real contact.
            Dim coOwnerClaims = _coOwnerDataSet.CreditorClaim.Where(Function(p) Not p.root_id = p.claim_id AndAlso p.claim_group_id = row.claim_group_id AndAlso (p._contact_id = Me.ClaimId OrElse p.root_id = Me.ClaimId) AndAlso p._contact_id <> Guid.Empty).ToList
            ' Co-owners in the list that were not checked get new records below rather than
            ' updates.
            Dim newCoOwnerIds = _coOwnerIds.Where(Function(p) Not _checkedCoOwnerIds.Contains(p)).ToList
            If coOwnerClaims.Count > 0 Then
                Dim refData As New CreditorRegistryDS
                ' Only the first claim that refers to the old group is treated as the percent
                ' claim. Its registry moves to this claim's registry when it belonged to one of
                ' the co-owner claims.
                CreditorClaimBO.GetListByClaimRefID(prevGroupId, refData, Nothing)
                If refData.CreditorClaim.Count > 0 Then
                    Dim percentClaim = refData.CreditorClaim(0)
                    If coOwnerClaims.Select(Function(p) p.registry_id).Contains(percentClaim.registry_id) Then
                        CreditorClaimBO.SetNewRegistryIdForPercentCoOwner(Queue, percentClaim.claim_id, row.registry_id)
                    End If
                    If chkCreateArch.Checked Then
                        CreditorClaimBO.SetNewGroupIdForPercent(Queue, percentClaim.claim_id, newGroupId)
                    End If
                End If
            End If

            ' Making an archive record moves the main row to newGroupId in every case.
            ' prev_group_id is set only when co-owners are involved, or for a payer-from-claim row
            ' that had a group.
            If chkCreateArch.Checked Then
                If Me._isPayerFromClaim AndAlso Not row.Isclaim_group_idNull Then
                    row.prev_group_id = prevGroupId
                    row.claim_group_id = newGroupId
                End If

                If isCoOwnersUpdated OrElse coOwnerClaims.Count > 0 OrElse newCoOwnerIds.Count > 0 Then
                    row.prev_group_id = prevGroupId
                End If
                row.claim_group_id = newGroupId

                ' New co-owners are created straight into the new group, linked to the previous
                ' one.
                For Each newCoOwnerId In newCoOwnerIds
                    CreateRegistryRecord(newCoOwnerId, True, newGroupId, row.prev_group_id)
                Next
                ' Each existing co-owner claim is copied twice into its own datasets, one copy to
                ' edit and one as the original. Only the save date and note come from the form
                ' before it is marked as archived.
                For Each coOwnerClaim In coOwnerClaims
                    Dim archiveData = New CreditorRegistryDS
                    archiveData.CreditorClaim.ImportRow(coOwnerClaim)
                    Dim archiveRow = archiveData.CreditorClaim(0)

                    Dim originalData = New CreditorRegistryDS
                    originalData.CreditorClaim.ImportRow(coOwnerClaim)
                    SyncCreditorRegistry(archiveRow, coOwnerClaim._contact_id, archiveData)
                    DBCommon.SetDbValue(archiveRow, "save_changed_date", mtbSaveChangedDate.Text, DBCommon.DBTypeEnum.DateTime)
                    DBCommon.SetDbValue(archiveRow, "note", txtNote.Text, DBCommon.DBTypeEnum.Text)

                    archiveRow.is_archive = True
                    CreditorClaimBO.UpdateForCoOwners(archiveRow, originalData.CreditorClaim(0), False, archiveData, Nothing, True)
                Next

            Else
                ' Without an archive record, new co-owners get ungrouped records and the existing
                ' co-owner claims found above are deleted.
                For Each newCoOwnerId In newCoOwnerIds
                    CreateRegistryRecord(newCoOwnerId, False, Nothing, Nothing)
                Next

                If coOwnerClaims.Count > 0 Then
                    For Each coOwnerClaim In coOwnerClaims
                        DeleteCoOwnerClaim(coOwnerClaim)
                    Next
                End If
            End If
        End If

        Dim lastGroupId As Guid
        If hasGroup AndAlso Not row.Isclaim_group_idNull Then lastGroupId = row.claim_group_id
        ' A claim with no listed co-owners loses its group id unless it is a payer-from-claim row.
        If Not Me._isPayerFromClaim AndAlso lstCoOwners.Items.Count = 0 Then
            _registryData.CreditorClaim(0)("claim_group_id") = DBNull.Value
        End If


        Dim controller As MainMenuController

        ' There are three write paths: create, grouped update through UpdateForCoOwners, and plain
        ' update. Only create sends the datamart statistics (an extra section when Queue is 50)
        ' and copies the new claim_id into ClaimId.
        If IsNew OrElse _forceCreate Then
            CreditorClaimBO.Create(_registryData, "", Nothing)
            controller = GARTAROBaseController.Instance
            controller.SendDatamartStatistic(DMStatisticSections.__CreditorsRequirementsUpdate)
            If Queue = 50 Then controller.SendDatamartStatistic(DMStatisticSections.Дела_СУ)
            Me.ClaimId = row.claim_id
            If cbInclude.Checked AndAlso Me.RegistryDataSet.CreditorRegistry.Count > 0 AndAlso Not Me._isPayerFromClaim Then
                CreditorRegistryBO.Update(Me._registryData.CreditorRegistry(0), Me.RegistryDataSet.CreditorRegistry(0), False, _registryData)
            End If
        ElseIf hasGroup Then


            CreditorClaimBO.UpdateForCoOwners(row, Me.RegistryDataSet.CreditorClaim(0), chkCreateArch.Checked, _registryData, Nothing, True)
            'update existing archive, save records to archive

            If Not Me.RegistryDataSet.CreditorClaim(0).include AndAlso cbInclude.Checked AndAlso Me.RegistryDataSet.CreditorRegistry.Count > 0 AndAlso Not Me._isPayerFromClaim Then

                ' Runs only when a stored claim that was not included becomes included. Each group
                ' registry without a creditor number gets the next creditor number and number line
                ' for the queue, a null author and the form's date_in.
                Dim groupClaims = CreditorClaimBO.GetByClaimGroupId(lastGroupId, Nothing)

                Dim registryIds = groupClaims.CreditorClaim.Select(Function(p) p.registry_id).ToList()

                For Each registryId In registryIds
                    Dim registryData As New CreditorRegistryDS
                    CreditorRegistryBO.GetById(registryId, registryData, Nothing)
                    Dim originalRegistry As New CreditorRegistryDS
                    originalRegistry.CreditorRegistry.ImportRow(registryData.CreditorRegistry(0))
                    Dim registryRow = registryData.CreditorRegistry(0)

                    If registryRow.Iscreditor_noNull Then
                        registryRow.creditor_no = CreditorRegistryBO.GetNextCreditorNumberByQueue(Me.ManprocId, Me.Queue, Nothing)
                        registryRow.number_line = CreditorRegistryBO.GetNextNumberLine(ManprocId, Queue, Part, Nothing, Nothing)
                        registryRow.SetauthorNull()
                        DBCommon.SetDbValue(registryRow, "date_in", mtbDateIn.Text, DBCommon.DBTypeEnum.DateTime)
                        CreditorRegistryBO.Update(registryRow, originalRegistry.CreditorRegistry(0), False, registryData)
                    End If
                Next
            End If
        Else

            ' Plain update for an ungrouped existing claim. RegistryDataSet supplies the original
            ' row for comparison.
            CreditorClaimBO.Update(row, Me.RegistryDataSet.CreditorClaim(0), chkCreateArch.Checked, _registryData, Nothing, True)


            If cbInclude.Checked AndAlso Me.RegistryDataSet.CreditorRegistry.Count > 0 AndAlso Not Me._isPayerFromClaim Then
                CreditorRegistryBO.Update(Me._registryData.CreditorRegistry(0), Me.RegistryDataSet.CreditorRegistry(0), False, _registryData)
            End If
        End If

        ' The registry's is_moved flag is pushed separately, whichever write path ran.
        If _registryData.CreditorRegistry.Count > 0 Then CreditorRegistryBO.SetCreditorStatusMoved(_registryData.CreditorRegistry(0).registry_id, _registryData.CreditorRegistry(0).is_moved, Nothing)

        ' Logging is skipped under a licence with a debtor limit.
        If Settings.Instance.ASaveLog AndAlso StartupModule.PendingConfig.MaxDeptors = 0 Then LogClaimChange(row)
    End Sub


    ''' <summary>
    ''' Copies form values onto any claim row, both the main row and co-owner rows, so they end up
    ''' with the same fields. forceAddedDate stamps datetime_added even for an existing claim.
    ''' </summary>
    Private Sub ApplyClaimFields(ByVal claimRow As CreditorRegistryDS.CreditorClaimRow, ByVal saveOption As Boolean, ByVal reasonText As String, ByVal forceAddedDate As Boolean)
        ' DescribeChanges is called before any field is overwritten, so it sees the row's current
        ' values next to the form's.
        If Not IsNew AndAlso Not _forceCreate AndAlso Settings.Instance.ASaveLog Then
            _logDetails = DescribeChanges(claimRow, reasonText)
        End If

        claimRow.include = cbInclude.Checked

        ' An empty or invalid date becomes a database null, not an error. The same holds for the
        ' receipt date and date_in.
        If Validation.ValidationContext.DateIsValid(mtbClaimDate, False) Then
            DBCommon.SetDbValue(claimRow, "claim_date", mtbClaimDate.Text, DBCommon.DBTypeEnum.DateTime)
        Else
            claimRow.Setclaim_dateNull()
        End If

        If Validation.ValidationContext.DateIsValid(mtbReceiptDate, False) Then
            DBCommon.SetDbValue(claimRow, "receipt_date", mtbReceiptDate.Text, DBCommon.DBTypeEnum.DateTime)
        Else
            claimRow.Setreceipt_dateNull()
        End If

        If Validation.ValidationContext.DateIsValid(mtbDateIn, False) Then
            DBCommon.SetDbValue(claimRow, "date_in", mtbDateIn.Text, DBCommon.DBTypeEnum.DateTime)
        Else
            claimRow.Setdate_inNull()
        End If

        ' Whitespace is stripped from the ruble part before parsing, so "1 250" becomes "1250" and
        ' is then combined with the kopecks.
        Dim amountText As String = Regex.Replace(txtClaimSumRub.GetValue, "\s", "")
        DBCommon.SetDbValue(claimRow, "claim_sum", ParseAmount(amountText, txtClaimSumKop.Text).ToString, DBCommon.DBTypeEnum.Money)

        DBCommon.SetDbValue(claimRow, "reason", reasonText, DBCommon.DBTypeEnum.Text)
        claimRow.claim_is_note_vote = chbClaimIsNotVote.Checked

        ' Only included claims keep a number_line. When an archive record is made, the value comes
        ' from the next-number-line field instead of the current one.
        If claimRow.include Then
            DBCommon.SetDbValue(claimRow, "claim_no", txtClaimNo.Text, DBCommon.DBTypeEnum.Int)
            If chkCreateArch.Checked Then
                DBCommon.SetDbValue(claimRow, "number_line", txtNumberLineNext.Text, DBCommon.DBTypeEnum.Int)
            Else
                DBCommon.SetDbValue(claimRow, "number_line", txtNumberLine.Text, DBCommon.DBTypeEnum.Int)
            End If
        Else
            DBCommon.SetDbValue(claimRow, "claim_no", txtClaimNo.Text, DBCommon.DBTypeEnum.Int)
            claimRow.Setnumber_lineNull()
        End If

        ' For payer-from-claim rows the rate is stored as a fraction rounded to 4 places, so
        ' "12.5%" gives 12.5 / 100 = 0.125. The commitment is cleared.
        If Me._isPayerFromClaim Then
            claimRow.SetcommitmentNull()
            DBCommon.SetDbValue(claimRow, "perc_rate", CStr(Math.Round((CDec(txtPercRate.Text.Replace("%", "")) / 100), 4)), DBCommon.DBTypeEnum.Numeric)
            DBCommon.SetDbValue(claimRow, "perc_period", txtPercPeriod.Text, DBCommon.DBTypeEnum.Text)
        Else
            DBCommon.SetDbValue(claimRow, "commitment", Commitment.ComboBox.Text, DBCommon.DBTypeEnum.Text)

            Dim selectedCommitment As SelectCommitment = Commitment.ComboBox.SelectedItem

            ' commitment_id is written only when commitments are loaded, pawn mode is off and a
            ' non-empty commitment is selected. Otherwise the row's current value stays.
            If Me._isCommitmentLoaded AndAlso Not Me._isPawnMode AndAlso Not IsNothing(selectedCommitment) AndAlso selectedCommitment.CommitmentID <> Guid.Empty Then
                DBCommon.SetDbValue(claimRow, "commitment_id", Util.FormatGuid(selectedCommitment.CommitmentID), DBCommon.DBTypeEnum.Guid)
            End If

            claimRow.Setperc_rateNull()
            claimRow.Setperc_periodNull()
        End If

        DBCommon.SetDbValue(claimRow, "claim", BuildDocumentText(), DBCommon.DBTypeEnum.Text)

        ' The save-changed date is kept when an archive record is made from a root or new row, or
        ' when the row is itself an archive record, and only if the date parses. Otherwise it is
        ' nulled.
        If ((chkCreateArch.Checked AndAlso (claimRow.Isroot_idNull OrElse claimRow.root_id = claimRow.claim_id)) OrElse
        (Not claimRow.Isroot_idNull AndAlso Not claimRow.root_id = claimRow.claim_id)) AndAlso
        GALRIRIX.GARTARO.Common.Validation.ValidationContext.DateIsValid(mtbSaveChangedDate, False) Then
            DBCommon.SetDbValue(claimRow, "save_changed_date", mtbSaveChangedDate.Text, DBCommon.DBTypeEnum.DateTime)
        Else
            claimRow.Setsave_changed_dateNull()
        End If

        DBCommon.SetDbValue(claimRow, "note", txtNote.Text, DBCommon.DBTypeEnum.Text)

        DBCommon.SetDbValue(claimRow, "comment", txtComment.Text, DBCommon.DBTypeEnum.Text)

        ' Formatting and re-parsing the current time drops precision below what the default format
        ' shows.
        If IsNew OrElse Me._forceCreate OrElse forceAddedDate Then claimRow.datetime_added = CDate(DateTime.Now.ToString())

        ' Exclusion data is kept only on root or new rows. Archive rows always get both exclusion
        ' fields cleared.
        If cbExclude.Checked AndAlso (claimRow.Isroot_idNull OrElse claimRow.root_id = claimRow.claim_id) Then
            If Validation.ValidationContext.DateIsValid(mtbExcludeDate, False) Then
                DBCommon.SetDbValue(claimRow, "exclude_date", mtbExcludeDate.Text, DBCommon.DBTypeEnum.DateTime)
            Else
                claimRow.Setexclude_dateNull()
            End If
            DBCommon.SetDbValue(claimRow, "exclude_reason", txtExcludeReason.Text, DBCommon.DBTypeEnum.Text)
        Else
            claimRow.Setexclude_dateNull()
            claimRow.Setexclude_reasonNull()
        End If
        claimRow.canvote = Me._canVote
    End Sub


    ''' <summary>
    ''' A comment that marks a newly created record replaces the details with a summary of creditor,
    ''' inclusion date and sum, and forces logging. Otherwise a log is written only when
    ''' _hasChanges2 is already set.
    ''' </summary>
    Private Sub LogClaimChange(ByVal claimRow As CreditorRegistryDS.CreditorClaimRow)
        If Me._commentText.Contains("Создана запись ") Then
            Me._logDetails = String.Format("Требование кредитора {0}, дата включения: {1}, размер: {2}", linkCreditor.txtText.Text, mtbDateIncludeReason.Text, claimRow.claim_sum)
            Me._hasChanges2 = True
        End If
        If Me._hasChanges2 Then
            Dim logs As New LogsController
            logs.AddLogsToRow(claimRow, Me._commentText, Me._logDetails, GartaroState.CurrentUser.Id, Me.ManprocId, False, False)
            logs.SaveLogsToDB(Nothing)
        End If
    End Sub

#End Region

End Class

End Namespace
