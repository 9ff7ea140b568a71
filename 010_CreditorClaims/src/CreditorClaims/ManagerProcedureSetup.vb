' Sets up the working infrastructure for a newly registered manager procedure, and hosts the
' dialog shown when registration finishes. ManagerProcedureSetup.Execute loads the procedure row
' once and passes it through three steps in order. First come action statuses and appointments,
' then document folders. Last, unless DBCommon.ProcedureForPhysical is true for the procedure, it
' writes monthly claims for the manager's fee, each claim in its own database transaction.
' ProcedureFinishForm loads an HTML page into its browser control and exposes view content and
' flags through its interface methods. When one of its action methods is invoked, it records the
' chosen next step in PendingAction as a FormActionNames constant and closes with OK.
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.WebForms

Namespace CreditorClaims
    ''' <summary>
    ''' Данный класс предназначен для осуществление действий с созданной процедурой, а именно:
    ''' 1. Создание доверительного управления
    ''' 2. Создание папок для сохранения документов
    ''' 3. Создание папок переписки и инструкций
    ''' </summary>
    Public Class ManagerProcedureSetup
        ''' <summary>
        ''' Subfolders created under the procedure's storage folder, in this order.
        ''' </summary>
        Private FolderNames As String() = New String() {"Общие", "Корреспонденция", "Договоры", "Приказы", "Исковые заявления", "Торги", "Собрания кредиторов", "Комитет кредиторов", _
         "Собрания работников", "Отчеты", "Инвентаризация"}

        ''' <summary>
        ''' Only its ManProcId is read here, to locate the procedure row that every setup step works
        ''' on.
        ''' </summary>
        Private ReadOnly _container As GARTARO.Data.CS.ProcedureRegister.Model.TempRecordsContainer
        Private Shared Log As log4net.ILog = log4net.LogManager.GetLogger(GetType(ManagerProcedureSetup))

        ''' <summary>
        ''' Only stores the container; no setup work happens until Execute is called.
        ''' </summary>
        Public Sub New(ByVal container As GARTARO.Data.CS.ProcedureRegister.Model.TempRecordsContainer)
            _container = container
        End Sub

        ''' <summary>
        ''' Any exception is logged and swallowed, so the caller never sees a failure.
        ''' CreateActionStatuses catches its own errors, so folder creation still runs after it
        ''' fails. An exception from CreateFolders skips the fee claims. If no procedure row is
        ''' found, ManagerProcedure(0) throws and nothing is set up.
        ''' </summary>
        Public Sub Execute()
            Try
                Dim manProcRow As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureBO.GetByManProcId(_container.ManProcId).ManagerProcedure(0)

                ' Создаем статусы действий и папки для сохранения документов
                CreateActionStatuses(manProcRow)
                CreateFolders(manProcRow)

                ' Procedures for which ProcedureForPhysical returns true get statuses and folders
                ' but no fee claims.
                If DBCommon.ProcedureForPhysical(manProcRow.procedure_id) Then Exit Sub

                ' Создаем текущие требования по вознаграждению управляющего
                CreateManagerFeeClaims(manProcRow)
            Catch ex As Exception
                Log.ErrorFormat("Ошибка при создании инфраструктуры для процедуры: {0}", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Writes one creditor claim per month for the manager's fee, with the manager's contact as
        ''' creditor. Whole months get the full fee, and the start and finish months get a share
        ''' prorated by days.
        ''' </summary>
        Private Sub CreateManagerFeeClaims(ByVal manProcRow As ManagerProcedureDS.ManagerProcedureRow)
            ' Both dates stay Date.MinValue when their columns are null. The manager appointment
            ' date takes priority over the procedure start. Without a start date no claims are
            ' made, as the months would be counted from year one.
            Dim finishDate As Date
            Dim startDate As Date
            If Not manProcRow.Isassigned_manager_resoluteNull() Then
                startDate = manProcRow.assigned_manager_resolute
            ElseIf Not manProcRow.Isprocedure_startNull() Then
                startDate = manProcRow.procedure_start
            End If
            If Not manProcRow.Isprocedure_finishNull() Then finishDate = manProcRow.procedure_finish

            ' Claims are made only when there is a start, and start and finish fall in different
            ' months.
            If startDate <> Date.MinValue AndAlso (startDate.Year <> finishDate.Year OrElse startDate.Month <> finishDate.Month) Then
                Dim managerDs As ManagerDS = ManagerBO.GetById(manProcRow.manager_id)

                ' The contact is matched by the manager's INN. Single quotes are doubled so an INN
                ' containing a quote still forms a valid filter literal. If several contacts
                ' match, the first row is used.
                Dim contacts As ContactDS.ContactDataTable = ContactBO.GetAll(String.Format("inn = '{0}'", Replace(managerDs.Manager(0).inn, "'", "''"))).Contact
                Dim contact As ContactDS.ContactRow
                Dim transaction As IDbTransaction
                If contacts.Rows.Count = 0 Then
                    ' A missing contact is created from the manager record and committed in its
                    ' own transaction before any claim is written. The contact therefore stays
                    ' even if a later claim fails.
                    transaction = DB.g_Connection.BeginTransaction(IsolationLevel.ReadCommitted)
                    Dim contactDs As ContactDS = ContactBO.GetById(ContactBO.CreateContactOnBasisManager(managerDs.Manager(0), transaction), transaction)
                    transaction.Commit()
                    contact = contactDs.Contact(0)

                    ' Запись в журнал
                    ContactLogger.LogContact(contactDs, "Создана запись ", _container.ManProcId)
                Else
                    contact = contacts(0)
                End If

                ' Создаем текущие требования
                Try
                    ' Each month yielded by GetMonthsBetweenTwoDate is handled once. Months that
                    ' are neither the start month nor the finish month are settled in this branch
                    ' and skip the proration below.
                    For Each claimMonth As Date In GALRIRIX.GARTARO.Common.Util.GetMonthsBetweenTwoDate(startDate, finishDate)
                        If claimMonth.Year <> startDate.Year OrElse claimMonth.Month <> startDate.Month Then
                            If claimMonth.Year <> finishDate.Year OrElse claimMonth.Month <> finishDate.Month Then

                                ' A null managerfee gives zero-sum claims rather than no claims.
                                ' Every fee claim is filed with part 0 and queue 11.
                                CreateManagerFeeClaim(contact, 0, 11, manProcRow, claimMonth, CDbl(CDec(If(Not manProcRow.IsmanagerfeeNull(), manProcRow.managerfee, 0))), finishDate)

                                Continue For
                            End If
                        End If

                        Dim claimSum As Decimal
                        If claimMonth.Year = startDate.Year AndAlso claimMonth.Month = startDate.Month Then
                            ' Start month: the fee is split by the days in the month and charged
                            ' for the start day through month end, both inclusive. Example: fee
                            ' 30000, start 21 April (30 days) gives 30000 / 30 * (30 - 21 + 1) =
                            ' 10000.
                            claimSum = ((CDec(If(Not manProcRow.IsmanagerfeeNull(), manProcRow.managerfee, 0)) / (New [Decimal](DateTime.DaysInMonth(claimMonth.Year, claimMonth.Month)))) * (New [Decimal](DateTime.DaysInMonth(startDate.Year, startDate.Month) - startDate.Day + 1)))
                        Else
                            ' Finish month: only the days before the finish day are charged.
                            ' Example: fee 31000, finish 11 March (31 days) gives 31000 / 31 * (11
                            ' - 1) = 10000.
                            claimSum = ((CDec(If(Not manProcRow.IsmanagerfeeNull(), manProcRow.managerfee, 0)) / (New [Decimal](DateTime.DaysInMonth(claimMonth.Year, claimMonth.Month)))) * (New [Decimal](finishDate.Day - 1)))

                        End If

                        ' With a finish on the 1st, the finish-month share is zero, so that claim
                        ' is skipped. The start month always gets a claim here, because the guard
                        ' above keeps it apart from the finish month.
                        If claimMonth.Year <> finishDate.Year OrElse claimMonth.Month <> finishDate.Month OrElse finishDate.Day <> 1 Then
                            CreateManagerFeeClaim(contact, 0, 11, manProcRow, claimMonth, CDbl(claimSum), finishDate)
                        End If
                    Next
                Catch ex As Exception
                    ' The first failing claim stops the loop and is reported through Alert.Error.
                    ' Claims committed for earlier months remain, since each one had its own
                    ' transaction.
                    GALRIRIX.GARTARO.Common.Alert.Error("Ошибка при создании текущего требования", ex)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Builds one claim row, finds or creates the creditor's registry row for the same
        ''' procedure, queue and part, and saves both in one transaction. Any failure rolls back and
        ''' rethrows, so the caller's loop sees it.
        ''' </summary>
        Private Sub CreateManagerFeeClaim(ByVal contact As ContactDS.ContactRow, ByVal part As Byte, ByVal queue As Byte, ByVal manProcRow As ManagerProcedureDS.ManagerProcedureRow, ByVal claimMonth As Date, ByVal claimSum As Double, ByVal finishDate As Date)
            Dim transaction As IDbTransaction = DB.g_Connection.BeginTransaction(IsolationLevel.ReadCommitted)

            Try
                Dim registryDs = New CreditorRegistryDS()
                Dim cc_row As CreditorRegistryDS.CreditorClaimRow = CreditorClaimBO.NewCreditorClaimRow(registryDs)
                cc_row._contact_id = contact.contact_id

                ' A claim in the finish month is dated on the finish day. Any other month is dated
                ' on its last day, e.g. 30 April.
                If finishDate.Year = claimMonth.Year AndAlso finishDate.Month = claimMonth.Month Then
                    cc_row.claim_date = finishDate
                Else
                    cc_row.claim_date = New Date(claimMonth.Year, claimMonth.Month, DateTime.DaysInMonth(claimMonth.Year, claimMonth.Month))
                End If
                cc_row.include = True
                cc_row.manproc_id = manProcRow.manproc_id
                cc_row.claim_sum = CDec(claimSum)
                cc_row._part = part
                cc_row._name = contact.ContactFullName
                ' Both running numbers are drawn inside the claim's transaction, so a rollback
                ' does not leave a saved claim carrying them.
                cc_row.number_line = CreditorClaimBO.GetNextNumberLine(manProcRow.manproc_id, queue, part, Guid.Empty, transaction)
                cc_row.claim_no = CreditorClaimBO.GetNextNumber(manProcRow.manproc_id, Guid.Empty, queue, transaction)

                Dim p_row As ProcedureDS.ProcedureRow = ProcedureBO.GetById(manProcRow.procedure_id, transaction).Procedure(0)
                ' With a null parent_id the commitment text is left unset.
                If Not p_row.Isparent_idNull() Then
                    Dim commitment As String = String.Empty
                    Select Case p_row.parent_id
                        Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.Preliminary) ' Наблюдение
                            commitment = "Вознаграждение временного управляющего"
                        Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.Bankrotstvo),
                             DBCommon.GetGuid(DBCommon.ManagerProcedureType.Extrajudicial) ' Банкротство
                            commitment = "Вознаграждение конкурсного управляющего"
                        Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.SAFizface),
                             DBCommon.GetGuid(DBCommon.ManagerProcedureType.SAFizul)
                            commitment = "Вознаграждение финансового управляющего"
                        Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.SimpleAdministration)
                            commitment = "Вознаграждение внешнего управляющего"
                        ' Unrecognised procedure types get the same wording as bankruptcy.
                        Case Else
                            commitment = "Вознаграждение конкурсного управляющего"
                    End Select
                    cc_row.commitment = commitment
                End If

                ' Loads any registry row this contact already has for the procedure, queue and
                ' part into the same dataset. The new claim then attaches to it instead of
                ' creating a second creditor entry.
                CreditorRegistryBO.GetByCreditor(manProcRow.manproc_id, queue, part, cc_row._contact_id, registryDs, False, transaction)
                If registryDs.CreditorRegistry.Count = 0 Then
                    Dim cr_row As CreditorRegistryDS.CreditorRegistryRow = CreditorRegistryBO.NewCreditorRegistryRow(registryDs)
                    ' The claim is linked to the new registry row's id before that row is added to
                    ' the dataset.
                    cc_row.registry_id = cr_row.registry_id
                    cr_row.manproc_id = manProcRow.manproc_id
                    cr_row.queue = queue
                    cr_row.part = part
                    cr_row.creditor_no = CreditorRegistryBO.GetNextCreditorNumber(manProcRow.manproc_id, contact.contact_id, transaction)
                    cr_row.number_line = CreditorRegistryBO.GetNextNumberLine(manProcRow.manproc_id, queue, part, Guid.Empty, transaction)
                    cr_row.contact_id = contact.contact_id
                    cr_row.date_in = cc_row.claim_date
                    registryDs.CreditorRegistry.AddCreditorRegistryRow(cr_row)


                Else
                    cc_row.registry_id = registryDs.CreditorRegistry(0).registry_id
                End If


                cc_row.Setclaim_ref_idNull()
                ' Read after the new registry row has been added, so CreditorRegistry(0) exists in
                ' both branches. The claim's queue comes from the registry row.
                cc_row._queue = registryDs.CreditorRegistry(0).queue
                registryDs.CreditorClaim.AddCreditorClaimRow(cc_row)

                ' Persists the dataset prepared above, the claim and any new registry row, under
                ' the same transaction.
                CreditorClaimBO.Create(registryDs, "", transaction)
                transaction.Commit()
            Catch
                transaction.Rollback()
                Throw
            End Try

        End Sub

        ''' <summary>
        ''' Inserts action statuses for every action of the procedure type inside a transaction. It
        ''' then links manager and debtor when needed and creates appointments. Errors are swallowed
        ''' without logging.
        ''' </summary>
        Private Sub CreateActionStatuses(ByVal manProcRow As ManagerProcedureDS.ManagerProcedureRow)
            Dim transaction As IDbTransaction = Nothing
            Try
                transaction = DB.g_Connection.BeginTransaction(IsolationLevel.ReadCommitted)
                Dim actions As ActionDS = ActionBO.GetByProcedureId(manProcRow.procedure_id, transaction)
                ActionStatusBO.InsertActionStatuses(transaction, actions, manProcRow.manproc_id)
                transaction.Commit()
                ' Cleared after commit so the catch below does not try to roll back a transaction
                ' that has already been committed.
                transaction = Nothing

                'В случае с предприятиями необходимо проверить:
                '    Является ли текущий веденный должник банкомта (В этом случае создается справочник)
                If GALRIRIX.GARTARO.Common.Common.g_IsEnterprise AndAlso ManagerDeptorBO.IsExist(manProcRow.manager_id,
                                                                manProcRow.deptor_id, Nothing) = False Then
                    ManagerDeptorBO.Create(manProcRow.manager_id, manProcRow.deptor_id, Nothing)
                End If

                ' Appointments are built from the same actions dataset that was used for the
                ' statuses.
                AppointmentBO.CreateAppointmentsByManProc(manProcRow, actions, GartaroState.CurrentUser, Nothing)

            Catch ex As Exception
                If transaction IsNot Nothing Then transaction.Rollback()
            End Try
        End Sub

        ''' <summary>
        ''' Creates the procedure's storage folder, one subfolder per FolderNames entry and the
        ''' correspondence folder. Existing folders are left as they are, so repeated runs do not
        ''' fail on them.
        ''' </summary>
        Private Sub CreateFolders(ByVal manProcRow As ManagerProcedureDS.ManagerProcedureRow)
            Dim managerId As Guid = manProcRow.manager_id
            Dim debtorId As Guid = manProcRow.deptor_id
            Dim procedureId As Guid = manProcRow.procedure_id
            Dim manProcId As Guid = manProcRow.manproc_id

            Dim procedureFolder As String = FileStorageBO.GetProcedureFolderPath(managerId, debtorId, procedureId, Nothing)
            If Not IO.Directory.Exists(procedureFolder) Then
                IO.Directory.CreateDirectory(procedureFolder)
            End If

            For Each folderName As String In FolderNames
                Dim folderPath As String = IO.Path.Combine(procedureFolder, folderName)
                If Not IO.Directory.Exists(folderPath) Then
                    IO.Directory.CreateDirectory(folderPath)
                End If
            Next

            ' The correspondence folder is located by the procedure id alone, unlike the path
            ' above, which uses manager, debtor and procedure.
            FileStorageBO.CreateCorespondenceFolder(manProcId, Nothing)
        End Sub

    End Class

    ''' <summary>
    ''' COM visibility lets the methods of IProcedureRegisterFinishExternal be called through COM.
    ''' Each action method stores a FormActionNames value and ends the dialog with OK, and the
    ''' caller reads PendingAction afterwards.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True)> Public Class ProcedureFinishForm
        Implements Interfaces.IProcedureRegisterFinishExternal

        ''' <summary>
        ''' Stays NoneAction unless one of the action methods runs, so closing the form any other
        ''' way yields no follow-up step.
        ''' </summary>
        Public PendingAction As String = FormActionNames.NoneAction
        Public Caption As String

        Public ContextId As Guid
        ''' <summary>
        ''' Set once in the constructor. The content feeds GetViewContent, and the subtype decides
        ''' both button flags.
        ''' </summary>
        Private ReadOnly _viewContent As String
        Private ReadOnly _procedureType As Guid
        Private ReadOnly _procedureSubType As Guid

        ''' <summary>
        ''' The load handler is attached here, so navigation to the page happens only once the form
        ''' has loaded.
        ''' </summary>
        Public Sub New(ByVal viewContent As String, ByVal typeProcedure As Guid, ByVal subTypeProcedure As Guid)
            MyBase.New()
            InitializeComponent()
            _viewContent = viewContent
            _procedureType = typeProcedure
            _procedureSubType = subTypeProcedure

            AddHandler Me.Load, AddressOf OnFormLoad
        End Sub

        ''' <summary>
        ''' Each action method below follows the same pattern: the chosen step is stored first, then
        ''' DialogResult is set, which ends a modal dialog.
        ''' </summary>
        Public Sub ShowDebtorPropertyForm() Implements Interfaces.IProcedureRegisterFinishExternal.ShowDebtorPropertyForm
            PendingAction = FormActionNames.ShowDebtorPropertyAction
            DialogResult = DialogResult.OK
        End Sub

        Public Sub ShowProcedurePropertyForm() Implements Interfaces.IProcedureRegisterFinishExternal.ShowProcedurePropertyForm
            PendingAction = FormActionNames.ShowProcedurePropertyAction
            DialogResult = DialogResult.OK
        End Sub

        Public Sub ShowPacketRequest() Implements Interfaces.IProcedureRegisterFinishExternal.ShowPacketRequest
            PendingAction = FormActionNames.ShowPacketGenerateAction
            DialogResult = DialogResult.OK
        End Sub

        ''' <summary>
        ''' Closes with OK but no follow-up step.
        ''' </summary>
        Public Sub ReadyCloseForm() Implements Interfaces.IProcedureRegisterFinishExternal.ReadyCloseForm
            PendingAction = FormActionNames.NoneAction
            DialogResult = DialogResult.OK
        End Sub

        Public Sub PrepareFedresursMessage() Implements Interfaces.IProcedureRegisterFinishExternal.PrepareFedresursMessage
            PendingAction = FormActionNames.PrepareFedresursMessageAction
            DialogResult = DialogResult.OK
        End Sub

        ''' <summary>
        ''' Fixed view key for this form, used on the page side.
        ''' </summary>
        Public Function GetViewName() As String Implements Interfaces.IProcedureRegisterFinishExternal.GetViewName

            Return "finish"
        End Function

        Public Overrides Function GetFormName() As String
            Return "procedureFinish"
        End Function

        Public Overrides Sub CloseForm()
            Close()
        End Sub

        Public Function GetViewContent() As String Implements Interfaces.IProcedureRegisterFinishExternal.GetViewContent
            ' Serialising the string produces a quoted, escaped JSON string literal. For example,
            ' the text ab"c becomes "ab\"c".
            Dim serializer As New System.Web.Script.Serialization.JavaScriptSerializer()
            Return serializer.Serialize(_viewContent)
        End Function

        Public Sub OnFormLoad(ByVal sender As Object, ByVal e As System.EventArgs)
            ' The finish page is resolved through PathHelper from the CreateProcedure folder.
            WebBrowser.Navigate(Helpers.PathHelper.GetPath("CreateProcedure/index.finish.html"))

            ' These run after navigation starts, and the screen is reported under the form's
            ' current title.
            SetContextMenuItemForInputElement()
            SendScreenToGoogleAnalitycs(Me.Text)
        End Sub

        Public Function IsProcedureWithPacketRequest() As Boolean Implements Interfaces.IProcedureRegisterFinishExternal.IsProcedureWithPacketRequest
            ' Depends only on the subtype passed to the constructor.
            Return DBCommon.ProcedureWithPacketRequest(_procedureSubType)
        End Function

        Public Function IsProcedureWithFedresursButton() As Boolean Implements Interfaces.IProcedureRegisterFinishExternal.IsProcedureWithFedresursButton
            Dim subType As Guid = _procedureSubType

            ' True for exactly these four subtypes; any other subtype, including Guid.Empty, gives
            ' False.
            If subType = DBCommon.GetGuid(DBCommon.ManagerProcedureType.Commercial) _
                OrElse subType = DBCommon.GetGuid(DBCommon.ManagerProcedureType.PravoOsp_suda) _
                OrElse subType = DBCommon.GetGuid(DBCommon.ManagerProcedureType.SAFizul) _
                OrElse subType = DBCommon.GetGuid(DBCommon.ManagerProcedureType.SAFizface) Then
                Return True
            End If
            Return False
        End Function

    End Class

    ''' <summary>
    ''' Перечисление содержащий варианты завершения процедуры
    ''' </summary>
    Public Class FormActionNames
        ''' <summary>
        ''' Values stored in ProcedureFinishForm.PendingAction; the form's default is NoneAction.
        ''' </summary>
        Public Const NoneAction As String = "None"
        Public Const RegisterFinishAction As String = "RegisterFinish"
        Public Const ShowDebtorPropertyAction As String = "ShowDebtorProperty"
        Public Const ShowProcedurePropertyAction As String = "ShowProcedureProperty"
        Public Const ShowPacketGenerateAction As String = "ShowPacketGenerate"
        Public Const PrepareFedresursMessageAction As String = "PrepareFedresursMessage"

    End Class
End Namespace
