' Routes bankruptcy-registry message requests to the matching preparation screen, and starts the
' main menu's import, help, log and utility commands. RouteEfrsbMessage builds a routing key and
' calls IsMessageAllowed. Both of these methods and ValidateAndSendMessage read the same
' per-procedure settings from BuildMessageTypeSettings. Most commands first pass the same
' enterprise permission gate. They then run a dialog or import controller against the current
' procedure held in GARTAROState. After a successful result they call DoCommand("Refresh") so the
' main view shows the new data.
Imports GALRIRIX.GARTARO.Analytics
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Common.CS
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GARTARO.Common.CS
Imports GARTARO.Data.CS.ImportBankStatement.Forms
Imports GALRIRIX.GARTARO.Interop
Imports GALRIRIX.GARTARO.UIBase
Imports System.IO
Imports GARTARO.UserPermission
Imports GALRIRIX.KmImport
Namespace CreditorClaims
Partial Public Class MainMenuController
    Inherits GARTAROBaseController

    ''' <summary>
    ''' Запускает интерфейс, необходимый для выполнения заданного сообщения
    ''' </summary>
    Public Sub RouteEfrsbMessage(ByVal messageKey As gartaro.datamart.Efrsb_message_type, ByVal decisionKey As gartaro.datamart.Efrsb_decision_type)
        ' The decision id is added to the key only for message type "a", because that one type
        ' covers many court decisions. For example, db_value "a" with decision id 7 gives "a-7",
        ' and db_value "c" gives just "c". The Case labels below must match this key exactly,
        ' including letter case and alphabet, so "C" and "c" go to different screens.
        Dim MessageTypeKey As String = If(messageKey.db_value = "a", messageKey.db_value & "-" & decisionKey.id, messageKey.db_value)
        ' A message type that is not both implemented and actual for the procedure skips the
        ' dedicated screens. It goes to ValidateAndSendMessage instead, which can still warn the
        ' user and open the generic message flow.
        If IsMessageAllowed(messageKey, decisionKey) = True Then
            Select Case MessageTypeKey
                ' The five decision ids grouped here all open the same Fedresurs "introduction"
                ' menu. The string passed in selects that menu.
                Case "a-1", "a-7", "a-11", "a-18", "a-19"
                    SendFedresursMessage("Меню ЕФРСБ (Подача сообщения о введении)")
                Case "a-29"
                    SendExtensionMessage()
                Case "a-4"
                    SendStatementAuMessage()
                Case "a-6"
                    SendReleaseOrRemovalMessage()
                Case "a-22"
                    SendIllegalArbitrationManagerActionsMessage()
                Case "a-23"
                    SendArbitrationCollectionNotice()
                Case "c"
                    SendAssemblyMessage()
                Case "d"
                    SendAssemblyResult()
                Case "q"
                    SendCommitteeMessage()
                Case "r"
                    SendCommitteeResult()
                Case "о"
                    SendWorkerAssemblyMessage()
                Case "п"
                    SendWorkerAssemblyResultMessage()
                Case "6"
                    SendBuilderAssemblyMessage()
                Case "7"
                    SendBuilderAssemblyResultMessage()
                Case "а"
                    SendDeliberateBankruptcyMessage()
                Case "a-24"
                    SendExemptionRulesFailureMessage()
                Case "t"
                    ShowMessageHint()
                Case "a-17"
                    SendSatisfactionApplicationsMessage()
                Case "m"
                    SendPropertyInventoryResultMessage()
                Case "n"
                    SendAppraiserReportMessage()
                Case "b"
                    SendTradeMessage()
                Case "л"
                    SendDeclarationPersonSubsidiaryMessage()
                Case "м"
                    SendActPersonSubsidiaryMessage()
                Case "C"
                    SendCreditorChoiceRightMessage()
                Case "a-21"
                    SendCompletionOfProceduresMessage()
                Case "a-25", "a-28"
                    SendCompletionOfProceduresMessage()
                Case "a-8"
                    SendCompletionOfProceduresWithInvalidityMessage()
                ' The type is allowed but has no dedicated screen, so it falls back to the generic
                ' flow, the same as a disallowed type.
                Case Else
                    Me.ValidateAndSendMessage(messageKey, decisionKey)
            End Select
        Else
            Me.ValidateAndSendMessage(messageKey, decisionKey)
        End If
    End Sub

    ''' <summary>
    ''' Проверяет, подходит ли тип cообщения к текущей процедуре
    ''' </summary>
    Private Function IsMessageAllowed(ByVal messageKey As gartaro.datamart.Efrsb_message_type, ByVal decisionKey As gartaro.datamart.Efrsb_decision_type) As Boolean
        Dim res As Boolean
        ' Gets the lists of implemented and actual message types and decision types for the
        ' current procedure. These settings are rebuilt on every call.
        Dim allTypes = BuildMessageTypeSettings(GARTAROState.ProcedureID)
        ' For type "a", the decision id must also appear in both decision lists. Otherwise the
        ' code checks only the message type against the implemented and actual lists.
        If messageKey.db_value = "a" Then
            res = (allTypes.implemented.Contains(messageKey.db_value) = True) AndAlso
                (allTypes.implemented_decision_type.Contains(decisionKey.id) = True) AndAlso
                (allTypes.actual.Contains(messageKey.db_value) = True) AndAlso
                (allTypes.actual_decision_type.Contains(decisionKey.id) = True)
        Else
            res = (allTypes.implemented.Contains(messageKey.db_value) = True) AndAlso
                (allTypes.actual.Contains(messageKey.db_value) = True)
        End If
        Return res
    End Function

    ''' <summary>
    ''' Запускает интерфейс, для ввода сообщения, которое поддерживается системой
    ''' </summary>
    Public Sub ValidateAndSendMessage(ByVal messageKey As gartaro.datamart.Efrsb_message_type, ByVal decisionKey As gartaro.datamart.Efrsb_decision_type)
        ' Permission gate used by most commands in this class. It applies only in enterprise mode
        ' and requires the CommonEmployer.Create operation for the current user and project group.
        ' Without it, a warning is shown and nothing else runs. Outside enterprise mode the check
        ' is skipped.
        If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(CreditorClaims.GartaroState.CurrentUser, GARTAROState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Return
        End If

        Dim allTypes = BuildMessageTypeSettings(GARTAROState.ProcedureID)
        ' Unlike IsMessageAllowed, this checks only the "actual" lists and ignores "implemented".
        ' A type can pass here even though RouteEfrsbMessage found no screen for it.
        Dim isActualProcedureMessage As Boolean = If(messageKey.db_value = "a",
            (allTypes.actual.Contains(messageKey.db_value) = True) AndAlso
            (allTypes.actual_decision_type.Contains(decisionKey.id) = True),
        (allTypes.actual.Contains(messageKey.db_value) = True))

        Dim textLine1 As String = "Обращаем ваше внимание, что выбранный тип сообщения ""{0}"" не предусмотрен для процедуры ""{1}"". Пожалуйста убедитесь в правильности выбранного типа сообщения и при необходимости измените его."
        ' Label shown in the warning. For type "a" it adds the decision text after a colon, in the
        ' form "<type>: <decision>", so the user sees which decision was chosen.
        Dim mh As String = If(messageKey.db_value = "a", messageKey.Readable & ": " & decisionKey.text, messageKey.Readable)
        ' A type not provided for this procedure still gets through, but only after the user
        ' confirms a warning dialog. Cancel ends the method without sending statistics.
        If isActualProcedureMessage = False Then
            Dim unsupportedMessageTypeDialog As New FormCustomDialog("Помощник арбитражного управляющего",
                                                                     String.Format(textLine1, mh, allTypes.CurrentProcedureName),
                                                                     "Перейти к подготовке сообщения", "Отмена", Drawing.SystemIcons.Information, 530, , , True)

            unsupportedMessageTypeDialog.ShowDialog()
            If unsupportedMessageTypeDialog.CustomDialogResult = FormCustomDialog.CustomDialogResults.OK Then
                Call SendDatamartStatistic(Interop.Datamart.DMStatisticSections.sendMessageUnimplemented)
                ' Opens the generic message form for the current procedure. A missing decision is
                ' passed as an empty string instead of an id.
                Efir.DoEfirUnimplementedMessage(GARTAROState.MainForm, GARTAROState.ManProcId, Interop.Efir.Controller.ControllerEFRSB.GetMessageTypeFromForm(messageKey.db_value), If(decisionKey Is Nothing, String.Empty, decisionKey.id))
            End If
        Else
            ' The type is expected for this procedure, so the generic form opens directly, without
            ' the warning dialog.
            Call SendDatamartStatistic(Interop.Datamart.DMStatisticSections.sendMessageUnimplemented)
            Efir.DoEfirUnimplementedMessage(GARTAROState.MainForm, GARTAROState.ManProcId, Interop.Efir.Controller.ControllerEFRSB.GetMessageTypeFromForm(messageKey.db_value), If(decisionKey Is Nothing, String.Empty, decisionKey.id))
        End If
    End Sub

    ''' <summary>
    ''' Picks one of two statistic sections from the flag: SynchronizeRegion when it is True and
    ''' SynchronizeOthers when it is False.
    ''' </summary>
    Private Sub TrackStatisticFlag(synchronizable As Boolean)
        If synchronizable Then
            Call Me.SendDatamartStatistic(Interop.Datamart.DMStatisticSections.SynchronizeRegion)
        Else
            Call Me.SendDatamartStatistic(Interop.Datamart.DMStatisticSections.SynchronizeOthers)
        End If
    End Sub

    Public Sub ImportInventoryData()
        If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(CreditorClaims.GartaroState.CurrentUser, GARTAROState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Return
        End If

        Dim dialog As New FormImportKM(GARTAROState.ManProcId)
        ' Any result except Cancel continues the import, not only OK.
        If dialog.ShowDialog(CType(GARTAROState.View, Form)) <> Windows.Forms.DialogResult.Cancel Then
            ' File name, import type and target group are read before the dialog is disposed. The
            ' import controller receives these copies, not the form.
            Dim selectfilename As String = dialog.SelectFileName
            Dim selecttypekm As typeKM = dialog.TypeKmForImport
            Dim selectitemgroup As ItemGroupDS.ItemGroupRow = dialog.SelectItemAssistantGroup
            dialog.Hide()
            dialog.Dispose()

            ' The import controller is disposed in Finally, so it is released even when
            ' StartImport throws.
            Dim Controller As New ImportController(GARTAROState.ManProcId)
            Try
                Controller.StartImport(selectfilename, selecttypekm, selectitemgroup)
                ' A progress form is shown only while the controller reports the import as still
                ' running. An import that ends inside StartImport goes straight to the log view.
                If Controller.ProcArgs.State = GALRIRIX.Common.Sys.State.InProgress Then
                    Dim fp As New FormProgress("Импорт данных инвентаризации.", Controller)
                    fp.ShowDialog()
                    fp.Dispose()
                End If
            Finally
                Controller.Dispose()
            End Try

            ' Opens the log file named by the controller so the user can see what was imported.
            Dim dialogView As New FormViewLog("Импорт конкурсной массы из 1С.Предприятие", Controller.LogFileName, True)
            dialogView.ShowDialog(CType(GARTAROState.View, Form))

            DoCommand("Refresh")
        End If
    End Sub

    Public Sub ImportCreditors()
        If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(CreditorClaims.GartaroState.CurrentUser, GARTAROState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Return
        End If

        ' License state decides whether the import may go ahead. Read-only shows a notice and
        ' stops. Warning shows the configured message but still continues. Any other state
        ' continues without a message.
        Select Case LicenseChecker.IsProcedureChanged(GARTAROState.ManProcId)
            Case ValidationState.ReadOnlyState
                ReadOnlyMessageForm.ShowOwned(GARTAROState.MainForm)
                Exit Sub
            Case ValidationState.WarningState
                Alert.Warning(GARTAROState.MainForm, Settings.Instance.ProcedureWarningOnlyMessage)
        End Select

        Dim dialog As New FormCreditorImport
        ' The log is shown only when the import dialog returns OK.
        If dialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Dim dialogView As New FormViewLog("Импорт кредиторов из MS Excel", dialog.LogFileName, True)
            dialogView.ShowDialog()
        End If
        ' The refresh runs whatever the dialog returned, including cancel.
        DoCommand("Refresh")

    End Sub

    ''' <summary>
    ''' Импорт оборотно-сальдовой ведомости и привязвка кодов лицевых счетов к очерёдности удовлетворения требований кредиторов в деле о банкротстве
    ''' </summary>
    Private Sub ImportAccountTransactions()
        If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(CreditorClaims.GartaroState.CurrentUser, GARTAROState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Return
        End If

        Dim Controller As New ImportAccountTransactions(GARTAROState.MainForm)
        ' The controller runs its own dialog and import for the current procedure. Its result
        ' decides whether statistics are sent and the view refreshed.
        Dim DR As DialogResult = Controller.Import(GARTAROState.ManProcId)
        If DR = Windows.Forms.DialogResult.OK Then
            Call SendDatamartStatistic(Interop.Datamart.DMStatisticSections.ImportTypeA7)
            DoCommand("Refresh")
        End If
    End Sub

    ''' <summary>
    ''' Импорт выписки из банка
    ''' </summary>
    Private Sub ImportBankStatement()
        If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(CreditorClaims.GartaroState.CurrentUser, GARTAROState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Return
        End If

        ' Bank statements need at least one open debtor account with an assigned purpose. With
        ' none, the method explains how to create one and stops before any dialog opens.
        If DeptorAccountBO.GetNotClosedWithAppointByAccountGroupAndManprocId(GARTAROState.ManProcId).DeptorAccount.Count = 0 Then
            Alert.Warning(Nothing, "Для импорта банковских выписок необходимо создать счёт должника с назначением ""Основной"", ""Для задатков"" или ""Залоговый""." & vbCrLf & vbCrLf & "Счёт можно создать на форме ""Свойства должника"", на вкладке ""Счета""." & vbCrLf & vbCrLf & "Помимо этого необходимо наличие соответствующих учётных групп ""Основной"", ""Залоговый"", ""Задатки"".")
            Exit Sub
        End If

        ' The bridge object is passed into the loading form together with the user id, procedure
        ' id and database connection.
        Dim Bridge As New BankStatementBridge
        ' The "open" statistic is sent before the dialog, so it is counted even if the user
        ' cancels. The matching "OK" statistic is sent only on success.
        SendDatamartStatistic(Interop.Datamart.DMStatisticSections.ImportBankStatementOpen)
        Dim dialog As New FormLoadingBankStatement(CreditorClaims.GartaroState.CurrentUser.Id, GARTAROState.ManProcId, DB.g_Connection, Bridge)
        dialog.StartPosition = FormStartPosition.CenterParent

        Dim actionName = "Импорт банковской выписки"
        ' Records a screen view for the bank-statement import under the action name above.
        Dim controllerGA = New GoogleAnalytics
        controllerGA.SendScreen(actionName)

        If dialog.ShowDialog(GARTAROState.MainForm) = Windows.Forms.DialogResult.OK Then
            SendDatamartStatistic(Interop.Datamart.DMStatisticSections.ImportBankStatementOK)
            DoCommand("Refresh")
        End If
    End Sub

    ''' <summary>
    ''' импорт контрагентов из Excel
    ''' </summary>
    Private Sub ImportContacts()
        If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(CreditorClaims.GartaroState.CurrentUser, GARTAROState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Return
        End If

        ' Same pattern as the other controller-based imports, but no statistic is sent for
        ' contacts.
        Dim Controller As New ImportContacts(GARTAROState.MainForm)
        Dim DR As DialogResult = Controller.Import(GARTAROState.ManProcId)
        If DR = Windows.Forms.DialogResult.OK Then
            DoCommand("Refresh")
        End If
    End Sub

    ''' <summary>
    ''' импорт объектов конкурсной массы
    ''' </summary>
    Private Sub ImportObjectsFromKm()
        If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(CreditorClaims.GartaroState.CurrentUser, GARTAROState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Return
        End If

        ' The statistic goes through the shared base-controller instance cast to
        ' MainMenuController. The cast throws InvalidCastException if that instance is of another
        ' type.
        Call DirectCast(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(Interop.Datamart.DMStatisticSections.ImportKmObjectsOpen)

        Dim Controller As New ImportObjectsKM(GARTAROState.MainForm)
        Dim DR As DialogResult = Controller.Import(GARTAROState.ManProcId)
        If DR = Windows.Forms.DialogResult.OK Then
            DoCommand("Refresh")
        End If
    End Sub

    ''' <summary>
    ''' импорт задолженностей налоговой инспекции
    ''' </summary>
    Private Sub ImportNds()
        If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(CreditorClaims.GartaroState.CurrentUser, GARTAROState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Return
        End If

        ' The open-statistic for the tax-debt import is sent before the dialog, so cancelled
        ' imports are counted too.
        Call DirectCast(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(Interop.Datamart.DMStatisticSections.ImportNdsOpen)


        Dim Controller As New ImportNDS(GARTAROState.MainForm)
        Dim DR As DialogResult = Controller.Import(GARTAROState.ManProcId)
        If DR = Windows.Forms.DialogResult.OK Then
            DoCommand("Refresh")
        End If
    End Sub

    ''' <summary>
    ''' импорт задолженностей ФСС, ПФР, ФОМС
    ''' </summary>
    Private Sub ImportCash()
        If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(CreditorClaims.GartaroState.CurrentUser, GARTAROState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Return
        End If


        ' Opening this import is counted before the user makes any choice.
        Call DirectCast(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(Interop.Datamart.DMStatisticSections.ImportCashOpen)

        Dim Controller As New ImportCash(GARTAROState.MainForm)
        Dim DR As DialogResult = Controller.Import(GARTAROState.ManProcId)
        If DR = Windows.Forms.DialogResult.OK Then
            DoCommand("Refresh")
        End If
    End Sub

    ''' <summary>
    ''' Импорт дебиторской задолженности должника
    ''' </summary>
    Private Sub ImportDeptorsDebt()
        If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(CreditorClaims.GartaroState.CurrentUser, GARTAROState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Return
        End If


        ' Counted on open, the same as the other debt imports. A refresh follows only when the
        ' controller returns OK.
        Call DirectCast(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(Interop.Datamart.DMStatisticSections.ImportDeptorsDebtOpen)

        Dim Controller As New ImportDeptorsDebt(GARTAROState.MainForm)
        Dim DR As DialogResult = Controller.Import(GARTAROState.ManProcId)
        If DR = Windows.Forms.DialogResult.OK Then
            DoCommand("Refresh")
        End If
    End Sub

    ''' <summary>
    ''' пустая процедура, которая ничего не делает
    ''' </summary>
    Private Sub PlaceholderAction()

    End Sub

    ''' <summary>
    ''' Импорт процедуры
    ''' </summary>
    Public Sub OpenProcedureImport()
        If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(CreditorClaims.GartaroState.CurrentUser, GARTAROState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Return
        End If

        ' When no manager is selected and exactly one manager exists in the database, that manager
        ' is chosen automatically. With zero or several managers, the ID stays empty.
        If CreditorClaims.GartaroState.Manager_ID = Guid.Empty AndAlso ManagerBO.GetAll().Manager.Count = 1 Then
            CreditorClaims.GartaroState.Manager_ID = ManagerBO.GetAll().Manager(0).manager_id
        End If

        Dim man As ManagerDS = ManagerBO.GetById(CreditorClaims.GartaroState.Manager_ID)
        ' When the selected manager is not found, for example because the ID is still empty, the
        ' method does nothing at all.
        If man.Manager.Count > 0 Then
            ' The full name is built as "last first middle" and passed to the import form for
            ' display.
            Dim ArbitrManagerName As String = String.Format("{0} {1} {2}", man.Manager.Item(0).lastname, man.Manager.Item(0).firstname, man.Manager.Item(0).middlename)
            Dim ImportProcedure As New FormImportProcedure(ProductInfo.ProductRelease, GARTAROState.DebtorID, CreditorClaims.GartaroState.Manager_ID, CreditorClaims.GartaroState.DBMasterVersion.Version.ToString, ArbitrManagerName)
            ImportProcedure.ShowDialog()
            ' The form's ImportProcedure property is set only after an import, so Nothing here
            ' means the user closed the form without importing.
            If ImportProcedure.ImportProcedure IsNot Nothing Then
                ' Switches the application to the imported procedure first. The license read-only
                ' state is then set up for that procedure's IDs.
                SwitchManagerProcedure(ImportProcedure.ImportProcedure.ManagerID, ImportProcedure.ImportProcedure.DeptorID, ImportProcedure.ImportProcedure.ProcedureID)
                Call LicenseChecker.ReadOnlyInitialize(ImportProcedure.ImportProcedure.ManagerID, ImportProcedure.ImportProcedure.ManProcID)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Открыть рабочую папку должника в проводнике
    ''' </summary>
    Public Sub OpenProcedureFolder()
        ' Both empty branches make the method do nothing, with no message, when no debtor is
        ' loaded or when the manager, procedure and debtor triple has no record.
        If String.IsNullOrEmpty(GARTAROState.DebtorName) Then
        Else
            If ManagerProcedureBO.GetById(CreditorClaims.GartaroState.Manager_ID, GARTAROState.ProcedureID, GARTAROState.DebtorID).ManagerProcedure.Count <= 0 Then
            Else
                Dim workFolderPath As String = FileStorageBO.GetProcedureFolderPath(CreditorClaims.GartaroState.Manager_ID, GARTAROState.DebtorID, GARTAROState.ProcedureID)
                ' The procedure folder is created on demand so Explorer always has an existing
                ' path to open.
                If Not Directory.Exists(workFolderPath) Then Directory.CreateDirectory(workFolderPath)
                ' The path is wrapped in quotes so folders with spaces reach Explorer as a single
                ' argument.
                Process.Start("EXPLORER.EXE", "/e, """ & workFolderPath & """")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Показывает нормативную базу
    ''' </summary>
    Public Sub ShowLegalBase()
        ' Trial configurations get the support-required form instead of the normative base. The
        ' Using block disposes that form after the modal dialog closes.
        If StartupModule.PendingConfig.IsTrial Then
            Dim loginForm As New SupportRequiredForm
            Using (loginForm)
                loginForm.Text = "Помощник арбитражного управляющего — Нормативная база"
                loginForm.StartPosition = FormStartPosition.CenterParent
                loginForm.ShowDialog(GARTAROState.MainForm)
            End Using
        Else
            SendDatamartStatistic(Interop.Datamart.DMStatisticSections.AboutLawNormativeBase)
            ' The help system opens the document base at entry 1001.
            HelpSystem.ShowDocBase(1001)
        End If
    End Sub

    Public Sub OpenSecondaryWindow()
        Dim View As New ReportForm
        ' Opened without a modal loop, so the menu stays usable while the report window is open.
        View.Show()
    End Sub

    ''' <summary>
    ''' Запуск калькулятора
    ''' </summary>
    Public Sub LaunchCalculator()
        Try
            ' Any exception from starting the calculator is caught and ignored, so the user gets
            ' no message if it fails.
            Shell("calc.exe", AppWinStyle.MaximizedFocus)
        Catch ex As Exception
        End Try
    End Sub

    Public Sub ShowAuxiliaryDialog()
        Dim View As New LicenceManagerForm
        View.ShowDialog()
    End Sub

    Public Sub ShowAdditionManagerDialog()
        ' The search form opens on its AdditionManager page, with False passed as the second
        ' constructor argument.
        Dim dialog As New ManagerSearchForm2(ManagerSearchForm2.SearchPage.AdditionManager, False)
        dialog.ShowDialog()
    End Sub

    Public Sub OpenFileWithShell()
        ShellHelper.GetShellTarget()
        ' Passes the target returned by ShellHelper to ShellExecute.
        WinAPIWrapper.ShellExecute(ShellHelper.GetShellTarget())
    End Sub

    Public Sub ShowElaDialog()
        ' Runs the updater with the update manager's download path, using the main form as owner.
        UpdateManager.GetInstance().RunUpdater(UpdateManager.GetInstance().DownloadPath, GARTAROState.MainForm)
    End Sub

    Public Sub RunDefaultL6Action()
        SectionNavigator.Instance.ShowDetailWindow()
    End Sub

    Public Sub RunAlternateL6Action()
        SectionNavigator.Instance.ShowListWindow()
    End Sub

    Public Sub ShowSecondaryDialog()
        Dim View As New AboutForm
        View.ShowDialog(GARTAROState.MainForm)
    End Sub

    ''' <summary>
    ''' Показывает оглавление справки
    ''' </summary>
    Public Sub ShowHelpContents()
        ' Uses the same trial gate and the same title as ShowLegalBase. Outside trial it also
        ' records the AboutLawNormativeBase statistic, but opens the help table of contents
        ' instead of a specific entry.
        If StartupModule.PendingConfig.IsTrial Then
            Dim loginForm As New SupportRequiredForm
            Using (loginForm)
                loginForm.Text = "Помощник арбитражного управляющего — Нормативная база"
                loginForm.StartPosition = FormStartPosition.CenterParent
                loginForm.ShowDialog(GARTAROState.MainForm)
            End Using
        Else
            SendDatamartStatistic(Interop.Datamart.DMStatisticSections.AboutLawNormativeBase)
            HelpSystem.ShowDocBase(HelpNavigator.TableOfContents)
        End If
    End Sub

    ''' <summary>
    ''' Отправка письма разработчикам
    ''' </summary>
    Public Sub SendSupportEmail()
        Try
            ' Builds a mailto link from the configured support address, with a fixed subject
            ' query. The default mail handler opens it, and any failure is shown as an error
            ' alert.
            WinAPIWrapper.ShellExecute("mailto:" + Settings.Instance.SupportEmail + "?subject=[Помощник арбитражного управляющего]")
        Catch ex As Exception
            Alert.Error("Error", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Просмотр протокола
    ''' </summary>
    Public Sub OpenProtocolLog()
        Try
            ' The log path is a fixed subfolder of the roaming application data folder, ending in
            ' gartaro.log.
            Dim amalogpath As String = System.IO.Path.Combine(System.IO.Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData), "EvvoTo\GARTARO"), "gartaro.log")

            ' The file is checked first so that a missing log gives a warning instead of an empty
            ' Notepad window. The quotes keep a path with spaces as one argument.
            If File.Exists(amalogpath) Then
                Shell("notepad.exe """ & amalogpath & """", AppWinStyle.NormalFocus)
            Else
                Alert.Warning(GARTAROState.MainForm, "Файл протокола отсутствует.")
            End If
        Catch ex As Exception
            Alert.Error("Error", ex)
        End Try
    End Sub

End Class
End Namespace
