' Handles the main window's selection of manager, debtor and procedure, decides which menu
' sections are enabled, and opens datamart pages, 1C imports and the manager editor. A selection
' change flows through SwitchManagerProcedure or SwitchToProcedure: they write DebtorID and
' ProcedureID into GARTAROState, may move the user out of a section the new procedure does not
' allow, rebuild the window title, store the switch date, and then refresh views, menus and the
' current section. The Is...Enabled predicates share one signature and read GARTAROState flags,
' and IsFirstLoading makes most of them true. Persisted choices come from Settings.Instance, and
' RestoreLastSelection and ApplyCurrentSelection feed them back into the switch.
Imports System.Text
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Interop
Imports GARTARO.UserPermission
Imports GARTARO.Common.CS
Imports GARTARO.Domain

Namespace CreditorClaims
Partial Public Class MainMenuController
    Inherits GALRIRIX.GARTARO.UIBase.GARTAROBaseController

    ''' <summary>
    ''' Builds "&lt;DataMartLink&gt;/ui.php?auth=&lt;token&gt;&amp;section=appointments". If
    ''' building the token throws, the error is logged and the bare ".../ui.php" address is opened
    ''' anyway, so the browser still opens, only without the section and auth query.
    ''' </summary>
    Private Sub OpenDatamartAppointments()
        Dim Url As String = String.Format("{0}/ui.php", Settings.Instance.DataMartLink)
        Try
            Dim Auth As String = BuildDatamartAuthArgument()
            Url = String.Format("{0}?auth={1}&section=appointments", Url, Auth)
        Catch ex As Exception
            _log.Error("can not prepare datamart url", ex)
        End Try
        OpenUrl(Url)
    End Sub

    ''' <summary>
    ''' Same flow as OpenDatamartAppointments, but with section=reg-appointment. A failure while
    ''' building the token again falls back to opening the plain ui.php address.
    ''' </summary>
    Private Sub OpenDatamartRegAppointments()
        Dim Url As String = String.Format("{0}/ui.php", Settings.Instance.DataMartLink)
        Try
            Dim Auth As String = BuildDatamartAuthArgument()
            Url = String.Format("{0}?auth={1}&section=reg-appointment", Url, Auth)
        Catch ex As Exception
            _log.Error("can not prepare datamart url", ex)
        End Try
        OpenUrl(Url)
    End Sub

    ''' <summary>
    ''' The token is built from the license id and the contract number. Editions other than
    ''' "Enterprise" also pass the current manager's first name, last name, middle name, registry
    ''' number and INN. Enterprise passes Nothing for the manager.
    ''' </summary>
    Private Function BuildDatamartAuthArgument() As String
        Dim License As String = LicenseService.License.license_id
        Dim Passwd As String = LicenseService.ContractNumber
        Dim ManagerForDM As gartaro.datamart.Client.Manager_for_auth = Nothing
        If "Enterprise" <> GARTAROState.ProductEdition Then
            ' Manager(0) needs a row for GARTAROState.Manager_id. If the table is empty the
            ' indexer throws, and the callers' Try blocks log that error.
            Dim currentManager = ManagerBO.GetById(GARTAROState.Manager_id).Manager(0)
            ManagerForDM = New gartaro.datamart.Client.Manager_for_auth() With {.name = currentManager.firstname, .surname = currentManager.lastname, .patronymic = currentManager.middlename, .efrsb_number = currentManager.efir_regnum, .inn = currentManager.inn}
        End If
        Return gartaro.datamart.Client.PrepareUrlArgument_auth(License, Passwd, ManagerForDM, Nothing)
    End Function

    Protected Function IsSectionChangedOrFirstLoad(currentSelection As String) As Boolean
        ' Plain Or evaluates both operands. The result is True when the requested section differs
        ' from the current one, or while the first load is still running.
        Return GARTAROState.CurrentSection <> currentSelection Or GARTAROState.IsFirstLoading
    End Function

    Protected Function IsRegistryMenuEnabled(currentSelection As String) As Boolean
        ' All the procedure-gated predicates follow this shape: (context present AND not already
        ' in the section) OR the section's enter flag OR first loading. For example, with no
        ' procedure selected, the enter flag False and first loading finished, the result is
        ' False.
        Return (GARTAROState.IsProcedureSelected AndAlso GARTAROState.RegistrySectionName <> currentSelection) Or GARTAROState.IsRegistrySectionEnter Or GARTAROState.IsFirstLoading
    End Function

    Protected Function IsMailMenuEnabled(currentSelection As String) As Boolean
        Return (GARTAROState.IsProcedureSelected AndAlso GARTAROState.MailSectionName <> currentSelection) Or GARTAROState.IsMailSectionEnter Or GARTAROState.IsFirstLoading
    End Function

    Protected Function IsRegistryProcedureEnabled(currentSelection As String) As Boolean
        ' Uses the same IsRegistrySectionEnter flag as IsRegistryMenuEnabled, but compares against
        ' RegistryProcedureSectionName.
        Return (GARTAROState.IsProcedureSelected AndAlso GARTAROState.RegistryProcedureSectionName <> currentSelection) Or GARTAROState.IsRegistrySectionEnter Or GARTAROState.IsFirstLoading
    End Function

    Protected Function IsRegistryCurSectionEnabled(currentSelection As String) As Boolean
        Return (GARTAROState.IsProcedureSelected AndAlso GARTAROState.RegistryCurSectionName <> currentSelection) Or GARTAROState.IsRegistryCurSectionEnter Or GARTAROState.IsFirstLoading
    End Function

    Protected Function IsBuildingsMenuEnabled(currentSelection As String) As Boolean
        ' Gated by IsBuilderDeptor rather than IsProcedureSelected, so the buildings section
        ' depends on the debtor kind and not on whether a procedure is chosen.
        Return (GARTAROState.IsBuilderDeptor AndAlso GARTAROState.BuildingsSectionName <> currentSelection) Or GARTAROState.IsRegistryBuildingsSectionEnter Or GARTAROState.IsFirstLoading
    End Function

    Protected Function IsMassaMenuEnabled(currentSelection As String) As Boolean
        Return (GARTAROState.IsProcedureSelected AndAlso GARTAROState.MassaSectionName <> currentSelection) Or GARTAROState.IsMassaSectionEnter Or GARTAROState.IsFirstLoading
    End Function

    ''' <summary>
    ''' True when the procedure or its parent is type 10 or 9. Also False when no manager-procedure
    ''' row exists. currentSelection does not affect the result.
    ''' </summary>
    Protected Function IsSpecialProcedureSelected(currentSelection As String) As Boolean
        ' Loads the manager-procedure row for GARTAROState.ManProcId from the data layer on every
        ' call. Nothing is cached.
        Dim mpm As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(GARTAROState.ManProcId)
        Dim result As Boolean
        If mpm.ManagerProcedure.Count > 0 Then
            ' Both procedure_id and p_parent_id are compared, so a procedure counts when either it
            ' or its parent maps to one of the two types.
            If mpm.ManagerProcedure(0).procedure_id.Equals(DBCommon.GetGuid(CType(10, DBCommon.ManagerProcedureType))) OrElse mpm.ManagerProcedure(0).p_parent_id.Equals(DBCommon.GetGuid(CType(10, DBCommon.ManagerProcedureType))) OrElse mpm.ManagerProcedure(0).procedure_id.Equals(DBCommon.GetGuid(CType(9, DBCommon.ManagerProcedureType))) OrElse mpm.ManagerProcedure(0).p_parent_id.Equals(DBCommon.GetGuid(CType(9, DBCommon.ManagerProcedureType))) Then
                result = True
            Else
                result = False
            End If
        Else
            result = False
        End If
        Return result
    End Function

    Protected Function IsExtendedProcedureSelected(currentSelection As String) As Boolean
        ' Same lookup and parent check as IsSpecialProcedureSelected, but the accepted type pair
        ' is 10 and 6. currentSelection is not used, and a missing row gives False.
        Dim mpm As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(GARTAROState.ManProcId)
        Dim result As Boolean
        If mpm.ManagerProcedure.Count > 0 Then
            If mpm.ManagerProcedure(0).procedure_id.Equals(DBCommon.GetGuid(CType(10, DBCommon.ManagerProcedureType))) OrElse mpm.ManagerProcedure(0).p_parent_id.Equals(DBCommon.GetGuid(CType(10, DBCommon.ManagerProcedureType))) OrElse mpm.ManagerProcedure(0).procedure_id.Equals(DBCommon.GetGuid(CType(6, DBCommon.ManagerProcedureType))) OrElse mpm.ManagerProcedure(0).p_parent_id.Equals(DBCommon.GetGuid(CType(6, DBCommon.ManagerProcedureType))) Then
                result = True
            Else
                result = False
            End If
        Else
            result = False
        End If
        Return result
    End Function

    Protected Function CanOpenCreditorsMeeting(currentSelection As String) As Boolean
        ' Unlike the other checks, this one has a side effect: every False result also shows an
        ' info message. Calling it only to test availability will therefore show that message to
        ' the user.
        Dim mpm As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(GARTAROState.ManProcId)
        ' The row must exist and the debtor must be a builder debtor before any type check
        ' happens.
        If mpm.ManagerProcedure.Count > 0 AndAlso GARTAROState.IsBuilderDeptor Then
            If mpm.ManagerProcedure(0).procedure_id.Equals(DBCommon.GetGuid(CType(6, DBCommon.ManagerProcedureType))) OrElse mpm.ManagerProcedure(0).p_parent_id.Equals(DBCommon.GetGuid(CType(6, DBCommon.ManagerProcedureType))) OrElse
               mpm.ManagerProcedure(0).procedure_id.Equals(DBCommon.GetGuid(CType(7, DBCommon.ManagerProcedureType))) OrElse mpm.ManagerProcedure(0).p_parent_id.Equals(DBCommon.GetGuid(CType(7, DBCommon.ManagerProcedureType))) OrElse
               mpm.ManagerProcedure(0).procedure_id.Equals(DBCommon.GetGuid(CType(8, DBCommon.ManagerProcedureType))) OrElse mpm.ManagerProcedure(0).p_parent_id.Equals(DBCommon.GetGuid(CType(8, DBCommon.ManagerProcedureType))) Then
                Return True
            End If
        End If
        ' Reached when no row exists, when the debtor is not a builder, or when neither the
        ' procedure nor its parent matches types 6, 7 or 8.
        Alert.Info(Nothing, "Собрание дольщиков доступно только для процедур банкротства должников-застройщиков в КП, ОД и ВУ.")
        Return False
    End Function

    Protected Function IsMassaSectionEnabled(currentSelection As String) As Boolean
        ' Unlike IsMassaMenuEnabled, this does not require a selected procedure. Being outside the
        ' massa section is enough.
        Return GARTAROState.MassaSectionName <> currentSelection Or GARTAROState.IsMassaSectionEnter Or GARTAROState.IsFirstLoading
    End Function

    Protected Function IsAccountingMenuEnabled(currentSelection As String) As Boolean
        Return GARTAROState.AccountingSectionName <> currentSelection Or GARTAROState.IsAccountingSectionEnter Or GARTAROState.IsFirstLoading
    End Function

    ''' <summary>
    ''' Ignores its argument and keeps the same signature as the other predicates.
    ''' </summary>
    Protected Function IsAlwaysEnabled(currentSelection As String) As Boolean
        Return True
    End Function

    Protected Function IsCashOperationsMenuEnabled(currentSelection As String) As Boolean
        ' Returns False only when currentSelection equals both RegistryCurSectionName and
        ' AccountingSectionName and neither the cash-operations enter flag nor first loading is
        ' set.
        Return GARTAROState.RegistryCurSectionName <> currentSelection Or GARTAROState.AccountingSectionName <> currentSelection Or GARTAROState.IsCashOperationsSectionEnter Or GARTAROState.IsFirstLoading
    End Function

    Protected Function IsNonPhysicalSectionEnabled(currentSelection As String) As Boolean
        ' The non-short-circuit And makes a physical debtor disable the section even during first
        ' loading.
        Return (GARTAROState.CurrentSection <> currentSelection Or GARTAROState.IsFirstLoading) And Not GARTAROState.IsPhysicalDeptor
    End Function

    Protected Function IsAssemblyMenuEnabled(currentSelection As String) As Boolean
        Return (GARTAROState.IsProcedureSelected AndAlso GARTAROState.AssemblySectionName <> currentSelection) Or GARTAROState.IsAssemblySectionEnter Or GARTAROState.IsFirstLoading
    End Function

    ''' <summary>
    ''' The panel is cleared before the view is added, so only one menu view is shown at a time.
    ''' LoadData runs after docking, once the view is in the panel.
    ''' </summary>
    Private Sub ShowArbitratorMenu(menuView As ArbitratorMenu)
        GARTAROState.MainForm.pnlRightBottom.Controls.Clear()
        GARTAROState.MainForm.pnlRightBottom.Controls.Add(menuView)
        menuView.Dock = DockStyle.Fill
        menuView.LoadData()
        ' On the very first opening the setting is only cleared. On every later opening the
        ' procedure task dialog is shown and then the task properties panel is closed.
        If Settings.Instance.IsFirstOpenManagerTasks Then
            Settings.Instance.IsFirstOpenManagerTasks = False
        Else
            GARTAROState.MainForm.ProcTaskShowDialog()
            ServiceCloseManagerTaskPropsPanel()
        End If
    End Sub

    ''' <summary>
    ''' Builds two or three entries: manager properties, "new manager" only when
    ''' Common.g_IsEnterprise is set, and then TemplateActions' EmptyAction.
    ''' </summary>
    Private ReadOnly Property FirstManagerMenuActions() As System.Collections.IList
        Get
            Dim firstMenuActions As New ArrayList()
            firstMenuActions.Add(New GALRIRIX.Common.UI.Base.Action("ManagerSettings", "Свойства управляющего"))
            If Common.g_IsEnterprise Then
                firstMenuActions.Add(New GALRIRIX.Common.UI.Base.Action(AppCommands.Manager.Create, "Новый управляющий"))
            End If
            firstMenuActions.Add(TemplateActions.ActionDefinitions.EmptyAction)
            Return firstMenuActions
        End Get
    End Property

    Private ReadOnly Property ManagerMenuActions() As GALRIRIX.Common.UI.Base.Action()
        Get
            Dim firstMenuActions As IList = FirstManagerMenuActions
            ' VB array bounds are upper indexes, so Count + Length - 1 gives exactly Count +
            ' Length slots. For example, 3 first actions and 5 section actions give an upper bound
            ' of 7, which is 8 elements.
            Dim menuActions As GALRIRIX.Common.UI.Base.Action() = New GALRIRIX.Common.UI.Base.Action(firstMenuActions.Count + (SectionCatalog.SectionActions.Length - 1)) {}
            Dim index As Integer = 0
            For Each firstAction As GALRIRIX.Common.UI.Base.Action In firstMenuActions
                menuActions(index) = firstAction
                index += 1
            Next

            For Each action As GALRIRIX.Common.UI.Base.Action In SectionCatalog.SectionActions
                menuActions(index) = action
                index += 1
            Next
            Return menuActions
        End Get
    End Property

    Private Sub RestoreLastSelection()
        ' Falls back when the stored manager differs from the registered one, when it is
        ' Guid.Empty, or when no manager-procedure link exists for the stored manager, procedure
        ' and debtor.
        If Settings.Instance.ALastManager <> Settings.Instance.LastManagerRegister OrElse Settings.Instance.ALastManager = Guid.Empty OrElse ManagerProcedureBO.GetManProcID(Settings.Instance.ALastManager, Settings.Instance.ALastProcedure, Settings.Instance.ALastDeptor, Nothing) = Guid.Empty Then
            ' Enterprise clears the whole selection. Other editions keep the stored manager but
            ' drop the debtor and the procedure.
            If Common.g_IsEnterprise Then
                SwitchManagerProcedure(Guid.Empty, Guid.Empty, Guid.Empty)
            Else
                SwitchManagerProcedure(Settings.Instance.ALastManager, Guid.Empty, Guid.Empty)
            End If
        Else
            ' SwitchManagerProcedure takes debtor before procedure, which is a different order
            ' from GetManProcID (manager, procedure, debtor).
            SwitchManagerProcedure(Settings.Instance.ALastManager, Settings.Instance.ALastDeptor, Settings.Instance.ALastProcedure)
        End If
    End Sub

    ''' <summary>
    ''' Re-applies the selection already held in GARTAROState. If that manager, procedure and debtor
    ''' no longer form a link, everything is switched to Guid.Empty.
    ''' </summary>
    Private Sub ApplyCurrentSelection()
        If ManagerProcedureBO.GetManProcID(GARTAROState.Manager_id, GARTAROState.ProcedureID, GARTAROState.DebtorID, Nothing) = Guid.Empty Then
            SwitchManagerProcedure(Guid.Empty, Guid.Empty, Guid.Empty)
        Else
            SwitchManagerProcedure(GARTAROState.Manager_id, GARTAROState.DebtorID, GARTAROState.ProcedureID)
        End If
    End Sub

    ''' <summary>
    ''' The Enterprise form with a real procedure shows manager, project group and the user's role
    ''' in that group. Every other case shows only the manager name. A DB-mode suffix and the
    ''' connection target are then appended.
    ''' </summary>
    Private Function BuildWindowTitle(manProcId As Guid) As String
        Dim bw As New StringBuilder()
        If manProcId <> Guid.Empty AndAlso Common.g_IsEnterprise Then
            Try
                ' Side effect: GARTAROState.ProjectGroup is replaced here, and the permission
                ' checks in the import methods later read it.
                GARTAROState.ProjectGroup = GARTARO.Data.CS.UserPermission.ProjectGroupController.Instance.GetByManProcId(manProcId)
                Dim userRole As ProjectGroupUserRole = GARTAROState.CurrentUser.UserRoles.FirstOrDefault(AddressOf IsInCurrentProjectGroup)
                ' "Неизвестно" stays in the title when the user has no role in this project group.
                Dim nameRole As String = "Неизвестно"
                If userRole IsNot Nothing Then
                    nameRole = userRole.Role.Title
                End If
                bw.AppendFormat("Помощник арбитражного управляющего ({0} - {1} - {2})", GARTAROState.ManagerName, GARTAROState.ProjectGroup.Title, nameRole)
            Catch ex As Exception
                bw.AppendFormat("Помощник арбитражного управляющего ({0} - {1})", GARTAROState.ManagerName, GARTAROState.ProjectGroup.Title)
            End Try
        Else
            bw.AppendFormat("Помощник арбитражного управляющего ({0})", GARTAROState.ManagerName)
        End If

        If Settings.Instance.IsLocalDB Then
            bw.Append(" [Автономный режим]")
        End If
        If Settings.Instance.DBConnectionType = "PG" Then
            ' For example, server "s", port 5432 and database "d" give " (Postgres\s:5432\d)".
            ' Non-PG connections show AConnectedDBPath instead.
            bw.AppendFormat(" (Postgres\{0}:{1}\{2})", Settings.Instance.PGDBServer, Settings.Instance.PGDBPort, Settings.Instance.PGDBName)
        Else
            bw.AppendFormat(" ({0})", Settings.Instance.AConnectedDBPath)
        End If
        Return bw.ToString()
    End Function

    ''' <summary>
    ''' Sets the debtor and procedure before the section checks below, because those checks read
    ''' GARTAROState.ProcedureID. GARTAROState.Manager_id is not changed here; currentManagerId is used only
    ''' to look up the manager-procedure link.
    ''' </summary>
    Public Sub SwitchManagerProcedure(ByVal currentManagerId As Guid, ByVal currentDeptorId As Guid, ByVal currentProcedureId As Guid)
        GARTAROState.DebtorID = currentDeptorId
        GARTAROState.ProcedureID = currentProcedureId
        ' Only queues a main form refresh. The views are actually refreshed at the end of the
        ' method.
        TaskScheduler.Instance.QueueMainFormRefresh()

        ' The Auction section is left for the massa section when the new procedure is neither type
        ' 10 nor type 6. Only the procedure itself is compared here, not its parent.
        If GARTAROState.CurrentSection.Equals("Auction") Then
            If Not GARTAROState.ProcedureID.Equals(DBCommon.GetGuid(CType(10, DBCommon.ManagerProcedureType))) Then
                If Not GARTAROState.ProcedureID.Equals(DBCommon.GetGuid(CType(6, DBCommon.ManagerProcedureType))) Then
                    OpenMassaSection()
                End If
            End If
        End If

        ' AssemblyDevelopers is kept only for a builder debtor whose procedure is type 7, 6 or 8.
        ' Any other debtor, or any other procedure type, moves the user to the assembly section.
        If GARTAROState.CurrentSection.Equals("AssemblyDevelopers") Then
            If (GARTAROState.IsBuilderDeptor AndAlso Not GARTAROState.ProcedureID.Equals(DBCommon.GetGuid(CType(7, DBCommon.ManagerProcedureType))) AndAlso Not GARTAROState.ProcedureID.Equals(DBCommon.GetGuid(CType(6, DBCommon.ManagerProcedureType))) AndAlso Not GARTAROState.ProcedureID.Equals(DBCommon.GetGuid(CType(8, DBCommon.ManagerProcedureType)))) OrElse Not GARTAROState.IsBuilderDeptor Then
                OpenAssemblySection()
            End If
        End If

        ' Starts as Guid.Empty so the switch-date update below still runs, with an empty id, when
        ' the lookup throws.
        Dim managerProcedureId As Guid = Guid.Empty
        Try
            managerProcedureId = ManagerProcedureBO.GetManProcID(currentManagerId, currentProcedureId, currentDeptorId, Nothing)
            ' The title is built inside the same Try. If that fails, the old title stays and
            ' ProjectGroup is cleared.
            GAppContext.Instance.MainForm.Text = BuildWindowTitle(managerProcedureId)
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при получении рабочей группы процедуры по типу, АУ и должнику:\r\n{0}", ex)
            GARTAROState.ProjectGroup = Nothing
        End Try

        Try
            ' A failed date update is only logged. The switch still completes.
            ManagerProcedureBO.UpdateGARTAROProcedureSwitchDate(managerProcedureId, Date.Now)
        Catch ex As Exception
            _log.Error("Ошибка при сохранении даты последнего переключения на процедуру.", ex)
        End Try
        ' RefreshMainViews already issues "Refresh", so with the call below the current section
        ' gets "Refresh" twice.
        RefreshMainViews()
        UpdateMenuActions()
        DoCommand("Refresh")
    End Sub

    ''' <summary>
    ''' Takes debtor and procedure from the manager-procedure row itself. Manager_id is not changed.
    ''' Row 0 must exist, because this lookup is not inside a Try and an empty result throws out of
    ''' the method.
    ''' </summary>
    Public Sub SwitchToProcedure(managerProcedureId As Guid)
        Dim manProcDS As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(managerProcedureId)
        GARTAROState.DebtorID = manProcDS.ManagerProcedure(0).deptor_id
        GARTAROState.ProcedureID = manProcDS.ManagerProcedure(0).procedure_id
        Try
            ' Here the title and switch date are handled before the refresh is queued, which is
            ' the reverse of SwitchManagerProcedure. The section redirects that follow are the
            ' same.
            GAppContext.Instance.MainForm.Text = BuildWindowTitle(managerProcedureId)
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при получении рабочей группы по идентфикатору процедуры: {0}\r\n{1}", managerProcedureId, ex)
            GARTAROState.ProjectGroup = Nothing
        End Try
        Try
            ManagerProcedureBO.UpdateGARTAROProcedureSwitchDate(managerProcedureId, Date.Now)
        Catch ex As Exception
            _log.Error("Ошибка при сохранении даты последнего переключения на процедуру.", ex)
        End Try
        TaskScheduler.Instance.QueueMainFormRefresh()
        If GARTAROState.CurrentSection.Equals("Auction") Then
            If Not GARTAROState.ProcedureID.Equals(DBCommon.GetGuid(CType(10, DBCommon.ManagerProcedureType))) Then
                If Not GARTAROState.ProcedureID.Equals(DBCommon.GetGuid(CType(6, DBCommon.ManagerProcedureType))) Then
                    OpenMassaSection()
                End If
            End If
        End If

        If GARTAROState.CurrentSection.Equals("AssemblyDevelopers") Then
            If (GARTAROState.IsBuilderDeptor AndAlso Not GARTAROState.ProcedureID.Equals(DBCommon.GetGuid(CType(7, DBCommon.ManagerProcedureType))) AndAlso Not GARTAROState.ProcedureID.Equals(DBCommon.GetGuid(CType(6, DBCommon.ManagerProcedureType))) AndAlso Not GARTAROState.ProcedureID.Equals(DBCommon.GetGuid(CType(8, DBCommon.ManagerProcedureType)))) OrElse Not GARTAROState.IsBuilderDeptor Then
                OpenAssemblySection()
            End If
        End If

        RefreshMainViews()
        UpdateMenuActions()
        DoCommand("Refresh")
    End Sub

    Private Sub RefreshMainViews()
        ' During first loading the menu actions and manager menu are not applied. The "Refresh"
        ' and "UpdateActionMenu" commands are still sent.
        If Not GARTAROState.IsFirstLoading Then
            ApplyMenuActions()
            ApplyManagerMenu()
        End If
        DoCommand("Refresh")
        DoCommand("UpdateActionMenu")
    End Sub

    Private Sub ReloadProcedureList()
        ' Order: the list is filled first, then "ProcedureChanging" reacts to it, and then the
        ' view is refreshed.
        DoCommand("FillProcedureList")
        DoCommand("ProcedureChanging")
        TaskScheduler.Instance.QueueMainFormRefresh()
        DoCommand("Refresh")
    End Sub

    Private Sub RunKvgAction()
        LicenseChecker.TransferWorkplace(GAppContext.Instance.MainForm)
    End Sub

    Private Sub RebuildProcedureList()
        TaskScheduler.Instance.QueueMainFormRefresh()

        ' The list is rebuilt from scratch. The first entry is the "all active" pseudo item, with
        ' empty debtor, procedure and link ids and the filter " a_done=0 ".
        GARTAROState.DebtorListItems.Clear()

        GARTAROState.DebtorListItems.Add(New DeviceIdentity("Все активные процедуры…", GARTAROState.Manager_id, Guid.Empty, Guid.Empty, Guid.Empty, " a_done=0 "))

        Dim ds As ManagerProcedureDS = ManagerProcedureBO.GetByManagerId(GARTAROState.Manager_id, CType(Nothing, IDbTransaction))
        For Each row As ManagerProcedureDS.ManagerProcedureRow In ds.ManagerProcedure.Rows
            ' Closed procedures are listed only when AManagerProcedureShowClosed is on.
            If row.closed = False OrElse Settings.Instance.AManagerProcedureShowClosed Then
                ' The label is "shortname: debtor name". For example, p_shortname "A" and d_name
                ' "B" give "A: B". The filter text selects rows by procedure_id and deptor_id.
                GARTAROState.DebtorListItems.Add(New DeviceIdentity(String.Format("{1}: {0}", row.d_name, row.p_shortname), row.manager_id, row.deptor_id, row.procedure_id, row.manproc_id, String.Format(" procedure_id='{0}' and deptor_id='{1}' ", row.procedure_id, row.deptor_id)))
            End If
        Next
        ' With no current activity item, the debtor and procedure are cleared so no stale
        ' selection remains.
        If GARTAROState.CurrentActivityItem Is Nothing Then
            GARTAROState.DebtorID = Guid.Empty
            GARTAROState.ProcedureID = Guid.Empty
        End If
    End Sub

    Public Sub EnableMainForm()
        GARTAROState.MainForm.SetFormEnabled(True)
    End Sub

    Public Sub DisableMainForm()
        GARTAROState.MainForm.SetFormEnabled(False)
    End Sub

    Public Sub CloseMainFormOk()
        ' DialogResult is set before Close so that whoever showed the form sees OK.
        GARTAROState.MainForm.DialogResult = DialogResult.OK
        GARTAROState.MainForm.Close()
    End Sub

    Public Sub ConfirmRelogin()
        Dim message As String = "Вы уверены что хотите войти под другим именем?"

        ' Only on Yes: auto-login is turned off and the saved password hash is cleared, so the
        ' restart asks for credentials. Open section windows are then closed before the restart.
        If Alert.YesNo(GARTAROState.MainForm, message) Then
            Settings.Instance.AIsAutoLogin = False
            Settings.Instance.APasswdHash = String.Empty
            SectionNavigator.Instance.CloseWindows()
            RestartMainForm()
        End If
    End Sub

    ''' <summary>
    ''' The AdminForm is shown and registered as GAppContext's main form before the current main
    ''' form is closed. MainFormIsInitialized is reset so initialization runs again. On No, nothing
    ''' changes.
    ''' </summary>
    Public Sub RestartInSettingsMode(Optional StartMaintenanceForm As Boolean = False)
        Dim message As String = "Приложение будет перезапущено в режиме настроек!" & vbCr & vbLf & "Продолжить?"

        If Alert.YesNo(GARTAROState.MainForm, message) Then
            SectionNavigator.Instance.CloseWindows()
            Dim re As New AdminForm()
            re.StartMaintenanceForm = StartMaintenanceForm
            re.Show()
            GAppContext.Instance.MainForm = re
            GARTAROState.MainFormIsInitialized = False
            GARTAROState.MainForm.Close()
        End If
    End Sub

    Public Sub ImportCashFrom1C()
        ' Only Enterprise checks permissions, using the CommonEmployer.Create operation for the
        ' current user and project group. Other editions go straight to the import.
        If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(GARTAROState.CurrentUser, GARTAROState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Return
        End If

        SendDatamartStatistic(CType(122, Interop.Datamart.DMStatisticSections))

        Dim image1CWindow As New CashImportOptionsForm(GARTAROState.ManProcId)

        ' Nothing is imported unless the options dialog returns OK. The dates and the three
        ' account ids come from that dialog.
        If image1CWindow.ShowDialog() = DialogResult.OK Then
            GARTAROState.MainForm.Cursor = Cursors.WaitCursor
            Dim imp As AccountTransactionImporter1C

            Try
                imp = New AccountTransactionImporter1C(GARTAROState.ManProcId, GARTAROState.DebtorID)
                imp.Import(GARTAROState.MainForm, image1CWindow.DateStart, image1CWindow.DateEnd, image1CWindow.Account1CId, image1CWindow.AccountGARTAROId, image1CWindow.AccountBankId)
            Finally
                GARTAROState.MainForm.Cursor = Cursors.Default
            End Try

            ' The log file named by the importer is shown modally after the import, and then the
            ' section is refreshed.
            Dim _form2View As New FormViewLog("Импорт расходов/доходов из 1С.Предприятие", imp.LogFileName, True)
            _form2View.ShowDialog(GARTAROState.MainForm)

            DoCommand("Refresh")
        End If
    End Sub

    ''' <summary>
    ''' Uses the same permission gate and statistic as the cash import, but has no options dialog.
    ''' The whole contact directory import runs at once.
    ''' </summary>
    Public Sub ImportContactsFrom1C()
        If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(GARTAROState.CurrentUser, GARTAROState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Return
        End If

        SendDatamartStatistic(CType(122, Interop.Datamart.DMStatisticSections))

        Dim imp As New ContactImportFrom1C()

        ' GARTAROState.View must be a Form, or the cast throws.
        imp.Import(CType(GARTAROState.View, Form))

        Dim _form2View As New FormViewLog("Импорт справочника контрагентов из 1С.Предприятие", imp.LogFileName, True)
        _form2View.ShowDialog(CType(GARTAROState.View, Form))

        DoCommand("Refresh")
    End Sub

    ''' <summary>
    ''' Same gate again. The import form gets the current view and ManProcId, writes a completion
    ''' line to its own log, and that log is then shown.
    ''' </summary>
    Public Sub ImportBankruptcyEstateFrom1C()
        If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(GARTAROState.CurrentUser, GARTAROState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Return
        End If

        SendDatamartStatistic(CType(122, Interop.Datamart.DMStatisticSections))

        Dim _form1 As New Km_Import_1c(GARTAROState.View, GARTAROState.ManProcId)

        _form1.Import()
        _form1.logReport.WriteLogText("Импорт конкурсной массы завершен.")

        Dim _form2View As New FormViewLog("Импорт конкурсной массы из 1С.Предприятие", _form1.logReport.LogFileName, True)
        _form2View.ShowDialog(CType(GARTAROState.View, Form))

        DoCommand("Refresh")
    End Sub

    ''' <summary>
    ''' When the manager row is found, the photo and read-only flag are applied and Manager_id is
    ''' re-read from the row. With no row, only the default male icon is set.
    ''' </summary>
    Public Sub ReloadManagerSelection()
        Dim mds As ManagerDS = ManagerBO.GetById(GARTAROState.Manager_id)
        If (mds.Manager.Count > 0) Then
            Me.ApplyManagerPhoto(mds.Manager(0))
            GARTAROState.Manager_id = mds.Manager(0).manager_id
        Else
            SetDefaultManagerPhoto()
        End If
    End Sub

    Private Sub SetDefaultManagerPhoto()
        SetManagerPhoto(True)
    End Sub

    ''' <summary>
    ''' True selects "user_man.png" and False selects "user_woman.png", so SetDefaultManagerPhoto
    ''' shows the male icon.
    ''' </summary>
    Private Sub SetManagerPhoto(Sex As Boolean)
        If (Sex) Then
            GARTAROState.MainForm.UserProfile.State.ManagerPhoto = GALRIRIX.GARTARO.UIBase.IconList.GetBitmapImage("user_man.png")
        Else
            GARTAROState.MainForm.UserProfile.State.ManagerPhoto = GALRIRIX.GARTARO.UIBase.IconList.GetBitmapImage("user_woman.png")
        End If
    End Sub

    Private Sub ApplyManagerPhoto(ManagerData As ManagerDS.ManagerRow)
        ' The form becomes read-only when any of the seven listed manager fields reads as empty.
        ' All seven must be filled to allow editing.
        GARTAROState.IsFormReadOnly = DBCommon.StringDBValue(ManagerData, "memberof", DBCommon.DBTypeEnum.DB_STRING) = String.Empty _
                OrElse DBCommon.StringDBValue(ManagerData, "a_index", DBCommon.DBTypeEnum.DB_STRING) = String.Empty _
                OrElse DBCommon.StringDBValue(ManagerData, "a_city", DBCommon.DBTypeEnum.DB_STRING) = String.Empty _
                OrElse DBCommon.StringDBValue(ManagerData, "inn", DBCommon.DBTypeEnum.DB_STRING) = String.Empty _
                OrElse DBCommon.StringDBValue(ManagerData, "sro_address", DBCommon.DBTypeEnum.DB_STRING) = String.Empty _
                OrElse DBCommon.StringDBValue(ManagerData, "member_no", DBCommon.DBTypeEnum.DB_STRING) = String.Empty _
                OrElse DBCommon.StringDBValue(ManagerData, "efir_regnum", DBCommon.DBTypeEnum.DB_STRING) = String.Empty
        ' A stored photo takes priority. Without one, the sex field chooses the icon.
        If ManagerData.Isfoto_imageNull() = True Then
            SetManagerPhoto(DBCommon.BoolDBValue(ManagerData, "sex"))
        Else
            GARTAROState.MainForm.UserProfile.State.SetPhoto(ManagerData.foto_image)
        End If
    End Sub

    Public Sub EditManager()
        ' The edit form gets the current manager id and False. The selection is reloaded only when
        ' the dialog returns OK, so a cancel leaves the photo and the read-only flag as they were.
        Dim mdof As New ManagerEditForm(GARTAROState.Manager_id, False)
        If (mdof.ShowDialog(GARTAROState.MainForm) = DialogResult.OK) Then
            ReloadManagerSelection()
        End If
    End Sub

End Class
End Namespace
