' Menu handlers that submit bankruptcy-registry (ЕФРСБ) messages for the currently selected
' procedure, plus dialogs for browsing those messages and picking a message type. Most Send*
' handlers follow the same path: check the permission in the enterprise edition, gather any data
' the message needs from GARTAROState, hand off to a matching Efir routine, then record a Datamart
' statistic. The assembly handlers first load the current worker or builder assembly and wrap it
' in an AssemblyAdapter. ShowMessageTypeChooser fills a FormChooseEfrsbMessageType with
' per-procedure code lists from BuildMessageTypeSettings and routes the user's choice. Every
' handler reads its identifiers from the shared GARTAROState, so a procedure and debtor must
' already be selected.
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.Model.Assembly
Imports GARTARO.Data.CS.EFRSB
Imports GALRIRIX.GARTARO.Interop
Imports Common = GALRIRIX.GARTARO.Common
Imports Data = GALRIRIX.GARTARO.Data
Imports CS = GARTARO.Common.CS
Imports Datamart = Interop.Datamart

Imports gartaro.datamart

Namespace CreditorClaims
Partial Public Class MainMenuController
    Inherits GARTAROBaseController

#Region "Тип отчета:  Реализация имущества"

    ''' <summary>
    ''' Submits the result message for the current workers' assembly, but only once that assembly
    ''' has been recorded as Done or Incomplete.
    ''' </summary>
    Public Sub SendWorkerAssemblyResultMessage()
        ' The permission check runs only when g_IsEnterprise is set; other editions skip it. Every
        ' handler in this file tests the same CommonEmployer.Create operation, whatever message it
        ' sends, and returns before any data is loaded or any statistic is recorded.
        If Common.g_IsEnterprise AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, GARTAROState.ProjectGroup, CS.AppCommands.CommonEmployer.Create) Then
            Common.Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
            Return
        End If

        ' GetCurrentAssembly returns Nothing when no workers' assembly is stored for this
        ' procedure; the Else branch below handles that case.
        Dim assemblyRow = Data.BO.AssemblyBO.GetCurrentAssembly(GARTAROState.ManProcId, Data.BO.AssemblyType.WorkerAssembly)

        If assemblyRow IsNot Nothing Then
            ' The adapter is built from the row's date and type, cast back to AssemblyType, so it
            ' refers to the same assembly that the row describes.
            Dim assembly = New AssemblyAdapter(GARTAROState.ManProcId, CDate(assemblyRow.assembly_date), CType(assemblyRow.type, Data.BO.AssemblyType))
            ' Uses the non-short-circuit And, so both properties are read. The message goes out
            ' only when at least one of Done or Incomplete is True; an assembly that is neither
            ' gets the info alert.
            If Not assembly.Done And Not assembly.Incomplete Then
                Common.Alert.Info(GARTAROState.MainForm, "Для подачи данного сообщения на ЕФРСБ необходимо, чтобы текущее собрание работников имело статуc ""Проведено"" или ""Не состоялось""")
            Else
                ' The Efir routine takes the adapter along with the manager, procedure and debtor
                ' ids, and uses MainForm as its owner window.
                Efir.WorkerAssemblyResultMessage(assembly,
                                 GartaroState.Manager_ID, GARTAROState.ProcedureID, GARTAROState.DebtorID, GARTAROState.MainForm)
            End If
        Else
            Common.Alert.Info(GARTAROState.MainForm, "В систему не внесены данные о текущем собрании работников")
        End If
        ' The statistic is sent under the AssemblyOfCreditors section after the status alert and
        ' after the missing-assembly alert too, so only a failed permission check skips it. Every
        ' other Send* method in this file uses the same section.
        SendDatamartStatistic(Datamart.DMStatisticSections.AssemblyOfCreditors)
    End Sub

    ''' <summary>
    ''' Submits the notice for the current construction-participants assembly. Unlike the result
    ''' message below, it does not check whether that assembly is Done or Incomplete.
    ''' </summary>
    Public Sub SendBuilderAssemblyMessage()
        If Common.g_IsEnterprise AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, GARTAROState.ProjectGroup, CS.AppCommands.CommonEmployer.Create) Then
            Common.Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
            Return
        End If

        Dim assemblyRow = Data.BO.AssemblyBO.GetCurrentAssembly(GARTAROState.ManProcId, Data.BO.AssemblyType.BuilderAssembly)

        ' Returns early when no builder assembly is stored, so in that case no statistic is
        ' recorded. This differs from the result-message handlers.
        If assemblyRow Is Nothing Then
            Common.Alert.Info(GARTAROState.MainForm, "В систему не внесены данные о текущем собрании участников строительства")
            Return
        End If

        ' The adapter is passed inline. The trailing Nothing fills the routine's last parameter.
        Efir.BuilderAssemblyMessage(New AssemblyAdapter(GARTAROState.ManProcId, CDate(assemblyRow.assembly_date), CType(assemblyRow.type, Data.BO.AssemblyType)), GartaroState.Manager_ID, GARTAROState.ProcedureID, GARTAROState.DebtorID, GARTAROState.MainForm, Nothing)

        SendDatamartStatistic(Datamart.DMStatisticSections.AssemblyOfCreditors)
    End Sub

    ''' <summary>
    ''' Mirrors SendWorkerAssemblyResultMessage, but for the BuilderAssembly type and the builder
    ''' result routine.
    ''' </summary>
    Public Sub SendBuilderAssemblyResultMessage()
        If Common.g_IsEnterprise AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, GARTAROState.ProjectGroup, CS.AppCommands.CommonEmployer.Create) Then
            Common.Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
            Return
        End If
        Dim assemblyRow = Data.BO.AssemblyBO.GetCurrentAssembly(GARTAROState.ManProcId, Data.BO.AssemblyType.BuilderAssembly)

        If assemblyRow IsNot Nothing Then
            Dim assembly = New AssemblyAdapter(GARTAROState.ManProcId, CDate(assemblyRow.assembly_date), CType(assemblyRow.type, Data.BO.AssemblyType))
            ' Same Done-or-Incomplete rule as the workers' assembly result.
            If Not assembly.Done And Not assembly.Incomplete Then
                Common.Alert.Info(GARTAROState.MainForm, "Для подачи данного сообщения на ЕФРСБ необходимо, чтобы текущее собрание участников строительства имело статуc ""Проведено"" или ""Не состоялось""")
            Else
                Efir.BuilderAssemblyResultMessage(assembly, GartaroState.Manager_ID, GARTAROState.ProcedureID, GARTAROState.DebtorID, GARTAROState.MainForm)
            End If
        Else
            Common.Alert.Info(GARTAROState.MainForm, "В систему не внесены данные о текущем собрании участников строительства")
        End If

        ' Recorded even when the alerts above were shown instead of a message.
        SendDatamartStatistic(Datamart.DMStatisticSections.AssemblyOfCreditors)
    End Sub

    ''' <summary>
    ''' The handlers from here up to SendSatisfactionApplicationsMessage need no local data. After
    ''' the permission check they pass only the state ids and the owner form to one Efir routine,
    ''' and then record the statistic.
    ''' </summary>
    Public Sub SendExtensionMessage()
        If Common.g_IsEnterprise AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, GARTAROState.ProjectGroup, CS.AppCommands.CommonEmployer.Create) Then
            Common.Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
            Return
        End If

        ' Any further input this message needs is collected inside the Efir routine itself.
        Efir.EfirProcedureExtensionMessage(GartaroState.Manager_ID, GARTAROState.ProcedureID, GARTAROState.DebtorID, GARTAROState.MainForm)

        SendDatamartStatistic(Datamart.DMStatisticSections.AssemblyOfCreditors)
    End Sub

    ''' <summary>
    ''' Same pattern: permission check, one Efir call with the state ids, then the statistic.
    ''' </summary>
    Public Sub SendStatementAuMessage()
        If Common.g_IsEnterprise AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, GARTAROState.ProjectGroup, CS.AppCommands.CommonEmployer.Create) Then
            Common.Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
            Return
        End If


        Efir.EfirStatementAUMessage(GartaroState.Manager_ID, GARTAROState.ProcedureID, GARTAROState.DebtorID, GARTAROState.MainForm)

        SendDatamartStatistic(Datamart.DMStatisticSections.AssemblyOfCreditors)

    End Sub

    ''' <summary>
    ''' Same pattern, forwarding to the appraiser-report routine.
    ''' </summary>
    Public Sub SendAppraiserReportMessage()

        If Common.g_IsEnterprise AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, GARTAROState.ProjectGroup, CS.AppCommands.CommonEmployer.Create) Then
            Common.Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
            Return
        End If

        Efir.EfirAppraiserReportMessage(GartaroState.Manager_ID, GARTAROState.ProcedureID, GARTAROState.DebtorID, GARTAROState.MainForm)

        SendDatamartStatistic(Datamart.DMStatisticSections.AssemblyOfCreditors)

    End Sub

    ''' <summary>
    ''' Same pattern, forwarding to the deliberate-bankruptcy routine.
    ''' </summary>
    Public Sub SendDeliberateBankruptcyMessage()

        If Common.g_IsEnterprise AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, GARTAROState.ProjectGroup, CS.AppCommands.CommonEmployer.Create) Then
            Common.Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
            Return
        End If

        Efir.EfirDeliberateBankruptcyMessage(GartaroState.Manager_ID, GARTAROState.ProcedureID, GARTAROState.DebtorID, GARTAROState.MainForm)

        SendDatamartStatistic(Datamart.DMStatisticSections.AssemblyOfCreditors)

    End Sub

    ''' <summary>
    ''' Same pattern, forwarding to the routine named for failure to apply exemption rules.
    ''' </summary>
    Public Sub SendExemptionRulesFailureMessage()

        If Common.g_IsEnterprise AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, GARTAROState.ProjectGroup, CS.AppCommands.CommonEmployer.Create) Then
            Common.Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
            Return
        End If

        Efir.EfirFailureToApplyRulesOnExemptionMessage(GartaroState.Manager_ID, GARTAROState.ProcedureID, GARTAROState.DebtorID, GARTAROState.MainForm)

        SendDatamartStatistic(Datamart.DMStatisticSections.AssemblyOfCreditors)

    End Sub

    ''' <summary>
    ''' Same pattern, forwarding to EfirDeclarationPersonSusidiaryMessage; the routine's name is
    ''' spelled that way in Efir.
    ''' </summary>
    Public Sub SendDeclarationPersonSubsidiaryMessage()

        If Common.g_IsEnterprise AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, GARTAROState.ProjectGroup, CS.AppCommands.CommonEmployer.Create) Then
            Common.Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
            Return
        End If

        Efir.EfirDeclarationPersonSusidiaryMessage(GartaroState.Manager_ID, GARTAROState.ProcedureID, GARTAROState.DebtorID, GARTAROState.MainForm)

        SendDatamartStatistic(Datamart.DMStatisticSections.AssemblyOfCreditors)

    End Sub

    ''' <summary>
    ''' Same pattern, using the DoEfir-prefixed subsidiary-act routine.
    ''' </summary>
    Public Sub SendActPersonSubsidiaryMessage()

        If Common.g_IsEnterprise AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, GARTAROState.ProjectGroup, CS.AppCommands.CommonEmployer.Create) Then
            Common.Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
            Return
        End If

        Efir.DoEfirActPersonSubsidiaryMessage(GartaroState.Manager_ID, GARTAROState.ProcedureID, GARTAROState.DebtorID, GARTAROState.MainForm)

        SendDatamartStatistic(Datamart.DMStatisticSections.AssemblyOfCreditors)

    End Sub

    Public Sub SendSatisfactionApplicationsMessage()

        If Common.g_IsEnterprise AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, GARTAROState.ProjectGroup, CS.AppCommands.CommonEmployer.Create) Then
            Common.Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
            Return
        End If

        Efir.SatisfactionApplications(GartaroState.Manager_ID, GARTAROState.ProcedureID, GARTAROState.DebtorID, GARTAROState.MainForm)

        SendDatamartStatistic(Datamart.DMStatisticSections.AssemblyOfCreditors)

    End Sub

    ''' <summary>
    ''' Same pattern, forwarding to the creditor choice-right subsidiary routine.
    ''' </summary>
    Public Sub SendCreditorChoiceRightMessage()

        If Common.g_IsEnterprise AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, GARTAROState.ProjectGroup, CS.AppCommands.CommonEmployer.Create) Then
            Common.Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
            Return
        End If

        Efir.DoEfirCreditorChoiceRightSubsidiaryMessage(GartaroState.Manager_ID, GARTAROState.ProcedureID, GARTAROState.DebtorID, GARTAROState.MainForm)

        SendDatamartStatistic(Datamart.DMStatisticSections.AssemblyOfCreditors)

    End Sub

    ''' <summary>
    ''' Submits the inventory-result message, but refuses when the procedure type is PropertySale.
    ''' </summary>
    Public Sub SendPropertyInventoryResultMessage()

        If Common.g_IsEnterprise AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, GARTAROState.ProjectGroup, CS.AppCommands.CommonEmployer.Create) Then
            Common.Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
            Return
        End If

        ' IsProcedureOfType compares the current procedure's type with PropertySale. On a match
        ' the handler warns and returns before both the Efir call and the statistic.
        If IsProcedureOfType(GARTAROState.ProcedureID, Data.DBCommon.ManagerProcedureType.PropertySale) Then
            Common.Alert.Warning(Nothing, "Сообщение о результатах инвентаризации НЕ реализовано для процедуры Реализация имущества")
            Return
        End If

        Efir.DoEfirPropertyInventoryResultMessage(GartaroState.Manager_ID, GARTAROState.ProcedureID, GARTAROState.DebtorID, GARTAROState.MainForm)

        SendDatamartStatistic(Datamart.DMStatisticSections.AssemblyOfCreditors)

    End Sub

    ''' <summary>
    ''' The three Boolean flags given to DoEfirCompletionOfProceduresMessage pick a variant of the
    ''' message. This handler sends all three as False; the next handler and
    ''' SendReleaseOrRemovalMessage differ only in which flag they set.
    ''' </summary>
    Public Sub SendCompletionOfProceduresMessage()

        If Common.g_IsEnterprise AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, GARTAROState.ProjectGroup, CS.AppCommands.CommonEmployer.Create) Then
            Common.Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
            Return
        End If

        ' With (False, False, False), the plain completion variant is sent.
        Efir.DoEfirCompletionOfProceduresMessage(GartaroState.Manager_ID, GARTAROState.ProcedureID, GARTAROState.DebtorID, GARTAROState.MainForm, False, False, False)

        SendDatamartStatistic(Datamart.DMStatisticSections.AssemblyOfCreditors)
    End Sub

    ''' <summary>
    ''' Same routine as SendCompletionOfProceduresMessage, but the first flag is set.
    ''' </summary>
    Public Sub SendCompletionOfProceduresWithInvalidityMessage()

        If Common.g_IsEnterprise AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, GARTAROState.ProjectGroup, CS.AppCommands.CommonEmployer.Create) Then
            Common.Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
            Return
        End If

        ' With (True, False, False), only the first flag differs from the plain completion call.
        Efir.DoEfirCompletionOfProceduresMessage(GartaroState.Manager_ID, GARTAROState.ProcedureID, GARTAROState.DebtorID, GARTAROState.MainForm, True, False, False)

        SendDatamartStatistic(Datamart.DMStatisticSections.AssemblyOfCreditors)
    End Sub

    ''' <summary>
    ''' Same pattern, forwarding to the routine for collection from the arbitration manager.
    ''' </summary>
    Public Sub SendArbitrationCollectionNotice()

        If Common.g_IsEnterprise AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, GARTAROState.ProjectGroup, CS.AppCommands.CommonEmployer.Create) Then
            Common.Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
            Return
        End If

        Efir.NoticeOfCollectionFromArbitrationManager(GartaroState.Manager_ID, GARTAROState.ProcedureID, GARTAROState.DebtorID, GARTAROState.MainForm)

        SendDatamartStatistic(Datamart.DMStatisticSections.AssemblyOfCreditors)
    End Sub

    ''' <summary>
    ''' Same pattern, forwarding to the illegal-actions routine. The statistic call follows
    ''' immediately.
    ''' </summary>
    Public Sub SendIllegalArbitrationManagerActionsMessage()

        If Common.g_IsEnterprise AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, GARTAROState.ProjectGroup, CS.AppCommands.CommonEmployer.Create) Then
            Common.Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
            Return
        End If

        Efir.ServiceIllegalArbitrationManagerActions(GartaroState.Manager_ID, GARTAROState.ProcedureID, GARTAROState.DebtorID, GARTAROState.MainForm)
        SendDatamartStatistic(Datamart.DMStatisticSections.AssemblyOfCreditors)
    End Sub

    ''' <summary>
    ''' Asks the user for the grounds of the publication, then sends the completion message with
    ''' either the second or the third flag set, depending on the button clicked.
    ''' </summary>
    Public Sub SendReleaseOrRemovalMessage()

        If Common.g_IsEnterprise AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, GARTAROState.ProjectGroup, CS.AppCommands.CommonEmployer.Create) Then
            Common.Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
            Return
        End If


        ' The dialog gets a title, a prompt and two button captions, plus an icon and the numeric
        ' and Boolean options that FormCustomDialog takes.
        Dim form As New Common.FormCustomDialog("Сообщение об освобождении/отстранении АУ",
                                                "Основание для публикации сообщения",
                                                "Отстранение",
                                                "Освобождение",
                                                SystemIcons.Information,
                                                300, 0, False, True)


        ' ShowDialog blocks until the user picks a button. The outcome is read from
        ' CustomDialogResult rather than from the standard DialogResult.
        form.ShowDialog()
        Select Case form.CustomDialogResult
            ' AdditionalButtonClick sets only the third flag, giving (False, False, True).
            ' RightButtonClick below sets only the second flag, giving (False, True, False).
            Case FormCustomDialog.CustomDialogResults.AdditionalButtonClick
                Efir.DoEfirCompletionOfProceduresMessage(GartaroState.Manager_ID, GARTAROState.ProcedureID, GARTAROState.DebtorID, GARTAROState.MainForm, False, False, True)
            Case FormCustomDialog.CustomDialogResults.RightButtonClick
                Efir.DoEfirCompletionOfProceduresMessage(GartaroState.Manager_ID, GARTAROState.ProcedureID, GARTAROState.DebtorID, GARTAROState.MainForm, False, True, False)
            ' Any other result, such as closing the dialog, returns here, so neither a message nor
            ' a statistic is produced.
            Case Else
                Return
        End Select

        ' Reached only after one of the two button branches has called the Efir routine.
        SendDatamartStatistic(Datamart.DMStatisticSections.AssemblyOfCreditors)
    End Sub

    ''' <summary>
    ''' Opens the final-report form for the current procedure and debtor. The registry step runs
    ''' only if the user confirms with OK.
    ''' </summary>
    Public Sub OpenFinalReportDialog()

        Dim _formFinishReport As New FormFinalReport(GARTAROState.ManProcId, GARTAROState.DebtorID, GARTAROState.ProcedureID)

        _formFinishReport.ShowDialog()
        ' The result is read from the form's DialogResult property after ShowDialog returns. Any
        ' other result leaves OpenHelperAndReportOnEFRSB uncalled.
        If _formFinishReport.DialogResult = DialogResult.OK Then
            _formFinishReport.OpenHelperAndReportOnEFRSB()
        End If

    End Sub

    ''' <summary>
    ''' Opens the registry message browser for the current procedure, provided a debtor record
    ''' exists for GARTAROState.DebtorID.
    ''' </summary>
    Public Sub ShowEfrsbMessagesDialog()

        Dim _DebtorDS = Data.BO.DeptorBO.GetById(GARTAROState.DebtorID)

        ' A zero row count in the Deptor table means there is no registered debtor, so the info
        ' alert is shown instead of the browser.
        If _DebtorDS.Deptor.Count > 0 Then
            Dim debtor = _DebtorDS.Deptor.Item(0)

            ' license_id stays Nothing when no license is loaded, and the browser still opens.
            Dim license_id As String = If(LicenseService.License IsNot Nothing, LicenseService.License.license_id, Nothing)

            ' show_paid is True only when the pending config is neither a trial nor past its
            ' support period. For example, a trial with active support gives False.
            Dim show_paid As Boolean = Not StartupModule.PendingConfig.IsTrial AndAlso Not StartupModule.PendingConfig.IsSupportExpired

            ' The browser uses the shared g_Connection and the procedure id. The Using block
            ' disposes the form once the dialog closes.
            Using formEfirMessages = New GARTARO.Data.CS.FedresursMessages.FormsEfirMessageProperties.FormEfirMessages(Data.DB.g_Connection, GARTAROState.ManProcId, license_id, show_paid)

                ' The handler is attached before ShowDialog, so the browser can raise
                ' UpdateNotAvailableWarningShow while it is modal. It is detached again before
                ' disposal.
                AddHandler formEfirMessages.UpdateNotAvailableWarningShow, AddressOf ShowUpdateNotAvailableWarning
                formEfirMessages.ShowDialog()
                RemoveHandler formEfirMessages.UpdateNotAvailableWarningShow, AddressOf ShowUpdateNotAvailableWarning
            End Using
        Else
            Common.Alert.Info(Nothing, "Для получения сообщений с ЕФРСБ необходимо зарегистрировать процедуру")
        End If

    End Sub
    ''' <summary>
    ''' Handler for the browser's UpdateNotAvailableWarningShow event. It shows SupportRequiredForm
    ''' modally on top of the browser.
    ''' </summary>
    Private Sub ShowUpdateNotAvailableWarning()
        Dim supportForm = New SupportRequiredForm()
        supportForm.ShowDialog()
    End Sub

    ''' <summary>
    ''' Lets users of non-Lite editions pick a message type and decision type from a filtered list,
    ''' then routes the pair to RouteEfrsbMessage.
    ''' </summary>
    Public Sub ShowMessageTypeChooser()
        ' Lite users get an explanatory alert pointing to the other menu entries and return before
        ' any form is created.
        If g_IsLite Then
            Common.Alert.Info(GARTAROState.MainForm, _
"Функция подачи сообщения через данное меню доступна только пользователям редакции ПРО или УК." & ControlChars.NewLine & ControlChars.NewLine &
"Для подачи сообщения нажмите на кнопку ЕФРСБ и выберите пункт ""Подать сообщение ЕФРСБ из меню"" или ""Подать сообщение ЕФРСБ из старого меню"".")
            Return
        End If
        ' The form is declared outside Using and then wrapped by it, so it is still disposed when
        ' the block ends.
        Dim frm_choose_type As New FormChooseEfrsbMessageType
        Using frm_choose_type
            ' Settings must be assigned before ShowDialog so that the form opens with the code
            ' lists for the current procedure type.
            frm_choose_type.Settings = BuildMessageTypeSettings(GARTAROState.ProcedureID)

            ' The EfrsbTypeChoosed handler is attached only while the dialog is shown and removed
            ' before the form is disposed.
            AddHandler frm_choose_type.EfrsbTypeChoosed, AddressOf FormChooseEfrsbMessageType_EfrsbTypeChoosed

            ' The dialog is shown owned by GARTAROState.View.
            Dim _DialogResult = frm_choose_type.ShowDialog(GARTAROState.View)

            ' Only an OK result routes the chosen message type and decision type; cancelling
            ' leaves them unused.
            If System.Windows.Forms.DialogResult.OK = _DialogResult Then
                RouteEfrsbMessage(frm_choose_type.Choosed_Efrsb_message_type, frm_choose_type.Choosed_Efrsb_decision_type)
            End If

            RemoveHandler frm_choose_type.EfrsbTypeChoosed, AddressOf FormChooseEfrsbMessageType_EfrsbTypeChoosed
        End Using
    End Sub

    ''' <summary>
    ''' Builds the code lists for the chooser purely from the procedure's type. It is Shared and
    ''' reads no other state, so the same type always yields the same lists.
    ''' </summary>
    Private Shared Function BuildMessageTypeSettings(procedureid As Guid) As EfrsbMessageTypeSettings
        Dim settings = New EfrsbMessageTypeSettings

        ' ShowOnlyActual is set for every procedure type before the Select.
        settings.ShowOnlyActual = True

        ' Each Case fills four arrays: implemented and actual message-type codes, and implemented
        ' and actual decision-type codes. In each branch the codes in an implemented list also
        ' appear in the matching actual list. Some single-character codes are Cyrillic letters
        ' that look like Latin ones, so when editing, keep the exact characters.
        Select Case Data.DBCommon.GetProcedureType(procedureid)
            ' Each consultation variant is grouped with its base procedure type, so both receive
            ' identical settings.
            Case Data.DBCommon.ManagerProcedureType.Observation,
                 Data.DBCommon.ManagerProcedureType.СonsultObserv
                settings.CurrentProcedureName = "Наблюдение"
                ' Message-type codes listed as implemented for observation procedures.
                settings.implemented = New String() {"a", "t", "c", "d", "q", "r", "о", "п", "л", "C", "м"}
                ' The wider set of message-type codes that count as actual for observation.
                settings.actual = New String() {"a", "t", "f", "l", "B", "E", "c", "d", "q", "r", "о", "п", "з", "й", "I", "е", "ё", "ж", "л", "м", "J", "C", "1"}
                ' Decision-type codes are numeric strings; the implemented list here holds seven
                ' of them.
                settings.implemented_decision_type = New String() {"4", "8", "6", "22", "23", "17", "11"}
                settings.actual_decision_type = New String() {"30", "31", "3", "4", "8", "6", "22", "23", "17", "12", "11", "10"}
            Case Data.DBCommon.ManagerProcedureType.Bankruptcy,
                 Data.DBCommon.ManagerProcedureType.ConsultBankrupt
                ' Bankruptcy and its consultation variant share these lists with the absent-debtor
                ' case below, apart from ordering and a few entries in the actual arrays.
                settings.CurrentProcedureName = "Конкурсное производство"
                settings.implemented = New String() {"a", "t", "c", "d", "q", "r", "6", "7", "m", "n", "b", "о", "п", "л", "C", "м"}
                settings.actual = New String() {"a", "t", "f", "l", "B", "E", "3", "c", "d", "q", "r", "6", "7", "8", "т", "m", "n", "1", "b", "e", "s", "у", "х", "p", "3", "2", "о", "п", "з", "й", "I", "е", "ё", "ж", "л", "м", "J", "C"}
                settings.implemented_decision_type = New String() {"29", "28", "4", "8", "6", "22", "23", "17", "7"}
                settings.actual_decision_type = New String() {"29", "30", "31", "28", "3", "4", "8", "6", "22", "23", "17", "12", "7", "10", "26", "27"}

            Case Data.DBCommon.ManagerProcedureType.MissingDebtor,
                 Data.DBCommon.ManagerProcedureType.ConsultАbsent
                ' The absent-debtor branch has the same implemented message-type list as
                ' bankruptcy.
                settings.CurrentProcedureName = "Отсутствующий дожник"
                settings.implemented = New String() {"a", "t", "c", "d", "q", "r", "6", "7", "m", "n", "b", "о", "п", "л", "C", "м"}
                settings.actual = New String() {"a", "t", "f", "l", "B", "E", "c", "3", "d", "q", "r", "6", "7", "8", "т", "m", "n", "p", "b", "e", "о", "s", "х", "у", "п", "з", "й", "I", "е", "ё", "ж", "л", "м", "J", "C", "1", "2"}
                settings.implemented_decision_type = New String() {"29", "4", "8", "6", "22", "23", "17", "7", "28"}
                settings.actual_decision_type = New String() {"29", "30", "31", "3", "4", "8", "6", "22", "23", "17", "12", "7", "10", "26", "27", "28"}
            Case Data.DBCommon.ManagerProcedureType.FinancialRecovery,
                 Data.DBCommon.ManagerProcedureType.ConsultFin
                ' Financial recovery adds "1" to its implemented decision types, a code that no
                ' other branch includes there.
                settings.CurrentProcedureName = "Внешнее управление"
                settings.implemented = New String() {"a", "t", "c", "d", "q", "r", "6", "7", "m", "n", "b", "о", "п", "л", "м", "C"}
                settings.actual = New String() {"a", "t", "f", "l", "B", "E", "c", "d", "q", "r", "6", "7", "8", "p", "х", "т", "m", "n", "b", "о", "п", "з", "у", "s", "й", "I", "е", "ё", "ж", "л", "м", "J", "C", "1", "e"}
                settings.implemented_decision_type = New String() {"29", "4", "8", "6", "22", "23", "17", "1"}
                settings.actual_decision_type = New String() {"29", "30", "31", "3", "4", "8", "6", "22", "23", "17", "12", "1", "10", "26", "27"}
            Case Data.DBCommon.ManagerProcedureType.RestructuringOfDebt
                ' Debt restructuring is not grouped with a consultation variant, so only this
                ' exact type reaches this branch.
                settings.CurrentProcedureName = "Реструктуризация долгов"
                ' This list holds both the Latin "a" and a Cyrillic "а" as separate codes.
                settings.implemented = New String() {"a", "t", "c", "d", "q", "r", "о", "п", "а", "b"}
                settings.actual = New String() {"a", "t", "f", "l", "B", "E", "c", "d", "q", "r", "1", "о", "п", "p", "з", "й", "I", "р", "с", "а", "ф", "s", "х", "ц", "b", "e", "у", "е", "ё", "ж"}
                settings.implemented_decision_type = New String() {"4", "8", "6", "22", "23", "17", "18", "21"}
                settings.actual_decision_type = New String() {"30", "31", "3", "4", "8", "6", "22", "23", "17", "12", "18", "20", "21"}
            Case Data.DBCommon.ManagerProcedureType.PropertySale
                ' Property sale is the only branch whose decision lists include "24", "25" and
                ' "19".
                settings.CurrentProcedureName = "Реализация имущества"
                settings.implemented = New String() {"a", "t", "c", "d", "q", "r", "b", "о", "п", "а"}
                settings.actual = New String() {"a", "t", "f", "l", "B", "E", "c", "d", "q", "r", "b", "e", "s", "у", "х", "p", "2", "о", "п", "з", "й", "I", "а", "ф", "ц", "1", "е", "ё", "ж"}
                settings.implemented_decision_type = New String() {"29", "4", "8", "6", "22", "23", "17", "24", "25", "19"}
                settings.actual_decision_type = New String() {"29", "30", "31", "3", "4", "8", "6", "22", "23", "17", "12", "24", "25", "19"}
            ' Other procedure types get a minimal list, with the same codes in implemented and
            ' actual. CurrentProcedureName is not assigned here, so it keeps whatever default
            ' EfrsbMessageTypeSettings gives it.
            Case Else
                settings.implemented = New String() {"a", "t", "c", "d", "q", "r", "о", "п"}
                settings.actual = New String() {"a", "t", "c", "d", "q", "r", "о", "п"}
                settings.implemented_decision_type = New String() {"4", "8", "6", "22", "23", "17"}
                settings.actual_decision_type = New String() {"4", "8", "6", "22", "23", "17"}
        End Select

        ' The caller assigns the returned settings to the chooser form before showing it.
        Return settings
    End Function

#End Region

End Class
End Namespace
