' Drives the outgoing-mail registry list: it decides which toolbar commands are enabled,
' dispatches them, and implements printing, deletion and export of registries to a file for
' Russian Post. Commands flow through DoCommand, which rechecks EnabledCommand before running its
' own handler or falling back to the base controller. The actions read the current procedure and
' selection from GARTAROState, and the printing, export and deletion paths first run the same
' enterprise-only permission check. Deletion copies the selected rows into a fresh dataset and
' confirms with the user. It then saves mail and registry changes in one database transaction
' before touching the postal batch service.
Imports System.Text
Imports System.Text.RegularExpressions
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GARTARO.UserPermission
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.Common.UI.Base
Imports GALRIRIX.GARTARO.SharpUtils
Imports GARTARO.Common.CS.AppCommands

Namespace App.Mail
    ''' <summary>
    ''' Reuses the base mail controller and swaps in registry-specific commands. Each construction
    ''' replaces the shared MailRegistryControllerInstance.
    ''' </summary>
    Public Class MailRegistryController
        Inherits CreditorClaims.MailController

        ''' <summary>
        ''' Logger for permission-check failures and for errors raised while saving a deletion.
        ''' </summary>
        Private Shared ReadOnly LOG As log4net.ILog = log4net.LogManager.GetLogger(GetType(MailRegistryController))

        Public Sub New(ByVal view As GALRIRIX.Common.UI.Base.IView)
            MyBase.New(view)
            ' Registers itself as the shared instance, so both CreateInstance and any direct
            ' construction replace the previous one.
            MailRegistryControllerInstance = Me
        End Sub


        ''' <summary>
        ''' The "Print" command is not intercepted by DoCommand here and goes to MyBase.DoCommand.
        ''' EnabledCommand enables it only when a procedure is selected and rows are selected.
        ''' </summary>
        Protected Overrides ReadOnly Property FirstAction() As GALRIRIX.Common.UI.Base.Action
            Get
                Return New GALRIRIX.GARTARO.UIBase.ActionToolbar("Print", "Печать реестра", "TAddButton.png") With {
                    .IsAdd = True,
                    .IsVisibleText = True,
                    .IsPrintPlus = False
                }
            End Get
        End Property
        Public Overrides ReadOnly Property ToolbarActions() As GALRIRIX.Common.UI.Base.Action()
            Get
                ' Three buttons: the print action above plus the base controller's shared delete
                ' and file-generation actions.
                Return New GALRIRIX.Common.UI.Base.Action() {FirstAction, CreditorClaims.MailController.MailActions.DeleteAction, CreditorClaims.MailController.MailActions.GenerateFileAction}
            End Get
        End Property

        Public Shared Property MailRegistryControllerInstance() As MailRegistryController

        Public Shared Sub CreateInstance(ByVal view As GALRIRIX.Common.UI.Base.IView)
            MailRegistryControllerInstance = New MailRegistryController(view)
        End Sub

        Public Overrides Function EnabledCommand(ByVal commandName As String) As Boolean
            ' Starts from whether a procedure is selected and narrows it per command. Commands not
            ' listed fall to the base class.
            Dim enable = GARTAROState.IsProcedureSelected

            Select Case commandName
                Case "NewMail"
                    ' NewMail and CreateMailRegistry are never enabled in the registry list.
                    enable = False
                Case "ShowMailProps"
                    enable = enable AndAlso GARTAROState.IsSingle
                Case "DeleteMail"
                    enable = enable AndAlso GARTAROState.IsHasSelection
                Case "Print"
                    enable = enable AndAlso GARTAROState.IsHasSelection
                Case "CreateMailRegistry"
                    enable = False
                ' FilterMail has no extra condition, so it keeps just the procedure check.
                Case "FilterMail"
                ' The spelling "GenereateFile" is matched again in DoCommand, so the two must
                ' change together.
                Case "GenereateFile"
                    enable = enable AndAlso GARTAROState.IsHasSelection
                Case Else
                    Return MyBase.EnabledCommand(commandName)
            End Select

            Return enable
        End Function

        Public Overrides Sub DoCommand(ByVal commandName As String)
            ' Re-evaluates EnabledCommand, so a disabled command is ignored without a message. The
            ' wait cursor is restored in Finally even when the command throws, and any exception
            ' is shown in an error box rather than propagated.
            If EnabledCommand(commandName) Then
                GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
                Try

                    Select Case commandName
                        Case "GenereateFile"
                            GenerateFileForPost()
                        Case Else
                            MyBase.DoCommand(commandName)
                    End Select

                Catch ex As Exception
                    Alert.ShowErrorBox(ex)
                Finally
                    GAppContext.Instance.MainForm.Cursor = Cursors.Default
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Builds the rows of the Russian Post export for one registry: a header row of 20 column
        ''' names, then one 20-value row per mail item in the same column order. It hands them to
        ''' GenerationPrFile with the registry number and case number.
        ''' </summary>
        Public Sub GenerateMailFile(ByVal manProcId As Guid, ByVal registryId As Guid)
            Try
                ' Enterprise builds only: a user without the Create right gets a warning. If the
                ' check itself throws, the error is logged and the export stops without a message.
                If Common.g_IsEnterprise Then
                    If Not PermissionChecker.IsOperationAvailable(
                            CreditorClaims.GartaroState.CurrentUser, GARTAROState.ProjectGroup,
                            CommonEmployer.Create) Then
                        Alert.Warning(GARTAROState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel())
                        Return
                    End If
                End If
            Catch ex As Exception
                LOG.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                Return
            End Try
            Dim sqlData As List(Of String()) = New List(Of String())()
            Dim mailOutDS As MailOutDS = BO.MailOutBO.GetMailByMailRegistryID(manProcId, registryId)

            ' A null result or a registry with no mail stops with a message, and no file is
            ' written.
            If mailOutDS Is Nothing OrElse mailOutDS.MailOut.Count = 0 Then
                MessageBox.Show(GAppContext.Instance.MainForm, "Для формирования файла для Почты России необходимо выбрать почтовый реестр")
                Return
            End If

            ' Index 0 throws if the procedure lookup returns no row; the registry lookup below
            ' works the same way.
            Dim procedureRow As ManagerProcedureDS.ManagerProcedureRow = BO.ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure(0)
            Dim caseNumber As String = String.Empty
            ' With no verdict_def_id, caseNumber stays empty. The comment then ends with "@", and an
            ' empty case number is passed on for the file.
            If Not procedureRow.Isverdict_def_idNull() Then
                caseNumber = procedureRow.verdict_def_id
            End If
            Dim mailRegistryRow As MailRegistryDS.MailRegistryRow = BO.Mail.MailRegistryBO.GetById(manProcId, registryId).MailRegistry(0)

            Dim headerNames As String() = {"ADDRESSLINE", "ADRESAT", "MASS", "VALUE", "PAYMENT", "COMMENT", "TELADDRESS", "MAILTYPE", "MAILCATEGORY", "INDEXFROM", "VLENGTH, VWIDTH, VHEIGHT", "FRAGILE", "ENVELOPETYPE", "NOTIFICATIONTYPE", "COURIER", "SMSNOTICERECIPIENT", "WOMAILRANK", "PAYMENTMETHOD", "NOTICEPAYMENTMETHOD", "COMPLETENESSCHECKING"}
            sqlData.Add(headerNames)

            For Each r As MailOutDS.MailOutRow In mailOutDS.MailOut
                Dim recipientName As String = r.sender
                ' A name longer than 147 characters is replaced by the contact's short name when
                ' the mail row has a contact with one.
                If recipientName.Length > 147 AndAlso Not r.Iscontact_idNull() Then
                    Dim contactDS = BO.ContactBO.GetById(r.contact_id, Nothing)
                    If contactDS.Contact.Count > 0 AndAlso Not contactDS.Contact(0).IsshortnameNull() Then
                        recipientName = contactDS.Contact(0).shortname
                    End If
                End If

                ' Whatever is still too long is cut: a 200-character name becomes its first 146
                ' characters.
                If recipientName.Length > 147 Then
                    recipientName = recipientName.Substring(0, 146)
                End If

                Dim paymentMethod As String = String.Empty
                ' The payment method comes from the registry, so every row of the file gets the
                ' same value. An unrecognised type leaves the column empty.
                Select Case mailRegistryRow.type_payment
                    Case "franking"
                        paymentMethod = "F" ' Франкировка
                    Case "stamp"
                        paymentMethod = "S" ' Марка
                    Case "online_payment_mark"
                        paymentMethod = "O" ' Онлайн марка
                    Case "cashless"
                        paymentMethod = "C" ' Безнал
                End Select

                ' Weight is divided by 1000 and written with two to four decimals in invariant
                ' culture: 1250 becomes "1.25", and 5 becomes "0.005".
                Dim massa As Decimal = New Decimal(r.weight / 1000)
                Dim envelopeType As String = String.Empty
                If Not r.Istype_envelopeNull() Then
                    envelopeType = r.type_envelope
                End If

                ''нужно избавиться гст в адресе
                Dim tokenPattern As String = "[ ,](([гГ]|[гГ][сС][пП]|[нН][гГ][сС])(-\d+))"
                ' Strips tokens such as " ГСП-4" or ",г-12" from the address and appends them to
                ' the COMMENT field. The leading space or comma of each match is kept there: with
                ' mail number 15, the comment becomes "15@caseNumber  ГСП-4". The address on the
                ' in-memory row is changed too.
                Dim tokenMatches As MatchCollection = Regex.Matches(r.sender_address, tokenPattern)
                Dim tokens As String() = tokenMatches.Cast(Of Match)().Select(Function(m As Match) m.Value).ToArray()
                Dim comment As String = String.Format("{0}@{1}", r.mail_number, caseNumber)
                For Each token As String In tokens
                    ' Only the token without its leading character is removed, and then every " ,"
                    ' in the address is dropped. For example, "Москва ГСП-4, ул. Мира" matches "
                    ' ГСП-4", becomes "Москва , ул. Мира" and then "Москва ул. Мира".
                    r.sender_address = r.sender_address.Replace(token.Substring(1), "").Replace(" ,", "")
                    comment += String.Format(" {0}", token)
                Next

                ' Values line up with headerNames by position. MAILTYPE is fixed at "2", and the
                ' declared amount gets exactly two decimals, so 100 becomes "100.00".
                sqlData.Add(New String() {r.sender_address, recipientName, massa.ToString("0.00##", System.Globalization.CultureInfo.InvariantCulture), r.declared_amount.ToString("0.00", System.Globalization.CultureInfo.InvariantCulture), "", comment, "", "2", "", "", "", "", envelopeType, "", "", "", "", paymentMethod, "", ""})
            Next

            ' The file goes into the procedure's storage folder under two nested subfolders, each
            ' created on first use.
            Dim folder As String = BO.FileStorageBO.GetProcedureFolderPath(manProcId)
            folder = System.IO.Path.Combine(folder, "Корреспонденция")
            If Not System.IO.Directory.Exists(folder) Then
                System.IO.Directory.CreateDirectory(folder)
            End If
            folder = System.IO.Path.Combine(folder, "Реестры")
            If Not System.IO.Directory.Exists(folder) Then
                System.IO.Directory.CreateDirectory(folder)
            End If
            GenerationPrFile.GenerationFile(GARTAROState.MainForm, sqlData, mailRegistryRow.registry_number, caseNumber, folder)
        End Sub

        ''' <summary>
        ''' Exports only the first selected registry; any further selected rows are ignored. The
        ''' permission check is run again inside GenerateMailFile.
        ''' </summary>
        Private Sub GenerateFileForPost()
            Try
                If Common.g_IsEnterprise Then
                    If Not PermissionChecker.IsOperationAvailable(
                            CreditorClaims.GartaroState.CurrentUser, GARTAROState.ProjectGroup,
                            CommonEmployer.Create) Then
                        Alert.Warning(GARTAROState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel())
                        Return
                    End If
                End If
            Catch ex As Exception
                LOG.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                Return
            End Try
            If GARTAROState.SelectedRows IsNot Nothing And GARTAROState.SelectedRows.Count > 0 Then

                ' Selected rows are cast to registry rows, so the grid must hold MailRegistry
                ' rows.
                Dim registryRow As MailRegistryDS.MailRegistryRow = CType(GARTAROState.SelectedRows(0), MailRegistryDS.MailRegistryRow)

                GenerateMailFile(GARTAROState.ManProcId, registryRow.registry_id)
            Else
                MessageBox.Show(GAppContext.Instance.MainForm, "Для формирования файла для Почты России необходимо выбрать почтовый реестр")
            End If
        End Sub

        ''' <summary>
        ''' Opens the registry properties form with the id chosen here, which is Guid.Empty for a
        ''' new registry. When the form closes with OK and reports a batch submission, the export is
        ''' generated for that same id. The list is refreshed whatever the dialog result.
        ''' </summary>
        Protected Overrides Sub DoMailProps(ByVal isNew As Boolean)
            Dim mailRegistryId As Guid
            If isNew Then
                mailRegistryId = Guid.Empty
            Else
                ' Editing uses the grid's current row, which must be a registry row.
                Dim regRow As MailRegistryDS.MailRegistryRow = CType(GARTAROState.CurrentRow, MailRegistryDS.MailRegistryRow)
                mailRegistryId = regRow.registry_id
            End If

            Dim mailRegistryForm As New MailIn.MailRegistryPropsForm(GARTAROState.ManProcId, mailRegistryId, CreditorClaims.GartaroState.CurrentUser.Id, False, isNew)
            If mailRegistryForm.ShowDialog(GARTAROState.MainForm) = DialogResult.OK AndAlso mailRegistryForm._isBatchSubmitted Then
                GenerateMailFile(GARTAROState.ManProcId, mailRegistryId)
            End If

            DoCommand("Refresh")
        End Sub

        Protected Overrides Sub DoDeleteMail()
            Try
                ' Deletion requires the Delete right rather than Create; the failure handling
                ' matches the other checks.
                If Common.g_IsEnterprise Then
                    If Not PermissionChecker.IsOperationAvailable(
                            CreditorClaims.GartaroState.CurrentUser, GARTAROState.ProjectGroup,
                            CommonEmployer.Delete) Then
                        Alert.Warning(GARTAROState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel())
                        Return
                    End If
                End If
            Catch ex As Exception
                LOG.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                Return
            End Try
            ' Selected rows are imported into this separate dataset, so deletions and saves act on
            ' the imported rows, not on the grid's rows.
            Dim mailRegistryDS = New MailRegistryDS()
            Dim mailForDel As String = String.Empty
            Dim postMails As String = String.Empty
            Dim postGid As Boolean
            Dim isExistAccountTransactionRows As Boolean
            Dim isExistCreditorClaimRows As Boolean
            Dim transactionIDs As List(Of Guid) = New List(Of Guid)()

            ' While collecting, builds a "№1, №2" list of registry numbers for the prompts and
            ' marks registries already sent to Russian Post (only when licensed). It also gathers
            ' their linked transaction ids, querying each store only until one linked row is
            ' found.
            For Each row As MailRegistryDS.MailRegistryRow In GARTAROState.SelectedRows
                If String.IsNullOrEmpty(mailForDel) Then
                    mailForDel = String.Format("№{0}", row.registry_number)
                Else
                    mailForDel = String.Format("{0}, №{1}", mailForDel, row.registry_number)
                End If

                If Not row.Isrussian_post_idNull() AndAlso Not String.IsNullOrEmpty(row.russian_post_id) AndAlso CreditorClaims.RussianPostService.IsLicensed() Then
                    postGid = True
                    If String.IsNullOrEmpty(postMails) Then
                        postMails = String.Format("№{0}", row.registry_number)
                    Else
                        postMails = String.Format("{0}, №{1}", postMails, row.registry_number)
                    End If
                End If

                If Not row.Istransaction_idNull() AndAlso Not row.transaction_id = Guid.Empty Then
                    transactionIDs.Add(row.transaction_id)
                    If Not isExistAccountTransactionRows AndAlso BO.AccountTransactionBO.GetById(row.transaction_id, Nothing).AccountTransaction.Any() Then isExistAccountTransactionRows = True
                    If Not isExistCreditorClaimRows AndAlso BO.CreditorClaimBO.GetByTransactionId(row.transaction_id, Nothing).CreditorClaim.Any() Then isExistCreditorClaimRows = True
                End If

                mailRegistryDS.MailRegistry.ImportRow(row)
            Next row

            ' DeleteConfirmation may clear both flags by reference. In that case the linked
            ' account transactions and creditor claims are kept and only the registries are
            ' removed.
            If DeleteConfirmation(mailRegistryDS.MailRegistry.Count, mailForDel, isExistAccountTransactionRows, isExistCreditorClaimRows) = True Then
                Dim postTransactionIds As List(Of Integer) = New List(Of Integer)()
                Dim mailOutDS = New MailOutDS()

                If postGid Then
                    ' postGid now carries the user's answer. Answering No keeps the postal batch
                    ' and leaves the mails' postal ids unchanged.
                    postGid = Alert.YesNo(GARTAROState.MainForm, String.Format("Для реестра {1} создана партия отправлений на сайте Почта России.{0}{0}Удалить партию?", vbCrLf, postMails))
                End If

                For Each registryRow As MailRegistryDS.MailRegistryRow In mailRegistryDS.MailRegistry
                    Dim mailOutByRegID As MailOutDS = BO.MailOutBO.GetMailByMailRegistryID(GARTAROState.ManProcId, registryRow.registry_id)

                    ' Each mail is detached from its registry and queued for saving. Postal ids
                    ' are collected only for registries that have one, and only when the user
                    ' agreed and the service is licensed.
                    For Each mail As MailOutDS.MailOutRow In mailOutByRegID.MailOut
                        If (postGid AndAlso Not registryRow.Isrussian_post_idNull() AndAlso registryRow.russian_post_id <> String.Empty) And CreditorClaims.RussianPostService.IsLicensed() Then
                            Dim tr_id As String = DeleteMailDPO(mail)

                            If Not String.IsNullOrEmpty(tr_id) Then
                                postTransactionIds.Add(CInt(tr_id))
                            End If
                        End If

                        mail.Setmail_registry_idNull()
                        mailOutDS.MailOut.ImportRow(mail)
                    Next mail

                    ' Logged before Delete because the fields of a deleted DataRow can no longer
                    ' be read. It runs before the deletion transaction starts.
                    If GALRIRIX.GARTARO.Common.Settings.Instance.ASaveLog AndAlso CreditorClaims.StartupModule.PendingConfig.MaxDeptors = 0 Then RegistryUndoDeleting(registryRow)

                    ' Marks the imported copy as deleted; nothing reaches the database until
                    ' UpdateAll below.
                    registryRow.Delete()
                Next registryRow

                Dim tran As System.Data.IDbTransaction = Nothing

                ' All database changes share one transaction: linked account transactions and
                ' creditor claims first, then mails with their registry link cleared, then the
                ' registry deletions. A failure rolls back and shows the error.
                Try
                    tran = DB.g_Connection.BeginTransaction(System.Data.IsolationLevel.ReadCommitted)

                    If isExistAccountTransactionRows Then
                        BO.AccountTransactionBO.Delete(transactionIDs, tran)
                    End If

                    If isExistCreditorClaimRows Then
                        BO.CreditorClaimBO.DeleteByTransactionId(transactionIDs, tran)
                    End If

                    BO.MailOutBO.UpdateAll(mailOutDS, tran)
                    BO.Mail.MailRegistryBO.UpdateAll(mailRegistryDS, tran)
                    tran.Commit()

                    ' The postal batch is changed only after a successful commit, so a failed save
                    ' leaves the batch untouched.
                    If postGid AndAlso postTransactionIds.Any() Then
                        CreditorClaims.RussianPostBatchService.RemoveShipmentsFromBatch(postTransactionIds)
                    End If
                Catch ex As Exception
                    If tran IsNot Nothing Then tran.Rollback()
                    LOG.Error(ex)
                    Alert.Error(ex.Message, ex)
                End Try

                ' Refresh goes through DoCommand, so it runs only if the base controller enables
                ' it.
                DoCommand("Refresh")
            End If
        End Sub

        ''' <summary>
        ''' Returns whether to proceed. With linked records it shows a dialog whose text and button
        ''' width depend on the registry count and on whether creditor claims are involved. Without
        ''' linked records it asks a plain yes/no question.
        ''' </summary>
        Private Function DeleteConfirmation(ByVal registryCount As Integer, ByVal registryNumbers As String, ByRef hasAccountTransactions As Boolean, ByRef hasCreditorClaims As Boolean) As Boolean
            If hasAccountTransactions OrElse hasCreditorClaims Then
                Dim sb As StringBuilder = New StringBuilder()
                Dim maxAdditionalActionsCount = 150

                Dim actionName As String
                Dim actionHint As String
                Dim additionalButtonWidth As Integer

                If registryCount = 1 Then
                    If hasCreditorClaims Then
                        sb.AppendFormat("Почтовый реестр {0} имеет связанные с ним записи расхода, текущего требования и погашения.", registryNumbers).AppendLine()
                        sb.Append("Удалить связанные записи?")
                        actionName = "Удалить почтовый реестр"
                        actionHint = "Удалить почтовый реестр и связанный расход, текущее требование и погашение"
                        additionalButtonWidth = 750
                    Else
                        sb.AppendFormat("Почтовый реестр {0} имеет связанный расход.", registryNumbers).AppendLine()
                        sb.Append("Удалить связанную запись о расходе?")
                        actionName = "Удалить почтовый реестр"
                        actionHint = "Удалить почтовый реестр и связанный расход"
                        additionalButtonWidth = 570
                    End If
                Else
                    If hasCreditorClaims Then
                        sb.AppendFormat("Почтовые реестры {0} имеют связанные записи расходов, текущих требований и погашений.", registryNumbers).AppendLine()
                        sb.Append("Удалить связанные записи?")
                        actionName = "Удалить почтовые реестры"
                        actionHint = "Удалить почтовые реестры и связанные расходы, текущие требования и погашения"
                        additionalButtonWidth = 770
                    Else
                        sb.AppendFormat("Почтовые реестры {0} имеют связанные записи расхода.", registryNumbers).AppendLine()
                        sb.Append("Удалить связанные записи о расходах?")
                        actionName = "Удалить почтовые реестры"
                        actionHint = "Удалить почтовые реестры и связанные расходы"
                        additionalButtonWidth = 590
                    End If
                End If

                Using formCustomDialog = New FormCustomDialog("Удаление почтового реестра", sb.ToString(), actionName, actionHint, System.Drawing.SystemIcons.Information, additionalButtonWidth, maxAdditionalActionsCount, True, True)
                    formCustomDialog.ShowDialog()

                    Select Case formCustomDialog.CustomDialogResult
                        Case FormCustomDialog.CustomDialogResults.CloseOnly
                            ' CloseOnly still deletes the registries but clears both ByRef flags,
                            ' so DoDeleteMail leaves the linked records alone.
                            hasAccountTransactions = False
                            hasCreditorClaims = False
                            Return True
                        Case FormCustomDialog.CustomDialogResults.OtherAction
                            ' OtherAction keeps the flags, so linked records are deleted too. A
                            ' statistics event is recorded first.
                            CType(GARTAROBaseController.Instance, CreditorClaims.MainMenuController).SendDatamartStatistic(Interop.Datamart.DMStatisticSections.MailListGotoDeletedRecords)
                            Return True
                        Case Else
                            ' Any other result cancels the deletion.
                            Return False
                    End Select
                End Using
            Else
                ' Uses the plural ending when more than one registry is selected.
                Return Alert.YesNo(GARTAROState.MainForm, String.Format("Вы уверены, что хотите удалить запис{0} из реестра?", IIf(registryCount > 1, "и", "ь")))
            End If
        End Function

        Private Function DeleteMailDPO(ByVal mailRow As MailOutDS.MailOutRow) As String
            ' Returns the mail's postal id, or an empty string when it is null or empty. It clears
            ' both the id and the track number on the row, and that row is saved later with the
            ' other mail changes. The caller converts a non-empty id to Integer.
            Dim transaction_id = If(mailRow.Isrussian_post_idNull() OrElse String.IsNullOrEmpty(mailRow.russian_post_id), String.Empty, mailRow.russian_post_id)
            mailRow.Setrussian_post_idNull()
            mailRow.Setpost_track_numberNull()
            Return transaction_id
        End Function

        ''' <summary>
        ''' Prints one report per selected registry, each titled with its number, after the same
        ''' Create-permission check.
        ''' </summary>
        Protected Overrides Sub DoPrint()
            Try
                If Common.g_IsEnterprise Then
                    If Not PermissionChecker.IsOperationAvailable(
                            CreditorClaims.GartaroState.CurrentUser, GARTAROState.ProjectGroup,
                            CommonEmployer.Create) Then
                        Alert.Warning(GARTAROState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel())
                        Return
                    End If
                End If
            Catch ex As Exception
                LOG.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                Return
            End Try
            For Each registry As MailRegistryDS.MailRegistryRow In GARTAROState.SelectedRows
                GALRIRIX.GARTARO.Reports.BO.ReportBO.PrintMailRegistry(GARTAROState.ManProcId, registry, "_mail_no", "MailOutReestr", String.Format("Реестр №{0}", registry.registry_number), False, Guid.Empty, "doc")
            Next

        End Sub

        Private Sub RegistryUndoDeleting(ByVal registryRow As MailRegistryDS.MailRegistryRow)
            ' Builds an audit text from the registry number, then adds the name and send date when
            ' present, and saves the log entry at once.
            Dim resultMsg = String.Concat("Реестр исх. корреспонденции № ", registryRow.registry_number)

            If Not registryRow.Isregistry_nameNull() Then
                resultMsg = String.Concat(resultMsg, " наименование: ", registryRow.registry_name)
            End If

            If Not registryRow.Issend_dateNull() Then
                resultMsg = String.Concat(resultMsg, ", дата отправления: ", CStr(registryRow.send_date))
            End If

            Dim logctrl = New LogsController()
            logctrl.AddLogsToRow(registryRow, "Удалена запись ", resultMsg, CreditorClaims.GartaroState.CurrentUser.Id, GARTAROState.ManProcId)
            logctrl.SaveLogsToDB(Nothing)
        End Sub
    End Class
End Namespace
