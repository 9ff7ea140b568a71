' Drives the creditor-claims actions screen. It turns toolbar, popup and grid command names into
' dialogs and business-object calls on the selected action row. DoCommand first asks
' EnabledCommand, which reads GARTAROState selection flags and the ActionGridViewState held by the
' content view. It then runs a private handler under a wait cursor and shows any exception in an
' error box. Most handlers check a permission in enterprise mode, open a modal form, and on OK
' write through a BO and call DoCommand("Refresh"). The last built controller is kept in the
' shared ActionControllerInstance, and ActionDefinitions holds the shared buttons whose ids are
' the command names.
Imports System.Data.OleDb
Imports GARTARO.Common.CS.AppCommands
Imports GARTARO.Data.CS.UserPermission
Imports GARTARO.Domain
Imports GARTARO.UserPermission
Imports log4net
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Reports
Imports GALRIRIX.GARTARO.Reports.BO
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.Common.UI.Base

Namespace CreditorClaims
''' <summary>
''' Section controller for the actions grid. Its constructor stores the new object as
''' ActionControllerInstance, so building a second controller replaces the shared reference.
''' </summary>
Public Class ActionController
    Inherits SectionController

    ''' <summary>
    ''' Backing field for ActionControllerInstance; it stays Nothing until the first controller is
    ''' constructed.
    ''' </summary>
    Private Shared _instance As ActionController = Nothing

    ''' <summary>
    ''' Logger for this controller; AddDocumentAction is the one place that writes to it, when an
    ''' OleDbException occurs.
    ''' </summary>
    Dim _log As ILog = log4net.LogManager.GetLogger("ActionController")

    ''' <summary>
    ''' Fixed template ids kept per instance; ReadOnly only stops the field from being reassigned.
    ''' </summary>
    Private ReadOnly _primaryTemplateIds As Long() = {319, 10045, 10114, 10151, 10383, 10447}

    Private ReadOnly _secondaryTemplateIds As Long() = {324, 10156, 10356, 10357}

    ''' <summary>
    ''' Maps a template id to its request types, filled once in the constructor with one type per
    ''' template. Several templates often share a type; for example 10417, 10379, 10608 and 10609
    ''' all give ConcertOffer. Dictionary.Add throws ArgumentException on a repeated key, so a new
    ''' id added below must not already be present.
    ''' </summary>
    Private ReadOnly _requestTypesByTemplate As New Dictionary(Of Long, DBCommon.RequestTypeEnum())

    ''' <summary>
    ''' The base class gets the view first. The map is then filled, and only after that is the
    ''' object published as the shared instance. If an Add throws, the previous shared instance is
    ''' left in place.
    ''' </summary>
    Public Sub New(view As IView)
        MyBase.New(view)
        _requestTypesByTemplate.Add(10417, {DBCommon.RequestTypeEnum.ConcertOffer})
        _requestTypesByTemplate.Add(10379, {DBCommon.RequestTypeEnum.ConcertOffer})
        _requestTypesByTemplate.Add(10608, {DBCommon.RequestTypeEnum.ConcertOffer})
        _requestTypesByTemplate.Add(10609, {DBCommon.RequestTypeEnum.ConcertOffer})
        _requestTypesByTemplate.Add(10404, {DBCommon.RequestTypeEnum.Meeting})
        _requestTypesByTemplate.Add(10382, {DBCommon.RequestTypeEnum.Meeting})
        _requestTypesByTemplate.Add(10384, {DBCommon.RequestTypeEnum.ClaimReceipt})
        _requestTypesByTemplate.Add(10405, {DBCommon.RequestTypeEnum.ClaimReceipt})
        _requestTypesByTemplate.Add(10406, {DBCommon.RequestTypeEnum.ClaimPay})
        _requestTypesByTemplate.Add(10396, {DBCommon.RequestTypeEnum.ClaimPay})
        _requestTypesByTemplate.Add(10448, {DBCommon.RequestTypeEnum.Refuse})
        _requestTypesByTemplate.Add(10441, {DBCommon.RequestTypeEnum.Refuse})
        _requestTypesByTemplate.Add(10385, {DBCommon.RequestTypeEnum.Memo})
        _requestTypesByTemplate.Add(10407, {DBCommon.RequestTypeEnum.Memo})
        _requestTypesByTemplate.Add(10386, {DBCommon.RequestTypeEnum.RefuseStop})
        _requestTypesByTemplate.Add(10408, {DBCommon.RequestTypeEnum.RefuseStop})
        _requestTypesByTemplate.Add(10015, {DBCommon.RequestTypeEnum.Inventory})
        _requestTypesByTemplate.Add(10014, {DBCommon.RequestTypeEnum.Inventory})
        _requestTypesByTemplate.Add(10026, {DBCommon.RequestTypeEnum.Appeal})
        _requestTypesByTemplate.Add(10149, {DBCommon.RequestTypeEnum.Appeal})
        _requestTypesByTemplate.Add(317, {DBCommon.RequestTypeEnum.Appeal})
        _requestTypesByTemplate.Add(10017, {DBCommon.RequestTypeEnum.ClaimReceipt})
        _requestTypesByTemplate.Add(10140, {DBCommon.RequestTypeEnum.ClaimReceipt})
        _requestTypesByTemplate.Add(308, {DBCommon.RequestTypeEnum.ClaimReceipt})
        _requestTypesByTemplate.Add(10021, {DBCommon.RequestTypeEnum.Refuse})
        _requestTypesByTemplate.Add(10141, {DBCommon.RequestTypeEnum.ClaimPay})
        _requestTypesByTemplate.Add(10028, {DBCommon.RequestTypeEnum.Other})
        _requestTypesByTemplate.Add(10144, {DBCommon.RequestTypeEnum.Other})
        _requestTypesByTemplate.Add(312, {DBCommon.RequestTypeEnum.Other})
        _requestTypesByTemplate.Add(10020, {DBCommon.RequestTypeEnum.Exclusion})
        _requestTypesByTemplate.Add(10147, {DBCommon.RequestTypeEnum.Exclusion})
        _requestTypesByTemplate.Add(315, {DBCommon.RequestTypeEnum.Exclusion})
        _requestTypesByTemplate.Add(10018, {DBCommon.RequestTypeEnum.Memo})
        _requestTypesByTemplate.Add(10142, {DBCommon.RequestTypeEnum.Memo})
        _requestTypesByTemplate.Add(310, {DBCommon.RequestTypeEnum.Memo})
        _requestTypesByTemplate.Add(10024, {DBCommon.RequestTypeEnum.RefuseStop})
        _requestTypesByTemplate.Add(10146, {DBCommon.RequestTypeEnum.RefuseStop})
        _requestTypesByTemplate.Add(314, {DBCommon.RequestTypeEnum.RefuseStop})
        _requestTypesByTemplate.Add(10027, {DBCommon.RequestTypeEnum.Other})
        _requestTypesByTemplate.Add(10143, {DBCommon.RequestTypeEnum.Other})
        _requestTypesByTemplate.Add(311, {DBCommon.RequestTypeEnum.Other})
        _requestTypesByTemplate.Add(10022, {DBCommon.RequestTypeEnum.Refuse})
        _requestTypesByTemplate.Add(10037, {DBCommon.RequestTypeEnum.ClaimReceipt})
        _requestTypesByTemplate.Add(255, {DBCommon.RequestTypeEnum.ClaimReceipt})
        _requestTypesByTemplate.Add(10118, {DBCommon.RequestTypeEnum.ClaimReceipt})
        _requestTypesByTemplate.Add(294, {DBCommon.RequestTypeEnum.ClaimReceipt})
        _requestTypesByTemplate.Add(10032, {DBCommon.RequestTypeEnum.Refuse})
        _requestTypesByTemplate.Add(10449, {DBCommon.RequestTypeEnum.Refuse})
        _requestTypesByTemplate.Add(10034, {DBCommon.RequestTypeEnum.Other})
        _requestTypesByTemplate.Add(10117, {DBCommon.RequestTypeEnum.Other})
        _requestTypesByTemplate.Add(10036, {DBCommon.RequestTypeEnum.Memo})
        _requestTypesByTemplate.Add(10121, {DBCommon.RequestTypeEnum.Memo})
        _requestTypesByTemplate.Add(10038, {DBCommon.RequestTypeEnum.RefuseStop})
        _requestTypesByTemplate.Add(256, {DBCommon.RequestTypeEnum.RefuseStop})
        _requestTypesByTemplate.Add(10119, {DBCommon.RequestTypeEnum.RefuseStop})
        _requestTypesByTemplate.Add(10035, {DBCommon.RequestTypeEnum.Meeting})
        _requestTypesByTemplate.Add(253, {DBCommon.RequestTypeEnum.Meeting})
        _requestTypesByTemplate.Add(10033, {DBCommon.RequestTypeEnum.Other})
        _requestTypesByTemplate.Add(10116, {DBCommon.RequestTypeEnum.Other})
        ' These templates map explicitly to RequestTypeEnum.None, so ContainsKey returns True for
        ' them, unlike an id that has no entry.
        _requestTypesByTemplate.Add(10005, {DBCommon.RequestTypeEnum.None})
        _requestTypesByTemplate.Add(10375, {DBCommon.RequestTypeEnum.None})
        _requestTypesByTemplate.Add(10397, {DBCommon.RequestTypeEnum.None})
        _requestTypesByTemplate.Add(10460, {DBCommon.RequestTypeEnum.None})
        _requestTypesByTemplate.Add(10468, {DBCommon.RequestTypeEnum.None})
        ' Set last, so code that reads the shared instance sees a fully filled map.
        ActionControllerInstance = Me
    End Sub

    ''' <summary>
    ''' Shared and publicly settable, so whichever code assigns it last decides which controller the
    ''' shared members see.
    ''' </summary>
    Public Shared Property ActionControllerInstance As ActionController
        Get
            Return _instance
        End Get
        Set
            _instance = value
        End Set
    End Property

    ''' <summary>
    ''' The constructor already assigns ActionControllerInstance, so this line stores the same new
    ''' object a second time.
    ''' </summary>
    Public Shared Sub Create(view As IView)
        ActionControllerInstance = New ActionController(view)
    End Sub

    ''' <summary>
    ''' Returns the content view's state only when it is an ActionGridViewState, and Nothing
    ''' otherwise. Callers other than CustomDocuments use its members directly, so they need the
    ''' actions grid to be the current content view.
    ''' </summary>
    Private ReadOnly Property ActionViewState As ActionGridViewState
        Get
            If TypeOf GARTAROState.ContentView.State Is ActionGridViewState Then Return CType(GARTAROState.ContentView.State, ActionGridViewState)
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Each known command returns from its own Case, and unknown names go to the base class.
    ''' Example: with one row selected whose action has a_custom True and a_done False,
    ''' "DeleteAction" is enabled; the same row with a_done True disables it.
    ''' </summary>
    Public Overrides Function EnabledCommand(command As String) As Boolean
        Dim result = True
        Select Case command
            Case "NewAction"
                Return GARTAROState.IsProcedureSelected
            Case "DeleteAction"
                Return GARTAROState.IsSingle AndAlso IsCanEditDelCurrAction
            Case "ShowDocument"
                Return GARTAROState.IsSingle
            Case "ShowAction"
                Return GARTAROState.IsSingle
            Case "NewTemplateDoc"
                Return GARTAROState.IsSingle
            Case "AddDoc"
                Return GARTAROState.IsSingle
            Case "Done"
                Return GARTAROState.IsSingle
            Case "Print"
                Return GARTAROState.IsHasSelection
            Case "PrintPlan"
                Return GARTAROState.IsProcedureSelected
            ' DoCommand sends both names to DeleteDocument, so both are enabled only while at
            ' least one selected row is a custom document.
            Case "DeleteDoc", "BDelete"
                Return CustomDocuments.Count > 0
            Case Else
                Return MyBase.EnabledCommand(command)
        End Select

        Return result
    End Function

    Public Overrides Function CheckedCommand(command As String) As Boolean
        Return MyBase.CheckedCommand(command)
    End Function

    ''' <summary>
    ''' Nothing runs unless EnabledCommand allows it. "BInsert", "DClick" and "BEnter" have no Case
    ''' in EnabledCommand, so the base class decides whether they run. Handlers call
    ''' DoCommand("Refresh") again; that inner call resets the cursor in its own Finally before the
    ''' outer handler has finished.
    ''' </summary>
    Public Overrides Sub DoCommand(command As String)
        If EnabledCommand(command) Then
            ' Set before the Try, so the Finally can restore the default cursor even when a
            ' handler throws.
            GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
            Try
                Select Case command
                    Case "NewAction"
                        CreateAction()
                    Case "DeleteAction"
                        DeleteAction()
                    Case "DeleteDoc", "BDelete"
                        DeleteDocument()
                    Case "NewTemplateDoc", "BInsert"
                        CreateCustomDocument()
                    Case "AddDoc"
                        NewDocument()
                    Case "Done"
                        StatusAction()
                    Case "ShowDocument", "DClick", "BEnter"
                        TransitionBetweenScreen()
                    Case "ShowAction"
                        EditAction()
                    Case "PrintPlan"
                        DoPrintPlan()
                    Case Else
                        MyBase.DoCommand(command)
                End Select
            Catch ex As Exception
                ' Exceptions from any handler, including BO and database calls, are shown to the
                ' user here and are not rethrown.
                Alert.ShowErrorBox(ex)
            Finally
                GAppContext.Instance.MainForm.Cursor = Cursors.Default
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Returns a new, empty array on every read.
    ''' </summary>
    Public Shared ReadOnly Property PanelActions As MenuEntry()
        Get
            Return (New MenuEntry() {})
        End Get
    End Property

    Public Overrides ReadOnly Property ToolbarActions() As Action()
        Get
            ' OtherMenuButton is a drop-down that holds AddDoc, Done and PrintPlan, so those
            ' commands are not shown as separate toolbar buttons.
            Return {ActionDefinitions.NewActionButton, ActionDefinitions.NewTemplateDocButton, ActionDefinitions.DeleteActionButton, ActionDefinitions.DeleteDocumentButton, ActionDefinitions.OtherMenuButton}
        End Get
    End Property

    Public Overrides ReadOnly Property PopupActions() As Action()
        Get
            Return {ActionDefinitions.NewTemplateDocButton, ActionDefinitions.ShowDocumentAction, ActionDefinitions.ShowActionAction, ActionDefinitions.DeleteActionButton, ActionDefinitions.DeleteDocumentButton, ActionDefinitions.OtherMenuButton}
        End Get
    End Property

    ''' <summary>"Печать": the list of the selected actions (EnabledCommand enables it for a selection).</summary>
    Public Overrides ReadOnly Property PrintActions() As Action()
        Get
            Return {SectionController.PrintActionSet.Print}
        End Get
    End Property

    ''' <summary>
    ''' True only when a current row exists, its action is not done and its action is custom. This
    ''' is what gates "DeleteAction".
    ''' </summary>
    Public Readonly Property IsCanEditDelCurrAction() As Boolean
        Get
            If ActionViewState.CurrentDocumentRow IsNot Nothing AndAlso Not ActionViewState.CurrentDocumentRow.a_done AndAlso ActionViewState.CurrentDocumentRow.a_custom Then
                Return True
            End If

            Return False
        End Get
    End Property

    ''' <summary>
    ''' Needs the Create permission in enterprise mode. The placeholder row titled "Add document
    ''' template" opens the document picker. Any other row opens the generation form only when both
    ''' IsTemplateAllreadyExists checks return False.
    ''' </summary>
    Private Sub TransitionBetweenScreen()
        If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(CreditorClaims.GartaroState.CurrentUser, GARTAROState.ProjectGroup, CommonEmployer.Create) Then
            Alert.Warning(GARTAROState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel())
            Return
        End If
        Dim viewDoc As ViewDocumentsDS.ViewDocumentsRow
        viewDoc = ActionViewState.CurrentDocumentRow
        ' Matches on the displayed name text, so a change to this Russian caption sends
        ' placeholder rows down the other branch.
        If viewDoc("dd_document_name").ToString() = "Добавить шаблон документа" Then
            ViewAction(viewDoc)
        Else
            ' The first check uses the document id converted from Guid to long by
            ' Util.ConvertGuidToLong; the second check is given the whole row.
            If Not TemplateEditor.IsTemplateAllreadyExists(Util.ConvertGuidToLong(viewDoc.dd_document_id), GARTAROState) Then
                If Not TemplateEditor.IsTemplateAllreadyExists(viewDoc, GARTAROState) Then
                    NewAction(GARTAROState.ManProcId, viewDoc)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens DocumentGenerationForm for this action and document and refreshes on OK. Using
    ''' disposes the form whatever the dialog result.
    ''' </summary>
    Private Sub NewAction(manProcID As Guid, dv As ViewDocumentsDS.ViewDocumentsRow)
        Using actionRedactor = New DocumentGenerationForm(manProcID, dv.action_id, dv.dd_document_id, GARTAROState.MainForm, True, CreditorClaims.GartaroState.CurrentUser.Id, Nothing, "")
            If actionRedactor.ShowDialog(GARTAROState.MainForm) = DialogResult.OK Then
                Call DoCommand("Refresh")
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Shows the CustomDocument picker in DocumentAdd mode for the row's procedure. On OK it
    ''' attaches the chosen DocumentID to the row's action.
    ''' </summary>
    Private Sub ViewAction(row As ViewDocumentsDS.ViewDocumentsRow)
        Using createdoc = New CustomDocument(row.procedure_id, Nothing, TemplateListView.DocumentListMode.DocumentAdd)
            If createdoc.ShowDialog(GARTAROState.MainForm) = DialogResult.OK Then
                AddDocumentToAction(row.procedure_id, row.action_id, createdoc.DocumentID)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' The BO returns True on success. error_message starts as Nothing and is read after the call
    ''' for a reason to show. On success DocumentsChanged is raised before the refresh. A failure
    ''' with an empty message shows nothing.
    ''' </summary>
    Private Sub AddDocumentToAction(proc_id As Guid, act_id As Guid, doc_id As Guid)

        Try
            Dim error_message As String = Nothing

            If ActionDocumentBO.AddDocumentToAction(proc_id, act_id, doc_id, error_message) Then
                DocumentChanges.RaiseDocumentsChanged()
                DoCommand("Refresh")
            Else
                If String.IsNullOrEmpty(error_message) = False Then
                    Alert.Warning(GARTAROState.MainForm, error_message)
                End If
            End If

        Catch OleDBEx As OleDbException
            _log.Error(OleDBEx)
            Alert.Warning(GARTAROState.MainForm, OleDBEx.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Needs the Create permission in enterprise mode, then opens the properties of the current
    ''' action.
    ''' </summary>
    Private Sub EditAction()
        If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(CreditorClaims.GartaroState.CurrentUser, GARTAROState.ProjectGroup, CommonEmployer.Create) Then
            Alert.Warning(GARTAROState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel())
            Return
        End If
        ShowActionProperties(ActionViewState.CurrentDocumentRow)
    End Sub

    ''' <summary>
    ''' Public, and it does no permission check itself. It resolves the manager-procedure id from
    ''' the row's manager, procedure and debtor and takes row 0, so that lookup must return at least
    ''' one row. Guid.Empty is passed as the document id, unlike NewAction, which passes
    ''' dd_document_id.
    ''' </summary>
    Public Sub ShowActionProperties(row As ViewDocumentsDS.ViewDocumentsRow)
        Dim mp_qid As Guid = ManagerProcedureBO.GetById(row.manager_id, row.procedure_id, row.deptor_id).ManagerProcedure(0).manproc_id
        Using actionRedactor As DocumentGenerationForm = New DocumentGenerationForm(mp_qid, row.action_id, Guid.Empty, GARTAROState.MainForm, True, CreditorClaims.GartaroState.CurrentUser.Id, Nothing, "")
            If actionRedactor.ShowDialog(GARTAROState.MainForm) = DialogResult.OK Then
                Call DoCommand("Refresh")
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Needs the Create permission in enterprise mode. The row is picked in this order: the current
    ''' row, then the LastDocumentRow remembered on the ActionGridViewState type, then the current
    ''' row again, which by then is Nothing.
    ''' </summary>
    Private Sub CreateAction()
        If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(CreditorClaims.GartaroState.CurrentUser, GARTAROState.ProjectGroup, CommonEmployer.Create) Then
            Alert.Warning(GARTAROState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel())
            Return
        End If
        Dim viewdoc As ViewDocumentsDS.ViewDocumentsRow
        If ActionViewState.CurrentDocumentRow IsNot Nothing Then
            viewdoc = ActionViewState.CurrentDocumentRow
        ElseIf ActionGridViewState.LastDocumentRow IsNot Nothing Then
            viewdoc = ActionGridViewState.LastDocumentRow
        Else
            viewdoc = ActionViewState.CurrentDocumentRow
        End If
        ' The dialog takes its section, procedure and debtor ids from GARTAROState, with
        ' Guid.Empty as its fourth argument.
        Using addDocument As ProcedureAddDocument = New ProcedureAddDocument(CreditorClaims.GartaroState.ActiveSection, GARTAROState.ProcedureID, GARTAROState.DebtorID, Guid.Empty, True)
            If addDocument.ShowDialog(GARTAROState.MainForm) = DialogResult.OK Then
                DoCommand("Refresh")
            End If
        End Using

    End Sub

    ''' <summary>
    ''' Needs the Delete permission in enterprise mode and a confirmed prompt. Dependent records are
    ''' removed before the action itself: first each archive row by its row_id, then the status
    ''' records, then the action. Example: an action with three archive rows makes three
    ''' DocumentArchiveBO.Delete calls before ActionBO.Delete.
    ''' </summary>
    Private Sub DeleteAction()
        If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(CreditorClaims.GartaroState.CurrentUser, GARTAROState.ProjectGroup, CommonEmployer.Delete) Then
            Alert.Warning(GARTAROState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel())
            Return
        End If
        Dim viewdoc As ViewDocumentsDS.ViewDocumentsRow
        Dim mp_id As Guid
        Dim archive As DocumentArchiveDS
        Dim statusDs As ActionStatusDS
        ' The prompt warns that ALL linked records, such as the document archive and the action
        ' report, are deleted, and asks for confirmation.
        If Alert.YesNo(GARTAROState.MainForm, "При удалении мероприятия будут удалены ВСЕ связанные с ним записи, такие как архив документов и отчет по мероприятию" & vbCrLf & vbCrLf & "Вы уверены, что желаете удалить мероприятие?") Then
            viewdoc = ActionViewState.CurrentDocumentRow
            ' The manager-procedure id is looked up from the row's manager, procedure and debtor
            ' ids, with Nothing as the last argument.
            mp_id = ManagerProcedureBO.GetManProcID(viewdoc.manager_id, viewdoc.procedure_id, viewdoc.deptor_id, Nothing)
            archive = DocumentArchiveBO.GetListByKeys(mp_id, viewdoc.action_id)
            For Each archiveRow As DocumentArchiveDS.DocumentArchiveRow In archive.DocumentArchive
                DocumentArchiveBO.Delete(archiveRow.row_id)
            Next
            statusDs = ActionStatusBO.GetByID(mp_id, viewdoc.action_id)
            For Each statusRow As ActionStatusDS.ActionStatusRow In statusDs.ActionStatus
                ' ActionStatusBO.Delete is keyed by the manager-procedure and action ids, not by
                ' the row being looped over.
                ActionStatusBO.Delete(mp_id, viewdoc.action_id)
            Next
            ActionBO.Delete(viewdoc.action_id)
            DoCommand("Refresh")
        End If
    End Sub

    ''' <summary>
    ''' The "AddDoc" command reuses the picker from the placeholder branch of
    ''' TransitionBetweenScreen for the current row, and no permission check runs first.
    ''' </summary>
    Private Sub NewDocument()
        ViewAction(ActionViewState.CurrentDocumentRow)
    End Sub

    ''' <summary>
    ''' Needs the Delete permission in enterprise mode. One confirmation covers every selected
    ''' custom document, and each is unlinked by its procedure, action and document ids. Selected
    ''' rows that are not custom are left alone, and DocumentsChanged is raised once after the loop.
    ''' </summary>
    Private Sub DeleteDocument()
        If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(CreditorClaims.GartaroState.CurrentUser, GARTAROState.ProjectGroup, CommonEmployer.Delete) Then
            Alert.Warning(GARTAROState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel())
            Return
        End If

        If Alert.YesNo(GARTAROState.MainForm, "Удалить документ из мероприятия?") Then
            For Each viewdoc In CustomDocuments
                ActionDocumentBO.Delete(viewdoc.procedure_id, viewdoc.action_id, viewdoc.dd_document_id)
            Next
            DocumentChanges.RaiseDocumentsChanged()
            DoCommand("Refresh")
        End If

    End Sub

    ''' <summary>
    ''' Keeps the selected rows whose dd_document_custom is set and True. AndAlso checks the null
    ''' test first, so a null flag never reaches the typed getter. Example: three selected rows
    ''' flagged True, null and False give a list of one. With no state or no selection the list is
    ''' empty.
    ''' </summary>
    Private ReadOnly Property CustomDocuments As List(Of ViewDocumentsDS.ViewDocumentsRow)
        Get
            If ActionViewState IsNot Nothing AndAlso ActionViewState.SelectedRows IsNot Nothing Then
                Return ActionViewState.SelectedRows.Cast(Of ViewDocumentsDS.ViewDocumentsRow)() _
                    .Where(Function(row) Not row.Isdd_document_customNull() _
                                         AndAlso row.dd_document_custom).ToList()
            End If

            Return New List(Of ViewDocumentsDS.ViewDocumentsRow)()
        End Get
    End Property

    ''' <summary>
    ''' Needs the Update permission in enterprise mode. It loads the current action's status by the
    ''' manager-procedure id (row 0 of the GetById result), flips it, saves it and refreshes the
    ''' grid.
    ''' </summary>
    Private Sub StatusAction()
        If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(CreditorClaims.GartaroState.CurrentUser, GARTAROState.ProjectGroup, CommonEmployer.Update) Then
            Alert.Warning(GARTAROState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel())
            Return
        End If
        Dim viewdoc As ViewDocumentsDS.ViewDocumentsRow
        viewdoc = ActionViewState.CurrentDocumentRow
        Dim mp_id As Guid = ManagerProcedureBO.GetById(viewdoc.manager_id, viewdoc.procedure_id, viewdoc.deptor_id).ManagerProcedure(0).manproc_id
        Dim statusDs As ActionStatusDS = ActionStatusBO.GetByID(mp_id, ActionViewState.CurrentDocumentRow.action_id)
        ChangeActionStatus(statusDs)
        ActionStatusBO.Update(statusDs)
        Call DoCommand("Refresh")
    End Sub

    ''' <summary>
    ''' Shared so it can run without this screen being active. The project group is resolved from
    ''' manProcId rather than taken from GARTAROState, and the permission required is Update, not
    ''' Create. It saves the status without refreshing any grid.
    ''' </summary>
    Public Shared Sub ToggleActionStatus(row As ViewDocumentsDS.ViewDocumentsRow, manProcId As Guid)
        ' Any exception while resolving the group or checking the permission ends the method
        ' without saving anything.
        Try
            ' Outside enterprise mode no permission check is made.
            If Common.g_IsEnterprise Then
                Dim g As GARTARO.Domain.ProjectGroup = ProjectGroupController.Instance.GetByManProcId(manProcId)
                If Not PermissionChecker.IsOperationAvailable(CreditorClaims.GartaroState.CurrentUser, g, CommonEmployer.Update) Then
                    ' No owner form is passed here, unlike the instance handlers, which use
                    ' GARTAROState.MainForm.
                    Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
                    Return
                End If
            End If
        Catch ex As Exception
            Return
        End Try

        ' Loading and saving happen outside the Try, so failures here go to the caller.
        Dim statusDs As ActionStatusDS = ActionStatusBO.GetByID(manProcId, row.action_id)
        ChangeActionStatus(statusDs)
        ActionStatusBO.Update(statusDs)
    End Sub

    ''' <summary>
    ''' Changes only row 0, so the dataset must hold at least one status row. It flips done_action
    ''' and sets done_date to the current local time when the action becomes done, or to null when
    ''' it is undone. Example: False becomes True with the date set to Now, and a second call gives
    ''' False with a null date. The change is in memory only, and callers must call
    ''' ActionStatusBO.Update.
    ''' </summary>
    Private Shared Sub ChangeActionStatus(statusDs As ActionStatusDS)
        statusDs.ActionStatus(0).done_action = Not statusDs.ActionStatus(0).done_action
        If (statusDs.ActionStatus(0).done_action = True) Then
            statusDs.ActionStatus(0).done_date = DateTime.Now
        Else
            statusDs.ActionStatus(0).Setdone_dateNull()
        End If
    End Sub

    ''' <summary>
    ''' Needs the Create permission in enterprise mode. The current row is read before the dialog
    ''' opens, so the new template is attached to the action that was selected when the command
    ''' began.
    ''' </summary>
    Private Sub CreateCustomDocument()
        If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(CreditorClaims.GartaroState.CurrentUser, GARTAROState.ProjectGroup, CommonEmployer.Create) Then
            Alert.Warning(GARTAROState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel())
            Return
        End If
        Dim viewdoc As ViewDocumentsDS.ViewDocumentsRow = ActionViewState.CurrentDocumentRow
        Dim par As New TemplateDocumentForm.Parameters(Nothing, TemplateDocumentForm.OpenMode.NewTemplate, "")
        Using doc = New TemplateDocumentForm(par)

        ' ShowDialog is called without an owner form here. On OK the new document is attached and
        ' the grid refreshed, and if IsOpenDocument is set its template is opened in the editor.
        If doc.ShowDialog() = DialogResult.OK Then
            AddDocumentToAction(viewdoc.procedure_id, viewdoc.action_id, doc.DocumentID)
            DoCommand("Refresh")
            If doc.IsOpenDocument Then
                Dim docitem1 As DocumentGroupValuesDS.DocumentGroupValuesRow = DocumentGroupValuesBO.GetRowByDocumentId(doc.DocumentID)
                ' GetRowByDocumentId can return Nothing, and then no editor is opened.
                If docitem1 IsNot Nothing Then
                    EditTemplate(docitem1)
                End If
            End If
        End If
        End Using
    End Sub

    ''' <summary>
    ''' Shared, so it needs no controller instance. It builds the full file path with
    ''' TemplatesFM.FullTemplateFileName(row.template, True) and opens it in MSWordEditor. Errors
    ''' are shown in a box and not thrown, so the caller goes on.
    ''' </summary>
    Public Shared Sub EditTemplate(row As DocumentGroupValuesDS.DocumentGroupValuesRow)
        Try
            GALRIRIX.ReportLib.MSWordEditor.EditTemplate(TemplatesFM.FullTemplateFileName(row.template, True))
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Checks the Create permission in enterprise mode, then prints only the grid rows selected in
    ''' GARTAROState. "Print" is enabled only while there is a selection.
    ''' </summary>
    Protected Overrides Sub DoPrint()
        If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(CreditorClaims.GartaroState.CurrentUser, GARTAROState.ProjectGroup, CommonEmployer.Create) Then
            Alert.Warning(GARTAROState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel())
            Return
        End If
        ReportBO.PrintActionList(GARTAROState.SelectedRows)
    End Sub

    ''' <summary>
    ''' Prints the whole grid data source rather than the selection, which is why "PrintPlan" needs
    ''' only a selected procedure.
    ''' </summary>
    Private Sub DoPrintPlan()
        If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(CreditorClaims.GartaroState.CurrentUser, GARTAROState.ProjectGroup, CommonEmployer.Create) Then
            Alert.Warning(GARTAROState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel())
            Return
        End If
        ReportBO.PrintActionPlan(GARTAROState.GridContentView.DataSource)
    End Sub

#Region ".   Action partners .  "

    ''' <summary>
    ''' Shared toolbar and menu entries, created once per process. The first argument of each entry
    ''' is the command id that EnabledCommand and DoCommand switch on. AddDocumentAction and
    ''' AddDocumentButton share the id "AddDoc".
    ''' </summary>
    Public Class ActionDefinitions
        Public Shared NewActionButton As Action = New ActionToolbar("NewAction", "Создать мероприятие", "TAddButton.png") With {
            .IsAdd = True,
            .IsVisibleText = True
        }
        Public Shared DeleteActionButton As Action = New ActionToolbar("DeleteAction", "Удалить мероприятие", "TDelete.png") With {
            .IsVisibleText = True
        }
        Public Shared DeleteDocumentButton As Action = New ActionToolbar("DeleteDoc", "Удалить документ", "TDelete.png") With {
            .IsVisibleText = True
        }
        Public Shared NewTemplateDocButton As Action = New ActionToolbar("NewTemplateDoc", "Создать шаблон", "TAddElement.png") With {
            .IsVisibleText = True
        }
        Public Shared AddDocumentAction As Action = New Action("AddDoc", "Привязать шаблон документа", "")
        Public Shared AddDocumentButton As Action = New ActionToolbar("AddDoc", "Привязать шаблон документа", "TAddElement.png") With {
            .IsVisibleText = True
        }
        Public Shared PrintPlanAction As Action = New Action("PrintPlan", "Печать плана работ", "")
        Public Shared DoneAction As Action = New Action("Done", "Сделано", "")
        ''' <summary>
        ''' A menu-type entry holding AddDoc, Done and PrintPlan. Its own id "OtherMenu" has no Case
        ''' here, so the base class handles it.
        ''' </summary>
        Public Shared OtherMenuButton As ActionToolbar = New ActionToolbar("OtherMenu", "Ещё", "",
                                                                  ActionTypes.Menu,
                                                                  AddDocumentAction, DoneAction, PrintPlanAction) With {
            .IsVisibleText = True
        }
        Public Shared ShowDocumentAction As Action = New Action("ShowDocument", "Свойства документа", "TOpenInfo.png")
        Public Shared ShowActionAction As Action = New Action("ShowAction", "Свойства мероприятия", "TOpenInfo.png")
        ''' <summary>
        ''' No Case here matches "ActionNameSection" or "ActionGroupSection", so both are enabled
        ''' and run by the base controller.
        ''' </summary>
        Public Shared ActionNameSectionItem As Action = New Action("ActionNameSection", "По мероприятию", "new_action.png", ActionTypes.Login)
        Public Shared ActionGroupSectionItem As Action = New Action("ActionGroupSection", "По типу документа", "new_action.png", ActionTypes.Login)
    End Class

#End Region

End Class
End Namespace
