' Routes an executed command to the screen for the object behind it, which is either a search hit
' or a notification message. Executed picks a path by the parameter's runtime type. Search hits
' are mapped from their lowercased type string to a group, and messages are mapped by their
' message type. Each branch loads the record through a BO class and, when a row exists, opens a
' modal form owned by the main form given to the constructor. Some search kinds pack several Guids
' into one semicolon-separated Id. Opening a message also reports usage statistics through the
' main menu controller, which is reached through the shared controller instance.
Imports System.Windows.Input
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Domain.CreditorMeetings
Imports GALRIRIX.GARTARO.Model
Imports GALRIRIX.GARTARO.Reports
Imports GALRIRIX.GARTARO.Reports.CS
Imports GALRIRIX.GARTARO.Search
Imports GALRIRIX.GARTARO.UI
Imports GALRIRIX.GARTARO.UIBase
Imports Client
Imports Interop.Datamart
Imports Newtonsoft.Json
Imports System.Text.RegularExpressions
Imports System.Web.Script.Serialization

Namespace CreditorClaims
Public Class SearchCommandHandler
    Inherits BaseCommand
    ''' <summary>
    ''' Owner window for nearly every modal dialog opened here; the news dialog is the one shown
    ''' without an owner.
    ''' </summary>
    Private _mainForm As MainForm2
    Public Sub New(ByVal owner As MainForm2)
        _mainForm = owner
    End Sub

    ''' <summary>
    ''' The two type checks are independent and not exclusive. A parameter that is neither a
    ''' SearchObjectResult nor a MessageObject is ignored without error.
    ''' </summary>
    Public Overrides Sub Executed(sender As Object, e As System.Windows.Input.ExecutedRoutedEventArgs)
        If TypeOf e.Parameter Is SearchObjectResult Then
            OpenSearchResult(TryCast(e.Parameter, SearchObjectResult))
        End If
        If TypeOf e.Parameter Is MessageObject Then
            OpenMessage(TryCast(e.Parameter, MessageObject))
        End If
    End Sub

    Private Sub OpenSearchResult(searchResult As SearchObjectResult)
        ' The type string is lowercased before conversion, so "Contact" and "contact" reach the
        ' same branch. Groups with no Case fall to Case Else and open nothing.
        Select Case SearchResultGroupConverter.StringToEnum(searchResult.Type.ToLower())
            Case SearchResultGroup.contact
                OpenContact(searchResult.IdGuid)
            Case SearchResultGroup.manager
                OpenManager(searchResult.IdGuid)
            ' For manager_procedure hits the Id is a composite key rather than a single Guid, so
            ' the whole result is passed on for OpenTask to split.
            Case SearchResultGroup.manager_procedure
                OpenTask(searchResult)
            Case SearchResultGroup.procedure_step
                OpenManagerProcedure(searchResult.IdGuid)
            ' Incoming and outgoing mail share one handler, because OpenMail checks the incoming
            ' table first and then the outgoing one.
            Case SearchResultGroup.mail_in
                OpenMail(searchResult.IdGuid)
            Case SearchResultGroup.mail_out
                OpenMail(searchResult.IdGuid)
            Case SearchResultGroup.assembly
                OpenAssembly(searchResult)
            Case SearchResultGroup.assembly_info
                EditDocumentTemplate(searchResult.IdGuid)
            ' Protocol and protocol-task hits both open the creditor claim whose id they carry.
            Case SearchResultGroup.protocol
                OpenCreditorClaim(searchResult.IdGuid)
            Case SearchResultGroup.protocol_task
                OpenCreditorClaim(searchResult.IdGuid)
            Case SearchResultGroup.finanaliz
                OpenFinanaliz(searchResult.IdGuid)
            ' These three groups share one dialog and differ only in the mail type used for the
            ' lookup and passed to the form.
            Case SearchResultGroup.arb_claim
                OpenMailOther(searchResult.IdGuid, DBCommon.MailTypeEnum.arb_claim)
            Case SearchResultGroup.credit_claim
                OpenMailOther(searchResult.IdGuid, DBCommon.MailTypeEnum.credit_claim)
            Case SearchResultGroup.meeting_protocol
                OpenMailOther(searchResult.IdGuid, DBCommon.MailTypeEnum.meeting_protocol)
            Case SearchResultGroup.account
                OpenAccount(searchResult.IdGuid)
            Case SearchResultGroup.transaction
                OpenTransaction(searchResult.IdGuid)
            Case SearchResultGroup.transaction_daily
                OpenTransaction(searchResult.IdGuid)
            Case SearchResultGroup.deb_repayment_plan
                OpenGraph(searchResult.IdGuid)
            Case SearchResultGroup.analytics
                OpenAnalyticsQuery(searchResult.IdGuid)
            Case Else
                Exit Select
        End Select
    End Sub

    Private Sub OpenMessage(message As MessageObject)
        Dim mainController As MainMenuController = CType(GARTAROBaseController.Instance, MainMenuController)
        ' Starts as True and is cleared only for unrecognised message types, so every handled type
        ' logs a message-opened statistic at the end of the method.
        Dim sendStatistic As Boolean = True
        Dim messageType As DBCommon.MessageObjectType = message.Type
        Select Case messageType
            ' Analytic messages log the analytics-open statistic here and then the message-opened
            ' statistic as well.
            Case DBCommon.MessageObjectType.Analytic
                OpenTask(message)
                mainController.SendDatamartStatistic(DMStatisticSections.GARTARO_ANALYTICS_OPEN_INTERVAL)
            Case DBCommon.MessageObjectType.AssemblyGraph
                OpenGraph(message.MessageRow.object_id)
            Case DBCommon.MessageObjectType.AssemblyMessage
                PostAssemblyMessage(message)
            Case DBCommon.MessageObjectType.EfirMessage
                CreateAssemblyNotification(message)
            Case DBCommon.MessageObjectType.Task
                OpenTask(message)
            Case DBCommon.MessageObjectType.News
                ' The news row is looked up by the message's object_id. With no matching row,
                ' nothing is shown and only the message-opened statistic is sent.
                Dim newsInfo As NewsDS = BO.NewsBO.GetById(message.MessageRow.object_id)
                If newsInfo.News.Count > 0 Then
                    Dim row As NewsDS.NewsRow = newsInfo.News.Item(0)
                    ShowNews(row)
                    ' News whose title matches the mobile-app pattern is also counted in the
                    ' analytics-open statistic, in addition to the message-opened one.
                    If IsMobileAppNews(row) Then
                        mainController.SendDatamartStatistic(DMStatisticSections.GARTARO_ANALYTICS_OPEN_INTERVAL)
                    End If
                End If
            Case DBCommon.MessageObjectType.AnalyticsStatus
                OpenAnalyticsStatus(message.MessageRow)
            Case DBCommon.MessageObjectType.FileDBAdminMaintenance
                ' Maintenance messages carry no object to open and only trigger a named controller
                ' command.
                GARTAROBaseController.Instance.DoCommand("FileDbAdminMaintenance")
            Case Else
                sendStatistic = False
        End Select
        If (sendStatistic) Then
            mainController.SendDatamartStatistic(DMStatisticSections.GARTARO_MESSAGE_OPENED)
        End If
    End Sub

    ''' <summary>
    ''' Returns False for a missing row or an empty title; otherwise returns the result of a
    ''' case-insensitive regex test on the title.
    ''' </summary>
    Private Function IsMobileAppNews(news As NewsDS.NewsRow) As Boolean
        If news Is Nothing Then
            Return False
        End If
        If (String.IsNullOrEmpty(news.title)) Then
            Return False
        End If
        Dim pattern As String = "(мобильн*\W+приложен*)|(мобильн*\W+верси*)"
        Dim [options] As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.ECMAScript
        Return Regex.IsMatch(news.title, pattern, [options])
    End Function

    ''' <summary>
    ''' Opens the Word template file behind a document record for editing. It does nothing when the
    ''' record is missing or the resolved file does not exist on disk.
    ''' </summary>
    Private Sub EditDocumentTemplate(documentId As Guid)
        Dim docRow As DocumentDS = BO.DocumentBO.GetById(documentId)
        If (docRow.Document.Count = 0) Then
            Return
        End If
        Dim docTable As DocumentDS.DocumentDataTable = docRow.Document
        If (docTable.Count = 0) Then
            Return
        End If
        Dim documentRow As DocumentDS.DocumentRow = docTable.Item(0)
        ' The template path is resolved once for the existence check and again for the editor
        ' call, using the same arguments both times.
        If (System.IO.File.Exists(TemplatesFM.FullTemplateFileName(documentRow.template, True))) Then
            ReportLib.MSWordEditor.EditTemplate(TemplatesFM.FullTemplateFileName(documentRow.template, True))
        End If
    End Sub

    ''' <summary>
    ''' The contact lookup serves only as an existence check; the dialog receives the id and does
    ''' its own loading.
    ''' </summary>
    Private Sub OpenContact(contactId As Guid)
        Dim contactRow As ContactDS = BO.ContactBO.GetById(contactId, Nothing)
        If contactRow.Contact.Count = 0 Then
            Return
        End If

        Dim winContact As CreditorContactDialog = New CreditorContactDialog(contactId)
        winContact.ShowDialog(_mainForm)
    End Sub

    Private Sub OpenManager(managerId As Guid)
        Dim managerRowx As ManagerDS = BO.ManagerBO.GetById(managerId)
        If (managerRowx.Manager.Count = 0) Then
            Return
        End If

        ' The False argument is passed through to the edit form unchanged.
        Dim winManager As ManagerEditForm = New ManagerEditForm(managerId, False)
        winManager.ShowDialog(_mainForm)
    End Sub

    Private Sub ShowNews(news As NewsDS.NewsRow)
        Dim frmNews As NewsDialog = New NewsDialog()
        frmNews.SetNews(news)
        frmNews.ShowDialog()
    End Sub

    ''' <summary>
    ''' The query's access value decides whether the request-history section is opened first; the
    ''' filter for the query row is applied in either case.
    ''' </summary>
    Private Sub OpenAnalyticsStatus(messageRow As MessagesDS.MessagesRow)
        Dim analyticsQueryDS As AnalyticsQueryDS = AnalyticsQueryBO.GetById(messageRow.object_id)
        If (analyticsQueryDS.AnalyticsQuery.Count = 0) Then
            Return
        End If
        Dim analyticsQueryRow As AnalyticsQueryDS.AnalyticsQueryRow = analyticsQueryDS.AnalyticsQuery.Item(0)
        Dim mainController As MainMenuController = CType(GARTAROBaseController.Instance, MainMenuController)
        ' Convert.ToInt32 accepts the column's stored type, and only the value 1 triggers the
        ' navigation.
        Dim access As Integer = Convert.ToInt32(analyticsQueryRow.access)

        If (access = 1) Then
            mainController.DoCommand("AnalyticsRequestHistory")
        End If
        mainController.ApplyAnalyticsQueryFilter(analyticsQueryRow)
    End Sub

    ''' <summary>
    ''' The search Id must hold at least four Guid strings separated by ';' in the order item,
    ''' manager procedure, step, task. For example, "a;b;c;d" gives iditem=a, manProc_Id=b,
    ''' procStep_Id=c and task_Id=d. Fewer parts or a malformed Guid throws before any form is
    ''' created.
    ''' </summary>
    Private Sub OpenTask(searchResult As SearchObjectResult)
        'стандартный modal-view
        Dim arr = searchResult.Id.Split(New Char() {";"c})
        Dim iditem As Guid = New Guid(arr(0))
        Dim manProc_Id As Guid = New Guid(arr(1))
        Dim procStep_Id As Guid = New Guid(arr(2))
        Dim task_Id As Guid = New Guid(arr(3))

        Dim rowPosition As Guid = Guid.Empty
        Dim frm As Form = Nothing
        Dim winTask As DocumentGenerationForm = New DocumentGenerationForm(manProc_Id, procStep_Id, task_Id, iditem, rowPosition, frm, True, Nothing)
        winTask.ShowDialog(_mainForm)
    End Sub

    ''' <summary>
    ''' Here the item id comes from the message's object_id, and reference_id supplies only three
    ''' ';'-separated Guids: manager procedure, step and task. It opens the same form as the
    ''' search-result overload.
    ''' </summary>
    Private Sub OpenTask(message As MessageObject)
        'стандартный modal-view
        Dim arr = message.MessageRow.reference_id.Split(New Char() {";"c})
        Dim iditem As Guid = message.MessageRow.object_id
        Dim manProc_Id As Guid = New Guid(arr(0))
        Dim procStep_Id As Guid = New Guid(arr(1))
        Dim task_Id As Guid = New Guid(arr(2))

        Dim rowPosition As Guid = Guid.Empty
        Dim frm As Form = Nothing
        Dim winTask As DocumentGenerationForm = New DocumentGenerationForm(manProc_Id, procStep_Id, task_Id, iditem, rowPosition, frm, True, Nothing)
        winTask.ShowDialog(_mainForm)
    End Sub

    Private Sub OpenManagerProcedure(manProcId As Guid)
        Dim MPDataSet As ManagerProcedureDS = BO.ManagerProcedureBO.GetByManProcId(manProcId)
        Dim MP As ManagerProcedureDS.ManagerProcedureRow
        ' An Integer used as a condition is True for any non-zero count, so the first row is used
        ' whenever at least one exists.
        If MPDataSet.ManagerProcedure.Count Then
            MP = MPDataSet.ManagerProcedure.Item(0)
            Dim delForm As ManagerProcedureForm = New ManagerProcedureForm(MP.manager_id, MP.procedure_id, MP.deptor_id)
            ' The procedure list is refreshed on OK, and also when the form ended with a debtor
            ' change or a procedure deletion, because those commands alter the list even without
            ' an OK result.
            If delForm.ShowDialog(_mainForm) = DialogResult.OK OrElse delForm.LastCommand = ProcedureEvent.DeptorChanged OrElse delForm.LastCommand = ProcedureEvent.ProcedureDelete Then
                CType(GARTAROBaseController.Instance, MainMenuController).DoCommand("RefreshProcedureList")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Looks up the id as incoming mail first and falls back to outgoing mail. If it is found in
    ''' neither table, the method returns without opening anything.
    ''' </summary>
    Private Sub OpenMail(mailId As Guid)
        ' These Guid locals start as Guid.Empty, so a null author column leaves idAuthor empty
        ' when it is passed to the form.
        Dim idAuthor As Guid
        Dim id As Guid
        Dim idMP As Guid
        Dim _mailType As DBCommon.MailTypeEnum
        Dim dt As MailDS.MailInDataTable = BO.Mail.MailInBO.GetById(mailId).MailIn
        If dt.Count Then
            Dim dr As MailDS.MailInRow = dt(0)
            id = dr.mail_id
            idMP = dr.manproc_id
            If Not dr.IsauthorNull() Then
                idAuthor = dr.author
            End If
            _mailType = DBCommon.MailTypeEnum.Входящая
        Else
            Dim dt2 As MailOutDS.MailOutDataTable = BO.MailOutBO.GetById(mailId).MailOut
            If dt2.Count = 0 Then
                Return
            End If
            Dim dr2 As MailOutDS.MailOutRow = dt2(0)
            id = dr2.mail_id
            idMP = dr2.manproc_id
            If Not dr2.IsauthorNull() Then
                idAuthor = dr2.author
            End If
            _mailType = DBCommon.MailTypeEnum.Исходящая
        End If
        ' Only the two types set above can occur here, so exactly one dialog opens once a row has
        ' been found.
        Select Case _mailType
            Case DBCommon.MailTypeEnum.Входящая
                Dim winMailIn As MailIn.MailInPropsForm = New MailIn.MailInPropsForm(idMP, id, idAuthor, Nothing, False)
                winMailIn.ShowDialog(_mainForm)
            Case DBCommon.MailTypeEnum.Исходящая
                Dim winMailOut As MailIn.DictionaryMeasureDialog = New MailIn.DictionaryMeasureDialog(idMP, id, idAuthor, Nothing, False, False)
                winMailOut.ShowDialog(_mainForm)
        End Select
    End Sub

    ''' <summary>
    ''' Unlike the other openers, this one shows the dialog even when the lookup returns no row. In
    ''' that case id, idMP and idAuthor stay Guid.Empty, and the form receives only the mail type.
    ''' </summary>
    Private Sub OpenMailOther(mailId As Guid, _mailType As DBCommon.MailTypeEnum)
        Dim dt As MailOtherDS.MailOtherDataTable
        Dim dr As MailOtherDS.MailOtherRow
        Dim id As Guid
        Dim idMP As Guid
        Dim idAuthor As Guid
        dt = BO.MailOtherBO.GetByIdAndType(mailId, _mailType).MailOther
        If dt.Count Then
            dr = dt(0)
            id = dr.mail_id
            idMP = dr.manproc_id
            If Not dr.IsauthorNull() Then
                idAuthor = dr.author
            End If
        End If
        Dim winMailOther As MailIn.MailOtherDialog = New MailIn.MailOtherDialog(idMP, id, _mailType, idAuthor, False)
        winMailOther.ShowDialog(_mainForm)
    End Sub

    ''' <summary>
    ''' The search Id carries three ';'-separated Guids in the order assembly, manager procedure,
    ''' manager.
    ''' </summary>
    Private Sub OpenAssembly(searchResult As SearchObjectResult)

        'стандартный modal-view
        Dim arr = searchResult.Id.Split(New Char() {";"c})

        Dim assemblyId As Guid = New Guid(arr(0))
        Dim managerProcedureId As Guid = New Guid(arr(1))
        Dim managerId As Guid = New Guid(arr(2))
        Dim frm As Form = Nothing
        ' A manager-procedure part equal to the system Guid for efir_notification marks a
        ' notification group. That case opens GroupDialog, and every other value opens the regular
        ' item editor.
        If managerProcedureId = DBCommon.GetGuid(DBCommon.SystemItemGroups.efir_notification) Then
            frm = New GroupDialog(managerId, assemblyId)
        Else
            frm = New ItemEditForm(assemblyId, managerProcedureId, managerId, Nothing, False, False)
        End If
        frm.ShowDialog(_mainForm)


    End Sub

    Private Sub OpenCreditorClaim(claimId As Guid)
        Dim crReg As New CreditorRegistryDS
        ' GetById fills the dataset passed to it rather than returning a new one, so the count
        ' check that follows reads from crReg.
        BO.CreditorClaimBO.GetById(claimId, crReg, Nothing)
        If crReg.CreditorClaim.Count = 0 Then
            Return
        End If
        ' The claim form also needs the owning manager procedure, which is taken from the loaded
        ' claim row.
        Dim CRclaim As New CreditorClaimForm2(claimId, crReg.CreditorClaim(0).manproc_id, False, False, False, Nothing)
        CRclaim.ShowDialog(_mainForm)
    End Sub

    Private Sub OpenFinanaliz(finanalizId As Guid)
        Dim fa As FinanalizDS = BO.FinanalizBO.GetById(finanalizId)
        If (fa.Finanaliz.Count = 0) Then
            Return
        End If

        Dim faRow As FinanalizDS.FinanalizRow = fa.Finanaliz(0)
        ' Set to Guid.Empty explicitly so that a null author column is passed as an empty Guid.
        Dim idAuthor As Guid = Guid.Empty
        If (Not faRow.IsauthorNull) Then
            idAuthor = faRow.author
        End If
        Dim winFinanaliz As MailIn.FinanalizDialog = New MailIn.FinanalizDialog(finanalizId, faRow.manproc_id, idAuthor)
        winFinanaliz.ShowDialog(_mainForm)
    End Sub

    ''' <summary>
    ''' A transaction row does not hold the manager procedure, so the owning account is loaded to
    ''' read manproc_id. Account(0) expects the account referenced by the transaction to exist.
    ''' </summary>
    Private Sub OpenTransaction(transactionId As Guid)
        Dim ac As AccountDS = BO.AccountTransactionBO.GetById(transactionId, Nothing)
        If ac.AccountTransaction.Count = 0 Then
            Return
        End If
        Dim atr As AccountDS.AccountTransactionRow = ac.AccountTransaction(0)
        Dim aRow As AccountDS.AccountRow = BO.AccountBO.GetById(atr.account_id).Account(0)
        Dim _idMP As Guid = aRow.manproc_id
        Dim _idOper As Guid = atr.transaction_id
        Dim _id As Guid = atr.account_id
        Dim _tranType As Integer = atr.transaction_type

        Dim docForm As TransactionEditForm = New TransactionEditForm(_idMP, _idOper, _id, _tranType, False, False, False, False, Nothing, Nothing, True, Nothing, Nothing, Nothing, Nothing)


        docForm.ShowDialog(_mainForm)
    End Sub

    ''' <summary>
    ''' The account's manager procedure is read from the same row that confirms the account exists.
    ''' </summary>
    Private Sub OpenAccount(accountId As Guid)
        Dim ac As AccountDS = BO.AccountBO.GetById(accountId)
        If ac.Account.Count = 0 Then
            Return
        End If
        Dim idMP As Guid = ac.Account(0).manproc_id
        Dim docForm As AccountDialog = New AccountDialog(accountId, idMP)
        docForm.ShowDialog(_mainForm)
    End Sub

    Private Sub OpenGraph(objectId As Guid)
    End Sub

    ''' <summary>
    ''' Loads the assembly view and its manager procedure row, then hands them together with the
    ''' manager, procedure and debtor ids to the Efir interop call, with the main form as owner.
    ''' </summary>
    Private Sub PostAssemblyMessage(message As MessageObject)
        If (BO.AssemblyBO.GetByID(message.MessageRow.object_id)).Assembly.Count Then
            Dim assView = New Assembly.AssemblyAdapter(message.MessageRow.object_id)
            Dim MPrs As ManagerProcedureDS.ManagerProcedureRow = BO.ManagerProcedureBO.GetByManProcId(assView.ManProcId).ManagerProcedure(0)
            GALRIRIX.GARTARO.Interop.Efir.AssemblyMessage(assView, MPrs.manager_id, MPrs.procedure_id, MPrs.deptor_id, _mainForm, Nothing)
        End If
    End Sub

    Private Sub PostEfirMessage(message As MessageObject)
        Dim mpd As ManagerProcedureDS = BO.ManagerProcedureBO.GetByManProcId(message.MessageRow.object_id)
        If mpd.ManagerProcedure.Count > 0 Then
            Dim mprow As ManagerProcedureDS.ManagerProcedureRow = mpd.ManagerProcedure.Item(0)
            GALRIRIX.GARTARO.Interop.Efir.PostEfirMessage(mprow.manager_id, mprow.procedure_id, mprow.deptor_id, _mainForm, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Builds a creditor-notification document for an assembly. It first switches the main menu to
    ''' the assembly's manager procedure, then picks a notification template by procedure type, and
    ''' finally opens the document form preloaded with the ids of every notify member.
    ''' </summary>
    Private Sub CreateAssemblyNotification(message As MessageObject)
        If (BO.AssemblyBO.GetByID(message.MessageRow.object_id)).Assembly.Count Then
            Dim assView = New Assembly.AssemblyAdapter(message.MessageRow.object_id)
            Dim MPrs As ManagerProcedureDS.ManagerProcedureRow = BO.ManagerProcedureBO.GetByManProcId(assView.ManProcId).ManagerProcedure(0)
            Dim id As Guid = MPrs.procedure_id
            ' The switch happens before the document form opens, so the main window already shows
            ' this procedure when the dialog appears.
            CType(GARTAROBaseController.Instance, MainMenuController).SwitchManagerProcedure(MPrs.manager_id, MPrs.deptor_id, MPrs.procedure_id)

            Dim templateId = Guid.Empty, actiontype As Guid

            ' The template is chosen by the parent procedure type when p_parent_id is set, and by
            ' the procedure's own type otherwise. For example, a procedure whose parent is an
            ' extraordinary_meeting type gets the extraordinary_meeting template.
            Dim parentProcedureType As Guid = MPrs.procedure_id
            If (Not MPrs.Isp_parent_idNull) Then parentProcedureType = MPrs.p_parent_id

            ' Procedure types paired in one Case share a template. A type not listed leaves
            ' templateId at Guid.Empty.
            Select Case parentProcedureType
                Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.assembly_pre_registration), DBCommon.GetGuid(DBCommon.ManagerProcedureType.assembly_registration)
                    templateId = DBCommon.GetGuid(DBCommon.NotifyAssemblyTemplate.assembly)
                Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.bankruptcy_first_meeting), DBCommon.GetGuid(DBCommon.ManagerProcedureType.meeting)
                    templateId = DBCommon.GetGuid(DBCommon.NotifyAssemblyTemplate.first_meeting)
                Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.report_of_progress), DBCommon.GetGuid(DBCommon.ManagerProcedureType.report_of_finishing)
                    templateId = DBCommon.GetGuid(DBCommon.NotifyAssemblyTemplate.report_of_progress)
                Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.procedure_prolongation), DBCommon.GetGuid(DBCommon.ManagerProcedureType.procedure_finishing)
                    templateId = DBCommon.GetGuid(DBCommon.NotifyAssemblyTemplate.finishing)
                Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.creditors_committee)
                    templateId = DBCommon.GetGuid(DBCommon.NotifyAssemblyTemplate.creditors_committee)
                Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.extraordinary_meeting)
                    templateId = DBCommon.GetGuid(DBCommon.NotifyAssemblyTemplate.extraordinary_meeting)
            End Select
            Try
                ' The action is looked up by the procedure id and the chosen template. A missing
                ' row throws here and is reported through the alert in the Catch block.
                actiontype = BO.ActionDocumentBO.GetByDocumentAndProcedure(id, templateId).ActionDocument(0).action_id
                If templateId <> Guid.Empty Then
                    Dim grRow As DocumentGroupValuesDS.DocumentGroupValuesRow = BO.DocumentGroupValuesBO.GetByDocumentIdAndActionID(templateId, actiontype).DocumentGroupValues(0)
                    ' The assembly's JSON is read into a Meeting so that the callback below can
                    ' collect its notify members.
                    Dim assJson = JsonConvert.DeserializeObject(Of Meeting)(assView.Json)
                    Dim wordDoc As DocumentGenerationForm = New DocumentGenerationForm(assView.ManProcId, grRow.action_id, grRow.document_id, Nothing, True, Nothing,
                        Sub(docF As DocumentGenerationForm)
                            Dim ids = New List(Of Guid)
                            ids.AddRange(assJson.NotifyMembers.Creditors.Where(Function(member) member.Id.HasValue()).Select(Function(member) member.Id.Value))
                            If assJson.NotifyMembers.Court IsNot Nothing Then
                                If assJson.NotifyMembers.Court.Id.HasValue Then
                                    ids.Add(assJson.NotifyMembers.Court.Id.Value)
                                End If
                            End If
                            If assJson.NotifyMembers.Rosreestr IsNot Nothing Then
                                If assJson.NotifyMembers.Rosreestr.Id.HasValue Then
                                    ids.Add(assJson.NotifyMembers.Rosreestr.Id.Value)
                                End If
                            End If
                            If assJson.NotifyMembers.SRO IsNot Nothing Then
                                If assJson.NotifyMembers.SRO.Id.HasValue Then
                                    ids.Add(assJson.NotifyMembers.SRO.Id.Value)
                                End If
                            End If
                            ids.AddRange(assJson.NotifyMembers.Representatives.Where(Function(member) member.Id.HasValue()).Select(Function(member) member.Id.Value))
                            ids.AddRange(assJson.NotifyMembers.AnyMembers.Where(Function(member) member.Id.HasValue()).Select(Function(member) member.Id.Value))
                            ' Ids are added in the order creditors, court, Rosreestr, SRO,
                            ' representatives, other members, and that order is passed along with
                            ' the list.
                            docF.EditParamWithGuids("creditor", ids, 0)
                        End Sub, "")
                    wordDoc.ShowDialog(_mainForm)
                End If
            Catch ex As Exception
                ' Any failure in template resolution, JSON reading or form creation ends up here
                ' as a single error alert.
                Alert.Error("Не найден шаблон документа", ex)
            End Try
        End If
    End Sub

    Private Function ParseMemberIds(json As String, key As String) As List(Of Guid)
        Dim deserializedJson As Dictionary(Of String, Object) = New JavaScriptSerializer().DeserializeObject(json)
        If deserializedJson(key) IsNot Nothing Then
            Dim arrays = DirectCast(deserializedJson(key), System.Collections.IEnumerable)
            If key = "СРО" OrElse key = "суд" Then
                Dim ids As New List(Of Guid)
                Dim first As IDictionary(Of String, Object) = arrays
                If first("id") IsNot Nothing Then
                    If New Guid(first("id").ToString()) <> Guid.Empty Then
                        ids.Add(New Guid(first("id").ToString()))
                    End If
                End If
                Return ids
            End If
            Return arrays.Cast(Of Object)().[Select](Function(item) New ItemLookup(Of Object, IDictionary(Of String, Object))(item, CType(item, IDictionary(Of String, Object)))).[Select](Function(lookup) New Guid(lookup.itemDictionary("id").ToString())).ToList()
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Opens an analytics query from search. It marks the analytics section as entered, moves to
    ''' the request history when access is 1, selects the grid row matching the query and sends a
    ''' double-click command to it.
    ''' </summary>
    Private Sub OpenAnalyticsQuery(queryId As Guid)
        Try
            Dim aq As AnalyticsQueryDS = AnalyticsQueryBO.GetById(queryId)
            If aq.AnalyticsQuery.Count Then
                Dim queryRow As AnalyticsQueryDS.AnalyticsQueryRow = aq.AnalyticsQuery(0)
                ' This flag is set before the access check, so it is set even when access is not 1
                ' and nothing else happens.
                CType(_mainForm.Controller, MainMenuController).GARTAROState.IsAnalyticsSectionEnter = True
                Dim contr As MainMenuController = Nothing, frm As GridSectionControl = Nothing
                Dim access As Integer = Convert.ToInt32(queryRow.access)

                If (access = 1) Then
                    GARTAROBaseController.Instance.DoCommand("AnalyticsRequestHistory")
                    contr = CType(GARTAROBaseController.Instance, MainMenuController)
                    frm = CType(contr.GARTAROState.ContentView, GridSectionControl)
                End If
                If (frm IsNot Nothing) Then
                    For Each dr As Xceed.Grid.DataRow In frm.ContentViewGrid.Grid.DataRows
                        ' Null query fields are compared as empty strings, matching cells that
                        ' paint as blank.
                        Dim name As String = If(queryRow.IsnameNull, String.Empty, queryRow.name)
                        Dim inn As String = If(queryRow.IsinnNull, String.Empty, queryRow.inn)
                        Dim date_start As String = If(queryRow.Isdate_startNull(), String.Empty, queryRow.date_start.ToString())
                        Dim date_complete As String = If(queryRow.Isdate_completeNull(), String.Empty, queryRow.date_complete.ToString())
                        ' A row matches only when name, type, INN, start date and completion date
                        ' all equal the cell text as painted. The dates are compared through
                        ' ToString, so the match depends on the grid showing the same format.
                        If name = dr.Cells("name").GetTextToPaint() AndAlso queryRow.type = dr.Cells("type").GetTextToPaint() AndAlso inn = dr.Cells("inn").GetTextToPaint() AndAlso date_start = dr.Cells("date_start").GetTextToPaint() AndAlso date_complete = dr.Cells("date_complete").GetTextToPaint() Then
                            ' The first matching row becomes current, and the search stops there.
                            frm.ContentViewGrid.SetCurrentRow(dr)
                            Exit For
                        End If
                    Next
                    ' This command is sent whenever the grid was found, whether or not a row
                    ' matched, and acts on the grid's current row.
                    contr.DoCommand("DClick")
                End If
            End If
        Catch ex As Exception
            ' Any exception during lookup or navigation is only logged at debug level, so a
            ' failure leaves the user on the current screen.
            _log.Debug(ex)
        End Try

    End Sub
End Class
End Namespace
