' Builds and initialises the dialog that creates, edits or copies an account transaction of type
' income, outgo or transfer. Each constructor chains to the parameterless constructor, copies its
' arguments into fields shared with the rest of the partial class, and resolves the project group
' in enterprise mode. On Load, HandleFormLoad scales the layout, applies form flags, fills the
' account combos, and then either prepares fresh rows or loads the stored transaction and narrows
' the combos by account group. It then sets the caption and log prefix, applies the preset values
' for the four preset flags, settles button state and validation, and finally binds attached
' files. The helper functions look up or create a contact, set ContactId and return the name that
' is shown as payer.
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.DataUtils
Imports DataUtils = GALRIRIX.GARTARO.DataUtils
Imports GALRIRIX.GARTARO.Analytics.Serialization
Imports GALRIRIX.GARTARO.Analytics.API
Imports GARTARO.Data.CS.AttachedFile
Imports GARTARO.Domain
Imports GARTARO.Data.CS.UserPermission

Namespace CreditorClaims
Partial Public Class TransactionEditForm
    Inherits Form

#Region " fields "

    ''' <summary>
    ''' Returns the first row of the transaction table, or Nothing when the table is empty; it
    ''' throws if _accountData itself is Nothing, so read it only after a constructor or
    ''' HandleFormLoad has filled that field.
    ''' </summary>
    Private ReadOnly Property TransactionRow As AccountDS.AccountTransactionRow
        Get
            Return _accountData.AccountTransaction.FirstOrDefault()
        End Get
    End Property

#Region "Настройки формы"
#End Region


#Region "Проверка на изменения"

    ''' <summary>
    ''' Set in HandleFormLoad per accounting type, but only when Settings.Instance.ASaveLog is on;
    ''' otherwise it stays Nothing.
    ''' </summary>
    Private _logPrefixText As String
#End Region

#End Region

    ''' <summary>
    ''' Добавление/изменение поступления 
    ''' </summary>
    ''' <param name="manproc_id"></param>
    ''' <param name="transaction_id"></param>
    ''' <param name="account_id"></param>
    ''' <param name="accountingType"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal manproc_id As Guid, _
                   ByVal transaction_id As Guid, _
                   ByVal account_id As Guid, _
                   ByVal accountingType As DBCommon.AccountingTypeEnum, _
                   Optional ByVal asCopy As Boolean = False, _
                   Optional ByVal isNew As Boolean = False, _
                   Optional ByVal moreEnabled As Boolean = False, _
                   Optional ByVal curClaimLinked As Boolean = False, _
                   Optional ByVal creditorRegistry As CreditorRegistryDS = Nothing, _
                   Optional ByVal contactGuid As Guid = Nothing, _
                   Optional ByVal outcomeOnProcedure As Boolean = True, _
                   Optional ByVal debtId As Nullable(Of Guid) = Nothing, _
                   Optional ByRef accountDataset As AccountDS = Nothing,
                   Optional ByVal category As String = Nothing,
                   Optional ByVal claim_id As Guid = Nothing)
        ' Chains to the parameterless constructor before any field is assigned, so whatever that
        ' constructor initialises already exists; every overload in this file keeps this order.
        Me.New()

        _managerProcId = manproc_id
        ' An omitted Guid argument arrives as Guid.Empty, which makes HandleFormLoad take its
        ' new-transaction branch instead of loading a stored transaction.
        TransactionId = transaction_id
        _accountId = account_id
        _accountingType = accountingType
        _accountCategory = New BO.AccountCategoryCash
        IsCopy = asCopy
        _isNewTransaction = isNew
        IsMoreTransactionsEnabled = moreEnabled
        IsCurClaimLinked = curClaimLinked
        _creditorRegistryData = creditorRegistry
        ContactId = contactGuid
        IsOutcomeOnProcedure = outcomeOnProcedure
        ' The dataset goes to CurrentAccount, not to _accountData, so HandleFormLoad still fetches
        ' the transaction itself when TransactionId is set.
        CurrentAccount = accountDataset
        DebtorDebtId = debtId
        ' A non-empty category name is applied to cmbCategory at the very end of load, so it
        ' overrides any preset category.
        _categoryName = category
        _openedClaimId = claim_id

        ' Enterprise mode only: the project group is resolved from the manager procedure id, and
        ' each overload repeats this as its last step.
        If Common.g_IsEnterprise Then
            _projectGroup = ProjectGroupController.Instance.GetByManProcId(_managerProcId)
        End If
    End Sub

    Public Sub New(ByVal manproc_id As Guid,
                   ByVal transaction_id As Guid,
                   ByVal accountingType As DBCommon.AccountingTypeEnum,
                   ByVal isPostCheck As Boolean,
                   Optional moreEnabled As Boolean = True,
                   Optional ByVal isEfrsb As Boolean = False,
                   Optional isNewspaper As Boolean = False,
                   Optional ByVal isLivingWage As Boolean = False,
                   Optional ByVal creditorRegistry As CreditorRegistryDS = Nothing,
                   Optional ByVal contactGuid As Guid = Nothing,
                   Optional ByVal asCopy As Boolean = False,
                   Optional formLoaded As Boolean = False)
        ' Overload for the preset registrations; the account id is always Guid.Empty and the
        ' transaction is never marked new here.
        Me.New()

        _managerProcId = manproc_id
        TransactionId = transaction_id
        _accountId = Guid.Empty
        _accountingType = accountingType
        _accountCategory = New BO.AccountCategoryCash
        IsCopy = asCopy
        _isNewTransaction = False
        ' The four flags isPostCheck, isEfrsb, isNewspaper and isLivingWage map to IsCategoryA,
        ' IsCategoryB, IsCategoryC and IsManagerProcedure; if any of them is true, HandleFormLoad
        ' runs its preset block.
        IsCategoryA = isPostCheck
        IsCategoryB = isEfrsb
        IsCategoryC = isNewspaper
        IsManagerProcedure = isLivingWage
        IsMoreTransactionsEnabled = moreEnabled
        _creditorRegistryData = creditorRegistry
        ContactId = contactGuid
        ' When true, HandleFormLoad disables the tabs and the extra-transaction button once
        ' loading ends, so the form opens for viewing only.
        _isFormLoaded = formLoaded

        If Common.g_IsEnterprise Then
            _projectGroup = ProjectGroupController.Instance.GetByManProcId(_managerProcId)
        End If
    End Sub

    ''' <summary>
    ''' добавление 
    ''' </summary>
    ''' <param name="manproc_id"></param>
    ''' <param name="account_id"></param>
    ''' <param name="notes">примечание</param>
    ''' <param name="amount">сумма</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal manproc_id As Guid, _
                   ByVal account_id As Guid, _
                   ByVal accountingType As DBCommon.AccountingTypeEnum, _
                   ByVal notes As String, _
                   ByVal amount As Decimal)
        ' Add overload that always behaves as the IsCategoryA preset; notes and amount are kept
        ' and copied into the controls during load.
        Me.New()

        _managerProcId = manproc_id
        TransactionId = account_id
        _accountId = Guid.Empty
        _accountingType = accountingType
        IsCategoryA = True
        ' The notes text is stored as _docNumberText, which the IsCategoryA preset writes into
        ' tbNotes rather than into the document number box.
        _docNumberText = notes
        ' A zero amount leaves _amountValue at its default, and load formats an amount only when
        ' it is non-zero, so zero leaves tbAmount untouched.
        If amount <> 0 Then
            _amountValue = amount
        End If

        If Common.g_IsEnterprise Then
            _projectGroup = ProjectGroupController.Instance.GetByManProcId(_managerProcId)
        End If
    End Sub
    ''' <summary>
    '''  Добавление на основе копирования 
    ''' </summary>
    ''' <param name="manproc_id"></param>
    ''' <param name="sourceRow"></param>
    ''' <param name="accountingType"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal manproc_id As Guid, _
                   ByVal sourceRow As AccountDS.AccountTransactionRow, _
                   ByVal accountingType As DBCommon.AccountingTypeEnum, _
                   Optional ByVal asCopy As Boolean = False, _
                   Optional ByVal isNew As Boolean = False, _
                   Optional ByVal curClaimLinked As Boolean = False, _
                   Optional ByVal outcomeOnProcedure As Boolean = True)
        ' Copy overload: builds a new one-row dataset from sourceRow and resets both dates to
        ' today's date.
        Me.New()

        _managerProcId = manproc_id
        _accountingType = accountingType
        _accountCategory = New BO.AccountCategoryCash
        IsCopy = asCopy
        _isNewTransaction = isNew
        _accountData = New AccountDS
        IsCurClaimLinked = curClaimLinked
        IsOutcomeOnProcedure = outcomeOnProcedure

        ' The row comes from the business-object factory so its defaults are set first; the fields
        ' below then overwrite only what is copied.
        Dim account_transactionRow = BO.AccountTransactionBO.NewAccountTransactionRow(_accountData)
        account_transactionRow.transaction_type = _accountingType
        account_transactionRow.transaction_date = Date.Now.Date
        account_transactionRow.payment_date = Date.Now.Date
        account_transactionRow.category = sourceRow.category
        ' Nullable columns are copied only when the source holds a value, because reading a null
        ' column of a typed DataRow throws.
        If Not sourceRow.Isaccount_idNull Then account_transactionRow.account_id = sourceRow.account_id
        ' The source id becomes TransactionId, so load takes the edit branch; it keeps this
        ' dataset because it already has a row, and with IsCopy the id is cleared at the end of
        ' load.
        TransactionId = sourceRow.transaction_id
        ' The confirmation flag is copied only for income rows.
        If accountingType = DBCommon.AccountingTypeEnum.Income Then account_transactionRow.income_is_confirmed = sourceRow.income_is_confirmed
        account_transactionRow.payer = sourceRow.payer
        account_transactionRow.amount = sourceRow.amount
        account_transactionRow.notes = sourceRow.notes
        If Not sourceRow.Issale_item_idNull Then account_transactionRow.sale_item_id = sourceRow.sale_item_id
        If Not sourceRow.Issale_debtor_debt_idNull Then account_transactionRow.sale_debtor_debt_id = sourceRow.sale_debtor_debt_id
        ' Adding the row makes the table non-empty, which stops HandleFormLoad from fetching by id
        ' or calling CreateTransactionRows.
        _accountData.AccountTransaction.AddAccountTransactionRow(account_transactionRow)

        If Common.g_IsEnterprise Then
            _projectGroup = ProjectGroupController.Instance.GetByManProcId(_managerProcId)
        End If
    End Sub
    ''' <summary>
    '''  Добавление на основе копирования оплаты имущественного взноса 
    ''' </summary>
    ''' <param name="manproc_id"></param>
    ''' <param name="dataset"></param>
    ''' <param name="accountingType"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal manproc_id As Guid, _
                   ByVal dataset As AccountDS, _
                   ByVal accountingType As DBCommon.AccountingTypeEnum, _
                   Optional ByVal asCopy As Boolean = False, _
                   Optional ByVal isNew As Boolean = False, _
                   Optional ByVal curClaimLinked As Boolean = False, _
                   Optional ByVal outcomeOnProcedure As Boolean = True)
        Me.New()

        _managerProcId = manproc_id
        _accountingType = accountingType
        _accountCategory = New BO.AccountCategoryCash
        IsCopy = asCopy
        _isNewTransaction = isNew
        ' The caller's dataset is used as it is; TransactionId and _accountId are not set by this
        ' overload.
        _accountData = dataset
        IsCurClaimLinked = curClaimLinked
        IsOutcomeOnProcedure = outcomeOnProcedure

        If Common.g_IsEnterprise Then
            _projectGroup = ProjectGroupController.Instance.GetByManProcId(_managerProcId)
        End If
    End Sub

    Public Sub New(ByVal manproc_id As Guid,
                   ByVal dataset As AccountDS, Optional ByVal transaction_id As Guid = Nothing, Optional ByVal claim_id As Guid = Nothing, Optional ByVal moreEnabled As Boolean = False, Optional ByVal curClaimLinked As Boolean = False, Optional ByVal creditorRegistry As CreditorRegistryDS = Nothing)

        Me.New()

        ' First throws when the table is empty, so callers must pass a dataset with at least one
        ' transaction row.
        Dim row As AccountDS.AccountTransactionRow = dataset.AccountTransaction.First
        _accountData = dataset
        _creditorRegistryData = creditorRegistry
        _managerProcId = manproc_id
        TransactionId = transaction_id
        ' Account id and accounting type come from the first row, not from arguments.
        _accountId = row.account_id
        _accountingType = row.transaction_type
        _accountCategory = New BO.AccountCategoryCash
        IsMoreTransactionsEnabled = moreEnabled
        IsCurClaimLinked = curClaimLinked
        ' A null outcome-on-procedure value counts as False, and a null category as an empty
        ' string, which load then skips.
        IsOutcomeOnProcedure = If(row.Isis_outcome_on_procedureNull, False, row.is_outcome_on_procedure)
        _categoryName = If(row.IscategoryNull, String.Empty, row.category)

        _openedClaimId = claim_id

        If Common.g_IsEnterprise Then
            _projectGroup = ProjectGroupController.Instance.GetByManProcId(_managerProcId)
        End If
    End Sub

#Region "Methods/Эвенты"

#Region "Init & Load & Edit"
    ''' <summary>
    ''' Multiplies the tab header size by DpiX/96 and grows the form by the extra tab height; for
    ''' example at 144 DPI the scale is 1.5, a 20 px tab becomes 30 px, and the form grows by 10 px.
    ''' </summary>
    Private Sub ScaleForDpi()
        Dim itemHeight As Integer
        Using graphics = CreateGraphics()
            Dim dpiScale As Double = graphics.DpiX / 96.0F

            ' This guard also returns before the combo setup below, because Exit Sub leaves the
            ' whole method.
            If dpiScale = 0 Then Exit Sub

            Dim tabHeight = tcProps.ItemSize.Height

            tcProps.ItemSize = New Size(CInt(tcProps.ItemSize.Width * dpiScale), CInt(tabHeight * dpiScale))

            Dim heightAddit As Double = tcProps.ItemSize.Height - tabHeight
            Me.Height = CInt(Me.Height + heightAddit)
        End Using

        ' The item height is read before DrawMode changes to OwnerDrawFixed and then written to
        ' both combos, so the two debtor account combos end up with the target combo's height.
        itemHeight = cmbDebtorAccountTarget.ItemHeight
        cmbDebtorAccountSource.DrawMode = DrawMode.OwnerDrawFixed
        cmbDebtorAccountTarget.DrawMode = DrawMode.OwnerDrawFixed
        cmbDebtorAccountSource.ItemHeight = itemHeight
        cmbDebtorAccountTarget.ItemHeight = itemHeight
    End Sub

    ''' <summary>
    ''' Order matters here: the combos are filled before any item is selected, the data is loaded
    ''' before the caption and presets use it, and TransactionId is cleared for copies only after
    ''' everything else has read it.
    ''' </summary>
    Private Sub HandleFormLoad(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ScaleForDpi()

        ApplyFormSettings()

        Me._debtorAccountData = BO.DeptorAccountBO.GetByManprocId(Me._managerProcId)

        Dim m_osVer As Int32 = WinVersion.GetWindowsVersion()
        ' True only when the version value is exactly 10 or 11; in that case the target validator
        ' becomes visible.
        Dim m_isEight = (m_osVer = 11 Or m_osVer = 10)

        Me.pvAccountTarget.Visible = m_isEight

        If _accountingType = DBCommon.AccountingTypeEnum.Transfer Then
            ' The source validator is shown only for transfers; for other types it keeps its
            ' designer visibility.
            Me.pvAccountSource.Visible = m_isEight
        End If

        ' This visibility is recomputed further down, so the later block decides the final state.
        btnMoreAccountTransaction.Visible = IsMoreTransactionsEnabled
        DataUtils.FillAccountCombo(cmbAccountSource, _managerProcId)
        DataUtils.FillAccountCombo(cmbAccountTarget, _managerProcId)

#Region "Он же создает дополнительные строки в первый раз когда открывается окно"
        If Me.TransactionId = Guid.Empty Then
            ' Rows are created only when no constructor supplied any, so rows from the copy and
            ' dataset overloads are kept.
            If _accountData Is Nothing OrElse Not _accountData.AccountTransaction.Any Then
                Dim sourceRow As AccountDS.AccountTransactionRow = Nothing
                Dim targetRow As AccountDS.AccountTransactionRow = Nothing
                Me.CreateTransactionRows(sourceRow, targetRow)
            End If
            ' The debtor account combos are filled with all account types only for new
            ' transactions.
            Me.FillAccountCombo(Me.cmbDebtorAccountTarget, DBCommon.AccountTypeEnum.All, True)
            Me.FillAccountCombo(Me.cmbDebtorAccountSource, DBCommon.AccountTypeEnum.All, True)

            If Settings.Instance.ASaveLog Then
                Me._createdLogText = "Создана запись "
            End If

            DataUtils.ExcludeAccountComboItemsByDeptorAccountGroups(Me.cmbAccountSource, Me._managerProcId)
            DataUtils.ExcludeAccountComboItemsByDeptorAccountGroups(Me.cmbAccountTarget, Me._managerProcId)

        Else
            ' Edit branch: the transaction is fetched by id only when no rows were supplied.
            If _accountData Is Nothing OrElse Not _accountData.AccountTransaction.Any Then
                _accountData = BO.AccountTransactionBO.GetById(Me.TransactionId)
            End If
            ' The stored row overrides the account id and accounting type given to the
            ' constructor.
            If _accountData.AccountTransaction.Count > 0 Then
                Me._accountId = _accountData.AccountTransaction(0).account_id
                Me._accountingType = _accountData.AccountTransaction(0).transaction_type
            End If

            If Settings.Instance.ASaveLog Then
                Me._createdLogText = "Изменена запись "
            End If

            If _accountData.AccountTransaction.Count > 0 Then
                ' The first row's account group restricts the target combo and the second row's
                ' group restricts the source combo; a null group becomes -1 before the enum cast.
                ' This assumes the account lookup returns a row.
                Dim dataset1 As AccountDS = BO.AccountBO.GetByIdWithoutOpenTransaction(_accountData.AccountTransaction(0).account_id)
                Dim accountGrouep As Integer
                If dataset1.Account(0).Isaccount_groupNull Then
                    accountGrouep = -1
                Else
                    accountGrouep = dataset1.Account(0).account_group
                End If

                DataUtils.ExcludeAccountComboItemsByDeptorAccountGroups(Me.cmbAccountTarget, Me._managerProcId, CType(accountGrouep, AccountingGroupsEnum))

                If _accountData.AccountTransaction.Count > 1 Then
                    Dim dataset2 As AccountDS = BO.AccountBO.GetByIdWithoutOpenTransaction(_accountData.AccountTransaction(1).account_id)
                    Dim accountGrouep2 As Integer
                    If dataset2.Account(0).Isaccount_groupNull Then
                        accountGrouep2 = -1
                    Else
                        accountGrouep2 = dataset2.Account(0).account_group
                    End If
                    DataUtils.ExcludeAccountComboItemsByDeptorAccountGroups(Me.cmbAccountSource, Me._managerProcId, CType(accountGrouep2, AccountingGroupsEnum))
                End If
            End If

            ' With the null-conditional operator, a missing dataset yields Nothing, which If
            ' treats as False.
            If _accountData?.AccountTransaction.Any Then
                With _accountData.AccountTransaction.First()
                    ' When the row references a current claim, the registry dataset is replaced
                    ' with that claim and its history, loaded with Date.MaxValue as the date
                    ' bound.
                    If Not .Iscur_claim_idNull AndAlso .cur_claim_id <> Guid.Empty Then
                        Me._creditorRegistryData = New CreditorRegistryDS
                        BO.CreditorClaimBO.GetById(.cur_claim_id, Me._creditorRegistryData)
                        BO.CreditorClaimHistoryBO.GetListByClaimID(.cur_claim_id, Date.MaxValue, Me._creditorRegistryData)
                    End If
                End With
            End If
        End If
#End Region

        ' Chr(151) and a space are appended to the designer caption. A stored, non-new transaction
        ' keeps this and adds the type name; otherwise the caption is replaced by the "new" text,
        ' and a copy replaces it completely. Example: an existing Income gives caption, separator,
        ' then "Доход".
        Me.Text &= Chr(151) & " "
        Select Case Me._accountingType
            Case DBCommon.AccountingTypeEnum.Income
                Me.Text = CStr(IIf((Me.TransactionId <> Guid.Empty) AndAlso (Not Me._isNewTransaction), Me.Text & "Доход", "Новый доход"))
                If Me.IsCopy Then
                    Me.Text = "Копирование дохода"
                End If

                If Settings.Instance.ASaveLog Then
                    Me._logPrefixText = "Доход на счет: "
                End If

            Case DBCommon.AccountingTypeEnum.Outgo
                Me.Text = CStr(IIf((Me.TransactionId <> Guid.Empty) AndAlso (Not Me._isNewTransaction), Me.Text & "Расход", "Новый расход"))
                If Me.IsCopy Then
                    Me.Text = "Копирование расхода"
                End If

                If Settings.Instance.ASaveLog Then
                    Me._logPrefixText = "Расход со счета: "
                End If

            Case DBCommon.AccountingTypeEnum.Transfer
                Me.Text = CStr(IIf((Me.TransactionId <> Guid.Empty) AndAlso (Not Me._isNewTransaction), Me.Text & "Перенос денежных средств", "Новый перенос денежных средств"))
                If Me.IsCopy Then
                    Me.Text = "Копирование переноса денежных средств"
                End If

                If Settings.Instance.ASaveLog Then
                    Me._logPrefixText = "Перенос денежных средств: "
                End If

        End Select

        ' Runs after the type and caption are final, because it lays the form out by accounting
        ' type.
        PopulateFormByType()

        ' Preset block for the four preset flags; the literals below fill the accounting tab so
        ' that only a few fields need input.
        If IsCategoryA OrElse IsCategoryB OrElse IsCategoryC OrElse IsManagerProcedure Then
            ' The loop does not stop at a match, so the last item with that name is selected.
            For i = 0 To Me.cmbAccountTarget.Items.Count - 1
                Dim itm = DirectCast(cmbAccountTarget.Items(i), NameIdComboItem)
                If itm.Name.Equals("Собственные средства АУ") Then
                    cmbAccountTarget.SelectedIndex = i
                End If
            Next
            ' A fixed tab order for quick entry: document number, amount, account and notes come
            ' first.
            tbDocNum.TabIndex = 1
            tbAmount.TabIndex = 2
            cmbDebtorAccountTarget.TabIndex = 3
            tbNotes.TabIndex = 4
            mtbTransactionDate.TabIndex = 5
            tbDocType.TabIndex = 6
            tbPayer.TabIndex = 7
            linkPayer.TabIndex = 8
            mtbPaymentDate.TabIndex = 9
            cmbAccountTarget.TabIndex = 10
            elCategory.TabIndex = 11
            listDebit.TabIndex = 12
            tbSubcategory.TabIndex = 12
            cbAutoBasing.TabIndex = 13
            tbPaymentBasing.TabIndex = 14
            ' Presets are treated as confirmed, which enables the document number and type boxes.
            cbIsConfirmed.Checked = True
            tbDocNum.Enabled = cbIsConfirmed.Checked
            tbDocType.Enabled = cbIsConfirmed.Checked


            If IsCategoryA Then
                '0. Заполнение вкладки Учет
                '1. Вид документа = "чек Почты России"
                tbDocType.Text = "чек Почты России"
                '2. Категория расходов = "Почтовые услуги"
                cmbCategory.SetTextAndResetFilter("Почтовые услуги")
                '3. Основание для расхода (listDebit) = "Отправка корреспонденции"
                listDebit.SetValue("Отправка корреспонденции")
                '4. Подкатегория (tbSubcategory) = "Отправка корреспонденции"
                tbSubcategory.Text = "Отправка корреспонденции"

                Me.Text = "Регистрация почтового чека"
                ' HasPostOfficeContact also sets ContactId when it finds the contact; otherwise
                ' SaveContactFromPost creates it.
                If Not HasPostOfficeContact() Then
                    SaveContactFromPost()
                End If
                Dim postOfficeName As String = "АКЦИОНЕРНОЕ ОБЩЕСТВО ""ПОЧТА РОССИИ"""
                tbPayer.Text = postOfficeName

                ' These values come only from the notes-and-amount overload.
                If Not String.IsNullOrEmpty(_docNumberText) Then
                    tbNotes.Text = _docNumberText
                End If

                If _amountValue <> Decimal.Zero Then
                    tbAmount.Text = Util.FormatCurrency(_amountValue)
                End If
            End If

            If IsCategoryB Then
                '0. Заполнение вкладки Учет
                '1. Вид документа = "Акт сдачи - приемки"
                tbDocType.Text = "Акт сдачи - приемки"
                '2. Категория расходов = "Расходы на опубликование сообщений в ЕФРСБ"
                cmbCategory.SetTextAndResetFilter("Расходы на опубликование сообщений в ЕФРСБ")
                '3. Основание для расхода (listDebit) = "Опубликование сведений"
                listDebit.SetValue("Опубликование сведений")
                '4. Подкатегория (tbSubcategory) = "Опубликование сведений"
                tbSubcategory.Text = "Опубликование сведений"
                Me.Text = "Регистрация расхода с ЕФРСБ"

                ' The lookup chain assumes the procedure and debtor rows exist; a physical debtor
                ' gets the 451.25 amount and any other debtor gets 902.51, formatted with ToString
                ' rather than Util.FormatCurrency.
                If BO.DeptorBO.IsPhysical(BO.DeptorBO.GetById(BO.ManagerProcedureBO.GetByManProcId(_managerProcId).ManagerProcedure(0).deptor_id).Deptor(0)) Then
                    tbAmount.Text = 451.25D.ToString
                Else
                    tbAmount.Text = 902.51D.ToString
                End If

                ' False selects the INN-plus-OGRN lookup in FindOrCreateContragentName, which also
                ' sets ContactId.
                Dim rasxod1 = Me.FindOrCreateContragentName(False)
                tbPayer.Text = rasxod1
            End If

            If IsCategoryC Then
                '0. Заполнение вкладки Учет
                '2. Категория расходов = "Расходы на опубликование сообщений в газетах"
                cmbCategory.SetTextAndResetFilter("Расходы на опубликование сообщений в газетах")
                '3. Основание для расхода (listDebit) = "Опубликование сведений"
                listDebit.SetValue("Опубликование сведений")
                '4. Подкатегория (tbSubcategory) = "Опубликование сведений"
                tbSubcategory.Text = "Опубликование сведений"
                Me.Text = "Регистрация расхода с Коммерсанта"
                ' True selects the INN-only lookup path.
                Dim rasxod5 = Me.FindOrCreateContragentName(True)
                tbPayer.Text = rasxod5
            End If

            ' This preset selects the "Основной" target account, which overrides the earlier
            ' selection, refills the debtor target combo with Main accounts only, and uses the
            ' debtor's own contact as payer.
            If IsManagerProcedure Then
                '0. Заполнение вкладки Учет
                '1. Счет пополнения = Основной 

                For i = 0 To Me.cmbAccountTarget.Items.Count - 1
                    Dim itm = DirectCast(cmbAccountTarget.Items(i), NameIdComboItem)
                    If itm.Name.Equals("Основной") Then
                        cmbAccountTarget.SelectedIndex = i
                    End If
                Next
                FillAccountCombo(Me.cmbDebtorAccountTarget, DBCommon.AccountTypeEnum.Main, True)
                ' The debtor's contact is created, logged and linked if it does not exist yet.
                Dim rasxod9 = Me.GetDeptorContactName(True)
                tbPayer.Text = rasxod9
                cbOutcomeOnProcedure.Checked = False
                cmbCurClaimsQueue.SelectedIndex = CurClaimPhysicalIndex
                Me.linkCalCulationOfAmount.Visible = True

                cmbCategory.SetTextAndResetFilter("Выплата прожиточного минимума")
                listDebit.SetValue("Выплата прожиточного минимума")
                tbSubcategory.Text = "Выплата прожиточного минимума"

                Dim mproc = BO.ManagerProcedureBO.GetByManProcId(_managerProcId).ManagerProcedure(0)
                Dim deptor = BO.DeptorBO.GetById(mproc.deptor_id)
                Dim dept = BO.DeptorBO.GetById(mproc.deptor_id).Deptor(0)

                ' When both the support date and the trial date have passed, a warning is shown
                ' and the amount is zero; otherwise the resolver computes the total, and an empty
                ' result leaves the amount unchanged.
                If (Not (GartaroState.MaxSupportDate >= Date.Now Or GartaroState.MaxTrialDate >= Date.Now)) Then
                    lblWarningAboutActualData.Visible = True
                    tbAmount.Text = Util.FormatCurrency(0)
                Else
                    Dim livingWage = _debtorInnResolver.CalculateLivingWageTotal(dept)

                    If Not livingWage.Equals(String.Empty) Then
                        tbAmount.Text = livingWage
                    End If
                End If
            End If

            ' Moves the initial focus to the transaction date.
            mtbTransactionDate.Select()
        End If

        ' Final button state: hidden first, shown for income, outgo and IsCategoryA, then hidden
        ' again when IsMoreTransactionsEnabled is False, so that flag always wins.
        btnMoreAccountTransaction.Visible = False
        If Me._accountingType = DBCommon.AccountingTypeEnum.Income Then
            btnMoreAccountTransaction.Visible = True
            btnMoreAccountTransaction.Text = "Сохранить и добавить ещё доход"
            cbIsConfirmed.Visible = True
            cbIsConfirmed.Text = "Доход подтвержден"
        End If

        If Me._accountingType = DBCommon.AccountingTypeEnum.Outgo Then
            btnMoreAccountTransaction.Visible = True
            btnMoreAccountTransaction.Text = "Сохранить и добавить ещё расход"
            cbIsConfirmed.Visible = True
        End If

        ' Runs after the presets so the document fields follow the final checkbox state.
        tbDocNum.Enabled = cbIsConfirmed.Checked
        tbDocType.Enabled = cbIsConfirmed.Checked

        If IsCategoryA Then
            btnMoreAccountTransaction.Visible = True
            btnMoreAccountTransaction.Text = "Сохранить и добавить ещё расход"
        End If

        If IsMoreTransactionsEnabled = False Then
            btnMoreAccountTransaction.Visible = False
        End If

        pvAccountTarget.ValidMessage = "Поле не может быть пустым"
        pvAccountSource.ValidMessage = "Поле не может быть пустым"

        ' The extra-transaction button mirrors the validation result only when the feature is
        ' enabled.
        btnOk.Enabled = ValidateTransaction()

        If IsMoreTransactionsEnabled Then
            btnMoreAccountTransaction.Enabled =
                btnOk.Enabled
        End If

        If _isFormLoaded Then
            tabPropsGeneral.Enabled = False
            tcProps.Enabled = False
            btnMoreAccountTransaction.Enabled = False
        End If

        ' Applied last so a category passed to a constructor replaces any preset category.
        If Not String.IsNullOrEmpty(_categoryName) Then
            cmbCategory.SetTextAndResetFilter(_categoryName)
        End If

        lblAdd.Image = IconList.GetImage("TAddElement.png")
        lblDelete.Image = IconList.GetImage("TDelete.png")
        lblPrintFile.Image = IconList.GetImage("TPrint.png")
        lblOpenAttachFolder.Image = IconList.GetImage("TOpenFolder.png")

        ' Clearing the id after all loading makes the copy save as a new transaction, and it makes
        ' LoadAttachedFiles treat the file set as new.
        If IsCopy Then
            TransactionId = Guid.Empty
        End If

        ' The repayment amount is taken from the first row only for non-copies that are not debtor
        ' payments and have rows.
        If IsCopy = False AndAlso
                IsDebtorPayment = False AndAlso
                _accountData IsNot Nothing AndAlso
                _accountData.AccountTransaction.Any Then
            Me.DebtRepaymentAmount = _accountData.AccountTransaction(0).amount
        End If
        LoadAttachedFiles()
    End Sub

    ''' <summary>
    ''' Builds the attachment folder from procedure, transaction id and type. For a stored transfer
    ''' with two rows, it uses the id of row 0 when row 0's amount is negative and otherwise row 1's
    ''' id; for example, with row 0 at -500 the folder of row 0 is used.
    ''' </summary>
    Private Sub LoadAttachedFiles()
        Dim folderFiles As String = AttachedFileHelper.GetCurrentFilesPath(_managerProcId, TransactionId, _accountingType)
        If _accountingType = DBCommon.AccountingTypeEnum.Transfer AndAlso TransactionId <> Guid.Empty Then
            If _accountData.AccountTransaction.Count > 1 Then
                If _accountData.AccountTransaction(0).amount < 0 Then
                    folderFiles = AttachedFileHelper.GetCurrentFilesPath(_managerProcId, _accountData.AccountTransaction(0).transaction_id, _accountingType)
                Else
                    folderFiles = AttachedFileHelper.GetCurrentFilesPath(_managerProcId, _accountData.AccountTransaction(1).transaction_id, _accountingType)
                End If
            End If
        End If
        ' The second argument is True when TransactionId is empty, which covers new transactions
        ' and copies.
        Me._attachedFiles = New AttachedFile(folderFiles, TransactionId = Guid.Empty)
        ' DisplayMember is set before the data source is bound, so the list shows the Name member.
        lbAttachedFiles.DisplayMember = "Name"
        BindAttachedFileNames()
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Makes the amount and payment date read-only according to the form flags; layout is suspended
    ''' so the changes apply together.
    ''' </summary>
    Private Sub ApplyFormSettings()
        Me.SuspendLayout()
        Me.tbAmount.ReadOnly = FormSettings.FormSettingFlags.HasFlag(DebtorAccountFormFlags.ReadOnlyAmount)
        Me.mtbPaymentDate.ReadOnly = FormSettings.FormSettingFlags.HasFlag(DebtorAccountFormFlags.ReadOnlyPaymentDate)
        Me.dpPaymentDate.Enabled = Not FormSettings.FormSettingFlags.HasFlag(DebtorAccountFormFlags.ReadOnlyPaymentDate)
        Me.ResumeLayout()
    End Sub

    Private Sub BindAttachedFileNames()
        lbAttachedFiles.DataSource = _attachedFiles.ViewFileName
    End Sub

#End Region

#Region "Создает контрагента АО Почта России"
    ''' <summary>
    ''' Looks the contact up by the fixed name and INN literals; as a side effect it sets ContactId
    ''' to the first match, and it returns whether any contact exists.
    ''' </summary>
    Private Function HasPostOfficeContact() As Boolean
        Dim l_dataset As ContactDS = BO.ContactBO.ExistsByNameINN("АКЦИОНЕРНОЕ ОБЩЕСТВО ""ПОЧТА РОССИИ""", "7724490000")
        If l_dataset.Contact.Count > 0 Then
            Me.ContactId = l_dataset.Contact(0).contact_id
        End If
        Return l_dataset.Contact.Count > 0
    End Function

    ''' <summary>
    ''' Resolves the procedure's debtor, searches contacts by the debtor's full name and INN, and
    ''' creates, logs and links a contact when none is found; both branches return the same name
    ''' format.
    ''' </summary>
    Private Function GetDeptorContactName(useFullName As Boolean) As String
        Dim deptor_account As ManagerProcedureDS.ManagerProcedureRow = BO.ManagerProcedureBO.GetByManProcId(Me._managerProcId).ManagerProcedure(0)
        Dim l_deptor As DeptorDS.DeptorRow = BO.DeptorBO.GetById(deptor_account.deptor_id).Deptor(0)
        Dim l_dataset As New ContactDS
        l_dataset = BO.ContactBO.ExistsByNameINN(l_deptor.fullname, l_deptor.inn)
        Dim s As String = String.Empty
        If l_dataset.Contact.Count = 0 Then
            Dim contact_id As Guid
            contact_id = BO.ContactBO.CreateContactOnDeptor(l_deptor)
            ContactLogger.LogContact(BO.ContactBO.GetById(contact_id), "Создана запись ", Me._managerProcId)
            BO.DeptorContactsBO.Insert(deptor_account.deptor_id, contact_id)
            s = BO.ContactBO.GetContactName(contact_id, True, True)
        Else
            s = BO.ContactBO.GetContactName(l_dataset.Contact(0).contact_id, True, True)
        End If
        Return s
    End Function

    ''' <summary>
    ''' Uses fixed INN literals: the non-newspaper path matches INN plus OGRN and the newspaper path
    ''' matches INN only. A stored match sets ContactId and returns its full name.
    ''' </summary>
    Private Function FindOrCreateContragentName(isNewspaper As Boolean) As String
        Dim s As String = String.Empty
        Dim inn As String = String.Empty
        Dim ogrn As String = String.Empty

        If Not isNewspaper Then
            inn = "7710137066"
            ogrn = "1037739169335"
        Else
            inn = "7707120552"
        End If

        Dim l_ContactDS As ContactDS = If(isNewspaper, BO.ContactBO.ExistsByINN(inn), BO.ContactBO.ExistsByINNOGRN(inn, ogrn))

        If l_ContactDS.Contact.Count > 0 Then
            Me.ContactId = l_ContactDS.Contact(0).contact_id
            s = l_ContactDS.Contact(0).ContactFullName
        Else
            ' Otherwise the external contragent search runs by OGRN or INN. Only its first result
            ' is used, because both Try branches return; no results give an empty string.
            For Each contragent As ContactLite In ContactAPI.Instance.SearchContragents(If(isNewspaper, inn, ogrn), New ContactAPI.SearchOptions)
                Dim contactRow As ContactDS.ContactRow = BO.ContactBO.NewContactRow(l_ContactDS)
                contactRow.inn = contragent.inn
                contactRow.ogrn = contragent.ogrn
                contactRow.director = contragent.fio
                contactRow.lastname = contragent.title
                contactRow.shortname = contragent.stitle
                contactRow.region1 = contragent.region
                contactRow.region2 = contragent.region
                contactRow.a_address = contragent.address
                contactRow.a_address2 = contragent.addressf
                contactRow.region2 = contragent.region
                ' Each created contact is typed as a creditor, and ContactId is set before the
                ' create call.
                contactRow.type_id = DBCommon.GetGuid(DBCommon.ContactType.Creditor)
                l_ContactDS.Contact.AddContactRow(contactRow)
                Me.ContactId = contactRow.contact_id

                Try
                    BO.ContactBO.Create(l_ContactDS)
                    ContactLogger.LogContact(l_ContactDS, "", Me._managerProcId)
                    s = contragent.title
                    Return s

                Catch ex As Exception
                    s = String.Empty
                    Return s
                End Try

            Next
            s = String.Empty
        End If

        Return s
    End Function
#End Region

#End Region

End Class

End Namespace
