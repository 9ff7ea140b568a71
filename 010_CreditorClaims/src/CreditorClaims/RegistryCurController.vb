' Manages the current-claims registry section. The base controller prints the current-claims
' report, runs mass repayment, tracks which section radio is checked and builds the queue menus. A
' derived controller adds creditor-level commands (properties, card, delete) for the selected
' registry rows. Both constructors store the new instance in shared fields, and
' IsPhysicalProcedure reads the base one, so a controller must exist before that check or any menu
' builder that calls it runs. Each command passes EnabledCommand before DoCommand, unhandled ids
' fall back to the base class, and dialogs closed with OK trigger a "Refresh" command.
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.Common.UI.Base
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Common.Common
Imports GARTARO.Common.CS
Imports GALRIRIX.GARTARO.Reports
Imports GALRIRIX.GARTARO.Reports.CS
Imports log4net

Namespace CreditorClaims
Public Class RegistryCurController
    Inherits SectionController

    ''' <summary>
    ''' Every constructor of this class sets this field, including CreditorRegistryController's
    ''' through MyBase.New. It therefore holds the most recently created controller of either type.
    ''' </summary>
    Private Shared _currentInstance As RegistryCurController = Nothing

    ''' <summary>
    ''' Returns True when the selected procedure's ID matches the _e or _mr manager procedure type
    ''' GUID, or when its manager procedure row has a parent ID matching either. It needs
    ''' RegistryCurControllerInstance to be set. When the direct match fails, each call queries
    ''' ManagerProcedureBO.
    ''' </summary>
    Public Shared Function IsPhysicalProcedure() As Boolean
        Dim guid_e As Guid = DBCommon.GetGuid(DBCommon.ManagerProcedureType._e)
        Dim guid_mr As Guid = DBCommon.GetGuid(DBCommon.ManagerProcedureType._mr)
        Dim current_proc As Guid = RegistryCurControllerInstance.GARTAROState.ProcedureID
        If current_proc = guid_e OrElse current_proc = guid_mr Then
            Return True
        Else
            Dim _tbl As ManagerProcedureDS.ManagerProcedureDataTable _
                = ManagerProcedureBO.GetByManProcId(RegistryCurControllerInstance.GARTAROState.ManProcId).ManagerProcedure
            ' Only the first row is examined. An empty table or a null parent ID goes straight to
            ' False.
            If _tbl.Count > 0 AndAlso Not _tbl(0).Isp_parent_idNull Then
                Dim parent_proc_id As Guid = _tbl(0).p_parent_id
                If parent_proc_id = guid_e OrElse parent_proc_id = guid_mr Then
                    Return True
                End If
            End If
            Return False
        End If
    End Function

    Public Sub New(ByVal view As IView)
        MyBase.New(view)
        _currentInstance = Me
    End Sub

    Public Shared Property RegistryCurControllerInstance() As RegistryCurController
        Get
            Return _currentInstance
        End Get
        Set(ByVal value As RegistryCurController)
            _currentInstance = value
        End Set
    End Property

    ''' <summary>
    ''' Дополнительное меню
    ''' </summary>
    Public Shared Function CreateOtherMenu() As Action
        ' Both submenus get the same flag from two separate IsPhysicalProcedure calls, so they
        ' agree on offering four or five queues.
        Return New ActionToolbar("OtherMenu", "Ещё", String.Empty, ActionTypes._MENU_, _
                                 New Action() _
                                 {
                                     ActionCatalog.CreateDistributeMoneyAction(IsPhysicalProcedure()), _
                                     ActionCatalog.CreateMoveToQueueMenu(IsPhysicalProcedure()) _
                                 }) With {.IsVisibleText = True}
    End Function

    Public Overrides Function EnabledCommand(ByVal cmd As String) As Boolean
        Dim _enable As Boolean = GARTAROState.IsProcedureSelected

        Select Case cmd
            ' Print, grid settings, filters and mass repayment are available only while a
            ' procedure is selected. Any other id defers to SectionController.
            Case "PrintRegistryCurrent", "GridSettingsMenu", "Filters", "MassRepaymentClaims"
                Return _enable

            Case Else
                Return MyBase.EnabledCommand(cmd)
        End Select
    End Function

    Public Overrides Function CheckedCommand(ByVal cmd As String) As Boolean

        ' The two section actions are radio items. Each is checked when the state's CurrentSection
        ' equals its own command id.
        Select Case cmd
            Case "RegistryClaimCurSection"
                Return GARTAROState.CurrentSection = "RegistryClaimCurSection"

            Case "RegistryCreditorCurSection"
                Return GARTAROState.CurrentSection = "RegistryCreditorCurSection"

            Case Else
                Return MyBase.CheckedCommand(cmd)
        End Select
    End Function

    ''' <summary>
    ''' Пункты очередей с суффиксом "-я очередь"
    ''' </summary>
    Public Shared Function CreateQueueActions(Optional ByVal isPhysicalProcedure As Boolean = False) As Action()
        ' Example with five names: without isPhysicalProcedure there are five items, "1-я очередь" to "5-я
        ' очередь". With isPhysicalProcedure the array has length four and holds only the first four queues.
        Dim count As Integer = RegistryMenuNames.DistributeClaimNames.Count()

        Dim actions As Action()
        If isPhysicalProcedure Then
            ' New Action(count - 2) declares an upper bound, not a length, so this array has count
            ' - 1 slots.
            actions = New Action(count - 2) {}
        Else
            actions = New Action(count - 1) {}
        End If

        For i As Integer = 0 To count - 1
            ' Slots are filled by position, so each command id from DistributeClaimNames lines up
            ' with the caption "{i+1}-я очередь". With the flag set, indices 4 and above are
            ' skipped.
            If (isPhysicalProcedure AndAlso i < 4) OrElse Not isPhysicalProcedure Then
                actions(i) = New Action(RegistryMenuNames.DistributeClaimNames(i), String.Format("{0}-я очередь", i + 1))
            End If
        Next

        Return actions
    End Function

    Public Overrides Sub DoCommand(ByVal cmd As String)
        ' Disabled commands are ignored without any message, so a command id must also be enabled
        ' by an EnabledCommand override before it can run.
        If Not EnabledCommand(cmd) Then Return
        ' Finally resets the wait cursor even when a handler throws, and exceptions go to an error
        ' box instead of propagating. A nested DoCommand("Refresh") resets it to the default in
        ' its own Finally.
        GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor

        Try

            Select Case cmd
                Case "PrintRegistryCurrent" : ПечатьТекущих()
                Case "MassRepaymentClaims" : МассовоеПогашение()
                Case Else
                    MyBase.DoCommand(cmd)
            End Select
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
        Finally
            GAppContext.Instance.MainForm.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' In enterprise mode the user needs the Create operation right for the project group. If there
    ''' is no main debtor account, the user is warned but may still continue, and answering no stops
    ''' here. The section refreshes only when the repayment dialog closes with OK.
    ''' </summary>
    Private Sub МассовоеПогашение()
        If g_IsEnterprise AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable( _
            CreditorClaims.GartaroState.CurrentUser, GARTAROState.ProjectGroup, _
            AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
            Return
        End If

        If Not DeptorAccountBO.HasMainDeptorAccount(GARTAROState.ManProcId) Then

            If Not Alert.YesNo(Nothing, "Для массового погашения требований необходимо создать основной счёт должника. Это можно сделать на форме свойств должника, на вкладке ""счета""." & vbNewLine & vbNewLine & "Открыть форму массового погашения требований?") Then
                Return
            End If

        End If

        ' Using disposes the modal form after it closes, whatever the result.
        Using _form As New MassRepaymentForm(GARTAROState.ManProcId, GARTAROState.ProcedureID)
            If _form.ShowDialog(CType(GARTAROState.MainForm, IWin32Window)) = DialogResult.OK Then
                DoCommand("Refresh")
            End If
        End Using
    End Sub

    ''' <summary>
    ''' The print menu holds one shared action whose id, PrintRegistryCurrent, is the one DoCommand
    ''' routes to ПечатьТекущих.
    ''' </summary>
    Public Overrides ReadOnly Property PrintActions() As Action()
        Get
            Return New Action() {SectionController.PrintActionSet.PrintRegistryCurrentAction}
        End Get
    End Property

    ''' <summary>
    ''' Builds the current-claims registry report. It checks the Create right in enterprise mode and
    ''' takes options from CurrentRegistryForm. It then loads the procedure's claims and fills a
    ''' RegistryCurrentContext with dates, names and filtered rows for the report library.
    ''' </summary>
    Private Sub ПечатьТекущих()
        If g_IsEnterprise AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable( _
            CreditorClaims.GartaroState.CurrentUser, GARTAROState.ProjectGroup, _
            AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
            Return
        End If

        Dim form As New CurrentRegistryForm
        If form.ShowDialog() <> DialogResult.OK Then Return

        Dim registryCurrentData As New CreditorRegistryDS
        CreditorClaimBO.GetListCurrent(GARTAROState.ManProcId, registryCurrentData, _
                                       0, True, Not form.OnlyUnpaidClaims)

        Dim regContext As New RegistryCurrentContext()
        Dim proc = ManagerProcedureBO.GetById(CreditorClaims.GartaroState.Manager_ID, GARTAROState.ProcedureID, GARTAROState.DebtorID).ManagerProcedure(0)

        ' The resolution date takes precedence over procedure_start when present. The manager
        ' assignment date below follows the same pattern.
        If proc.Isproc_start_resoluteNull() Then
            regContext.DateStart = proc.procedure_start
        Else
            regContext.DateStart = proc.proc_start_resolute
        End If

        regContext.DateFinish = Date.Now

        ' For this debtor kind the name is put into the genitive case, and the debtor row's sex
        ' field picks the form. Otherwise the name is used as returned.
        If GARTAROState.IsPhysicalDeptor Then
            Dim deptor_name = DeptorBO.GetDeptorName(proc.deptor_id, Nothing, Nothing)
            Dim deptorRow = DeptorBO.GetById(proc.deptor_id).Deptor(0)
            regContext.DeptorName = ExclusionWordsName.GetFIOToPadezh(deptor_name, Padezh.Родительный_падеж, Not CBool(deptorRow.sex))
        Else
            regContext.DeptorName = DeptorBO.GetDeptorName(proc.deptor_id, Nothing, Nothing)
        End If

        regContext.ManagerTitle = ProcedureBO.GetById(GARTAROState.ProcedureID, Nothing).Procedure(0).managertitle

        regContext.ManagerShortname = GetManagerName(proc.manager_id)

        If proc.Isassigned_manager_resoluteNull() Then
            regContext.DateAssignedManager = proc.assigned_manager_date
        Else
            regContext.DateAssignedManager = proc.assigned_manager_resolute
        End If

        ' procedure_continue wins when set. Otherwise procedure_finish is used if present, and if
        ' both are null DateProcedureEnd keeps its default.
        If proc.Isprocedure_continueNull() Then
            If Not proc.Isprocedure_finishNull() Then regContext.DateProcedureEnd = proc.procedure_finish
        Else
            regContext.DateProcedureEnd = proc.procedure_continue
        End If


        Dim selectedClaims As IEnumerable(Of CreditorRegistryDS.CreditorClaimRow)
        ' Both branches drop claims dated after now. Unpaid mode also drops fully paid claims:
        ' with claim_sum 100, a claim with _sum_paid 100 is excluded and one with _sum_paid 40 is
        ' kept.
        If form.OnlyUnpaidClaims Then
            selectedClaims = From claim In registryCurrentData.CreditorClaim Where claim.claim_sum <> claim._sum_paid AndAlso Not claim.claim_date > Date.Now Select claim
        Else
            selectedClaims = From claim In registryCurrentData.CreditorClaim Where claim.claim_date <= Date.Now Select claim
        End If

        Dim reportData = New DataTable
        ' CopyToDataTable throws on an empty sequence. With no matching claims, the empty
        ' DataTable created above is kept instead.
        If selectedClaims.Count > 0 Then
            reportData = selectedClaims.CopyToDataTable()
        End If

        ' Merging into a fresh typed CreditorRegistryDS puts the filtered rows back into the typed
        ' CreditorClaim table that the report context carries.
        Dim ds = New CreditorRegistryDS()
        ds.CreditorClaim.Merge(reportData)

        regContext.Data = ds

        'Генерация отчета
        regContext.IsPhysicalProcedure = IsPhysicalProcedure()
        regContext.ProcedureId = GARTAROState.ProcedureID
        regContext.GroupAward = form.GroupAwardLines
        regContext.PrintClaimDate = form.ByClaimDate
        regContext.PrintClaimProcedure = form.ByProcedure
        regContext.OnlyNotPayedClaims = form.OnlyUnpaidClaims

        ' The factory builds the document for the common::registry_current key from the filled
        ' context. ERegistryCurrent is then added as an element, and GenerationController produces
        ' the output.
        Dim doc = ReportLib.DocumentFactory.TheInstance.Produce("common::registry_current", regContext)
        doc.AddElement(New ERegistryCurrent())

        Call New ReportLib.GenerationController(doc, False).Generate()
    End Sub

    ''' <summary>
    ''' Formats "F. M. Lastname" from the manager row. First and middle names each add their first
    ''' letter and ". " only when non-null and non-empty, so first name "Anna", an empty middle name
    ''' and last name "Smith" give "A. Smith". Expects ManagerBO to return at least one row.
    ''' </summary>
    Public Function GetManagerName(ByVal managerId As Guid) As String

        Dim managerFullNameShort As String = String.Empty
        Dim manager_row = ManagerBO.GetById(managerId).Manager(0)

        If Not manager_row.IsfirstnameNull() AndAlso manager_row.firstname <> "" Then managerFullNameShort = manager_row.firstname.Substring(0, 1) & ". "

        If Not manager_row.IsmiddlenameNull() AndAlso manager_row.middlename <> "" Then managerFullNameShort += manager_row.middlename.Substring(0, 1) & ". "

        managerFullNameShort += manager_row.lastname

        Return managerFullNameShort
    End Function

    ''' <summary>
    ''' Holds the shared action definitions for the section's toolbars and menus. Their command ids
    ''' are the strings that EnabledCommand, CheckedCommand and DoCommand match, such as
    ''' DelCreditor, CreditorCard and the two section ids. Shared fields are created once, so the
    ''' same Action objects appear in several menus.
    ''' </summary>
    Public Class ActionCatalog

        ''' <summary>
        ''' Текущие требования
        ''' </summary>
        Public Shared ClaimSectionAction As _
            New Action("RegistryClaimCurSection", "Текущие требования", "claim-list.png", ActionTypes.Radio)

        ''' <summary>
        ''' Кредиторы по ТТ
        ''' </summary>
        Public Shared CreditorSectionAction As _
            New Action("RegistryCreditorCurSection", "Кредиторы по ТТ", "creditor-list.png", ActionTypes.Radio)


        ''' <summary>
        ''' Свойства кредитора
        ''' </summary>
        Public Shared CreditorPropsAction As _
            New Action("CreditorProps", "Свойства", "TOpenInfo.png")

        ''' <summary>
        ''' Удалить кредитора из реестра
        ''' </summary>
        Public Shared DelCreditorAction As Action = _
            New ActionToolbar("DelCreditor", "Удалить", "TDelete.png") With {.IsVisibleText = True}

        ''' <summary>
        ''' Карта кредитора
        ''' </summary>
        Public Shared CreditorCardAction As _
             New Action("CreditorCard", "Карта кредитора", String.Empty)

        ''' <summary>
        ''' Выводим дополнительное меню
        ''' </summary>
        Public Shared OtherMenuAction As _
             New ActionToolbar("OtherMenu", "Ещё", String.Empty, ActionTypes._MENU_, New Action() {CreditorCardAction}) With {.IsVisibleText = True}

        ''' <summary>
        ''' Печать реестра
        ''' </summary>
        Public Shared PrintRegistryAction As Action = _
              New ActionToolbar("PrintRegistryCurrent", "Печать реестра", "TPrint.png") With {.IsVisibleText = True}

        ''' <summary>
        ''' Погашение требований
        ''' </summary>
        Public Shared MassRepaymentAction As Action = _
              New ActionToolbar("MassRepaymentClaims", "Погасить требования", "new_claim.png") With {.IsAdd = True, .IsVisibleText = True}

        ''' <summary>
        ''' Свойства требования
        ''' </summary>
        Public Shared ClaimPropsAction As _
            New Action("ClaimProps", "Свойства", "TOpenInfo.png")

        ''' <summary>
        ''' Удалить требование
        ''' </summary>
        Public Shared DelClaimAction As Action = _
             New ActionToolbar("DelClaim", "Удалить", "TDelete.png") With {.IsVisibleText = True}

        ''' <summary>
        ''' Клонировать требование
        ''' </summary>
        Public Shared CloneClaimAction As Action = _
             New ActionToolbar("CloneClaim", "Клонировать", "TCopy.png") With {.IsVisibleText = True}

        ''' <summary>
        ''' Перенести данное требование в первую очередь
        ''' </summary>
        Public Shared FirstQueueAction As _
          New Action("MoveClaimToFirstQueue", "1-я очередь", String.Empty)

        ''' <summary>
        ''' Перенести данное требование во вторую очередь
        ''' </summary>
        Public Shared SecondQueueAction As _
          New Action("MoveClaimToSecondQueue", "2-я очередь", String.Empty)

        ''' <summary>
        ''' Перенести данное требование в третью очередь
        ''' </summary>
        Public Shared ThirdQueueAction As _
          New Action("MoveClaimToThirdQueue", "3-я очередь", String.Empty)

        ''' <summary>
        ''' Перенести данное требование в четвертую очередь
        ''' </summary>
        Public Shared FourthQueueAction As _
          New Action("MoveClaimToFourthQueue", "4-я очередь", String.Empty)


        ''' <summary>
        ''' Перенести данное требование в пятую очередь
        ''' </summary>
        Public Shared FifthQueueAction As _
          New Action("MoveClaimToFifthQueue", "5-я очередь", String.Empty)

        ''' <summary>
        ''' Новое требование 1-й очереди
        ''' </summary>
        Public Shared NewClaimFirstQueueAction As _
            New Action("NewClaim1", StringUtils.RegistryQueueName(11, 0, False, Padezh.Именительный_падеж))


        ''' <summary>
        ''' Новое требование 2-й очереди
        ''' </summary>
        Public Shared NewClaimSecondQueueAction As _
            New Action("NewClaim2", StringUtils.RegistryQueueName(12, 0, False, Padezh.Именительный_падеж))


        ''' <summary>
        ''' Новое требование 3-й очереди
        ''' </summary>
        Public Shared NewClaimThirdQueueAction As _
            New Action("NewClaim3", StringUtils.RegistryQueueName(13, 0, False, Padezh.Именительный_падеж))


        ''' <summary>
        ''' Новое требование 4-й очереди
        ''' </summary>
        Public Shared NewClaimFourthQueueAction As _
            New Action("NewClaim4", StringUtils.RegistryQueueName(14, 0, False, Padezh.Именительный_падеж))

        ''' <summary>
        ''' Новое требование 5-й очереди
        ''' </summary>
        Public Shared NewClaimFifthQueueAction As _
           New Action("NewClaim5", StringUtils.RegistryQueueName(15, 0, False, Padezh.Именительный_падеж))


        ''' <summary>
        ''' Зарегистрировать требование
        ''' </summary>
        Public Shared Function CreateNewClaimMenu(ByVal mode As BuilderMode) As Action
            ' The registration menu offers queues one to four when IsPhysicalProcedure is true and
            ' one to five otherwise, matching the queue and move menus. It is built as a MixButton
            ' toolbar marked as an add action.
            Dim newClaimActions As Action()
            If RegistryCurController.IsPhysicalProcedure() Then
                newClaimActions = New Action() {NewClaimFirstQueueAction, NewClaimSecondQueueAction, NewClaimThirdQueueAction, NewClaimFourthQueueAction}
            Else
                newClaimActions = New Action() {NewClaimFirstQueueAction, NewClaimSecondQueueAction, NewClaimThirdQueueAction, NewClaimFourthQueueAction, NewClaimFifthQueueAction}
            End If
            Return New ActionToolbar("NewClaimMenu", "Зарегистрировать требование", "new_claim.png", ActionTypes.MixButton, newClaimActions) With {.IsAdd = True, .IsVisibleText = True}
        End Function

        ''' <summary>
        ''' Распределить сумму
        ''' </summary>
        Public Shared Function CreateDistributeMoneyAction(ByVal isPhysicalProcedure As Boolean) As Action
            ' The submenu items come from CreateQueueActions, so their count follows the same
            ' flag.
            Return New ActionToolbar("DistrributeMoney", "Распределить сумму", String.Empty, ActionTypes._MENU_, RegistryCurController.CreateQueueActions(isPhysicalProcedure))
        End Function

        ''' <summary>
        ''' Перенести в другую очередь
        ''' </summary>
        Public Shared Function CreateMoveToQueueMenu(ByVal isPhysicalProcedure As Boolean) As Action

            ' When isPhysicalProcedure is set the menu offers four queues, the same limit CreateQueueActions
            ' applies.
            If isPhysicalProcedure Then
                Return New ActionToolbar("MoveClaimToOtherQueueMenu", "Перенести в другую очередь", String.Empty, ActionTypes._MENU_, New Action() {FirstQueueAction, SecondQueueAction, ThirdQueueAction, FourthQueueAction}) With {.IsVisibleText = True}
            Else
                Return New ActionToolbar("MoveClaimToOtherQueueMenu", "Перенести в другую очередь", String.Empty, ActionTypes._MENU_, New Action() {FirstQueueAction, SecondQueueAction, ThirdQueueAction, FourthQueueAction, FifthQueueAction}) With {.IsVisibleText = True}
            End If

        End Function

    End Class

End Class

#Region "Реестр кредиторов"
''' <summary>
''' Gives a creditor-level view of the same registry, working on CreditorRegistryRow selections. It
''' adds creditor properties, card and delete commands. Printing, mass repayment and all other
''' commands go to RegistryCurController.
''' </summary>
Public Class CreditorRegistryController
    Inherits RegistryCurController

    ''' <summary>
    ''' Used by the creditor card to record failures of the access-level check.
    ''' </summary>
    Private ReadOnly _log As ILog = LogManager.GetLogger(GetType(CreditorRegistryController))
    ''' <summary>
    ''' Both the constructor and CreateInstance assign this field. Constructing also replaces the
    ''' base class's shared instance.
    ''' </summary>
    Private Shared _creditorInstance As CreditorRegistryController = Nothing

    Public Sub New(ByVal view As IView)
        MyBase.New(view)
        _creditorInstance = Me
    End Sub

    ''' <summary>
    ''' Casts the state's current row, so any other row type raises InvalidCastException. Callers
    ''' therefore need a creditor row to be current.
    ''' </summary>
    Private ReadOnly Property CreditorRow() As CreditorRegistryDS.CreditorRegistryRow
        Get
            Return DirectCast(GARTAROState.CurrentRow, CreditorRegistryDS.CreditorRegistryRow)
        End Get
    End Property

    ''' <summary>
    ''' Контроллер реестра кредиторов по текущим требованиям
    ''' </summary>
    Public Shared Property RegistryCreditorCurControllerInstance() As CreditorRegistryController
        Get
            Return _creditorInstance
        End Get
        Set(ByVal value As CreditorRegistryController)
            _creditorInstance = value
        End Set
    End Property

    ''' <summary>
    ''' Регистрация контроллера реестра кредиторов
    ''' </summary>
    Public Shared Sub CreateInstance(ByVal view As IView)
        ' The constructor already stores the new controller here, and it also becomes
        ' RegistryCurControllerInstance.
        _creditorInstance = New CreditorRegistryController(view)
    End Sub

    ''' <summary>
    ''' Видимость комманд
    ''' </summary>
    ''' <param name="cmd"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function EnabledCommand(ByVal cmd As String) As Boolean
        Dim _enable As Boolean = GARTAROState.IsProcedureSelected

        Select Case cmd
            ' Управление если выбрана одна запись
            Case "CreditorProps", "CreditorCard", "BEnter"
                ' Properties, card and Enter need exactly one selected row. Delete accepts any
                ' non-empty selection, and both need a selected procedure.
                Return _enable AndAlso GARTAROState.IsSingle
            ' Управление если выбраны любые записи (т.е. больше 0)
            Case "DelCreditor", "BDelete"
                Return _enable AndAlso GARTAROState.IsHasSelection
            Case Else
                Return MyBase.EnabledCommand(cmd)
        End Select


    End Function

    ''' <summary>
    ''' Обработка команд
    ''' </summary>
    ''' <param name="cmd"></param>
    ''' <remarks></remarks>
    Public Overrides Sub DoCommand(ByVal cmd As String)
        If Not EnabledCommand(cmd) Then Return
        GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
        Try
            Select Case cmd
                ' Double click and Enter open the same properties dialog as CreditorProps.
                Case "CreditorProps", "DClick", "BEnter"
                    ИзменитьСвойстваКредитора()
                Case "DelCreditor", "BDelete"
                    УдалитьКредитораИзРеестра()
                ' BInsert is matched and does nothing, so it never reaches the base DoCommand.
                Case "BInsert"

                Case "CreditorCard"
                    КарточкаКредитора()

                Case Else
                    MyBase.DoCommand(cmd)
            End Select
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
        Finally
            GAppContext.Instance.MainForm.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Uses the shared OtherMenuAction, whose submenu holds only the creditor card, not the queue
    ''' menus that CreateOtherMenu builds.
    ''' </summary>
    Public Overrides ReadOnly Property ToolbarActions() As Action()
        Get
            Return New Action() { _
                ActionCatalog.PrintRegistryAction, ActionCatalog.DelCreditorAction, ActionCatalog.OtherMenuAction}

        End Get
    End Property

    Public Overrides ReadOnly Property PopupActions() As Action()
        Get
            ' The popup reuses the same shared delete and other-menu objects as the toolbar.
            Return New Action() {ActionCatalog.CreditorPropsAction, ActionCatalog.DelCreditorAction, ActionCatalog.OtherMenuAction}

        End Get
    End Property

    ''' <summary>
    ''' A null number_line is passed to the dialog as an empty string. The dialog also receives the
    ''' row's registry id and queue plus the procedure's ManProcId, and OK triggers a refresh.
    ''' </summary>
    Private Sub ИзменитьСвойстваКредитора()
        Dim column_claimNumberText = String.Empty
        If Not CreditorRow.Isnumber_lineNull Then
            column_claimNumberText = CreditorRow.number_line.ToString()
        End If
        Dim form As New CreditorEditDialog(CreditorRow.registry_id, CreditorRow.queue, 0, GARTAROState.ManProcId, column_claimNumberText)
        If form.ShowDialog() = DialogResult.OK Then
            DoCommand("Refresh")
        End If
    End Sub


    Private Sub КарточкаКредитора()
        Try
            ' Opening the card requires the Update right. If the check itself throws, the error is
            ' logged and the dialog does not open.
            If g_IsEnterprise AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable( _
                CreditorClaims.GartaroState.CurrentUser, GARTAROState.ProjectGroup, _
                AppCommands.CommonEmployer.Update) Then
                Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Return
        End Try
        ' The card opens for the current row's contact and manager procedure, and OK refreshes the
        ' section.
        Dim formContact = New CreditorContactDialog(Me.CreditorRow.contact_id, Me.CreditorRow.manproc_id, False, False)
        If formContact.ShowDialog() = DialogResult.OK Then
            DoCommand("Refresh")
        End If
    End Sub


    ''' <summary>
    ''' Requires the Delete right in enterprise mode and a yes answer to a warning that all claims
    ''' of these creditors are deleted too. All selected rows go to CreditorRegistryBO.Delete
    ''' together, and the section refreshes only when it returns True.
    ''' </summary>
    Private Sub УдалитьКредитораИзРеестра()

        If g_IsEnterprise AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable( _
            CreditorClaims.GartaroState.CurrentUser, GARTAROState.ProjectGroup, _
            AppCommands.CommonEmployer.Delete) Then
            Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
            Return
        End If

        Dim claimMessage = "Вы действительно хотите удалить выделенные записи о кредиторах из реестра?"
        claimMessage &= vbNewLine & "Внимание! Будут удалены все требования этих кредиторов."

        If Not Alert.YesNo(GARTAROState.MainForm, claimMessage) Then Exit Sub

        Dim list = GARTAROState.SelectedRows
        Dim already_paid As Boolean = False, in_process As Boolean = False, totalSum As Decimal = Decimal.Zero, claimTotal As Decimal = Decimal.Zero
        If CreditorRegistryBO.Delete(list, already_paid, Nothing, in_process, totalSum, claimTotal) Then
            DoCommand("Refresh")
        End If

    End Sub

End Class
#End Region
End Namespace
