' Turns a payment edited in this form into creditor-claim records and keeps an already linked
' claim in step with the form. CreateClaimFromPayment builds a claim row in the form-wide
' _creditorRegistryData set. It finds or creates the creditor's registry record through
' EnsureRegistryForQueue, saves and logs the claim, and for most accounts adds a history row for
' the payment. ReplaceContactInLinkedClaim gives an existing claim the procedure manager's contact
' as creditor, using EnsureRegistryRecord and WriteClaimChangeLog before the update.
' OpenLinkedClaim opens the linked claim in an editor, and CheckLinkedExpenseChanges then copies
' its sum and date back into the form's fields. The remaining handlers pick the payer, enable
' fields and fill the account combos.
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO

Namespace CreditorClaims

    Partial Public Class TransactionEditForm
        Inherits Form

        ''' <summary>
        ''' LogTransactionChange passes this as the log details, together with _createdLogText.
        ''' </summary>
        Private _createdLogDetails As String

#Region "Свойства"
#End Region

        ''' <summary>
        ''' Заменяет контрагента в связанном текущем требовании на контакт арбитражного управляющего
        ''' </summary>
        ''' <param name="claimId">id связанного текущего требования</param>
        Private Sub ReplaceContactInLinkedClaim(claimId As Guid)
            ' Any failure is rethrown as one exception, with the original kept as InnerException.
            ' This includes an empty lookup result, because indexing row 0 of an empty table
            ' throws.
            Try
                ' The chain goes from the procedure row for _managerProcId to its manager_id and
                ' then to that manager's row, taking the first row at each step.
                Dim manager As ManagerDS.ManagerRow = ManagerBO.GetById(ManagerProcedureBO.GetByManProcId(Me._managerProcId).ManagerProcedure(0).manager_id).Manager(0)
                ' A contact matches only when the INN and all three name parts are equal. Single
                ' quotes are doubled so a value stays inside its filter literal; for example
                ' "O'Neil" becomes "O''Neil".
                Dim contacts As ContactDS.ContactDataTable = ContactBO.GetAll(String.Format("inn = '{0}' AND lastname = '{1}' AND firstname = '{2}' AND middlename='{3}'", Replace(CStr(manager.inn), "'", "''"), Replace(CStr(manager.lastname), "'", "''"), Replace(CStr(manager.firstname), "'", "''"), Replace(CStr(manager.middlename), "'", "''"))).Contact
                Dim contact As ContactDS.ContactRow
                If contacts.Rows.Count = 0 Then
                    ' With no match, the contact is created inside its own ReadCommitted
                    ' transaction on the shared connection and read back within it. It is logged
                    ' only after the commit.
                    Dim transaction As IDbTransaction = DB.g_Connection.BeginTransaction(IsolationLevel.ReadCommitted)
                    contact = ContactBO.GetById(ContactBO.CreateContactOnBasisManager(manager, transaction), transaction).Contact(0)
                    transaction.Commit()
                    ContactLogger.LogContact(contact, "", _managerProcId)
                Else
                    ' When several contacts match, the first row is used.
                    contact = contacts(0)
                End If

                ' The same claim is loaded twice. claimDataOld stays untouched as the before image
                ' for Update, while claimDataNew is edited.
                Dim claimDataOld As New CreditorRegistryDS
                Dim claimDataNew As New CreditorRegistryDS

                CreditorClaimBO.GetById(claimId, claimDataOld, Nothing)
                CreditorClaimBO.GetById(claimId, claimDataNew, Nothing)

                Dim creditorClaimRow As CreditorRegistryDS.CreditorClaimRow = claimDataNew.CreditorClaim(0)
                ' If the claim already points at this contact, nothing is changed or logged.
                If Not creditorClaimRow.Is_contact_idNull AndAlso creditorClaimRow._contact_id = contact.contact_id Then
                    Return
                End If

                ' Moves the claim under the new contact's registry record in the claim's own queue
                ' and part, adding that record to claimDataNew when it does not exist.
                EnsureRegistryRecord(creditorClaimRow, contact.contact_id, claimDataNew)

                Dim creditorName As String
                ' A physical person is named "Lastname Firstname Middlename" with empty parts
                ' skipped; for example "Ivanov", "Petr" and an empty middle name give "Ivanov
                ' Petr". Other contact types use lastname alone.
                If contact.type_id = DBCommon.GetGuid(DBCommon.ContactType.Physical) Then
                    creditorName = contact.lastname & If(String.IsNullOrEmpty(contact.firstname), "", " " & contact.firstname) & If(String.IsNullOrEmpty(contact.middlename), "", " " & contact.middlename)
                Else
                    creditorName = contact.lastname
                End If
                ' This runs before Update, so WriteClaimChangeLog rereads the stored claim and
                ' compares its old creditor name with creditorName. Only the name is passed, so
                ' only a creditor change can be logged.
                WriteClaimChangeLog(claimId, False, , , , creditorName)

                ' The edited row is saved against the untouched old row.
                CreditorClaimBO.Update(creditorClaimRow, claimDataOld.CreditorClaim(0), False, claimDataNew, Nothing, True)

            Catch ex As Exception
                Throw New Exception("Ошибка при изменении контрагента в связанном текущем требовании", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Добавляет запись в реестр кредиторов
        ''' </summary>
        ''' <param name="claimRow">Требование</param>
        ''' <param name="creditorContactId">Контрагент</param>
        ''' <param name="registryData">Датасет, куда добавляется запись</param>
        ''' <remarks></remarks>
        Private Sub EnsureRegistryRecord(claimRow As CreditorRegistryDS.CreditorClaimRow, creditorContactId As Guid, registryData As CreditorRegistryDS)
            Try
                ' Queue and part come from the claim, so the registry record is found or made in
                ' the same section as the claim.
                Dim queue As Byte = claimRow._queue
                Dim part As Byte = claimRow._part
                ' The branch below reads registryData.CreditorRegistry after this fill. An empty
                ' table means the contact has no record in this queue and part.
                CreditorRegistryBO.GetByCreditor(Me._managerProcId, queue, part, creditorContactId, registryData, False, Nothing)
                If registryData.CreditorRegistry.Count = 0 Then
                    Dim row As CreditorRegistryDS.CreditorRegistryRow = CreditorRegistryBO.NewCreditorRegistryRow(registryData)
                    ' A new record takes the next line number for the same queue and part, and the
                    ' claim's date becomes its date_in.
                    row.number_line = CreditorRegistryBO.GetNextNumberLine(Me._managerProcId, queue, part, Guid.Empty, Nothing)
                    DBCommon.SetDbValue(row, "date_in", claimRow.claim_date, DBCommon.DBTypeEnum.DateTime)
                    row.contact_id = creditorContactId
                    row.queue = queue
                    row.part = part
                    row.manproc_id = Me._managerProcId
                    registryData.CreditorRegistry.AddCreditorRegistryRow(row)

                    ' The claim is pointed at the new row's registry_id.
                    claimRow.registry_id = row.registry_id
                Else
                    claimRow.registry_id = registryData.CreditorRegistry(0).registry_id
                End If
                ' Row 0 is read in both branches. When the table was empty, the row just added is
                ' row 0. claim_ref_id is cleared on every call.
                claimRow._queue = registryData.CreditorRegistry(0).queue
                claimRow.Setclaim_ref_idNull()

            Catch ex As Exception
                Throw New Exception("Ошибка при получении записи о кредиторе для связанного текущего требования", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Сохраняет текущее требование
        ''' </summary>
        ''' <param name="queue">Очередь реестра</param>
        ''' <param name="claimId">id текущего требования</param>
        ''' <param name="transId">id расхода по требованию</param>
        ''' <remarks></remarks>
        Private Sub CreateClaimFromPayment(queue As String, claimId As Guid, transId As Guid)
            ' The form-wide set is created on first use. The claim row, the registry row and the
            ' history row for this payment all go into it, so EnsureRegistryForQueue and the
            ' history insert below work on the same set.
            If Me._creditorRegistryData Is Nothing Then Me._creditorRegistryData = New CreditorRegistryDS
            Dim claimRow As CreditorRegistryDS.CreditorClaimRow = CreditorClaimBO.NewCreditorClaimRow(Me._creditorRegistryData)
            claimRow.claim_id = claimId
            claimRow.transaction_id = transId


            'ПОСКОЛЬКУ БЫЛА ДОБАВЛЕНА ОПЦИЯ АВТОЗАПОЛНЕНИЯ ОСНОВАНИЯ - ВНОСИМ ОСНОВАНИЕ В ЗАВИСИМОСТИ ОТ ОПЦИИ
            Dim osnovanie As String = String.Empty
            ' With auto-basing on, the default basing text counts as empty, so only text the user
            ' changed becomes the claim basis. With it off, the box text is taken as it is.
            If cbAutoBasing.Checked Then
                If tbPaymentBasing.Text <> DefaultPaymentBasing Then
                    osnovanie = tbPaymentBasing.Text
                End If
            Else
                osnovanie = tbPaymentBasing.Text
            End If

            Dim contactByName As ContactDS
            Dim managerContactId As Guid
            ' Paying from "Собственные средства АУ" makes the current manager the creditor. A
            ' contact with the manager's name is reused, or else one is created from the manager
            ' row with no transaction and then logged. This overrides any payer picked earlier.
            If DirectCast(cmbAccountTarget.SelectedItem, GALRIRIX.GARTARO.DataUtils.NameIdComboItem).Name.Equals("Собственные средства АУ") Then
                Dim managerName As String = ManagerBO.GetManagerName(GartaroState.Manager_ID, False, Nothing, False)
                managerContactId = Guid.Empty
                contactByName = ContactBO.ExistsByName(managerName, managerContactId)
                If (contactByName.Contact.Count > 0) Then
                    Me.ContactId = contactByName.Contact(0).contact_id
                Else
                    contactByName = ContactBO.GetById(ContactBO.CreateContactOnBasisManager(ManagerBO.GetById(GartaroState.Manager_ID).Manager(0), Nothing), Nothing)

                    Me.ContactId = contactByName.Contact(0).contact_id

                    ContactLogger.LogContact(contactByName, "", _managerProcId)
                End If

                ' For example, an empty basis becomes "Оплата за счет средств АУ", and a basis "X"
                ' becomes "X, оплата за счет средств АУ".
                If String.IsNullOrEmpty(osnovanie) Then
                    osnovanie = "Оплата за счет средств АУ"
                Else
                    osnovanie &= ", оплата за счет средств АУ"
                End If

                DBCommon.SetDbValue(claimRow, "claim", osnovanie, DBCommon.DBTypeEnum.CharN)
            Else
                DBCommon.SetDbValue(claimRow, "claim", osnovanie, DBCommon.DBTypeEnum.CharN)
            End If

            ' If no contact is set yet, a contact whose name equals the payer text is used. When
            ' none matches, ContactId stays Guid.Empty and that empty id goes to
            ' EnsureRegistryForQueue.
            If ContactId.Equals(Guid.Empty) Then
                Dim text As String = Me.tbPayer.Text
                managerContactId = Guid.Empty
                Dim contactByName2 As ContactDS = ContactBO.ExistsByName(text, managerContactId)
                If contactByName2.Contact.Count > 0 Then
                    Me.ContactId = contactByName2.Contact(0).contact_id
                End If
            End If
            ' queue arrives as a numeric string. OnSaveClicked passes 11 to 15, or "0" for an
            ' unknown name, and CInt throws on non-numeric text.
            Me.EnsureRegistryForQueue(claimRow, ContactId, CInt(queue))

            claimRow.include = True
            ' The line number comes from the same queue, with part 0, that EnsureRegistryForQueue
            ' used.
            claimRow.number_line = CreditorClaimBO.GetNextNumberLine(Me._managerProcId, CByte(queue), 0, Guid.Empty, Nothing)

            ' The date and sum are taken from the form text, the same values the history row gets
            ' below.
            DBCommon.SetDbValue(claimRow, "claim_date", mtbPaymentDate.Text, DBCommon.DBTypeEnum.DateTime)
            DBCommon.SetDbValue(claimRow, "claim_sum", tbAmount.Text, DBCommon.DBTypeEnum.Money)
            ' When the category combo is empty, the commitment falls back to the listDebit text.
            If Not String.IsNullOrEmpty(cmbCategory.Text) Then
                DBCommon.SetDbValue(claimRow, "commitment", cmbCategory.Text, DBCommon.DBTypeEnum.CharN)
            Else
                DBCommon.SetDbValue(claimRow, "commitment", listDebit.ComboBox.Text, DBCommon.DBTypeEnum.CharN)
            End If
            claimRow.Setperc_rateNull()
            claimRow.Setperc_periodNull()
            claimRow.datetime_added = DateTime.Now.ToString
            claimRow.Setexclude_dateNull()
            claimRow.Setexclude_reasonNull()
            claimRow.canvote = False

            Me._creditorRegistryData.CreditorClaim.AddCreditorClaimRow(claimRow)
            ' Create receives the whole _creditorRegistryData set, which by now also holds the
            ' registry row that EnsureRegistryForQueue found or added.
            CreditorClaimBO.Create(Me._creditorRegistryData, "", Nothing)

            ' WriteClaimChangeLog rereads the claim from the database, so it must run after
            ' Create.
            If Settings.Instance.ASaveLog AndAlso StartupModule.PendingConfig.MaxDeptors = 0 Then
                Me.WriteClaimChangeLog(claimRow.claim_id, True)
            End If

            ' Own-funds payments get no history row. For any other account, the payment is
            ' recorded as paid on the payment date, with outcome_id set to the transaction id.
            If Not DirectCast(cmbAccountTarget.SelectedItem, GALRIRIX.GARTARO.DataUtils.NameIdComboItem).Name.Equals("Собственные средства АУ") Then
                Dim row As CreditorRegistryDS.CreditorClaimHistoryRow = CreditorClaimHistoryBO.NewCreditorClaimHistoryRow(Me._creditorRegistryData)
                row.hist_id = Guid.NewGuid
                row.claim_id = claimRow.claim_id
                DBCommon.SetDbValue(row, "sum_paid", tbAmount.Text, DBCommon.DBTypeEnum.Money)
                DBCommon.SetDbValue(row, "date_paid", mtbPaymentDate.Text, DBCommon.DBTypeEnum.DateTime)
                DBCommon.SetDbValue(row, "date_in", mtbPaymentDate.Text, DBCommon.DBTypeEnum.DateTime)
                DBCommon.SetDbValue(row, "outcome_id", claimRow.transaction_id.ToString, DBCommon.DBTypeEnum.Guid)

                ' The history line number is asked for with today's date and this claim id.
                row.number_line = CreditorClaimHistoryBO.GetNextNumberLineAndExclude(DateTime.Now.Date, claimRow.claim_id, Nothing)
                Me._creditorRegistryData.CreditorClaimHistory.AddCreditorClaimHistoryRow(row)
                CreditorClaimHistoryBO.Create(Me._creditorRegistryData)
            End If
        End Sub

        ''' <summary>
        ''' Создает запись в журнале действий
        ''' </summary>
        ''' <param name="claimId">Id требования</param>
        ''' <param name="isCreated">Признак создания требования</param>
        ''' <remarks></remarks>
        Private Sub WriteClaimChangeLog(claimId As Guid, isCreated As Boolean, Optional newCommitment As String = "", Optional newDate As DateTime = Nothing, Optional newSum As Decimal = 0, Optional newName As String = "")
            ' The claim is reloaded from the database, so the log shows stored values and not
            ' unsaved edits. An unknown claimId throws when row 0 is read.
            Dim registryData = New CreditorRegistryDS()
            CreditorClaimBO.GetById(claimId, registryData, Nothing)
            Dim claimRow = registryData.CreditorClaim(0)

            ' The base text always has the creditor name, the date and the sum. The commitment and
            ' the basis are added only when they are non-empty.
            Dim logText As String = "Требование кредитора " & claimRow._name & ", дата возникновения: " & claimRow.claim_date.ToShortDateString & ", размер: " & claimRow.claim_sum.ToString
            If Not claimRow.IscommitmentNull AndAlso Not String.IsNullOrEmpty(claimRow.commitment) Then
                logText &= ", назначение: " & claimRow.commitment
            End If
            If Not claimRow.IsclaimNull AndAlso Not String.IsNullOrEmpty(claimRow.claim) Then
                logText &= ", основание возникновения: " & claimRow.claim
            End If
            Dim eventType As String
            ' A creation is always logged. A change is logged only when at least one optional
            ' argument differs both from its default and from the stored value.
            If isCreated Then
                eventType = "Создана запись "
            Else
                Dim commitmentChanged As Boolean = Not String.IsNullOrEmpty(newCommitment) AndAlso claimRow.commitment <> newCommitment
                ' Nothing for a DateTime is DateTime.MinValue, so that date, a sum of 0 and empty
                ' strings all mean "not passed". For example, newSum = 0 can never log a sum
                ' change.
                Dim dateChanged As Boolean = newDate <> Nothing AndAlso claimRow.claim_date <> newDate
                Dim sumChanged As Boolean = newSum <> 0 AndAlso claimRow.claim_sum <> newSum
                Dim nameChanged As Boolean = newName <> "" AndAlso claimRow._name <> newName

                If Not (commitmentChanged OrElse dateChanged OrElse sumChanged OrElse nameChanged) Then
                    'значимых изменений в атрибутах не выявлено, запись не потребуется
                    Exit Sub
                End If

                eventType = "Изменена запись "
                If commitmentChanged Then
                    logText &= ", изменили назначение " & claimRow.commitment & " на " & newCommitment
                End If
                If dateChanged Then
                    logText &= ", изменили дату возникновения " & claimRow.claim_date.ToShortDateString & " на " & newDate.ToShortDateString
                End If
                If sumChanged Then
                    logText &= ", изменили сумму требования " & Util.FormatCurrency(claimRow.claim_sum) & " на " & Util.FormatCurrency(newSum)
                End If
                If nameChanged Then
                    logText &= ", изменили кредитора " & claimRow._name & " на " & newName
                End If
            End If

            ' The event text ends with the queue name built from the claim's queue and part.
            eventType &= "Требование " & StringUtils.RegistryQueueName(claimRow._queue, claimRow._part, False, Padezh.Imen)

            ' добавляем запись в журнал действий
            Dim lc As New LogsController
            ' The log row is built from the claim row and saved at once.
            lc.AddLogsToRow(claimRow, eventType, logText, GartaroState.CurrentUser.Id, Me._managerProcId, True, False)
            lc.SaveLogsToDB(Nothing)
        End Sub

        ''' <summary>
        ''' Добавляет в датасет информацию о кредиторе
        ''' </summary>
        ''' <param name="claimRow">Требование</param>
        ''' <param name="creditorContactId">Контрагент</param>
        ''' <param name="queue">Номер очереди реестра</param>
        ''' <remarks></remarks>
        Private Sub EnsureRegistryForQueue(claimRow As CreditorRegistryDS.CreditorClaimRow, creditorContactId As Guid, queue As Integer)
            ' The contact's registry record is looked up in this queue, part 0, directly into the
            ' shared set.
            CreditorRegistryBO.GetByCreditor(Me._managerProcId, CByte(queue), 0, creditorContactId, Me._creditorRegistryData, False, Nothing)
            Dim registryRow As DataRow
            If Me._creditorRegistryData.CreditorRegistry.Count = 0 Then
                registryRow = CreditorRegistryBO.NewCreditorRegistryRow(Me._creditorRegistryData)
                DirectCast(registryRow, CreditorRegistryDS.CreditorRegistryRow).number_line = CreditorRegistryBO.GetNextNumberLine(Me._managerProcId, CByte(queue), 0, Guid.Empty, Nothing)
                ' A new record gets the payment date as date_in, the next line number for the
                ' queue, and the procedure's next creditor number.
                DBCommon.SetDbValue(registryRow, "date_in", Me.mtbPaymentDate.Text, DBCommon.DBTypeEnum.DateTime) 'Дата первого поступления подставляется в кредитору дата заполнения требования
                DirectCast(registryRow, CreditorRegistryDS.CreditorRegistryRow).contact_id = creditorContactId

                DirectCast(registryRow, CreditorRegistryDS.CreditorRegistryRow).queue = CByte(queue)
                DirectCast(registryRow, CreditorRegistryDS.CreditorRegistryRow).part = 0
                DirectCast(registryRow, CreditorRegistryDS.CreditorRegistryRow).creditor_no = CreditorRegistryBO.GetNextCreditorNumber(Me._managerProcId, Nothing)
                DirectCast(registryRow, CreditorRegistryDS.CreditorRegistryRow).manproc_id = Me._managerProcId
                Me._creditorRegistryData.CreditorRegistry.AddCreditorRegistryRow(DirectCast(registryRow, CreditorRegistryDS.CreditorRegistryRow))
                claimRow.registry_id = DirectCast(registryRow, CreditorRegistryDS.CreditorRegistryRow).registry_id
            Else
                ' An existing record keeps its earliest date. For example, a stored date_in of the
                ' 10th and a payment on the 1st leave the 1st. A null date is simply filled.
                claimRow.registry_id = Me._creditorRegistryData.CreditorRegistry(0).registry_id

                With Me._creditorRegistryData.CreditorRegistry(0)
                    If .Isdate_inNull Then
                        DBCommon.SetDbValue(Me._creditorRegistryData.CreditorRegistry(0), "date_in", Me.mtbPaymentDate.Text, DBCommon.DBTypeEnum.DateTime)
                    Else
                        If Util.ParseDate(Me.mtbPaymentDate.Text, Util.DateFormat.Standard) < .date_in Then
                            DBCommon.SetDbValue(Me._creditorRegistryData.CreditorRegistry(0), "date_in", Me.mtbPaymentDate.Text, DBCommon.DBTypeEnum.DateTime)
                        End If
                    End If

                    ' A missing or empty creditor number or line number is filled in, and values
                    ' already present are kept.
                    If .Iscreditor_noNull OrElse String.IsNullOrEmpty(.creditor_no) Then
                        .creditor_no = CreditorRegistryBO.GetNextCreditorNumber(Me._managerProcId, creditorContactId, Nothing)
                    End If
                    If .Isnumber_lineNull OrElse String.IsNullOrEmpty(.number_line) Then
                        .number_line = CreditorRegistryBO.GetNextNumberLine(Me._managerProcId, CByte(queue), 0, Guid.Empty, Nothing)
                    End If

                End With
            End If
            ' The claim takes its queue from registry row 0, which is either the found row or the
            ' one just added.
            claimRow._queue = Me._creditorRegistryData.CreditorRegistry(0).queue
            claimRow.Setclaim_ref_idNull()
        End Sub

        Private Sub LogTransactionChange(transactionRow As AccountDS.AccountTransactionRow)
            ' The transaction is logged only when _isChanged is set.
            If (Me._isChanged) Then
                Dim writeLogsController As New LogsController
                writeLogsController.AddLogsToRow(transactionRow, _createdLogText, _createdLogDetails, GartaroState.CurrentUser.Id, Me._managerProcId)
                writeLogsController.SaveLogsToDB(Nothing)
            End If
        End Sub

#Region "Методы редактирования контрагент"

        ''' <summary>
        ''' Выборка контрагентов, для связи с расходом
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub PickPayerContact(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkPayer.LinkClicked
            ' This is a single-select lookup over contacts and their children. A cancelled dialog
            ' or no selection leaves the payer unchanged.
            Dim form As New GALRIRIX.GARTARO.UIBase.Lookup.StandartLookup.FormLookup(New GALRIRIX.GARTARO.UIBase.Lookup.LookupSettings("Выбор контрагента", New GALRIRIX.GARTARO.UIBase.Lookup.LookupFilter() {GALRIRIX.GARTARO.UIBase.Lookup.LSuiteFilters.ContactsAndChildren}, GALRIRIX.GARTARO.UIBase.Lookup.TypeLookup.SingleSelect))
            If form.ShowDialog() = DialogResult.OK AndAlso form.MyState.SelectItem IsNot Nothing Then
                ' The text and ContactId are set together, so the save uses the picked contact
                ' instead of looking one up by name.
                Me.tbPayer.Text = DirectCast(form.MyState.SelectItem, ContactDS.ContactRow).ContactFullName
                Me.ContactId = DirectCast(form.MyState.SelectItem, ContactDS.ContactRow).contact_id
            End If
        End Sub

#End Region

        Private Sub OpenLinkedClaim(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkCurClaimRow.LinkClicked
            ' Opening is refused when the linked claim id equals _openedClaimId, the claim whose
            ' window is already open.
            If Me.CurClaimId <> Guid.Empty AndAlso Me._openedClaimId <> Guid.Empty AndAlso Me.CurClaimId = Me._openedClaimId Then
                Alert.Info(Me, "Окно со связанным текущим требованием уже открыто!")
                Return
            End If

            ' Queues 1 to 3 open CreditorClaimForm2 directly. Other queues open through
            ' ClaimLinkDialogs with DontSaveInDB, so their changes come back as datasets. The form
            ' refreshes only after SaveChanges succeeds.
            If Me.CurClaimQueue = 1 OrElse Me.CurClaimQueue = 2 OrElse Me.CurClaimQueue = 3 Then
                Dim claimForm As New CreditorClaimForm2(Me.CurClaimId, Me._managerProcId, False, False, False, Me.TransactionId)
                claimForm.ShowDialog(Me)
            Else
                Dim formSettings = New CreditorClaimForm3.SettingFlagsHolder()
                formSettings.AddSettingFlag(CreditorClaimForm3.FormSettingOptions.DontSaveInDB)
                Dim dataSources As ClaimDataSources = ClaimLinkDialogs.OpenClaim(Me._managerProcId, Me._creditorRegistryData, Me.CurClaimId, Me.TransactionId, formSettings, Me)
                If dataSources IsNot Nothing Then
                    If ClaimLinkDialogs.SaveChanges(dataSources.RegistryDS, dataSources.AccDS) Then
                        Me.CheckLinkedExpenseChanges()
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Обновляет данные на форме по внесенным для связанного текущего требования изменениям
        ''' </summary>
        ''' <remarks>В связанном расходе изменяется только сумма и дата</remarks>
        Private Sub CheckLinkedExpenseChanges()
            ' The first claim row of _creditorRegistryData is read, so that table must not be
            ' empty.
            Dim claimRow As CreditorRegistryDS.CreditorClaimRow = Me._creditorRegistryData.CreditorClaim(0)

            Dim sb As New System.Text.StringBuilder()

            ' A claim with no transaction takes its values from the first non-deleted history row
            ' that matches IsSelectedOutcome. A claim with a transaction uses its own sum and
            ' date.
            If claimRow.Istransaction_idNull OrElse claimRow.transaction_id = Guid.Empty Then
                Dim historyRow = Me._creditorRegistryData.CreditorClaimHistory.Where(Function(row) row.RowState <> DataRowState.Deleted).FirstOrDefault(AddressOf Me.IsSelectedOutcome)
                If historyRow IsNot Nothing Then
                    ' A field is reported when its text is invalid or differs from the source.
                    ' OrElse stops invalid text from reaching CDbl or CDate.
                    If (Not Validation.ValidationContext.CurrencyIsValid(Me.tbAmount)) OrElse (CDbl(Me.tbAmount.Text) <> historyRow.sum_paid) Then
                        sb.AppendFormat("сумма {0:#,0.00} руб.", historyRow.sum_paid)
                    End If

                    If (Not Validation.ValidationContext.DateIsValid(Me.mtbPaymentDate, False)) OrElse (CDate(Me.mtbPaymentDate.Text) <> historyRow.date_paid) Then
                        If sb.Length > 0 Then sb.Append(", ")
                        sb.AppendFormat("дата платежа {0}", historyRow.date_paid.ToShortDateString)
                    End If

                    If sb.Length > 0 Then
                        Alert.Info(Me, String.Format("Внесены изменения в связанный расход:{0}{1}", vbNewLine, sb.ToString()))
                    End If

                    ' The fields are overwritten after the message is built. Each write raises
                    ' TextChanged, so OnInputChanged sends the value back into the claim and
                    ' history rows through ApplyClaimChanges.
                    If (Not Validation.ValidationContext.CurrencyIsValid(Me.tbAmount)) OrElse (CDbl(Me.tbAmount.Text) <> historyRow.sum_paid) Then
                        Me.tbAmount.Text = historyRow.sum_paid
                    End If
                    If (Not Validation.ValidationContext.DateIsValid(Me.mtbPaymentDate, False)) OrElse (CDate(Me.mtbPaymentDate.Text) <> historyRow.date_paid) Then
                        Me.mtbPaymentDate.Text = historyRow.date_paid
                    End If
                End If
            Else
                ' The same report-then-overwrite order applies here, using the claim's own
                ' claim_sum and claim_date.
                If (Not Validation.ValidationContext.CurrencyIsValid(Me.tbAmount)) OrElse (CDbl(Me.tbAmount.Text) <> claimRow.claim_sum) Then
                    sb.AppendFormat("сумма {0:#,0.00} руб.", claimRow.claim_sum)
                End If
                If (Not Validation.ValidationContext.DateIsValid(Me.mtbPaymentDate, False)) OrElse (CDate(Me.mtbPaymentDate.Text) <> claimRow.claim_date) Then
                    If sb.Length > 0 Then sb.Append(", ")
                    sb.AppendFormat("дата платежа {0}", claimRow.claim_date.ToShortDateString)
                End If

                If sb.Length > 0 Then
                    Alert.Info(Me, String.Format("Внесены изменения в связанный расход:{0}{1}", vbNewLine, sb.ToString()))
                End If

                If (Not Validation.ValidationContext.CurrencyIsValid(Me.tbAmount)) OrElse (CDbl(Me.tbAmount.Text) <> claimRow.claim_sum) Then
                    Me.tbAmount.Text = claimRow.claim_sum
                End If
                If (Not Validation.ValidationContext.DateIsValid(Me.mtbPaymentDate, False)) OrElse (CDate(Me.mtbPaymentDate.Text) <> claimRow.claim_date) Then
                    Me.mtbPaymentDate.Text = claimRow.claim_date
                End If
            End If
        End Sub

        Private Sub UpdateConfirmationFields(sender As Object, e As EventArgs) Handles cbIsConfirmed.CheckedChanged
            ' The document number and type can be edited only while the transaction is marked as
            ' confirmed.
            Me.tbDocNum.Enabled = Me.cbIsConfirmed.Checked
            Me.tbDocType.Enabled = Me.cbIsConfirmed.Checked
        End Sub

#Region "Методы выбора категории расхода"

        Private Sub SetCategoryValue(row As DataRow)
            Dim categoryRow As AccountDS.AccountCategoryRow = DirectCast(row, AccountDS.AccountCategoryRow)
            ' The selected category's name is shown in listDebit.
            listDebit.SetValue(categoryRow.category_name)
        End Sub

#End Region


#Region "Настройка счетов с/на"

        ''' <summary>
        ''' Настраиваем комбо списания/внесения
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub FillAccountCombo(cmbAccount As ComboBox, Optional ByVal trans As DBCommon.AccountTypeEnum = DBCommon.AccountTypeEnum.AccountTypeNone, Optional ByVal paya As Boolean = True)
            ' DataSource is reset to Nothing before the new list is bound, so the combo rebinds
            ' even to an equal list.
            cmbAccount.DataSource = Nothing
            Dim listOut As List(Of DebtorAccountItem) = Me.BuildDebtorAccountList(trans, paya)
            cmbAccount.DataSource = listOut
            'устанавливаем значение при звполнении по типу счета
            If Not trans = DBCommon.AccountTypeEnum.AccountTypeNone AndAlso listOut.Count > 2 Then
                cmbAccount.SelectedIndex = 1
            End If

            ' The list is kept for the combo it filled: the debtor target list goes to
            ' _debtorAccountItems, and any other combo's list goes to _accountItems.
            If cmbAccount Is Me.cmbDebtorAccountTarget Then
                Me._debtorAccountItems = listOut
            Else
                Me._accountItems = listOut
            End If
        End Sub

#End Region


    End Class
End Namespace
