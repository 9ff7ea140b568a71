' Hosts an HTML page in a browser control for creditor, committee, worker and developer meetings,
' and exposes this view to that page's script through the interface methods it implements.
' LoadView picks the page and sets the controller's AssemblyType from the current section. Almost
' every scripted call then writes a line to the optimization log and forwards to the shared
' AssemblyController, returning its result unchanged. The Word and PDF notification flows store
' their settings and participants in private fields and open a second browser on the notification
' page with this view as its script object. That page then calls GetContentData and
' GenerateReport, which read those fields back. The remaining members build auth parameters for
' the data mart, create or delete a meeting there, check the connection and open web addresses.
Imports T = GALRIRIX.GARTARO.Data.BO.AssemblyType
Imports System.ComponentModel
Imports System.Net
Imports System.Web.Script.Serialization
Imports Newtonsoft.Json
Imports GALRIRIX.GARTARO.Model.Assembly
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Common.CS
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.WebForms
Imports GALRIRIX.GARTARO.WebForms.Helpers
Imports GALRIRIX.GARTARO.WebForms.Interfaces
Imports GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Assembly
Imports GALRIRIX.GARTARO.Domain.Debtor
Imports gartaro.datamart
Imports Interop.Datamart
Imports Interop.Instruction
Imports GARTARO.Common.CS.AppCommands
Imports CreditorClaims

Namespace App.Mail


''' <summary>
''' Besides the meeting interfaces, the view also answers for debtor, manager, procedure, document,
''' permission, PDF-form and meeting-notification calls, so one script object serves both the main
''' page and the notification page.
''' </summary>
Public Class AssemblyContentView
    Inherits BrowserContentView
    Implements IAssemblyBase, IAssembly, IExternalDebtorInfo, IExternalManagerInfo,
                IExternalEfirSub,
                IExternalProcedureInfo,
                IExternalDocuments, IUserPermissionChecker, IOptimizationLog, IPdfForm, IExternalMeetingNotification

    ''' <summary>
    ''' Per-class logger for errors and debug traces, kept apart from OptLog, which receives the
    ''' routine "начали" trace lines of every scripted call.
    ''' </summary>
    Protected Overrides Property Log As log4net.ILog = log4net.LogManager.GetLogger(GetType(AssemblyContentView))

    ''' <summary>
    ''' Shared across all instances; OptWarn also routes page-side messages here with a "JS: "
    ''' prefix.
    ''' </summary>
    Private Shared OptLog As log4net.ILog = OptimizationLog.Log

    ''' <summary>
    ''' A second browser kept separate from _browser. Only the Word and PDF notification workers
    ''' navigate it, to the meeting notification page, so that page can call back into this view
    ''' without replacing the main meeting page.
    ''' </summary>
    Private NotificationWebBrowser As New WebBrowser()

    ''' <summary>
    ''' The getter ignores whatever was assigned and always returns the shared
    ''' AssemblyControllerInstance. The setter still stores the value in the base class, so base
    ''' code that reads MyBase.Controller may see a different object than this property does.
    ''' </summary>
    Public Overrides Property Controller As GALRIRIX.Common.UI.Base.IController
        Get
            Return CreditorClaims.AssemblyController.AssemblyControllerInstance
        End Get
        Set(value As GALRIRIX.Common.UI.Base.IController)
            MyBase.Controller = value
        End Set
    End Property

    ''' <summary>
    ''' Typed shortcut over Controller. Because the getter always yields AssemblyControllerInstance,
    ''' the DirectCast here does not depend on what was set.
    ''' </summary>
    Private ReadOnly Property AssemblyController As CreditorClaims.AssemblyController
        Get
            Return DirectCast(Controller, CreditorClaims.AssemblyController)
        End Get
    End Property

    ''' <summary>
    ''' Builds a fresh AssemblySource from this view on every read, so each caller gets a new
    ''' snapshot rather than a cached one.
    ''' </summary>
    Protected Overrides ReadOnly Property CurrentState As GridViewState
        Get
            Return New AssemblySource(Me)
        End Get
    End Property

    ''' <summary>
    ''' Returns the base State cast to AssemblySource. A State of Nothing comes back as Nothing; a
    ''' State of another type makes the cast throw.
    ''' </summary>
    Public Overrides ReadOnly Property ContentViewState As GridViewState
        Get
            Return DirectCast(State, AssemblySource)
        End Get
    End Property

    ''' <summary>
    ''' Entry point for showing the view. It needs debtor, procedure and manager-procedure ids. It
    ''' then chooses the page and the meeting type, navigates, and wires the context menu and
    ''' toolbar. forceUpdate is not read here.
    ''' </summary>
    Public Overrides Sub LoadView(forceUpdate As Boolean)

        ' If any of the three ids is Guid.Empty, the page is blanked and hidden and nothing else
        ' runs, so no context menu or toolbar setup happens for an incomplete selection.
        If ((GARTAROState.DebtorID = Guid.Empty) OrElse (GARTAROState.ManProcId = Guid.Empty)) OrElse (GARTAROState.ProcedureID = Guid.Empty) Then
            _browser.DocumentText = String.Empty
            _browser.Visible = False
            Exit Sub
        Else
            _browser.Visible = True
            ' Script errors are left visible, so faults in the hosted page surface as browser
            ' error dialogs instead of being swallowed.
            _browser.ScriptErrorsSuppressed = False
        End If

        ' Default page. A CurrentSection that matches none of the cases below still navigates
        ' here, but leaves AssemblyController.AssemblyType at whatever value it already had.
        Dim vewPath As String = PathHelper.AssemblyIndex

        ' Each section name sets both the page and AssemblyType. For example,
        ' "AssemblyWorkerSection" loads AssmblyWorkerIndex and sets T.Worker, so later controller
        ' calls act on worker meetings.
        Select Case GARTAROState.CurrentSection
            Case "AssemblyCreditorSection"
                vewPath = PathHelper.AssemblyIndex
                'Debtor builder
                AssemblyController.AssemblyType = IIf(GARTAROState.IsBuilderDeptor = True, T.BuilderDeveloper, T.PublicDeveloper)
            Case "AssemblyCommitteeCreditorSection"
                vewPath = PathHelper.CommAssemblyIndex
                AssemblyController.AssemblyType = T.Committee
            Case "AssemblyWorkerSection"
                vewPath = PathHelper.AssmblyWorkerIndex
                AssemblyController.AssemblyType = T.Worker
            Case "AssemblyDevelopers"
                vewPath = PathHelper.AssemblyDevelopersIndex
                AssemblyController.AssemblyType = T.Developers
        End Select

        ' AssemblyType is set before navigation starts, so the page's first scripted calls already
        ' see the right meeting type.
        _browser.Navigate(vewPath)
        SubscribeContextMenu()
        InitToolbar()
    End Sub

    ''' <summary>
    ''' Called from page script so JavaScript-side timings end up in the same optimization log as
    ''' the host-side traces.
    ''' </summary>
    Public Sub OptWarn(msg As String) Implements IOptimizationLog.OptWarn
        OptLog.WarnFormat("JS: {0}", msg)
    End Sub

    ''' <summary>
    ''' Fixed view key "SAssembly"; the base view uses it to tell this view apart from other browser
    ''' views.
    ''' </summary>
    Public Overrides Function GetViewName() As String
        Return "SAssembly"
    End Function

    ''' <summary>
    '''     Сохранение в контент в базу
    ''' </summary>
    ''' <param name="json"></param>
    Public Overrides Sub SaveToGARTARO(json As String)
        ' The page hands over its whole meeting state as one JSON string; the controller decides
        ' how it is stored.
        AssemblyController.SaveAssemblyJson(json)
    End Sub

    ''' <summary>
    '''     Предоставляет данные(json) для страницы browser
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function GetViewContent() As String
        OptLog.WarnFormat("BaseBrowserContentView - начали IAssembly.GetViewContent")
        ' Returns the meeting the controller currently holds. After
        ' GetAssemblyJsonByIdAndSetAssemblyCacheInGARTARO switches it, this returns the newly
        ' chosen one.
        Return AssemblyController.GetCurrentAssemblyJson()
    End Function

    ''' <summary>
    '''     Управляет созданием нового собрания и перезаполнение данных в БД
    ''' </summary>
    ''' <param name="json"></param>
    ''' <returns></returns>
    Function CreateNewAssembly(json As String) As String Implements IAssembly.CreateNewAssembly
        OptLog.WarnFormat("AssemblyContentView - начали IAssembly.CreateNewAssembly")
        ' The page posts the new meeting's JSON and receives the controller's string reply, which
        ' it can use as the created meeting's data.
        Return AssemblyController.CreateNewAssembly(json)
    End Function

    ''' <summary>
    '''     Удаляем оба типа собрания
    ''' </summary>
    Sub DeleteAssembly() Implements IAssembly.DeleteAssembly
        OptLog.Warn("AssemblyContentView - IAssembly.DeleteAssembly")
        ' Acts on the meeting the controller currently holds; no id is passed from the page.
        AssemblyController.DeleteCurrentAssembly()
    End Sub

    ''' <summary>
    '''     Все собрания по процедуре
    ''' </summary>
    ''' <returns></returns>
    Function GetAssembliesByManProc() As String Implements IAssembly.GetAssembliesByManProc
        OptLog.WarnFormat("AssemblyContentView - Начали IAssembly.GetAssembliesByManProc")
        ' Lists meetings for the current manager procedure held by the controller, not for an id
        ' passed by the page.
        Return AssemblyController.GetAssembliesForManProc()
    End Function

    ''' <summary>
    ''' возвращает список проведенных собраний по типу
    ''' </summary>
    ''' <returns></returns>
    Function GetAssemblyListByManProcByType() As String Implements IAssembly.GetAssemblyListByManProcByType
        OptLog.WarnFormat("AssemblyContentView - начали IAssembly.GetAssemblyListByManProcByType")
        ' The meeting type filter is the AssemblyType that LoadView set from the current section.
        Return AssemblyController.GetAssemblyListByType()
    End Function

    ''' <summary>
    '''     Получает собрание по ид и перезаписывает его в АМА
    ''' </summary>
    ''' <param name="json">id_assembl:Guid</param>
    Function GetAssemblyJsonByIdAndSetAssemblyCacheInGARTARO(json As String) As String _
        Implements IAssembly.GetAssemblyJsonByIdAndSetAssemblyCacheInGARTARO

        OptLog.Warn("AssemblyContentView - начали IAssembly.GetAssemblyJsonByIdAndSetAssemblyCacheInGARTARO")
        ' Per the existing doc comment, json carries id_assembl. The controller replaces its
        ' current meeting with that one, which changes what GetViewContent and the other
        ' current-meeting calls return afterwards.
        Return AssemblyController.SetCurrentAssemblyById(json)
    End Function

    ''' <summary>
    '''     Обновление эдентовой повестки последнего собрания
    ''' </summary>
    ''' <returns></returns>
    Function GetListAgendaFromLastAssemblyJson(assemblyKind As String) As String Implements IAssembly.GetListAgendaFromLastAssemblyJson

        OptLog.Warn("AssemblyContentView - начали IAssembly.GetListAgendaFromLastAssemblyJson")

        ' assemblyKind is passed straight through; the controller decides which earlier meetings
        ' it matches.
        Return AssemblyController.GetAgendaFromLastAssemblies(assemblyKind)
    End Function


    ''' <summary>
    '''     Добавление/Изменение контакта
    ''' </summary>
    ''' <param name="jsonSerializeData"></param>
    ''' <returns></returns>
    Function EditContact(json As String) As String Implements IAssembly.EditContact
        OptLog.Warn("AssemblyContentView - начали IAssembly.EditContact")
        ' Despite the name, this only asks the controller to build the contact's notification JSON
        ' from the posted data and returns that string.
        Return AssemblyController.BuildContactNotificationJson(json)
    End Function


    ''' <summary>
    '''     Контакты
    ''' </summary>
    ''' <returns></returns>
    Function ContactAllLookup() As String Implements IAssembly.ContactAllLookup
        OptLog.Warn("AssemblyContentView - начали IAssembly.ContactAllLookup")
        ' The three contact lookups differ only in the controller method they call: all
        ' notification contacts, a single one, or the creditors.
        Return AssemblyController.SelectNotificationContacts()
    End Function

    Function ContactOneLookup() As String Implements IAssembly.ContactOneLookup
        OptLog.Warn("AssemblyContentView - начали IAssembly.ContactOneLookup")
        Return AssemblyController.SelectNotificationContact()
    End Function

    Function ContactCreditorLookup() As String Implements IAssembly.ContactCreditorLookup
        OptLog.Warn("AssemblyContentView - начали IAssembly.ContactCreditorLookup")
        Return AssemblyController.SelectCreditors()
    End Function


    ''' <summary>
    ''' Returns the controller's string for the manager's self-regulated organisation as-is.
    ''' </summary>
    Function GetSRO() As String Implements IAssembly.GetSRO
        OptLog.Warn("AssemblyContentView - начали IAssembly.GetSRO")
        Return AssemblyController.GetSroJson()
    End Function

    ''' <summary>
    ''' Branches on the debtor kind held in GARTAROState. A physical debtor returns the debtor's own
    ''' name and address; any other debtor returns the director's.
    ''' </summary>
    Function GetPhysicFIOAndAddress() As String Implements IAssembly.GetPhysicFIOAndAddress
        OptLog.Warn("AssemblyContentView - начали IAssembly.GetPhysicFIOAndAddress")

        ' Each branch logs its own trace line, so the log shows which source answered.
        If GARTAROState.IsPhysicalDeptor Then
            OptLog.Warn("AssemblyContentView - начали IAssembly.GetPhysicFIOAndAddress")
            Return AssemblyController.GetPhysicDebtorInfo()
        Else
            OptLog.Warn("AssemblyContentView - начали IAssembly.GetFIODirectorAndAddress")
            Return AssemblyController.GetDirectorInfo()
        End If


    End Function

    ''' <summary>
    ''' GetRosreestr and SaveRosreestr form a read/write pair over the same controller data,
    ''' exchanged as JSON.
    ''' </summary>
    Function GetRosreestr() As String Implements IAssembly.GetRosreestr
        OptLog.WarnFormat("AssemblyContentView - начали IAssembly.GetRosreestr")
        Return AssemblyController.GetRosreestr()
    End Function

    Sub SaveRosreestr(json As String) Implements IAssembly.SaveRosreestr
        OptLog.Warn("AssemblyContentView - начали IAssembly.SaveRosreestr")
        AssemblyController.SaveRosreestr(json)
    End Sub


    ''' <summary>
    '''     Кредиторы для комитета
    ''' </summary>
    ''' <returns></returns>
    Function GetCommCreditors(meetingJson As String) As String Implements IAssembly.GetCommCreditors

        OptLog.Warn("AssemblyContentView - начали IAssembly.GetCommCreditors")
        ' Committee members are resolved for the current manager procedure id from GARTAROState,
        ' combined with the meeting JSON the page sends.
        Return AssemblyController.GetCommitteeMembersJson(GARTAROState.ManProcId, meetingJson)
    End Function

    ''' <summary>
    '''     Список кредиторов формирования групп
    ''' </summary>
    ''' <returns></returns>
    Function GetCreditorsForMembers(assemblyDate As String) As String Implements IAssembly.GetCreditorsForMembers
        OptLog.Warn("AssemblyContentView - начали IAssembly.GetCreditorsForMembers")

        ' assemblyDate is the date string from the page; the controller uses it to pick the
        ' creditors that count on that date.
        Return AssemblyController.GetCreditorsForMembers(assemblyDate)

    End Function


    ''' <summary>
    '''     Список требований формирования групп
    ''' </summary>
    ''' <returns></returns>
    Function GetGroupClaimsForMembers(assemblyDate As String) As String Implements IAssembly.GetGroupClaimsForMembers
        OptLog.Warn("AssemblyContentView - начали IAssembly.GetGroupClaimsForMembers")
        ' Same date-driven lookup as GetCreditorsForMembers, but for group claims instead of
        ' creditors.
        Return AssemblyController.GetGroupClaimsForMembers(assemblyDate)
    End Function

    ''' <summary>
    '''     Список кредиторов участников формирования групп по застройщику
    ''' </summary>
    ''' <param name="assemblyDate"></param>
    ''' <param name="json">can_be_builder:Guid</param>
    ''' <returns></returns>
    Function GetGroupClaimsBuildersCreditorsForMembers(assemblyDate As String, json As String) As String _
        Implements IAssembly.GetGroupClaimsBuildersCreditorsForMembers

        ' json is the builder id as a bare Guid string, or empty for no builder; it must not be
        ' Nothing.
        OptLog.Warn("AssemblyContentView - начали IAssembly.GetGroupClaimsBuildersCreditorsForMembers")
        ' An empty string maps to Guid.Empty, so the controller receives a "no specific builder"
        ' id rather than a parse error.
        If json.Equals(String.Empty) Then
            OptLog.Warn("AssemblyContentView - начали IAssembly.GetGroupClaimsBuildersCreditorsForMembers")
            Return AssemblyController.GetBuilderGroupCreditorsForMembers(assemblyDate, Guid.Empty)
        Else
            OptLog.Warn("AssemblyContentView - начали IAssembly.GetGroupClaimsBuildersCreditorsForMembers")
            ' New Guid throws FormatException for text that is not a Guid, and this method does
            ' not catch it.
            Return AssemblyController.GetBuilderGroupCreditorsForMembers(assemblyDate, New Guid(json))
        End If

    End Function

    ''' <summary>
    ''' Список кредиторов участников формирования групп
    ''' </summary>
    ''' <param name="assemblyDate">
    ''' <param json-type="string">
    ''' Дата собрания (JSON-строка даты)
    ''' </param>
    ''' </param>
    ''' <returns></returns>
    Overridable Function GetCreditorsForNotification(assemblyDate As String) As String Implements IAssembly.GetCreditorsForNotification
        ' Overridable, so a derived view can change which creditors are offered for notification
        ' without touching the interface wiring.
        OptLog.Warn("AssemblyContentView - начали IAssembly.GetCreditorsForNotification")
        Return AssemblyController.GetCreditorsForNotification(assemblyDate)
    End Function

    ''' <summary>
    ''' Worker counterpart of GetCreditorsForNotification, also overridable and also keyed by the
    ''' meeting date string.
    ''' </summary>
    Overridable Function GetWorkersForNotification(assemblyDate As String) As String Implements IAssembly.GetWorkersForNotification
        OptLog.Warn("AssemblyContentView - начали IAssembly.GetWorkersForNotification")
        Return AssemblyController.GetWorkersForNotification(assemblyDate)
    End Function

    ''' <summary>
    '''     Список работники формирования групп
    ''' </summary>
    ''' <returns></returns>
    Function GetWorkersForMembers(assemblyDate As String) As String Implements IAssembly.GetWorkersForMembers
        OptLog.Warn("AssemblyContentView - начали IAssembly.GetWorkersForMembers")
        ' Date-keyed like the creditor lookups, but for workers.
        Return AssemblyController.GetWorkersForMembers(assemblyDate)
    End Function

    ''' <summary>
    '''     Список представителей
    ''' </summary>
    ''' <returns></returns>
    Function GetRepresentatives() As String Implements IExternalDebtorInfo.GetRepresentatives
        OptLog.Warn("AssemblyContentView - начали IAssembly.GetRepresentatives")
        ' Implements the debtor-info interface, yet still reads the representatives through the
        ' meeting controller.
        Return AssemblyController.GetRepresentatives()
    End Function

    ''' <summary>
    '''     Список представителей представителей
    ''' </summary>
    ''' <returns></returns>
    Function GetRepresentativeListByMember(json As String) As String Implements IAssembly.GetRepresentativeListByMember
        ' Starts as an empty JSON array so the page always receives parseable JSON, even when the
        ' lookup fails.
        Dim result = "[]"
        Try
            ' Any exception is logged with full detail and swallowed; the page then sees "[]"
            ' instead of an error.
            result = AssemblyController.GetRepresentativesByContact(json)
        Catch ex As Exception
            Log.ErrorFormat("Ошибка при получении списка представителей: {0}", ex)
        End Try
        Return result
    End Function

    ''' <summary>
    '''     Сохраняет значение о формировании приглашений - единым документом или отдельным на кажого участника
    '''     если true тогда - единым документом
    ''' </summary>
    ''' <param name="documents_generation_type">true - единым документом</param>
    Sub SetDocumentsGenerationType(documents_generation_type As Boolean) _
        Implements IAssembly.SetDocumentsGenerationType

        OptLog.Warn("AssemblyContentView - начали IAssembly.SetDocumentsGenerationType")
        ' The flag is stored by the controller. Per the existing doc, True means one combined
        ' document and False one document per participant. GetDocumentsGenerationType reads it
        ' back.
        AssemblyController.SetDocumentsGenerationType(documents_generation_type)
    End Sub


    ''' <summary>
    ''' </summary>
    ''' <returns>единым документом</returns>
    Function GetDocumentsGenerationType() As Boolean Implements IAssembly.GetDocumentsGenerationType
        OptLog.Warn("AssemblyContentView - начали IAssembly.GetDocumentsGenerationType")
        ' Reads back the flag saved by SetDocumentsGenerationType.
        Return AssemblyController.GetDocumentsGenerationType()
    End Function

    ''' <summary>
    '''     Формиует приглашения по каждому участнику
    ''' </summary>
    Sub GenerateNotify(json As String) Implements IAssembly.GenerateNotify
        OptLog.Warn("AssemblyContentView - начали IAssembly.GenerateNotify")
        ' Always per participant: the package flag is passed as False.
        AssemblyController.OpenDocumentForAssembly(json, False)
    End Sub

    Sub GenerateNotifyPackage(json As String, someContactInPackage As Boolean) Implements IAssembly.GenerateNotifyPackage
        OptLog.Warn("AssemblyContentView - начали IAssembly.GenerateNotifyPackage")
        ' The package flag comes from the page, so one call site covers both per-participant and
        ' package generation.
        AssemblyController.OpenDocumentForAssembly(json, someContactInPackage)
    End Sub

    ''' <summary>
    ''' Shows a notice that PDF notification generation is not available for the chosen meeting
    ''' kind; nothing is generated.
    ''' </summary>
    Sub CommandNotImplemented(isWorkersAssembly As Boolean, isBuildersAssembly As Boolean) _
        Implements IExternalDocuments.CommandNotImplemented
        OptLog.Warn("AssemblyContentView - начали IExternalDocuments.CommandNotImplemented")

        ' The committee wording is the default, and later checks overwrite it. When both flags are
        ' True, the builders wording wins because its check runs last.
        Dim assemblyName As String = "комитета кредиторов"
        If isWorkersAssembly Then assemblyName = "собрания работников"
        If isBuildersAssembly Then assemblyName = "собрания дольщиков"

        ' Alert.Info gets Nothing as owner and a message built from the chosen wording.
        Alert.Info(Nothing,
                   $"Для {assemblyName} формирование Уведомления о собрании в формате PDF находится в процессе разработки")
    End Sub

    ''' <summary>
    '''     Формирует конверт
    ''' </summary>
    ''' <param name="json"></param>
    Sub PrintEnvelope(json As String) Implements IAssembly.PrintEnvelope
        OptLog.Warn("AssemblyContentView - начали IAssembly.PrintEnvelope")
        ' The page's JSON is forwarded unchanged; the controller reads the recipients from it.
        AssemblyController.PrintEnvelopes(json)
    End Sub

    ''' <summary>
    '''     Список последних папок при генерации Уведомления о собрании
    ''' </summary>
    ''' <returns></returns>
    Function GetFoldersForNotificationDocs() As String Implements IExternalDocuments.GetFoldersForNotificationDocs
        OptLog.Warn("AssemblyContentView - начали IExternalDocuments.GetFoldersForNotificationDocs")
        ' As the name says, the controller returns the folder for the files and may create it. The
        ' result goes back to the page as a string.
        Return AssemblyController.GetOrCreateFilesFolder()
    End Function

    ''' <summary>
    '''     Формирует приглашение в word
    ''' </summary>
    ''' <param name="json"></param>
    ''' <param name="package">надо ли формировать пакетом</param>
    Sub GenerateNotifyAsWord(json As String, package As Boolean, data_json As String) _
        Implements IExternalDocuments.GenerateNotifyAsWord

        ' Starts the Word notification flow. It fills the shared fields that the notification page
        ' later reads through GetContentData and GenerateReport, then runs a worker and waits for
        ' it while still pumping window messages.
        OptLog.WarnFormat("AssemblyContentView - начали   IExternalDocuments.GenerateNotifyAsWord")

        ' data_json carries the dialog options. Only the three Word flags and the optional
        ' participant list are taken from it.
        Dim Model = JsonConvert.DeserializeObject(Of ModelForGenerateNotification)(data_json)

        ' A new worker is created on each call, so IsBusy below is always False at that point and
        ' RunWorkerAsync always runs.
        Dim BackgroundWorker As BackgroundWorker
        BackgroundWorker = New BackgroundWorker
        BackgroundWorker.WorkerSupportsCancellation = True

        ' DoWork opens the notification page; RunWorkerCompleted re-enables the view that DoWork
        ' disabled.
        AddHandler BackgroundWorker.DoWork, AddressOf GenerateNotifyAsWordDoWork
        AddHandler BackgroundWorker.RunWorkerCompleted, AddressOf GenerateNotifyAsWordRunWorkerCompleted

        ' These fields must be set before the worker starts, because the notification page reads
        ' them once it loads.
        _packageWord = package
        'Конфигурируем модель
        _modelWord.добавитьВДелопроизводство = Model.добавитьВДелопроизводство
        _modelWord.добавитьПодписьАУ = Model.добавитьПодписьАУ
        _modelWord.сохранятьВФХ = Model.сохранятьВФХ
        ' Whether a manager signature is added is copied into _needAddAControl, which
        ' GetContentData forwards to the controller.
        _needAddAControl = _modelWord.добавитьПодписьАУ
        ' If the dialog sent no participant list, one is built from the meeting JSON. Otherwise
        ' the dialog's own selection is kept as is.
        If Model.выбранныеКредиторы Is Nothing Then
            _selectedCreditors = AssemblyController.BuildMeetingParticipants(json)
        Else
            _selectedCreditors = Model.выбранныеКредиторы
        End If
        ' True marks the Word flow. GenerateReport and GenerateReportForIndividualDocuments use
        ' this flag to choose the Word branch and its participant source.
        _пришлаМодельОтпотока = True
        ' The progress window is opened before the worker starts, so messages such as the one in
        ' GenerateReport have a window to go to.
        If Not BackgroundWorker.IsBusy Then
            Progress.Start(Me, "Уведомление о собрании кредиторов в WORD", "Подготовка документа", True)
            BackgroundWorker.RunWorkerAsync()
        End If

        ' Blocks this scripted call until the worker ends, while Application.DoEvents keeps the UI
        ' thread pumping. The worker's Invoke needs that thread free to run.
        While BackgroundWorker.IsBusy
            Application.DoEvents()
        End While
    End Sub


    ''' <summary>
    '''     Сохраняет как PDF
    ''' </summary>
    ''' <param name="json"></param>
    ''' <param name="data_json"></param>
    ''' <param name="package">формировать пакетом</param>
    Sub SaveNotificationAsPDF(json As String, package As Boolean, data_json As String) _
        Implements IExternalDocuments.SaveNotificationAsPDF

        ' PDF counterpart of GenerateNotifyAsWord. It fills _modelPDF and the shared fields, then
        ' runs the same kind of worker and waits the same way.
        OptLog.Warn("AssemblyContentView - начали IExternalDocuments.SaveNotificationAsPDF")

        ' Only path, folder-opening, signature and records flags are copied from the dialog model;
        ' any participant list it may carry is not used.
        Dim Model = JsonConvert.DeserializeObject(Of ModelForGenerateNotificationInPDF)(data_json)

        Dim BackgroundWorker As BackgroundWorker
        BackgroundWorker = New BackgroundWorker
        BackgroundWorker.WorkerSupportsCancellation = True

        AddHandler BackgroundWorker.DoWork, AddressOf SaveNotificationAsPDFDoWork
        AddHandler BackgroundWorker.RunWorkerCompleted, AddressOf SaveNotificationAsPDFWorkerCompleted
        'Конфигурируем модель
        _modelPDF.путьДоФХ = Model.путьДоФХ
        _modelPDF.открытьПапкуПослеСохранения = Model.открытьПапкуПослеСохранения
        _modelPDF.добавитьПодписьАУ = Model.добавитьПодписьАУ
        _modelPDF.добавитьВДелопроизводство = Model.добавитьВДелопроизводство
        ' Package mode is kept both in the PDF model and in _packageWord, which GetContentData
        ' forwards to the controller.
        _modelPDF.генерироватьПакетно = package
        ' Unlike the Word flow, participants always come from the meeting JSON.
        _selectedCreditors = AssemblyController.BuildMeetingParticipants(json)
        _packageWord = package
        ' False marks the PDF flow, so the report callbacks use _modelPDF and _selectedCreditors
        ' instead of the list the page posts.
        _пришлаМодельОтпотока = False
        _needAddAControl = _modelPDF.добавитьПодписьАУ
        If Not BackgroundWorker.IsBusy Then
            Progress.Start(Me, "Уведомление о собрании кредиторов в PDF", "Подготовка документа", True)
            BackgroundWorker.RunWorkerAsync()
        End If

        ' Same wait as in the Word flow. DoEvents keeps the window responsive and lets the
        ' worker's Invoke run on the UI thread.
        While BackgroundWorker.IsBusy
            Application.DoEvents()
        End While
    End Sub

    ''' <summary>
    '''     Эфир - сообщение о собрании
    ''' </summary>
    Sub EfirSendAboutAssembly() Implements IAssembly.EfirSendAboutAssembly
        OptLog.Warn("AssemblyContentView - начали IAssembly.EfirSendAboutAssembly")
        ' Sends the meeting announcement for the controller's current meeting; nothing is passed
        ' from the page.
        AssemblyController.SendEfrsbMessage()
    End Sub

    ''' <summary>
    '''     Эфир - сообщение о собранных результатах
    ''' </summary>
    Sub EfirSendAboutResults() Implements IAssembly.EfirSendAboutResults
        OptLog.Warn("AssemblyContentView - начали IAssembly.EfirSendAboutResults")
        ' Sends the meeting-results message for the current meeting, the companion of
        ' EfirSendAboutAssembly.
        AssemblyController.SendEfrsbResultMessage()
    End Sub

    ''' <summary>
    '''     открывает форму для публикации обьявления в коммерсант
    ''' </summary>
    Sub OpenRequestContractKommersant() Implements IAssembly.OpenRequestContractKommersant
        OptLog.Warn("AssemblyContentView - начали IAssembly.OpenRequestContractKommersant")
        ' The controller opens the notice publication form for the current meeting.
        AssemblyController.PublishAssemblyNotice()
    End Sub

    ''' <summary>
    '''     Добавление нового предсттавителя
    ''' </summary>
    ''' <param name="json"></param>
    Sub AddRepresentative(json As String) Implements IAssembly.AddRepresentative
        OptLog.Warn("AssemblyContentView - начали IAssembly.AddRepresentative")
        ' AddRepresentative and EditRepresentative forward the representative JSON and return
        ' nothing, so the page gets no success flag from them.
        AssemblyController.AddCreditorRepresentative(json)
    End Sub

    Sub EditRepresentative(json As String) Implements IAssembly.EditRepresentative
        OptLog.Warn("AssemblyContentView - начали IAssembly.EditRepresentative")

        AssemblyController.EditCreditorRepresentative(json)
    End Sub

    Function GetRepresentativeById(json As String) As String Implements IExternalManagerInfo.GetRepresentativeById
        OptLog.Warn("AssemblyContentView - начали IAssembly.GetRepresentativeById")
        ' Implements the manager-info interface, but the lookup by id goes through the meeting
        ' controller.
        Return AssemblyController.GetRepresentativeById(json)

    End Function


    ''' <summary>
    ''' Получает список строительных объектов застройщика для отображения в гриде
    ''' </summary>
    ''' <returns></returns>
    Function GetListBuildersObjects() As String
        OptLog.Warn("AssemblyContentView - начали IAssembly.GetListBuildersObjects")
        ' Not bound to any interface in this class. Script can still call it on the script object,
        ' since it is public.
        Return AssemblyController.GetListBuildersObjects()
    End Function

    ''' <summary>
    ''' Номер шаблона для генерации
    ''' </summary>
    ''' <returns></returns>
    Function GetTemplatesByGroup() As String Implements IExternalDocuments.GetTemplatesByGroup
        OptLog.Warn("AssemblyContentView - начали IAssembly.GetTemplatesByGroup")
        ' The template list depends on the controller's state, such as the current meeting type.
        Return AssemblyController.GetTemplatesByGroup()
    End Function

    Function OpenFolderDialog(startPath As String) As String Implements IPdfForm.OpenFolderDialog
        OptLog.Warn("AssemblyContentView - начали IPdfForm.OpenFolderDialog")
        ' The four PDF-form helpers pass the page's path strings through and return the
        ' controller's answer: a folder chosen, a validity check, a file chosen, or a folder
        ' created after confirmation.
        Return AssemblyController.SelectFolder(startPath)
    End Function

    Function ValidatePath(filesPath As String) As Boolean Implements IPdfForm.ValidatePath
        OptLog.Warn("AssemblyContentView - начали IPdfForm.ValidatePath")
        Return AssemblyController.IsValidFolder(filesPath)
    End Function

    Function OpenFolder(initialDirectory As String) As String Implements IPdfForm.OpenFolder
        OptLog.Warn("AssemblyContentView - начали IPdfForm.OpenFolder")
        Return AssemblyController.SelectFile(initialDirectory)
    End Function

    Function AskAndCreateDirectory(pathToFolder As String) As String Implements IPdfForm.AskAndCreateDirectory
        OptLog.Warn("AssemblyContentView - начали IPdfForm.AskAndCreateDirectory")
        Return AssemblyController.CreateFolderIfConfirmed(pathToFolder)
    End Function

    Function GetCountBuildersCreditors(json As String, assemblyDate As String) As String Implements IAssembly.GetCountBuildersCreditors
        OptLog.Warn("AssemblyContentView - начали IAssembly.GetCountBuildersCreditors")
        ' An empty builder id short-circuits to the text "0" without asking the controller; any
        ' other value must parse as a Guid.
        If json.Equals(String.Empty) Then
            Return "0"
        Else
            Return AssemblyController.GetCountBuildersCreditors(New Guid(json), assemblyDate)
        End If
    End Function

    Function GetBuildersCreditorsMembers(json As String, assemblyDate As String) As String Implements IAssembly.GetBuildersCreditorsMembers
        OptLog.Warn("AssemblyContentView - начали IAssembly.GetBuildersCreditorsMembers")
        ' Empty json maps to Guid.Empty here instead of a fixed answer, so the controller decides
        ' what "no builder" returns.
        If json.Equals(String.Empty) Then
            Return AssemblyController.GetBuilderCreditorsForMembers(Guid.Empty, assemblyDate)
        Else
            Return AssemblyController.GetBuilderCreditorsForMembers(New Guid(json), assemblyDate)
        End If
    End Function

    Function GetBuilderCreditorsForNotification(json As String, assemblyDate As String) As String Implements IAssembly.GetBuilderCreditorsForNotification
        OptLog.Warn("AssemblyContentView - начали IAssembly.GetBuilderCreditorsForNotification")
        ' Same empty-to-Guid.Empty mapping as GetBuildersCreditorsMembers; non-Guid text throws
        ' from New Guid.
        If json.Equals(String.Empty) Then
            Return AssemblyController.GetBuilderCreditorsForNotification(Guid.Empty, assemblyDate)
        Else
            Return AssemblyController.GetBuilderCreditorsForNotification(New Guid(json), assemblyDate)
        End If
    End Function

    ''' <summary>
    '''     Генерирует вьюху по id шаблона
    ''' </summary>
    ''' <param name="id_template">id шаблона</param>
    ''' <param name="type">имя типа документа</param>
    Public Sub GenerateTemplateById(id_template As String, type As String) _
        Implements IExternalDocuments.GenerateTemplateById
        OptLog.Warn("AssemblyContentView - начали IAssembly.GenerateTemplateById")
        ' Both the template id and the document type name are passed as the page sent them.
        AssemblyController.OpenTemplateDocument(id_template, type)
    End Sub

    ''' <summary>
    '''     id arbitr
    ''' </summary>
    ''' <returns></returns>
    Function GetProcedureId() As String Implements IAssembly.GetProcedureId
        OptLog.Warn("AssemblyContentView - начали IAssembly.GetProcedureId")
        ' GetProcedureId and the debtor, judge and manager lookups below each return the
        ' controller's string for the current procedure without changes.
        Return AssemblyController.GetProcedureId()
    End Function

    ''' <summary>
    '''     Адрес должника
    ''' </summary>
    ''' <returns></returns>
    Function GetDebtorAddress() As String Implements IAssembly.GetDebtorAddress
        OptLog.Warn("AssemblyContentView - начали IAssembly.GetDebtorAddress")
        Return AssemblyController.GetDebtorAddress()
    End Function

    ''' <summary>
    '''     Информация о судье
    ''' </summary>
    ''' <returns></returns>
    Function GetJudgeInfo() As String Implements IAssembly.GetJudgeInfo
        OptLog.Warn("AssemblyContentView - начали IAssembly.GetJudgeInfo")
        Return AssemblyController.GetJudgeInfo()
    End Function

    ''' <summary>
    '''     Адрес управляющего
    ''' </summary>
    ''' <returns></returns>
    Function GetManagerWorkAddress() As String Implements IAssembly.GetManagerWorkAddress
        OptLog.Warn("AssemblyContentView - начали IAssembly.GetManagerWorkAddress")
        Return AssemblyController.GetManagerWorkAddress()
    End Function

    ''' <summary>
    '''     Название дебитора
    ''' </summary>
    ''' <returns></returns>
    Function GetDebtorName() As String Implements IAssembly.GetDebtorName
        OptLog.Warn("AssemblyContentView - начали IAssembly.GetDebtorName")
        Return AssemblyController.GetDebtorName()
    End Function

    Function GetActionId(json As String) As String Implements IAssembly.GetActionId
        OptLog.Warn("AssemblyContentView - начали IAssembly.GetActionId")
        Return AssemblyController.GetActionId(json)
    End Function

    Function GetCustomAddress(useWorkedDebtorAddress As String, useManagementDebtorAddress As Boolean) As String Implements IAssembly.GetCustomAddress
        OptLog.Warn("AssemblyContentView - начали IAssembly.GetCustomAddress")
        ' The two address choices go through unchanged, even though one is typed as a string and
        ' the other as a Boolean.
        Return AssemblyController.GetDefaultAddressesForAssembly(useWorkedDebtorAddress, useManagementDebtorAddress)
    End Function

    ''' <summary>
    '''     Формирует бюлетени
    ''' </summary>
    ''' <param name="json">
    '''     List<CreditorForBulletin>:
    '''     creditor_full_id:string
    '''     claim_procedure_id:string
    '''     claim_amount:decimal
    '''     claim_type_id:int
    ''' </param>
    Sub GenerateBulletinPackage(json As String, openProcedureDocuments As Boolean) _
        Implements IAssembly.GenerateBulletinPackage

        OptLog.Warn("AssemblyContentView - начали IAssembly.GenerateBulletinPackage")
        ' json is the ballot list described in the doc comment; the second flag is passed on as
        ' openProcedureDocuments.
        AssemblyController.PrintBallotPackage(json, openProcedureDocuments)
    End Sub


    ''' <summary>
    '''     Формирует данные для повестки дня комитета кредиторов
    ''' </summary>
    ''' <returns></returns>
    Function GetProceduresAgenda() As String Implements IAssembly.GetProceduresAgenda

        OptLog.WarnFormat("AssemblyContentView  - начали выполнение IAssembly.GetProceduresAgenda")
        ' Committee agenda data, whereas GetProcedureAgendaFull returns the full meeting agenda.
        Return AssemblyController.GetProceduresAgenda()
    End Function

    ''' <summary>
    '''     Формирует данные для полной повестки дня собрания
    ''' </summary>
    ''' <returns></returns>
    Function GetProcedureAgendaFull() As String Implements IAssembly.GetProcedureAgendaFull
        OptLog.WarnFormat("AssemblyContentView - начали выполнение IAssembly.GetProcedureAgendaFull")
        Return AssemblyController.GetProcedureAgendaFull
    End Function

    Sub GenerateVoteList() Implements IAssembly.GenerateVoteList
        OptLog.Warn("AssemblyContentView - начали IAssembly.GenerateVoteList")
        ' The vote list is produced by opening the representative documents in the controller.
        AssemblyController.OpenRepresentativeDocuments()
    End Sub

    Function GetDefaultReceptionTimeJson() As String Implements IAssembly.GetDefaultReceptionTimeJson
        OptLog.Warn("AssemblyContentView - начали IAssembly.GetDefaultReceptionTimeJson")
        Return AssemblyController.GetDefaultReceptionTimeJson()
    End Function

    Sub SetDefaultReceptionTime(json As String, key As String) Implements IAssembly.SetDefaultReceptionTime
        OptLog.Warn("AssemblyContentView - начали IAssembly.SetDefaultReceptionTime")
        ' key selects which default reception time the JSON replaces; GetDefaultReceptionTimeJson
        ' reads the stored values.
        AssemblyController.SetDefaultReceptionTime(json, key)
    End Sub

    ''' <summary>
    '''     Кому шаблон в винительном падеже
    ''' </summary>
    ''' <param name="json"></param>
    ''' <returns></returns>
    Function GetFIOCommCreditorVP(json As String) As String Implements IAssembly.GetFIOCommCreditorVP
        OptLog.Warn("AssemblyContentView - начали IAssembly.GetFIOCommCreditorVP")
        ' The only meeting call here answered without the controller: the text is declined by
        ' StringUtils with Padezh.VP.
        Return GALRIRIX.GARTARO.Common.StringUtils.GetTextToPadezh(json, Padezh.VP)
    End Function

    Function GetCountWorker() As String Implements IAssembly.GetCountWorker
        OptLog.Warn("AssemblyContentView - начали IAssembly.GetCountWorker")
        ' GetCountWorker reads the worker count and OpenWorkerProps opens the dialog that edits
        ' it.
        Return AssemblyController.GetCountWorker()
    End Function

    Sub OpenWorkerProps() Implements IAssembly.OpenWorkerProps
        OptLog.Warn("AssemblyContentView - начали IAssembly.OpenWorkerProps ")
        AssemblyController.OpenWorkerCountDialog()
    End Sub

    Function GetHolidaysByDate(year As Integer, month As Integer) As String Implements IAssembly.GetHolidaysByDate
        OptLog.Warn("AssemblyContentView - начали IAssembly.GetHolidaysByDate")
        ' Year and month come as integers from the page calendar, so holidays are fetched one
        ' month at a time.
        Return AssemblyController.GetHolidaysByDate(year, month)
    End Function

    Sub UpdateMemberInfo(json As String) Implements IAssembly.UpdateMemberInfo
        OptLog.Warn("AssemblyContentView - начали IAssembly.UpdateMemberInfo")
        AssemblyController.UpdateMemberInfo(json)
    End Sub

    Function UpdateRepresentative(json As String) As Boolean Implements IAssembly.UpdateRepresentative
        OptLog.Warn("AssemblyContentView - начали IAssembly.UpdateMemberInfo")
        ' Returns the controller's Boolean, so unlike EditRepresentative the page learns whether
        ' the update worked.
        Return AssemblyController.UpdateCreditorRepresentative(json)
    End Function

    Function CreateNewRepresentative(json As String) As String Implements IAssembly.CreateNewRepresentative
        ' Only pass-through here that writes no trace line.
        Return AssemblyController.CreateRepresentative(json)
    End Function

    ''' <summary>
    ''' Expects the bare representative id, not a JSON object. Text that does not parse as a Guid
    ''' returns False without calling the controller.
    ''' </summary>
    Function DeleteRepresentative(json As String) As Boolean Implements IAssembly.DeleteRepresentative
        Dim representativeId As Guid, deleted As Boolean
        If Guid.TryParse(json, representativeId) Then
            deleted = AssemblyController.DeleteRepresentativeById(representativeId)
        Else
            deleted = False
        End If
        Return deleted
    End Function

    Sub OnSaveAndGoToAgenda(save_only As Boolean) Implements IAssembly.OnSaveAndGoToAgenda
        ' save_only is sent to the controller with the statistics; no saving or navigation happens
        ' in this view.
        AssemblyController.SendAssemblyStatistics(save_only)
    End Sub

    ''' <summary>
    ''' Builds the auth argument for data mart links. Only non-Enterprise editions attach the
    ''' manager's name, registry number and tax id; Enterprise passes Nothing for the manager.
    ''' </summary>
    Private Function GetAuthDatamartParams() As String
        Dim LicenceID As String = LicenseService.License.license_id
        Dim LicenceGuid = LicenseService.ContractNumber
        Dim ManParam As gartaro.datamart.Client.Manager_for_auth = Nothing
        ' Compares ProductEdition with the exact text "Enterprise", so any other value, including
        ' a differently cased one, takes the manager branch.
        If Not CreditorClaims.GartaroState.ProductEdition = "Enterprise" Then
            ' Takes the first Manager row for Manager_ID, so at least one row must exist.
            Dim man = ManagerBO.GetById(CreditorClaims.GartaroState.Manager_ID).Manager(0)
            ManParam = New gartaro.datamart.Client.Manager_for_auth
            ManParam.name = man.firstname
            ManParam.surname = man.lastname
            ManParam.patronymic = man.middlename
            ManParam.efrsb_number = man.efir_regnum
            ManParam.inn = man.inn
        End If
        ' License id and contract number always go in, together with the manager block or Nothing;
        ' the last argument is always Nothing.
        Dim par = gartaro.datamart.Client.PrepareUrlArgument_auth(LicenceID, LicenceGuid, ManParam, Nothing)
        Return par
    End Function

    ''' <summary>
    ''' Gives the page the committee page address and the auth argument, so it can build the data
    ''' mart link itself.
    ''' </summary>
    Public Function GetAuthForDatamartUrl() As String Implements IExternalDebtorInfo.GetAuthForDatamartUrl
        Log.Debug("...ЭлектроКК - получение данных для авторизации")

        ' DataMartLink is expected without a trailing slash, since "/committee.php" is appended
        ' directly.
        Dim _BaseDatamartUrl As String = String.Format("{0}/committee.php", Settings.Instance.DataMartLink)
        Dim _AuthDatamartParams As String = GetAuthDatamartParams()

        ' Serialized as an object with keys datamart_url and auth, which the page script reads by
        ' name.
        Dim _Result As New Dictionary(Of String, Object)()
        _Result.Add("datamart_url", _BaseDatamartUrl)
        _Result.Add("auth", _AuthDatamartParams)

        Log.DebugFormat("......ЭлектроКК - параметры: {0}", _BaseDatamartUrl)
        Log.DebugFormat("...ЭлектроКК - получили данные для авторизации")

        Return New JavaScriptSerializer().Serialize(_Result)
    End Function

    ''' <summary>
    ''' Returns the configured link as is, without the committee page or any auth part.
    ''' </summary>
    Public Function GetBaseDatamartUrl() As String
        Return Settings.Instance.DataMartLink
    End Function

    Public Function GetProductEdition() As String
        Return CreditorClaims.GartaroState.ProductEdition
    End Function

    ''' <summary>
    ''' Reads the phone from the first Manager row for Manager_ID; no row would fail at index 0.
    ''' </summary>
    Public Function GetManagerPhone() As String Implements IExternalDebtorInfo.GetManagerPhone
        Dim man = ManagerBO.GetById(CreditorClaims.GartaroState.Manager_ID).Manager(0)
        Return man.phone
    End Function

    ''' <summary>
    ''' json is handed to the controller as is.
    ''' </summary>
    Public Sub OpenUrl(json As String)
        AssemblyController.OpenInBrowser(json)
    End Sub

    ''' <summary>
    ''' Appends the page fragment and then "&amp;auth=" plus the auth argument, so json is expected
    ''' to already contain the start of a query string.
    ''' </summary>
    Public Sub OpenDatamartUrl(json As String)
        AssemblyController.OpenInBrowser(Settings.Instance.DataMartLink & json & "&auth=" & GetAuthDatamartParams())
    End Sub

    ''' <summary>
    ''' Tries to authenticate against DatamartAPILink with the stored token and returns that
    ''' attempt's result; no meeting is touched.
    ''' </summary>
    Public Function CheckDatamartConnection() As String
        Dim LicenceID As String = LicenseService.License.license_id
        Dim LicenceGuid = LicenseService.ContractNumber

        Dim DatamartClient = New gartaro.datamart.Client(Settings.Instance.DatamartAPILink)
        Dim DatamartAuthHelper = New Interop.Datamart.DatamartAuthHelper(DB.g_Connection)
        ' Uses the database connection in DB.g_Connection and the Enterprise flag, the same inputs
        ' CreateNewAssemblyOnDatamart uses.
        Dim result = DatamartAuthHelper.TryAuthByToken(DatamartClient, CreditorClaims.GartaroState.Manager_ID,
                                                       LicenceID, LicenceGuid, GALRIRIX.GARTARO.Common.Common.g_IsEnterprise)

        Return result
    End Function

    ''' <summary>
    ''' Registers the meeting described by json on the data mart and returns a
    ''' CreateAssemblyResponse as JSON. Every path returns that shape: a meeting id with ok True, or
    ''' ok False with a timestamped message.
    ''' </summary>
    Public Function CreateNewAssemblyOnDatamart(json As String) As String Implements IExternalEfirSub.CreateNewAssemblyOnDatamart
        Log.DebugFormat("...ЭлектроКК - Назначение нового заседания комитета кредиторов и регистрация его на витрине")

        ' Created before the Try so the auth-failure and catch paths can fill and serialize the
        ' same object.
        Dim _AssemblyResponse As New gartaro.datamart.Client.CreateAssemblyResponse()
        Try
            Dim LicenceID As String = LicenseService.License.license_id
            Dim LicenceGuid = LicenseService.ContractNumber

            Dim DatamartClient = New gartaro.datamart.Client(Settings.Instance.DatamartAPILink)
            Dim DatamartAuthHelper = New Interop.Datamart.DatamartAuthHelper(DB.g_Connection)
            ' Token-based auth, as in CheckDatamartConnection. If it fails, nothing is sent and
            ' control falls through to the timestamped auth-failure message.
            Dim IsAuth = DatamartAuthHelper.TryAuthByToken(DatamartClient, CreditorClaims.GartaroState.Manager_ID, LicenceID, LicenceGuid, GALRIRIX.GARTARO.Common.Common.g_IsEnterprise)
            If IsAuth Then

                Dim manProcName As String
                manProcName = DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(GARTAROState.ProcedureID))
                ' The meeting arrives as the page's JSON object; nested objects come back as
                ' dictionaries, so keys such as адресОзнакомленияСМатериалами can be indexed
                ' again.
                Dim assembly As IDictionary(Of String, Object) = New JavaScriptSerializer().DeserializeObject(json)

                ' Debtor tax and registry ids and the short name come from the stored debtor, not
                ' from the page.
                Dim _DebtorInfo As DebtorInfo = DeptorBO.GetShortDebtorInfo(GARTAROState.DebtorID)

                ' Обрабатываем информацию по собранию
                Dim _ObjMeetingInfo As New gartaro.datamart.Client.MeetingInfo()
                ' Each date-time field is read as "date time". The text before the first space is
                ' parsed and written as day.month.year, and the text after it is written as H:mm,
                ' so a time like 09:05 becomes 9:05.
                With _ObjMeetingInfo
                    .debtor.inn = _DebtorInfo.INN
                    .debtor.ogrn = _DebtorInfo.OGRN
                    .debtor.snils = _DebtorInfo.SNILS
                    .debtor.name = _DebtorInfo.ShortName
                    ' A field without a space, or with text that does not parse, throws here and
                    ' ends up in the general catch with ok False.
                    .review.data.date = Date.Parse(Split(assembly("началоОзнакомленияСМатериалами"), " ")(0)).ToString("dd.MM.yyyy")
                    .review.data.address = assembly("адресОзнакомленияСМатериалами")("полныйАдрес")
                    .review.data.time.start = Date.Parse(Split(assembly("началоОзнакомленияСМатериалами"), " ")(1)).ToString("H:mm")
                    .review.data.time.end = Date.Parse(Split(assembly("окончаниеОзнакомленияСМатериалами"), " ")(1)).ToString("H:mm")
                    .review.result.date = Date.Parse(Split(assembly("ознакомлениеСРезультатами")("началоОзнакомленияСРезультатами"), " ")(0)).ToString("dd.MM.yyyy")
                    .review.result.address = assembly("ознакомлениеСРезультатами")("адресОзнакомленияСРезультатами")("полныйАдрес")
                    .review.result.time.start = Date.Parse(Split(assembly("ознакомлениеСРезультатами")("началоОзнакомленияСРезультатами"), " ")(1)).ToString("H:mm")
                    .review.result.time.end = Date.Parse(Split(assembly("ознакомлениеСРезультатами")("окончаниеОзнакомленияСРезультатами"), " ")(1)).ToString("H:mm")
                    ' Meeting date and time come from датаСобрания. Review and results times come
                    ' from their own start and end fields, with only the start fields giving the
                    ' dates.
                    .date = Date.Parse(Split(assembly("датаСобрания"), " ")(0)).ToString("dd.MM.yyyy")
                    .time = Date.Parse(Split(assembly("датаСобрания"), " ")(1)).ToString("H:mm")
                    .procedure_type = DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(GARTAROState.ProcedureID))
                    .debtor_address = DeptorBO.GetDeptorAddress(GARTAROState.DebtorID, Nothing, False)
                    .manager_phone = assembly("телефонАУ")
                End With

                ' The procedure row is looked up by manager, procedure and debtor. Only that one
                ' row's verdict_id can become the case number.
                Dim current_procedume_number = ManagerProcedureBO.GetById(CreditorClaims.GartaroState.Manager_ID, GARTAROState.ProcedureID, GARTAROState.DebtorID)

                ' Exactly one row gives the case number; zero or several rows send an empty case
                ' number instead of picking one.
                If current_procedume_number.ManagerProcedure.Count = 1 Then
                    _ObjMeetingInfo.case_number = current_procedume_number.ManagerProcedure(0).verdict_id
                Else
                    _ObjMeetingInfo.case_number = String.Empty
                End If

                ' Регистрируем собрание на Витрине данных
                _AssemblyResponse.id_Meeting = DatamartClient.CreateAssembly(_ObjMeetingInfo)

                ' ok and an empty message are set only after CreateAssembly returns, so a throwing
                ' call never reports success.
                _AssemblyResponse.ok = True
                _AssemblyResponse.message = String.Empty

                Dim _Result As String = JsonConvert.SerializeObject(_AssemblyResponse)
                Log.DebugFormat("......ЭлектроКК - идентификатор собрания: {0}", _Result)
                Log.DebugFormat("...ЭлектроКК - Назначили заседание комитета кредиторов")

                ' Statistics are sent only after the data mart accepts the meeting, keyed by the
                ' debtor's tax id, registry id and the SNILS with its formatting stripped.
                DirectCast(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatisticForGroup(_DebtorInfo.INN, _DebtorInfo.OGRN, StringUtils.ClearSnilsFormat(_DebtorInfo.SNILS), DMStatisticSections.Assembly_Start)
                Return _Result
            End If

            ' Reached only when auth fails; the timestamp lets the page show when the attempt
            ' happened.
            _AssemblyResponse.message = String.Format("{0} - Не удалось авторизоваться на Витрине данных", DateTime.Now.ToString("dd.MM.yyyy HH:mm:ss"))
            _AssemblyResponse.ok = False
            _AssemblyResponse.id_Meeting = String.Empty

        Catch ex As WebException
            ' Network errors are logged with their HTTP details by HandleWebException, then
            ' reported with a timestamp like any other failure.
            HandleWebException(ex, "")
            _AssemblyResponse.message = String.Format("{0} - {1}", DateTime.Now.ToString("dd.MM.yyyy HH:mm:ss"), ex.Message)
            _AssemblyResponse.ok = False
            _AssemblyResponse.id_Meeting = String.Empty

        Catch ex As Exception
            ' Parse, lookup and key errors also land here and are reported back, so the page never
            ' receives an exception.
            Log.Error(ex.Message, ex)
            _AssemblyResponse.message = String.Format("{0} - {1}", DateTime.Now.ToString("dd.MM.yyyy HH:mm:ss"), ex.Message)
            _AssemblyResponse.ok = False
            _AssemblyResponse.id_Meeting = String.Empty

        End Try

        ' Shared exit for auth failure and both catches; the success path has already returned.
        Return JsonConvert.SerializeObject(_AssemblyResponse)
    End Function

    ''' <summary>
    ''' Logs a WebException. With an HTTP response it writes the address and the status as number
    ''' and name, for example 404 NotFound. Without one it writes a network-trouble reason.
    ''' </summary>
    Private Sub HandleWebException(ex As WebException, logPrefix As String)
        ' A response that is not an HttpWebResponse, or no response at all, goes to the
        ' connectivity message.
        If ex.Response IsNot Nothing AndAlso TypeOf ex.Response Is HttpWebResponse Then
            Dim response = CType(ex.Response, HttpWebResponse)
            Dim uri = response.ResponseUri.ToString()
            Dim statusCode = response.StatusCode
            ' With the empty prefix both callers pass, the log line starts with ", Адрес:".
            Log.ErrorFormat("{0}, Адрес: {1}, Код ответа: {2} {3}", logPrefix, uri, CInt(statusCode), statusCode)
        Else
            Dim message As New Text.StringBuilder()
            message.Append(logPrefix)
            message.Append(", Причина: Проблемы с подключением к сети интернет или удалённый ресурс временно недоступен.")
            Log.Error(message.ToString())
        End If
    End Sub

    ''' <summary>
    ''' Removes a meeting from the data mart. json is a JSON-encoded id string.
    ''' id_Meeting_can_be_forgotten tells the page whether it may drop its stored id.
    ''' </summary>
    Public Function DeleteAssemblyOnDatamart(json As String) As String Implements IExternalEfirSub.DeleteAssemblyOnDatamart
        Dim _AssemblyResponse As New gartaro.datamart.Client.DeleteAssemblyResponse()
        Try
            Dim LicenceID As String = LicenseService.License.license_id
            Dim LicenceGuid = LicenseService.ContractNumber

            ' Builds the address from DataMartLink plus "/api.php" instead of DatamartAPILink, and
            ' authenticates with TryAuthBySettings rather than by token.
            Dim DatamartClient = New gartaro.datamart.Client(String.Format("{0}/api.php", Settings.Instance.DataMartLink))
            Dim DatamartAuthHelper = New Interop.Datamart.DatamartAuthHelper(DB.g_Connection)
            Dim IsAuth = DatamartAuthHelper.TryAuthBySettings(DatamartClient, CreditorClaims.GartaroState.Manager_ID, LicenceID, LicenceGuid, GALRIRIX.GARTARO.Common.Common.g_IsEnterprise)

            ' The id must be a JSON string literal, quotes included; bare text fails to
            ' deserialize and goes to the general catch.
            Dim IdMeeting As String = JsonConvert.DeserializeObject(Of String)(json)
            DatamartClient.DeleteAssembly(IdMeeting)

            ' The id may be forgotten only after DeleteAssembly returned without throwing.
            _AssemblyResponse.ok = True
            _AssemblyResponse.id_Meeting_can_be_forgotten = True
            _AssemblyResponse.message = String.Empty

        Catch ex As WebException
            ' On a network error the id is kept (can_be_forgotten False), so the page can retry
            ' the delete later.
            HandleWebException(ex, "")
            _AssemblyResponse.ok = False
            _AssemblyResponse.message = ex.Message
            _AssemblyResponse.id_Meeting_can_be_forgotten = False
        Catch ex As gartaro.datamart.Client.Failed_to_execute
            Log.Error(ex.Message, ex)
            ' The data mart's own failure response is returned as is, with ok forced to False.
            ' Whatever it says about forgetting the id is passed through.
            _AssemblyResponse = DirectCast(ex.response, gartaro.datamart.Client.DeleteAssemblyResponse)
            _AssemblyResponse.ok = False
        Catch ex As Exception
            ' Any other error keeps the id by setting can_be_forgotten to False and returns the
            ' exception message.
            Log.Error(ex.Message, ex)
            _AssemblyResponse.ok = True
            _AssemblyResponse.message = ex.Message
            _AssemblyResponse.id_Meeting_can_be_forgotten = False
        End Try

        Return JsonConvert.SerializeObject(_AssemblyResponse)
    End Function

    ''' <summary>
    '''     Проверка доступно ли действие
    ''' </summary>
    Public Function IsOperationAvailable(action_id As String) As Boolean Implements IUserPermissionChecker.IsOperationAvailable
        ' Non-Enterprise builds allow every action; only Enterprise checks the current user and
        ' project group.
        If Not GALRIRIX.GARTARO.Common.Common.g_IsEnterprise Then Return True
        Return GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(CreditorClaims.GartaroState.CurrentUser, GARTAROState.ProjectGroup,
                                                                         action_id)
    End Function

    ''' <summary>
    ''' License data is refreshed before each check, so a renewal shows up without a restart.
    ''' </summary>
    Public Function GetSupportIsActive() As Boolean
        Call CreditorClaims.GartaroState.RefreshLicenseData()
        ' Compares dates only, so support that ends today still counts as active.
        Return CreditorClaims.GartaroState.MaxSupportDate.Date >= Now.Date
    End Function

    ''' <summary>
    ''' Opens json as a web page and returns JSON. Success gives a SingleResult of True; a rejected
    ''' address or a failed fallback launch gives an Outcome of False with the error message.
    ''' </summary>
    Public Function OpenSite(json As String) As String

        Dim serializer As New JavaScriptSerializer()
        Dim msg As String = String.Empty
        Try
            ' Only absolute http or https addresses pass; anything else throws here and becomes
            ' the returned message.
            If Not IsWebAddress(json) Then
                Throw New ArgumentException(String.Format("Недопустимый адрес сайта: {0}", json))
            End If

            ' This call handles shell errors itself. Only an exception from its iexplore fallback
            ' reaches the catch below.
            PrivetIamOpenSite(json)
        Catch exception As Exception
            msg = exception.Message
        End Try

        ' An empty msg means no exception occurred.
        If String.IsNullOrEmpty(msg) Then Return serializer.Serialize(New SingleResult(Of Boolean)(True))


        Return serializer.Serialize(New CardIndex.Outcome(Of Boolean, String)(False, msg))
    End Function

    ''' <summary>
    ''' Turns a knowledge-base article number into its address and opens it. Errors are only logged;
    ''' the result of OpenSite is ignored.
    ''' </summary>
    Public Sub OpenSupportLink(article_id As String)
        Try
            Dim id As Integer = 0
            ' Non-numeric ids are logged and nothing opens.
            If Int32.TryParse(article_id, id) Then
                Dim url = InstructionUrlHelper.GetUrl(id)
                OpenSite(url)
            Else
                Log.ErrorFormat("Неправильно указан идентификатор статьи, пытаются открыть: {0}", article_id)
            End If
        Catch exception As Exception
            Log.ErrorFormat("Ошибка при переходе на статью из базы знаний: {0}", exception)
        End Try
    End Sub

    ''' <summary>
    ''' Blank text, relative paths and absolute addresses with other schemes such as ftp all return
    ''' False. The text is trimmed first, so surrounding spaces do not matter.
    ''' </summary>
    Private Shared Function IsWebAddress(url As String) As Boolean
        Dim parsed As System.Uri = Nothing
        If String.IsNullOrWhiteSpace(url) Then Return False
        If Not System.Uri.TryCreate(url.Trim(), UriKind.Absolute, parsed) Then Return False
        Return parsed.Scheme = System.Uri.UriSchemeHttp OrElse parsed.Scheme = System.Uri.UriSchemeHttps
    End Function

    ''' <summary>
    ''' Opens the address through the shell first. If that throws, it logs the error and starts
    ''' iexplore.exe with the same address.
    ''' </summary>
    Private Sub PrivetIamOpenSite(url As String)

        Try
            WinAPIWrapper.ShellExecute(url)
        Catch ex As Exception
            Log.ErrorFormat("Ошибка при открытии сайта vendor.example. URL: {0}, Сообщение об ошибке: {1}", url, ex.Message)
            ' The jump leaves the Catch block for the fallback label.
            GoTo err
        End Try

        ' Stops the shell path here, so the fallback below runs only after a failure.
        Return

err:
        ' Not wrapped in a Try, so a failure here propagates to the caller, which in OpenSite
        ' becomes the error message.
        Process.Start("iexplore.exe", url)
    End Sub

    Public Sub MailToSupport()
        ' Opens the default mail client with the configured support address as recipient.
        Process.Start("mailto:" & Settings.Instance.SupportEmail)
    End Sub

    Public Sub ShowActivateSupport()
        LicenseChecker.ShowSupportActivation()
    End Sub

    Function GetIsLocalDB() As Boolean Implements IExternalDocuments.GetIsLocalDB
        ' Exposes the configured IsLocalDB flag to the notification page.
        Return Settings.Instance.IsLocalDB
    End Function

    ''' <summary>
    '''     нужен ли пакет, или документы выбранных участников собрания
    '''     зависит от свполнения кнопки стрелки при формировании
    ''' </summary>
    Private _packageWord As Boolean = False

    ''' <summary>
    '''     Модель WORD
    ''' </summary>
    Private _modelWord As New ModelForGenerateNotification

    ''' <summary>
    '''     Модель PDF
    ''' </summary>
    Private _modelPDF As New ModelForGenerateNotificationInPDF

    ''' <summary>
    '''     Выбранные участники собрания
    ''' </summary>
    Private _selectedCreditors As List(Of ModelMeetingParticipantForMeetingNotification) _
        = New List(Of ModelMeetingParticipantForMeetingNotification)

    ''' <summary>
    '''     Пришла модель от потока
    ''' </summary>
    Private _пришлаМодельОтпотока As Boolean = False

    ''' <summary>
    ''' Signature flag copied from whichever notification flow ran last, Word or PDF, and forwarded
    ''' by GetContentData.
    ''' </summary>
    Private _needAddAControl As Boolean = False

    ''' <summary>
    ''' Called by the notification page once it loads. It passes the participants, package mode and
    ''' signature flag set by the last Word or PDF flow, so one of those flows must have run first.
    ''' </summary>
    Public Function GetContentData() As String Implements IExternalMeetingNotification.GetContentData
        OptLog.WarnFormat("AssemblyContentView - начали  IExternalMeetingNotification.GetContentData")
        Return AssemblyController.GetMeetingMembersJson(_selectedCreditors, _packageWord, _needAddAControl)
    End Function

    Public Function GetLastMailOutNumber() As String Implements IExternalMeetingNotification.GetLastMailOutNumber
        OptLog.WarnFormat("AssemblyContentView - начали IExternalMeetingNotification.GetLastMailOutNumber")
        ' Always an empty string; no outgoing number is tracked in this view.
        Return String.Empty
    End Function

    ''' <summary>
    ''' Called by the notification page to save all documents as one file. The flow flag picks Word
    ''' or PDF, and a statistics event is sent afterwards.
    ''' </summary>
    Public Sub GenerateReport(json1 As String, json2 As String, json3 As String) _
        Implements IExternalMeetingNotification.GenerateReport
        OptLog.WarnFormat("AssemblyContentView - начали  IExternalMeetingNotification.GenerateReport")

        Progress.ShowMessage("Сохраняем документы одним файлом")
        ' True after GenerateNotifyAsWord, False after SaveNotificationAsPDF.
        If _пришлаМодельОтпотока Then
            Dim markedParticipants = JsonConvert.DeserializeObject(Of List(Of ModelMeetingParticipantForMeetingNotification))(json3)
            ' Word uses the participants the page marked in json3, not _selectedCreditors. json2
            ' is passed before json1 here.
            AssemblyController.GenerateNotificationDocument(json2, json1, _modelWord, markedParticipants, True)
        Else
            ' PDF ignores json3 and uses the participants built when the flow started, with both
            ' trailing flags True.
            AssemblyController.GenerateNotificationPdf(json2, json1, _modelPDF, _selectedCreditors, True, True)
        End If
        ' Sent after either branch, so Word and PDF report the same notification-created event.
        DirectCast(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(DMStatisticSections.Assembly_NotificationCreate)
    End Sub


    ''' <summary>
    ''' Same Word-or-PDF choice as GenerateReport, but saving one file per participant. Here json1
    ''' comes before json2.
    ''' </summary>
    Public Sub GenerateReportForIndividualDocuments(json1 As String, json2 As String, json3 As String) _
        Implements IExternalMeetingNotification.GenerateReportForIndividualDocuments
        OptLog.WarnFormat("AssemblyContentView - начали  IExternalMeetingNotification.GenerateReportForIndividualDocuments")
        If _пришлаМодельОтпотока Then
            Dim markedParticipants = JsonConvert.DeserializeObject(Of List(Of ModelMeetingParticipantForMeetingNotification))(json3)
            ' Word again takes the page's marked participants from json3.
            AssemblyController.SaveNotificationsAsWordFiles(json1, json2, _modelWord, markedParticipants)
        Else
            ' PDF uses _selectedCreditors; json3 is not read.
            AssemblyController.SaveNotificationsAsPdfFiles(json1, json2, _modelPDF, _selectedCreditors)
        End If
        DirectCast(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(DMStatisticSections.Assembly_NotificationCreate)
    End Sub


#Region "Save notification as Word"

    ''' <summary>
    ''' Runs when the worker ends and re-enables the view disabled in GenerateNotifyAsWordDoWork.
    ''' </summary>
    Private Sub GenerateNotifyAsWordRunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs)
        Enabled = True
    End Sub

    ''' <summary>
    ''' Runs on the worker thread. All its real work is marshalled to the UI thread by Invoke, and
    ''' that call can finish only because the waiting loop keeps pumping with DoEvents.
    ''' </summary>
    Private Sub GenerateNotifyAsWordDoWork(sender As Object, e As DoWorkEventArgs)
        Try
            ' The view and its browser belong to the window's thread; the worker hands them to it.
            Invoke(Sub()
                       Enabled = False

                       ' The script object is set before navigating, so the notification page can
                       ' reach GetContentData and the report methods as soon as it loads.
                       NotificationWebBrowser.ObjectForScripting = Me

                       ' Navigate returns once loading starts, so the worker finishes soon after.
                       ' The page's later calls run on the UI thread on their own.
                       NotificationWebBrowser.Navigate(PathHelper.CreditorMeetingNotification)
                   End Sub)
        Catch exception As Exception
            Progress.ShowError(Me, exception.Message, exception)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Re-enables the view after the PDF worker, as in the Word flow.
    ''' </summary>
    Private Sub SaveNotificationAsPDFWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs)
        Enabled = True
    End Sub

    ''' <summary>
    ''' Same steps as the Word worker: disable, attach this view as script object, open the
    ''' notification page. The PDF-or-Word choice is made later from _пришлаМодельОтпотока.
    ''' </summary>
    Private Sub SaveNotificationAsPDFDoWork(sender As Object, e As DoWorkEventArgs)
        Try
            ' The view and its browser belong to the window's thread; the worker hands them to it.
            Invoke(Sub()
                       Enabled = False

                       NotificationWebBrowser.ObjectForScripting = Me

                       NotificationWebBrowser.Navigate(PathHelper.CreditorMeetingNotification)
                   End Sub)
        Catch exception As Exception
            Progress.ShowError(Me, exception.Message, exception)
        End Try
    End Sub

End Class
End Namespace
