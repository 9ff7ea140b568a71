' Fills and checks a transaction edit form according to the accounting type (income, outcome or
' move between accounting groups), and can save a creditor contact taken from the contact API.
' CreateTransactionRows replaces _accountData with a fresh dataset holding one new transaction
' row, or two rows linked by merge_id for a move. PopulateFormByType reads row 0 of _accountData,
' and row 1 for a move, so that dataset must already hold those rows when it runs. It then
' relabels, shows or hides and presets controls, consulting TransactionId, IsCopy, IsPhysical and
' the linked current-claim fields. ValidateTransaction later checks the same controls through one
' ValidationContext.
Imports GALRIRIX.GARTARO
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.AccountDS
Imports GALRIRIX.GARTARO.Analytics
Imports GALRIRIX.GARTARO.UIBase.Lookup

Namespace CreditorClaims
Partial Public Class TransactionEditForm

    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Label text for a linked claim in queue 14 when an outcome is copied; both the physical and
    ''' non-physical branches use this one field, unlike queues 11 to 13, which have separate texts
    ''' per debtor kind.
    ''' </summary>
    Private Queue14Name As String

    ''' <summary>
    ''' Uses only the first contact returned by GetPostContact, maps its fields onto a new creditor
    ''' contact row, saves it and logs it against _managerProcId. Returns False when the API gives
    ''' Nothing or an empty sequence, or when Create or the log call throws. Returns True only after
    ''' both succeed.
    ''' </summary>
    Private Function SaveContactFromPost() As Boolean
        Dim s = API.ContactAPI.Instance.GetPostContact()

        If (s Is Nothing OrElse Not s.Any()) Then Return False

        Dim ds = New ContactDS()
        Dim cr = BO.ContactBO.NewContactRow(ds)
        ' The cast sits outside the Try, so an element of another type raises here and reaches the
        ' caller instead of producing False.
        Dim newContact = CType(s(0), Serialization.ContactProbiliSeparated)
        cr.inn = newContact.inn
        cr.ogrn = newContact.ogrn
        cr.director = newContact.fio
        cr.kpp = newContact.kpp
        cr.lastname = newContact.title
        cr.shortname = newContact.stitle
        ' The single region and city of the source fill both the primary and the second address
        ' slots, while address and addressf go to separate fields.
        cr.region1 = newContact.region
        cr.region2 = newContact.region
        cr.a_address = newContact.address
        cr.a_address2 = newContact.addressf
        cr.city = newContact.city
        cr.city2 = newContact.city
        cr.type_id = DBCommon.GetGuid(DBCommon.ContactType.Creditor)

        ds.Contact.AddContactRow(cr)

        ' Create and logging share one Try, so a logging exception after a successful Create still
        ' makes the method return False although the contact row was saved.
        Try
            BO.ContactBO.Create(ds)
            ContactLogger.LogContact(ds, "", _managerProcId)
        Catch ex As Exception
            Return False
        End Try

        Return True
    End Function


    ''' <summary>
    ''' Discards any previous _accountData and starts a new dataset whose first row is for the
    ''' current account and accounting type, dated today with a zero amount. t is ByRef, so the
    ''' caller receives that row. Later code reaches the second row of a move through
    ''' _accountData.AccountTransaction(1), which is where PopulateFormByType reads it.
    ''' </summary>
    Private Sub CreateTransactionRows(ByRef t As AccountTransactionRow, ByVal t2 As AccountTransactionRow)
        _accountData = New AccountDS()

        t = BO.AccountTransactionBO.NewAccountTransactionRow(_accountData)
        t.account_id = _accountId
        t.transaction_type = _accountingType
        ' Date.Now.Date drops the time of day, so both dates hold midnight of the local date.
        t.transaction_date = Date.Now.Date
        t.payment_date = Date.Now.Date
        t.amount = 0
        _accountData.AccountTransaction.AddAccountTransactionRow(t)

        ' A move is stored as two rows sharing one new merge_id. The second row copies the
        ' account, type, both dates and the zero amount of the first, so at this point both halves
        ' are identical apart from their row identity.
        If _accountingType = DBCommon.AccountingTypeEnum.Move Then
            t.merge_id = Guid.NewGuid()

            t2 = BO.AccountTransactionBO.NewAccountTransactionRow(_accountData)
            t2.account_id = t.account_id
            t2.transaction_type = t.transaction_type
            t2.transaction_date = t.transaction_date
            t2.payment_date = t.payment_date
            t2.amount = t.amount
            t2.merge_id = t.merge_id
            _accountData.AccountTransaction.AddAccountTransactionRow(t2)
        End If

    End Sub


    ''' <summary>
    ''' Row 0 drives everything after the type-specific part. The Select sets labels, visibility and
    ''' combo contents per type. The common tail then copies dates, basing, payer, amount, category,
    ''' subcategory, notes and document fields from row 0. When TransactionId is Guid.Empty,
    ''' defaults are chosen; otherwise the stored values are read from the row.
    ''' </summary>
    Private Sub PopulateFormByType()
        Dim t As AccountTransactionRow = _accountData.AccountTransaction(0)


        Select Case _accountingType
            Case DBCommon.AccountingTypeEnum.Income, DBCommon.AccountingTypeEnum.Outcome

                ' The inner Select repeats the type test so the debtor-account code after it,
                ' starting at the TransactionId <> Guid.Empty check, runs for both income and
                ' outcome.
                Select Case _accountingType
                    Case DBCommon.AccountingTypeEnum.Income
                        lblCategory.Text = "Источник поступления:"
                        lblPayer.Text = "Плательщик:"
                        lblSubcategory.Text = "Подкатегория:"

                        ' For a new income, the target combo is set to the item whose Name is
                        ' "Основной", and the debtor-account combo is filled with main accounts.
                        ' If no item has that name, the selection is left untouched.
                        If TransactionId = Guid.Empty Then
                            For i = 0 To cmbAccountTarget.Items.Count - 1
                                If CType(cmbAccountTarget.Items(i), DataUtils.NameIdComboItem).Name.Equals("Основной") Then
                                    cmbAccountTarget.SelectedIndex = i
                                    FillAccountCombo(cmbDebtorAccountTarget,
                                                        DBCommon.AccountTypeEnum.MainAccount, True)
                                End If
                            Next

                        Else

                            DataUtils.SelectNameGuidComboItem(cmbAccountTarget, t.account_id)
                        End If

                        Dim dsAC As AccountDS = BO.AccountCategoryBO.GetByType("I")

                        ' The query is deferred; the codes are enumerated in ascending order when
                        ' the combo binds them.
                        cmbCategory.DataSource = From r In dsAC.AccountCategory Select r.code Order By code

                        lblCurClaimsQueue.Visible = False
                        cmbCurClaimsQueue.Visible = False

                        pvCurClaim.Visible = False

                        cbOutcomeOnProcedure.Visible = False
                        cbOpenFormDialogCreateClaimCur.Visible = False
                        lblFullNameClaimQuque.Visible = False
                        lblHelpOutcomeOnProcedure.Visible = False
                        tbSubcategory.Visible = True

                        ' A null confirmation flag is shown as confirmed. Outcome and move apply
                        ' the same rule to outcome_is_confirmed.
                        If t.Isincome_is_confirmedNull() Then
                            cbIsConfirmed.Checked = True
                        Else
                            cbIsConfirmed.Checked = t.income_is_confirmed
                        End If

                    Case DBCommon.AccountingTypeEnum.Outcome
                        lblCategory.Text = "Вид расходов:"
                        lblSubcategory.Text = "Цель расходов:"
                        lblPayer.Text = "Получатель:"

                        ' Outcome shows the source caption on the target label and makes the payer
                        ' box read-only.
                        lblAccountTargetText.Text = lblAccountSourceText.Text
                        listDebit.Visible = True
                        tbPayer.ReadOnly = True

                        cbOutcomeOnProcedure.Checked = IsOutcomeOnProcedure

                        ' Takes the first procedure row for _managerProcId and its first debtor
                        ' row to decide IsPhysical. The physical list holds four queues and the
                        ' non-physical list five, each followed by "выбрать очередь" and "не
                        ' добавлять", so the lists have 6 and 7 items. That is why separate index
                        ' constants are used for each kind below.
                        Dim depDet = BO.DeptorBO.GetById(BO.ManagerProcedureBO.GetByManProcId(_managerProcId).ManagerProcedure(0).deptor_id).Deptor(0)
                        IsPhysical = BO.DeptorBO.IsPhysical(depDet)
                        If IsPhysical = True Then
                            cmbCurClaimsQueue.Items.AddRange({PhysicalQueue1, PhysicalQueue2, PhysicalQueue3, PhysicalQueue4, "выбрать очередь", "не добавлять"})
                        Else
                            cmbCurClaimsQueue.Items.AddRange({NonPhysicalQueue1, NonPhysicalQueue2, NonPhysicalQueue3, NonPhysicalQueue4, NonPhysicalQueue5, "выбрать очередь", "не добавлять"})
                        End If

                        ' The create-claim checkbox starts from the current user's stored
                        ' preference.
                        cbOpenFormDialogCreateClaimCur.Checked = BO.UserBO.GetById(GartaroState.CurrentUser.Id).User(0).open_create_form_claim_cur

                        ' Both branches pick the same starting queue: CategoryAIndex when any of
                        ' IsCategoryA, IsCategoryB or IsCategoryC is set, else the default for the
                        ' debtor kind. A linked claim also locks the queue combo, its label and
                        ' the create-claim checkbox.
                        If IsCurClaimLinked = True Then


                            If IsPhysical = True Then
                                If IsCategoryA = True OrElse IsCategoryB = True OrElse IsCategoryC = True Then
                                    cmbCurClaimsQueue.SelectedIndex = CategoryAIndex
                                Else
                                    cmbCurClaimsQueue.SelectedIndex = PhysicalDefaultIndex
                                End If
                            Else
                                If IsCategoryA = True OrElse IsCategoryB = True OrElse IsCategoryC = True Then
                                    cmbCurClaimsQueue.SelectedIndex = CategoryAIndex
                                Else
                                    cmbCurClaimsQueue.SelectedIndex = NonPhysicalDefaultIndex
                                End If
                            End If

                            cmbCurClaimsQueue.Enabled = False
                            lblCurClaimsQueue.Enabled = False
                            pvCurClaim.Visible = False
                            cbOpenFormDialogCreateClaimCur.Enabled = False
                        Else

                            If IsPhysical = True Then
                                If IsCategoryA = True OrElse IsCategoryB = True OrElse IsCategoryC = True Then
                                    cmbCurClaimsQueue.SelectedIndex = CategoryAIndex
                                Else
                                    cmbCurClaimsQueue.SelectedIndex = PhysicalDefaultIndex
                                End If
                            Else
                                If IsCategoryA = True OrElse IsCategoryB = True OrElse IsCategoryC = True Then
                                    cmbCurClaimsQueue.SelectedIndex = CategoryAIndex
                                Else
                                    cmbCurClaimsQueue.SelectedIndex = NonPhysicalDefaultIndex
                                End If
                            End If


                        End If


                        ' For a new outcome with nothing selected yet, the target is preset to the
                        ' item named "Собственные средства АУ", and the debtor-account combo is
                        ' filled with own accounts.
                        If TransactionId = Guid.Empty Then
                            If cmbAccountTarget.SelectedIndex = -1 Then
                                For i = 0 To cmbAccountTarget.Items.Count - 1
                                    If CType(cmbAccountTarget.Items(i), DataUtils.NameIdComboItem).Name.Equals("Собственные средства АУ") Then
                                        cmbAccountTarget.SelectedIndex = i
                                        FillAccountCombo(cmbDebtorAccountTarget,
                                                            DBCommon.AccountTypeEnum.OwnAccount, True)
                                    End If
                                Next
                            End If

                            ' A new outcome counts as an outcome on the procedure unless a current
                            ' claim is linked.
                            If IsCurClaimLinked = True Then
                                cbOutcomeOnProcedure.Checked = False
                            Else
                                cbOutcomeOnProcedure.Checked = True

                            End If

                            ' When the row names a claim that is found, its id and queue go to
                            ' CurClaimId and CurClaimQueue, the queue controls are hidden and the
                            ' link to the claim is shown instead. If FindByclaim_id returns
                            ' Nothing, only the trailing disable and show steps run.
                            If IsCurClaimLinked = True AndAlso Not t.Iscur_claim_idNull() Then

                                Dim reqDet = BO.CreditorClaimBO.GetById(t.cur_claim_id).CreditorClaim.FindByclaim_id(t.cur_claim_id)

                                If reqDet IsNot Nothing Then
                                    CurClaimId = t.cur_claim_id
                                    CurClaimQueue = reqDet._queue

                                    cmbCurClaimsQueue.Visible = False
                                    lblCurClaimsQueue.Visible = False
                                    lblFullNameClaimQuque.Visible = False
                                    cbOpenFormDialogCreateClaimCur.Visible = False


                                    If Not reqDet.Isnumber_lineNull Then CurClaimNumberLine = CInt(reqDet.number_line)

                                    Dim claimQueueNum As Integer = reqDet._queue


                                    ' The queue combo is hidden at this point, but its index is
                                    ' still set so later code reading the selection sees the
                                    ' current-claim entry for the debtor kind.
                                    If IsPhysical = True Then

                                        cmbCurClaimsQueue.SelectedIndex = CurClaimPhysicalIndex
                                    Else
                                        cmbCurClaimsQueue.SelectedIndex = CurClaimNonPhysicalIndex
                                    End If

                                End If


                                cbOpenFormDialogCreateClaimCur.Enabled = False

                                linkCurClaimRow.Visible = True

                                pvCurClaim.Visible = False

                            End If
                        Else


                            ' A copy keeps the original claim's queue. Queue 11 maps to
                            ' CategoryAIndex and queues 12 to 15 map to their own indexes, with
                            ' the label text chosen per debtor kind. Queue 15 always uses the
                            ' non-physical text, and any other queue number sets nothing. Without
                            ' a claim id, the default index for the debtor kind is selected.
                            If IsCopy = True Then
                                If Not t.Iscur_claim_idNull Then
                                    Dim reqDet = BO.CreditorClaimBO.GetById(t.cur_claim_id).CreditorClaim.FindByclaim_id(t.cur_claim_id)
                                    If reqDet IsNot Nothing Then
                                        Select Case reqDet._queue
                                            Case 11
                                                If (IsPhysical = True) Then
                                                    lblFullNameClaimQuque.Text = PhysicalQueue11Name
                                                Else
                                                    lblFullNameClaimQuque.Text = NonPhysicalQueue11Name
                                                End If
                                                cmbCurClaimsQueue.SelectedIndex = CategoryAIndex
                                            Case 12
                                                If (IsPhysical = True) Then
                                                    lblFullNameClaimQuque.Text = PhysicalQueue12Name
                                                Else
                                                    lblFullNameClaimQuque.Text = NonPhysicalQueue12Name
                                                End If
                                                cmbCurClaimsQueue.SelectedIndex = Queue12Index

                                            Case 13
                                                If (IsPhysical = True) Then
                                                    lblFullNameClaimQuque.Text = PhysicalQueue13Name
                                                Else
                                                    lblFullNameClaimQuque.Text = NonPhysicalQueue13Name
                                                End If
                                                cmbCurClaimsQueue.SelectedIndex = Queue13Index

                                            Case 14
                                                If (IsPhysical = True) Then
                                                    lblFullNameClaimQuque.Text = Queue14Name
                                                Else
                                                    lblFullNameClaimQuque.Text = Queue14Name
                                                End If
                                                cmbCurClaimsQueue.SelectedIndex = Queue14Index

                                            Case 15

                                                lblFullNameClaimQuque.Text = NonPhysicalQueue15Name
                                                cmbCurClaimsQueue.SelectedIndex = Queue15Index

                                        End Select
                                    End If
                                Else
                                    If (IsPhysical = True) Then
                                        cmbCurClaimsQueue.SelectedIndex = PhysicalDefaultIndex
                                    Else
                                        cmbCurClaimsQueue.SelectedIndex = NonPhysicalDefaultIndex
                                    End If

                                End If
                            Else
                                ' An edit that is not a copy first selects the current-claim
                                ' index; the claim block below may then hide the combo.
                                If (IsPhysical = True) Then
                                    cmbCurClaimsQueue.SelectedIndex = CurClaimPhysicalIndex
                                Else
                                    cmbCurClaimsQueue.SelectedIndex = CurClaimNonPhysicalIndex

                                End If
                            End If

                            ' A null flag keeps the value set earlier from IsOutcomeOnProcedure.
                            If Not t.Isis_outcome_on_procedureNull() Then
                                cbOutcomeOnProcedure.Checked =
                                    t.is_outcome_on_procedure
                            End If

                            If Not t.Isaccount_idNull() Then _
                                DataUtils.SelectNameGuidComboItem(cmbAccountTarget, t.account_id)

                            ' For an edited, non-copied outcome with a claim, the link caption
                            ' depends on the claim's queue. For example, _queue 2 gives "Связанное
                            ' требование кредитора", while _queue 11 gives "Связанное текущее
                            ' требование".
                            If IsCopy = False AndAlso Not t.Iscur_claim_idNull Then

                                Dim reqDet = BO.CreditorClaimBO.GetById(t.cur_claim_id).CreditorClaim.FindByclaim_id(t.cur_claim_id)
                                If reqDet IsNot Nothing Then
                                    CurClaimId = t.cur_claim_id
                                    CurClaimQueue = reqDet._queue


                                    cmbCurClaimsQueue.Visible = False
                                    lblCurClaimsQueue.Visible = False
                                    lblFullNameClaimQuque.Visible = False
                                    cbOpenFormDialogCreateClaimCur.Visible = False


                                    If Not reqDet.Isnumber_lineNull Then CurClaimNumberLine = CInt(reqDet.number_line)

                                    Dim claimQueueNum As Integer = reqDet._queue


                                    Select Case claimQueueNum
                                        Case 1 To 3
                                            linkCurClaimRow.Text = "Связанное требование кредитора"
                                        Case Else
                                            linkCurClaimRow.Text = "Связанное текущее требование"
                                    End Select

                                Else
                                    ' Claim id present but row not found: the queue combo stays
                                    ' visible, with the current-claim index selected.
                                    If (IsPhysical = True) Then
                                        cmbCurClaimsQueue.SelectedIndex = CurClaimPhysicalIndex
                                    Else
                                        cmbCurClaimsQueue.SelectedIndex = CurClaimNonPhysicalIndex
                                    End If
                                End If


                                cbOpenFormDialogCreateClaimCur.Enabled = False

                                linkCurClaimRow.Visible = True

                                pvCurClaim.Visible = False

                            End If


                        End If

                        ' Outcome takes its categories from type "E", the same source used for
                        ' moves, but binds code rather than target_code.
                        Dim dsAcEx As AccountDS = BO.AccountCategoryBO.GetByType("E")

                        cmbCategory.DataSource = From r In dsAcEx.AccountCategory Select r.code Order By code

                        ' выставляем фильтр по категориям
                        listDebit.Init(LFilters.CategoriesDebits, False)

                        If t.Isoutcome_is_confirmedNull() Then
                            cbIsConfirmed.Checked = True
                        Else
                            cbIsConfirmed.Checked = t.outcome_is_confirmed
                        End If
                End Select

                ' For a saved income or outcome, the debtor-account combo is refilled. Without
                ' deptor_account_id, the account_group of the row's account picks the type: 1
                ' gives MainAccount, 4 SpecialAccount, 3 DepositAccount, and any other value
                ' OwnAccount. With one, its account_type is used (OwnAccount when null), and that
                ' debtor account is then selected.
                If TransactionId <> Guid.Empty Then
                    If t.Isdeptor_account_idNull() Then
                        If Not t.Isaccount_idNull() Then
                            Dim account = BO.AccountBO.GetByIdWithoutOpenTransaction(t.account_id).Account(0)
                            Dim accountType As DBCommon.AccountTypeEnum = DBCommon.AccountTypeEnum.OwnAccount
                            Select Case account.account_group
                                Case 1
                                    accountType = DBCommon.AccountTypeEnum.MainAccount
                                Case 4
                                    accountType = DBCommon.AccountTypeEnum.SpecialAccount
                                Case 3
                                    accountType = DBCommon.AccountTypeEnum.DepositAccount
                            End Select
                            FillAccountCombo(cmbDebtorAccountTarget, accountType, True)
                        End If
                    Else
                        Dim debtorAccount = BO.DeptorAccountBO.GetById(t.deptor_account_id).DeptorAccount.FirstOrDefault
                        If debtorAccount.Isaccount_typeNull Then
                            FillAccountCombo(cmbDebtorAccountTarget, DBCommon.AccountTypeEnum.OwnAccount, True)
                        Else
                            FillAccountCombo(cmbDebtorAccountTarget, CType(debtorAccount.account_type,
                                        DBCommon.AccountTypeEnum), True)
                        End If
                        SelectAccountById(cmbDebtorAccountTarget, debtorAccount.deptor_account_id)
                    End If
                End If

            ' The two halves are told apart by sign: the negative one is the source. For example,
            ' with t.amount = -500 and t21.amount = 500, the source combo gets t.account_id and
            ' the target gets t21.account_id. When t.amount >= 0, including the zero amount of a
            ' new move, t is treated as the target.
            Case DBCommon.AccountingTypeEnum.Move
                Dim t21 As AccountTransactionRow = _accountData.AccountTransaction(1)

                DataUtils.SelectNameGuidComboItem(cmbAccountSource, IIf(t.amount < 0, t.account_id, t21.account_id))

                DataUtils.SelectNameGuidComboItem(cmbAccountTarget, IIf(t.amount < 0, t21.account_id, t.account_id))
                If Not TransactionId = Guid.Empty Then

                    ' A side whose row has no deptor_account_id keeps Guid.Empty. Its combo is
                    ' refilled only when the lookup returns a row with a non-null account_type,
                    ' but selection by id is attempted for both sides regardless.
                    Dim sourceID = Guid.Empty
                    Dim targetID = Guid.Empty

                    If t.amount < 0 Then
                        If Not t.Isdeptor_account_idNull Then
                            sourceID = t.deptor_account_id
                        End If
                        If Not t21.Isdeptor_account_idNull Then
                            targetID = t21.deptor_account_id
                        End If

                    Else

                        If Not t.Isdeptor_account_idNull Then
                            targetID = t.deptor_account_id
                        End If
                        If Not t21.Isdeptor_account_idNull Then
                            sourceID = t21.deptor_account_id
                        End If
                    End If
                    Dim dsaSource = BO.DeptorAccountBO.GetById(sourceID).DeptorAccount.FirstOrDefault

                    If dsaSource IsNot Nothing AndAlso Not dsaSource.Isaccount_typeNull Then
                        FillAccountCombo(cmbDebtorAccountSource, CType(dsaSource.account_type,
                                    DBCommon.AccountTypeEnum), True)
                    End If
                    Dim dsaTaget = BO.DeptorAccountBO.GetById(targetID).DeptorAccount.FirstOrDefault
                    If dsaTaget IsNot Nothing AndAlso Not dsaTaget.Isaccount_typeNull Then
                        FillAccountCombo(cmbDebtorAccountTarget, CType(dsaTaget.account_type,
                                    DBCommon.AccountTypeEnum), True)
                    End If
                    SelectAccountById(cmbDebtorAccountSource, sourceID)
                    SelectAccountById(cmbDebtorAccountTarget, targetID)

                End If
                lblCategory.Text = "Вид перевода:"

                Dim dsAcEx As AccountDS = BO.AccountCategoryBO.GetByType("E")

                ' Move categories bind target_code instead of code, ordered ascending.
                cmbCategory.DataSource = From r In dsAcEx.AccountCategory Select r.target_code Order By target_code

                gbBasing.Text = "Обоснование переноса"
                lblAccountSource.Text = "Из учётной группы:"
                lblAccountTarget.Text = "В учётную группу:"

                lblSubcategory.Text = "Цель перевода:"
                lblSubcategory.Visible =
                    True

                listDebit.Visible =
                    True

                listDebit.Init(LFilters.CategoriesDebits, False)

                lblDebtorAccountTarget.Visible = True
                cmbDebtorAccountTarget.Visible = True

                lblAccountSource.Visible = True
                pvAccountSource.Visible = True
                cmbAccountSource.Visible = True

                lblAccountSourceText.Visible = True

                lblDebtorAccountSource.Visible = True
                cmbDebtorAccountSource.Visible = True

                ' A move has no payer or claim queue, so those controls, the procedure checkbox
                ' and its help label are hidden.
                lblPayer.Visible = False
                tbPayer.Visible = False
                linkPayer.Visible =
                    False


                lblCurClaimsQueue.Visible = False
                cmbCurClaimsQueue.Visible = False

                pvCurClaim.Visible = False

                cbOutcomeOnProcedure.Visible = False
                cbOpenFormDialogCreateClaimCur.Visible = False

                lblFullNameClaimQuque.Visible = False
                lblHelpOutcomeOnProcedure.Visible = False

                cbIsConfirmed.Text =
                    "Перенос подтвержден платежным документом"

                If t.Isoutcome_is_confirmedNull() Then
                    cbIsConfirmed.Checked = True
                Else
                    cbIsConfirmed.Checked = t.outcome_is_confirmed
                End If

                ' Document number and type are editable only while the move is marked confirmed;
                ' this sets their initial state from the loaded flag.
                tbDocNum.Enabled = cbIsConfirmed.Checked
                tbDocType.Enabled = cbIsConfirmed.Checked
        End Select

        ' From here on the code runs for every accounting type, reading row 0 only.
        mtbTransactionDate.Text = Common.Util.GetDate(t.transaction_date)

        If Not t.Ispayment_dateNull() Then
            mtbPaymentDate.Text = Common.Util.GetDate(t.payment_date)
        End If


        ' Auto-basing is on exactly when no basing is stored. The handler is called directly so
        ' its effects apply even when Checked kept its value and no CheckedChanged fired.
        cbAutoBasing.Checked = t.Ispayment_basingNull
        OnAutoBasingChanged(cbAutoBasing, EventArgs.Empty)


        ' A stored basing then overwrites whatever the handler placed in the text box.
        If Not t.Ispayment_basingNull Then tbPaymentBasing.Text = t.payment_basing

        If Not t.IspayerNull Then tbPayer.Text = t.payer

        ' A copy starts at zero except for outcome, which keeps the original amount. The box shows
        ' the absolute value, so a negative move half such as -1500 displays as
        ' FormatCurrency(1500).
        If IsCopy AndAlso _accountingType <> DBCommon.AccountingTypeEnum.Outcome Then
            tbAmount.Text = Common.Util.FormatCurrency(0)
        Else
            tbAmount.Text = Common.Util.FormatCurrency(Math.Abs(t.amount))
        End If

        ' The calculation link is only ever shown here, never hidden, and only when the category
        ' text matches exactly.
        cmbCategory.SetTextAndResetFilter(t.category)
        If cmbCategory.Text = "Выплата прожиточного минимума" Then
            linkCalCulationOfAmount.Visible = True
        End If

        ' The subcategory goes into both listDebit and tbSubcategory, because which of the two is
        ' visible depends on the type.
        listDebit.SetValue(t.subcategory)
        tbSubcategory.Text = t.subcategory

        tbNotes.Text = t.notes
        If Not t.IsdocnumNull() Then tbDocNum.Text = t.docnum
        If Not t.IsdoctypeNull() Then tbDocType.Text = t.doctype

        ' An empty _accountId marks a debtor payment, and its basing is then replaced by
        ' DefaultPaymentBasing, overriding the stored or auto value set above.
        IsDebtorPayment = (_accountId = Guid.Empty)

        If IsDebtorPayment Then tbPaymentBasing.Text = DefaultPaymentBasing

    End Sub


    ''' <summary>
    ''' Collects every check in one context bound to ttValidation and returns ctx.Validated.
    ''' Type-specific checks run first. Then, for every type, both dates are required and must be
    ''' valid dates, and the amount is required and checked with ValidateCurrency, passing 0.01.
    ''' </summary>
    Private Function ValidateTransaction() As Boolean
        Dim ctx As New Common.Validation.ValidationContext(ttValidation)

        Select Case _accountingType
            Case DBCommon.AccountingTypeEnum.Income

                ' Each pv indicator mirrors the Boolean returned by the matching ctx check, so the
                ' icon and the overall result agree.
                pvAccountTarget.ControlValidate(ctx.ValidateRequired(cmbAccountTarget))

                ValidateAccountCombo(ctx, cmbDebtorAccountTarget)

            Case DBCommon.AccountingTypeEnum.Outcome
                pvAccountTarget.ControlValidate(ctx.ValidateRequired(cmbAccountTarget))

                ValidateAccountCombo(ctx, cmbDebtorAccountTarget)

                ' Outcome requires a queue selection in cmbCurClaimsQueue.
                pvCurClaim.ControlValidate(ctx.ValidateListControlSelection(cmbCurClaimsQueue))

                ' The payer is required only when a target account is selected, that account is
                ' not "Собственные средства АУ", and the queue is not "не добавлять". In every
                ' other case tbPayer is explicitly marked valid.
                If Not cmbAccountTarget.Items.Count = 0 AndAlso cmbAccountTarget.SelectedItem IsNot Nothing AndAlso Not CType(cmbAccountTarget.SelectedItem, DataUtils.NameIdComboItem).Name.Equals("Собственные средства АУ") AndAlso Not cmbCurClaimsQueue.SelectedItem.Equals("не добавлять") Then
                    ctx.ValidateRequired(tbPayer)
                Else
                    ctx.MarkValid(tbPayer)
                End If

            Case DBCommon.AccountingTypeEnum.Move
                pvAccountTarget.ControlValidate(ctx.ValidateRequired(cmbAccountTarget))
                pvAccountSource.ControlValidate(ctx.ValidateRequired(cmbAccountSource))

                ValidateAccountCombo(ctx, cmbDebtorAccountTarget)
                ValidateAccountCombo(ctx, cmbDebtorAccountSource)

                ' sol is True when source and target show the same Name; items are compared by
                ' displayed text, not by id. It stays False while either combo has no selection.
                Dim sol As Boolean = False
                If Not cmbAccountTarget.SelectedIndex = -1 AndAlso Not cmbAccountSource.SelectedIndex = -1 Then

                    Dim f As String = (CType(cmbAccountTarget.SelectedItem, DataUtils.NameIdComboItem)).Name
                    Dim s As String = (CType(cmbAccountSource.SelectedItem, DataUtils.NameIdComboItem)).Name
                    sol = (f = s)
                End If
                ' The indicator is first set valid and then overwritten with Not sol, so a
                ' same-group move ends as invalid. The message is assigned only in that case.
                If ctx.ValidateRequired(cmbAccountTarget) Then
                    pvAccountTarget.ControlValidate(True)

                    If sol Then
                        pvAccountTarget.ValidMessage = "Перенос средств в рамках одной учетной группы невозможен"
                    end if

                    pvAccountTarget.ControlValidate(not sol)

                Else
                    pvAccountTarget.ControlValidate(false)

                End If
                ' The same-group result is also handed to the context with its message, so it is
                ' recorded alongside the other checks.
                ctx.ValidateIf(cmbAccountTarget, sol, "Перенос средств в рамках одной учетной группы невозможен")


        End Select

        ctx.ValidateRequired(mtbTransactionDate)
        ctx.ValidateDate(mtbTransactionDate)

        ctx.ValidateRequired(mtbPaymentDate)
        ctx.ValidateDate(mtbPaymentDate)

        ctx.ValidateRequired(tbAmount)
        ctx.ValidateCurrency(tbAmount, 0.01)


        Return ctx.Validated
    End Function


End Class
End Namespace
