' Fills the creditor claim form from the first row of the registry dataset, decides which tabs and
' controls the current queue and record state may show, and checks the entered values before
' saving. LoadClaimForm runs first: it works out _isPayerFromClaim, prunes tabs, fills the claim
' combo for the queue, and then either prefills a new claim from the text fields handed to the
' form or copies the stored row. ParseReasonText and ParseDocumentText split stored strings into
' separate controls, and history mode ends in LockClaimForm. ValidateClaimForm passes only when
' both its general context and its separate sum context pass. For grouped claims, LoadClaimHistory
' fills _coOwnerDataSet and LoadCoOwners reads it, so the co-owner list depends on history having
' been loaded first.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Common.Validation
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.DataUtils
Imports GALRIRIX.GARTARO.UIBase.Lookup

Namespace CreditorClaims
    Partial Public Class CreditorClaimForm2
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' Reads only row 0 of CreditorClaim, so the dataset must already hold the claim row. Many
        ''' later steps depend on _isPayerFromClaim, which is computed first.
        ''' </summary>
        Private Sub LoadClaimForm()
            Dim claimRow = _registryData.CreditorClaim(0)

            ' Claim mode is on when a creditor was already selected, when the queue is any of the
            ' five _3 variants, or when the row points at another claim through claim_ref_id.
            _isPayerFromClaim = _isCreditorSelected _
            OrElse (CurrentQueue = CreditorQueue.Queue3_3 _
            Or CurrentQueue = CreditorQueue.Queue10_3 _
            Or CurrentQueue = CreditorQueue.Queue43_3 _
            Or CurrentQueue = CreditorQueue.Queue44_3 _
            Or CurrentQueue = CreditorQueue.Queue50_3) _
            OrElse Not claimRow.Isclaim_ref_idNull()

            ' New, forced and archive records have no history or pledges, so those tabs go. The
            ' co-owners tab stays only for an archive record that belongs to a group.
            If IsNew OrElse _forceCreate OrElse _isArchiveRecord Then
                tabMain.TabPages.Remove(tbpHistory)
                tabMain.TabPages.Remove(tbpPawn)
                If Not _isArchiveWithGroup Then
                    tabMain.TabPages.Remove(tbpCoOwners)
                End If
            ElseIf Not (CurrentQueue = CreditorQueue.Queue3_1 Or
                CurrentQueue = CreditorQueue.Queue10_1 Or
                CurrentQueue = CreditorQueue.Queue43_1 Or
                CurrentQueue = CreditorQueue.Queue44_1 Or
                CurrentQueue = CreditorQueue.Queue50_1) Then
                tabMain.TabPages.Remove(tbpPawn)
                If _isPayerFromClaim OrElse (Not claimRow.IsstatusNull AndAlso claimRow.status = 1) Then
                    tabMain.TabPages.Remove(tbpCoOwners)
                End If
            ElseIf Not claimRow.IsstatusNull AndAlso claimRow.status = 1 Then
                tabMain.TabPages.Remove(tbpCoOwners)
            End If

            ' In claim mode and in history view the creditor cannot be picked here, so the
            ' creditor tab is removed.
            If _isPayerFromClaim OrElse _isHistoryLoaded Then
                tabMain.TabPages.Remove(tbpCreditor)
            End If

            ' Выбрать закладку
            tabMain.SelectedTab = IIf(Not _isPayerFromClaim AndAlso IsNew AndAlso ContactId = Guid.Empty, tbpCreditor, tbpGeneral)
            ' Called directly so that the setup tied to the selected tab also runs for the tab
            ' chosen just above.
            Me.OnMainTabChanged(Nothing, Nothing)

            Dim creditorClaimTable = _registryData.CreditorClaim

            If _isPayerFromClaim Then
                lblCreditor.Text = "Требование:"
                ' The P format multiplies by 100, so a stored 0.1 shows as ten percent with two
                ' decimals.
                txtPercRate.Text = String.Format("{0:P}", claimRow.perc_rate)
                txtPercPeriod.Text = claimRow.perc_period
            End If

            ' The rate and period controls are visible only in claim mode. All five controls
            ' follow the label's visibility.
            lblPercRate.Visible = _isPayerFromClaim
            txtPercRate.Visible = lblPercRate.Visible
            lblPercPeriod.Visible = lblPercRate.Visible
            txtPercPeriod.Visible = lblPercRate.Visible
            lblDay.Visible = lblPercRate.Visible

            btnPercCalculate.Visible = ShouldShowPercRate()
            ' AndAlso binds tighter than OrElse, so the last clause reads as IsNew, or
            ' _forceCreate, or (root version and not archived). The button also needs an included
            ' claim, a date_in value and a non-empty ClaimId.
            btnPercCalculate.Enabled = btnPercCalculate.Visible AndAlso
                                       cbInclude.Checked AndAlso
                                       Not claimRow.Isdate_inNull() AndAlso
                                       ClaimId <> Guid.Empty AndAlso
                                       (IsNew OrElse _forceCreate OrElse claimRow.claim_id = claimRow.root_id AndAlso Not claimRow.is_archive)

            linkCreditor.Init(New LookupSettings("Выбор кредитора", LSuiteFilters.CreditorsAndContacts, TypeLookup.Creditor), True)
            ' _isDocumentValid starts False and becomes True only in the branches where the
            ' creditor is chosen through linkCreditor rather than the combo. Later it controls the
            ' link's visibility and whether the link is required.
            _isDocumentValid = False

            pvCreditor.Visible = True
            cmbCreditorPercent.Visible = True
            ' Only the _3 queues, plus queue 2 in claim mode, fill the claim combo. The numeric
            ' pair passed matches the queue name, for example 43 and 3 for Queue43_3. Every other
            ' queue hides the combo and its validator.
            If CurrentQueue = CreditorQueue.Queue3_3 Then
                FillCreditorClaimCombo(cmbCreditorPercent, ManprocId, 3, 3, _isAmountValid, True)
            ElseIf CurrentQueue = CreditorQueue.Queue10_3 Then
                FillCreditorClaimComboForBuilderPercent(cmbCreditorPercent, ManprocId)
            ElseIf CurrentQueue = CreditorQueue.Queue43_3 Then
                FillCreditorClaimCombo(cmbCreditorPercent, ManprocId, 43, 3, False, True)
            ElseIf CurrentQueue = CreditorQueue.Queue44_3 Then
                FillCreditorClaimCombo(cmbCreditorPercent, ManprocId, 44, 3, False, True)
            ElseIf CurrentQueue = CreditorQueue.Queue50_3 Then
                FillCreditorClaimCombo(cmbCreditorPercent, ManprocId, 50, 3, False, True)
            ElseIf CurrentQueue = CreditorQueue.Queue2 AndAlso _isPayerFromClaim Then
                FillCreditorClaimCombo(cmbCreditorPercent, ManprocId, 2, 0, _isAmountValid, True)
            Else
                cmbCreditorPercent.Visible = False
                pvCreditor.Visible = False
                _isDocumentValid = True
                linkCreditor.Init(New LookupSettings("Выбор кредитора", LSuiteFilters.CreditorsAndContacts, TypeLookup.Creditor), True)
            End If

            If IsNew Then
                If WinVersion.GetWindowsVersion = 9 Then
                    pvCreditor.Visible = True
                End If

                'Если выбран контакт, то определяем его имя
                If ContactId <> Guid.Empty Then
                    Dim cont = BO.ContactBO.GetById(ContactId, Nothing)
                    Dim rowCont = cont.Contact(0)
                    If Not IsNothing(rowCont) Then
                        If rowCont.IsshortnameNull OrElse String.IsNullOrEmpty(rowCont.shortname) Then
                            linkCreditor.txtText.Text = rowCont.ContactFullName
                        Else
                            linkCreditor.txtText.Text = rowCont.shortname
                        End If
                        linkCreditor.Tag = ContactId
                    End If
                End If

                If _isPayerFromClaim OrElse _isEditing Then
                    txtClaimSumRub.Select()
                End If

                ' A new claim is prefilled from the text fields given to the form. The receipt
                ' date falls back to today's short date when no text was supplied.
                mtbDateIn.Text = _creditorOgrnText
                mtbClaimDate.Text = _claimNumberText
                If String.IsNullOrEmpty(_creditorNumberText) Then
                    mtbReceiptDate.Text = DateTime.Now.ToShortDateString
                Else
                    mtbReceiptDate.Text = _creditorNumberText
                End If

                cbInclude.Checked = _isCoOwned

                If _contactId <> Guid.Empty Then
                    ' The loop does not stop at a match, so if several items match, the last one
                    ' stays selected.
                    For Each itm As CreditorClaimComboItem In cmbCreditorPercent.Items
                        If itm.ClaimID = _contactId Then
                            cmbCreditorPercent.SelectedItem = itm
                        End If
                    Next
                End If
            Else
                If _isPayerFromClaim Then
                    ' Loads the claim this one refers to, either as a whole group or by id, so
                    ' that the matching combo item can be selected below.
                    Dim regForClaim = New CreditorRegistryDS
                    If Not creditorClaimTable(0).Isclaim_group_idNull Then
                        regForClaim = BO.CreditorClaimBO.GetByClaimGroupId(creditorClaimTable(0).claim_ref_id, Nothing)
                    Else
                        BO.CreditorClaimBO.GetById(creditorClaimTable(0).claim_ref_id, regForClaim, Nothing)
                    End If

                    Dim refClaimRow = regForClaim.CreditorClaim(0)
                    If Not refClaimRow.Isclaim_noNull() Then
                        refClaimRow.claim_no.ToString()
                    End If

                    ' An item matches on the same claim and registry, or on the same claim group
                    ' when the referenced claim has one. As the loop keeps going, the last match
                    ' wins.
                    For Each itm As CreditorClaimComboItem In cmbCreditorPercent.Items
                        If itm.ClaimID = refClaimRow.claim_id AndAlso itm.RegistryID = refClaimRow.registry_id Then
                            cmbCreditorPercent.SelectedItem = itm
                        ElseIf Not refClaimRow.Isclaim_group_idNull() AndAlso itm.ClaimGroupId = refClaimRow.claim_group_id Then
                            cmbCreditorPercent.SelectedItem = itm
                        End If
                    Next
                Else
                    ' An existing record outside claim mode shows its creditor from the row's name
                    ' and contact id instead of the combo.
                    cmbCreditorPercent.Visible = False
                    _isDocumentValid = True
                    linkCreditor.txtText.Text = creditorClaimTable(0)._name
                    linkCreditor.Tag = creditorClaimTable(0)._contact_id
                End If

                txtClaimNo.Text = DBCommon.StringDBValue(claimRow, "claim_no", DBCommon.DBTypeEnum.AllowZeroString)
                txtCreditor_no.Text = DBCommon.StringDBValue(creditorClaimTable(0), "_creditor_no", DBCommon.DBTypeEnum.StringNoTrim)
                If Not creditorClaimTable(0).Isnumber_lineNull Then
                    txtNumberLine.Text = creditorClaimTable(0).number_line.ToString
                End If

                mtbDateIn.Text = DBCommon.StringDBValue(claimRow, "date_in", DBCommon.DBTypeEnum.IsDate)
                mtbClaimDate.Text = DBCommon.StringDBValue(claimRow, "claim_date", DBCommon.DBTypeEnum.IsDate)
                mtbReceiptDate.Text = DBCommon.StringDBValue(claimRow, "receipt_date", DBCommon.DBTypeEnum.IsDate)
                cbInclude.Checked = DBCommon.BoolDBValue(claimRow, "include")
            End If

            ' The stored sum is converted to Double and split between the rouble and kopeck boxes.
            SplitAmount(Convert.ToDouble(creditorClaimTable(0).claim_sum), txtClaimSumRub.Text, txtClaimSumKop.Text)

            ' A new claim parses the texts given to the form, while an existing one parses its
            ' stored reason and claim strings. IIf evaluates both arguments, so the row lookups
            ' run for new records too.
            ParseReasonText(IIf(IsNew, _creditorInnText, DBCommon.StringDBValue(claimRow, "reason", DBCommon.DBTypeEnum.StringNoTrim)).ToString())
            ParseDocumentText(IIf(IsNew, _creditorNameText, DBCommon.StringDBValue(claimRow, "claim", DBCommon.DBTypeEnum.StringNoTrim)).ToString)

            ' A new claim in queue 3 or 10 that arrives without document text defaults its
            ' document type to "Договор".
            If IsNew AndAlso String.IsNullOrEmpty(_creditorNameText) Then
                If (Queue = 3) OrElse (Queue = 10) Then
                    cmbClaimDocumentType.Text = "Договор"
                End If
            End If

            mtbSaveChangedDate.Text = DBCommon.StringDBValue(claimRow, "save_changed_date", DBCommon.DBTypeEnum.StringNoTrim)
            txtNote.Text = DBCommon.StringDBValue(claimRow, "note", DBCommon.DBTypeEnum.StringNoTrim)

            If _isPayerFromClaim Then
                lblCommitment.Visible = False
                pawnCommitmentElementHost.Visible = False
                linkEditContact.Visible = False
            Else
                ' In Part 4 the same field is labelled as the claim kind.
                If Part = 4 Then
                    lblCommitment.Text = "Вид требования:"
                End If

                Dim commitmentText = String.Empty
                ' For a new claim, supplied text wins. Otherwise the default depends on the queue,
                ' and queues not listed leave it empty.
                If IsNew Then
                    If Not String.IsNullOrEmpty(_addressText) Then
                        commitmentText = _addressText
                    Else
                        Select Case CurrentQueue
                            Case CreditorQueue.Queue3_1, CreditorQueue.Queue3_2 : commitmentText = "Основной долг"
                            Case CreditorQueue.Queue1 : commitmentText = GetClaimBasisText()
                            Case CreditorQueue.Queue2 : commitmentText = "Задолженность по заработной плате"
                            Case CreditorQueue.Queue10_1, CreditorQueue.Queue10_2 : commitmentText = "Основной долг"
                            Case CreditorQueue.Queue12, CreditorQueue.Queue13 : commitmentText = "Основной долг"
                        End Select
                    End If
                Else
                    commitmentText = (DBCommon.StringDBValue(claimRow, "commitment", DBCommon.DBTypeEnum.StringNoTrim))
                End If
                ' Init must run before SetText so that the grid behind the commitment picker
                ' exists when the text is applied.
                Commitment.Init(New String() {"commitment_name", "non_voting", "commitment_id"},
                                New CommitmentGrid(_isCommitmentLoaded),
                                _isCommitmentLoaded)
                Commitment.SetText(commitmentText)
            End If
            txtComment.Text = DBCommon.StringDBValue(claimRow, "comment", DBCommon.DBTypeEnum.StringNoTrim)

            ' Non-empty _emailText replaces the comment read from the row.
            If Not String.IsNullOrEmpty(_emailText) Then
                txtComment.Text = _emailText
            End If

            ' Uses the same rule as the calculate button: include and exclude can be edited only
            ' on new or forced records, or on the root, non-archived version.
            cbInclude.Enabled = IsNew OrElse _forceCreate OrElse claimRow.claim_id = claimRow.root_id AndAlso Not claimRow.is_archive
            cbExclude.Enabled = cbInclude.Enabled
            mtbExcludeDate.Enabled = cbInclude.Enabled

            ' The handlers are called directly so that controls depending on the two check boxes
            ' match their current state before the exclude values are filled in.
            cbInclude_CheckedChanged(Me, EventArgs.Empty)
            cbExclude_CheckedChanged(Me, EventArgs.Empty)

            ' Archive records take their exclude data from fields set earlier. Otherwise the claim
            ' counts as excluded exactly when exclude_date is not null.
            If _isArchiveRecord Then
                cbExclude.Checked = _hasExcludeDate
                mtbExcludeDate.Text = _excludeDate
                txtExcludeReason.Text = _excludeReason
            Else
                cbExclude.Checked = Not creditorClaimTable(0).Isexclude_dateNull()
                If cbExclude.Checked Then
                    mtbExcludeDate.Text = DBCommon.StringDBValue(claimRow, "exclude_date", DBCommon.DBTypeEnum.IsDate)
                    txtExcludeReason.Text = DBCommon.StringDBValue(claimRow, "exclude_reason", DBCommon.DBTypeEnum.StringNoTrim)
                End If
            End If

            'Фокус
            If Not IsNew AndAlso Not _isCoOwned Then
                cbReason.Select()
            End If

            ' The lookup link is shown only on the paths that do not use the claim combo.
            linkCreditor.Visible = _isDocumentValid
            'Запрещаем редактирование
            If _isHistoryLoaded Then
                ' History view makes the whole form read-only after it has been filled.
                LockClaimForm()
            End If
            HideOpenReasonDocLink()

            ' The extract button appears only for existing claims, and only while the next-number
            ' box is hidden.
            btnExtractFromEGRUL.Visible = Not IsNew AndAlso Not txtNumberLineNext.Visible
        End Sub

        ''' <summary>
        ''' Loads the debtor of the current procedure. A physical person yields the alimony basis
        ''' text, anything else yields the health-damage compensation text.
        ''' </summary>
        Private Function GetClaimBasisText() As String
            Dim IsCitizen As Boolean
            IsCitizen = BO.DeptorBO.IsPhysical(BO.DeptorBO.GetById(_managerProcedureRow.deptor_id).Deptor(0))
            Dim SubTypeDebt As String = String.Empty
            If IsCitizen Then
                SubTypeDebt = "Алименты"
            Else
                SubTypeDebt = "Возмещение вреда здоровью"
            End If

            Return SubTypeDebt
        End Function

        ''' <summary>
        ''' Removes the co-owner and pledge tabs, turns inputs read-only or disabled, and hides the
        ''' date pickers so that dates cannot be changed through them either.
        ''' </summary>
        Private Sub LockClaimForm()
            tabMain.TabPages.Remove(tbpCoOwners)
            tabMain.TabPages.Remove(tbpPawn)

            ctlToolBar.Enabled = False
            ctlHistoryGrid.Enabled = False
            pawnCommitmentElementHost.Enabled = False
            cmbCreditorPercent.Enabled = False
            cmbClaimDocumentType.Enabled = False
            txtClaimNo.ReadOnly = True
            mtbClaimDate.ReadOnly = True
            txtClaimSumRub.ReadOnly = True
            txtClaimSumKop.ReadOnly = True
            txtPercRate.ReadOnly = True
            txtPercPeriod.ReadOnly = True
            mtbClaimDocumentDate.ReadOnly = True
            txtClaimDocumentNumber.ReadOnly = True
            txtComment.ReadOnly = True
            txtNumberLine.ReadOnly = True
            mtbReceiptDate.ReadOnly = True

            cbReason.Enabled = False
            mtbDateIncludeReason.ReadOnly = True
            mtbDateIn.ReadOnly = True
            cbInclude.Enabled = False
            chkCreateArch.Enabled = False
            txtNote.ReadOnly = True
            mtbSaveChangedDate.ReadOnly = True

            cbExclude.Enabled = False
            mtbExcludeDate.ReadOnly = True
            txtExcludeReason.ReadOnly = True

            Label2.Visible = False
            Label3.Visible = False
            DatePicker2.Visible = False
            dtpReceiptDate.Visible = False
            dtpClaimDocumentDate.Visible = False
            dateIncludeReason.Visible = False
            dtpDateIn.Visible = False
            DatePicker3.Visible = False

            linkCreditor.Enabled = False
            linkEditContact.Visible = False
            EfrsbMsgLink.Visible = False
            btnPercCalculate.Enabled = False
            btnPenaltiesForm.Visible = False
            btnAddCurrentCreditorClaim.Visible = False

        End Sub

        ''' <summary>
        ''' Splits the date that follows "от" out of the reason. Example: "Решение суда от
        ''' 01.02.2020" puts "01.02.2020" in the date box and "Решение суда" in cbReason.
        ''' </summary>
        Private Sub ParseReasonText(ByVal reasonText As String)
            If Not String.IsNullOrEmpty(reasonText) Then
                reasonText = AbbreviateCourtName(reasonText)
            End If

            ' The year may have two or four digits. Replace removes every "от" plus date phrase,
            ' while the date box gets the first date found anywhere in the text.
            Dim rInclude As New Regex("от\s\d\d\.\d\d\.\d\d(\d\d)?")
            Dim rIncludeDate As New Regex("\d\d\.\d\d\.\d\d(\d\d)?")

            Dim mInclude As Match = rInclude.Match(reasonText)
            If mInclude.Success Then
                ' _hasChanges is cleared while the date box is filled and is set to True
                ' afterwards.
                _hasChanges = False
                mtbDateIncludeReason.Text = rIncludeDate.Match(reasonText).Value.ToString
                _hasChanges = True
                cbReason.Text = rInclude.Replace(reasonText, "").Trim
            Else
                cbReason.Text = reasonText
            End If
        End Sub

        ''' <summary>
        ''' Splits a document string into type, number and date. Example: "Договор № 12/А от
        ''' 05.03.2019г." gives type "Договор", number "12/А" and date "05.03.2019".
        ''' </summary>
        Private Sub ParseDocumentText(ByVal documentText As String)
            Dim rIncludeDate As New Regex("\d\d\.\d\d\.\d\d(\d\d)?")
            Dim rClaimDocumentNumber As New Regex("№\s?.+")
            Dim rClaimDocumentDate As New Regex("№\s?.+\sот\s\d\d\.\d\d\.\d\d(\d\d)?(г\.)?\s*$")
            Dim rClaimDocumentDate2 As New Regex("\sот\s\d\d\.\d\d\.\d\d(\d\d)?(г\.)?\s*$")

            Dim mcClaimDocumentDate As Match = rClaimDocumentDate.Match(documentText)

            ' Main case: a "№" number followed by an "от" date at the very end. In the example,
            ' the match is "№ 12/А от 05.03.2019г." and the text before it becomes the type.
            If mcClaimDocumentDate.Success AndAlso rClaimDocumentDate.Matches(documentText).Count = 1 Then

                Dim mcON As MatchCollection
                Dim mON As Match
                Dim strON As String

                mcON = rClaimDocumentDate.Matches(documentText)
                mON = mcON(mcON.Count - 1)
                strON = mON.ToString().Trim()

                Dim mcOnlyDocumentNumber As MatchCollection
                Dim mOnlyDocumentNumber As Match
                Dim rOnlyDocumentNumber As New Regex("\sот\s\d\d\.\d\d\.\d\d(\d\d)?(г\.)?\s*")

                mcOnlyDocumentNumber = rOnlyDocumentNumber.Matches(strON)

                ' If the number part itself holds a second "от" date, the split is ambiguous and
                ' the whole string is kept as the type.
                If mcOnlyDocumentNumber.Count = 1 Then

                    cmbClaimDocumentType.Text = rClaimDocumentDate.Replace(documentText, String.Empty).Trim()

                    Dim StrDocumentNumber As String
                    mOnlyDocumentNumber = mcOnlyDocumentNumber(mcOnlyDocumentNumber.Count - 1)
                    StrDocumentNumber = mOnlyDocumentNumber.ToString()
                    mtbClaimDocumentDate.Text = rIncludeDate.Match(StrDocumentNumber).Value.ToString().Trim()

                    Dim rСheckNumber As New Regex("^№\s?")
                    ' The leading "№" and optional space are stripped first. Removing the "от"
                    ' date then leaves only the number, "12/А" in the example.
                    strON = rСheckNumber.Replace(strON, String.Empty)

                    txtClaimDocumentNumber.Text = rOnlyDocumentNumber.Replace(strON, String.Empty).Trim()

                Else
                    cmbClaimDocumentType.Text = documentText
                End If
            Else
                ' A date without a number, such as "Договор от 05.03.2019", fills only the type
                ' and date.
                If rClaimDocumentDate2.Match(documentText).Success Then
                    cmbClaimDocumentType.Text = rClaimDocumentDate2.Replace(documentText, String.Empty).Trim()
                    mtbClaimDocumentDate.Text = rIncludeDate.Match(documentText).Value.ToString().Trim()
                Else
                    ' A number without a date, such as "Счет № 7", gives type "Счет" and number
                    ' "7". Text with neither goes whole into the type.
                    If rClaimDocumentNumber.Match(documentText).Success Then
                        cmbClaimDocumentType.Text = rClaimDocumentNumber.Replace(documentText, String.Empty).Trim
                        Dim rCheckNumber As New Regex("^№\s?")
                        Dim Body As String = rClaimDocumentNumber.Match(documentText).Value.Trim
                        txtClaimDocumentNumber.Text = rCheckNumber.Replace(Body, String.Empty).Trim

                    Else
                        cmbClaimDocumentType.Text = documentText
                    End If


                End If
            End If
        End Sub

#Region "Validating"
        ''' <summary>
        ''' Required checks for the creditor link and combo feed pvCreditor. In the _3 queues, a
        ''' selected item whose claim id and group id are both empty counts as no claim chosen.
        ''' </summary>
        Private Function ValidateClaimForm() As Boolean
            Dim vc As New ValidationContext(tipValidation)

            If _isDocumentValid Then
                pvCreditor.ControlValidate(vc.ValidateRequired(linkCreditor.txtText))
            End If

            If cmbCreditorPercent.Visible Then
                pvCreditor.ControlValidate(vc.ValidateRequired(cmbCreditorPercent))
                If CurrentQueue = CreditorQueue.Queue3_3 OrElse
                    CurrentQueue = CreditorQueue.Queue10_3 OrElse
                    CurrentQueue = CreditorQueue.Queue43_3 OrElse
                    CurrentQueue = CreditorQueue.Queue44_3 OrElse
                    CurrentQueue = CreditorQueue.Queue50_3 Then
                    If cmbCreditorPercent.SelectedItem IsNot Nothing AndAlso
                        DirectCast(cmbCreditorPercent.SelectedItem, CreditorClaimComboItem).ClaimID = Guid.Empty AndAlso
                        DirectCast(cmbCreditorPercent.SelectedItem, CreditorClaimComboItem).ClaimGroupId = Guid.Empty Then
                        vc.MarkError(cmbCreditorPercent, "Выберите требование")
                        pvCreditor.ControlValidate(False)
                    Else
                        vc.MarkValid(cmbCreditorPercent)
                    End If
                Else
                    vc.MarkValid(cmbCreditorPercent)
                End If
            End If

            ' Registry fields are required only for an included claim, and queue 2 does not
            ' require a reason. The claim date must not be later than the date of entry into the
            ' registry.
            If cbInclude.Checked Then
                vc.ValidateRequired(txtClaimNo)
                vc.ValidateRequired(mtbDateIn)
                If Queue <> 2 Then
                    vc.ValidateRequired(cbReason)
                    vc.ValidateDate(mtbDateIncludeReason, False)
                End If

                vc.ValidateDateRangeGT(mtbClaimDate, mtbDateIn,
                                       "Дата возникновения требования не может быть больше даты внесения в реестр.",
                                       "Дата внесения в реестр не может быть меньше, чем дата возникновения требования.")

                ' An archive record without an exclude date may not be entered later than the
                ' final claim's entry date _claimDateIn.
                If (_isArchiveRecord AndAlso Not _hasExcludeDate) Then
                    vc.ValidateDateMax(mtbDateIn, _claimDateIn,
                                       $"Дата внесения в реестр не может быть больше даты внесения в реестр итогового требования ({_claimDateIn.ToShortDateString}).")
                End If

                If cbExclude.Checked Then
                    vc.ValidateRequired(mtbExcludeDate)
                    vc.ValidateDate(mtbExcludeDate, False)
                    vc.ValidateRequired(txtExcludeReason)
                Else
                    vc.MarkValid(mtbExcludeDate)
                    vc.MarkValid(txtExcludeReason)
                End If

                If _isPayerFromClaim Then
                    vc.ValidateRequired(txtPercRate)
                Else
                    vc.MarkValid(txtPercRate)
                End If
            Else
                vc.MarkValid(txtClaimNo)
                vc.MarkValid(mtbClaimDate)
                vc.MarkValid(mtbDateIn)
                vc.MarkValid(txtPercRate)
                vc.MarkValid(cbReason)
                vc.MarkValid(mtbDateIncludeReason)
                vc.MarkValid(mtbExcludeDate)
                vc.MarkValid(txtExcludeReason)
            End If
            ' Format checks run whether or not the claim is included, so a filled but malformed
            ' value still fails.
            vc.ValidateInteger(txtClaimNo)
            vc.ValidateDate(mtbClaimDate, False)
            vc.ValidateDate(mtbDateIn, False)
            vc.ValidateDate(mtbClaimDocumentDate, False)
            vc.ValidateDate(mtbReceiptDate, False)

            ' The sum has its own context. The pattern allows up to 14 digits in space-separated
            ' groups and an optional comma or dot with one or two decimals, for example "1 234
            ' 567,89".
            Dim sumContext As New ValidationContext(tipValidation)
            With sumContext
                .ValidateRequired(txtClaimSumRub)
                .ValidateRegEx(txtClaimSumRub, "^(\d{1,2}\s)?(\d{1,3}\s){0,3}\d{1,3}([\.\,]\d{1,2})?$",
                               "Введённое значение не является суммой")
                ' _isSavePending captures the rouble checks alone, before the kopeck checks can
                ' change the result.
                _isSavePending = .Validated
                .ValidateRequired(txtClaimSumKop)
                .ValidateInteger(txtClaimSumKop)
                If .Validated Then
                    Dim value As Decimal
                    Dim isZeroValue As Boolean = False
                    ' If parsing fails, the rouble value is not treated as zero.
                    If Decimal.TryParse(txtClaimSumRub.GetValue, NumberStyles.Float, CultureInfo.InvariantCulture,
                                        value) Then
                        isZeroValue = value.Equals(Decimal.Zero)
                    End If
                    ' The sum is rejected only when both parts are empty or zero. Roubles "0" with
                    ' kopecks "00" fail, while "0" with "50" passes.
                    If txtClaimSumRub.Text = String.Empty OrElse isZeroValue Then
                        If txtClaimSumKop.Text = String.Empty OrElse CInt(txtClaimSumKop.Text) = 0 Then
                            .MarkError(txtClaimSumRub, "Сумма должна быть больше нуля")
                        End If
                    End If
                End If
            End With

            If _isPayerFromClaim Then
                vc.ValidatePercent(txtPercRate)
                vc.ValidateInteger(txtPercPeriod)
            End If

            ' Creating an archive copy needs an integer next line number and a save date.
            If chkCreateArch.Checked Then
                vc.ValidateInteger(txtNumberLineNext)
                vc.ValidateRequired(mtbSaveChangedDate)
                vc.ValidateDate(mtbSaveChangedDate, False)
            Else
                vc.MarkValid(mtbSaveChangedDate)
            End If

            ' Both contexts must pass, so a sum error fails the form even when every other field
            ' is valid.
            Return vc.Validated AndAlso sumContext.Validated
        End Function
#End Region

        Private Sub RefreshClaimView()
            ' Pledges are reloaded only for the _1 queues, which are the ones that can keep the
            ' pledge tab. History is reloaded every time.
            If CurrentQueue = CreditorQueue.Queue3_1 _
                OrElse CurrentQueue = CreditorQueue.Queue10_1 _
                OrElse CurrentQueue = CreditorQueue.Queue43_1 _
                OrElse CurrentQueue = CreditorQueue.Queue44_1 _
                OrElse CurrentQueue = CreditorQueue.Queue50_1 Then

                ReloadPawns()
            End If
            LoadClaimHistory()
        End Sub

        Private Sub LoadClaimHistory()
            ' Nothing is loaded when Queue is 0. Clearing first keeps repeated calls from adding
            ' duplicate history rows.
            If Queue <> 0 Then
                _registryData.CreditorClaimHistory.Clear()
                Dim claimRow = _registryData.CreditorClaim(0)
                If claimRow.Isclaim_group_idNull() Then
                    BO.CreditorClaimHistoryBO.GetListByClaimID(ClaimId, DateTime.MaxValue, _registryData, Nothing)
                Else
                    ' For a grouped claim, the history of every claim in the group goes into the
                    ' same table. _coOwnerDataSet is replaced here and later read by LoadCoOwners.
                    _coOwnerDataSet = BO.CreditorClaimBO.GetByClaimGroupId(claimRow.claim_group_id, Nothing)
                    For Each groupClaim As CreditorRegistryDS.CreditorClaimRow In _coOwnerDataSet.CreditorClaim
                        BO.CreditorClaimHistoryBO.GetListByClaimID(groupClaim.claim_id, DateTime.MaxValue, _registryData, Nothing)
                    Next
                End If
                ' Sums are recalculated before the grid is bound, and button states are updated
                ' after the new history is in place.
                UpdateClaimSums()
                ctlHistoryGrid.DataSource = _registryData.CreditorClaimHistory
                UpdateButtonStates()
            End If
        End Sub

        ''' <summary>
        ''' Заполняем таб "Совладельцы"
        ''' </summary>
        Private Sub LoadCoOwners()
            ' The header shows the main creditor's name followed by a dash, and both lists are
            ' reset before refilling.
            lblMainCreditorName.Text = _registryData.CreditorClaim(0)._name & " - "

            lstCoOwners.Items.Clear()
            _coOwnerIds.Clear()

            If Not ClaimId = Guid.Empty Then
                ' Получаем реестр с кредитором
                Dim creditorRegistryWithOwner As New CreditorRegistryDS()
                ' The claim is reloaded by ClaimId to check whether it belongs to a group.
                BO.CreditorClaimBO.GetById(ClaimId, creditorRegistryWithOwner, Nothing)
                Dim claimRow As CreditorRegistryDS.CreditorClaimRow = creditorRegistryWithOwner.CreditorClaim(0)

                If Not claimRow.Isclaim_group_idNull Then

                    ' Every group member except this claim is listed. Names and contact ids are
                    ' added in step, so list index i matches _coOwnerIds(i).
                    For Each claim As CreditorRegistryDS.CreditorClaimRow In _coOwnerDataSet.CreditorClaim

                        If Not claim.claim_id = claimRow.claim_id Then
                            lstCoOwners.Items.Add(claim._name)
                            _coOwnerIds.Add(claim._contact_id)

                        End If
                    Next

                    If lstCoOwners.Items.Count > 0 Then
                        lstCoOwners.SelectedIndex = 0
                    End If

                End If
            End If

            ' All current co-owner ids are appended to the checked list, including when the list
            ' is empty.
            _checkedCoOwnerIds.AddRange(_coOwnerIds)

        End Sub

        Private Sub RefreshGrid()
            DataGridView1.Refresh()
        End Sub

    End Class
End Namespace
