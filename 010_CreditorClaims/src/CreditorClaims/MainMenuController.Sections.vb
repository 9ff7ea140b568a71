' Routes main-menu actions for the main window: opening help addresses and modal dialogs, and
' switching the window between content sections. Section switching works in two layers. A
' top-level Open...Section method sets an entry flag when it is coming from another section or on
' first load, sets GARTAROState.CurrentSection, and dispatches the remembered sub-mode through
' DoCommand. It then clears the flag and raises "StateChanged". Each sub-mode method replaces the
' shared GARTAROBaseController.m_Inst, stores its mode name in GARTAROState so that a later
' top-level entry returns to it, builds a new ContentView and calls LoadContentView, which wires
' menus, reminders and a deferred refresh.
Imports System.ComponentModel
Imports Interop.Datamart
Imports Interop.Instruction
Imports GALRIRIX.GARTARO.Analytics
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Data.DBCommon
Imports GALRIRIX.GARTARO.UIBase

Namespace CreditorClaims
Partial Public Class MainMenuController
    Inherits GARTAROBaseController

    ''' <summary>
    ''' Every exception from the shell launch is caught and shown through Alert.Error instead of
    ''' being propagated. Menu handlers that route through here therefore never throw because an
    ''' address could not be opened.
    ''' </summary>
    Private Sub OpenUrlOrShowError(url As String)

        Try
            ' The url is handed over unchanged. An empty or unresolved address is not checked
            ' here, so any failure it causes ends in the error alert below.
            GALRIRIX.GARTARO.Common.WinAPIWrapper.ShellExecute(url)
        Catch ex As Exception
            Alert.Error("Ошибка отрытия url", ex)
        End Try

    End Sub

    ''' <summary>
    ''' The address is resolved from an InstructionUrlIds value by InstructionUrlHelper. The number
    ''' in the method name does not match the id, so look at the id used, not the name.
    ''' </summary>
    Public Sub OpenInstructionUrl25()
        OpenUrlOrShowError(InstructionUrlHelper.GetUrl(InstructionUrlIds.ClubChatAuOpen))
    End Sub

    Public Sub OpenClubAuSite()
        ' A fixed literal address goes through the same error-reporting launcher, trailing space
        ' included.
        OpenUrlOrShowError("https://community.example/ ")
    End Sub

    Public Sub OpenInstructionUrl26()
        OpenUrlOrShowError(InstructionUrlHelper.GetUrl(InstructionUrlIds.ClubChatAuVideo))
    End Sub

    Public Sub OpenClubAuChat()
        ' The user row is re-read from the database on every call instead of being taken from the
        ' cached CurrentUser. User(0) assumes the query returned at least one row; an empty result
        ' would throw an index error here.
        Dim ds = UserBO.GetById(GARTAROState.CurrentUser.Id)
        If ds.User(0).club_au_is_opened Then
            ' If the chat is already open, there are two outcomes. When it is docked on the right
            ' panel and collapsed, it is expanded. In every other open state the user only gets an
            ' "already open" notice. The messenger is shown only when club_au_is_opened is false.
            If Settings.Instance.AMessengerClubAUOnRightPanel AndAlso Settings.Instance.AMessengerClubAUIsCollapsed Then
                GARTAROState.MainForm.ExpandMessenger()
            Else
                Alert.Info(GARTAROState.MainForm, "Чат уже открыт!")
            End If
        Else
            GARTAROState.MainForm.ShowMessenger(False)
        End If

    End Sub

    Public Sub OpenInstructionUrl24()
        OpenUrlOrShowError(InstructionUrlHelper.GetUrl(InstructionUrlIds.SubOrdered))
    End Sub

    Public Sub OpenInstructionUrl23()
        OpenUrlOrShowError(InstructionUrlHelper.GetUrl(InstructionUrlIds.OrderMail))
    End Sub

    Public Sub OpenInstructionUrl21()
        OpenUrlOrShowError(InstructionUrlHelper.GetUrl(InstructionUrlIds.UserGuide))
    End Sub

    Public Sub ShowUserDialog()
        ' The log form is shown modally without an owner window.
        Dim frm As New ActionLogForm
        frm.ShowDialog()
    End Sub

    Public Sub ShowManagerProcedureDialog()
        Dim process As Guid = GARTAROState.ManProcId

        ' Guid.Empty in ManProcId means no procedure is selected, so the properties dialog is not
        ' opened at all.
        If process.Equals(Guid.Empty) Then
            Exit Sub
        End If

        Dim frm As New MailIn.MailInPropsForm(GARTAROState.ManProcId, Guid.Empty, GARTAROState.CurrentUser.Id, Guid.Empty, False)

        ' Only an OK result triggers follow-up work. The whole view is refreshed first, and then
        ' the mail state for the same procedure is updated. Cancel leaves everything untouched.
        If frm.ShowDialog(GARTAROState.MainForm) = DialogResult.OK Then
            GARTAROBaseController.Instance.DoCommand("Refresh")
            MailInControllerHolder.UpdateMailState(GARTAROState.ManProcId)
        End If

    End Sub

    Public Sub OpenAccountDialogIfNeeded(isEditAccountChanged As Boolean, isBalanceClear As Boolean, isParserClaim As Boolean)
        ' Guarantees that the procedure has at least one account before the claim loop starts.
        ' With zero accounts, an AccountDialog for a new account (Guid.Empty) opens, and the loop
        ' runs only if that dialog returns OK. Cancelling it ends the command with nothing shown.
        If AccountBO.GetAll(GARTAROState.ManProcId).Account.Count = 0 Then
            Dim frm As AccountDialog = New AccountDialog(Guid.Empty, GARTAROState.ManProcId)
            If frm.ShowDialog(GARTAROState.MainForm) = DialogResult.OK Then
                ShowCreditorClaimLoop(isEditAccountChanged, isBalanceClear, isParserClaim)
            End If
        Else
            ShowCreditorClaimLoop(isEditAccountChanged, isBalanceClear, isParserClaim)
        End If
    End Sub

    Public Sub ShowCreditorClaimLoop(isEditAccountChanged As Boolean, isBalanceClear As Boolean, isParserClaim As Boolean)
        ' ret starts as Retry so that the loop body runs at least once. The loop ends only when
        ' the transaction form returns Cancel, OK or None; any other result opens a fresh form.
        ' For example, Retry opens the form again with a new empty dataset, while a later OK ends
        ' the loop after the refresh below.
        Dim ret As DialogResult = DialogResult.Retry
        While ret <> DialogResult.Cancel AndAlso ret <> DialogResult.OK AndAlso ret <> DialogResult.None
            ' A new dataset is created for each pass and handed to the form, which may add
            ' CreditorClaim rows to it. After the form closes, the dataset is inspected to see
            ' whether a claim was created in this pass only.
            Dim NewCreditorRegistryDS = New CreditorRegistryDS
            Dim old_f As New TransactionEditForm(GARTAROState.ManProcId, AccountViewBase.AccountingAccount, AccountingTypeEnum.AccountingAccount, isEditAccountChanged, True, isBalanceClear, isParserClaim, False, NewCreditorRegistryDS, Guid.Empty, False, False)
            ret = old_f.ShowDialog(GARTAROState.MainForm)
            ' Forms shown with ShowDialog are hidden rather than disposed when they close. The
            ' explicit Dispose releases each pass's form before the next one is created.
            old_f.Dispose()

            ' The claim form opens only when this pass produced at least one claim and the user's
            ' open_create_form_claim_cur flag is false. Only the first created claim row is passed
            ' on. The user row is re-read from the database on every pass.
            If NewCreditorRegistryDS.CreditorClaim.Count > 0 AndAlso Not UserBO.GetById(GARTAROState.CurrentUser.Id).User(0).open_create_form_claim_cur Then
                'Если было создано требование, то предлагаем вставить его в реестр
                Dim frmClaim As New CreditorClaimForm3(NewCreditorRegistryDS.CreditorClaim(0), GARTAROState.ManProcId, False)
                frmClaim.ShowDialog()
            End If
            ' The refresh runs at the end of every pass, including the final one that returned OK
            ' or Cancel.
            DoCommand("Refresh")
        End While
    End Sub

    Public Sub ShowProjectGroupList()
        ' The permission controller works on the shared DB.g_Connection.
        Dim permissionController As New GARTARO.Data.CS.UserPermission.UserPermissionController(DB.g_Connection)
        Try
            ' The handler is attached only for the lifetime of the group-list dialog. The Finally
            ' block detaches it even when the dialog throws, so the permission controller keeps no
            ' reference to this controller afterwards.
            AddHandler permissionController.ProjectGroupAdded, AddressOf OnProjectGroupAdded
            permissionController.ShowProjectGroupList(GARTAROState.CurrentUser)
        Catch ex As Exception
            ' The exception is logged, shown to the user and not rethrown, so the role reload below
            ' still runs.
            _log.Error("Произошла ошибка при открытии формы со списком рабочих групп")
            Alert.Error("Произошла ошибка при открытии формы со списком рабочих групп", ex)
        Finally
            RemoveHandler permissionController.ProjectGroupAdded, AddressOf OnProjectGroupAdded
        End Try

        ' The roles are reloaded after the dialog on every path, including after an error was
        ' shown, so CurrentUser.UserRoles reflects whatever group changes the dialog made.
        GARTAROState.CurrentUser.UserRoles = permissionController.GetProjectGroupRoles(GARTAROState.CurrentUser)
    End Sub

    Private Sub OnProjectGroupAdded()
        ' Each group added in the dialog sends one statistics event. It goes through
        ' SendDatamartStatistic, so it is tied to the current debtor when one is selected and sent
        ' as a group event otherwise.
        SendDatamartStatistic(DMStatisticSections.ProcedureExecutiveAssistant_2)
    End Sub

    Private Sub RestartMainForm()
        ' The new login form is shown and made the application context's main form before the old
        ' main window is closed. An application context ends its message loop when its main form
        ' closes, so the swap must come first or closing the old window would end the application.
        Dim F_new_login As New LoginForm2(True)
        F_new_login.Show()
        GAppContext.Instance.MainForm = F_new_login

        'если мы в любом случае в ходе работы с программой
        'Выбрали "сменить пользователя", то не надо проверять
        'на закрытие формы по крестику
        GARTAROState.IsNeedCheckExit = False

        ' GARTAROState.MainForm still refers to the old window at this point; only the application
        ' context's main form was replaced.
        GARTAROState.MainForm.Close()

    End Sub

    Protected Sub ApplyMenuActions()
        ' Navigation activation reads everything it needs from the shared GARTAROState.
        WinFormsHelpers.ActivateNavigation(GARTAROState)
    End Sub

    Protected Sub UpdateMenuActions()
        ' With no content view loaded, the action menu is left as it is.
        If Not GARTAROState.ContentView Is Nothing Then
            'заполняем менюшку
            WinFormsHelpers.PopulateMenu(GARTAROState.MainForm.mnuAction, GARTAROState.ContentView.ContentController)
        End If
    End Sub

    Private Sub ApplyActionMenu()
        ' Unlike UpdateMenuActions, this updates the state of the items already in the menu
        ' instead of rebuilding them. It is the step that runs on each grid selection change, so
        ' the items follow the selected rows.
        If Not GARTAROState.ContentView Is Nothing Then
            'заполняем менюшку
            WinFormsHelpers.UpdateMenuState(GARTAROState.MainForm.mnuAction, GARTAROState.ContentView.ContentController)
        End If
    End Sub

    Private Sub LoadProxySettingsAsync()
        ' Runs only when the proxy setting is on. The access check runs on a BackgroundWorker
        ' thread. Its completion handler is raised through the synchronization context that was
        ' current when RunWorkerAsync was called, which is the UI thread when this is started from
        ' the UI.
        If Settings.Instance.AUseProxy Then
            Dim bw = New BackgroundWorker
            AddHandler bw.DoWork, AddressOf CachedHandlers.Instance.RunVerifyAccess
            AddHandler bw.RunWorkerCompleted, AddressOf OnProxyCheckCompleted
            bw.RunWorkerAsync()
        End If
    End Sub

    Private Sub ApplyManagerMenu()
        If Not GARTAROState.ContentView Is Nothing Then
            ' The manager menu is rebuilt from the ManagerMenuActions list against the new view's
            ' controller, and is skipped when there is no content view.
            WinFormsHelpers.PopulateMenuItems(GARTAROState.MainForm.mnuManager, ManagerMenuActions, GARTAROState.ContentView.ContentController)
        End If
    End Sub

    Private Sub OnGridSelectionChanged()
        ' Re-evaluates the existing action menu items for the new grid selection without
        ' rebuilding the menu.
        Me.ApplyActionMenu()
    End Sub

    Private Sub LoadContentView()
        ' The start time is used only for the debug line that logs how long the view load took.
        Dim Date_Begin As Date = Date.Now
        If Not GARTAROState.ContentView Is Nothing Then
            'Если переходим в табличный вид,
            'то подпишемся на измеение текущей строки
            If TypeOf GARTAROState.ContentView Is GridSectionControl Then
                ' Grid-type views get a selection handler, so that every change of selected rows
                ' re-runs ApplyActionMenu.
                AddHandler GARTAROState.GridContentView.ChangedSelectedRows, AddressOf OnGridSelectionChanged
            End If
            ' The order matters for the menus: the arbitrator menu is set first, then the action
            ' menu is rebuilt, the manager menu is filled and navigation is activated, and only
            ' after that are the reminders added.
            ShowArbitratorMenu(GARTAROState.ContentView)
            'заполняем менюшку
            UpdateMenuActions()
            'Заполняем менюшку с командами менеджеров
            ApplyManagerMenu()
            ApplyMenuActions()
            AddBackupReminder()
            AddSupportReminder()
            'Обновляем инфо о месте на жестком диске
            GARTAROState.MainForm.UpdateProgressBarDBSize()
            ' The main form refresh is queued for later rather than run inline.
            TaskScheduler.Instance.QueueMainFormRefresh()
            ' IsFirstLoading is cleared only after a view has actually loaded. Until then, every
            ' top-level Open...Section method treats the call as a fresh entry.
            GARTAROState.IsFirstLoading = False
            ProductInfo.Logger.DebugFormat("LoadView {0}", DateTime.Now - Date_Begin)
        End If
    End Sub

    Public Sub OpenActionSection()
        ' The entry flag is raised when the catalog name of the current section differs from
        ' "ActionSection", or while the first load is still pending. Clicking the section again
        ' while already inside it leaves the flag unset. The flag stays true only for the dispatch
        ' below.
        If SectionCatalog.GetSectionName(GARTAROState.CurrentSection) <> "ActionSection" Or GARTAROState.IsFirstLoading Then
            GARTAROState.IsActionSectionEnter = True
        End If
        GARTAROState.CurrentSection = "ActionSection"
        ' ActionSectionMode holds the sub-mode last opened by OpenActionNameSection or
        ' OpenActionGroupSection. The dispatch therefore returns the user to that sub-mode instead
        ' of a fixed default.
        DoCommand(GARTAROState.ActionSectionMode)
        GARTAROState.IsActionSectionEnter = False

        ' "StateChanged" is raised only after the entry flag has been cleared again.
        DoCommand("StateChanged")
    End Sub

    Public Sub OpenActionNameSection()
        GARTAROState.CurrentSection = "ActionNameSection"
        ' The shared controller instance is replaced first. The mode name is then remembered for
        ' the next top-level entry, and finally a new view is created and loaded.
        GARTAROBaseController.m_Inst = New ActionController(Me.View)
        GARTAROState.ActionSectionMode = "ActionNameSection"
        GARTAROState.ContentView = New DocumentsGridView
        LoadContentView()
    End Sub

    Public Sub OpenActionGroupSection()
        GARTAROState.CurrentSection = "ActionGroupSection"
        GARTAROBaseController.m_Inst = New ActionController(Me.View)
        GARTAROState.ActionSectionMode = "ActionGroupSection"
        GARTAROState.ContentView = New DocumentsGroupView
        LoadContentView()
    End Sub

    Public Sub OpenContactSection()

        ' This is the same entry pattern as the action section. The remembered contact mode in
        ' CurrentRegistryContact picks which contact view is opened.
        If SectionCatalog.GetSectionName(GARTAROState.CurrentSection) <> "ContactSection" Or GARTAROState.IsFirstLoading Then
            GARTAROState.IsContactSectionEnter = True
        End If
        GARTAROState.CurrentSection = "ContactSection"
        DoCommand(GARTAROState.CurrentRegistryContact)
        GARTAROState.IsContactSectionEnter = False
        DoCommand("StateChanged")
    End Sub

    Public Sub OpenContactSectionByType()
        GARTAROState.CurrentSection = "ContactSectionByType"
        ' The contact-by-type view is driven by a ViewModeForm set as the shared controller.
        GARTAROBaseController.m_Inst = New ViewModeForm(Me.View)
        GARTAROState.CurrentRegistryContact = "ContactSectionByType"

        GARTAROState.ContentView = New ViewModeHost
        LoadContentView()
    End Sub

    Public Sub OpenContactSectionByProcedure()
        GARTAROState.CurrentSection = "ContactSectionByProcedure"
        ' The contact-by-procedure view uses EditModeForm as the controller and an EditModeHost
        ' view.
        GARTAROBaseController.m_Inst = New EditModeForm(Me.View)
        GARTAROState.CurrentRegistryContact = "ContactSectionByProcedure"

        GARTAROState.ContentView = New EditModeHost
        LoadContentView()
    End Sub

#Region "Сборка"

    Public Sub OpenAssemblySection()
        ' The developers sub-mode is kept only when all of the following hold: the previous mode
        ' was "AssemblyDevelopers", the procedure exists, the debtor is a builder, and the
        ' procedure or its parent is one of three procedure types. In every other case the
        ' creditor section is used. For example, a builder debtor in ProceedingsOnMortgage stays
        ' in developers, while the same procedure for a non-builder debtor falls back to
        ' "AssemblyCreditorSection".
        If SectionCatalog.GetSectionName(GARTAROState.CurrentSection) <> "AssemblySection" Or GARTAROState.IsFirstLoading Then
            GARTAROState.IsAssemblySectionEnter = True
        End If
        GARTAROState.CurrentSection = "AssemblySection"
        Dim manProcDS As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(GARTAROState.ManProcId)
        If GARTAROState.AssemblySectionMode = "AssemblyDevelopers" AndAlso manProcDS.ManagerProcedure.Count > 0 AndAlso GARTAROState.IsBuilderDeptor Then
            If manProcDS.ManagerProcedure(0).procedure_id.Equals(DBCommon.GetGuid(ManagerProcedureType.ProceedingsonNominationmanager)) OrElse
                manProcDS.ManagerProcedure(0).p_parent_id.Equals(DBCommon.GetGuid(ManagerProcedureType.ProceedingsonNominationmanager)) _
                OrElse manProcDS.ManagerProcedure(0).procedure_id.Equals(DBCommon.GetGuid(ManagerProcedureType.ProceedingsofImplementation)) _
                OrElse manProcDS.ManagerProcedure(0).p_parent_id.Equals(DBCommon.GetGuid(ManagerProcedureType.ProceedingsofImplementation)) _
                OrElse manProcDS.ManagerProcedure(0).procedure_id.Equals(DBCommon.GetGuid(ManagerProcedureType.ProceedingsOnMortgage)) _
                OrElse manProcDS.ManagerProcedure(0).p_parent_id.Equals(DBCommon.GetGuid(ManagerProcedureType.ProceedingsOnMortgage)) Then
                GARTAROState.CurrentSection = "AssemblyDevelopers"
                GARTAROState.AssemblySectionMode = "AssemblyDevelopers"
                ' The jump skips the fallback assignments, so the developers choice survives to
                ' the dispatch.
                GoTo L
            End If
        End If
        GARTAROState.CurrentSection = "AssemblyCreditorSection"
        GARTAROState.AssemblySectionMode = "AssemblyCreditorSection"
' The dispatch uses CurrentSection itself as the command name. Both branches have set it equal to
' AssemblySectionMode.
L:      DoCommand(GARTAROState.CurrentSection)
        ' The entry flag is cleared before the state change is announced.
        GARTAROState.IsAssemblySectionEnter = False
        DoCommand("StateChanged")
    End Sub

    Public Sub OpenAssemblyCreditorSection()
        GARTAROState.CurrentSection = "AssemblyCreditorSection"
        GARTAROState.AssemblySectionMode = "AssemblyCreditorSection"
        ' The creditor, committee, worker and developers sub-sections share AssemblyController and
        ' AssemblyContentView. They differ only in the section and mode names stored in
        ' GARTAROState.
        GARTAROBaseController.m_Inst = New AssemblyController(Me.View)

        GARTAROState.ContentView = New App.Mail.AssemblyContentView
        LoadContentView()
    End Sub

    Public Sub OpenAssemblyCommitteeCreditorSection()
        GARTAROState.CurrentSection = "AssemblyCommitteeCreditorSection"
        GARTAROState.AssemblySectionMode = "AssemblyCommitteeCreditorSection"
        GARTAROBaseController.m_Inst = New AssemblyController(Me.View)

        GARTAROState.ContentView = New App.Mail.AssemblyContentView
        LoadContentView()
    End Sub
    Public Sub OpenAssemblyWorkerSection()
        GARTAROState.CurrentSection = "AssemblyWorkerSection"
        GARTAROState.AssemblySectionMode = "AssemblyWorkerSection"
        GARTAROBaseController.m_Inst = New AssemblyController(Me.View)

        GARTAROState.ContentView = New App.Mail.AssemblyContentView
        LoadContentView()
    End Sub
    Public Sub OpenAssemblyDevelopersSection()
        GARTAROState.CurrentSection = "AssemblyDevelopers"
        GARTAROState.AssemblySectionMode = "AssemblyDevelopers"
        GARTAROBaseController.m_Inst = New AssemblyController(Me.View)

        GARTAROState.ContentView = New App.Mail.AssemblyContentView
        LoadContentView()
    End Sub
#End Region

    Public Sub OpenPersonalItemList()
        GARTAROState.CurrentSection = "PersonalItemList"
        GARTAROBaseController.m_Inst = New PersonalItemController(Me.View)
        ' This section stores its name in RegistrySectionMode rather than in a section-specific
        ' mode field.
        GARTAROState.RegistrySectionMode = "PersonalItemList"
        GARTAROState.ContentView = New Client.PersonalItemListControl
        LoadContentView()
    End Sub

    'Аукцион
    Public Sub OpenAuctionSection()
        ' The auction view also records itself in RegistrySectionMode.
        GARTAROState.CurrentSection = "Auction"
        GARTAROBaseController.m_Inst = New AuctionController(Me.View)
        GARTAROState.RegistrySectionMode = "Auction"
        GARTAROState.ContentView = New AuctionBrowserView
        LoadContentView()
    End Sub

    Public Sub OpenSchedulerSection()
        ' No mode field is written here, so no sub-mode is remembered for this section.
        GARTAROState.CurrentSection = "Scheduller"
        GARTAROBaseController.m_Inst = New Cases.SchedullerController(Me.View)
        GARTAROState.ContentView = New Hashing.SchedulingPage
        LoadContentView()
    End Sub

#Region "Рееcтр"

    Public Sub OpenRegistrySection()

        ' This is the same entry pattern for the registry. The remembered CurrentREstrClaimContact
        ' picks the claim or creditor view.
        If SectionCatalog.GetSectionName(GARTAROState.CurrentSection) <> "RegistrySection" Or GARTAROState.IsFirstLoading Then

            GARTAROState.IsRegistrySectionEnter = True
        End If
        GARTAROState.CurrentSection = "RegistrySection"
        DoCommand(GARTAROState.CurrentREstrClaimContact)

        GARTAROState.IsRegistrySectionEnter = False

        DoCommand("StateChanged")


    End Sub

    Public Sub OpenRegistryClaimSection()
        GARTAROState.CurrentSection = "RegistryClaimSection"

        ' The claim view is backed by RegistryClaimController, and the mode is saved so that
        ' re-entering the registry returns here.
        GARTAROBaseController.m_Inst = New RegistryClaimController(Me.View)
        GARTAROState.CurrentREstrClaimContact = "RegistryClaimSection"

        GARTAROState.ContentView = New RegistryClaimContentView
        LoadContentView()
    End Sub

    Public Sub OpenRegistryCreditorSection()
        GARTAROState.CurrentSection = "RegistryCreditorSection"


        ' The creditor view is backed by RegistryCreditorController and saved as the registry's
        ' remembered mode.
        GARTAROBaseController.m_Inst = New RegistryCreditorController(Me.View)
        GARTAROState.CurrentREstrClaimContact = "RegistryCreditorSection"

        GARTAROState.ContentView = New RegistryCreditorContentView
        LoadContentView()
    End Sub

    Public Sub OpenRegistryCurSection()

        ' This is the entry pattern for the current-claims registry, which dispatches whatever
        ' CurrentREstrClaimCur last held.
        If SectionCatalog.GetSectionName(GARTAROState.CurrentSection) <> "RegistryCurSection" Or GARTAROState.IsFirstLoading Then
            GARTAROState.IsRegistryCurSectionEnter = True
        End If
        GARTAROState.CurrentSection = "RegistryCurSection"
        DoCommand(GARTAROState.CurrentREstrClaimCur)
        GARTAROState.IsRegistryCurSectionEnter = False
        DoCommand("StateChanged")
    End Sub


    Public Sub OpenRegistryClaimCurSection()
        GARTAROState.CurrentSection = "RegistryClaimCurSection"

        GARTAROBaseController.m_Inst = New CreditorClaimController(Me.View)
        GARTAROState.CurrentREstrClaimCur = "RegistryClaimCurSection"
        ' CurrentCashOperationsMode is set as well, so opening the cash operations section later
        ' returns to this view.
        GARTAROState.CurrentCashOperationsMode = "RegistryClaimCurSection"

        GARTAROState.ContentView = New RegistryClaimCurView
        LoadContentView()
    End Sub

    Public Sub OpenRegistryCreditorCurSection()
        GARTAROState.CurrentSection = "RegistryCreditorCurSection"


        GARTAROBaseController.m_Inst = New CreditorRegistryController(Me.View)
        GARTAROState.CurrentREstrClaimCur = "RegistryCreditorCurSection"
        ' This view is also remembered for the cash operations section, next to the current-claims
        ' registry mode.
        GARTAROState.CurrentCashOperationsMode = "RegistryCreditorCurSection"

        GARTAROState.ContentView = New RegistryCreditorCurView
        LoadContentView()
    End Sub


    Public Sub OpenRegistryBuildingsSection()

        ' This is the entry pattern for the buildings registry, which dispatches
        ' CurrentREstrClaimBuild.
        If SectionCatalog.GetSectionName(GARTAROState.CurrentSection) <> "RegistryBuildingsSection" Or GARTAROState.IsFirstLoading Then
            GARTAROState.IsRegistryBuildingsSectionEnter = True
        End If
        GARTAROState.CurrentSection = "RegistryBuildingsSection"
        DoCommand(GARTAROState.CurrentREstrClaimBuild)
        GARTAROState.IsRegistryBuildingsSectionEnter = False
        DoCommand("StateChanged")
    End Sub


    Public Sub OpenRegistryObjectBuildingsSection()
        GARTAROState.CurrentSection = "RegistryObjectBuildingsSection"

        ' Each buildings sub-view sets its own controller and stores its name in
        ' CurrentREstrClaimBuild.
        GARTAROBaseController.m_Inst = New RegistryObjectBuildingsControllers(Me.View)
        GARTAROState.CurrentREstrClaimBuild = "RegistryObjectBuildingsSection"

        GARTAROState.ContentView = New RegistryBuildingsGrid
        LoadContentView()
    End Sub


    Public Sub OpenRegistryClaimBuildingsSection()
        GARTAROState.CurrentSection = "RegistryClaimBuildingsSection"

        GARTAROBaseController.m_Inst = New RegistryClaimBuildingsController(Me.View)
        GARTAROState.CurrentREstrClaimBuild = "RegistryClaimBuildingsSection"

        GARTAROState.ContentView = New RegistryClaimBuildingsContentControl
        LoadContentView()
    End Sub

    Public Sub OpenRegistryCreditorBuildingsSection()
        GARTAROState.CurrentSection = "RegistryCreditorBuildingsSection"

        GARTAROBaseController.m_Inst = New RegistryCreditorBuildingsController(Me.View)
        GARTAROState.CurrentREstrClaimBuild = "RegistryCreditorBuildingsSection"

        GARTAROState.ContentView = New RegistryCreditorBuildingsContentControl
        LoadContentView()
    End Sub


#End Region

#Region "Почта"
    Public Sub OpenMailSection()
        ' This is the entry pattern for mail, which dispatches the remembered CurrentMailMode.
        If SectionCatalog.GetSectionName(GARTAROState.CurrentSection) <> "MailSection" Or GARTAROState.IsFirstLoading Then
            GARTAROState.IsMailSectionEnter = True
        End If
        GARTAROState.CurrentSection = "MailSection"
        DoCommand(GARTAROState.CurrentMailMode)
        GARTAROState.IsMailSectionEnter = False
        DoCommand("StateChanged")
    End Sub

    Public Sub OpenMailInSection()
        GARTAROState.CurrentSection = "MailInSection"

        ' MailInControllerHolder becomes the shared controller, and the incoming mail mode is
        ' remembered.
        GARTAROBaseController.m_Inst = New MailInControllerHolder(Me.View)
        GARTAROState.CurrentMailMode = "MailInSection"

        GARTAROState.ContentView = New MailInGridView
        LoadContentView()
    End Sub

    Public Sub OpenMailOutSection()
        GARTAROState.CurrentSection = "MailOutSection"

        GARTAROBaseController.m_Inst = New Cases.MailOutController(Me.View)
        GARTAROState.CurrentMailMode = "MailOutSection"

        GARTAROState.ContentView = New MailViews.MailOutView
        LoadContentView()
    End Sub

    Public Sub OpenMailRegistrySection()
        GARTAROState.CurrentSection = "MailRegistrySection"

        GARTAROBaseController.m_Inst = New App.Mail.MailRegistryController(Me.View)
        GARTAROState.CurrentMailMode = "MailRegistrySection"

        GARTAROState.ContentView = New MailViews.MailRegistryView
        LoadContentView()
    End Sub


    Public Sub OpenMailAgreementSection()
        GARTAROState.CurrentSection = "MailAgreementSection"

        GARTAROBaseController.m_Inst = New MailAgreementController(Me.View)
        GARTAROState.CurrentMailMode = "MailAgreementSection"

        GARTAROState.ContentView = New MailViews.MailAgreementView
        LoadContentView()
    End Sub
    Public Sub OpenMailOrderSection()
        GARTAROState.CurrentSection = "MailOrderSection"

        GARTAROBaseController.m_Inst = New MailOrderController(Me.View)
        GARTAROState.CurrentMailMode = "MailOrderSection"

        GARTAROState.ContentView = New MailOrderContentControl
        LoadContentView()
    End Sub

    Public Sub OpenMailOtherSection()
        GARTAROState.CurrentSection = "MailOtherSection"

        GARTAROBaseController.m_Inst = New MailOtherController(Me.View)
        GARTAROState.CurrentMailMode = "MailOtherSection"

        GARTAROState.ContentView = New MailOtherContentControl
        LoadContentView()
    End Sub

#End Region

#Region "Массовая рассылка"

    Public Sub OpenMassaSection()
        ' Unlike the assembly section, the sub-view here is recomputed on every entry and the
        ' previous mode is ignored. A procedure whose own type or parent type is External or
        ' Completion opens "PersonalItemList". Any other procedure, or no procedure row at all,
        ' opens "MassaAllSectionByList".
        If SectionCatalog.GetSectionName(GARTAROState.CurrentSection) <> "MassaSection" Or GARTAROState.IsFirstLoading Then
            GARTAROState.IsMassaSectionEnter = True
        End If
        GARTAROState.CurrentSection = "MassaSection"
        Dim manProcDS As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(GARTAROState.ManProcId)
        If manProcDS.ManagerProcedure.Count > 0 Then
            If manProcDS.ManagerProcedure(0).procedure_id.Equals(DBCommon.GetGuid(ManagerProcedureType.External)) OrElse
                manProcDS.ManagerProcedure(0).p_parent_id.Equals(DBCommon.GetGuid(ManagerProcedureType.External)) OrElse
                manProcDS.ManagerProcedure(0).procedure_id.Equals(DBCommon.GetGuid(ManagerProcedureType.Completion)) OrElse
                manProcDS.ManagerProcedure(0).p_parent_id.Equals(DBCommon.GetGuid(ManagerProcedureType.Completion)) Then

                GARTAROState.CurrentSection = "PersonalItemList"
                ' The jump skips the default assignment, so the personal item list choice is kept.
                GoTo L
            End If
        End If
        GARTAROState.CurrentSection = "MassaAllSectionByList"
' CurrentSection is dispatched as the command name, and the entry flag is cleared only after that
' command returns.
L:      DoCommand(GARTAROState.CurrentSection)
        GARTAROState.IsMassaSectionEnter = False
        DoCommand("StateChanged")
    End Sub

    Public Sub OpenMassaAllByGroupSection()
        GARTAROState.CurrentSection = "MassaAllSectionByGroup"
        GARTAROBaseController.m_Inst = New MassaAllSectionByGroupController(Me.View)
        ' The mass sub-sections store their name in RegistrySectionMode.
        GARTAROState.RegistrySectionMode = "MassaAllSectionByGroup"

        GARTAROState.ContentView = New MassaAllSectionByGroupContentControl
        LoadContentView()
    End Sub

    Public Sub OpenMassaAllByListSection()
        GARTAROState.CurrentSection = "MassaAllSectionByList"
        GARTAROBaseController.m_Inst = New MassaAllSectionByListController(Me.View)
        GARTAROState.RegistrySectionMode = "MassaAllSectionByList"

        ' The by-list sub-section is shown with a PledgedItemsView.
        GARTAROState.ContentView = New PledgedItemsView
        LoadContentView()
    End Sub

    Public Sub OpenMassaDeptorsPropertySection()
        GARTAROState.CurrentSection = "MassaDeptorsPropertySection"
        GARTAROBaseController.m_Inst = New MassaDeptorsPropertyController(Me.View)
        GARTAROState.RegistrySectionMode = "MassaDeptorsPropertySection"

        GARTAROState.ContentView = New DebtorsPropertyGridView
        LoadContentView()
    End Sub

#End Region

#Region "Фин. анализ"
    'Финансовый анализ
    Public Sub OpenFaSection()
        GARTAROState.CurrentSection = "FASection"
        ' The financial analysis section sets no mode field and has no entry flag.
        GARTAROBaseController.m_Inst = New FinancialAnalysisHost(Me.View)
        GARTAROState.ContentView = New Cases.FinancialAnalysisControl
        LoadContentView()
    End Sub
#End Region

#Region "Бухгалтерия"
    Public Sub OpenAccountingSection()

        ' This is the entry pattern for accounting, which dispatches the remembered
        ' CurrentAccountingMode.
        If SectionCatalog.GetSectionName(GARTAROState.CurrentSection) <> "AccountingSection" Or GARTAROState.IsFirstLoading Then
            GARTAROState.IsAccountingSectionEnter = True
        End If
        GARTAROState.CurrentSection = "AccountingSection"
        DoCommand(GARTAROState.CurrentAccountingMode)
        GARTAROState.IsAccountingSectionEnter = False

        DoCommand("StateChanged")

    End Sub

    Public Sub OpenCashOperationsSection()

        ' The cash operations mode is shared. It can be set by the accounting sub-views and by the
        ' current-claims registry views, so this section reopens whichever of them ran last.
        If SectionCatalog.GetSectionName(GARTAROState.CurrentSection) <> "CashOperationsSection" Or GARTAROState.IsFirstLoading Then
            GARTAROState.IsCashOperationsSectionEnter = True
        End If
        GARTAROState.CurrentSection = "CashOperationsSection"
        DoCommand(GARTAROState.CurrentCashOperationsMode)
        GARTAROState.IsCashOperationsSectionEnter = False

        DoCommand("StateChanged")
    End Sub

    Public Sub OpenAccountingAllSection()
        GARTAROState.CurrentSection = "AccountingAllSection"
        GARTAROBaseController.m_Inst = New AccountingListController(Me.View)

        ' Every accounting sub-view writes both the accounting mode and the cash operations mode,
        ' so either section returns to it.
        GARTAROState.CurrentAccountingMode = "AccountingAllSection"
        GARTAROState.CurrentCashOperationsMode = "AccountingAllSection"
        GARTAROState.ContentView = New AccountingAllContentControl
        LoadContentView()
    End Sub
    Public Sub OpenAccountingSummarySection()
        GARTAROState.CurrentSection = "AccountingSummarySection"
        GARTAROBaseController.m_Inst = New AccountingAllController(Me.View)
        GARTAROState.CurrentAccountingMode = "AccountingSummarySection"
        GARTAROState.CurrentCashOperationsMode = "AccountingSummarySection"
        GARTAROState.ContentView = New AccountingSummaryControl
        LoadContentView()
    End Sub
    Public Sub OpenAccountingIncomeSection()
        GARTAROState.CurrentSection = "AccountingIncomeSection"
        GARTAROBaseController.m_Inst = New AccountingIncomeController(Me.View)

        GARTAROState.CurrentAccountingMode = "AccountingIncomeSection"
        GARTAROState.CurrentCashOperationsMode = "AccountingIncomeSection"
        GARTAROState.ContentView = New AccountingIncomeContentControl
        LoadContentView()
    End Sub
    Public Sub OpenAccountingOutcomeSection()
        GARTAROState.CurrentSection = "AccountingOutcomeSection"
        GARTAROBaseController.m_Inst = New AccountingOutcomeController(Me.View)

        GARTAROState.CurrentAccountingMode = "AccountingOutcomeSection"
        GARTAROState.CurrentCashOperationsMode = "AccountingOutcomeSection"
        GARTAROState.ContentView = New AccountingOutcomeContentControl
        LoadContentView()
    End Sub

#End Region

#Region "Аналитика"
    Public Sub OpenAnalyticsSection()

        ' This is the entry pattern for analytics, which dispatches the remembered
        ' CurrentAnalyticsMode.
        If SectionCatalog.GetSectionName(GARTAROState.CurrentSection) <> "AnalyticsSection" Or GARTAROState.IsFirstLoading Then
            GARTAROState.IsAnalyticsSectionEnter = True
        End If
        GARTAROState.CurrentSection = "AnalyticsSection"
        DoCommand(GARTAROState.CurrentAnalyticsMode)
        GARTAROState.IsAnalyticsSectionEnter = False

        DoCommand("StateChanged")
    End Sub

    Public Sub OpenAnalyticsProfile()
        GARTAROState.CurrentSection = "AnalyticsProfile"
        GARTAROBaseController.m_Inst = New Bankruptcy.ProfileController(Me.View)
        ' The profile view is remembered as the analytics mode and hosted in a RequestFormBrowser.
        GARTAROState.CurrentAnalyticsMode = "AnalyticsProfile"

        GARTAROState.ContentView = New Client.RequestFormBrowser
        LoadContentView()
    End Sub
    Public Sub OpenAnalyticsRequestHistory()
        GARTAROState.CurrentSection = "AnalyticsRequestHistory"
        GARTAROBaseController.m_Inst = New App.ClipboardParsing.LegalPersonControllerType(Me.View)
        GARTAROState.CurrentAnalyticsMode = "AnalyticsRequestHistory"

        GARTAROState.ContentView = New Bankruptcy.RequestHistoryView
        LoadContentView()
    End Sub

    Public Sub OpenAnalyticsRequestHistoryWeb()
        GARTAROState.CurrentSection = "AnalyticsRequestHistoryWEB"
        GARTAROBaseController.m_Inst = New Correspondence.RequestHistoryWebController(Me.View)
        GARTAROState.CurrentAnalyticsMode = "AnalyticsRequestHistoryWEB"

        GARTAROState.ContentView = New CardIndex.RequestHistoryBrowser
        LoadContentView()
    End Sub

    Public Sub OpenAnalyticsCardIndex()
        GARTAROState.CurrentSection = "AnalyticsCardIndex"
        GARTAROBaseController.m_Inst = New CardIndex.CardIndexController(Me.View)

        GARTAROState.CurrentAnalyticsMode = "AnalyticsCardIndex"

        GARTAROState.ContentView = New Correspondence.CardIndexBrowser
        LoadContentView()
    End Sub
    Public Sub ApplyAnalyticsQueryFilter(queryRow As AnalyticsQueryDS.AnalyticsQueryRow)
        ' DirectCast throws InvalidCastException when the current controller is of another type.
        ' The Nothing check covers only the case where there is no controller.
        Dim controller = DirectCast(GARTAROState.View.Controller, AnalyticsController)
        If controller IsNot Nothing Then
            controller.OpenAnalyticsQuery(queryRow)
        End If
    End Sub
    Public Sub ApplyContactAction(commandName As String, contact As ContactDS.ContactRow, openRequest As Boolean)
        ' The command runs first so that it can switch the current controller. The cast that
        ' follows assumes that commandName leaves an AnalyticsController in place; any other
        ' controller makes the cast throw.
        DoCommand(commandName)
        DirectCast(GARTAROState.View.Controller, AnalyticsController).OpenContactRequest(contact, openRequest)
    End Sub
#End Region

#Region "Методы подключения обработчиков команд меню"
    Public Sub OpenBankruptcyPetitionPhysical()
        ' When no manager is selected and exactly one manager exists, that manager is used. With
        ' zero managers, or with several and none selected, managerId stays empty and the warning
        ' below is shown.
        Dim ds As ManagerDS = ManagerBO.GetAll(Nothing)
        Dim managerId = GARTAROState.Manager_ID
        If managerId = Guid.Empty AndAlso ds.Manager.Count = 1 Then
            ' The manager list is queried a second time here instead of reading the ds loaded
            ' above.
            managerId = ManagerBO.GetAll(Nothing).Manager(0).manager_id
        End If
        If managerId = Guid.Empty Then
            Alert.Warning(Nothing, "Для открытия формы заявления о банкротстве гражданина, требуется добавить управляющего")
            Exit Sub
        End If

        ' A procedure must be selected before the petition form can open.
        If GARTAROState.ManProcId = Guid.Empty Then
            Alert.Warning(Nothing, "Для открытия формы заявления о банкротстве гражданина, требуется, чтобы была создана как минимум одна процедура")
            Exit Sub
        End If

        Dim frm = New GALRIRIX.GARTARO.WebForms.Forms.Menu.BankruptcyPetitionPhysical.FormBankruptcyPetitionPhysical(GARTAROState.ManProcId)

        frm.ShowDialog()
        If frm.DialogResult = DialogResult.OK Then
            ' If the form returned a procedure whose debtor differs from the current one, the
            ' program switches to that procedure and skips the plain refresh. Otherwise, or when
            ' no target was returned, the current view is only refreshed.
            If frm.TargetManProc IsNot Nothing AndAlso GARTAROState.DebtorID <> frm.TargetManProc.deptor_id Then
                SwitchManagerProcedure(frm.TargetManProc.manager_id, frm.TargetManProc.deptor_id, frm.TargetManProc.procedure_id)
                Exit Sub
            End If
            DoCommand("Refresh")
        End If
    End Sub

    Public Sub OpenDigitalSignatureManager()
        Try
            ' Registry.GetValue returns Nothing when the key does not exist, so ToString throws
            ' NullReferenceException. The catch below turns that into a "not installed" message. A
            ' key that exists without the value yields the String.Empty default instead.
            Dim RootPath As String = Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\EvriNex\Утилита подписи документов ЭП\", "InstallRoot", String.Empty).ToString
            Dim ExePath As String = IO.Path.Combine(RootPath, "DigitalSignatureManager.exe")

            Dim FolderPath As String = FileStorageBO.GetProcedureFolderPath(GARTAROState.Manager_ID, GARTAROState.DebtorID, GARTAROState.ProcedureID, Nothing)
            ' CreateDirectory does nothing when the folder already exists, so the signing tool
            ' always receives an existing folder.
            IO.Directory.CreateDirectory(FolderPath)

            ' The folder is wrapped in quotes so that a path containing spaces arrives as a single
            ' argument.
            Process.Start(ExePath, """" & FolderPath & """")

            ' The statistic is sent only after the process has started without throwing.
            SendDatamartStatistic(DMStatisticSections.Signature_1)
        Catch ex As Exception
            ' Only a NullReferenceException is mapped to the installation message. Every other
            ' exception is rethrown to the caller.
            If TypeOf ex Is NullReferenceException Then
                Throw New Exception("Утилита подписи документов ЭП не установлена")
            Else
                Throw ex
            End If
        End Try

    End Sub

    Public Sub SendDatamartStatistic(section As DMStatisticSections)
        ' With a debtor selected, the statistic is sent against that debtor over the shared
        ' connection. Without one, it goes through the group path with empty surname, name and
        ' group.
        If Not GARTAROState.DebtorID = Guid.Empty Then
            DMStatisticSender.Instance.SendStatistic(DB.g_Connection, GARTAROState.DebtorID, section)
        Else
            SendDatamartStatisticForGroup("", "", "", section)
        End If
    End Sub

    Public Sub SendDatamartStatisticForGroup(surname As String, name As String, groupName As String, section As DMStatisticSections)
        DMStatisticSender.Instance.SendStatistic(surname, name, groupName, section)
    End Sub

    Public Sub SendProcedureIntroductionAction(RepNumber As String, ProcedureId As Guid)
        ' The procedure id is turned into its type and then into a short name, which is sent as
        ' the label of an analytics action together with RepNumber.
        Dim Procedure As String = DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(ProcedureId))
        GoogleAnalytics.Instance().SendAction("Подача сообщения о введении процедуры на ЕФРСБ", RepNumber, Procedure)
    End Sub

    Public Sub CheckAndRefreshMainFormA()
        ' The add-in install runs only after WaitForWordClosed returns True. The buttons are
        ' refreshed only when the install also returns True, so a declined prompt or a failed
        ' install leaves them unchanged.
        If WaitForWordClosed(BuildInstallMessage()) AndAlso AddinInstaller.InstallAddin() Then
            GARTAROState.MainForm.RefreshAddinButtons()
        End If
    End Sub

    Public Sub CheckAndRefreshMainFormB()
        ' This mirrors the install path: uninstall runs only once Word is confirmed closed, and
        ' the buttons refresh only on success.
        If WaitForWordClosed(BuildUninstallMessage()) AndAlso AddinInstaller.UninstallAddin() Then
            GARTAROState.MainForm.RefreshAddinButtons()
        End If
    End Sub

    Private Function IsProcessRunning() As Boolean
        ' Scans every running process with the shared Word-process predicate and returns True as
        ' soon as one matches.
        Return Process.GetProcesses().FirstOrDefault(AddressOf CachedHandlers.Instance.IsWordProcess) IsNot Nothing
    End Function
#End Region
End Class
End Namespace
