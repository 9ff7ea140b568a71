' Routes every menu and toolbar command string of the main window to a handler, then keeps the
' task-list panel and the browser-based pages in step with that routing. DoCommand is the single
' entry point: it shows a wait cursor, drops commands that EnabledCommand rejects, dispatches the
' rest through one Select Case, and hands any unknown string to the base controller. Any exception
' from a handler or from the base is caught and shown in an error box, and the cursor is restored
' in every case. The task-panel handlers keep the persisted AShowManagerTaskPanel setting in line
' with what the main form shows. The internet helpers build datamart addresses, add an auth
' argument when one can be built, and open them through the shell, falling back to Internet
' Explorer.
Imports GALRIRIX.GARTARO.Analytics
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.UIBase
Imports GARTARO.Common.CS
Imports GARTARO.Data.CS.UserPermission

Namespace CreditorClaims
Partial Public Class MainMenuController
    Inherits GARTAROBaseController

    ''' <summary>
    ''' Выполнение команды
    ''' </summary>
    ''' <param name="command">Команда</param>
    Public Overrides Sub DoCommand(ByVal command As String)
        ' The wait cursor is set before the Try, so the Finally block resets it on every path: a
        ' normal return, the early Exit Sub for a disabled command, or an exception.
        GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
        Try
            ' Commands that EnabledCommand rejects are ignored without any message. Because Exit
            ' Sub is inside the Try, the Finally block still restores the default cursor.
            If EnabledCommand(command) = False Then
                Exit Sub
            End If
            ' The first Case whose value equals the command wins. A string that no Case matches,
            ' including any that a later constant duplicates, falls through to Case Else and is
            ' handled by the base controller.
            Select Case command
                Case "RefreshProcedureList"
                    ReloadProcedureList()
                Case "FillProcedureList"
                    RebuildProcedureList()
                Case "FillManagerProperties"
                    ReloadManagerSelection()
                Case "ProcedureChanging"
                    RefreshMainViews()
                Case "SelectProcedureFromRegistry"
                    RestoreLastSelection()
                Case "SelectProcedureFromState"
                    ApplyCurrentSelection()
                ' Both the initial build and any later rebuild of the section menu go through the
                ' same handler. That handler therefore has to work whether or not the menu already
                ' exists.
                Case "CreateSectionMenu", "UpdateSectionMenu"
                    ApplyManagerMenu()
                Case "UpdateActionMenu"
                    ApplyActionMenu()
                Case "CheckProxy"
                    LoadProxySettingsAsync()
                ' Sent after each switch of section (and by the section controllers, which hand it on here):
                ' the main window's toolbar and menu follow the section opened.
                Case "StateChanged"
                    ' The toolbar is refreshed before the menu's enabled state is recalculated, so
                    ' both reflect the section that has just been opened.
                    GARTAROState.MainForm.RefreshToolbar()
                    GARTAROState.MainForm.UpdateMenuEnabledState()

                ' The left-panel commands only enable or disable the main form here. No panel is
                ' addressed directly in this method.
                Case "ShowLeftPanel"
                    EnableMainForm()
                Case "HideLeftPanel"
                    DisableMainForm()

                Case "ActionSection"
                    OpenActionSection()
                Case "ActionNameSection"
                    OpenActionNameSection()
                Case "ActionGroupSection"
                    OpenActionGroupSection()

                Case "ContactSection"
                    OpenContactSection()
                Case "ContactSectionByType"
                    OpenContactSectionByType()
                Case "ContactSectionByProcedure"
                    OpenContactSectionByProcedure()

                Case "RegistrySection"
                    OpenRegistrySection()
                Case "RegistryClaimSection"
                    OpenRegistryClaimSection()
                Case "RegistryCreditorSection"
                    OpenRegistryCreditorSection()

                Case "RegistryCurSection"
                    OpenRegistryCurSection()
                Case "RegistryClaimCurSection"
                    OpenRegistryClaimCurSection()
                Case "RegistryCreditorCurSection"
                    OpenRegistryCreditorCurSection()

                Case "RegistryBuildingsSection"
                    OpenRegistryBuildingsSection()
                Case "RegistryObjectBuildingsSection"
                    OpenRegistryObjectBuildingsSection()
                Case "RegistryClaimBuildingsSection"
                    OpenRegistryClaimBuildingsSection()
                Case "RegistryCreditorBuildingsSection"
                    OpenRegistryCreditorBuildingsSection()

                Case "MailSection"
                    OpenMailSection()
                Case "MailInSection"
                    OpenMailInSection()
                Case "MailOutSection"
                    OpenMailOutSection()
                Case "MailRegistrySection"
                    OpenMailRegistrySection()
                Case "MailAgreementSection"
                    OpenMailAgreementSection()
                Case "MailOrderSection"
                    OpenMailOrderSection()
                Case "MailOtherSection"
                    OpenMailOtherSection()

                Case "MassaSection"
                    OpenMassaSection()

                Case "AssemblySection"
                    OpenAssemblySection()
                Case "AssemblyCreditorSection"
                    OpenAssemblyCreditorSection()
                Case "AssemblyCommitteeCreditorSection"
                    OpenAssemblyCommitteeCreditorSection()
                Case "AssemblyWorkerSection"
                    OpenAssemblyWorkerSection()
                Case "AssemblyDevelopers"
                    OpenAssemblyDevelopersSection()

                Case "PersonalItemList"
                    OpenPersonalItemList()

                Case "Auction"
                    OpenAuctionSection()

                Case "Scheduller"
                    OpenSchedulerSection()

                Case "MassaAllSectionByGroup"
                    OpenMassaAllByGroupSection()
                Case "MassaAllSectionByList"
                    OpenMassaAllByListSection()
                Case "MassaDeptorsPropertySection"
                    OpenMassaDeptorsPropertySection()
                Case "FASection"
                    OpenFaSection()
                Case "AccountingSection"
                    OpenAccountingSection()
                Case "AccountingAllSection"
                    OpenAccountingAllSection()
                Case "AccountingIncomeSection"
                    OpenAccountingIncomeSection()
                Case "AccountingOutcomeSection"
                    OpenAccountingOutcomeSection()
                Case "AccountingSummarySection"
                    OpenAccountingSummarySection()
                Case "CashOperationsSection"
                    OpenCashOperationsSection()

                Case "AnalyticsSection"
                    OpenAnalyticsSection()
                Case "AnalyticsCardIndex"
                    OpenAnalyticsCardIndex()
                Case "AnalyticsRequestHistory"
                    OpenAnalyticsRequestHistory()
                Case "AnalyticsRequestHistoryWEB"
                    OpenAnalyticsRequestHistoryWeb()
                Case "AnalyticsProfile"
                    OpenAnalyticsProfile()

                ' Exit closes the main form with an OK result, while logout goes through a
                ' confirmation step first.
                Case "FileExit"
                    CloseMainFormOk()
                Case "FileLogout"
                    ConfirmRelogin()
                Case "FileDbAdmin"
                    ' Both database-admin commands restart the application in settings mode. The
                    ' flag is False for plain admin and True for the maintenance variant.
                    RestartInSettingsMode(False)
                Case "FileDbAdminMaintenance"
                    RestartInSettingsMode(True)

                Case "ManagerSettings"
                    EditManager()

                Case "ServiceShowTaskListPanel"
                    ServiceShowTaskListPanel()
                Case "CollapseManagerTaskListPanel"
                    CollapseManagerTaskListPanel()
                Case "ServiceCloseManagerTaskPanel"
                    ServiceCloseManagerTaskPanel()
                Case "ServiceCloseManagerTaskPropsPanel"
                    ServiceCloseManagerTaskPropsPanel()
                Case "ServiceUpdateManagerTaskPanel"
                    ServiceUpdateManagerTaskPanel()
                Case "ExpandManagerTaskListPanel"
                    ExpandManagerTaskListPanel()

                ' String literals and shared command constants are mixed in this Select. If a
                ' constant's value ever equals a literal above it, the earlier Case takes that
                ' command.
                Case AppCommands.User.ShowAll
                    ManageUsers()
                Case "ServiceReplica"
                    CreateOfflineDatabase()
                ' Two merge entries exist: ServiceMergeReplica asks for confirmation first,
                ' whereas ServiceMergeReplica2 starts the sync directly.
                Case "ServiceMergeReplica"
                    ConfirmSync()
                Case "ServiceMergeReplica2"
                    StartSync()

                Case "ServiceResetReplica"
                    RunSync()

                Case "ServiceUserPasswd"
                    ShowUserProfile()
                Case "ServiceParams"
                    OpenReportSelection()
                Case "ServiceLookups"
                    OpenReportsForm()
                Case "ServiceLivingWage"
                    ServiceLivingWage()
                Case "OpenDatamartConsents"
                    OpenDatamartAppointments()
                Case "OpenDatamartRegPetition"
                    OpenDatamartRegAppointments()
                Case "ServiceExportContact"
                    ExportContacts()
                Case "ServiceExportProcedure"
                    ExportProcedure()
                Case "ServicePrepareReport"
                    PrepareReport()
                Case "ServiceExportToAuction"
                    ExportToAuction()
                Case "ServiceImportFromAuction"
                    ImportFromAuction()
                ' ImportInventoryData is also reached through the standard-forms import constant
                ' further down, so both commands share one behaviour.
                Case "ServiceImportAssets"
                    ImportInventoryData()
                ' ImportCreditors is likewise shared with the standard-forms creditors import
                ' constant below.
                Case "ServiceImportCreditorExcel"
                    ImportCreditors()
                Case "ServiceFileExplorer"
                    OpenProcedureFolder()
                Case "ServiceStatute"
                    ShowLegalBase()
                Case "ServiceCalendar"
                    OpenSecondaryWindow()
                Case "ServiceCalculator"
                    LaunchCalculator()
                Case "ServiceLicenceManager"
                    ShowAuxiliaryDialog()
                Case "AdditionManager"
                    ShowAdditionManagerDialog()

                Case "BlockingWorkplace"
                    RunKvgAction()
                Case "RunLastAvailableUpdate"
                    ShowElaDialog()

                Case "GoToVote"
                    OpenFileWithShell()

                Case AppCommands.Service.FormTemplate
                    RunDefaultL6Action()
                Case AppCommands.Service.ActionTemplate
                    RunAlternateL6Action()

                Case AppCommands.Manager.ShowAll
                    OpenMenuDefault()
                Case AppCommands.Manager.Create
                    OpenMenuArbitr()

                Case AppCommands.UserRole.ShowAll
                    ShowUserRoleHelp()

                Case "AccountTransaction1CImport"
                    ImportCashFrom1C()
                Case "Contact1CImport"
                    ImportContactsFrom1C()
                Case "ServiceBankruptcyPetitionPhysical"
                    OpenBankruptcyPetitionPhysical()

                Case "ServiceEfirLogin"
                    OpenEfirAccount()
                Case "ServiceEfirAssembly"
                    SendAssemblyMessage()
                Case "ServiceFedresursArbitralDecree"
                    ' The usage statistic is sent before the message dialog opens, so it is
                    ' recorded even if sending the message later fails. The string passed next is
                    ' the label under which that message dialog is opened.
                    SendDatamartStatistic(Interop.Datamart.DMStatisticSections.FedresursArbitralDecree)
                    SendFedresursMessage("Меню ЕФРСБ (Подача сообщения о введении)")
                Case "ServiceEfirNewMessage"
                    SendEfirMessage()
                Case "ServiceEfirNewDeptor"
                    CreateNewDebtor()
                Case "ServiceEfirAssemblyResult"
                    SendAssemblyResult()
                Case "ServiceEfirCommAssembly"
                    SendCommitteeMessage()
                Case "ServiceEfirCommAssemblyResult"
                    SendCommitteeResult()
                Case "ServiceEfirWorkerAssembly"
                    SendWorkerAssemblyMessage()
                Case "ServiceEfirWorkerAssemblyResult"
                    SendWorkerAssemblyResultMessage()
                Case "ServiceEfirBuilderAssembly"
                    SendBuilderAssemblyMessage()
                Case "ServiceEfirBuilderAssemblyResult"
                    SendBuilderAssemblyResultMessage()
                Case "ServiceEfirProcedureExtension"
                    SendExtensionMessage()
                Case "ServiceEfirNewTradeMessage"
                    SendTradeMessage()
                Case "ServiceEfirReceivingDemand"
                    ShowMessageHint()
                Case "ServiceEfirStatementAU"
                    SendStatementAuMessage()
                Case "ServiceEfirAppraiserReport"
                    SendAppraiserReportMessage()
                Case "ServiceEfirDeliberateBankruptcy"
                    SendDeliberateBankruptcyMessage()
                Case "ServiceEfirFailureToApplyRulesOnExemption"
                    SendExemptionRulesFailureMessage()
                Case "ServiceEfirDeclarationPersonSubsidiary"
                    SendDeclarationPersonSubsidiaryMessage()
                Case "ServiceEfirActPersonSubsidiary"
                    SendActPersonSubsidiaryMessage()
                Case "ServiceSatisfactionApplications"
                    SendSatisfactionApplicationsMessage()
                Case "ServiceEfirCreditorChoiceRightSubsidiary"
                    SendCreditorChoiceRightMessage()
                Case "ServiceEfirPropertyInventoryResult"
                    SendPropertyInventoryResultMessage()
                Case "ServiceEfirCompletionOfProcedures"
                    SendCompletionOfProceduresMessage()
                Case "ServiceEfirOnTerminationOfProceedings"
                    SendCompletionOfProceduresWithInvalidityMessage()
                Case "NoticeOfCollectionFromArbitrManager"
                    SendArbitrationCollectionNotice()
                Case "ServiceIllegalActions"
                    SendIllegalArbitrationManagerActionsMessage()
                Case "ServiceEfirAboutLiberationAU"
                    SendReleaseOrRemovalMessage()
                Case "ServiceEFRSBFinalReport"
                    OpenFinalReportDialog()
                Case "ServiceEfirList"
                    ShowEfrsbMessagesDialog()
                Case "ServiceEfirNewMessageBySearch"
                    ShowMessageTypeChooser()
                Case "ServiceArbitrActOfWebsite"
                    OpenVerdictPage()
                Case "ServiceCourtDocuments"
                    OpenProcedureForm()

                Case "CommunityJoinToClubAU"
                    OpenCreditorsList()
                Case "CommunityOpenClubAU"
                    OpenClubAuSite()
                Case "CommunityOpenGARTAROForum"
                    OpenInstructionUrl26()
                Case "CommunityOpenMessengerClubAU"
                    OpenClubAuChat()

                Case "OpenDatamart"
                    OpenDatamart()
                Case "OpenDeals"
                    OpenDeals()

                Case "ImportBankStatement"
                    ImportBankStatement()

                ' The universal Excel imports are matched on the shared AppMenuCommands constants
                ' rather than on literals, so the menu and this dispatcher must use the same
                ' constants.
                Case AppMenuCommands.Import.UniversalFromExcel.MassaObject
                    ImportObjectsFromKm()
                Case AppMenuCommands.Import.UniversalFromExcel.MassaNDS
                    ImportNds()
                Case AppMenuCommands.Import.UniversalFromExcel.MassaCash
                    ImportCash()
                Case AppMenuCommands.Import.UniversalFromExcel.MassaDeptorsDebt
                    ImportDeptorsDebt()
                Case AppMenuCommands.Import.UniversalFromExcel.Contacts
                    ImportContacts()
                Case AppMenuCommands.Import.UniversalFromExcel.IncomeOutcome
                    ImportAccountTransactions()
                Case AppMenuCommands.Import.StandartForms.MassaObject
                    ImportInventoryData()
                Case AppMenuCommands.Import.StandartForms.Creditors
                    ImportCreditors()
                Case AppMenuCommands.Import.Procedure
                    OpenProcedureImport()

                Case "ShowManagerReportPreviewCommand"
                    PlaceholderAction()

                Case "Km1CImport"
                    ImportBankruptcyEstateFrom1C()

                Case "HelpAbout"
                    ShowSecondaryDialog()
                Case "HelpDocBase"
                    ShowHelpContents()
                Case "HelpMailFeedback"
                    SendSupportEmail()
                Case "HelpShowLog"
                    OpenProtocolLog()
                Case "HelpForumAsk"
                    OpenInstructionUrl25()
                Case "HelpForumFind"
                    OpenInstructionUrl24()
                Case "HelpForumVisit"
                    OpenInstructionUrl23()
                Case "HelpDocumentation"
                    OpenInstructionUrl21()

                Case "ActionLog"
                    ShowUserDialog()
                Case "RegistryMailIn"
                    ShowManagerProcedureDialog()

                Case "RegistryAccountTransactionOutcome"
                    ' The four account-transaction commands share one dialog opener and differ
                    ' only in their three flags. The plain outcome command passes all False, and
                    ' each of the other three sets exactly one flag: post, EFRSB or Kommersant, in
                    ' that order.
                    OpenAccountDialogIfNeeded(False, False, False)
                Case "RegistryAccountTransactionPostOutcome"
                    OpenAccountDialogIfNeeded(True, False, False)
                Case "RegistryAccountTransactionEfrsbOutcome"
                    OpenAccountDialogIfNeeded(False, True, False)
                Case "RegistryAccountTransactionKommersantOutcome"
                    OpenAccountDialogIfNeeded(False, False, True)
                Case "InstallWordAddin"
                    CheckAndRefreshMainFormA()
                Case "UninstallWordAddin"
                    CheckAndRefreshMainFormB()
                Case "SignDigitalSignature"
                    OpenDigitalSignatureManager()

                Case AppCommands.ProjectGroup.ShowAll
                    ShowProjectGroupList()

                ' Unknown commands are passed to the base controller while still inside the Try.
                ' Its failures are therefore also shown in the error box, and the cursor reset
                ' still applies.
                Case Else
                    MyBase.DoCommand(command)
            End Select

        Catch ex As Exception
            Alert.ShowErrorBox(ex)
        Finally
            GAppContext.Instance.MainForm.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' A new permission controller is built on the shared connection each time the role help is
    ''' requested; no instance is kept between calls.
    ''' </summary>
    Private Sub ShowUserRoleHelp()
        Dim permissionController = New UserPermissionController(DB.g_Connection)
        permissionController.ShowRoleHelp()
    End Sub

#Region "Frame menu"

#Region "ManagerTask"

    ''' <summary>
    ''' Expanding only changes the panel's layout on the main form. The AShowManagerTaskPanel
    ''' setting is left as it is.
    ''' </summary>
    Private Sub ExpandManagerTaskListPanel()
        GARTAROState.MainForm.ExpandManagerTaskPanel()
    End Sub

    ''' <summary>
    ''' Collapsing acts only while the task panel is open. The show flag is cleared before the form
    ''' collapses the panel, so the saved setting matches what is shown; when the panel is already
    ''' closed, nothing changes.
    ''' </summary>
    Private Sub CollapseManagerTaskListPanel()
        If Settings.Instance.AManagerTaskOpened Then
            Settings.Instance.AShowManagerTaskPanel = False
            GARTAROState.MainForm.CollapseManagerTaskPanel()
        End If

    End Sub

    ''' <summary>
    ''' This mirrors the collapse handler: it acts only when the panel is not open, sets the show
    ''' flag to True and then shows the panel, so repeating the command has no effect.
    ''' </summary>
    Private Sub ServiceShowTaskListPanel()
        If Not Settings.Instance.AManagerTaskOpened Then
            Settings.Instance.AShowManagerTaskPanel = True
            GARTAROState.MainForm.ShowManagerTaskPanel()
        End If
    End Sub

    ''' <summary>
    ''' Closing is unconditional, unlike show and collapse. It always clears the show flag and hides
    ''' the panel, whatever AManagerTaskOpened says.
    ''' </summary>
    Private Sub ServiceCloseManagerTaskPanel()
        Settings.Instance.AShowManagerTaskPanel = False
        GARTAROState.MainForm.HideManagerTaskPanel()
    End Sub

    ''' <summary>
    ''' Public so other code can return the main form from the task properties view to the normal
    ''' content panel; it also serves the ServiceCloseManagerTaskPropsPanel command.
    ''' </summary>
    Public Sub ServiceCloseManagerTaskPropsPanel()
        GARTAROState.MainForm.ShowContentPanel()
    End Sub
    ''' <summary>
    ''' Asks the main form to reload its manager task list; it is also public and serves the
    ''' ServiceUpdateManagerTaskPanel command.
    ''' </summary>
    Public Sub ServiceUpdateManagerTaskPanel()
        GARTAROState.MainForm.RefreshManagerTasks()
    End Sub


#End Region

#Region "Internet"
    ''' <summary>
    ''' Opens an address with the shell's default handler. On failure the error is logged only at
    ''' debug level and control jumps to the label that starts Internet Explorer with the same
    ''' address. Exit Sub keeps a successful shell call from also reaching that fallback. An
    ''' exception from Process.Start is not caught here and propagates to the caller, which, when
    ''' the call comes from DoCommand, ends up in its error box.
    ''' </summary>
    Private Sub OpenUrl(ByVal url As String)
        Try
            WinAPIWrapper.ShellExecute(url)
        Catch ex As Exception
            _log.Debug(String.Format("can not ShellExecute url ""{0}""", url), ex)
            GoTo CallProcessStart
        End Try
        Exit Sub
CallProcessStart:
        System.Diagnostics.Process.Start("iexplore.exe", url)
    End Sub

    Private Sub OpenDatamart()
        ' The base address is the configured DataMartLink followed by /ui.php, and it is built
        ' before the Try so that a usable address exists even if authentication fails.
        Dim url As String = String.Format("{0}/ui.php", Settings.Instance.DataMartLink)
        Try
            Dim hash As String = BuildDatamartAuthArgument()
            ' With an auth value H the result is DataMartLink/ui.php?auth=H. If
            ' BuildDatamartAuthArgument throws, the error is logged and the page opens without the
            ' auth query, so the user still reaches the datamart.
            url = String.Format("{0}?auth={1}", url, hash)
        Catch ex As Exception
            _log.Error("can not prepare datamart url", ex)
        End Try
        OpenUrl(url)
    End Sub

    ''' <summary>
    ''' The deals form is shown modally with the main form as owner, and Using disposes it as soon
    ''' as the dialog closes.
    ''' </summary>
    Private Sub OpenDeals()
        Using form = New DealsForm()
            form.ShowDialog(GARTAROState.MainForm)
        End Using
    End Sub


    ''' <summary>
    ''' Builds the same datamart address as OpenDatamart with an extra section=sl parameter, giving
    ''' DataMartLink/ui.php?auth=H&amp;section=sl.
    ''' </summary>
    Private Sub ServiceLivingWage()
        Dim url As String = String.Format("{0}/ui.php", Settings.Instance.DataMartLink)
        Try
            Dim hash As String = BuildDatamartAuthArgument()
            ' The address is completed before the analytics event is sent. If SendAction throws,
            ' the page still opens with auth and section, although the log entry then reads as a
            ' URL preparation error.
            url = String.Format("{0}?auth={1}&section=sl", url, hash)
            ' The analytics event is only sent when the auth value was built. If
            ' BuildDatamartAuthArgument throws, the page opens as bare ui.php with neither the
            ' auth nor the section parameter, and no event is recorded.
            GoogleAnalytics.Instance.SendAction("Прожиточный минимум", "Справочник прожиточных минимумов", "Справочник прожиточных минимумов")
        Catch ex As Exception
            _log.Error("can not prepare datamart url", ex)
        End Try
        OpenUrl(url)
    End Sub


#End Region


#End Region

End Class
End Namespace
