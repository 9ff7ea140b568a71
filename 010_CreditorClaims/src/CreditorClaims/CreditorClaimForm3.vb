' Edits or creates a current creditor claim. The claim lives as a single row in a
' CreditorRegistryDS, alongside its payment history rows, its creditor registry row and an
' AccountDS of the account transactions linked to it. FormLoad adds a computed link column and
' then runs LoadData, SetupControls, SetupHistoryGrid, RecalculateHistory and ValidateForm, in
' that order, because each step reads what the one before it prepared. While the user edits, the
' text-change handlers copy the claim's date, sum and commitment into the linked transaction and
' its history row, then recompute the running balances. OK writes the controls back into the claim
' row, logs the changes, makes sure a registry row exists and, unless the DontSaveInDB flag is
' set, saves both datasets together.
Imports Common = GALRIRIX.GARTARO.Common
Imports Data = GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GARTARO.Data.CS.UserPermission
Imports GARTARO.UserPermission
Imports GARTARO.Common.CS

Namespace CreditorClaims
''' <summary>
''' Форма текущего требования кредитора
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)> _
Public Class CreditorClaimForm3 'Форма Текущего требования кредитора (Редактирование\Создание)

#Region "Поля"

    ''' <summary>
    ''' Class-wide logger. Most event handlers catch their exceptions and write them here, so errors
    ''' in those paths are logged but never shown to the user.
    ''' </summary>
    Private Shared ReadOnly Log As log4net.ILog = _
        log4net.LogManager.GetLogger(GetType(CreditorClaimForm3))

    'Версия окна при создании
    Private Const WindowVersion As Byte = 0

    'Группа проектов процедуры
    Private ReadOnly _projectGroup As GARTARO.Domain.ProjectGroup

    'id требования
    Private ReadOnly _claimId As Guid = Guid.Empty

    'Очередь
    Private _queue As Byte = 0

    'id менеджерской процедуры
    Private _manProcId As Guid = Guid.Empty

    'id созданного кредитора
    Private _createdContactId As Guid = Guid.Empty
    'входящие данные для создания требований по действиям
    Private _actions As String = String.Empty
    'объект, хранящий настройки формы
    Public Settings As SettingFlagsHolder = New SettingFlagsHolder

    'DS ДМС
    Private ReadOnly _creditorRegDs As Data.CreditorRegistryDS = New Data.CreditorRegistryDS
    'DS КОПИЯ
    Private _creditorRegCopy As Data.CreditorRegistryDS = New Data.CreditorRegistryDS
    'Счет
    Private _accDs As Data.AccountDS = New Data.AccountDS
    ''' <summary>
    ''' Snapshot of the account data taken in LoadData for an existing claim. ShowLinkedChanges
    ''' compares it with the live AccDS at save time to describe what changed in the linked
    ''' transaction. For a new claim it stays empty, so that comparison finds nothing.
    ''' </summary>
    Private _accCopy As Data.AccountDS = New Data.AccountDS

    'признак изменения
    Private ReadOnly _isChanged As Boolean = False
    ''' <summary>
    ''' Record number shown in the read-only txtNumberLine. Only the constructors set it; OK writes
    ''' the text box value back into number_line.
    ''' </summary>
    Private ReadOnly _numberLine As String = String.Empty

    'Группа проектов или нет
    Private ReadOnly _isProjectGroup As Boolean

    ''' <summary>
    ''' Total of all live history payments, recomputed by RecalculateHistory. ValidateForm compares
    ''' the entered claim sum against it, and IsCommandEnabled allows AddRecord only while the claim
    ''' sum minus this total is positive.
    ''' </summary>
    Private _paidSum As Decimal = 0

    ''' <summary>
    ''' Set to True by CollectChangesLog when it detects a difference, and by SaveLog for a new
    ''' claim. SaveLog writes a log entry only when this flag is True.
    ''' </summary>
    Private _hasLogChanges As Boolean = False

    'id расхода, окно которого уже открыто
    Private _openedOutcomeId As Guid = Guid.Empty

    ''' <summary>
    ''' Log action prefix chosen by the constructor when logging is enabled. LoadData then appends
    ''' the window title, so the stored action names both the operation and the claim's queue.
    ''' </summary>
    Private _logAction As String = String.Empty
    ''' <summary>
    ''' Change description built by CollectChangesLog for an existing claim, or by SaveLog for a new
    ''' one, and then passed to LogsController.
    ''' </summary>
    Private _logInfo As String = String.Empty
#End Region

    ''' <summary>
    ''' Cache for ManProcRow. It is Nothing until the property is first read.
    ''' </summary>
    Private _manProcRow As Data.ManagerProcedureDS.ManagerProcedureRow

    ''' <summary>
    ''' Loads the manager procedure row for _manProcId on first access and returns the cached row
    ''' from then on, so later changes in the database are not seen during this form's lifetime. It
    ''' expects the lookup to return at least one row, because it takes element 0.
    ''' </summary>
    Private ReadOnly Property ManProcRow() As Data.ManagerProcedureDS.ManagerProcedureRow
        Get
            If _manProcRow Is Nothing Then
                _manProcRow = Data.BO.ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0)
            End If
            Return _manProcRow
        End Get
    End Property

#Region "Свойства"
    ''' <summary>
    ''' The claim being edited: the first row of the CreditorClaim table, or Nothing while that
    ''' table is empty. Until LoadData has run, this can be Nothing for a new claim. Almost every
    ''' method reads it, so LoadData must run before them.
    ''' </summary>
    Public ReadOnly Property ClaimRow() As Data.CreditorRegistryDS.CreditorClaimRow
        Get
            Return _creditorRegDs.CreditorClaim.FirstOrDefault()
        End Get
    End Property

    ''' <summary>
    ''' Exposes the form's claim dataset, so a caller that set the DontSaveInDB flag can read the
    ''' edited rows after the dialog closes and save them itself.
    ''' </summary>
    Public ReadOnly Property CreditorRegDS() As Data.CreditorRegistryDS
        Get
            Return _creditorRegDs
        End Get
    End Property

    ''' <summary>
    ''' Exposes the account dataset, which includes any linked transaction rows the form created or
    ''' edited without saving them.
    ''' </summary>
    Public ReadOnly Property AccDS() As Data.AccountDS
        Get
            Return _accDs
        End Get
    End Property

    ''' <summary>
    ''' Maps the first selected grid row back to its dataset row through the hidden hist_id cell,
    ''' which keeps its original column name. Returns Nothing when nothing is selected, and
    ''' IsCommandEnabled relies on that to disable the Change and Delete commands.
    ''' </summary>
    Private ReadOnly Property SelectedHistRow() As Data.CreditorRegistryDS.CreditorClaimHistoryRow
        Get
            If dgvHist.SelectedRows Is Nothing OrElse
                dgvHist.SelectedRows.Count = 0 Then
                Return Nothing
            Else
                Return _creditorRegDs.CreditorClaimHistory.FindByhist_id(DirectCast(dgvHist.SelectedRows(0).Cells("hist_id").Value, Guid))
            End If
        End Get
    End Property

    ''' <summary>
    ''' True for a brand-new claim, and also when the form was opened with isChanged. In that case
    ''' LoadData builds a fresh row cloned from the stored claim instead of editing the stored row
    ''' in place, so every "new claim" branch applies to it as well.
    ''' </summary>
    Private ReadOnly Property IsNew() As Boolean
        Get
            Return (_claimId = Guid.Empty OrElse _isChanged)
        End Get
    End Property


#End Region

#Region "Конструкторы"
    Public Sub New()
        InitializeComponent()
        ctlToolBar.ImageList = Nothing
        ctlToolBar.ImageList = ilsCommands
    End Sub

    ''' <summary>
    ''' Открытие окна на редактирование(Изменение существующего) или создание требования кредитора по id кредитора и type (текущее\непогашенное\погашенное)
    ''' </summary>
    ''' <param name="optionClaimId">Id редактируемого требования кредитора</param>
    ''' <param name="prmManProcId">Id менеджерской процедуры</param>
    ''' <param name="isChanged">true - форма открыта на изменение по нажатию меню Редактировать информацию о требовании и последующей необходимостью изменения измененных данных</param>
    ''' <param name="prmNumberLine">Номер записи</param>
    ''' <param name="isProjectGroup">Открывается при обедениении ЗАО и Управление САУ (Открытие для проектов, относящихся
    ''' к группе проектов передаем True)</param>
    ''' <param name="id">Значение имеет при открытии из списка неподтвержденных изменений</param>
    Public Sub New(ByVal optionClaimId As Guid, ByVal prmManProcId As Guid, _
                   Optional ByVal isChanged As Boolean = False, Optional ByVal prmNumberLine As String = "", _
                   Optional ByVal isProjectGroup As Boolean = False, Optional ByVal id As Guid = Nothing)

        ' Runs the designer constructor first, so the controls exist before txtNumberLine and the
        ' other fields are set.
        Me.New()

        If Not String.IsNullOrEmpty(prmNumberLine) Then
            _numberLine = prmNumberLine
        End If
        ' The prefix is set only when logging is on; otherwise _logAction stays empty and SaveLog
        ' is never reached.
        If Common.Settings.Instance.ASaveLog Then
            _logAction = "Изменена запись "
        End If

        'Не даем пользвателю редактировать номер записи (изменяет форма приема документов)
        txtNumberLine.ReadOnly = True
        txtNumberLine.Text = _numberLine

        _isChanged = isChanged
        _claimId = optionClaimId

        _manProcId = prmManProcId
        _isProjectGroup = isProjectGroup
        ' Id of a transaction whose window is already open. OpenLinkedTransaction refuses to open
        ' that transaction again, and DeleteHistory refuses to delete a payment linked to it. A
        ' Guid parameter left at Nothing equals Guid.Empty, which disables both checks.
        _openedOutcomeId = id
        ' The project group is resolved only in enterprise mode. Every permission check in this
        ' form reads it under the same g_IsEnterprise condition, so it is never used while it is
        ' Nothing.
        If Common.Common.g_IsEnterprise Then
            _projectGroup = ProjectGroupController.Instance.GetByManProcId(_manProcId)
        End If
    End Sub

    ''' <summary>
    ''' Открытие окна на создание требования кредитора 
    ''' </summary>
    ''' <param name="manProcId">Id менеджерской процедуры</param>
    ''' <param name="prmQueue">Очередь требования</param>
    ''' <param name="prmObjectId">Идентификатор созданного кредитора</param>
    ''' <param name="prmActions">Строка действий, используется для автоматического заполнения назначения</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal manProcId As Guid, ByVal prmQueue As Byte, Optional ByVal prmObjectId As Guid = Nothing, Optional ByVal prmActions As String = "")

        ' Creation constructor. _claimId stays Guid.Empty, so IsNew is True and LoadData adds a
        ' fresh claim row dated today.
        Me.New()

        _manProcId = manProcId
        _queue = prmQueue

        If Common.Settings.Instance.ASaveLog Then
            _logAction = "Создана запись "
        End If

        txtNumberLine.ReadOnly = True

        ' A preset creditor. SetupControls shows its name and stores its id in the picker Tag;
        ' EnsureRegistry binds the registry row when OK is pressed.
        If prmObjectId <> Guid.Empty Then
            _createdContactId = prmObjectId
        End If

        ' Becomes the initial commitment value in SetupControls, but only for a genuinely new
        ' claim, not for the isChanged path.
        _actions = prmActions

        If Common.Common.g_IsEnterprise Then
            _projectGroup = ProjectGroupController.Instance.GetByManProcId(_manProcId)
        End If

    End Sub


    ''' <summary>
    ''' Открытие окна на редактирование(Изменение существующего) требования кредитора по строке требования
    ''' </summary>
    ''' <param name="prmClaimRow">Строка требования</param>
    ''' <param name="manProcId">Id менеджерской процедуры</param>
    ''' <param name="isChanged">true - форма открыта на изменение по нажатию меню Редактировать информацию о требовании и последующей необходимостью изменения измененных данных</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal prmClaimRow As Data.CreditorRegistryDS.CreditorClaimRow, ByVal manProcId As Guid, Optional ByVal isChanged As Boolean = False)

        Me.New()

        ' Takes the record number from the given row, so the caller does not pass it separately.
        If Not String.IsNullOrEmpty(CStr(prmClaimRow.number_line)) Then
            _numberLine = CStr(prmClaimRow.number_line)
        End If
        If Common.Settings.Instance.ASaveLog Then
            _logAction = "Изменена запись "
        End If

        'Не даем пользвателю редактировать номер записи (изменяет форма приема документов)
        txtNumberLine.ReadOnly = True
        txtNumberLine.Text = _numberLine

        _isChanged = isChanged
        _claimId = prmClaimRow.claim_id

        _manProcId = manProcId
        ' Always False here, so LoadData leaves the creditor picker enabled.
        _isProjectGroup = False
        If Common.Common.g_IsEnterprise Then
            _projectGroup = ProjectGroupController.Instance.GetByManProcId(_manProcId)
        End If
    End Sub

    ''' <summary>
    ''' Constructor that works on a dataset supplied by the caller. LoadData reloads from the
    ''' database only if this dataset has no claim rows. When claimId is omitted, IsNew is True and
    ''' the new claim row is added to the caller's dataset.
    ''' </summary>
    Public Sub New(ByVal manProcId As Guid, ByVal newDS As Data.CreditorRegistryDS, _
                   Optional ByVal claimId As Guid = Nothing, Optional ByVal isChanged As Boolean = False, _
                   Optional ByVal isProjectGroup As Boolean = False, _
                   Optional ByVal id As Guid = Nothing)

        Me.New()

        If Common.Settings.Instance.ASaveLog Then
            _logAction = "Изменена запись "
        End If
        ' Replaces the form's own empty dataset. From here on, ClaimRow and the history grid read
        ' and write the caller's rows directly.
        _creditorRegDs = newDS
        _isChanged = isChanged
        _claimId = claimId
        _manProcId = manProcId
        _isProjectGroup = isProjectGroup

        _openedOutcomeId = id

        If Common.Common.g_IsEnterprise Then
            _projectGroup = ProjectGroupController.Instance.GetByManProcId(_manProcId)
        End If
    End Sub

    ''' <summary>
    ''' View-only constructor. It delegates to the editing constructor, and when prmIsControl is
    ''' True it disables every input afterwards.
    ''' </summary>
    Public Sub New(ByVal manProcId As Guid, ByVal prmClaimId As Guid, _
                   ByVal prmIsControl As Boolean)
        Me.New(manProcId, prmClaimId, False, "", False)

        If prmIsControl Then
            linkCreditor.txtText.ReadOnly = True
            txtNumberLine.ReadOnly = True
            mtbClaimDate.ReadOnly = True
            txtClaimSum.ReadOnly = True
            txtClaim.ReadOnly = True
            linkCreditor.lnkOpen.Enabled = False
            linkSetManagerData.Enabled = False
            linkEditContact.Enabled = False
            DatePicker2.Enabled = False
            linkSetToday.Enabled = False
            cbCommitment.Enabled = False

            ' With the toolbar and the grid disabled and OK hidden, the history cannot be changed.
            ' FormClosingHandler still asks for confirmation if the datasets hold changes when the
            ' form is closed.
            ctlToolBar.Enabled = False
            dgvHist.Enabled = False
            btnOK.Visible = False
            btnCancel.Text = "Закрыть"
        End If
    End Sub

#End Region

#Region "Функции настройки контролов(Инициализация, Заполнение, Создание, Разметка)"

    ''' <summary>
    ''' Prepares the claim data. A new claim gets a fresh row with date_in set to today and include
    ''' set to True. An isChanged claim gets a fresh row cloned from the stored claim, including its
    ''' registry, contact, name and sum. An existing claim is loaded from the database when needed,
    ''' together with its history, linked transactions and the procedure's accounts, and snapshots
    ''' are taken for later comparison.
    ''' </summary>
    Private Sub LoadData()
        'Настраиваем форму
        If IsNew Then

            ' The row is created against this dataset's table but is not part of it until
            ' AddCreditorClaimRow runs, so its fields are filled in first.
            Dim newClaim As Data.CreditorRegistryDS.CreditorClaimRow = _
                Data.BO.CreditorClaimBO.NewCreditorClaimRow(CreditorRegDS)

            If _isChanged Then
                Dim newDS As New Data.CreditorRegistryDS
                ' Loads the stored claim into a separate dataset, so the form's dataset receives
                ' only the clone. It expects the claim to exist, because it takes index 0.
                Data.BO.CreditorClaimBO.GetById(_claimId, newDS, Nothing)
                Dim sourceClaim As Data.CreditorRegistryDS.CreditorClaimRow = newDS.CreditorClaim(0)
                Data.BO.CreditorClaimBO.CloneFieldValue(sourceClaim, newClaim)
                newClaim.registry_id = sourceClaim.registry_id
                newClaim._contact_id = sourceClaim._contact_id
                newClaim._name = sourceClaim._name
                newClaim.claim_sum = sourceClaim.claim_sum
                ' The queue is read from the cloned row, so the title and the registry lookup use
                ' the stored claim's queue rather than the constructor's value of zero.
                _queue = newClaim._queue
            Else
                newClaim.date_in = DateTime.Now.Date
                newClaim.include = True
            End If

            ' Only at this point does ClaimRow stop returning Nothing for a new claim.
            CreditorRegDS.CreditorClaim.AddCreditorClaimRow(newClaim)

        Else
            'Если в дс больше нет записей, то подгружаем информацию по требованию из БД
            If CreditorRegDS Is Nothing OrElse Not CreditorRegDS.CreditorClaim.Any Then
                ' Loads the claim row and its history rows into the shared dataset. A dataset
                ' supplied by the caller that already holds a claim skips this step.
                Data.BO.CreditorClaimBO.GetById(_claimId, CreditorRegDS, Nothing)
                Data.BO.CreditorClaimHistoryBO.GetListByClaimID(_claimId, Date.MaxValue, CreditorRegDS, Nothing)
            End If

            ' Snapshot taken before any edits. ShowLinkedChanges uses it to describe how the
            ' history row tied to the linked transaction has changed.
            _creditorRegCopy.Merge(CreditorRegDS)
            _queue = ClaimRow._queue
            ' For project-group claims the creditor picker is disabled, so the creditor cannot be
            ' changed.
            linkCreditor.Enabled = Not _isProjectGroup
            ' Replaces _accDs with the transactions linked to this claim, then merges in every
            ' account of the procedure. ApplyTransactionChanges needs those accounts to look up an
            ' account name by account_id.
            _accDs = Data.BO.AccountTransactionBO.GetByCurrentClaimId(_claimId, Nothing)

            AccDS.Account.Merge(Data.BO.AccountBO.GetAll(ManProcRow.manproc_id).Account)
            ' Snapshot of the account data for ShowLinkedChanges. For new claims both _accDs and
            ' this snapshot stay empty, so linked-transaction lookups find nothing.
            _accCopy.Merge(AccDS)
        End If

        ' The title depends on _queue, so it is set after every branch above has settled the
        ' queue.
        Text = "Требование " & StringUtils.RegistryQueueName(_queue, 0, False, Padezh.Rod)
        If Common.Settings.Instance.ASaveLog Then
            _logAction &= Text
        End If
    End Sub

    ''' <summary>
    ''' Fills the controls from ClaimRow. Setting mtbClaimDate and txtClaimSum fires their
    ''' TextChanged handlers, which run the sync, recalculation and validation before
    ''' SetupHistoryGrid has run; any exception there is only logged.
    ''' </summary>
    Private Sub SetupControls()
        'Настраиваем контролы
        If IsNew Then
            ' A new or cloned claim has no history to show, so the grid, its toolbar and its panel
            ' are hidden and the form is shrunk to the header fields.
            dgvHist.Visible = False
            ctlToolBar.Visible = False
            Panel1.Visible = False
            lblHistory.Visible = False
            Me.ClientSize = New System.Drawing.Size(682, 238)
            ' DPI auto-scaling is applied after the new client size, so the reduced size is scaled
            ' as well.
            Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        End If
        pvCreditor.Visible = False

        ' The picker offers both creditors and plain contacts; the selected contact is later tied
        ' to a registry row by BindCreditorRegistry.
        linkCreditor.Init(New GALRIRIX.GARTARO.UIBase.Lookup.LookupSettings("Выбор кредитора", GALRIRIX.GARTARO.UIBase.Lookup.LSuiteFilters.CreditorsAndContacts, GALRIRIX.GARTARO.UIBase.Lookup.TypeLookup.Contact), True)

        If IsNew AndAlso Not _isChanged Then
            pvCreditor.Visible = WinVersion.GetWindowsVersion() = 9
            ShowNumberLine()

            'Если форма создания открыта из окна кредитора и контрола
            If _createdContactId <> Guid.Empty Then
                'получем созданного кредитора
                Dim manContact As Data.ContactDS.ContactRow = Data.BO.ContactBO.GetById(_createdContactId, Nothing).Contact(0)
                ' Shows the short name when one is present and the full name otherwise, the same
                ' rule used by SetPickerValue and BindCreditorRegistry.
                If Not IsNothing(manContact) Then
                    If manContact.IsshortnameNull OrElse String.IsNullOrEmpty(manContact.shortname) Then
                        linkCreditor.txtText.Text = manContact.ContactFullName
                    Else
                        linkCreditor.txtText.Text = manContact.shortname
                    End If
                    ' The Tag holds the contact id. GetContactId and linkEditContact read it; the
                    ' registry row is bound only later, by EnsureRegistry on OK.
                    linkCreditor.Tag = _createdContactId
                End If
            End If
        Else
            ' An existing or cloned claim shows the creditor name and contact id stored on the
            ' claim row.
            linkCreditor.txtText.Text = ClaimRow._name
            linkCreditor.Tag = ClaimRow._contact_id

            txtNumberLine.Text = _numberLine.ToString
        End If

        mtbClaimDate.Text = DBCommon.StringDBValue(ClaimRow, "claim_date", DBCommon.DBTypeEnum.DateType)

        txtClaimSum.Text = Util.FormatCurrency(ClaimRow.claim_sum)

        'Загружаем значения в кбшки
        cbCommitment.Init(GALRIRIX.GARTARO.UIBase.Lookup.LFilters.CategoriesExpences, False, "{0}", {"category_name"}, False, -1)

        ' A genuinely new claim takes its commitment from the constructor's action string; every
        ' other case shows the stored commitment.
        If IsNew AndAlso Not _isChanged Then
            cbCommitment.SetValue(_actions)
        Else
            cbCommitment.SetValue(DBCommon.StringDBValue(ClaimRow, "commitment", DBCommon.DBTypeEnum.ListLookupType))
        End If

        txtClaim.Text = DBCommon.StringDBValue(ClaimRow, "claim", DBCommon.DBTypeEnum.ListLookupType)
    End Sub

    ''' <summary>
    ''' Leaves the text box untouched when no record number was supplied.
    ''' </summary>
    Private Sub ShowNumberLine()
        If Not String.IsNullOrEmpty(_numberLine) Then
            txtNumberLine.Text = _numberLine.ToString
        End If

    End Sub

    ''' <summary>
    ''' Counts added, deleted and modified rows in both datasets. RecalculateHistory calls
    ''' AcceptChanges on rows that were unchanged before, so its display-only link column alone does
    ''' not count as an edit.
    ''' </summary>
    Private Function HasUnsavedChanges() As Boolean
        Return _creditorRegDs.HasChanges(DataRowState.Added Or DataRowState.Deleted Or DataRowState.Modified) _
               OrElse _accDs.HasChanges(DataRowState.Added Or DataRowState.Deleted Or DataRowState.Modified)
    End Function

    ''' <summary>
    ''' For a new claim, builds the full description from the control values and forces the write.
    ''' For an existing claim, it relies on the text CollectChangesLog gathered earlier in
    ''' btnOK_Click. The log goes to the database immediately through its own controller, separately
    ''' from the save of the claim datasets.
    ''' </summary>
    Private Sub SaveLog(ByVal claim As Data.CreditorRegistryDS.CreditorClaimRow)
        If IsNew Then
            _logInfo = "Требование кредитора " & linkCreditor.txtText.Text _
                          & ", дата возникновения: " & mtbClaimDate.Text _
                          & ", размер: " & txtClaimSum.Text
            _hasLogChanges = True
            If Not String.IsNullOrEmpty(cbCommitment.Text) Then
                _logInfo &= ", назначение: " & cbCommitment.Text
            End If
            If Not String.IsNullOrEmpty(txtClaim.Text) Then
                _logInfo &= ", основание возникновения: " & txtClaim.Text
            End If
        End If

        ' Nothing is written for an existing claim when CollectChangesLog found no differences.
        If _hasLogChanges Then
            Dim logCtrl As Data.LogsController = New Data.LogsController
            logCtrl.AddLogsToRow(claim, _logAction, _logInfo, Global.CreditorClaims.GartaroState.CurrentUser.Id, _manProcId, True, False)
            logCtrl.SaveLogsToDB(Nothing)

        End If
    End Sub
    ''' <summary>
    ''' Помещаем в строку логи изменений существующей строки
    ''' </summary>
    ''' <param name="claim">строка требования</param>
    ''' <remarks></remarks>
    Private Sub CollectChangesLog(ByVal claim As Data.CreditorRegistryDS.CreditorClaimRow)

        ' Compares the values stored on the claim row with the controls. btnOK_Click calls this
        ' before copying the controls into the row; called afterwards, it would find no
        ' differences. The creditor phrase is always appended, but only a changed name sets the
        ' flag.
        If claim._name.Equals(linkCreditor.txtText.Text) Then
            _logInfo &= "Требование кредитора " & claim._name
        Else
            _logInfo &= "Изменили кредитора " & claim._name & " на " & linkCreditor.txtText.Text
            _hasLogChanges = True
        End If

        ' A stored empty date plus a valid entered date counts as setting the date. Otherwise the
        ' stored date is compared as a short date string with the mask text, so the comparison
        ' depends on both using the same date format.
        If claim.Isclaim_dateNull AndAlso Validation.ValidationContext.DateIsValid(mtbClaimDate, False) Then
            _logInfo &= ", изменили дату возникновения на " & mtbClaimDate.Text
            _hasLogChanges = True
        ElseIf Not claim.Isclaim_dateNull AndAlso Not claim.claim_date.ToShortDateString.Equals(mtbClaimDate.Text) Then
            _logInfo &= ", изменили дату возникновения " & claim.claim_date.ToShortDateString & " на " & mtbClaimDate.Text
            _hasLogChanges = True
        End If

        If CDbl(claim.claim_sum) <> txtClaimSum.Text Then
            _logInfo &= ", изменили сумму требования " & claim.claim_sum & " на " & txtClaimSum.Text
            _hasLogChanges = True
        End If

        If Not claim.commitment.Equals(cbCommitment.Text) Then
            _logInfo &= ", изменили назначение " & claim.commitment & " на " & cbCommitment.Text
            _hasLogChanges = True
        End If

        If Not claim.claim.Equals(txtClaim.Text) Then
            _logInfo &= ", изменили основание возникновения " & claim.claim & " на " & txtClaim.Text
            _hasLogChanges = True
        End If
    End Sub

    ''' <summary>
    ''' Ties the claim to the selected contact's registry row. It returns early when the loaded
    ''' registry row already belongs to this contact. Otherwise it reloads the registry row for this
    ''' procedure, queue and part 0, and creates a new registry row when none exists.
    ''' </summary>
    Private Sub BindCreditorRegistry(ByVal contact As Data.ContactDS.ContactRow)
        If CreditorRegDS.CreditorRegistry.Any AndAlso _
            CreditorRegDS.CreditorRegistry(0).contact_id = contact.contact_id Then
            Return
        End If

        ' Clearing first ensures that index 0 after the load can only be this contact's registry
        ' row.
        CreditorRegDS.CreditorRegistry.Clear()

        Data.BO.CreditorRegistryBO.GetByCreditor(_manProcId, _queue, 0, contact.contact_id, CreditorRegDS, False, Nothing)

        If CreditorRegDS.CreditorRegistry.Any Then
            Dim registryRow As Data.CreditorRegistryDS.CreditorRegistryRow = CreditorRegDS.CreditorRegistry(0)
            ' The claim fields are rewritten only when the registry actually changes, which avoids
            ' marking the row as modified for no reason.
            If ClaimRow.Isregistry_idNull OrElse ClaimRow.registry_id <> registryRow.registry_id Then
                ClaimRow.registry_id = registryRow.registry_id
                ClaimRow._contact_id = registryRow.contact_id
                ClaimRow._name = If(contact.IsshortnameNull OrElse String.IsNullOrEmpty(contact.shortname), contact.ContactFullName, contact.shortname)
            End If

        Else
            Dim registryRow As Data.CreditorRegistryDS.CreditorRegistryRow = Data.BO.CreditorRegistryBO.NewCreditorRegistryRow(CreditorRegDS)

            ' The new registry row gets the next free record number within the same procedure,
            ' queue and part 0.
            registryRow.number_line = Data.BO.CreditorRegistryBO.GetNextNumberLine(_manProcId, _queue, 0, Guid.Empty, Nothing)
            DBCommon.SetDbValue(registryRow, "date_in", mtbClaimDate.Text, DBCommon.DBTypeEnum.DateType)
            registryRow.contact_id = contact.contact_id
            registryRow.queue = _queue
            registryRow.part = 0
            registryRow.manproc_id = _manProcId
            ' A newly created registry row is its own root.
            registryRow.root_id = registryRow.registry_id

            CreditorRegDS.CreditorRegistry.AddCreditorRegistryRow(registryRow)

            ClaimRow.registry_id = registryRow.registry_id
            ClaimRow._contact_id = registryRow.contact_id

            ClaimRow._name = If(contact.IsshortnameNull OrElse String.IsNullOrEmpty(contact.shortname), contact.ContactFullName, contact.shortname)
        End If
    End Sub

    ''' <summary>
    ''' Shows the short name when one is present and the full name otherwise, and passes the contact
    ''' id to the picker together with the text.
    ''' </summary>
    Private Sub SetPickerValue(ByVal sender As GALRIRIX.GARTARO.UIBase.UCObjectPicker, _
                   ByVal row As Data.ContactDS.ContactRow)


        If row.IsshortnameNull OrElse String.IsNullOrEmpty(row.shortname) Then
            sender.SetValue(row.ContactFullName, row.contact_id)
        Else
            sender.SetValue(row.shortname, row.contact_id)
        End If

    End Sub

    ''' <summary>
    ''' Расчитываем возникновение в ходе текущей или предыдущей процедуры, и меняем в зависимости от этого label на форме, label говорит: обязательство возникло в ходе процедуры ...
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdateClaimProcedureLabel()
        ' Chooses the label from the claim date. The procedure start is proc_start_resolute when
        ' that field is filled, otherwise procedure_start. A claim date before that start gives
        ' the past procedure's name; the same day or later gives the current one. For example,
        ' with a start of 10.03 and a claim date of 09.03, the label names the past procedure.
        If Validation.ValidationContext.DateIsValid(mtbClaimDate, False) Then
            Dim procStart As Date
            If Not ManProcRow.Isproc_start_resoluteNull AndAlso Not String.IsNullOrEmpty(CStr(ManProcRow.proc_start_resolute)) Then
                procStart = ManProcRow.proc_start_resolute
            Else
                procStart = ManProcRow.procedure_start
            End If

            lblClaimProcedure.Text = "Обязательство возникло в ходе " & _
                If(Date.Compare(CDate(mtbClaimDate.Text), procStart) < 0, _
                StringUtils.GetTextToPadezh(DBCommon.GetPastProcedureName(ManProcRow.procedure_id), Padezh.Rod), _
                StringUtils.GetTextToPadezh(DBCommon.GetCurrentProcedureName(ManProcRow.procedure_id), Padezh.Rod))
        Else
            lblClaimProcedure.Text = String.Empty
        End If
    End Sub

    ''' <summary>
    ''' Opens the linked transaction editor for the claim's own transaction, or for a history row's
    ''' transaction when histRow is given. If the transaction is not in AccDS, it is loaded from the
    ''' database and re-linked to this claim. If it is not there either, the dangling link is
    ''' cleared. The editor works without saving; its result is applied to the form and merged into
    ''' AccDS.
    ''' </summary>
    Private Sub OpenLinkedTransaction(ByVal transactionId As Guid, Optional ByVal histRow As Data.CreditorRegistryDS.CreditorClaimHistoryRow = Nothing)
        If transactionId = _openedOutcomeId Then
            Common.Alert.Info(Me, "Окно со связанным расходом уже открыто!")
            Return
        End If

        Dim editDS As New Data.AccountDS
        ' Deleted rows are skipped, so a transaction removed in this session is looked up in the
        ' database again.
        Dim linkedTx As Data.AccountDS.AccountTransactionRow = AccDS.AccountTransaction.Where(Function(t) t.RowState <> DataRowState.Deleted).FirstOrDefault(Function(t) t.transaction_id = transactionId)
        If linkedTx Is Nothing Then
            Dim oldOutcome As Data.AccountDS = Data.BO.AccountTransactionBO.GetById(transactionId, Nothing)
            If oldOutcome.AccountTransaction.Any Then
                ' Each loaded row is pointed at this claim, and linkedTx ends up as the last of
                ' them.
                For Each row As Data.AccountDS.AccountTransactionRow In oldOutcome.AccountTransaction
                    row.cur_claim_id = ClaimRow.claim_id
                    linkedTx = row
                Next
                AccDS.AccountTransaction.Merge(oldOutcome.AccountTransaction)
            Else
                Common.Alert.Info(Me, "В базе отсутствует связанный расход, связь будет стёрта!")
                ' Without histRow, the claim's own transaction link is cleared; with histRow, only
                ' that payment loses its link.
                If histRow Is Nothing Then
                    ClaimRow.Settransaction_idNull()
                Else
                    histRow.Setoutcome_idNull()
                End If
                RecalculateHistory()
                Return
            End If
        End If

        ' Transactions that share a merge_id are edited as a group, so the whole group is copied
        ' into the editor's dataset.
        If linkedTx.Ismerge_idNull OrElse linkedTx.merge_id = Guid.Empty Then
            editDS.AccountTransaction.ImportRow(linkedTx)
        Else
            For Each merge As Data.AccountDS.AccountTransactionRow In AccDS.AccountTransaction.Where(Function(t) Not t.Ismerge_idNull AndAlso t.merge_id = linkedTx.merge_id)
                editDS.AccountTransaction.ImportRow(merge)
            Next
        End If

        CType(GALRIRIX.GARTARO.UIBase.GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(Interop.Datamart.DMStatisticSections.DontSaveRecordOutcome)
        Dim editFlags As New TransactionEditForm.SettingFlagsHolder
        ' DontSaveInDB makes the editor return its changes without writing them; they reach the
        ' database only when this form's OK saves AccDS.
        editFlags.AddFlag(TransactionEditForm.DebtorAccountFormFlags.DontSaveInDB)
        Dim newOut As Data.AccountDS = _
            AccountTransactionHelper.EditAccountTransactions(_manProcId, editDS, transactionId, Me, _claimId, CreditorRegDS, editFlags)
        ' Nothing means the editor was cancelled, and the form stays as it was.
        If newOut IsNot Nothing Then
            ' The changes are applied before the merge, because ApplyTransactionChanges compares
            ' the edited row against the previous row still held in AccDS.
            ApplyTransactionChanges(newOut, histRow)
            AccDS.Merge(newOut)
            RecalculateHistory()
        End If
    End Sub

    ''' <summary>
    ''' Reflects an edited transaction back onto the claim. When the transaction is the claim's own,
    ''' the claim's sum, date and commitment follow its amount, payment_date and category, and a
    ''' change of account can switch the claim between paid and unpaid. Otherwise only the given
    ''' history row is described and synced.
    ''' </summary>
    Private Sub ApplyTransactionChanges(ByVal newDS As Data.AccountDS, Optional ByVal histRow As Data.CreditorRegistryDS.CreditorClaimHistoryRow = Nothing)
        ' The first edited row stands for the whole group when the values are compared.
        Dim linkedTx As Data.AccountDS.AccountTransactionRow = newDS.AccountTransaction.First()

        Dim canDeleteFirst As Boolean
        If histRow Is Nothing OrElse _
            (Not ClaimRow.Istransaction_idNull() AndAlso ClaimRow.transaction_id = histRow.outcome_id) Then

            Dim sb As New System.Text.StringBuilder

            'требование и расход с одним счетом
            If newDS.AccountTransaction.Count = 1 Then
                ' The row from before the edit, still in AccDS because the merge happens later.
                ' Only a single-row edit is checked for a change of account.
                Dim oldTx = AccDS.AccountTransaction.Where(Function(t) t.RowState <> DataRowState.Deleted).First(Function(t) t.transaction_id = linkedTx.transaction_id)
                If oldTx.account_id <> linkedTx.account_id Then
                    If AccDS.Account.First(Function(acc) acc.account_id = linkedTx.account_id).account_name = "Собственные средства АУ" Then
                        ' Moving the transaction to the account named by this literal removes the
                        ' payment record, so the claim becomes unpaid. The null-safe call covers
                        ' the case where the claim's own link was opened and there is no history
                        ' row.
                        histRow?.Delete()
                        canDeleteFirst = True

                    ElseIf Not CreditorRegDS.CreditorClaimHistory.Where(Function(row) row.RowState <> DataRowState.Deleted).Any() Then

                        ' Moving the transaction to another account while no payment exists adds a
                        ' payment equal to the whole claim, so the claim becomes paid.
                        histRow = AddPaidHistoryRow()
                        canDeleteFirst = True
                    End If
                End If
            End If

            'Всегда берем данные в инфо из расхода
            If Not Validation.ValidationContext.CurrencyIsValid(txtClaimSum) OrElse
                CDbl(txtClaimSum.Text) <> CDbl(Math.Abs(linkedTx.amount)) Then
                sb.AppendFormat("сумма требования {0:#,0.00} руб.", Math.Abs(linkedTx.amount))
            End If

            If Date.Compare(CDate(mtbClaimDate.Text), linkedTx.payment_date) <> 0 Then
                If sb.Length > 0 Then sb.Append(", ")

                sb.AppendFormat("дата требования {0}", linkedTx.payment_date.ToShortDateString)
            End If

            If cbCommitment.Text <> linkedTx.category Then
                If sb.Length > 0 Then sb.Append(", ")

                sb.AppendFormat("назначение «{0}»", linkedTx.category)
            End If

            ' When a payment was just removed or created, its detailed difference is left out and
            ' only the status line is shown.
            If histRow IsNot Nothing AndAlso Not canDeleteFirst Then
                Dim sf = ClaimHistoryHelper.DescribeHistoryDifference(histRow, linkedTx)
                If Not String.IsNullOrEmpty(sf) Then
                    If sb.Length > 0 Then sb.AppendLine(",")
                    sb.Append(sf)
                End If
            End If
            If canDeleteFirst Then
                sb.AppendLine()
                ' The status line reads unpaid when no live payment row remains, and paid
                ' otherwise.
                sb.AppendFormat("Статус текущего требования изменится на ""{0}""", IIf(histRow Is Nothing OrElse histRow.RowState = DataRowState.Deleted, "НЕ погашено", "ПОГАШЕНО"))
            End If

            If sb.Length > 0 Then
                Common.Alert.Info(Me, String.Format("Внесены изменения в связанное текущее требование:{0}{1}", vbCrLf, sb.ToString()))
            End If

            ' Setting these controls fires their change handlers, so the sync into AccDS and the
            ' history recalculation run again with the transaction's values.
            If Not Validation.ValidationContext.CurrencyIsValid(txtClaimSum) OrElse
                CDbl(txtClaimSum.Text) <> CDbl(Math.Abs(linkedTx.amount)) Then
                txtClaimSum.Text = Math.Abs(linkedTx.amount)
            End If

            If Date.Compare(CDate(mtbClaimDate.Text), linkedTx.payment_date) <> 0 Then
                mtbClaimDate.Text = linkedTx.payment_date
            End If

            If cbCommitment.Text <> linkedTx.category Then
                cbCommitment.SetValue(linkedTx.category)
            End If
        Else
            ' A transaction tied to some other payment changes only that history row, never the
            ' claim fields.
            Dim payInfo = ClaimHistoryHelper.DescribeHistoryDifference(histRow, linkedTx)
            If Not String.IsNullOrEmpty(payInfo) Then
                Common.Alert.Info(Me, String.Format("Внесены изменения в связанное текущее требование:{0}{1}", vbCrLf, payInfo))
            End If
            ClaimHistoryHelper.SyncHistoryWithTransaction(histRow, linkedTx)
        End If
    End Sub

    ''' <summary>
    ''' The claim-level link to the transaction is shown only when the claim has a transaction and
    ''' no live history row carries the same id. When a payment carries it, the link column in the
    ''' grid is the way to open it instead.
    ''' </summary>
    Public Sub UpdateLinkedTransactionVisibility() 'Настраиваем панель для просмотра связанного расхода или переноса
        If Not ClaimRow Is Nothing Then
            If ClaimRow.Istransaction_idNull OrElse ClaimRow.transaction_id = Guid.Empty Then
                linkAccountTransaction.Visible = False
                linkAccountTransaction.Enabled = False
            Else
                Dim histRow As Data.CreditorRegistryDS.CreditorClaimHistoryRow = CreditorRegDS.CreditorClaimHistory.Where(Function(row) row.RowState <> DataRowState.Deleted).FirstOrDefault(Function(row) Not row.Isoutcome_idNull AndAlso row.outcome_id = ClaimRow.transaction_id)
                linkAccountTransaction.Visible = histRow Is Nothing
                linkAccountTransaction.Enabled = linkAccountTransaction.Visible
            End If
        End If
    End Sub

    ''' <summary>
    ''' Проверка коректности данных вводимых пользователем 
    ''' </summary>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Private Function ValidateForm() As Boolean
        ' Checks the creditor, the date and the sum, shows the messages through tipValidation and
        ' enables OK only when everything passes. It reads _paidSum, so RecalculateHistory must
        ' have refreshed it first.
        Dim validContext As New Validation.ValidationContext(tipValidation)
        pvCreditor.ControlValidate(validContext.ValidateRequired(linkCreditor.txtText, -1, False))
        validContext.ValidateRequired(mtbClaimDate)
        validContext.ValidateDate(mtbClaimDate, False)

        ' Nothing when there are no payments; otherwise the claim date may not be later than the
        ' last payment date.
        Dim maxDate As Date? = ClaimHistoryHelper.GetLastPaidDate(CreditorRegDS)
        If maxDate.HasValue Then
            validContext.ValidateDateMax(mtbClaimDate, maxDate.Value, "Дата возникновения требования не может быть позже, чем дата погашения")
        End If

        validContext.ValidateRequired(txtClaimSum, -1, False)
        ' The sum must be at least 0.01; zero or negative sums fail.
        validContext.ValidateCurrency(txtClaimSum, 0.01, Double.MaxValue)

        Dim currentClaimSum As Decimal = 0
        ' Compares the parsed sum with the paid total. For example, an entered 1000 against
        ' payments of 1200 makes the comparison True and triggers the message.
        If Decimal.TryParse(txtClaimSum.Text, currentClaimSum) Then
            validContext.ValidateIf(txtClaimSum, currentClaimSum < _paidSum, "Сумма требования не может быть меньше суммы погашений")
        Else
            validContext.ValidateIf(txtClaimSum, False, "Введенное значение не является числом")
        End If

        btnOK.Enabled = validContext.Validated
        Return validContext.Validated
    End Function

    ''' <summary>
    ''' Функция, высчитывающая погашение и остаток при изменении сумм погашения, очередности и виде платежей
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RecalculateHistory()
        ' Recomputes the paid total, the link text of each history row and the running remainders
        ' in payment-date order. For example, a claim of 1000 with payments of 300 on 01.02 and
        ' 200 on 01.03 gives remainders of 700 and then 500. When the sum is invalid or smaller
        ' than the paid total, every remainder is cleared.
        _paidSum = ClaimHistoryHelper.GetPaidSum(CreditorRegDS)

        Dim currentClaimSum As Decimal = If(Validation.ValidationContext.CurrencyIsValid(txtClaimSum), CDec(txtClaimSum.Text), 0D)

        Dim isCurrClaimGood As Boolean = (currentClaimSum >= _paidSum)
        For Each histRow As Data.CreditorRegistryDS.CreditorClaimHistoryRow In _
                CreditorRegDS.CreditorClaimHistory.Where(Function(row) row.RowState <> DataRowState.Deleted).OrderBy(Function(row) row.date_paid)

            ' The state is saved before the link column is written, so AcceptChanges can restore
            ' Unchanged rows. Without that step, the computed text would make the datasets report
            ' unsaved changes.
            Dim rowState As DataRowState = histRow.RowState
            Dim outcome_id As Guid = If(histRow.Isoutcome_idNull, Guid.Empty, histRow.outcome_id)
            If outcome_id = Guid.Empty Then
                histRow.Item("acc_transaction_link") = String.Empty
            Else
                ' A transaction_type of 3 selects the transfer label; any other matched
                ' transaction gets the outcome label.
                Dim linkedTx As Data.AccountDS.AccountTransactionRow = AccountTransactionHelper.FindMatchingTransaction(AccDS, histRow)
                If linkedTx Is Nothing Then
                    histRow.Item("acc_transaction_link") = String.Empty
                ElseIf linkedTx.transaction_type = 3 Then
                    histRow.Item("acc_transaction_link") = "Связанный перенос ДС"
                Else
                    histRow.Item("acc_transaction_link") = "Связанный расход"
                End If
            End If

            If rowState = DataRowState.Unchanged Then
                histRow.AcceptChanges()
            End If


            ' Remainders are written only when the current sum is valid and covers all payments,
            ' and only when the value differs, so a recalculation does not modify a row for no
            ' reason.
            If Validation.ValidationContext.CurrencyIsValid(txtClaimSum) AndAlso isCurrClaimGood Then
                currentClaimSum -= histRow.sum_paid
                If histRow.sum_rest <> currentClaimSum Then
                    histRow.sum_rest = currentClaimSum
                End If
            Else
                histRow.Setsum_restNull()
            End If
        Next
        ' The link visibility, totals and toolbar state all depend on the values just recomputed,
        ' so they are refreshed here.
        UpdateLinkedTransactionVisibility()
        UpdateTotals()
        UpdateToolbar()
    End Sub

    ''' <summary>
    ''' An invalid sum counts as 0, so the remainder shown can be negative. For example, with a
    ''' blank sum and 200 paid it shows -200.
    ''' </summary>
    Private Sub UpdateTotals()
        Dim currentClaimSum As Decimal = If(Validation.ValidationContext.CurrencyIsValid(txtClaimSum), CDec(txtClaimSum.Text), 0D)

        lblClaimSum.Text = Util.FormatCurrency(currentClaimSum)
        lblPaidSum.Text = Util.FormatCurrency(_paidSum)
        lblRestSum.Text = Util.FormatCurrency(currentClaimSum - _paidSum)
    End Sub

    ''' <summary>
    ''' Applies one kind of claim edit to the claim's own linked transaction and to the payment row
    ''' carrying the same id. It does nothing when the claim has no transaction. Either target may
    ''' be missing; each Sync method skips the one that is Nothing.
    ''' </summary>
    Private Sub SyncLinkedTransaction(Optional ByVal changeKind As ClaimChangeKind = ClaimChangeKind.All)
        If Not ClaimRow Is Nothing AndAlso Not ClaimRow.Istransaction_idNull AndAlso ClaimRow.transaction_id <> Guid.Empty Then
            Dim histRow As Data.CreditorRegistryDS.CreditorClaimHistoryRow = _
                CreditorRegDS.CreditorClaimHistory.Where(Function(row) row.RowState <> DataRowState.Deleted).FirstOrDefault(Function(row) Not row.Isoutcome_idNull AndAlso row.outcome_id = ClaimRow.transaction_id)

            Dim linkedTx As Data.AccountDS.AccountTransactionRow = _
                AccDS.AccountTransaction.Where(Function(row) row.RowState <> DataRowState.Deleted).FirstOrDefault(Function(row) row.transaction_id = ClaimRow.transaction_id)

            Select Case changeKind
                Case ClaimChangeKind.All
                    SyncDate(histRow, linkedTx)
                    SyncSum(histRow, linkedTx)
                    SyncCommitment(linkedTx)
                Case ClaimChangeKind.ClaimDate
                    SyncDate(histRow, linkedTx)
                Case ClaimChangeKind.ClaimSum
                    SyncSum(histRow, linkedTx)
                Case ClaimChangeKind.ClaimCommitment
                    SyncCommitment(linkedTx)
            End Select

        End If
    End Sub

    ''' <summary>
    ''' The date is copied only when the mask holds a valid date and it differs, so a partly typed
    ''' date changes nothing.
    ''' </summary>
    Private Sub SyncDate(ByVal histRow As Data.CreditorRegistryDS.CreditorClaimHistoryRow, _
                   ByVal linkedTx As Data.AccountDS.AccountTransactionRow)
        Dim isDateValid As Boolean = Validation.ValidationContext.DateIsValid(mtbClaimDate, False)

        If histRow IsNot Nothing AndAlso isDateValid AndAlso Date.Compare(histRow.date_paid, CDate(mtbClaimDate.Text)) <> 0 Then
            histRow.date_paid = CDate(mtbClaimDate.Text)
        End If

        If linkedTx IsNot Nothing Then
            If isDateValid AndAlso Date.Compare(linkedTx.payment_date, CDate(mtbClaimDate.Text)) <> 0 Then
                linkedTx.payment_date = CDate(mtbClaimDate.Text)
            End If
        End If
    End Sub

    ''' <summary>
    ''' A zero or invalid sum is ignored. The transaction keeps its sign: an amount of -500 with a
    ''' new sum of 700 becomes -700, while a positive amount becomes 700.
    ''' </summary>
    Private Sub SyncSum(ByVal histRow As Data.CreditorRegistryDS.CreditorClaimHistoryRow, _
                   ByVal linkedTx As Data.AccountDS.AccountTransactionRow)

        If histRow IsNot Nothing AndAlso Validation.ValidationContext.CurrencyIsValid(txtClaimSum) AndAlso _
                CDbl(txtClaimSum.Text) <> 0.0 AndAlso CDbl(histRow.sum_paid) <> CDbl(txtClaimSum.Text) Then
            histRow.sum_paid = CDec(txtClaimSum.Text)
        End If

        If linkedTx IsNot Nothing AndAlso Validation.ValidationContext.CurrencyIsValid(txtClaimSum) AndAlso _
              CDbl(txtClaimSum.Text) <> 0.0 AndAlso CDbl(Math.Abs(linkedTx.amount)) <> CDbl(txtClaimSum.Text) Then
            If linkedTx.amount < 0 Then
                linkedTx.amount = -1 * CDbl(txtClaimSum.Text)
            Else
                linkedTx.amount = CDec(txtClaimSum.Text)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies the commitment text into the transaction's category; there is no history field for
    ''' it.
    ''' </summary>
    Private Sub SyncCommitment(ByVal linkedTx As Data.AccountDS.AccountTransactionRow)
        If linkedTx Is Nothing Then
            Return
        End If

        If linkedTx.category <> cbCommitment.Text Then
            linkedTx.category = cbCommitment.Text
        End If
    End Sub
#End Region

#Region "Обработчики контролов(Готовые)(Изменение\отображение)"

    ''' <summary>
    ''' Builds the form. The link column is added only if it is missing, because a dataset supplied
    ''' by the caller may already have it. Any failure during loading shows the error and closes the
    ''' form.
    ''' </summary>
    Private Sub FormLoad(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Cursor = Cursors.WaitCursor
        Try
            Dim col As DataColumn = CreditorRegDS.CreditorClaimHistory.Columns("acc_transaction_link")
            If col Is Nothing Then
                col = New DataColumn("acc_transaction_link", GetType(String))
                CreditorRegDS.CreditorClaimHistory.Columns.Add(col)
            End If

            LoadData()

            SetupControls()
            SetupHistoryGrid()
            RecalculateHistory()
            FillSortMenu()
            pvCreditor.ValidMessage = "Поле не может быть пустым"

            ValidateForm()
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
            Close()
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Выполняем проверки перед сохранением, компилируем общий лог
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Checks Create permission for a new claim and Update permission otherwise. An error in
        ' the check is logged and treated as a cancel.
        Try
            If Common.Common.g_IsEnterprise Then
                Dim canAccess = False
                If IsNew Then
                    canAccess = PermissionChecker.IsOperationAvailable(Global.CreditorClaims.GartaroState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Create)
                Else
                    canAccess = PermissionChecker.IsOperationAvailable(Global.CreditorClaims.GartaroState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Update)
                End If

                If Not canAccess Then
                    Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                    DialogResult = Windows.Forms.DialogResult.Cancel
                    Exit Sub
                End If
            End If
        Catch ex As Exception
            Log.Error("Error", ex)
            DialogResult = Windows.Forms.DialogResult.Cancel
            Exit Sub
        End Try

        Try

            ' This has to run before the values are written into the row below, because it
            ' compares the old row values with the controls.
            If Not IsNew AndAlso Common.Settings.Instance.ASaveLog Then
                CollectChangesLog(ClaimRow)
            End If
            ' Copies every field from the controls and resets the fields this form does not edit,
            ' such as the reference, percentage and exclusion data, so a cloned claim does not
            ' carry them over.
            ClaimRow.include = True
            DBCommon.SetDbValue(ClaimRow, "claim_date", mtbClaimDate.Text, DBCommon.DBTypeEnum.DateType)
            DBCommon.SetDbValue(ClaimRow, "claim_sum", txtClaimSum.Text, DBCommon.DBTypeEnum.CurrencyType)
            DBCommon.SetDbValue(ClaimRow, "number_line", txtNumberLine.Text, DBCommon.DBTypeEnum.StringType)
            DBCommon.SetDbValue(ClaimRow, "commitment", cbCommitment.Text, DBCommon.DBTypeEnum.ListLookupType)
            ClaimRow._queue = _queue
            ClaimRow.Setclaim_ref_idNull()
            ClaimRow.Setperc_rateNull()
            ClaimRow.Setperc_periodNull()
            DBCommon.SetDbValue(ClaimRow, "claim", txtClaim.Text, DBCommon.DBTypeEnum.ListLookupType)
            If IsNew Then
                ClaimRow.datetime_added = Date.Now.ToShortDateString
            End If
            ClaimRow.Setexclude_dateNull()
            ClaimRow.Setexclude_reasonNull()
            ClaimRow.canvote = False
            ' The claim is made its own root.
            ClaimRow.root_id = ClaimRow.claim_id
            ' Logging also requires PendingConfig.MaxDeptors to be 0, not only the ASaveLog
            ' setting.
            If IsLogEnabled() Then
                SaveLog(ClaimRow)
            End If

            ' A claim saved without ever choosing a creditor through the picker gets its registry
            ' row here.
            EnsureRegistry()

            ' With DontSaveInDB set, the form leaves its datasets unsaved, and the caller reads
            ' them through CreditorRegDS and AccDS.
            If Not Settings.FormSettingFlags.HasFlag(FormSettingOptions.DontSaveInDB) Then

                ShowLinkedChanges()
                ' A failed save, or an exception, sets DialogResult to None, which keeps the
                ' dialog open with the user's edits intact.
                If Not ClaimLinkDialogs.SaveChanges(CreditorRegDS, AccDS) Then
                    DialogResult = Windows.Forms.DialogResult.None
                End If

            End If

        Catch ex As Exception
            DialogResult = Windows.Forms.DialogResult.None
            Alert.ShowErrorBox(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs only when the claim has no registry yet. The contact comes from the picker Tag and
    ''' falls back to the contact stored on the claim.
    ''' </summary>
    Private Sub EnsureRegistry()
        If ClaimRow.Isregistry_idNull() OrElse ClaimRow.registry_id = Guid.Empty Then
            Dim manContactId As Guid = GetContactId()
            If manContactId = Guid.Empty AndAlso Not ClaimRow Is Nothing Then
                manContactId = ClaimRow._contact_id
            End If

            ClaimRow._contact_id = manContactId

            AttachRegistry(manContactId)
        End If
    End Sub

    ''' <summary>
    ''' Loads this contact's registry row into the dataset, or creates one with the next record
    ''' number, and attaches the claim to it. The claim's queue is then taken from the first
    ''' registry row in the dataset.
    ''' </summary>
    Private Sub AttachRegistry(ByVal manContactId As Guid)
        Data.BO.CreditorRegistryBO.GetByCreditor(_manProcId, _queue, 0, manContactId, CreditorRegDS, False, Nothing)

        If CreditorRegDS.CreditorRegistry.Any Then
            ClaimRow.registry_id = CreditorRegDS.CreditorRegistry(0).registry_id
        Else
            Dim registryRow As Data.CreditorRegistryDS.CreditorRegistryRow = Data.BO.CreditorRegistryBO.NewCreditorRegistryRow(CreditorRegDS)

            registryRow.number_line = Data.BO.CreditorRegistryBO.GetNextNumberLine(_manProcId, _queue, 0, Guid.Empty, Nothing)
            DBCommon.SetDbValue(registryRow, "date_in", mtbClaimDate.Text, DBCommon.DBTypeEnum.DateType)
            registryRow.contact_id = manContactId
            registryRow.queue = _queue
            registryRow.part = 0
            registryRow.manproc_id = _manProcId
            registryRow.root_id = registryRow.registry_id

            CreditorRegDS.CreditorRegistry.AddCreditorRegistryRow(registryRow)

            ClaimRow.registry_id = registryRow.registry_id
        End If
        ClaimRow._queue = CreditorRegDS.CreditorRegistry(0).queue

        ClaimRow.Setclaim_ref_idNull()

    End Sub

    ''' <summary>
    ''' The Tag must hold a Guid or its string form; an empty Tag gives Guid.Empty.
    ''' </summary>
    Private Function GetContactId() As Guid
        Return If(linkCreditor.Tag Is Nothing,
            Guid.Empty, New Guid(linkCreditor.Tag.ToString()))
    End Function

    ''' <summary>
    ''' Shows one summary of how the linked transaction and its payment row differ from the
    ''' snapshots taken in LoadData. Only an existing claim has those snapshots; for a new claim,
    ''' oldOut is Nothing and no message appears.
    ''' </summary>
    Private Sub ShowLinkedChanges()
        'Сообщаем об изменениях связанного расхода и текущего требования
        If Not ClaimRow Is Nothing AndAlso Not ClaimRow.Istransaction_idNull AndAlso ClaimRow.transaction_id <> Guid.Empty Then
            'Связанный расход
            Dim linkedTx As Data.AccountDS.AccountTransactionRow = _
                        AccDS.AccountTransaction.Where(Function(row) row.RowState <> DataRowState.Deleted).FirstOrDefault(Function(row) row.transaction_id = ClaimRow.transaction_id)
            If Not linkedTx Is Nothing Then
                Dim oldOut As Data.AccountDS.AccountTransactionRow = _
                    _accCopy.AccountTransaction.Where(Function(row) row.RowState <> DataRowState.Deleted).FirstOrDefault(Function(row) row.transaction_id = linkedTx.transaction_id)

                If Not oldOut Is Nothing Then
                    Dim sb As New System.Text.StringBuilder
                    Dim txSf = AccountTransactionHelper.DescribeTransactionDifference(linkedTx, oldOut)

                    Dim etoOut As String = String.Empty
                    ' Only a payment row in the Modified state is described; added or unchanged
                    ' rows give no history text.
                    Dim oldHist As Data.CreditorRegistryDS.CreditorClaimHistoryRow = _
                        CreditorRegDS.CreditorClaimHistory.Where(Function(row) row.RowState = DataRowState.Modified).FirstOrDefault(Function(row) Not row.Isoutcome_idNull AndAlso
                                                                                        row.outcome_id = ClaimRow.transaction_id)

                    If oldHist IsNot Nothing Then

                        Dim oldDSHist As Data.CreditorRegistryDS.CreditorClaimHistoryRow = _
                            _creditorRegCopy.CreditorClaimHistory.Where(Function(row) row.RowState <> DataRowState.Deleted).FirstOrDefault(Function(row) Not row.Isoutcome_idNull AndAlso
                                                                                  row.outcome_id = ClaimRow.transaction_id)

                        If oldDSHist IsNot Nothing Then
                            etoOut = ClaimHistoryHelper.DescribeHistoryChanges(oldHist, oldDSHist)
                        End If

                    End If

                    If Not String.IsNullOrEmpty(txSf) OrElse Not String.IsNullOrEmpty(etoOut) Then

                        sb.AppendLine("Внесены следующие изменения: ")

                        If Not String.IsNullOrEmpty(etoOut) Then
                            sb.AppendFormat("Текущее требование: {0}", etoOut).AppendLine()
                        End If

                        If Not String.IsNullOrEmpty(txSf) Then
                            sb.AppendFormat("Связанный расход: {0}", txSf)
                        End If

                        Common.Alert.Info(Me, sb.ToString())
                    End If

                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Any change to the record number, including a change of its read-only state, only revalidates
    ''' the form.
    ''' </summary>
    Private Sub txtNumberLine_Changed(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNumberLine.TextChanged, txtNumberLine.ReadOnlyChanged
        Try
            ValidateForm()
        Catch ex As Exception
            Log.Error("Error", ex)
        End Try
    End Sub

    ''' <summary>
    ''' The label, the sync into the linked transaction, the remainders and the validation must all
    ''' follow the new date. Errors are logged and never shown to the user.
    ''' </summary>
    Private Sub mtbClaimDate_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles mtbClaimDate.TextChanged
        Try
            UpdateClaimProcedureLabel()
            SyncLinkedTransaction(ClaimChangeKind.ClaimDate)
            RecalculateHistory()
            ValidateForm()
        Catch ex As Exception
            Log.Error("Error", ex)
        End Try
    End Sub

    Private Sub txtClaimSum_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClaimSum.TextChanged
        Try
            ' Replaces every whitespace character with a plain space. Assigning Text fires this
            ' handler again, but the nested call finds nothing left to replace.
            txtClaimSum.Text = System.Text.RegularExpressions.Regex.Replace(txtClaimSum.Text, "\s", " ")
            SyncLinkedTransaction(ClaimChangeKind.ClaimSum)
            RecalculateHistory()
            ValidateForm()
        Catch ex As Exception
            Log.Error("Error", ex)
        End Try
    End Sub

    Private Sub cbCommitment_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbCommitment.TextChanged
        Try

            ' The commitment does not affect any sum, so it is only pushed into the linked
            ' transaction, without a recalculation.
            SyncLinkedTransaction(ClaimChangeKind.ClaimCommitment)
        Catch ex As Exception
            Log.Error("Error", ex)
        End Try
    End Sub

    ''' <summary>
    ''' An enterprise user without Update permission cannot change the creditor, and an error in the
    ''' check also blocks the change.
    ''' </summary>
    Private Sub linkCreditor_Selected(ByVal sender As GALRIRIX.GARTARO.UIBase.UCObjectPicker, ByVal row As Data.ContactDS.ContactRow) Handles linkCreditor.Selected
        Try
            If Common.Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(Global.CreditorClaims.GartaroState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Update) Then
                Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                Exit Sub
            End If
        Catch ex As Exception
            Log.Error("Error", ex)
            Exit Sub
        End Try

        SetPickerValue(linkCreditor, row)
        BindCreditorRegistry(row)
        ValidateForm()
    End Sub

    Private Sub linkEditContact_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkEditContact.LinkClicked
        Try
            If Common.Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(Global.CreditorClaims.GartaroState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Update) Then
                Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                Exit Sub
            End If
        Catch ex As Exception
            Log.Error("Error", ex)
            Exit Sub
        End Try

        ' The contact chosen in the picker takes precedence over the one stored on the claim.
        ' Without either, no dialog opens.
        Dim contactId As Guid = Guid.Empty
        If linkCreditor.Tag IsNot Nothing Then
            contactId = New Guid(linkCreditor.Tag.ToString())
        ElseIf Not ClaimRow.Is_contact_idNull Then
            contactId = ClaimRow._contact_id
        End If

        If contactId <> Guid.Empty Then
            Dim contactDialog As New CreditorContactDialog(contactId)
            contactDialog.ShowDialog(Me)

        End If
    End Sub

    ''' <summary>
    ''' When the mask is still empty, the caret is moved to the start. BeginInvoke delays this until
    ''' the Enter processing has finished, which would otherwise reposition the caret.
    ''' </summary>
    Private Sub mtbClaimDate_Enter(ByVal sender As Windows.Forms.MaskedTextBox, ByVal e As EventArgs) Handles mtbClaimDate.Enter
        If sender.Text = "  .  ." Then
            Me.BeginInvoke(New MethodInvoker(Sub() sender.Select(0, 0)))
        End If
    End Sub

    Private Sub linkSetToday_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkSetToday.LinkClicked
        ' Assigning the text fires mtbClaimDate_TextChanged, so the sync and validation follow.
        mtbClaimDate.Text = Date.Now.ToShortDateString
    End Sub


    ''' <summary>
    ''' Makes the procedure's manager the creditor. It looks for a contact with the manager's INN
    ''' and full name, creates one from the manager's data when none matches, and then binds the
    ''' picker and the registry exactly as a manual selection does.
    ''' </summary>
    Private Sub linkSetManagerData_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkSetManagerData.LinkClicked
        Try
            If Common.Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(Global.CreditorClaims.GartaroState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Update) Then
                Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                Exit Sub
            End If
        Catch ex As Exception
            Log.Error("Error", ex)
            Exit Sub
        End Try

        Dim manager As Data.ManagerDS.ManagerRow = Data.BO.ManagerBO.GetById(ManProcRow.manager_id).Manager(0)
        Dim newCr As Data.ContactDS.ContactDataTable = Data.BO.ContactBO.GetAll(String.Format("inn = '{0}' AND lastname = '{1}' AND firstname = '{2}' AND middlename='{3}'", EscapeFilterValue(manager.inn), EscapeFilterValue(manager.lastname), EscapeFilterValue(manager.firstname), EscapeFilterValue(manager.middlename))).Contact
        Dim contactRow As Data.ContactDS.ContactRow

        If newCr.Rows.Count = 0 Then
            ' The new contact is created and read back inside one transaction, which is committed
            ' before the contact is used.
            Dim transaction As System.Data.IDbTransaction = Data.DB.g_Connection.BeginTransaction(System.Data.IsolationLevel.ReadCommitted)
            Dim registrationDs As Data.ContactDS = Data.BO.ContactBO.GetById(Data.BO.ContactBO.CreateContactOnBasisManager(manager, transaction), transaction)
            transaction.Commit()
            contactRow = registrationDs.Contact(0)
            ContactLogger.LogContact(registrationDs, "", _manProcId)
        Else
            contactRow = newCr(0)
        End If

        SetPickerValue(linkCreditor, contactRow)
        BindCreditorRegistry(contactRow)
        ValidateForm()
    End Sub

    ''' <summary>
    ''' Doubles single quotes, so a value can sit inside a quoted filter literal. For example, a'b
    ''' becomes a''b.
    ''' </summary>
    Private Shared Function EscapeFilterValue(ByVal value As String) As String
        Return Replace(value, "'", "''")
    End Function

    ''' <summary>
    ''' Opens the claim's own transaction; no history row is passed, so ApplyTransactionChanges
    ''' takes its claim branch.
    ''' </summary>
    Private Sub linkAccountTransaction_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkAccountTransaction.LinkClicked
        Dim claimRw As Data.CreditorRegistryDS.CreditorClaimRow = CreditorRegDS.CreditorClaim(0)
        If Not claimRw.Istransaction_idNull AndAlso claimRw.transaction_id <> Guid.Empty Then
            OpenLinkedTransaction(claimRw.transaction_id, Nothing)
        End If

    End Sub

    ''' <summary>
    '''  ОТМЕНА ЗАКРЫТИЕ ФОРМЫ (Процедура проверки данных при выходе)
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub FormClosingHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Asks for confirmation only when the form is being cancelled and either dataset has
        ' changes; answering No keeps the form open.
        If DialogResult = Windows.Forms.DialogResult.Cancel AndAlso _
           HasUnsavedChanges() AndAlso _
           Not Alert.YesNo(Me, String.Format("Все изменения будут утеряны.{0}{0}Продолжить?", ControlChars.NewLine)) Then

            e.Cancel = True
        End If
    End Sub

#End Region

#Region "Тулбар, контролы и проверки"

    ''' <summary>
    ''' Each toolbar button's Tag carries the command name passed to ExecuteCommand.
    ''' </summary>
    Private Sub ctlToolBar_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles ctlToolBar.ButtonClick
        ExecuteCommand(e.Button.Tag.ToString())
    End Sub


    ''' <summary>
    ''' AddRecord needs a valid sum that is larger than the paid total; for example, 1000 with 1000
    ''' already paid disables it. Change and Delete need a selected row. Every other command, such
    ''' as Sort or Refresh, is always enabled.
    ''' </summary>
    Private Function IsCommandEnabled(ByVal command As String) As Boolean
        Dim enabled As Boolean = True

        Select Case command
            Case "AddRecord"
                enabled = Validation.ValidationContext.CurrencyIsValid(txtClaimSum) AndAlso CDbl(txtClaimSum.Text) - CDbl(_paidSum) > 0

            Case "ChangeRecord"
                enabled = (SelectedHistRow IsNot Nothing)

            Case "DelRecord"
                enabled = (SelectedHistRow IsNot Nothing)
        End Select

        Return enabled
    End Function

    Private Sub UpdateToolbar()
        For Each btn As ToolBarButton In ctlToolBar.Buttons
            btn.Enabled = IsCommandEnabled(CStr(btn.Tag))
        Next
    End Sub

    ''' <summary>
    ''' Adds one radio item per visible column with a header, and stores the column name in the
    ''' item's Tag for SortByColumn.
    ''' </summary>
    Private Sub FillSortMenu()
        mnuSortPopup.MenuItems.Clear()

        For Each col As DataGridViewColumn In dgvHist.Columns
            If col.Visible AndAlso Not String.IsNullOrEmpty(col.HeaderText) Then
                Dim item As New MenuItem(col.HeaderText) With {.RadioCheck = True, .Tag = col.Name}
                AddHandler item.Click, AddressOf SortMenuItem_Click
                mnuSortPopup.MenuItems.Add(item)

            End If
        Next
    End Sub

    ''' <summary>
    ''' Checks the enabled state again, because keyboard and double-click paths call this directly.
    ''' An unknown command throws and is shown in the error box, and the toolbar is refreshed even
    ''' after an error.
    ''' </summary>
    Private Sub ExecuteCommand(ByVal command As String)

        Try
            If Not IsCommandEnabled(command) Then Exit Sub

            Select Case command
                Case "AddRecord"
                    AddHistory()
                Case "ChangeRecord"
                    EditHistory()
                Case "DelRecord"
                    DeleteHistory()
                Case "Sort"
                    ' Sorts by the first visible column in display order.
                    SortByColumn(dgvHist.Columns.Cast(Of DataGridViewColumn).Where(Function(c) c.Visible).OrderBy(Function(c) c.DisplayIndex).First().Name)
                Case "Refresh"
                    RecalculateHistory()
                Case Else
                    Throw New NotSupportedException("Unknown command")
            End Select

        Catch ex As Exception
            Alert.ShowErrorBox(ex)
        End Try

        UpdateToolbar()
    End Sub
#End Region

#Region "Функции логирования"

    Private Function IsLogEnabled() As Boolean
        Return Common.Settings.Instance.ASaveLog AndAlso StartupModule.PendingConfig.MaxDeptors = 0
    End Function

    ''' <summary>
    ''' Builds a log entry for an account row. For a change rather than a deletion, it compares the
    ''' optional new category, date and amount, and exits without logging when none of them differs.
    ''' The single date sd is compared with both docdate and payment_date. Leaving sd or amount at
    ''' their defaults means "not given", so an amount of 0 is never logged as a change.
    ''' </summary>
    Private Sub AddTransactionLog(ByVal logRow As DataRow, ByVal entryobj As Data.LogsController, ByVal isDeleted As Boolean, _
                   Optional ByVal tx As String = "", Optional ByVal sd As Date = Nothing, Optional ByVal amount As Decimal = Nothing)

        Dim action As String = If(isDeleted, "Удалена запись ", "Изменена запись ")

        Dim info As String = String.Format("Запись от {0}", CDate(logRow("date_created")).ToShortDateString)
        If logRow.Table.Columns.Contains("account_name") AndAlso Not logRow.IsNull("account_name") Then
            info &= String.Format(", счет: {0}", CStr(logRow("account_name")))
        End If
        info &= String.Format(", сумма: {0}", CDbl(logRow("amount")))

        If Not isDeleted Then
            Dim chngCommit As Boolean = (Not String.IsNullOrEmpty(tx) AndAlso (logRow.IsNull("category") OrElse logRow("category") <> tx))
            Dim chngDocDate As Boolean = (Date.Compare(sd, Nothing) <> 0 AndAlso (logRow.IsNull("docdate") OrElse logRow("docdate") <> sd))
            Dim chngPaymentDate As Boolean = (Date.Compare(sd, Nothing) <> 0 AndAlso (logRow.IsNull("payment_date") OrElse logRow("payment_date") <> sd))
            Dim chngAmount As Boolean = (amount <> Nothing AndAlso logRow("amount") <> amount)
            If chngCommit OrElse chngDocDate OrElse chngPaymentDate OrElse chngAmount Then
                If chngAmount Then
                    info &= String.Format(", изменили сумму {0} на {1}", Util.FormatCurrency(logRow("amount")), Util.FormatCurrency(amount))
                End If
                If chngDocDate Then
                    info &= If(logRow.IsNull("docdate"), _
                               String.Format(", установили дату документа {0}", sd.ToShortDateString), _
                               (String.Format(", изменили дату документа {0} на {1}", logRow("docdate").ToShortDateString, sd.ToShortDateString)))
                End If

                If chngPaymentDate Then
                    info &= If(logRow.IsNull("payment_date"), _
                               String.Format(", установили дату платежа {0}", sd.ToShortDateString), _
                               (String.Format(", изменили дату платежа {0} на {1}", logRow("payment_date").ToShortDateString, sd.ToShortDateString)))
                End If

                If chngCommit Then
                    info &= If(logRow.IsNull("category"), _
                               String.Format(", установили категорию {0}", tx), _
                               (String.Format(", изменили категорию {0} на {1}", logRow("category"), tx)))
                End If
            Else
                Exit Sub
            End If
        End If


        ' The runtime type has to match one of these row types exactly; a row of any other type is
        ' not logged.
        Select Case logRow.GetType()
            Case GetType(Data.AccountDS.AccountTransactionRow)
                entryobj.AddLogsToRow(DirectCast(logRow, Data.AccountDS.AccountTransactionRow), action, info, Global.CreditorClaims.GartaroState.CurrentUser.Id, _manProcId)
            Case GetType(Data.InternalDS.AccountingSummaryRow)
                entryobj.AddLogsToRow(DirectCast(logRow, Data.InternalDS.AccountingSummaryRow), action, info, Global.CreditorClaims.GartaroState.CurrentUser.Id, _manProcId)
            Case GetType(Data.InternalDS.AccountingAllRow)
                entryobj.AddLogsToRow(DirectCast(logRow, Data.InternalDS.AccountingAllRow), action, info, Global.CreditorClaims.GartaroState.CurrentUser.Id, _manProcId)
            Case GetType(Data.InternalDS.AccountingOutcomeRow)
                entryobj.AddLogsToRow(DirectCast(logRow, Data.InternalDS.AccountingOutcomeRow), action, info, Global.CreditorClaims.GartaroState.CurrentUser.Id, _manProcId)
            Case GetType(Data.InternalDS.AccountingIncomeRow)
                entryobj.AddLogsToRow(DirectCast(logRow, Data.InternalDS.AccountingIncomeRow), action, info, Global.CreditorClaims.GartaroState.CurrentUser.Id, _manProcId)
        End Select
    End Sub
#End Region

#Region "Субформа, добавление, изменение, удаление"

    ''' <summary>
    ''' Binds the grid to the history table, hides every generated column and shows only the date,
    ''' paid sum, remainder and link columns. The visible columns are renamed, so sorting and the
    ''' sort menu use the new names, while SelectedHistRow still finds the hidden hist_id column
    ''' under its original name.
    ''' </summary>
    Private Sub SetupHistoryGrid()
        dgvHist.DataSource = CreditorRegDS.CreditorClaimHistory

        For Each col As DataGridViewColumn In dgvHist.Columns
            col.Visible = False
        Next

        Dim date_col = DirectCast(dgvHist.Columns("date_paid"), DataGridViewTextBoxColumn)
        date_col.DefaultCellStyle = New DataGridViewCellStyle With {.Alignment = DataGridViewContentAlignment.MiddleCenter, .Format = "d"}
        date_col.HeaderText = "Дата погашения"
        date_col.Name = "paidDateCol"
        date_col.ReadOnly = True
        ' Column widths are set to a quarter of the grid width at setup time, and the link column
        ' fills the rest.
        date_col.Width = CInt(dgvHist.Width * 0.25)
        date_col.Visible = True
        date_col.SortMode = DataGridViewColumnSortMode.NotSortable

        Dim hist_col = DirectCast(dgvHist.Columns("sum_paid"), DataGridViewTextBoxColumn)
        hist_col.DefaultCellStyle = New DataGridViewCellStyle With {.Alignment = DataGridViewContentAlignment.MiddleRight, .Format = "N2"}
        hist_col.HeaderText = "Сумма погашения"
        hist_col.Name = "paidSumCol"
        hist_col.ReadOnly = True
        hist_col.Width = CInt(dgvHist.Width * 0.25)
        hist_col.Visible = True
        hist_col.SortMode = DataGridViewColumnSortMode.NotSortable

        Dim rest_col = DirectCast(dgvHist.Columns("sum_rest"), DataGridViewTextBoxColumn)
        rest_col.DefaultCellStyle = New DataGridViewCellStyle With {.Alignment = DataGridViewContentAlignment.MiddleRight, .Format = "N2"}
        rest_col.HeaderText = "Сумма к погашению"
        rest_col.Name = "restSumCol"
        rest_col.ReadOnly = True
        rest_col.Width = CInt(dgvHist.Width * 0.25)
        rest_col.Visible = True
        rest_col.SortMode = DataGridViewColumnSortMode.NotSortable

        ' The link column is bound to the computed acc_transaction_link column that FormLoad adds
        ' and RecalculateHistory fills.
        Dim outcome_col As New DataGridViewLinkColumn With {.DataPropertyName = "acc_transaction_link", _
                                                            .HeaderText = "Ссылка на расход", _
                                                            .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill, _
                                                            .Name = "accTransactionLinkCol", _
                                                            .ReadOnly = True, _
                                                            .Resizable = DataGridViewTriState.True, _
                                                            .SortMode = DataGridViewColumnSortMode.NotSortable, _
                                                            .Visible = True}
        ' The column is added before its link colours are set, because those setters need the
        ' column to be in a grid.
        dgvHist.Columns.Add(outcome_col)
        ' Mono's setters of the link colours need the column in its grid.
        outcome_col.ActiveLinkColor = Color.Blue : outcome_col.LinkColor = Color.Blue : outcome_col.VisitedLinkColor = Color.Blue

        ' The initial sort is ascending by the first visible column, which is the payment date.
        ExecuteCommand("Sort")

    End Sub
    ''' <summary>
    ''' Функция заполнения DS одним требованием и всеми его связанными записями погашений
    ''' </summary>
    ''' <returns>DS</returns>
    ''' <remarks></remarks>
    Private Function BuildClaimDs() As Data.CreditorRegistryDS
        ' Builds a separate dataset from the claim, carrying the values currently in the controls,
        ' and from the live payment rows. The history dialog validates against the current edits
        ' but works on copies, so cancelling it leaves the form's dataset untouched.
        Dim claimDs As New Data.CreditorRegistryDS
        claimDs.CreditorClaim.ImportRow(ClaimRow)

        Dim copiedClaimRow As Data.CreditorRegistryDS.CreditorClaimRow = claimDs.CreditorClaim(0)
        If Validation.ValidationContext.DateIsValid(mtbClaimDate, True) Then
            DBCommon.SetDbValue(copiedClaimRow, "claim_date", mtbClaimDate.Text, DBCommon.DBTypeEnum.DateType)
        Else
            copiedClaimRow.Setclaim_dateNull()
        End If
        DBCommon.SetDbValue(copiedClaimRow, "claim_sum", txtClaimSum.Text, DBCommon.DBTypeEnum.CurrencyType)
        DBCommon.SetDbValue(copiedClaimRow, "commitment", cbCommitment.Text, DBCommon.DBTypeEnum.ListLookupType)
        copiedClaimRow._queue = _queue

        For Each measure As Data.CreditorRegistryDS.CreditorClaimHistoryRow _
            In CreditorRegDS.CreditorClaimHistory.Where(Function(row) row.RowState <> DataRowState.Deleted)
            claimDs.CreditorClaimHistory.ImportRow(measure)
        Next

        Return claimDs
    End Function

    ''' <summary>
    ''' Функция добавления записи в субформу
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub AddHistory()
        ' Needs Create permission in enterprise mode. A Nothing result means the dialog was
        ' cancelled.
        Try
            If Common.Common.g_IsEnterprise Then
                If Not PermissionChecker.IsOperationAvailable(Global.CreditorClaims.GartaroState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Create) Then
                    Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                    Exit Sub
                End If
            End If
        Catch ex As Exception
            Log.Error(ex)
            Exit Sub
        End Try

        Dim ds As Data.CreditorRegistryDS = BuildClaimDs()
        Dim result As ClaimHistoryState = ClaimHistoryHelper.ShowHistoryDialog(ds, _manProcId, Nothing, Me)

        If Not result Is Nothing Then
            ' The linked outcome is created first, so the payment row already carries its
            ' outcome_id when it is imported into the form's dataset.
            If result.NeedAddOutcome Then
                AddLinkedOutcome(ds, result)
            End If

            CreditorRegDS.CreditorClaimHistory.ImportRow(result.HistRow)
            RecalculateHistory()
            ValidateForm()
        End If
    End Sub

    ''' <summary>
    ''' Функция добавления связанного требования (сразу будет создан расход)
    ''' </summary>
    ''' <param name="ds"></param>
    ''' <param name="historyState"></param>
    ''' <remarks></remarks>
    Private Sub AddLinkedOutcome(ByVal ds As Data.CreditorRegistryDS, ByVal historyState As ClaimHistoryState)
        ' Opens the transaction editor with the amount and payment date locked to the new
        ' payment's values, and without a save. If the editor is cancelled, the payment is still
        ' added, only without a linked outcome.
        Dim editFlags As New TransactionEditForm.SettingFlagsHolder
        editFlags.AddFlag(TransactionEditForm.DebtorAccountFormFlags.ReadOnlyAmount)
        editFlags.AddFlag(TransactionEditForm.DebtorAccountFormFlags.ReadOnlyPaymentDate)
        editFlags.AddFlag(TransactionEditForm.DebtorAccountFormFlags.DontSaveInDB)

        'Создаем объект расхода связанного
        Dim ds1 As Data.AccountDS = AccountTransactionHelper.BuildOutcomeTransactions(ManProcRow, ds, historyState.HistRow.sum_paid, historyState.HistRow.date_paid)

        Dim newOut As Data.AccountDS = AccountTransactionHelper.EditAccountTransactions(_manProcId, ds1, Nothing, Me, _claimId, ds, editFlags)

        If Not newOut Is Nothing Then
            historyState.HistRow.outcome_id = newOut.AccountTransaction.First.transaction_id
            AccDS.Merge(newOut)
        End If
    End Sub

    ''' <summary>
    ''' Edits the selected payment on a copy. It checks Create permission in enterprise mode.
    ''' </summary>
    Private Sub EditHistory()
        Try
            If Common.Common.g_IsEnterprise Then
                If Not PermissionChecker.IsOperationAvailable(Global.CreditorClaims.GartaroState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Create) Then
                    Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                    Exit Sub
                End If
            End If
        Catch ex As Exception
            Log.Error(ex)
            Exit Sub
        End Try

        Dim ds As Data.CreditorRegistryDS = BuildClaimDs()

        ' SelectedHistRow is not Nothing here, because ChangeRecord is disabled without a
        ' selection.
        Dim f As ClaimHistoryState = ClaimHistoryHelper.ShowHistoryDialog(ds, _manProcId, SelectedHistRow.hist_id, Me)

        If Not f Is Nothing Then
            ' The linked transactions are synced first; the edited history is then merged into the
            ' form's dataset by key, replacing the old row values.
            SyncEditedHistory(f)

            CreditorRegDS.CreditorClaimHistory.Merge(ds.CreditorClaimHistory)

            RecalculateHistory()
            ValidateForm()
        End If
    End Sub

    ''' <summary>
    ''' After a payment is edited, its amount and date are pushed into the linked transaction or
    ''' into each transaction of its merge group. A link to a transaction that no longer exists is
    ''' cleared. When the payment carries the claim's own transaction, the claim's sum and date
    ''' follow the payment as well.
    ''' </summary>
    Private Sub SyncEditedHistory(ByVal histState As ClaimHistoryState)
        'Клиентская синхронизация при наличии дочернего расхода
        If Not histState.HistRow.Isoutcome_idNull Then

            Dim linkedTx As Data.AccountDS.AccountTransactionRow = _
                AccDS.AccountTransaction.FindBytransaction_id(histState.HistRow.outcome_id)

            If Not linkedTx Is Nothing Then
                Dim o As String = DescribeOutcomeChanges(linkedTx, histState.HistRow)
                If Not String.IsNullOrEmpty(o) Then
                    Common.Alert.Info(Me, o)
                End If
                If Not linkedTx.Ismerge_idNull AndAlso linkedTx.merge_id <> Guid.Empty Then
                    ' ToArray takes a snapshot, so changing rows inside the loop does not disturb
                    ' the query.
                    For Each mergeElem As Data.AccountDS.AccountTransactionRow In _
                        AccDS.AccountTransaction.Where(Function(row) row.RowState <> DataRowState.Deleted AndAlso Not row.Ismerge_idNull AndAlso row.merge_id = linkedTx.merge_id).ToArray
                        linkedTx = mergeElem
                        AccountTransactionHelper.SyncTransactionAmountAndDate(linkedTx, histState.HistRow)
                    Next
                Else
                    AccountTransactionHelper.SyncTransactionAmountAndDate(linkedTx, histState.HistRow)
                End If

            Else
                histState.HistRow.Setoutcome_idNull()
            End If

            If Not ClaimRow.Istransaction_idNull AndAlso Not histState.HistRow.Isoutcome_idNull AndAlso ClaimRow.transaction_id = histState.HistRow.outcome_id Then
                If Not Validation.ValidationContext.CurrencyIsValid(txtClaimSum) OrElse CDbl(txtClaimSum.Text) <> CDbl(histState.HistRow.sum_paid) Then
                    ' Setting these controls fires their change handlers, which push the values
                    ' back into the claim's linked transaction.
                    txtClaimSum.Text = histState.HistRow.sum_paid
                End If

                If Date.Compare(CDate(mtbClaimDate.Text), histState.HistRow.date_paid) <> 0 Then
                    mtbClaimDate.Text = histState.HistRow.date_paid
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Builds the confirmation text. For example, for the claim's own transaction it reads "changes
    ''' to the linked outcome and the current claim: …"; the detail follows only when
    ''' DescribeClaimDifference returns something.
    ''' </summary>
    Private Function DescribeOutcomeChanges(ByVal linkedTx As Data.AccountDS.AccountTransactionRow, _
                        ByVal histRow As Data.CreditorRegistryDS.CreditorClaimHistoryRow) As String
        Dim sb As New System.Text.StringBuilder
        Dim lf As String = AccountTransactionHelper.DescribeClaimDifference(linkedTx, histRow)
        If Not String.IsNullOrEmpty(lf) Then
            sb.Append("Будут внесены изменения в связанный расход")
        End If
        If Not ClaimRow.Istransaction_idNull AndAlso ClaimRow.transaction_id = histRow.outcome_id Then
            sb.Append(" и текущее требование")
        End If

        If Not String.IsNullOrEmpty(lf) Then
            sb.Append(": ").Append(lf)
        End If

        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Needs Delete permission in enterprise mode. It refuses to delete the payment that carries
    ''' the claim's own transaction, or one whose transaction window is open. After confirmation it
    ''' deletes the linked transaction, or its whole merge group, and then the payment, and
    ''' recalculates.
    ''' </summary>
    Private Sub DeleteHistory()
        Dim histRow As Data.CreditorRegistryDS.CreditorClaimHistoryRow

        Try
            If Common.Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(Global.CreditorClaims.GartaroState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Delete) Then
                Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                Exit Sub
            End If
        Catch ex As Exception
            Log.Error(ex)
            Exit Sub
        End Try

        ' SelectedHistRow is not Nothing here, because DelRecord is disabled without a selection.
        histRow = SelectedHistRow

        If Not histRow.Isoutcome_idNull AndAlso Not CreditorRegDS.CreditorClaim(0).Istransaction_idNull _
                AndAlso histRow.outcome_id = CreditorRegDS.CreditorClaim(0).transaction_id Then
            Alert.Info(Me, String.Format("Текущее требование было создано при регистрации расхода со средств должника, в связи с чем требование не может быть непогашенным и удаление невозможно."))
            Return
        End If

        If Not histRow.Isoutcome_idNull AndAlso _openedOutcomeId <> Guid.Empty AndAlso histRow.outcome_id = _openedOutcomeId Then
            Common.Alert.Info(Me, "Невозможно удалить запись о погашении, так как открыто окно свойств расхода.")
            Return
        End If

        Dim sb As New System.Text.StringBuilder

        sb.AppendLine("Вы действительно хотите удалить выделенную запись о погашении?")
        If Not histRow.Isoutcome_idNull Then
            sb.AppendLine("Будет удалена запись о денежных средствах, созданная из погашения.")
        End If

        If Alert.YesNo(Me, sb.ToString()) Then
            If Not histRow.Isoutcome_idNull Then
                Dim linkedTx As Data.AccountDS.AccountTransactionRow =
                        AccDS.AccountTransaction.FindBytransaction_id(histRow.outcome_id)

                If Not linkedTx Is Nothing Then

                    If Not linkedTx.Ismerge_idNull AndAlso Not linkedTx.merge_id = Guid.Empty Then
                        For Each row In AccDS.AccountTransaction.Where(Function(r)
                                                                           Return r.RowState <> DataRowState.Deleted AndAlso Not r.Ismerge_idNull AndAlso r.merge_id = linkedTx.merge_id
                                                                       End Function).ToArray()

                            linkedTx = row
                            linkedTx.Delete()
                        Next
                    Else
                        linkedTx.Delete()
                    End If

                End If
            End If
            ' Rows added during this session disappear completely when deleted; stored rows stay
            ' in the Deleted state, so the save can remove them.
            histRow.Delete()

            RecalculateHistory()
            ValidateForm()

        End If
    End Sub

    ''' <summary>
    ''' Сортировка субформы по значениям
    ''' </summary>
    ''' <param name="columnName"></param>
    ''' <remarks></remarks>
    Private Sub SortByColumn(ByVal columnName As String)
        ' Clicking the column already sorted reverses its direction; any other column sorts
        ' ascending.
        Dim column As DataGridViewColumn = dgvHist.Columns(columnName)

        If Not (dgvHist.SortedColumn Is Nothing) AndAlso (dgvHist.SortedColumn.Name = columnName) Then
            If dgvHist.SortOrder = SortOrder.Ascending Then
                dgvHist.Sort(column, System.ComponentModel.ListSortDirection.Descending)
            Else
                dgvHist.Sort(column, System.ComponentModel.ListSortDirection.Ascending)
            End If
        Else
            dgvHist.Sort(column, System.ComponentModel.ListSortDirection.Ascending)
        End If
    End Sub

    ''' <summary>
    ''' Adds a single payment covering the whole claim, dated claim_date, linked to the claim's
    ''' transaction and with a remainder of 0. It reads the values stored on ClaimRow, not the
    ''' controls.
    ''' </summary>
    Private Function AddPaidHistoryRow() As Data.CreditorRegistryDS.CreditorClaimHistoryRow
        Dim histRow As Data.CreditorRegistryDS.CreditorClaimHistoryRow = _
            CreditorRegDS.CreditorClaimHistory.NewCreditorClaimHistoryRow()

        histRow.hist_id = Guid.NewGuid()
        histRow.claim_id = ClaimRow.claim_id
        histRow.outcome_id = ClaimRow.transaction_id
        histRow.date_paid = ClaimRow.claim_date
        histRow.sum_paid = ClaimRow.claim_sum
        histRow.sum_rest = 0

        CreditorRegDS.CreditorClaimHistory.AddCreditorClaimHistoryRow(histRow)

        Return histRow
    End Function

#End Region

#Region "Обработчики тулбара"
    ''' <summary>
    ''' Checks the menu item whose Tag matches the sorted column. If no column is sorted, the
    ''' exception is logged.
    ''' </summary>
    Private Sub mnuSortPopup_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSortPopup.Popup
        Try
            For Each m As MenuItem In mnuSortPopup.MenuItems
                m.Checked = (dgvHist.SortedColumn.Name = m.Tag)
            Next
        Catch ex As Exception
            Log.Error("Error", ex)
        End Try
    End Sub
    Private Sub SortMenuItem_Click(ByVal sender As MenuItem, ByVal e As System.EventArgs)
        Try
            SortByColumn(CStr(sender.Tag))
        Catch ex As Exception
            Log.Error("Error", ex)
        End Try
    End Sub

#End Region

#Region "Обработчики контролов"

    ''' <summary>
    ''' Selection changes on mouse up, so Change and Delete are re-enabled or disabled here.
    ''' </summary>
    Private Sub dgvHist_MouseUp(ByVal sender As DataGridView, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgvHist.MouseUp
        Try
            UpdateToolbar()
        Catch ex As Exception
            Log.Error("Error", ex)
        End Try
    End Sub

    ''' <summary>
    ''' A click on a header sorts by that column; a click on a link cell opens the transaction of
    ''' that row's payment.
    ''' </summary>
    Private Sub dgvHist_CellClick(ByVal sender As DataGridView, ByVal e As DataGridViewCellEventArgs) Handles dgvHist.CellClick
        ' Настраиваем колонки сортировки
        If e.RowIndex = -1 Then
            SortByColumn(dgvHist.Columns(e.ColumnIndex).Name)
        Else
            If TypeOf dgvHist.Columns(e.ColumnIndex) Is DataGridViewLinkColumn Then
                Dim row As Data.CreditorRegistryDS.CreditorClaimHistoryRow = DirectCast(DirectCast(dgvHist.Rows(e.RowIndex).DataBoundItem, DataRowView).Row, Data.CreditorRegistryDS.CreditorClaimHistoryRow)
                If Not row.Isoutcome_idNull AndAlso row.outcome_id <> Guid.Empty Then
                    OpenLinkedTransaction(row.outcome_id, row)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Only a double-click on a cell edits; double-clicks on headers and empty space are ignored.
    ''' </summary>
    Private Sub dgvHist_DoubleClick(ByVal sender As DataGridView, ByVal e As System.EventArgs) Handles dgvHist.DoubleClick
        Dim pt As Point = sender.PointToClient(Control.MousePosition)

        Dim hit As DataGridView.HitTestInfo = sender.HitTest(pt.X, pt.Y)

        If hit.Type = DataGridViewHitTestType.Cell Then
            ExecuteCommand("ChangeRecord")
        End If
    End Sub

    Private Sub dgvHist_KeyDown(sender As DataGridView, ByVal e As System.Windows.Forms.KeyEventArgs) Handles dgvHist.KeyDown
        Select Case e.KeyCode
            Case Keys.Insert
                ExecuteCommand("AddRecord")
            Case Keys.Enter
                ExecuteCommand("ChangeRecord")
            Case Keys.Delete
                ExecuteCommand("DelRecord")
        End Select
    End Sub

    ''' <summary>
    ''' Paints header cells itself: the background and content first, then, when visual styles are
    ''' supported, a themed sort arrow 5 pixels from the right edge of the sorted column. Handled
    ''' stops the default header painting.
    ''' </summary>
    Private Sub dgvHist_CellPainting(ByVal sender As DataGridView, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles dgvHist.CellPainting
        ' Рисуем стрелки сортировки в заголовках столбцов
        If e.RowIndex = -1 Then
            e.PaintBackground(e.CellBounds, False)
            e.Paint(e.CellBounds, DataGridViewPaintParts.ContentForeground)

            If sender.SortedColumn IsNot Nothing AndAlso sender.SortedColumn.Index = e.ColumnIndex AndAlso Windows.Forms.VisualStyles.VisualStyleRenderer.IsSupported Then
                Dim sortRenderer As _
                    New Windows.Forms.VisualStyles.VisualStyleRenderer(If(sender.SortOrder = SortOrder.Ascending, _
                                                                          Windows.Forms.VisualStyles.VisualStyleElement.Header.SortArrow.SortedUp, _
                                                                          Windows.Forms.VisualStyles.VisualStyleElement.Header.SortArrow.SortedDown))
                Dim sortSize As Size = sortRenderer.GetPartSize(e.Graphics, Windows.Forms.VisualStyles.ThemeSizeType.Draw)

                sortRenderer.DrawBackground(e.Graphics, New Rectangle(e.CellBounds.Right - sortSize.Width - 5,
                                                                       e.CellBounds.Top,
                                                                       sortSize.Width,
                                                                       e.CellBounds.Height))
            End If

            e.Handled = True
        End If
    End Sub

#End Region

#Region "Вложенные типы"

    ''' <summary>
    ''' Form options stored as bit flags. AddSettingFlag sets a bit with Or; RemoveSettingFlag
    ''' clears it with And Not. For example, removing DontSaveInDB from 1 gives 0, which
    ''' IsEmptySettingFlags reports as empty.
    ''' </summary>
    Public Class SettingFlagsHolder
        Public Property FormSettingFlags As FormSettingOptions

        Public ReadOnly Property IsEmptySettingFlags As Boolean
            Get
                Return FormSettingFlags = FormSettingOptions.None
            End Get
        End Property

        Public Sub AddSettingFlag(ByVal flag As FormSettingOptions)
            FormSettingFlags = FormSettingFlags Or flag
        End Sub

        Public Sub RemoveSettingFlag(ByVal flag As FormSettingOptions)
            FormSettingFlags = FormSettingFlags And Not flag
        End Sub
    End Class

    ''' <summary>
    ''' Bit values for SettingFlagsHolder; btnOK_Click checks DontSaveInDB.
    ''' </summary>
    <Flags()> _
    Public Enum FormSettingOptions As Integer
        None = 0
        DontSaveInDB = 1
    End Enum

    ''' <summary>
    ''' Selects which fields SyncLinkedTransaction copies: each text-change handler passes its own
    ''' kind, and All, the default, copies the date, the sum and the commitment.
    ''' </summary>
    Private Enum ClaimChangeKind As Byte
        All = 0
        ClaimDate = 1
        ClaimSum = 2
        ClaimCommitment = 3
    End Enum

#End Region

End Class
End Namespace
