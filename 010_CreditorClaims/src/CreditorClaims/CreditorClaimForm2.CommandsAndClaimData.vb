' Commands and data loading for a creditor claim form. It records repayments as accounting
' transactions, deletes history and pledge records, and manages co-creditors. It also creates
' registry and claim rows and loads the current claim into form state. The methods share the
' form's state: _registryData, whose first CreditorClaim row is the claim being edited, plus
' Queue, Part, ClaimId, ManprocId, _coOwnerIds and _projectGroup. LoadClaimData can overwrite
' Queue and Part from the loaded claim. Callers such as AddPaymentTransaction and
' CreateRegistryRecord use those values later. Commands that change data first run the same
' permission check, which only applies in enterprise mode.
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.DBCommon
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.UIBase.Lookup
Imports GALRIRIX.GARTARO.UIBase.Lookup.StandartLookup
Imports GARTARO.Common.CS
Imports GARTARO.UserPermission
Imports GARTARO.Domain
Imports Interop.Datamart
Imports log4net

Namespace CreditorClaims
Partial Public Class CreditorClaimForm2
    Inherits System.Windows.Forms.Form

#Region " Constants, private fields, private properties "
    'идентификатор заявки 
    'очередь реестра
    'часть реестра
    'идентификатор объекта процедуры банкротства
    'признак режима архивной записи, отметка об изменении 
    'дата включения в реестр требования
    'исключение последнее действующее?
    ' Дата исключения
    ' Примечание исключения
    'набор данных для работы с реестром требований кредиторов
    'набор данных для сравнения значений прошлого с настоящим
    'список идентификаторов контрагентов, которые являются сокредиторами
    '------------------------------------------
    ' ИД связанного документа
    '------------------------------------------
    '------------------------------------------
    ' ИД связанного расхода
    '------------------------------------------
    '------------------------------------------
    ' Проектная группа для новой сущности/текущего объекта
    '------------------------------------------
    ' работа с логом
#End Region

#Region " Form Designer Code "

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Создание записи о погашении
    ''' </summary>
    ''' <returns>Успешно создали запись</returns>
    Private Function AddPaymentTransaction(acc_ds As AccountDS, accounts_ds As AccountDS) As Boolean
        'определяем счет по проводке
        Dim account_row As AccountDS.AccountRow = accounts_ds.Account.FirstOrDefault(Function(ai) ai.account_code = "74" _
                                                    AndAlso ai.analytics_1_type = DBCommon.AnalyticTypeEnum.РАБ _
                                                    AndAlso ai.analytics_1_code = "9801")
        'заполняем проводку над расчетным счетом
        Dim AccTransaction As AccountDS.AccountTransactionRow = acc_ds.AccountTransaction(0)
        'проставляем счет и аналитику
        If account_row IsNot Nothing Then
            ' The account is set only when a matching row was found. The same test later decides
            ' whether the transaction is saved before the dialog and deleted on cancel.
            AccTransaction.account_id = account_row.account_id
        End If

        'определяем дебитора
        Dim DeptorAccoutDs As DeptorAccountDS = DeptorAccountBO.GetByDeptorId(_managerProcedureRow.deptor_id)
        ' Every active deptor account overwrites the field in turn, so with several active
        ' accounts the last one in the table is kept. With none active, deptor_account_id keeps
        ' whatever value the row already had.
        For Each deptorAccount As DeptorAccountDS.DeptorAccountRow In DeptorAccoutDs.DeptorAccount
            If deptorAccount.is_active Then
                AccTransaction.deptor_account_id = deptorAccount.deptor_account_id
            End If
        Next

        'Cтатья расхода
        AccTransaction.transaction_type = 2
        'отправитель
        If _isPayerFromClaim Then
            ' When _isPayerFromClaim is set, the payer is the creditor name stored for ClaimId.
            ' Otherwise it is the text currently shown in the creditor link, which may not be
            ' saved yet.
            AccTransaction.payer = CreditorClaimBO.GetCreditorNameByClaimId(ClaimId, Nothing)
        Else
            AccTransaction.payer = linkCreditor.txtText.Text
        End If

        'назначение платежа
        Select Case Queue
            ' The payment purpose depends on Queue, and for queue 3 also on _isAmountValid and
            ' Part. For example, Queue=3 with _isAmountValid False and Part=1 gets the
            ' pledge-secured third-queue text, while Queue=3 with _isAmountValid True gets the
            ' fourth-queue text. Queue 10 sets the third-queue text only when _isAmountValid is
            ' True. Any queue not listed leaves category unchanged.
            Case 1
                AccTransaction.category = "Погашение первой очереди реестра требований кредиторов"
            Case 2
                AccTransaction.category = "Погашение второй очереди реестра требований кредиторов"
            Case 3
                If _isAmountValid Then
                    AccTransaction.category = "Погашение четвертой очереди реестра требований кредиторов"
                Else
                    Select Case Part
                        Case 1
                            AccTransaction.category = "Погашение третьей очереди реестра требований кредиторов по обязательствам обеспеченных залогом имущества"
                        Case Else
                            AccTransaction.category = "Погашение третьей очереди реестра требований кредиторов"
                    End Select
                End If
            Case 10
                If _isAmountValid Then
                    AccTransaction.category = "Погашение третьей очереди реестра требований кредиторов"
                End If
            Case 41, 42, 43, 44
                AccTransaction.category = "Погашение требований, подлежащих удовлетворению после погашения реестра требований кредиторов"
            Case 50
                AccTransaction.category = "Погашение требований, подлежащих удовлетворению перед распределением ликвидационной квоты"
        End Select

        'Флаг исходящий платеж по процедуре
        AccTransaction.is_outcome_on_procedure = False

        ' The transaction is persisted before the dialog opens only when an account was found, so
        ' the dialog can load it by id. Otherwise the unsaved row itself is handed to the dialog.
        If account_row IsNot Nothing Then AccountTransactionBO.Update(acc_ds)

        Dim dlg As TransactionEditForm
        If account_row IsNot Nothing Then
            ' This overload opens the already saved transaction by its transaction and account
            ' ids.
            dlg = New TransactionEditForm(ManprocId,
                         AccTransaction.transaction_id,
                         AccTransaction.account_id,
                         DBCommon.AccountingTypeEnum.Expense,
                         False,
                         True,
                         False,
                         True,
                         Nothing,
                         Guid.Empty,
                         True,
                         Nothing,
                         Nothing,
                         Nothing,
                         Guid.Empty)
        Else
            ' This overload receives the in-memory row, because nothing has been written to the
            ' database on this path.
            dlg = New TransactionEditForm(ManprocId,
                AccTransaction,
                DBCommon.AccountingTypeEnum.Expense,
                False,
                True,
                True,
                True)
        End If
        'Показ диалога пользователю
        If dlg.ShowDialog() <> DialogResult.OK Then
            ' On cancel, the transaction saved earlier is deleted, so no repayment posting remains
            ' without its dialog confirmation. The unsaved path has nothing to roll back.
            If account_row IsNot Nothing Then AccountTransactionBO.Delete((New Guid() {AccTransaction.transaction_id}).ToArray(), Nothing)
        End If

        ' The result is True only when the user confirmed the transaction dialog. Cancelling
        ' returns False even if the account lookup succeeded.
        Return dlg.DialogResult = DialogResult.OK
    End Function
    ''' <summary>
    ''' Удалить запись о погашении
    ''' </summary>    
    Private Sub DeleteHistoryRecord()

        '++ проверка уровня доступа
        Try
            ' Any exception thrown while checking the permission is logged and ends the deletion.
            ' A failed check therefore behaves like a refusal.
            If Common.g_IsEnterprise Then
                If Not PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Delete) Then
                    Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                    Exit Sub
                End If
            End If
        Catch err As Exception
            _instanceLogger.ErrorFormat("Ошибка при проверке уровня доступа: {0}", err)
            Exit Sub
        End Try
        '-- проверка уровня доступа

        Dim msMess = "Вы действительно хотите удалить выделенную запись о погашении?"
        ' GetSelectedRowId overwrites this flag only when a grid row is selected. With no
        ' selection it returns Guid.Empty and nothing below runs.
        Dim bChilds As Boolean = True
        ' bChilds comes back True when the selected history row is a root record, that is, its own
        ' id equals the linked column.
        Dim SelectedId As Guid = GetSelectedRowId(ctlHistoryGrid, bChilds)

        If SelectedId <> Guid.Empty Then
            ' The list holds at most one id: the outcome linked to the selected history row, if
            ' any.
            Dim listIds = GetSelectedOutcomeIds(ctlHistoryGrid)
            ' Deletion is refused while the linked expense is the one whose properties window is
            ' open (_collateralId), so that window cannot end up showing a deleted record.
            If listIds.Any() AndAlso (_collateralId <> Guid.Empty AndAlso listIds.Contains(_collateralId)) Then
                Alert.Info(Me, "Невозможно удалить запись о погашении, так как открыто окно свойств расхода.")
                Exit Sub
            End If

            ' The message follows what will happen. For a root row, the linked expense and the
            ' archive records are removed too. For a non-root row, the expense stays and the user
            ' is told where to change it.
            If bChilds Then
                If listIds.Any Then
                    msMess &= ControlChars.NewLine & "Будет удалена запись о денежных средствах, созданная из погашения."
                End If
                msMess &= ControlChars.NewLine & "Также будут удалены связанные архивные записи о погашении."
            Else
                If listIds.Any Then
                    msMess &= ControlChars.NewLine & "Связанный расход НЕ БУДЕТ УДАЛЕН, если вам требуется изменить/удалить запись о расходе, то сделайте это в разделе Денежные операции."
                End If
            End If
            If Alert.YesNo(Me, msMess) Then
                'Удаляем связанные бух проводки
                If bChilds AndAlso listIds.Count > 0 Then
                    ' Linked accounting transactions are deleted before the history record, and
                    ' only for root rows. Non-root rows never touch the expense.
                    AccountTransactionBO.Delete(listIds.ToArray, Nothing)
                End If
                'и удаляем саму запись
                CreditorClaimHistoryBO.Delete(SelectedId)
                ' The grid is reloaded so it no longer shows the deleted record or its removed
                ' archive records.
                LoadClaimHistory()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens PawnForm for the selected pledge obligation, or for a new one, and reloads the pledges
    ''' when it returns OK. The root flag from GetSelectedRowId is collected here but not used.
    ''' </summary>
    Private Sub OpenPawnForm(Optional addPawn As Boolean = False)

        '++ проверка уровня доступа
        Try
            If Common.g_IsEnterprise Then
                ' Opening the pledge form needs the Update operation, while DeletePawn needs
                ' Delete.
                If Not PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Update) Then
                    Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                    Exit Sub
                End If
            End If
        Catch err As Exception
            _instanceLogger.ErrorFormat("Ошибка при проверке уровня доступа: {0}", err)
            Exit Sub
        End Try
        '-- проверка уровня доступа

        Dim selectedObligationId = Guid.Empty
        Dim isClaimGroupId = True
        ' With addPawn set, Guid.Empty is passed, so PawnForm gets no selected obligation and the
        ' grid selection is ignored.
        If Not addPawn Then
            selectedObligationId = GetSelectedRowId(ctlPawnGrid, isClaimGroupId)
        End If
        ' selectedObligationId is also Guid.Empty when no pledge row is selected, so PawnForm
        ' opens the same way as for a new pledge.
        Dim form = New PawnForm(selectedObligationId, ClaimId)
        If form.ShowDialog = DialogResult.OK Then
            'грузим залоги на форму
            ReloadPawns()
        End If
    End Sub
    ''' <summary>
    ''' Удалить запись залогового обязательства
    ''' </summary>    
    Private Sub DeletePawn()

        '++ проверка уровня доступа
        Try
            If Common.g_IsEnterprise Then
                If Not PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Delete) Then
                    Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                    Exit Sub
                End If
            End If
        Catch err As Exception
            _instanceLogger.ErrorFormat("Ошибка при проверке уровня доступа: {0}", err)
            Exit Sub
        End Try
        '-- проверка уровня доступа

        Dim mb_ChildsToo As Boolean = True
        ' mb_ChildsToo comes back True for a root pledge row, the one whose id equals column 7 of
        ' the pledge grid's source.
        Dim SelectedId As Guid = GetSelectedRowId(ctlPawnGrid, mb_ChildsToo)
        Dim msMess As String = "Вы действительно хотите удалить выделенную запись залогового обязательства?"
        ' For root rows the prompt warns that the obligation's archive records are removed along
        ' with it.
        If mb_ChildsToo Then
            msMess &= ControlChars.NewLine &
                "Также будут удалены связанные архивные записи залогового обязательства"
        End If
        If GALRIRIX.GARTARO.Common.Alert.YesNo(Me, msMess) Then
            ' After deletion the pledges are reloaded so the grid matches the database.
            CreditorClaimPawnBO.Delete(SelectedId)
            'грузим на форму
            ReloadPawns()
        End If
    End Sub

    ''' <summary>
    ''' Removes the selected co-creditor only from the in-memory list and the list box; nothing is
    ''' written to the database here.
    ''' </summary>
    Private Sub RemoveCoOwner()

        '++ проверка уровня доступа
        Try
            If Common.g_IsEnterprise Then
                If Not PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Delete) Then
                    Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                    Exit Sub
                End If
            End If
        Catch err As Exception
            _instanceLogger.ErrorFormat("Ошибка при проверке уровня доступа: {0}", err)
            Exit Sub
        End Try
        '-- проверка уровня доступа

        'сообщение при удалении сокредитора
        Dim warningMessage = "Вы действительно хотите удалить сокредитора требования?"
        If GALRIRIX.GARTARO.Common.Alert.YesNo(Me, warningMessage) Then
            ' _coOwnerIds and lstCoOwners.Items are kept index-aligned, so the id to remove is
            ' read at the list's selected index before the visible item is removed. Remove deletes
            ' the first equal Guid; AddCoOwner keeps ids unique, so this is the selected one.
            _coOwnerIds.Remove(_coOwnerIds(lstCoOwners.SelectedIndex))
            lstCoOwners.Items.RemoveAt(lstCoOwners.SelectedIndex)
        End If

    End Sub

    ''' <summary>
    ''' Удаляет сокредитора требования в режиме редактирования
    ''' </summary>
    ''' <param name="row">Запись о требовании</param>
    Private Sub DeleteCoOwnerClaim(ByVal row As CreditorRegistryDS.CreditorClaimRow)

        ' Deletes one co-creditor claim row through the business layer, passing _forceDelete. A
        ' Nothing row only resets the cursor.
        Me.Cursor = Cursors.WaitCursor
        Try
            If row IsNot Nothing Then
                Dim ds As New List(Of CreditorRegistryDS.CreditorClaimRow)
                ds.Add(row)
                CreditorClaimBO.Delete(ds, _forceDelete)
                ' After deletion the last remaining co-creditor becomes selected.
                Me.lstCoOwners.SelectedIndex = Me.lstCoOwners.Items.Count - 1
            End If
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            ' The cursor is reset on both paths. Failures are rethrown wrapped in BOException, so
            ' callers see the original error as the inner exception.
            Throw New BOException("Ошибка при удалении совладельца", ex)
        End Try

    End Sub

    Private Sub AddCoOwner()

        '++ проверка уровня доступа
        Try
            If Common.g_IsEnterprise Then
                If Not PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Update) Then
                    Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                    Exit Sub
                End If
            End If
        Catch err As Exception
            _instanceLogger.ErrorFormat("Ошибка при проверке уровня доступа: {0}", err)
            Exit Sub
        End Try
        '-- проверка уровня доступа

        Dim lookup As New FormLookup(New LookupSettings("Выбор кредитора", LSuiteFilters.CreditorsAndContacts, TypeLookup.Default))
        ' A co-creditor is added only when the lookup returns OK and has a selection. Its first
        ' selected item is parsed into a Guid through its string form.
        If lookup.ShowDialog = Windows.Forms.DialogResult.OK AndAlso lookup.MyState.SelectItem IsNot Nothing Then
            Dim contact_id As New Guid(lookup.MyState.SelectItem(0).ToString)
            ' The claim's own creditor and existing co-creditors are rejected, which keeps
            ' _coOwnerIds free of duplicates.
            If contact_id = _registryData.CreditorClaim(0)._contact_id OrElse _coOwnerIds.Contains(contact_id) Then
                Alert.Info(Me, "Нельзя добавить контрагента, уже являющегося сокредитором требования!")
                Exit Sub
            End If
            Dim row As ContactDS.ContactRow = ContactBO.GetById(contact_id, Nothing).Contact(0)
            ' The display name and the id are appended together, preserving the index alignment
            ' that RemoveCoOwner relies on.
            lstCoOwners.Items.Add(row.ContactFullName)
            _coOwnerIds.Add(contact_id)
            With _registryData.CreditorClaim(0)
                ' The first co-creditor gives the claim a new group id, if it has none yet.
                ' CreateClaimRecord copies this group id into each co-creditor claim.
                If .Isclaim_group_idNull Then
                    .claim_group_id = System.Guid.NewGuid
                End If
            End With
            lstCoOwners.SelectedIndex = Me.lstCoOwners.Items.Count - 1
            ' Usage statistics are sent only after a co-creditor was actually added.
            DirectCast(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(DMStatisticSections.CreditorClaimCoOwner)
        End If

    End Sub

    ''' <summary>
    ''' Finds the registry row for this contact in the current procedure, queue and part, creating
    ''' one if none exists. It then creates a claim row under that registry row.
    ''' </summary>
    Private Sub CreateRegistryRecord(ByVal contact As Guid, ByVal useParentGroup As Boolean, Optional creditor_claim_parent_id As Guid = Nothing, Optional claim_parent_id As Guid = Nothing)
        Dim creditor_registry_ds As New CreditorRegistryDS
        CreditorRegistryBO.GetByCreditor(ManprocId, Queue, Part, contact, creditor_registry_ds, False, Nothing)
        ' An empty result means the creditor is entering this queue and part of the registry for
        ' the first time, so a new registry row is built.
        If creditor_registry_ds.CreditorRegistry.Count = 0 Then 'не подтянули из базы, значит первое добавление кредитора в реестр
            Dim registry_row As CreditorRegistryDS.CreditorRegistryRow = CreditorRegistryBO.NewCreditorRegistryRow(creditor_registry_ds)
            If cbInclude.Checked Then
                ' Numbers and the inclusion date are assigned only when the claim is marked as
                ' included. An existing creditor number for the contact is reused. Only when none
                ' is found (0 or less) is the next number for the queue taken.
                Dim creditor_no As Long = FindCreditorNumber(contact) 'сначала попробуем взять номер бланка
                If creditor_no > 0 Then
                    registry_row.creditor_no = creditor_no 'если номер бланка существует, то берем его
                Else
                    registry_row.creditor_no = CreditorRegistryBO.GetNextCreditorNumberByQueue(ManprocId, Queue, Nothing)
                End If
                If cbInclude.Checked Then 'берем следующий порядковый номер строки
                    ' The line number is the next free one for this procedure, queue and part.
                    registry_row.number_line = CreditorRegistryBO.GetNextNumberLine(ManprocId, Queue, Part, Guid.Empty, Nothing)
                End If
                ' date_in is parsed from the masked text box as a date.
                DBCommon.SetDbValue(registry_row, "date_in", mtbDateIn.Text, DBCommon.DBTypeEnum.dbDate)
            End If
            registry_row.contact_id = contact
            registry_row.queue = Queue
            registry_row.part = Part
            registry_row.manproc_id = ManprocId
            creditor_registry_ds.CreditorRegistry.AddCreditorRegistryRow(registry_row)
            ' The new registry row is passed on unsaved; CreateClaimRecord saves it together with
            ' the claim in the same dataset.
            CreateClaimRecord(creditor_registry_ds, contact, registry_row.registry_id, useParentGroup, creditor_claim_parent_id, claim_parent_id)
        Else
            ' An existing registry row is reused, so the creditor keeps one registry entry per
            ' queue and part.
            CreateClaimRecord(creditor_registry_ds, contact, creditor_registry_ds.CreditorRegistry(0).registry_id, useParentGroup, creditor_claim_parent_id, claim_parent_id)
        End If
    End Sub

    Private Sub CreateClaimRecord(ByVal creditor_registry_ds As CreditorRegistryDS, ByVal contact As Guid, ByVal current_creditor_registry_id As Guid, useParentGroup As Boolean, creditor_claim_parent_id As Guid, claim_parent_id As Guid)
        Try
            ' The claim row is added to the dataset before its fields are set, so it is already
            ' part of the dataset the business layer saves.
            Dim claim_row As CreditorRegistryDS.CreditorClaimRow = CreditorClaimBO.NewCreditorClaimRow(creditor_registry_ds)
            creditor_registry_ds.CreditorClaim.AddCreditorClaimRow(claim_row)
            claim_row.registry_id = current_creditor_registry_id
            ' By default the new claim joins the current claim's group, the one AddCoOwner assigns
            ' when the first co-creditor is added.
            claim_row.claim_group_id = _registryData.CreditorClaim(0).claim_group_id
            claim_row._contact_id = contact
            ApplyClaimFields(claim_row, False, BuildReasonText(), True)
            If useParentGroup Then
                ' For useParentGroup the group ids come from the parent arguments, overriding the group
                ' id copied from the current claim above.
                claim_row.claim_group_id = creditor_claim_parent_id
                claim_row.prev_group_id = claim_parent_id
            End If
            ' The note is cleared and save_changed_date is set to null, so the copied claim starts
            ' without them.
            claim_row.note = String.Empty
            claim_row.Setsave_changed_dateNull()
            ' Create saves the whole dataset, including a registry row created by
            ' CreateRegistryRecord on this pass.
            CreditorClaimBO.Create(creditor_registry_ds, "", Nothing)
        Catch ex As Exception
            ' On failure DialogResult is set to None, which keeps the modal form open after the
            ' error box is shown.
            DialogResult = DialogResult.None
            Alert.ShowErrorBox(ex)
        End Try
    End Sub
    ' получить ИД выбранной записи
    Private Function GetSelectedRowId(grid As DataGrid, ByRef isRoot As Boolean) As Guid
        ' The binding manager's position is moved to the grid's current row so that Current
        ' returns the row the user has highlighted.
        Dim form_BindingManagerBase As BindingManagerBase = Me.BindingContext(grid.DataSource)
        Dim position = grid.CurrentRowIndex
        If position >= 0 Then
            form_BindingManagerBase.Position = position
            Dim current_row As DataRowView = CType(form_BindingManagerBase.Current, DataRowView)
            If grid Is ctlHistoryGrid Then
                ' Column 0 is compared with column 8 of the history grid's data source, so
                ' isRoot is true only when the row's own id equals that column. Reordering the
                ' columns of that source silently changes what gets deleted with the row.
                isRoot = CType(current_row(0), Guid) = CType(current_row(8), Guid)
            Else
                ' Grids other than the history grid compare column 0 with column 7 to decide
                ' whether the row is a root record.
                isRoot = CType(current_row(0), Guid) = CType(current_row(7), Guid)
            End If
            Return CType(current_row(0), Guid)
        End If
        ' With no current row, Guid.Empty is returned and isRoot keeps the value the caller passed
        ' in.
        Return Guid.Empty
    End Function
    ''' <summary>
    ''' Returns the linked outcome id of the current history row, as an empty list or a list of one.
    ''' </summary>
    Private Function GetSelectedOutcomeIds(grid As DataGrid) As List(Of Guid)
        Dim listIds As New List(Of Guid)()
        Dim form_BindingManagerBase As BindingManagerBase = Me.BindingContext(grid.DataSource)
        Dim position = grid.CurrentRowIndex
        If grid.CurrentRowIndex >= 0 Then
            form_BindingManagerBase.Position = position
            ' The grid's rows must be CreditorClaimHistoryRow; another row type makes this cast
            ' throw.
            Dim current_row = DirectCast(DirectCast(form_BindingManagerBase.Current, DataRowView).Row, CreditorRegistryDS.CreditorClaimHistoryRow)
            If Not current_row.Isoutcome_idNull Then
                listIds.Add(current_row.outcome_id)
            End If
        End If
        Return listIds
    End Function

    ''' <summary>
    ''' Установка признаков формы для заявки кредитора или уполномоченного органа
    ''' </summary>
    Private Sub LoadClaimData()

        Dim claim_row As CreditorRegistryDS.CreditorClaimRow = Nothing
        cmbClaimDocumentType.Items.Clear()
        ' Queues 2 and 42 also offer the employment contract document type, in addition to the
        ' common list.
        cmbClaimDocumentType.Items.AddRange(ClaimDocumentTypes)
        If Queue = 2 OrElse Queue = 42 Then
            cmbClaimDocumentType.Items.Add("Трудовой договор")
        End If
        ' A new claim, or a forced re-creation, starts from a fresh row. Otherwise the existing
        ' claim is loaded.
        If IsNew OrElse _forceCreate Then
            claim_row = CreditorClaimBO.NewCreditorClaimRow(_registryData)
            ' In force-create mode the existing claim's values are cloned into the new row,
            ' including registry, contact, name and sum. Its number_line is cleared, and Queue and
            ' Part are taken from the clone.
            If _forceCreate Then
                Dim creditor_old_ds = New CreditorRegistryDS
                CreditorClaimBO.GetById(ClaimId, creditor_old_ds, Nothing)
                Dim creditor_old_claim_row As CreditorRegistryDS.CreditorClaimRow = creditor_old_ds.CreditorClaim(0)
                'клонирование данных
                CreditorClaimBO.CloneFieldValue(creditor_old_claim_row, claim_row)
                claim_row.registry_id = creditor_old_claim_row.registry_id
                claim_row._contact_id = creditor_old_claim_row._contact_id
                claim_row._name = creditor_old_claim_row._name
                claim_row.claim_sum = creditor_old_claim_row.claim_sum
                claim_row.Setnumber_lineNull()
                Queue = claim_row._queue
                Part = claim_row._part
            Else
                ' A brand new claim starts dated now and not included in the registry.
                claim_row.date_in = DateTime.Now
                claim_row.include = False
            End If
            _registryData.CreditorClaim.AddCreditorClaimRow(claim_row)

            ' Without a known contact, the tabs are rebuilt with the creditor creation tab. The
            ' creditor tab comes first for a new claim, and second after the general tab in
            ' force-create mode.
            If (Me.ContactId = Guid.Empty) Then
                tabMain.Controls.Clear()   'удаляем текущие вкладки
                If _forceCreate Then
                    tabMain.Controls.Add(tbpGeneral)
                    tabMain.Controls.Add(tbpCreditor) 'Вкладка кредитора
                Else
                    tabMain.Controls.Add(tbpCreditor) 'Вкладка кредитора  
                    tabMain.Controls.Add(tbpGeneral)
                End If
                tabMain.Controls.Add(tbpComment) 'Вкладка примечаний
                tbpCreditor.TabIndex = 0
                tbpCreditor.Text = "Создание кредитора"
                tbpGeneral.TabIndex = 1
            End If

            'изменяем настройки контролов
            chkCreateArch.Visible = False
            chkCreateArch.Checked = False
            txtComment.Text = String.Empty

            'скрываем лейблы архивных записей
            grpArch.Visible = False
            grpExclude.Visible = False
        Else
            ' RegistryDataSet keeps the values as loaded, while _registryData holds the copy that
            ' gets edited.
            CreditorClaimBO.GetById(ClaimId, RegistryDataSet, Nothing) 'для сравнения значений прошлого с настоящим
            CreditorClaimBO.GetById(ClaimId, _registryData, Nothing)
            claim_row = _registryData.CreditorClaim(0)
            Queue = claim_row._queue
            Part = claim_row._part
            ' Creating an archive record is offered only for a root claim that is included and not
            ' archived.
            chkCreateArch.Visible = claim_row.claim_id = claim_row.root_id AndAlso claim_row.include AndAlso (Not claim_row.is_archive)
            ' The creditor can be changed only when archive creation is offered or the claim is
            ' not included, and never while _isCreditorLocked is set.
            linkCreditor.Enabled = (chkCreateArch.Visible OrElse Not claim_row.include) AndAlso Not _isCreditorLocked
            Me._canVote = claim_row.canvote
        End If
        ' When DefineParentId yields Guid.Empty, _creditorIdentifier itself is used as the
        ' procedure type. ShouldShowPercRate uses the same fallback.
        Dim parentId As Guid = ManagerProcedureBO.DefineParentId(_creditorIdentifier)
        If parentId = Guid.Empty Then
            parentId = _creditorIdentifier
        End If
        ' The no-vote checkbox appears only for this procedure type in queue 3, parts 1 and 2. In
        ' that case _isClaimNotVote is also set.
        If parentId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.ПРИВЛЕЧЕНИЕ_ЗАМКР_УПРАВЛЯЮЩЕГО_КО) AndAlso Queue = 3 Then
            If Part = 1 OrElse Part = 2 Then
                chbClaimIsNotVote.Visible = True
                chbClaimIsNotVote.Checked = claim_row.claim_is_note_vote
                _isClaimNotVote = True
            Else
                chbClaimIsNotVote.Visible = False
            End If
        Else
            chbClaimIsNotVote.Visible = False
        End If

        'в этих очередях в расчетах погашение считать как погашение по реструктуризации
        Dim isDebtRescheduling As Boolean = (Queue = 3 OrElse Queue = 10 OrElse Queue = 43 OrElse Queue = 44 OrElse Queue = 50)

        ' The commitment flag is set only for the rescheduling queues in part 1.
        _isCommitmentLoaded = (isDebtRescheduling AndAlso Part = 1)

        ' Pledge mode covers queues 41 to 44 inclusive.
        _isPawnMode = Queue >= 41 AndAlso Queue <= 44
        Dim creditor_queue_name As String = StringUtils.RegistryQueueName(Queue, Part, _isAmountValid, Padezh.Родительный)
        If Queue = 50 Then
            creditor_queue_name = creditor_queue_name.ToLower()
        End If
        Me.Text = String.Format("Требование {0}", creditor_queue_name)
        ' When log saving is on, the form title is appended to the comment text written to the
        ' log.
        If Settings.Instance.ASaveLog Then _commentText &= Me.Text 'для сохранения в лог
        'отображаем кнопку множественного добавления если требуется
        If isDebtRescheduling AndAlso Not FormSettings.FormSettingFlags.HasFlag(FormHideFlags.HideMultiplyAddButton) Then
            btnPenaltiesForm.Visible = True
        End If

        'отображаем признак архивной записи в заголовке формы, ОТМЕТКА ОБ ИЗМЕНЕНИЯХ
        If (Not IsNew) AndAlso (Not _forceCreate) Then
            ' An existing claim counts as archived when it is not its own root or when it is
            ' flagged as archive.
            If claim_row.root_id <> claim_row.claim_id OrElse claim_row.is_archive Then
                _isArchiveRecord = True
                ' Archived claims with a group read their dates from the previous group. Other
                ' archived claims read them from their root claim.
                If claim_row.is_archive AndAlso Not claim_row.Isclaim_group_idNull Then
                    _isArchiveWithGroup = True
                    LoadPrevGroupInfo(claim_row.claim_group_id) 'получаем данные предыдущей записи
                Else
                    LoadExcludeInfo(claim_row.root_id) 'получаем данные первой записи
                End If
                Me.Text &= " (архивная запись — отметка о внесении изменений)"
            End If
        End If
        ' The casebook document id is copied only when the claim has one, so _caseBookId otherwise
        ' keeps its earlier value.
        If Not claim_row.Iscasebook_doc_idNull Then
            _caseBookId = claim_row.casebook_doc_id
        End If
    End Sub

    ''' <summary>
    ''' Процедура получения записей основания изменения
    ''' </summary>
    ''' <param name="claim_id"></param>
    Private Sub LoadExcludeInfo(ByVal claim_id As Guid)
        ' Reads the first claim row loaded for the given id; the lookup must return at least one
        ' row, or indexing throws.
        Dim creditor_old_ds = New CreditorRegistryDS
        CreditorClaimBO.GetById(claim_id, creditor_old_ds, Nothing)
        Dim creditor_old_claim_row As CreditorRegistryDS.CreditorClaimRow = creditor_old_ds.CreditorClaim(0)
        'дата включения 
        If creditor_old_claim_row.Isdate_inNull Then
            ' A missing inclusion date is stored as Date.MaxValue rather than left empty.
            _claimDateIn = Date.MaxValue
        Else
            _claimDateIn = creditor_old_claim_row.date_in
        End If
        'исключение последнее действующее?
        _hasExcludeDate = Not creditor_old_claim_row.Isexclude_dateNull
        ' Дата исключения
        _excludeDate = DBCommon.StringDBValue(creditor_old_claim_row, "exclude_date", DBCommon.DBTypeEnum.dbDate)
        ' Примечание исключения
        _excludeReason = DBCommon.StringDBValue(creditor_old_claim_row, "exclude_reason", DBCommon.DBTypeEnum.dbString)
    End Sub

    Private Sub LoadPrevGroupInfo(ByVal claim_group_id As Guid)

        ' Same fields as LoadExcludeInfo, taken from the first claim whose previous group id
        ' matches, within the current procedure.
        Dim creditor_old_ds As CreditorRegistryDS = CreditorClaimBO.GetByPrevGroupId(ManprocId, claim_group_id, Nothing)
        Dim creditor_old_claim_row As CreditorRegistryDS.CreditorClaimRow = creditor_old_ds.CreditorClaim(0)
        'дата включения 
        If creditor_old_claim_row.Isdate_inNull Then
            _claimDateIn = Date.MaxValue
        Else
            _claimDateIn = creditor_old_claim_row.date_in
        End If
        'исключение последнее действующее?
        _hasExcludeDate = Not creditor_old_claim_row.Isexclude_dateNull
        _excludeDate = DBCommon.StringDBValue(creditor_old_claim_row, "exclude_date", DBCommon.DBTypeEnum.dbDate)
        _excludeReason = DBCommon.StringDBValue(creditor_old_claim_row, "exclude_reason", DBCommon.DBTypeEnum.dbString)
    End Sub

    ''' <summary>
    ''' Показывается ли на форме сведения о залоге и (% обеспечения)
    ''' </summary>
    ''' <returns></returns>
    Private Function ShouldShowPercRate() As Boolean
        ' True only when the rate label is already visible and the procedure type is neither of
        ' the two bankruptcy types compared below.
        Dim parentId As Guid = ManagerProcedureBO.DefineParentId(_creditorIdentifier)
        If parentId = Guid.Empty Then
            parentId = _creditorIdentifier
        End If
        Return (lblPercRate.Visible AndAlso parentId <> DBCommon.GetGuid(DBCommon.ManagerProcedureType.БАНКРОТСТВО_ЮР_ЛИЦА) AndAlso parentId <> DBCommon.GetGuid(DBCommon.ManagerProcedureType.БАНКРОТСТВО_ФИЗ_ЛИЦА))
    End Function

#End Region

End Class
End Namespace
