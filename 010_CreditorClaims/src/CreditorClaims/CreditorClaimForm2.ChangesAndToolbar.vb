' Compares the edited creditor claim on the form with its stored row, saves the creditor contact,
' links the claim to a creditor registry row, and runs the commands of the form's three toolbars.
' DescribeChanges builds a readable change text from the current control values and sets the
' shared _hasChanges2 field for each difference it finds. IsClaimUnchanged compares the same
' controls with the same row and reports whether anything differs. SaveContact writes the contact
' and points linkCreditor and the edited claim at it. Toolbar clicks reach ExecuteCommand, which
' checks IsCommandEnabled against selection counts cached by UpdateButtonStates and refreshes
' those counts after a command runs.
Imports GALRIRIX.GARTARO.Data.CreditorRegistryDS
Imports GALRIRIX.GARTARO.UIBase.UI
Imports GALRIRIX.GARTARO.Common.Util
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.DataUtils
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.CreditorRegistry.Models
Imports GALRIRIX.GARTARO.Analytics.Serialization
Imports GALRIRIX.GARTARO.Common.Validation
Imports GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Creditor
Imports GARTARO.UserPermission
Imports GARTARO.Common.CS
Imports Interop.Datamart

Namespace CreditorClaims
Partial Public Class CreditorClaimForm2
    Inherits Form
    Implements IExternalCreditor

#Region "Изменение записи (закладка Основные)"

    ''' <summary>
    ''' Проверка изменений перед сохранением
    ''' </summary>
    ''' <param name="originalClaim">Исходная строка реестра.</param>
    Private Function DescribeChanges(originalClaim As CreditorClaimRow, reasonText As String) As String
        ' The text grows one fragment at a time. Only the creditor fragment has no leading ", ",
        ' so it always comes first. Example: the same creditor X and a sum changed from 100 to 150
        ' give "Требование кредитора X, изменили сумму требования: 100 на 150".
        Dim s As String = String.Empty
        'кредитор
        If originalClaim._name.Equals(linkCreditor.txtText.Text) Then
            s &= "Требование кредитора " & originalClaim._name
        Else
            s &=
                "Изменили кредитора: " & originalClaim._name &
                " на " & linkCreditor.txtText.Text
            ' _hasChanges2 is only ever set to True in this method and never cleared here.
            _hasChanges2 = True
        End If
        'дата возникновения
        If Not originalClaim.Isclaim_dateNull AndAlso
           Not originalClaim.claim_date.ToShortDateString.Equals(mtbClaimDate.Text) Then
            s &=
                ", изменили дату возникновения: " & originalClaim.claim_date.ToShortDateString &
                " на " & mtbClaimDate.Text
            _hasChanges2 = True
        ElseIf originalClaim.Isclaim_dateNull AndAlso
            ValidationContext.DateIsValid(mtbClaimDate) Then
            s &=
                ", изменили дату возникновения на " & mtbClaimDate.Text
            _hasChanges2 = True
        End If
        'дата получение требования
        If Not originalClaim.Isreceipt_dateNull AndAlso
           Not originalClaim.receipt_date.ToShortDateString.Equals(mtbReceiptDate.Text) Then
            s &=
                ", изменили дату получения требования: " & originalClaim.receipt_date.ToShortDateString &
                " на " & mtbReceiptDate.Text
            _hasChanges2 = True
        ElseIf originalClaim.Isreceipt_dateNull AndAlso
            ValidationContext.DateIsValid(mtbReceiptDate) Then
            s &=
                ", изменили дату получения требования на " & mtbReceiptDate.Text
            _hasChanges2 = True
        End If
        'сумма включения
        Dim m_claimSum As Decimal = ParseAmount(txtClaimSumRub.GetValue, txtClaimSumKop.Text)
        If originalClaim.claim_sum <> m_claimSum Then
            s &=
                ", изменили сумму требования: " & originalClaim.claim_sum &
                " на " & m_claimSum
            _hasChanges2 = True
        End If
        'основание включения
        If Not originalClaim.reason.Equals(reasonText) Then
            s &=
                ", изменили основание включения: " & originalClaim.reason &
                " на " & reasonText
            _hasChanges2 = True
        End If
        'дата включения
        If originalClaim.Isdate_inNull AndAlso
           ValidationContext.DateIsValid(mtbDateIn) Then
            s &=
                ", изменили дату включения на " & mtbDateIn.Text
            _hasChanges2 = True
        ElseIf Not originalClaim.Isdate_inNull AndAlso
           Not originalClaim.date_in.ToShortDateString.Equals(mtbDateIn.Text) Then
            s &=
                ", изменили дату включения: " & originalClaim.date_in.ToShortDateString &
                " на " & mtbDateIn.Text
            _hasChanges2 = True
        End If
        'основание возникновения
        Dim grant As String = BuildDocumentText()
        If Not originalClaim.claim.Equals(grant) Then
            s &=
                ", изменили основание возникновения: " & originalClaim.claim &
                " на " & grant
            _hasChanges2 = True
        End If
        'основание исключения
        If Not originalClaim.exclude_reason.Equals(txtExcludeReason.Text) Then
            s &=
                ", изменили основание исключения: " & originalClaim.exclude_reason &
                " на " & txtExcludeReason.Text
            _hasChanges2 = True
        End If
        'дата исключения
        If originalClaim.Isexclude_dateNull AndAlso
           ValidationContext.DateIsValid(mtbExcludeDate) Then
            s &=
                ", изменили дату исключения на " & mtbExcludeDate.Text
            _hasChanges2 = True
        ElseIf Not originalClaim.Isexclude_dateNull AndAlso
          Not originalClaim.exclude_date.ToShortDateString.Equals(mtbExcludeDate.Text) Then
            s &=
                ", изменили дату исключения: " & originalClaim.exclude_date.ToShortDateString &
                " на " & mtbExcludeDate.Text
            _hasChanges2 = True
        End If
        'дата внесения в архив
        If originalClaim.Issave_changed_dateNull AndAlso
           ValidationContext.DateIsValid(mtbSaveChangedDate) Then
            s &=
                ", изменили дату внесения в архив на " & mtbSaveChangedDate.Text
            _hasChanges2 = True
        ElseIf Not originalClaim.Issave_changed_dateNull AndAlso
          Not originalClaim.save_changed_date.ToShortDateString.Equals(mtbSaveChangedDate.Text) Then
            s &=
                ", изменили дату внесения в архив: " & originalClaim.save_changed_date.ToShortDateString &
                " на " & mtbSaveChangedDate.Text
            _hasChanges2 = True
        End If
        Return s
    End Function

    ''' <summary>
    ''' Сравнение АПУ с формой
    ''' </summary>
    ''' <param name="originalClaim">Исходная строка реестра.</param>
    Private Function IsClaimUnchanged(originalClaim As CreditorClaimRow, reasonText As String) As Boolean
        ' Both sums go through Util.FormatCurrency before comparison, so equality follows the
        ' formatted text rather than the raw Decimal values.
        Dim f As String = Util.FormatCurrency(originalClaim.claim_sum)
        Dim m_claimSum As String = Util.FormatCurrency(ParseAmount(txtClaimSumRub.GetValue, txtClaimSumKop.Text))
        ' Returns False when every checked field matches the form and True as soon as one differs.
        ' A date counts as matching when the stored date is null or the box holds no valid date,
        ' so clearing a date box alone never yields True. The line number is checked against
        ' txtNumberLineNext while the archive checkbox is checked, otherwise against
        ' txtNumberLine. The box values go through CLng and CDate, so non-numeric or unparsable
        ' text throws when the stored value is set. The creditor is not compared here.
        If (originalClaim.Isclaim_noNull OrElse
            originalClaim.claim_no = CLng(txtClaimNo.Text)) AndAlso
           originalClaim.include = cbInclude.Checked AndAlso
           (originalClaim.Isclaim_dateNull OrElse
           Not ValidationContext.DateIsValid(mtbClaimDate) OrElse
            CDate(originalClaim.claim_date) = CDate(mtbClaimDate.Text)) AndAlso
           (originalClaim.Isreceipt_dateNull OrElse
            Not ValidationContext.DateIsValid(mtbReceiptDate) OrElse
            CDate(originalClaim.receipt_date) = CDate(mtbReceiptDate.Text)) AndAlso
           (originalClaim.Isdate_inNull OrElse
            Not ValidationContext.DateIsValid(mtbDateIn) OrElse
            CDate(originalClaim.date_in) = CDate(mtbDateIn.Text)) AndAlso
            f = m_claimSum AndAlso
            originalClaim.reason = reasonText AndAlso
           (Not chkCreateArch.Checked OrElse originalClaim.Isnumber_lineNull OrElse originalClaim.number_line = CLng(txtNumberLineNext.Text)) AndAlso
           (chkCreateArch.Checked OrElse originalClaim.Isnumber_lineNull OrElse originalClaim.number_line = CLng(txtNumberLine.Text)) AndAlso
            originalClaim.claim = BuildDocumentText() AndAlso
            originalClaim.commitment = Commitment.ComboBox.Text AndAlso
           (originalClaim.Isexclude_dateNull OrElse
            Not ValidationContext.DateIsValid(mtbExcludeDate) OrElse
            CDate(originalClaim.exclude_date) = CDate(mtbExcludeDate.Text)) AndAlso
           (originalClaim.Issave_changed_dateNull OrElse
            Not ValidationContext.DateIsValid(mtbSaveChangedDate) OrElse
            CDate(originalClaim.save_changed_date) = CDate(mtbSaveChangedDate.Text)) AndAlso
            originalClaim.exclude_reason = txtExcludeReason.Text Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' сохранения редактируемого контакта
    ''' </summary>
    Private Sub SaveContact()
        ' When ParseCreditorContent leaves _creditor as Nothing, the rest of the method is skipped
        ' and nothing is saved.
        ParseCreditorContent()
        'кредитор с уникальным номером уже есть в реестре, вносим изменения
        If Not IsNothing(_creditor) Then
            ' The contact is looked up by the id in linkCreditor.Tag. When none is found, a new
            ' row is built in the separate dataset m_newDI.
            Dim m_di As ContactDS = ContactBO.GetById(New Guid(linkCreditor.Tag.ToString))
            Dim ContactRow As ContactDS.ContactRow
            Dim m_newDI As New ContactDS
            Dim newContact = True
            If m_di.Contact.Count > 0 Then
                ContactRow = m_di.Contact(0)
                newContact = False
            Else
                ContactRow = ContactBO.NewContactRow(m_newDI)
            End If
            CreditorContactMapper.ApplyCreditor(ContactRow, _contactData, _creditor)
            Dim isExists As Boolean = False
            ' Only for contacts with this one type id is the gender recomputed from the middle
            ' name. Other types keep the value ApplyCreditor set.
            If ContactRow.type_id = Guid.Parse("{00000001-0000-0000-0000-000000000000}") Then
                ContactRow.sex = StringUtils.GetGenderByMiddleName(ContactRow.middlename)
            End If

            ' For a new contact, an existing one is searched first by full name and then by short
            ' name, with the full name text used in both searches. When MergeExistingContact
            ' returns True, no new contact is created and the link and claim below are left
            ' unchanged.
            If newContact Then
                Dim fullname As String = String.Empty
                If Not ContactRow.IsContactFullNameNull Then
                    fullname = ContactRow.ContactFullName
                End If
                'проверка на существование в БД
                Dim di As ContactDS = ContactBO.ExistsByName(fullname)
                If di.Contact.Count > 0 Then
                    isExists = MergeExistingContact(di, Nothing, ContactRow)
                Else
                    Dim shortName As ContactDS = ContactBO.ExistsByShortName(fullname)
                    If shortName.Contact.Count > 0 Then
                        isExists = MergeExistingContact(shortName, Nothing, ContactRow)
                    End If
                End If
                If Not isExists Then
                    m_newDI.Contact.AddContactRow(ContactRow)
                    ContactBO.Create(m_newDI)
                    ContactLogger.LogContact(ContactRow, "", ManprocId)
                End If
            Else
                ' An existing contact is updated in the dataset it was loaded from and then
                ' logged.
                ContactBO.Update(m_di, ContactRow)
                ContactLogger.LogContact(ContactRow, "", ManprocId)
            End If
            If Not isExists Then
                ' The link shows the short name when one is set, otherwise the full name, and in
                ' both cases carries the contact id.
                If ContactRow.IsshortnameNull OrElse String.IsNullOrEmpty(ContactRow.shortname) Then
                    linkCreditor.SetValue(ContactRow.ContactFullName, ContactRow.contact_id)
                Else
                    linkCreditor.SetValue(ContactRow.shortname, ContactRow.contact_id)
                End If
                ' The edited claim now points at the saved contact, so later saving of the claim
                ' uses this id.
                _registryData.CreditorClaim(0)._contact_id = ContactRow.contact_id
            End If

            RefreshCreditorInfo()
        End If
    End Sub

    ''' <summary>
    ''' Works in one of two modes. With _isPayerFromClaim set, the claim takes its registry and
    ''' group links from the claim selected in cmbCreditorPercent. Otherwise the creditor's registry
    ''' row for ManprocId, Queue and Part is loaded into registryData or created there.
    ''' </summary>
    Private Sub SyncCreditorRegistry(
        targetClaim As CreditorClaimRow, m_contactId As Guid,
        ByRef registryData As CreditorRegistryDS)

        'если связка, то у текущей записи элемент должен быть тот же, а новый rowv не создаем
        If _isPayerFromClaim Then
            ' A selected item is required; with none, the cast yields Nothing and reading
            ' RegistryID throws.
            Dim payerClaim As CreditorClaimComboItem = CType(cmbCreditorPercent.SelectedItem, CreditorClaimComboItem)
            If payerClaim.RegistryID <> Guid.Empty Then
                registryData.CreditorClaim(0).registry_id = payerClaim.RegistryID
            End If

            ' A new group id is made only when the payer claim has a group and the claim's
            ' reference is null or differs from that group. Example: payer group G and a null
            ' reference give a fresh claim_group_id and then a reference to G.
            If registryData.CreditorClaim(0).Isclaim_ref_idNull OrElse payerClaim.ClaimGroupId <> registryData.CreditorClaim(0).claim_ref_id Then
                If payerClaim.ClaimGroupId <> Guid.Empty Then
                    registryData.CreditorClaim(0).claim_group_id = Guid.NewGuid
                End If
            End If
            ' The reference points at the payer's group when it has one, otherwise at the payer's
            ' own claim id.
            If payerClaim.ClaimGroupId = Guid.Empty Then
                registryData.CreditorClaim(0).claim_ref_id = payerClaim.ClaimID
            Else
                registryData.CreditorClaim(0).claim_ref_id = payerClaim.ClaimGroupId
            End If
        Else
            BO.CreditorRegistryBO.GetByCreditor(
                ManprocId, Queue, Part, m_contactId, registryData)

            ' No registry row exists yet for this creditor, queue and part, so a new one is built.
            If registryData.CreditorRegistry.Count = 0 Then
                Dim newRow As CreditorRegistryDS.CreditorRegistryRow = BO.CreditorRegistryBO.
                        NewCreditorRegistryRow(registryData)
                ' Numbers and the inclusion date are assigned only for claims included in the
                ' registry. A blank number above zero is used first, otherwise the next creditor
                ' number of the queue.
                If cbInclude.Checked Then
                    'Если креитфор при сводной записи внешний, то берем номер из него
                    Dim m_number As Long = FindCreditorNumber(m_contactId)
                    If m_number > 0 Then
                        newRow.creditor_no = m_number
                    Else
                        newRow.creditor_no = BO.CreditorRegistryBO.
                               GetNextCreditorNumberByQueue(ManprocId, Queue)
                    End If
                    newRow.number_line = CreditorRegistryBO.GetNextNumberLine(ManprocId, Queue, Part)
                    DBCommon.SetDbValue(newRow, "date_in", mtbDateIn.Text, DBCommon.DBTypeEnum.ctDateTime)
                End If
                newRow.contact_id = m_contactId
                newRow.queue = Queue
                newRow.part = Part
                newRow.manproc_id = ManprocId
                ' A new registry row is its own root.
                newRow.root_id = newRow.registry_id
                registryData.CreditorRegistry.AddCreditorRegistryRow(newRow)
                targetClaim.registry_id = newRow.registry_id
            Else
                Dim row As CreditorRegistryDS.CreditorRegistryRow = registryData.CreditorRegistry(0)
                ' The found row is also copied into RegistryDataSet before the claim is linked to
                ' it.
                RegistryDataSet.CreditorRegistry.ImportRow(row)
                targetClaim.registry_id = row.registry_id
                If cbInclude.Checked Then
                    ' The inclusion date only moves earlier. It is set when null or when the form
                    ' date is earlier; stored 10.05 with form 01.05 becomes 01.05, while form
                    ' 20.05 keeps 10.05.
                    If row.Isdate_inNull Then
                        DBCommon.SetDbValue(row, "date_in", mtbDateIn.Text, DBCommon.DBTypeEnum.ctDateTime)
                    ElseIf CDate(ParseDate(mtbDateIn.Text)) < row.date_in Then
                        DBCommon.SetDbValue(row, "date_in", mtbDateIn.Text, DBCommon.DBTypeEnum.ctDateTime)
                    End If
                    ' The creditor number and line number are filled only when empty, so existing
                    ' numbers are never overwritten here.
                    If row.Iscreditor_noNull OrElse String.IsNullOrEmpty(CStr(row.creditor_no)) Then
                        Dim m_number As Long = FindCreditorNumber(m_contactId)
                        If m_number > 0 Then
                            row.creditor_no = m_number
                        Else
                            row.creditor_no = BO.CreditorRegistryBO.
                               GetNextCreditorNumberByQueue(ManprocId, Queue)
                        End If
                    End If
                    If row.Isnumber_lineNull OrElse String.IsNullOrEmpty(CStr(row.number_line)) Then
                        row.number_line = CreditorRegistryBO.GetNextNumberLine(ManprocId, Queue, Part)
                    End If
                End If
            End If

            ' The claim takes its queue from registry row 0, and its reference is cleared because
            ' it is not linked to a payer claim in this mode.
            targetClaim._queue = registryData.CreditorRegistry(0).queue
            targetClaim.Setclaim_ref_idNull()
        End If
    End Sub

#End Region

    ''' <summary>
    ''' One handler serves all three toolbars; each button carries its command name in Tag.
    ''' </summary>
    Private Sub OnToolBarButtonClick(sender As Object, e As ToolBarButtonClickEventArgs) Handles ctlToolBar.ButtonClick, ctlPawnToolBar.ButtonClick, ctlCoOwnersToolbar.ButtonClick
        ExecuteCommand(CType(e.Button.Tag, String))
    End Sub

    ''' <summary>
    ''' The counts come from the last UpdateButtonStates call. ChangeRecord and PawnProperties need
    ''' exactly one selected row, DelRecord and DelPawn at least one, and any other command is
    ''' always enabled.
    ''' </summary>
    Private Function IsCommandEnabled(command As String) As Boolean
        Dim currentGrid As Boolean = _historySelectionCount > 0
        Dim allCurrentRow As Boolean = _historySelectionCount = 1
        Dim paunGrid As Boolean = _itemCount > 0
        Dim allPaunRow As Boolean = _itemCount = 1

        Dim enabled As Boolean = True

        Select Case command
            Case "ChangeRecord"
                enabled = allCurrentRow
            Case "DelRecord"
                enabled = currentGrid
            Case "PawnProperties"
                enabled = allPaunRow
            Case "DelPawn"
                enabled = paunGrid
        End Select

        Return enabled
    End Function

    Private Sub UpdateButtonStates()
        ' The counts are cached before the loops below, because IsCommandEnabled reads the fields
        ' and not the grids.
        _historySelectionCount = CountSelectedRows(ctlHistoryGrid)
        _itemCount = CountSelectedRows(ctlPawnGrid)
        Dim btn As ToolBarButton
        For Each btn In ctlToolBar.Buttons
            btn.Enabled = IsCommandEnabled(CStr(btn.Tag))
        Next

        For Each btn In ctlPawnToolBar.Buttons
            btn.Enabled = IsCommandEnabled(CStr(btn.Tag))
        Next

        For Each btn In ctlCoOwnersToolbar.Buttons
            btn.Enabled = IsCommandEnabled(CStr(btn.Tag))
        Next

        ' On an archive claim both co-owner buttons are disabled; deletion also needs a list with
        ' a selected item.
        Dim arch As Boolean = _registryData.CreditorClaim(0).is_archive
        btnDelCoOwner.Enabled = lstCoOwners.Items.Count > 0 AndAlso lstCoOwners.SelectedIndex > -1 AndAlso Not arch
        btnAddCoOwner.Enabled = Not arch
    End Sub

    Private Function CountSelectedRows(ByVal grid As DataGrid) As Integer
        If Not grid.DataSource Is Nothing Then
            ' Rows are counted through the form's BindingContext for the grid's data source. An
            ' exception from IsSelected for one row is ignored and that row is not counted.
            Dim m_itemsCount As Integer = BindingContext(grid.DataSource).Count
            Dim selectedCount As Integer = 0
            For item As Integer = 0 To m_itemsCount - 1
                Try
                    If grid.IsSelected(item) Then selectedCount += 1
                Catch
                End Try
            Next
            ' With nothing highlighted but a current row present, the count is 1, so a focused row
            ' alone enables single-row commands.
            If selectedCount = 0 AndAlso grid.CurrentRowIndex >= 0 Then
                selectedCount = 1
            End If
            Return selectedCount
        Else
            Return 0
        End If
    End Function

    Private Sub ExecuteCommand(cmdTag As String)
        Try
            ' Enablement is checked again here, so a disabled command does nothing whatever the
            ' caller. This Return also skips the UpdateButtonStates call after the Try block.
            If Not IsCommandEnabled(cmdTag) Then Return

            Select Case cmdTag
                Case "AddRecord" : EditHistoryRecord(True)
                Case "ChangeRecord" : EditHistoryRecord(False)
                Case "DelRecord" : DeleteHistoryRecord()
                Case "Sort" : SortView(_registryData.CreditorClaimHistory, String.Format("{0},{1},{2}", "date_in", "number_line", "hist_id"), False)
                Case "Refresh" : LoadClaimHistory()
                Case "AddPawn" : OpenPawnForm(True)
                Case "PawnProperties" : OpenPawnForm(False)
                Case "DelPawn" : DeletePawn()
                Case "SortPawn" : SortView(_registryData.CreditorClaimPawn, "date_in", False)
                Case "RefreshPawn" : ReloadPawns()
                Case "AddCoOwner" : AddCoOwner()
                Case "DelCoOwner" : RemoveCoOwner()
                ' An unknown tag throws NotSupportedException, which the Catch below shows as an
                ' error box.
                Case Else : Throw New NotSupportedException("Unknown command")
            End Select

        Catch ex As Exception
            Alert.ShowErrorBox(ex)
        End Try
        ' Runs after a command finishes and after any error shown by the Catch, so button states
        ' follow the new grid contents.
        UpdateButtonStates()
    End Sub

    Private Sub EditHistoryRecord(Optional addRecord As Boolean = False)
        Dim historyId As Guid = Guid.Empty
        Dim needFocusToHistoryGrid As Boolean = True

        ' Only adding a record is permission-checked, and only in enterprise mode. A check that
        ' throws shows the error and stops the method.
        If addRecord AndAlso g_IsEnterprise Then
            Try
                If Not PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Create) Then
                    Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel)
                    Return
                End If
            Catch ex As Exception
                Alert.ShowErrorBox(ex)
                Return
            End Try
        End If

        If Not addRecord Then
            historyId = GetSelectedRowId(ctlHistoryGrid, needFocusToHistoryGrid)
        End If

        ' The dialog can fill this empty dataset; a transaction left in it after OK starts the
        ' payment posting below.
        Dim paymentData As New AccountDS
        Dim claimGroupId As Guid = Guid.Empty
        With _registryData.CreditorClaim(0)
            If Not .Isclaim_group_idNull() Then claimGroupId = .claim_group_id
        End With
        Dim historyDialog As New ClaimHistoryDialog(historyId, ClaimId, New RegistryTotalsCalculator(New RegistryTotalsArgs(ManprocId, Nothing)), paymentData, ManprocId, claimGroupId)
        If historyDialog.ShowDialog() = DialogResult.OK Then
            ' For a new record the statistic is sent and the id of the created record is taken
            ' from the dialog.
            If historyId = Guid.Empty Then
                CType(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(DMStatisticSections.сrDocArrived)
                historyId = historyDialog.HistoryId
            End If
            If paymentData.AccountTransaction.Count > 0 Then
                'Проверка наличия счета (аналитика)
                Dim accounts As AccountDS = BO.AccountBO.GetAll(ManprocId)
                Dim paymentAdded As Boolean = False
                If accounts.Account.Count > 0 Then
                    paymentAdded = AddPaymentTransaction(paymentData, accounts)
                Else
                    Dim accountForm As New AccountDialog(Guid.Empty, ManprocId)
                    If accountForm.ShowDialog(Me) = DialogResult.OK Then
                        paymentAdded = AddPaymentTransaction(paymentData, BO.AccountBO.GetAll(ManprocId))
                    End If
                End If
                ' The history record is linked to the first transaction only when
                ' AddPaymentTransaction reports that the user confirmed it.
                If paymentAdded Then
                    BO.CreditorClaimHistoryBO.UpdateOutcomeIdByHistId(paymentData.AccountTransaction(0).transaction_id, historyId)
                End If
            End If
            ' The history is reloaded only after OK, so a cancelled dialog leaves the grid as it
            ' was.
            LoadClaimHistory()
        End If

    End Sub
End Class
End Namespace
