Imports log4net
Imports Newtonsoft.Json
Imports System.IO
Imports System.Drawing.Imaging
Imports System.Text.RegularExpressions
Imports System.Web.Script.Serialization
Imports GALRIRIX.GARTARO.Analytics
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Common.CS
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Domain.CreditorMeetings
Imports GALRIRIX.GARTARO.Domain.CreditorMeetings.Agenda
Imports GALRIRIX.GARTARO.Domain.CreditorMeetings.Document
Imports GALRIRIX.GARTARO.Domain.CreditorMeetings.Member
Imports GALRIRIX.GARTARO.Interop
Imports GALRIRIX.GARTARO.Model.Assembly
Imports GALRIRIX.GARTARO.Reports
Imports GALRIRIX.GARTARO.Reports.BO
Imports GALRIRIX.GARTARO.SharpUtils.Actions
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.UIBase.Lookup
Imports GALRIRIX.GARTARO.UIBase.Lookup.StandartLookup
Imports GALRIRIX.GARTARO.WebForms
Imports GALRIRIX.PrintEnvelopeAPI
Imports Interop.Datamart
Imports GARTARO.CreditorMeetings.Core
Imports GARTARO.CreditorMeetings.Core.Interfaces
Imports GARTARO.Data.CS.AttachedFile

Namespace CreditorClaims
    Public Class AssemblyController
        Inherits SectionController

        ''' <summary>
        ''' Log is taken from OptimizationLog and receives the step-by-step WarnFormat tracing that
        ''' brackets most methods below; LogForm is this class's own log4net logger, used for
        ''' file-writing and error reports.
        ''' </summary>
        Private Shared Log As ILog = OptimizationLog.Log
        Private Shared LogForm As ILog = LogManager.GetLogger(GetType(AssemblyController))

        ''' <summary>
        ''' Инстанс контроллера
        ''' </summary>
        Private Shared _assemblyController As AssemblyController = Nothing

        ''' <summary>
        ''' Статический метод для двух форм (AssemblyCreditorView, и AssemblyWorkerView), входящие в UC. При обращении к AssemblyController, мы могли работать только
        ''' с формой, которая последней обратилась к нашему контроллеру. Статический метод позволил это решить. Присвоение значения в Section
        ''' </summary>
        ''' <param name="view">Секция собрания</param>
        Public Shared Sub InitializeInstance(view As IView)
            ' New already stores Me in the shared field, so this call only constructs; whichever
            ' view initializes last becomes the instance that AssemblyControllerInstance returns.
            _assemblyController = New AssemblyController(view)
        End Sub

        ''' <summary>
        ''' Конструктор
        ''' </summary>
        ''' <param name="view">вид</param>
        Public Sub New(view As IView)
            MyBase.New(view)
            ' Every construction overwrites the shared instance, so AssemblyControllerInstance
            ' refers to the most recently created controller whichever view created it.
            _assemblyController = Me
        End Sub

#Region "Свойства"

        ''' <summary>
        ''' Поле для определения вида собрания (собрание кредиторов, собрание раработников).
        ''' Присваиваем значение во viewAssembly
        ''' </summary>
        Public Property AssemblyType As GALRIRIX.GARTARO.Data.BO.AssemblyType
            Get
                Return _assemblyType
            End Get
            Set(value As GALRIRIX.GARTARO.Data.BO.AssemblyType)
                _assemblyType = value
            End Set
        End Property


        ''' <summary>
        ''' Holds the enum's zero value until DetermineAssemblyType or a caller assigns it;
        ''' DetermineAssemblyType reports success by comparing this field with 0.
        ''' </summary>
        Private _assemblyType As GALRIRIX.GARTARO.Data.BO.AssemblyType

        ''' <summary>
        ''' Инстанс текущего контроллера
        ''' </summary>
        Public Shared Property AssemblyControllerInstance As AssemblyController
            Get
                ' Reads the same shared field that the constructor and InitializeInstance write;
                ' setting it here replaces the controller that other code reaches through this
                ' property.
                Return _assemblyController
            End Get
            Set(value As AssemblyController)
                _assemblyController = value
            End Set
        End Property

#End Region

#Region "Методы"

        ''' <summary>
        ''' Проверяет включение команды для текущего контекста
        ''' </summary>
        ''' <param name="actionType">Строковый идентификатор команды</param>
        ''' <returns>False не работает команда</returns>
        ''' <remarks></remarks>
        Public Overrides Function EnabledCommand(actionType As String) As Boolean
            ' No meeting-specific rules are added here, so command availability is decided
            ' entirely by SectionController.
            Return MyBase.EnabledCommand(actionType)
        End Function

        ''' <summary>
        ''' Выполнение команды для текущего контекста
        ''' </summary>
        ''' <param name="actionType">Строковый идентификатор команды</param>
        ''' <remarks></remarks>
        Public Overrides Sub DoCommand(actionType As String)
            Log.WarnFormat("AssemblyController - DoCommand({0})", actionType)

            ' A disabled command returns before the cursor changes, so there is nothing to restore
            ' on that path.
            If Not EnabledCommand(actionType) Then Return
            GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
            ' Any exception from the base command is shown in an error box instead of propagating,
            ' and Finally puts the default cursor back on the main form in every case.
            Try
                MyBase.DoCommand(actionType)
            Catch ex As Exception
                Alert.ShowErrorBox(ex)
            Finally
                GAppContext.Instance.MainForm.Cursor = Cursors.Default
            End Try

        End Sub

        ''' <summary>
        ''' Выполнение команды для текущего контекста
        ''' </summary>
        ''' <param name="actionType">Строковый идентификатор команды</param>
        ''' <remarks></remarks>
        Public Overrides Sub DoCommand(actionType As String, parameters As Object)
            Log.WarnFormat("AssemblyController - DoCommand({0}) Params: {1}", actionType, parameters)

            If Not EnabledCommand(actionType) Then Return
            GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
            ' Same wrapping as the single-argument overload: the command is logged, skipped when
            ' disabled, errors are shown to the user and the cursor is reset in Finally.
            Try
                MyBase.DoCommand(actionType)
            Catch ex As Exception
                Alert.ShowErrorBox(ex)
            Finally
                GAppContext.Instance.MainForm.Cursor = Cursors.Default
            End Try

        End Sub

        ''' <summary>
        ''' Возвращает список команд которые доступны из popup-меню
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property PopupActions As GALRIRIX.Common.UI.Base.Action()
            Get
                ' An empty array means meeting sections show no popup menu entries.
                Return New GALRIRIX.Common.UI.Base.Action() {}
            End Get
        End Property

        ''' <summary>
        ''' Текущее состояние контроллера.
        ''' Если на секцию собрания, то сохраняем состояние.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private ReadOnly Property CurrentState As AssemblySource
            Get
                ' CType on a reference type throws InvalidCastException when the content view
                ' holds a different state, so every member that reads CurrentState assumes a
                ' meeting section is active.
                Return CType(GARTAROState.ContentView.ContentViewState, AssemblySource)
            End Get
        End Property

        ''' <summary>
        ''' Поиск собраний по id-у
        ''' </summary>
        ''' <returns>Json Строка, содержащая сгенерированный json собрания</returns>
        Public Function GetCurrentAssemblyJson() As String
            Log.WarnFormat("AssemblyController - начали выполнение GetJsonAssemblyCurrent")
            'получим объект собраний из AssemblyContentView

            Dim result As String

            ' Exact type comparison, not an Is-a test: any other state type, including a type
            ' derived from AssemblySource, takes the Else branch and the method returns an empty
            ' string.
            If GARTAROState.ContentView.ContentViewState.[GetType]().Equals(GetType(AssemblySource)) Then

                ' The adapter cached by SetCurrentAssemblyById or CreateNewAssembly is preferred;
                ' only when no adapter is cached does the view state's own Adapter serve as the
                ' source.
                Dim adapterAssembly As AssemblyAdapter = CurrentState.AssemblySourceCache

                If adapterAssembly Is Nothing Then

                    adapterAssembly = CType(CurrentState.Adapter, AssemblyAdapter)

                    ' For an absentee meeting the voting result is kept in its own column,
                    ' JsonParametersForAbsenteeAssembly; it is merged back into the Meeting as
                    ' ViewResult so the returned JSON carries both. Example: Json without a
                    ' ViewResult plus a non-empty parameters string gives Json whose ViewResult
                    ' holds the parsed result.
                    If ((Not adapterAssembly.JsonParametersForAbsenteeAssembly Is Nothing) AndAlso (Not adapterAssembly.JsonParametersForAbsenteeAssembly.Equals(String.Empty))) Then

                        Dim meetingData As Meeting = JsonConvert.DeserializeObject(Of Meeting)(adapterAssembly.Json)

                        meetingData.ViewResult = JsonConvert.DeserializeObject(Of AbsenteeMeetingResult)(adapterAssembly.JsonParametersForAbsenteeAssembly)

                        ' The merged JSON overwrites adapter.Json, so later reads of the same
                        ' adapter already include the result and the merge is not needed again.
                        adapterAssembly.Json = JsonConvert.SerializeObject(meetingData, JsonDBFactory.JsonDateSettings)

                    End If

                End If

                Log.WarnFormat("AssemblyController - закончили выполнение GetJsonAssemblyCurrent")
                Log.WarnFormat("AssemblyContentView - закончили выполнение GetJsonAssemblyCurrent")

                ' On the cached-adapter path the Json is returned as stored, without the absentee
                ' merge, because the merge is done when the cache is filled in
                ' SetCurrentAssemblyById.
                result = adapterAssembly.Json

            Else : result = String.Empty
            End If

            Return result

        End Function

        ''' <summary>
        ''' Сохранение json собрания в БД
        ''' </summary>
        ''' <param name="assemblyJson">Json собрания</param>
        Public Sub SaveAssemblyJson(ByVal assemblyJson As String)

            Log.WarnFormat("AssemblyController - начали выполнение SaveJsonToDB")
            Dim oldDate As Date

            'сохраняем json в БД
            Dim adapter As AssemblyAdapter
            ' A cached adapter must exist, because its Json is read here; when the cache holds no
            ' Json yet, the save goes to the view state's Adapter instead.
            If CurrentState.AssemblySourceCache.Json IsNot Nothing Then
                adapter = CurrentState.AssemblySourceCache
            Else
                adapter = CType(CurrentState.Adapter, AssemblyAdapter)
            End If

            ' сохраним старую дату, чтобы при ее изменении обновить кэш собрания
            oldDate = CurrentState.AssemblySourceCache.AssemblyDate

            Dim meetingData As Meeting = JsonConvert.DeserializeObject(Of Meeting)(assemblyJson)
            ' A ViewResult in the incoming JSON is split off into
            ' JsonParametersForAbsenteeAssembly, the same column that GetCurrentAssemblyJson and
            ' SetCurrentAssemblyById merge back when loading.
            If (Not meetingData.ViewResult Is Nothing) Then
                adapter.JsonParametersForAbsenteeAssembly = JsonConvert.SerializeObject(meetingData.ViewResult, JsonDBFactory.JsonDateSettings)
                adapter.IsAbsentee = True
            End If

            ' IsAbsentee is then recomputed from MeetingKind for the four listed types, overriding
            ' the value set just above; for any other type it is forced to False. Example: a
            ' CommitteeCreditor meeting with MeetingKind "электронное" is saved with IsAbsentee
            ' True even without a ViewResult, while a DevelopersAssembly meeting is always saved
            ' with False.
            If AssemblyType = AssemblyType.WorkerAssembly OrElse AssemblyType = AssemblyType.CreditorAssembly _
                OrElse AssemblyType = AssemblyType.BuilderAssembly OrElse AssemblyType = AssemblyType.CommitteeCreditor Then
                If meetingData.MeetingKind = "заочное" OrElse meetingData.MeetingKind = "электронное" Then
                    adapter.IsAbsentee = True
                Else
                    adapter.IsAbsentee = False
                End If
            Else
                adapter.IsAbsentee = False
            End If

            ' The whole Meeting, ViewResult included, is serialized with
            ' JsonDBFactory.JsonDateSettings, the date settings every serialization of meeting
            ' JSON in this class uses.
            adapter.Json = JsonConvert.SerializeObject(meetingData, JsonDBFactory.JsonDateSettings)

            Log.WarnFormat("AssemblyController внутри SaveJsonToDB - начали обновление в БД")
            ' UpdateToDB writes the adapter; the date comparison below reads adapter.AssemblyDate
            ' after this call.
            adapter.UpdateToDB()
            Log.WarnFormat("AssemblyController внутри SaveJsonToDB - закончили обновление в БД")

            ' SetCurrentAssemblyById replaces the cached adapter, so after this branch
            ' CurrentState.AssemblySourceCache is a newly loaded instance rather than the adapter
            ' that was just saved, and the procedure's current meeting of this AssemblyType is set
            ' to it.
            If adapter.AssemblyDate <> oldDate Then
                Log.WarnFormat("AssemblyController внутри SaveJsonToDB - запросили данные из кэша")
                'собранию установили новую дату
                'ищем новое собрание - id не меняется, поэтому перейдем по кнопкам - и обновится
                SetCurrentAssemblyById(adapter.AssemblyID.ToString)
                Log.WarnFormat("AssemblyController внутри SaveJsonToDB - получили данные из кэша")
                Log.WarnFormat("AssemblyController внутри SaveJsonToDB - начали установку текущего собрания")
                ManagerProcedureBO.SetCurrentAssemblyIdByType(GartaroState.Manager_ID, GARTAROState.ProcedureID, GARTAROState.DebtorID, adapter.AssemblyID, AssemblyType)
                Log.WarnFormat("AssemblyController внутри SaveJsonToDB - закончили установку текущего собрания ")
            End If

            Log.WarnFormat("AssemblyController закончили выполнение SaveJsonToDB")

        End Sub

        ''' <summary>
        ''' Обновление данных пользователей системы в собрании/комитете
        ''' </summary>
        Public Sub UpdateMemberInfo(ByVal json As String)
            Log.WarnFormat("AssemblyController начали выполнение UpdateMemberInfo")
            ' Only members that carry an Id are written back; a member without Id passes through
            ' with nothing updated and no message.
            Dim creditorMember As CreditorMember = JsonConvert.DeserializeObject(Of CreditorMember)(json)

            If creditorMember.Id.HasValue Then
                Dim contactId As Guid = creditorMember.Id.Value
                Dim contactData As ContactDS

                Log.WarnFormat("AssemblyController внутри UpdateMemberInfo - получаем данные контрагента")
                contactData = ContactBO.GetById(contactId, Nothing)
                Log.WarnFormat("AssemblyController внутри UpdateMemberInfo - получили данные контрагента")

                ' An unknown contact id yields an empty table and nothing is written or logged to
                ' the contact log.
                If contactData.Contact.Count > 0 Then
                    Dim contactRow As ContactDS.ContactRow = contactData.Contact(0)

                    ' Passport and address are applied independently; a Nothing section leaves the
                    ' stored fields of that section unchanged.
                    If creditorMember.Passport IsNot Nothing Then
                        contactRow.passport_series = creditorMember.Passport.Serial
                        contactRow.passport_number = creditorMember.Passport.Number
                        contactRow.passport_given = creditorMember.Passport.GivenBy
                    End If

                    If creditorMember.Address IsNot Nothing Then
                        contactRow.region1 = creditorMember.Address.Subject.Text
                        contactRow.city = creditorMember.Address.City.Text
                        contactRow.post_index = creditorMember.Address.Index
                        ' The street line is built from street, house, building and housing,
                        ' skipping empty parts and joining with ", ". Example: street "Lenina",
                        ' house "5", building empty, housing "2" gives "Lenina, 5, 2".
                        Dim address As String = ""
                        If Not String.IsNullOrEmpty(creditorMember.Address.Street.Text) Then
                            address = address + creditorMember.Address.Street.Text
                        End If
                        If Not String.IsNullOrEmpty(creditorMember.Address.House) Then
                            address = address + ", " + creditorMember.Address.House
                        End If
                        If Not String.IsNullOrEmpty(creditorMember.Address.Building) Then
                            address = address + ", " + creditorMember.Address.Building
                        End If
                        If Not String.IsNullOrEmpty(creditorMember.Address.Housing) Then
                            address = address + ", " + creditorMember.Address.Housing
                        End If
                        contactRow.a_address = address
                    End If
                    Log.WarnFormat("AssemblyController внутри UpdateMemberInfo - начали обновлять данные контрагента")
                    ' The update receives both the table and the row; the event-registry entry is
                    ' written only after it, and only for a contact that was found.
                    ContactBO.Update(contactData, contactRow, Nothing, Nothing)
                    'Запись реестр событий
                    ContactLogger.LogContact(contactData, "Изменена запись ", GARTAROState.ManProcId)
                    Log.WarnFormat("AssemblyController внутри UpdateMemberInfo - закончили обновлять данные контрагента")

                End If

            End If
            Log.WarnFormat("AssemblyController закончили выполнение UpdateMemberInfo")
        End Sub

        ''' <summary>
        ''' Обновление представителя кредитора
        ''' </summary>
        Public Function UpdateCreditorRepresentative(ByVal representatives As String) As Boolean
            ' The usage statistic is sent before the JSON is parsed, so it goes out whether or not
            ' the update that follows succeeds.
            CType(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(DMStatisticSections.CreditorRepresentative)

            Dim creditorRepresentativeController As CreditorRepresentativeController = New CreditorRepresentativeController(DB.g_Connection)
            Dim representative As CreditorRepresentative = JsonConvert.DeserializeObject(Of CreditorRepresentative)(representatives)

            ' The call goes through the ICreditorRepresentativeController interface and its
            ' Boolean result is returned unchanged to the caller.
            Return CType(creditorRepresentativeController, ICreditorRepresentativeController).UpdateRepresentative(representative)

        End Function

        ''' <summary>
        ''' Добавление нового собрания в БД
        ''' </summary>
        ''' <param name="data">json собрания</param>
        ''' <returns>Json Строка, содержащая сгенерированный json собрания из БД</returns>
        Public Function CreateNewAssembly(ByVal data As String) As String
            Log.WarnFormat("AssemblyController начали выполнение CreateNewAssembly")
            ' A fresh adapter is bound to the current procedure and to the controller's
            ' AssemblyType, so AssemblyType must already be set; the same value later picks the
            ' current-meeting slot and the statistics category.
            Dim adapter As AssemblyAdapter = New AssemblyAdapter
            adapter.ManProcId = GARTAROState.ManProcId
            adapter.Type = Me.AssemblyType
            Dim meetingData As Meeting = JsonConvert.DeserializeObject(Of Meeting)(data)
            ' Committee meetings get their member list pre-filled by GetCommCreditorMembers: from
            ' the latest other committee meeting, otherwise from the committee elected at the
            ' latest creditor meeting.
            If (Me.AssemblyType = AssemblyType.CommitteeCreditor) Then 'для комитета кредиторов
                Log.WarnFormat("AssemblyController внутри CreateNewAssembly - получаем данные о составе комитета кредиторов")
                ' ManProcId is the procedure argument of GetCommCreditorMembers, and meetingData
                ' is passed ByRef so the lookup can use the new meeting's Id.
                meetingData.CommCreditorMembers = GetCommCreditorMembers(GARTAROState.ManProcId, meetingData)
                Log.WarnFormat("AssemblyController внутри CreateNewAssembly - получили данные о составе комитета кредиторов")
                'оставляем список кредиторов, которые входили в последнее собрание, делаем их не присутствующими, исключаем выбывших.отозвавших чтобы не проходило проверки
                If (Not meetingData.ViewResult Is Nothing) Then
                    ' For committees a ViewResult only sets IsAbsentee; unlike the branch below,
                    ' the result is not written to JsonParametersForAbsenteeAssembly here.
                    adapter.IsAbsentee = True
                End If
                adapter.Json = JsonConvert.SerializeObject(meetingData, JsonDBFactory.JsonDateSettings)
            Else

                'для всех видов собраний
                If (Not meetingData.ViewResult Is Nothing) Then
                    ' Same split as in SaveAssemblyJson: the absentee result goes to its own
                    ' column and the flag is raised, though the type rule just below can lower it
                    ' again.
                    adapter.JsonParametersForAbsenteeAssembly = JsonConvert.SerializeObject(meetingData.ViewResult, JsonDBFactory.JsonDateSettings)
                    adapter.IsAbsentee = True
                End If

                ' Here only "заочное" counts as absentee and CommitteeCreditor is not in the list;
                ' SaveAssemblyJson, called at the end of this method, recomputes IsAbsentee with
                ' its own broader rule.
                If AssemblyType = AssemblyType.WorkerAssembly OrElse AssemblyType = AssemblyType.CreditorAssembly _
                OrElse AssemblyType = AssemblyType.BuilderAssembly Then
                    If meetingData.MeetingKind = "заочное" Then
                        adapter.IsAbsentee = True
                    Else : adapter.IsAbsentee = False
                    End If
                Else
                    adapter.IsAbsentee = False
                End If

                ' Worker and developers meetings inherit members and notified persons from the
                ' previous meeting of the same kind before the JSON is serialized, so the copied
                ' lists are stored with the new meeting.
                If Me.AssemblyType = AssemblyType.WorkerAssembly OrElse Me.AssemblyType = AssemblyType.DevelopersAssembly Then
                    'для собраний работников устанавливаем участников собрания по участвующим должникам
                    CopyNotificationsFromLastAssembly(GARTAROState.ManProcId, Me.AssemblyType, meetingData)

                End If

                adapter.Json = JsonConvert.SerializeObject(meetingData, JsonDBFactory.JsonDateSettings)

            End If

            'сохраняем собрание в БД
            Log.WarnFormat("AssemblyController внутри CreateNewAssembly - начали создавать запись о собраниях в БД")
            ' CreateToDB returns the new row or Nothing; the appointment is created only for a
            ' real row, but every step after it runs either way.
            Dim newRowAssembly As AssemblyDS.AssemblyRow = adapter.CreateToDB()
            Log.WarnFormat("AssemblyController внутри CreateNewAssembly - закончили создавать запись о собраниях в БД")
            If newRowAssembly IsNot Nothing Then
                'создаем собранию задачу
                Log.WarnFormat("AssemblyController внутри CreateNewAssembly - начали создавать запись о задачах по собранию в БД")
                AssemblyAppointmentBO.CreateAppointmentForAssembly(newRowAssembly, GartaroState.CurrentUser)
                Log.WarnFormat("AssemblyController внутри CreateNewAssembly - закончили создавать запись о задачах по собранию в БД")
            End If
            'ставим созданное собрание в текущее
            Log.WarnFormat("AssemblyController внутри CreateNewAssembly - начали установку текущего собрания в ManagerProcedure")
            ' The new meeting becomes the procedure's current meeting for this AssemblyType, keyed
            ' by manager, procedure and debtor.
            ManagerProcedureBO.SetCurrentAssemblyIdByType(GartaroState.Manager_ID, GARTAROState.ProcedureID, GARTAROState.DebtorID, adapter.AssemblyID, AssemblyType)
            Log.WarnFormat("AssemblyController внутри CreateNewAssembly - закончили установку текущего собрания в ManagerProcedure")

            'сохраняем json
            Log.WarnFormat("AssemblyController внутри CreateNewAssembly - начали сохранение текущего собрания в БД")
            ' The adapter is cached before saving because SaveAssemblyJson reads
            ' CurrentState.AssemblySourceCache to choose its adapter; the save then applies
            ' SaveAssemblyJson's absentee rules to the new meeting.
            CurrentState.SetCachedAdapter(adapter)
            SaveAssemblyJson(adapter.Json)
            Log.WarnFormat("AssemblyController внутри CreateNewAssembly - закончили сохранение текущего собрания в БД")

            ' Statistics are best effort: any exception inside this block, including one from
            ' reading newRowAssembly when CreateToDB returned Nothing, is swallowed so creation
            ' still returns its JSON.
            Try
                'посылаем статистику о создании собрания/расширенного  собрания
                Log.WarnFormat("AssemblyController внутри CreateNewAssembly - начали отправку статистики")
                Dim ga As New GoogleAnalytics
                Dim category As String = "Собрание кредиторов"
                If Me.AssemblyType = AssemblyType.CommitteeCreditor Then
                    category = "Комитет кредиторов"
                End If
                Dim label As String = "Click"
                Dim newMeeting As Meeting = JsonConvert.DeserializeObject(Of Meeting)(newRowAssembly.json)
                Dim productRelease As String = String.Empty
                ' For creditor meetings the value joins meeting kind and debtor kind: an absentee
                ' meeting in a procedure for a natural person sends "заочное-ФЛ", an in-person one
                ' for a legal entity sends "очное-ЮЛ". Kinds other than "заочное" all count as
                ' in-person here.
                If Me.AssemblyType = AssemblyType.CreditorAssembly Then
                    If newMeeting.MeetingKind = "заочное" Then
                        productRelease = "заочное"
                        If DBCommon.ProcedureForPhysical(GARTAROState.ProcedureID) Then
                            productRelease = productRelease + "-ФЛ"
                        Else : productRelease = productRelease + "-ЮЛ"
                        End If
                    Else
                        productRelease = "очное"
                        If DBCommon.ProcedureForPhysical(GARTAROState.ProcedureID) Then
                            productRelease = productRelease + "-ФЛ"
                        Else : productRelease = productRelease + "-ЮЛ"
                        End If
                    End If
                    ga.SendAction(category, label, productRelease)
                    Log.WarnFormat("AssemblyController внутри CreateNewAssembly - закончили отправку статистики")

                ElseIf Me.AssemblyType = AssemblyType.CommitteeCreditor Then
                    ' Committee meetings send the product release as the value and put the kind
                    ' into the label instead; types other than creditor meetings and committees
                    ' send no statistics at all.
                    productRelease = ProductInfo.ProductRelease
                    If newMeeting.MeetingKind = "электронное" Then
                        label = "Cоздание электронного КК"
                    Else
                        label = "Cоздание очного КК"
                    End If
                    ga.SendAction(category, label, productRelease)
                    Log.WarnFormat("AssemblyController внутри CreateNewAssembly - закончили отправку статистики")
                End If
            Catch ex As Exception  ' пока не могу разобраться из-за чего сбой при создании, ловлю просто  exception
            End Try

            Log.WarnFormat("AssemblyController закончили выполнение CreateNewAssembly")
            Log.WarnFormat("AssemblyContentView - закончили IAssembly.CreateNewAssembly")
            Return adapter.Json
        End Function

        ''' <summary>
        ''' Удаление собрания в БД
        ''' </summary>
        Public Sub DeleteCurrentAssembly()
            ' DeleteToDB returning False is treated as missing rights: the user is told so and the
            ' view is not refreshed.
            If Not CurrentState.AssemblySourceCache.DeleteToDB() Then
                Alert.Info(GARTAROState.MainForm, "У Вас недостаточно прав для удаления собрания")
                Return
            End If
            Dim adapter As AssemblyAdapter = CType(CurrentState.Adapter, AssemblyAdapter)

            ' The refresh goes through this class's DoCommand, so it is subject to EnabledCommand
            ' and gets the same cursor and error handling.
            DoCommand("Refresh")  ' пока открываем пустое собрание - обновляем
        End Sub

        ''' <summary>
        ''' Возвращение json собрания по id
        ''' </summary>
        ''' <param name="assemblyId">id собрания</param>
        ''' <returns>Json Строка, содержащая сгенерированный json собрания</returns>
        Public Function SetCurrentAssemblyById(assemblyId As String) As String
            Log.WarnFormat("AssemblyController начали выполнение GetAssemblyJsonByIdAndSetAssemblyCacheInGARTARO")

            Log.WarnFormat("AssemblyController внутри GetAssemblyJsonByIdAndSetAssemblyCacheInGARTARO - начали установку собрания как текущего")
            ' New Guid throws FormatException for a string that is not a GUID. Loading a new
            ' adapter by id replaces whatever was cached, so every later save, print or message in
            ' this controller acts on this meeting.
            CurrentState.SetCachedAdapter(New AssemblyAdapter(New Guid(assemblyId)))
            Log.WarnFormat("AssemblyController внутри GetAssemblyJsonByIdAndSetAssemblyCacheInGARTARO - закончили установку собрания как текущего")

            Log.WarnFormat("AssemblyController внутри GetAssemblyJsonByIdAndSetAssemblyCacheInGARTARO - начали назначение CurrentState")
            Dim cache As AssemblyAdapter = CurrentState.AssemblySourceCache
            Log.WarnFormat("AssemblyController внутри GetAssemblyJsonByIdAndSetAssemblyCacheInGARTARO - закончили назначение CurrentState")

            ' Same merge as in GetCurrentAssemblyJson: the absentee result kept in its own column
            ' is put back into ViewResult and cache.Json is overwritten with the merged form
            ' before it is returned.
            If Not String.IsNullOrEmpty(cache.JsonParametersForAbsenteeAssembly) Then

                Log.WarnFormat("AssemblyController внутри GetAssemblyJsonByIdAndSetAssemblyCacheInGARTARO - начали изменения заочного собрания")
                Dim meetingData As Meeting = JsonConvert.DeserializeObject(Of Meeting)(cache.Json)

                meetingData.ViewResult = JsonConvert.DeserializeObject(Of AbsenteeMeetingResult)(cache.JsonParametersForAbsenteeAssembly)

                cache.Json = JsonConvert.SerializeObject(meetingData, JsonDBFactory.JsonDateSettings)

                Log.WarnFormat("AssemblyController внутри GetAssemblyJsonByIdAndSetAssemblyCacheInGARTARO - закончили изменения заочного собрания")

            End If

            Log.WarnFormat("AssemblyController закончили выполнение GetAssemblyJsonByIdAndSetAssemblyCacheInGARTARO")

            Return cache.Json

        End Function

        ''' <summary>
        ''' Получение собраний по id процедуры в формате json
        ''' </summary>
        ''' <returns>Json Строка, содержащая сгенерированный json собраний</returns>
        Public Function GetAssembliesForManProc() As String
            Log.WarnFormat("AssemblyController - начали выполнение GetAssembliesForManProc")

            Log.WarnFormat("AssemblyController - внутри GetAssembliesForManProc начали получать тип собрания")
            ' AssemblyType is recomputed from the current section first, so the list matches the
            ' open section; GetAssemblyListByType below skips this step and uses whatever
            ' AssemblyType is already set.
            DetermineAssemblyType()
            Log.WarnFormat("AssemblyController - внутри GetAssembliesForManProc закончили получать тип собрания")

            Return JsonDBFactory.GetAssemblyListByManProcByType(GARTAROState.ManProcId, AssemblyType)
        End Function

        ''' <summary>
        ''' Получение собраний по id процедуры в формате json
        ''' </summary>
        ''' <returns>Json Строка, содержащая сгенерированный json собраний</returns>
        Public Function GetAssemblyListByType() As String
            Log.WarnFormat("AssemblyController - начали выполнение GetAssemblyListByManProcByType")

            Return JsonDBFactory.GetAssemblyListByManProcByType(GARTAROState.ManProcId, AssemblyType)
        End Function


        ''' <summary>
        ''' Метод получения повестки последнего собрания собр/комит
        ''' </summary>
        ''' <param name="assemblyKind">Тип собрания</param>
        ''' <returns>Json Строка, содержащая сгенерированный json пункта повестки собрания</returns>
        Public Function GetAgendaFromLastAssemblies(assemblyKind As String) As String
            ' The kind arrives as a string and is passed unchanged, with the current procedure, to
            ' JsonDBFactory.LastAssembliesJson.
            Log.WarnFormat("AssemblyController - начали выполнение GetAgendaFromLastAssemblies")
            'получим json-строку собрания, имеющего id
            Return JsonDBFactory.LastAssembliesJson(assemblyKind, GARTAROState.ManProcId)

        End Function

        ''' <summary>
        ''' Метод вызова лукапа выбора контрагентов (только для собрания работников)
        ''' </summary>
        ''' <returns></returns>
        Public Function SelectNotificationContacts() As String
            Dim resultJson As String
            ' Multi-select lookup over contacts and their child contacts; Cancel returns Nothing
            ' rather than an empty JSON array, which callers have to tell apart.
            Dim lookupSettings As New LookupSettings("Выбор контрагента", New LookupFilter() {LSuiteFilters.ContactsAndChildren}, TypeLookup.ContactLookup) With {.IsMultiSelect = True}
            Dim lookupForm As New FormLookup(lookupSettings)
            If (lookupForm.ShowDialog = DialogResult.OK) Then
                resultJson = JsonDBFactory.NotificationContactsSelectedInLookup(lookupForm.MyState.SelectRows(True).Cast(Of ContactDS.ContactRow))
            Else
                resultJson = Nothing
            End If
            Return resultJson
        End Function

        ''' <summary>
        ''' Метод вызова лукапа выбора контрагентов (только для собрания кредиторов)
        ''' </summary>
        ''' <returns></returns>
        Public Function SelectCreditors() As String
            Dim resultJson As String
            ' Lookup restricted by the creditors filter; the chosen rows are turned into
            ' participant JSON by BuildParticipantsJson, and Cancel returns Nothing.
            Dim lookupSettings As New LookupSettings("Выбор кредитора", New LookupFilter() {LFilters.CreditorsInclude}, TypeLookup.ContactLookup)
            Dim lookupForm As New FormLookup(lookupSettings)
            If (lookupForm.ShowDialog = DialogResult.OK) Then
                Dim rows As IEnumerable(Of ContactDS.ContactRow) = lookupForm.MyState.SelectRows(True).Cast(Of ContactDS.ContactRow)()
                resultJson = BuildParticipantsJson(rows)
            Else
                resultJson = Nothing
            End If
            Return resultJson

        End Function

        ''' <summary>
        ''' Часть кода общая для двух методов
        ''' </summary>
        ''' <param name="contacts"></param>
        ''' <returns></returns>
        Public Function BuildParticipantsJson(ByVal contacts As IEnumerable(Of ContactDS.ContactRow)) As String

            ' Every contact becomes a voting, non-court participant with an empty judge name; name
            ' and address are fetched through ContactBO by contact id, one contact at a time.
            Dim listMembers As New List(Of ModelMeetingParticipantForMeetingNotification)

            For Each row As ContactDS.ContactRow In contacts
                Dim participant As New ModelMeetingParticipantForMeetingNotification
                participant.наименованиеКредитора = ContactBO.GetContactName(row.contact_id, True, True)
                participant.адресКредитора = ContactBO.GetContactAddress(row.contact_id)
                participant.имеетПравоГолоса = True
                participant.судьяИмя = String.Empty
                participant.являетсяСудом = False
                listMembers.Add(participant)
            Next

            Return JsonConvert.SerializeObject(listMembers)

        End Function

        ''' <summary>
        ''' Возвращает состав комитета кредиторов для собрания в формате json
        ''' </summary>
        ''' <param name="idAssembly">Id собрания</param>
        ''' <param name="meetingJson">Json собрания</param>
        ''' <returns>Json-строка с членами комитета кредиторов</returns>
        ''' <remarks></remarks>
        Public Function GetCommitteeMembersJson(idAssembly As Guid, meetingJson As String) As String
            ' The meeting JSON is deserialized so that GetCommCreditorMembers can leave this
            ' meeting out of the committee list by its Id.
            Dim assemblyId As Guid = idAssembly
            Dim meetingData As Meeting = JsonConvert.DeserializeObject(Of Meeting)(meetingJson)
            Return JsonConvert.SerializeObject(GetCommCreditorMembers(assemblyId, meetingData))
        End Function

        ''' <summary>
        ''' Определение типа собрания по текущей секции
        ''' </summary>
        Public Function DetermineAssemblyType() As Boolean
            Log.WarnFormat("AssemblyController  - начали выполнение GetAssemblyType")

            ' Section names map to types; the creditor section splits into BuilderAssembly or
            ' CreditorAssembly depending on whether the debtor is a builder. An unknown section
            ' leaves AssemblyType as it was.
            Dim contentViewstate As String = GARTAROState.CurrentSection
            Select Case (contentViewstate)
                Case "AssemblyCreditorSection"
                    Log.WarnFormat("AssemblyController внутри GetAssemblyType - начали получать тип должника")
                    ' Deptor(0) assumes the debtor row exists; an empty result throws before any
                    ' type is assigned.
                    Dim deptorRow As DeptorDS.DeptorRow = DeptorBO.GetById(GARTAROState.DebtorID).Deptor(0)
                    Log.WarnFormat("AssemblyController внутри GetAssemblyType - закончили получать тип должника")
                    Dim isBuilder As Boolean = DeptorBO.IsBuilder(deptorRow)
                    AssemblyType = CType(IIf(isBuilder, AssemblyType.BuilderAssembly, AssemblyType.CreditorAssembly), GALRIRIX.GARTARO.Data.BO.AssemblyType)
                Case "AssemblyCommitteeCreditorSection"
                    AssemblyType = AssemblyType.CommitteeCreditor
                Case "AssemblyWorkerSection"
                    AssemblyType = AssemblyType.WorkerAssembly
                Case "AssemblyDevelopers"
                    AssemblyType = AssemblyType.DevelopersAssembly
            End Select

            Log.WarnFormat("AssemblyController - закончили выполнение GetAssemblyType")

            ' True whenever AssemblyType is nonzero, which includes a value kept from an earlier
            ' call when the current section matched none of the cases.
            Return AssemblyType <> 0

        End Function

        ''' <summary>
        ''' Возвращает список кредиторов по последнему запроснному собранию комитета кредиторов
        ''' </summary>
        ''' <returns></returns>
        Public Function GetCommCreditorMembers(assemblyProcMan As Guid, Optional ByRef currentMeeting As Meeting = Nothing) As CommCreditorMember()
            Log.WarnFormat("AssemblyController - начали выполнение GetCommCreditorsFromAssemblies")
            ' Without a current meeting the id is Guid.Empty and no committee row is excluded
            ' below.
            Dim idAssembly As Guid = If(IsNothing(currentMeeting), Guid.Empty, currentMeeting.Id)

            Dim tableAssemblies As DataTable
            ' The fallback source depends on the debtor: builder debtors use BuilderAssembly
            ' meetings, all others use CreditorAssembly meetings.
            If GARTAROState.IsBuilderDeptor Then

                Log.WarnFormat("AssemblyController - внутри GetCommCreditorsFromAssemblies - начали получать собрания по типу и процедуре - застройщик")
                tableAssemblies = AssemblyBO.GetAssembliesByTypeAndManProcID(assemblyProcMan, AssemblyType.BuilderAssembly)
                Log.WarnFormat("AssemblyController - внутри GetCommCreditorsFromAssemblies - закончили получать собрания по типу и процедуре - застройщик")
            Else

                Log.WarnFormat("AssemblyController - внутри GetCommCreditorsFromAssemblies - начали получать собрания по типу и процедуре - обычный")
                tableAssemblies = AssemblyBO.GetAssembliesByTypeAndManProcID(assemblyProcMan, AssemblyType.CreditorAssembly)
                Log.WarnFormat("AssemblyController - внутри GetCommCreditorsFromAssemblies - закончили получать собрания по типу и процедуре - обычный")

            End If

            Log.WarnFormat("AssemblyController внутри GetCommCreditorsFromAssemblies - начали получать собрания по типу и процедуре  - КК")
            Dim tableComAssemblies As DataTable = AssemblyBO.GetAssembliesByTypeAndManProcID(assemblyProcMan, AssemblyType.CommitteeCreditor)

            ' The meeting being edited is removed from the committee table so it is not used as
            ' its own predecessor. Rows.Find needs a primary key on the table, and Remove changes
            ' only this in-memory table.
            If Not idAssembly = Guid.Empty Then
                Dim currentRowAssembly As DataRow = tableComAssemblies.Rows.Find(idAssembly)
                If Not currentRowAssembly Is Nothing Then
                    tableComAssemblies.Rows.Remove(currentRowAssembly)
                End If
            End If
            Log.WarnFormat("AssemblyController внутри GetCommCreditorsFromAssemblies - закончили получать собрания по типу и процедуре  - КК")

            ' Priority: another committee meeting first (row 0 of that table), then the elected
            ' committee from the creditor meetings, else an empty array. Example: no committee
            ' meetings and two creditor meetings means the members come from parsing the creditor
            ' meetings' decisions.
            If tableComAssemblies.Rows.Count > 0 Then
                'если найдено последнее собрание по КК
                Log.WarnFormat("AssemblyController - закончили выполнение GetCommCreditorsFromAssemblies")
                Return GetCommCreditorsFromLastCommittee(tableComAssemblies, currentMeeting)
            ElseIf tableAssemblies.Rows.Count > 0 Then
                Log.WarnFormat("AssemblyController - закончили выполнение GetCommCreditorsFromAssemblies")
                Return GetCommCreditorsFromLastAssembly(tableAssemblies)
            Else
                Log.WarnFormat("AssemblyController - закончили выполнение GetCommCreditorsFromAssemblies")
                Return New CommCreditorMember() {}
            End If

        End Function

        ''' <summary>
        ''' Возвращает членов комитета кредиторов, если последнее собрание являлось собранием комитета кредиторов
        ''' </summary>
        Public Function GetCommCreditorsFromLastCommittee(ByVal dtAssembly As DataTable,
                                                          ByRef currentMeeting As Meeting) As CommCreditorMember()

            Log.WarnFormat("AssemblyController - начали выполнение GetCommCreditorsFromLastAssemblyCommCreditors")
            ' Row 0 is taken as the latest committee meeting, so the row order returned by
            ' AssemblyBO decides which meeting the members come from.
            Dim committeeMeeting As Meeting = JsonConvert.DeserializeObject(Of Meeting)(CStr(dtAssembly.Rows(0).Item("json")))

            ' members is the same array as CommCreditorMembers, so the IsRegistred reset in the
            ' loop below is visible in the array that is returned.
            Dim members As CommCreditorMember() = committeeMeeting.CommCreditorMembers

            For Each commMember As CommCreditorMember In committeeMeeting.CommCreditorMembers
                commMember.IsRegistred = False 'пришел от старого собрания, ставим не в состоянии участвовать
            Next

            If currentMeeting IsNot Nothing Then
                For Each notifyMember As NotifyMember In committeeMeeting.NotifyMembers.AnyMembers
                    notifyMember.IsChecked = False 'пришел от старого собрания, ставим не в состоянии участвовать
                Next
            End If

            Log.WarnFormat("AssemblyController - закончили выполнение GetCommCreditorsFromLastAssemblyCommCreditors")

            Return members

        End Function

        ''' <summary>
        ''' Переносит участников и уведомляемых лиц из последнего собрания работников/дольщиков
        ''' </summary>
        Public Sub CopyNotificationsFromLastAssembly(ByVal manProcId As Guid, ByVal assemblyKind As GALRIRIX.GARTARO.Data.BO.AssemblyType, ByRef currentMeeting As Meeting)
            Log.WarnFormat("AssemblyController - начали выполнение GetNotificationFromLastWorkerOrDevelopersAssembly")
            Dim tableAssemblies As DataTable
            Dim lastMeeting As Meeting = Nothing
            Dim members As CreditorMember()
            Dim notifyMembers As NotifyMember()

            ' Worker meetings take row 0 of the worker-meeting table; developers meetings look for
            ' the first meeting whose MeetingBuilding Id equals the new meeting's, so they only
            ' inherit from a meeting on the same building.
            If assemblyKind = AssemblyType.WorkerAssembly Then
                tableAssemblies = AssemblyBO.GetAssembliesByTypeAndManProcID(manProcId, AssemblyType.WorkerAssembly)
                ' No earlier meeting of this kind: the new meeting is left exactly as the caller
                ' built it.
                If tableAssemblies.Rows.Count = 0 Then
                    Return
                End If
                lastMeeting = JsonConvert.DeserializeObject(Of Meeting)(CStr(tableAssemblies.Rows(0).Item("json")))
            Else
                tableAssemblies = AssemblyBO.GetAssembliesByTypeAndManProcID(manProcId, AssemblyType.DevelopersAssembly)
                If tableAssemblies.Rows.Count = 0 Then
                    Return
                End If
                For Each rowAssembly As DataRow In tableAssemblies.Rows
                    Dim rowMeeting As Meeting = JsonConvert.DeserializeObject(Of Meeting)(CStr(rowAssembly.Item("json")))
                    Dim rowBuilding As MeetingBuilding = rowMeeting.MeetingBuilding
                    ' currentMeeting.MeetingBuilding must be set for a developers meeting, because
                    ' its Id is compared with each stored meeting's building.
                    Dim currentBuilding As MeetingBuilding = currentMeeting.MeetingBuilding
                    If rowBuilding.Id = currentBuilding.Id Then
                        lastMeeting = rowMeeting
                        Exit For
                    End If
                Next
            End If

            ' A developers meeting with no match on its building leaves lastMeeting Nothing, and
            ' nothing is copied.
            If lastMeeting IsNot Nothing Then
                ' The previous members are reused after resetting IsRegistred, so nobody counts as
                ' registered in the new meeting until registered again.
                members = lastMeeting.Members.AnyMembers
                For Each creditorMember As CreditorMember In members
                    creditorMember.IsRegistred = False
                Next
                currentMeeting.Members.AnyMembers = members

                ' The previous notified persons are all unchecked; for developers meetings they
                ' replace the new meeting's list outright in the Else branch below.
                notifyMembers = lastMeeting.NotifyMembers.AnyMembers
                For Each notifyMember As NotifyMember In notifyMembers
                    notifyMember.IsChecked = False
                Next

                ' For worker meetings the previous members become notified persons: each is
                ' converted by CloneAsNotifyMember and appended when no notified person with the
                ' same Id is already present. Example: current list {A}, previous members {A, B}
                ' gives {A, B}.
                If assemblyKind = AssemblyType.WorkerAssembly Then
                    Dim newNotifyMembers As NotifyMember() = members.Select(Function(m) CloneAsNotifyMember(m)).ToArray()
                    ' An empty current list is simply replaced by the converted members, with no
                    ' duplicate check needed.
                    If Not currentMeeting.NotifyMembers.AnyMembers.Any() Then
                        currentMeeting.NotifyMembers.AnyMembers = newNotifyMembers
                    Else
                        Dim notifyList As New List(Of NotifyMember)(currentMeeting.NotifyMembers.AnyMembers)
                        For Each newMember As NotifyMember In newNotifyMembers
                            If Not notifyList.Any(Function(m) m.Id = newMember.Id) Then
                                notifyList.Add(newMember)
                            End If
                        Next
                        currentMeeting.NotifyMembers.AnyMembers = notifyList.ToArray()
                    End If
                Else
                    currentMeeting.NotifyMembers.AnyMembers = notifyMembers
                End If

                Log.WarnFormat("AssemblyController - закончили выполнение GetNotificationFromLastWorkerOrDevelopersAssembly")
            End If
        End Sub

        ''' <summary>
        ''' Создает уведомляемое лицо по участнику собрания
        ''' </summary>
        Public Function CloneAsNotifyMember(ByVal creditorMember As CreditorMember) As NotifyMember
            ' The notified person starts unchecked and takes Id, full name, address and passport
            ' from the member.
            Return New NotifyMember() With {
                .IsChecked = False,
                .Id = creditorMember.Id,
                .FullName = creditorMember.FullName,
                .Address = creditorMember.Address,
                .Passport = creditorMember.Passport
            }
        End Function

        ''' <summary>
        ''' Возвращает список кандидатов членами комиссии комитета кредиторов по последнему запрошенному собранию КК
        ''' Название не правильное, т.к. уже собствано КК
        ''' </summary>
        ''' <returns></returns>
        Public Function GetCommCreditorsFromLastAssembly(ByVal dtAssembly As DataTable) As CommCreditorMember()
            'Список кандидатов, принятых в комиссию комитета
            Dim commComMembers As New List(Of CommCreditorMember)
            Log.WarnFormat("AssemblyController - начали выполнение GetCommCreditorsFromLastAssembly")

            Log.WarnFormat("AssemblyController внутри GetCommCreditorsFromLastAssembly - строк собраний - {0}", dtAssembly.Rows.Count)
            Dim numberAssembly As Integer = 0
            ' Meetings are scanned in table order; the first main question that elected committee
            ' members ends the search and its result is returned, so later meetings are never
            ' looked at.
            For Each rowAssembly As DataRow In dtAssembly.Rows
                'проходим по собраниям
                numberAssembly = numberAssembly + 1
                Log.WarnFormat("AssemblyController внутри GetCommCreditorsFromLastAssembly - обработка строки {0}", numberAssembly)

                Dim meetingData As Meeting = JsonConvert.DeserializeObject(Of Meeting)(CStr(rowAssembly.Item("json")))
                ' Fixed prefix of the accepted-decision text; its length is cut off the decision
                ' to leave the comma-separated list of elected names.
                Dim mainQuestionString As String = "Избрать членами комитета кредиторов следующих кандидатов, набравших наибольшее количество голосов: "

                Dim numberMainQuestion As Integer = 0
                For Each mainQuestion As Question In meetingData.Questions.MainQuestions
                    'проходмо по главным вопросам собраний
                    numberMainQuestion = numberMainQuestion + 1
                    Log.WarnFormat("AssemblyController внутри GetCommCreditorsFromLastAssembly - обработка вопроса {0}", numberMainQuestion)
                    ' Only a question with exactly this title and a non-empty decision other than
                    ' "Решение не принято" counts as an election.
                    If mainQuestion.Title.Equals("Избрание членов комитета кредиторов") AndAlso Not String.IsNullOrEmpty(mainQuestion.AcceptedDecision) AndAlso
                    Not mainQuestion.AcceptedDecision.Equals("Решение не принято") Then
                        'нашли вопрос об избрании членов комитета по собранию, который имеет выбранное решение и решение принято, т.е. избраны члены комитета кредиторов
                        Dim defVote As DefaultVote = mainQuestion.Vote
                        ' Remove(0, prefix length) assumes the decision starts with the prefix; a
                        ' decision shorter than the prefix throws ArgumentOutOfRangeException.
                        ' Example: the prefix followed by "Ivanov Ivan Ivanovich, Petrov Petr"
                        ' yields the two entries "Ivanov Ivan Ivanovich" and " Petrov Petr".
                        For Each memberCandidate As String In mainQuestion.AcceptedDecision.Remove(0, mainQuestionString.Length).Split(","c)
                            'проходим по перечню избранных членов 
                            Dim nameParts As String() = memberCandidate.Trim.Split(" "c)
                            Dim lastName As String = nameParts(0).TrimStart()  'фамилия член комитета кредиторов
                            Dim firstName As String = String.Empty  'имя член комитета кредиторов
                            Dim middleName As String = String.Empty  'отчество член комитета кредиторов
                            If nameParts.Count > 1 Then
                                firstName = nameParts(1)
                            End If
                            If nameParts.Count > 2 Then
                                middleName = nameParts(2)
                            End If

                            'если представленный член комитета, является кандидатом на прошлом собрании
                            For Each candidate As CandidateHead In defVote.CandidateHeads
                                ' A member is created only when the trimmed elected name equals a
                                ' candidate name of the question's vote exactly; names without a
                                ' matching candidate are dropped, and each matching candidate
                                ' entry adds one member.
                                If candidate.CandidateName.Equals(memberCandidate.Trim) Then

                                    Dim creditorName As String = String.Empty
                                    If Not String.IsNullOrEmpty(candidate.CreditorName) Then
                                        creditorName = candidate.CreditorName
                                    End If
                                    ' Each member gets a new random Id rather than the creditor's
                                    ' id, and starts checked and able to vote.
                                    Dim commMember As New CommCreditorMember() With {
                                     .Id = Guid.NewGuid(),
                                     .FullName = memberCandidate.TrimStart(),
                                     .FirstName = firstName,
                                     .LastName = lastName,
                                     .MiddleName = middleName,
                                     .CreditorName = creditorName,
                                     .CanVote = True,
                                     .IsChecked = True
                                    }
                                    'добавление участника
                                    commComMembers.Add(commMember)
                                End If
                            Next
                        Next
                        Log.WarnFormat("AssemblyController - закончили выполнение GetCommCreditorsFromLastAssembly")
                        ' The result of the first election found is returned at once, even when no
                        ' name matched a candidate and the array is empty.
                        Return commComMembers.ToArray
                    End If
                Next
            Next
            Log.WarnFormat("AssemblyController - закончили выполнение GetCommCreditorsFromLastAssembly")
            Return commComMembers.ToArray
        End Function

        ''' <summary>
        ''' Метод вызова лукапа выбора контрагентов
        ''' </summary>
        ''' <returns></returns>
        Public Function SelectNotificationContact() As String
            Dim result As String
            ' Same lookup as SelectNotificationContacts but without multi-select, converted by
            ' NotificationContactSelectedInLookup; Cancel returns Nothing.
            Dim lookupSettings As New LookupSettings("Выбор контрагента", New LookupFilter() {LSuiteFilters.ContactsAndChildren}, TypeLookup.ContactLookup)
            Dim lookupForm As New FormLookup(lookupSettings)
            If (lookupForm.ShowDialog = DialogResult.OK) Then
                result = JsonDBFactory.NotificationContactSelectedInLookup(lookupForm.MyState.SelectRows(True).Cast(Of ContactDS.ContactRow))
            Else
                result = Nothing
            End If
            Return result
        End Function

        ''' <summary>
        ''' Редактирование контрагента в списке
        ''' </summary>
        ''' <returns></returns>
        Public Function BuildContactNotificationJson(ByVal memberJson As String) As String
            Dim result As String
            Dim contactMember As CreditorMember = JsonConvert.DeserializeObject(Of CreditorMember)(memberJson)
            ' Three outcomes: Nothing for a co-creditor or a cancelled dialog, an empty string
            ' when the contact no longer exists, otherwise the contact rebuilt as JSON.
            If contactMember.ArrayType = "сокредиторы" Then
                'Исключаем сокредитора для заочности
                result = Nothing
            ElseIf ContactBO.GetById(contactMember.Id.Value, Nothing).Contact.Count = 0 Then
                result = ""
            Else
                ' Contact Id must have a value here, since .Value is read; after OK the member
                ' JSON is rebuilt by ContactByID, keeping the member's flags, status and vote
                ' right from the incoming JSON.
                Dim contactDialog As CreditorContactDialog = New CreditorContactDialog(contactMember.Id.Value)

                If contactDialog.ShowDialog = DialogResult.OK Then
                    Dim contactId As Guid = contactMember.Id.Value
                    Dim isChecked As Boolean = contactMember.IsChecked
                    Dim isRegistred As Boolean = contactMember.IsRegistred
                    ' A missing IsNotification counts as False, and the notification flag passed
                    ' on is IsNotification And IsChecked. Example: IsNotification True with
                    ' IsChecked False gives False.
                    Dim isNotification As Boolean? = If(contactMember.IsNotification.HasValue, contactMember.IsNotification, New Boolean?(False))
                    Dim item As Boolean? = isNotification AndAlso contactMember.IsChecked
                    result = JsonDBFactory.ContactByID(contactId, isChecked, isRegistred, item.Value,
                                                       contactMember.Status, contactMember.CanVote)
                Else
                    result = Nothing
                End If
            End If

            Return result

        End Function

        ''' <summary>
        ''' Возвращает список СРО
        ''' </summary>
        ''' <returns></returns>
        Public Function GetSroJson() As String
            Log.WarnFormat("AssemblyController начали выполнение GetSRO")
            Return JsonDBFactory.GetSRO(GartaroState.Manager_ID)
        End Function


        ''' <summary>
        ''' Возвращает ФИО физических лиц 
        ''' </summary>
        ''' <returns></returns>
        Public Function GetPhysicDebtorInfo() As String
            Log.WarnFormat("AssemblyController начали выполнение GetPhysicFIOAndAddress")

            Return JsonDBFactory.GetPhysicFIOAndAddress(GARTAROState.DebtorID)
        End Function

        ''' <summary>
        ''' Возвращает ФИО директора 
        ''' </summary>
        ''' <returns></returns>
        Public Function GetDirectorInfo() As String
            Log.WarnFormat("AssemblyController начали выполнение GetFIODirectorAndAddress")

            Return JsonDBFactory.GetFIODirectorAndAddress(GARTAROState.DebtorID)
        End Function

        ''' <summary>
        ''' Возвращает список кредиторов для выбора в члены собрания работов (ЗПИФам)
        ''' </summary>
        ''' <param name="dateMembers">Даты собраний, участвующие для даты членов собрания</param>
        ''' <returns></returns>
        Public Function GetCreditorsForMembers(ByVal dateMembers As String) As String
            Log.WarnFormat("AssemblyController начали выполнение GetCreditorsForMembers")
            Dim result As String
            ' The date arrives JSON-encoded, for example as a quoted date string, and is parsed
            ' with default settings; builder debtors get builder creditors, all others third-stage
            ' creditors.
            Dim date1Members As Date = JsonConvert.DeserializeObject(Of Date)(dateMembers)
            If GARTAROState.IsBuilderDeptor Then
                result = JsonDBFactory.GetCreditorsBuildersForMembers(GARTAROState.ManProcId, date1Members)
            Else : result = JsonDBFactory.GetCreditorsThirdStageForMembers(GARTAROState.ManProcId, date1Members)
            End If
            Return result

        End Function

        ''' <summary>
        ''' Возвращает список особых кредиторов для выбора в члены собрания работов (ЗПИФам)
        ''' </summary>
        ''' <param name="dateMembers">Даты собраний, участвующие для даты членов собрания</param>
        ''' <returns></returns>
        Public Function GetGroupClaimsForMembers(ByVal dateMembers As String) As String
            Log.WarnFormat("AssemblyController начали выполнение GetGroupClaimsForMembers")
            Dim result As String
            Dim date1Members As Date = JsonConvert.DeserializeObject(Of Date)(dateMembers)
            If GARTAROState.IsBuilderDeptor Then
                result = JsonDBFactory.GetGroupClaimsBuildersForMembers(GARTAROState.ManProcId, date1Members)
            Else : result = JsonDBFactory.GetGroupClaimsThirdStageForMembers(GARTAROState.ManProcId, date1Members)
            End If
            Return result
        End Function

        ''' <summary>
        ''' Возвращает список кредиторов-застройщиков 3 группы для выбора в члены собрания работов (ЗПИФам)
        ''' </summary>
        ''' <param name="dateMembers">Даты собраний, участвующие для даты членов собрания</param>
        ''' <returns></returns>
        Public Function GetBuilderGroupCreditorsForMembers(ByVal dateMembers As String, idProcUchObjSt As Guid) As String
            Log.WarnFormat("AssemblyController начали выполнение GetGroupClaimsBuildersCreditorsForMembers")
            Dim date1Members As Date = JsonConvert.DeserializeObject(Of Date)(dateMembers)

            Return JsonDBFactory.GetGroupClaimsBuildersCreditorsForMembers(GARTAROState.ManProcId, idProcUchObjSt, date1Members)
        End Function

        ''' <summary>
        ''' Возвращает список кредиторов для выбора для уведомления о собрании работников зпиф
        ''' </summary>
        ''' <param name="dateMembers">Даты собраний, участвующие для даты членов собрания</param>
        ''' <returns></returns>
        Public Function GetCreditorsForNotification(ByVal dateMembers As String) As String
            Log.WarnFormat("AssemblyController начали выполнение GetCreditorsForNotification")
            Dim result As String
            Dim date1Members As Date = JsonConvert.DeserializeObject(Of Date)(dateMembers)
            If GARTAROState.IsBuilderDeptor Then
                result = JsonDBFactory.GetCreditorsBuildersForNotification(GARTAROState.ManProcId, date1Members)
            Else : result = JsonDBFactory.GetCreditorsThirdStageForNotification(GARTAROState.ManProcId, date1Members)
            End If
            Return result
        End Function

        ''' <summary>
        ''' Возвращает список работников  для выбора в члены собрания
        ''' </summary>
        ''' <param name="date1Members">Даты собраний, участвующие для даты членов собрания</param>
        ''' <returns></returns>
        Public Function GetWorkersForNotification(ByVal date1Members As String) As String
            Log.WarnFormat("AssemblyController начали выполнение GetWorkersForNotification")
            Dim date1 As Date = JsonConvert.DeserializeObject(Of Date)(date1Members)
            ' Worker lists are keyed by debtor, not by procedure, unlike the creditor lists above.
            Return JsonDBFactory.GetWorkersForNotification(GARTAROState.DebtorID, date1)
        End Function

        ''' <summary>
        ''' Возвращает список работников  для выбора в члены собрания
        ''' </summary>
        ''' <param name="date1Members">Даты собраний, участвующие для даты членов собрания</param>
        ''' <returns></returns>
        Public Function GetWorkersForMembers(ByVal date1Members As String) As String
            Log.WarnFormat("AssemblyController начали выполнение GetWorkersForMembers")
            Dim date1 As Date = JsonConvert.DeserializeObject(Of Date)(date1Members)
            Return JsonDBFactory.GetWorkersForMembers(GARTAROState.DebtorID, date1)
        End Function

        ''' <summary>
        ''' Возвращает список дольщиков-кредиторов для выбора в члены собрания
        ''' </summary>
        ''' <param name="date1Members">Даты собраний, участвующие для даты членов собрания</param>
        ''' <returns></returns>
        Public Function GetBuilderCreditorsForMembers(ByVal idProcUchObjSt As Guid, ByVal date1Members As String) As String
            Log.WarnFormat("AssemblyController начали выполнение GetBuilderCreditorsForMembers")
            Dim date1 As Date = JsonConvert.DeserializeObject(Of Date)(date1Members)
            Return JsonDBFactory.GetBuilderCreditorsForMembers(GARTAROState.ManProcId, idProcUchObjSt, date1)
        End Function

        ''' <summary>
        ''' Возвращает список дольщиков-кредиторов для выбора в уведомление
        ''' </summary>
        ''' <param name="date1Members">Даты собраний, участвующие для даты членов собрания</param>
        ''' <returns></returns>
        Public Function GetBuilderCreditorsForNotification(ByVal idProcUchObjSt As Guid, ByVal date1Members As String) As String
            Log.WarnFormat("AssemblyController начали выполнение GetBuilderCreditorsForNotification")
            Dim date1 As Date = JsonConvert.DeserializeObject(Of Date)(date1Members)
            Return JsonDBFactory.GetBuilderCreditorsForNotification(GARTAROState.ManProcId, idProcUchObjSt, date1)
        End Function

        ''' <summary>
        ''' Возвращает список доверенных представителей
        ''' </summary>
        ''' <returns></returns>
        Public Function GetRepresentatives() As String
            Log.WarnFormat("AssemblyController начали выполнение GetRepresentatives")
            Return JsonDBFactory.GetRepresentatives(GARTAROState.ManProcId)
        End Function

        ''' <summary>
        ''' Установка типа пакетной генерации между одним претендентом и для всех претендентов
        ''' </summary>
        ''' <returns></returns>
        Public Sub SetDocumentsGenerationType(ByVal someContactInPackage As Boolean)
            Log.WarnFormat("AssemblyController начали выполнение SetDocumentsGenerationType")
            ' Stored in the shared Settings instance, so it outlives this controller and is what
            ' GetDocumentsGenerationType reads back.
            Settings.Instance.ASomeContactInPackage = someContactInPackage
            Log.WarnFormat("AssemblyController закончили выполнение SetDocumentsGenerationType")
        End Sub

        ''' <summary>
        ''' Получение типа пакетной генерации между одним претендентом и для всех претендентов
        ''' </summary>
        ''' <returns></returns>
        Public Function GetDocumentsGenerationType() As Boolean
            Log.WarnFormat("AssemblyController начали выполнение GetDocumentsGenerationType")
            Log.WarnFormat("AssemblyController закончили выполнение GetDocumentsGenerationType")
            Return Settings.Instance.ASomeContactInPackage
        End Function


        ''' <summary>
        ''' Пакетная генерация документов (бюллетеней/уведомлений)
        ''' </summary>
        ''' <param name="printMembersJson">json-массив документов для печати</param>
        Public Sub OpenDocumentForAssembly(ByVal printMembersJson As String, Optional someContactInPackage As Boolean = False)
            Dim templateId As Guid = Guid.Empty
            Dim idTypeDocument As Guid = Guid.Empty

            ' Templates are chosen by the parent procedure type when the manager procedure has
            ' one, otherwise by the current procedure.
            Dim manProcData As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(GARTAROState.ManProcId)
            Dim idProc As Guid = GARTAROState.ProcedureID
            If manProcData.ManagerProcedure.Count > 0 AndAlso Not manProcData.ManagerProcedure(0).Isp_parent_idNull Then
                idProc = manProcData.ManagerProcedure(0).p_parent_id
            End If

            Dim al As AssemblyAdapter = CurrentState.AssemblySourceCache

            ' Template choice: committees by debtor kind, worker meetings by procedure type and
            ' absentee flag, developers meetings one fixed template, other absentee meetings by
            ' debtor kind, the rest by procedure type. A procedure type not listed in a Select
            ' leaves templateId empty.
            If Me.AssemblyType = AssemblyType.CommitteeCreditor Then
                If DBCommon.ProcedureForPhysical(idProc) Then
                    templateId = DBCommon.GetGuid(DBCommon.NotifyCommetteeAssemblyTemplate.Fizik)
                Else : templateId = DBCommon.GetGuid(DBCommon.NotifyCommetteeAssemblyTemplate.Uric)
                End If
            ElseIf Me.AssemblyType = AssemblyType.WorkerAssembly Then
                Select Case idProc
                    Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.Deptor_Bankrot),
                         DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsenceControl)

                        If al.IsAbsentee Then
                            templateId = DBCommon.GetGuid(DBCommon.NotifyWorkerAssemblyAbsenteeTemplate.PDUpr)
                        Else : templateId = DBCommon.GetGuid(DBCommon.NotifyWorkerAssemblyTemplate.PDUpr)
                        End If

                    Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.Creditor_Bankrot),
                         DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeptorMonitoring)
                        If al.IsAbsentee Then
                            templateId = DBCommon.GetGuid(DBCommon.NotifyWorkerAssemblyAbsenteeTemplate.PKD)
                        Else : templateId = DBCommon.GetGuid(DBCommon.NotifyWorkerAssemblyTemplate.PKD)
                        End If

                    Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.ReturnDeptorProty),
                         DBCommon.GetGuid(DBCommon.ManagerProcedureType.ReallyCrediting)
                        If al.IsAbsentee Then
                            templateId = DBCommon.GetGuid(DBCommon.NotifyWorkerAssemblyAbsenteeTemplate.VOS)
                        Else : templateId = DBCommon.GetGuid(DBCommon.NotifyWorkerAssemblyTemplate.VOS)
                        End If
                    Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.Gipoteka),
                         DBCommon.GetGuid(DBCommon.ManagerProcedureType.NoReestrTrebovania)
                        If al.IsAbsentee Then
                            templateId = DBCommon.GetGuid(DBCommon.NotifyWorkerAssemblyAbsenteeTemplate.NRT)
                        Else : templateId = DBCommon.GetGuid(DBCommon.NotifyWorkerAssemblyTemplate.NRT)
                        End If
                    Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.ReturnStolen)
                        If al.IsAbsentee Then
                            templateId = DBCommon.GetGuid(DBCommon.NotifyWorkerAssemblyAbsenteeTemplate.VUS)
                        Else : templateId = DBCommon.GetGuid(DBCommon.NotifyWorkerAssemblyTemplate.VUS)
                        End If
                    Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.SoprovRazbirat)
                        If al.IsAbsentee Then
                            templateId = DBCommon.GetGuid(DBCommon.NotifyWorkerAssemblyAbsenteeTemplate.SDR)
                        Else : templateId = DBCommon.GetGuid(DBCommon.NotifyWorkerAssemblyTemplate.SDR)
                        End If
                End Select
                ' Уведомления собраний дольщиков
            ElseIf Me.AssemblyType = AssemblyType.DevelopersAssembly Then
                templateId = DBCommon.GetGuid(DBCommon.NotifyAssemblyTemplate.DSD)
            ElseIf al.IsAbsentee Then
                If DBCommon.ProcedureForPhysical(idProc) Then
                    templateId = DBCommon.GetGuid(DBCommon.NotifyAssemblyTemplate.AbsentF)
                Else
                    templateId = DBCommon.GetGuid(DBCommon.NotifyAssemblyTemplate.AbsentUrik)
                End If
            Else
                Select Case idProc
                    Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.Deptor_Bankrot),
                         DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsenceControl)
                        templateId = DBCommon.GetGuid(DBCommon.NotifyAssemblyTemplate.OBD)
                    Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.Creditor_Bankrot),
                         DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeptorMonitoring)
                        templateId = DBCommon.GetGuid(DBCommon.NotifyAssemblyTemplate.OBS)
                    Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.ReturnDeptorProty),
                         DBCommon.GetGuid(DBCommon.ManagerProcedureType.ReallyCrediting)
                        templateId = DBCommon.GetGuid(DBCommon.NotifyAssemblyTemplate.SOD)
                    Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.Gipoteka),
                         DBCommon.GetGuid(DBCommon.ManagerProcedureType.NoReestrTrebovania)
                        templateId = DBCommon.GetGuid(DBCommon.NotifyAssemblyTemplate.SR)
                    Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.ReturnStolen)
                        templateId = DBCommon.GetGuid(DBCommon.NotifyAssemblyTemplate.TD)
                    Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.SoprovRazbirat)
                        templateId = DBCommon.GetGuid(DBCommon.NotifyAssemblyTemplate.TSD)
                End Select
                ' The bulletin statistic is sent only on this last branch: in-person meetings that
                ' are neither committee, worker nor developers meetings.
                CType(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(DMStatisticSections.AssemblyBulletin)
            End If

            Try
                ' The action is looked up by the current ProcedureID, not idProc; when no action
                ' document matches, ActionDocument(0) throws and the Catch reports a missing
                ' template.
                idTypeDocument = ActionDocumentBO.GetByDocumentAndProcedure(GARTAROState.ProcedureID, templateId).ActionDocument(0).action_id


                ' With an empty templateId no generation form is shown.
                If templateId <> Guid.Empty Then
                    Dim docsdata As DocumentGroupValuesDS.DocumentGroupValuesRow = DocumentGroupValuesBO.GetByDocumentIdAndActionID(templateId, idTypeDocument).DocumentGroupValues(0)
                    ' When the procedure's stored meeting date differs from this meeting's, the
                    ' date and id are written into the manager procedure so the document is filled
                    ' for this meeting; here they are left in place after the dialog.
                    If GetCurrentAssemblyDate(Me.AssemblyType) <> al.AssemblyDate Then
                        ManagerProcedureBO.SetCurrentAssemblyDate(GartaroState.Manager_ID, GARTAROState.ProcedureID, GARTAROState.DebtorID, al.AssemblyDate, False)
                        ManagerProcedureBO.SetCurrentAssemblyIdByType(GartaroState.Manager_ID, GARTAROState.ProcedureID, GARTAROState.DebtorID, al.AssemblyID, AssemblyType)
                    End If

                    Dim dialogform As Form = CType(View, Form)
                    Dim documentForm As New DocumentGenerationForm(GARTAROState.ManProcId, docsdata.action_id, docsdata.document_id, dialogform, True, Nothing,
                        Sub(generationForm As DocumentGenerationForm)
                            Dim printMembers As PrintMemberInfo() = JsonConvert.DeserializeObject(Of PrintMemberInfo())(printMembersJson)
                            Dim groups As IEnumerable(Of IGrouping(Of String, PrintMemberInfo)) = printMembers.GroupBy(Function(m) m.TypeName)
                            Dim recipientIds As New List(Of Guid)
                            For Each memberGroup As IGrouping(Of String, PrintMemberInfo) In groups
                                Select Case memberGroup.Key
                                    Case "Комитет кредиторов"
                                        If AssemblyType = AssemblyType.CommitteeCreditor Then
                                            generationForm.EditParamWithMembers("commcreditors", CType(memberGroup.ToList(), IList(Of PrintMemberInfo)), 0)
                                        End If
                                    Case "кредитор", "Росреестр", "СРО", "представитель", "иной", "суд", "должник"
                                        recipientIds.AddRange(memberGroup.Select(Function(m) m.Id))
                                End Select
                            Next
                            generationForm.EditParamWithGuids("creditor", recipientIds, 0)
                        End Sub, "")
                    ' Only True is written back, so a False argument leaves the stored package
                    ' setting as it was.
                    If someContactInPackage Then
                        Settings.Instance.ASomeContactInPackage = someContactInPackage
                    End If

                    documentForm.ShowDialog(CType(View, Form))
                End If
            Catch ex As Exception
                Alert.Error("Не найден шаблон документа", ex)
            End Try

        End Sub

        ''' <summary>
        ''' Возвращает путь к папке с файлами собрания/комитета кредиторов
        ''' </summary>
        Public Function GetOrCreateFilesFolder() As String
            Dim currentPath As String = AttachedFileHelper.GetCurrentFilesPath(GARTAROState.ManProcId, Me.AssemblyType)

            ' The folder is created on demand, so after this call the returned path names an
            ' existing directory for this procedure and meeting type.
            If Not System.IO.Directory.Exists(currentPath) Then
                System.IO.Directory.CreateDirectory(currentPath)
            End If

            Return CType(IIf(String.IsNullOrEmpty(currentPath), String.Empty, currentPath), String)
        End Function

        ''' <summary>
        ''' Возвращает путь выбранной директории
        ''' </summary>
        ''' <param name="startPath"></param>
        ''' <returns></returns>
        Public Function SelectFolder(startPath As String) As String
            Dim selectedPath As String = String.Empty
            Dim openDirectory As New FolderBrowserDialog()

            ' The dialog starts at Settings.AFMRoot when that folder exists; Cancel or an empty
            ' selection returns String.Empty.
            If IO.Directory.Exists(Settings.Instance.AFMRoot) Then
                openDirectory.SelectedPath = Settings.Instance.AFMRoot
            End If

            If openDirectory.ShowDialog = DialogResult.OK AndAlso Not String.IsNullOrEmpty(openDirectory.SelectedPath) Then
                selectedPath = openDirectory.SelectedPath
            End If

            Return selectedPath
        End Function

        ''' <summary>
        ''' Проверка на "".
        ''' Исправление ошибки saved_identification 
        ''' </summary>
        ''' <param name="filesPath"></param>
        ''' <returns></returns>
        Public Function IsValidFolder(filesPath As String) As Boolean
            Dim result As Boolean
            ' An empty path counts as valid, so callers can leave the folder unset; any other path
            ' is valid only if it exists at the moment of the check.
            If filesPath = String.Empty Then
                result = True
            Else
                result = Directory.Exists(filesPath)
            End If
            Return result
        End Function

        ''' <summary>
        ''' Возвращает путь выбранного файла
        ''' </summary>
        ''' <param name="initialDirectory">Начальная папка</param>
        ''' <returns></returns>
        Public Function SelectFile(initialDirectory As String) As String
            Dim result As String
            Dim openFile As New OpenFileDialog()
            openFile.InitialDirectory = initialDirectory
            ' Cancel returns the initial directory instead of an empty string, so the caller gets
            ' back what it passed in.
            If openFile.ShowDialog = DialogResult.OK Then
                result = openFile.FileName
            Else
                result = initialDirectory
            End If
            Return result
        End Function

        ''' <summary>
        ''' Возврат даты собрания
        ''' </summary>
        ''' <param name="year"></param>
        ''' <param name="month"></param>
        ''' <returns></returns>
        Public Function GetHolidaysByDate(ByVal year As Integer, ByVal month As Integer) As String
            Log.WarnFormat("AssemblyController начали выполнение GetHolidaysByDate")
            Dim result As String
            Dim calendarManager As WorkCalendarManager = New WorkCalendarManager(Settings.Instance.AConnectedFMRoot)
            ' A year the work calendar does not know gives the empty JSON array "[]"; otherwise
            ' that month's holidays are serialized as they are.
            Dim index As Int32 = calendarManager.GetCalendarIndexByYear(year)
            If index = (-1) Then
                result = "[]"
            Else
                Log.WarnFormat("AssemblyController закончили выполнение GetHolidaysByDate")
                result = JsonConvert.SerializeObject(calendarManager.Years(index).GetHolidaysInMonth(month))
            End If
            Return result
        End Function

        ''' <summary>
        ''' Метод для печати пакетов бюллетеней или уведомлений в группе Собрание кредиторов
        ''' </summary>
        ''' <param name="value"></param>
        Public Sub SendAssemblyStatistics(ByVal value As Boolean)
            Dim mainController As MainMenuController = CType(GARTAROBaseController.Instance, MainMenuController)
            ' True sends the bulletin statistic, False the notification statistic; developers
            ' meetings and qualifying worker meetings each send one more event on top.
            If value Then
                mainController.SendDatamartStatistic(DMStatisticSections.Bulletin)
            Else
                mainController.SendDatamartStatistic(DMStatisticSections.Notification)
            End If
            If Me.AssemblyType = AssemblyType.DevelopersAssembly Then
                mainController.SendDatamartStatistic(DMStatisticSections.NotificationWork)
            End If

            If Me.AssemblyType = AssemblyType.WorkerAssembly Then
                Dim tmpManProc As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(GARTAROState.ManProcId)

                If tmpManProc.ManagerProcedure.Count > 0 Then
                    Dim row As ManagerProcedureDS.ManagerProcedureRow = tmpManProc.ManagerProcedure(0)
                    'проведение собрания кредиторов по текущей процедуре
                    If {DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeptorMonitoring),
                        DBCommon.GetGuid(DBCommon.ManagerProcedureType.Deptor_Bankrot),
                        DBCommon.GetGuid(DBCommon.ManagerProcedureType.NoReestrTrebovania),
                        DBCommon.GetGuid(DBCommon.ManagerProcedureType.ReallyCrediting)
                       }.Contains(row.procedure_id) Then
                        ' The worker-meeting statistic goes out only when the row's procedure_id
                        ' is one of the four listed types.
                        mainController.SendDatamartStatistic(DMStatisticSections.AssemblyWorker)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Создание папки после подтверждения пользователя
        ''' </summary>
        Public Function CreateFolderIfConfirmed(ByVal pathToFolder As String) As Boolean
            Dim result As Boolean
            ' Returns whether the folder exists after the attempt: a failed CreateDirectory is
            ' shown and logged, and the result is then False unless the folder exists anyway;
            ' declining the prompt returns False.
            If Alert.OkCancel(Nothing, String.Format("Папки с названием {0} не существует. Создать и продолжить?", Path.GetFileName(pathToFolder))) Then
                Try
                    Directory.CreateDirectory(pathToFolder)
                Catch ex As Exception
                    Dim message = String.Format("Не удалось создать путь {0}", pathToFolder)
                    Alert.ErrorMessage(Nothing, ex)
                    LogForm.Error(message, ex)
                End Try
                result = Directory.Exists(pathToFolder)
            Else
                result = False
            End If
            Return result
        End Function

        ''' <summary>
        ''' Counts the files in the folder whose full path contains filename as a substring and
        ''' returns the count as text, used for a "(n)" suffix. Example: "Notice.pdf" and
        ''' "Notice(1).pdf" with filename "Notice" give "2".
        ''' </summary>
        Private Function ReturnContainFilesName(ByRef pathToFile As String, ByRef filename As String) As String
            Dim collectAllNewFiles As List(Of String) = New List(Of String)()
            Dim allFilesUnderPath As String() = Directory.GetFiles(pathToFile)
            For index As Integer = 0 To allFilesUnderPath.Length - 1
                If allFilesUnderPath(index).Contains(filename) Then
                    collectAllNewFiles.Add(allFilesUnderPath(index))
                End If
            Next
            Return collectAllNewFiles.Count.ToString()
        End Function

        ''' <summary>
        ''' Пакетная печать конвертов по бюллетеням или уведомлениям  собрания кредиторов
        ''' </summary>
        ''' <param name="arrayDocument"></param>
        Public Sub PrintEnvelopes(ByVal arrayDocument As String)

            Dim dataArray As PrintMemberInfo() = JsonConvert.DeserializeObject(Of PrintMemberInfo())(arrayDocument)

            ' A JSON null deserializes to Nothing, and then no envelopes are built or previewed.
            If dataArray IsNot Nothing Then
                ' Sender name: the debtor's short name when envelopes are set to EFRSB or
                ' Russian_post, otherwise the full debtor name.
                Dim namesender As String = IIf(Settings.Instance.EnvelopeFrom = Settings.EnvelopeFromEnum.EFRSB OrElse
                                           Settings.Instance.EnvelopeFrom = Settings.EnvelopeFromEnum.Russian_post,
                                           GARTAROState.DebtorShortName, GARTAROState.DebtorName).ToString()

                Dim envelopes As New List(Of GALRIRIX.PrintEnvelope.Data)

                For Each rowType As PrintMemberInfo In dataArray
                    ' Representatives are looked up in AssemblyRepresentativeBO, committee members
                    ' are printed from the name and address in the JSON, every other type is
                    ' looked up as a contact; ids that are not found are skipped without notice.
                    Select Case rowType.TypeName
                        Case "представитель"
                            Dim rr As AssemblyRepresentativeDS.AssemblyRepresentativeRow
                            rr = AssemblyRepresentativeBO.GetByID(rowType.Id).AssemblyRepresentative.FirstOrDefault()
                            If Not rr Is Nothing Then
                                envelopes.Add(EnvelopeBuilder.CreateRepresentativeEnvelope(GartaroState.Manager_ID, GARTAROState.ProcedureID, namesender, rr, AddressKind.DefaultAddress, GARTAROState.DebtorID))
                            End If
                        Case "Комитет кредиторов"
                            envelopes.Add(EnvelopeBuilder.CreateTextEnvelope(GartaroState.Manager_ID, GARTAROState.ProcedureID, namesender, rowType.FullName, rowType.Address, AddressKind.DefaultAddress, GARTAROState.DebtorID))
                        Case Else
                            Dim cr As ContactDS.ContactRow
                            cr = ContactBO.GetById(rowType.Id, Nothing).Contact.FirstOrDefault()
                            If Not cr Is Nothing Then
                                envelopes.Add(EnvelopeBuilder.CreateContactEnvelope(GartaroState.Manager_ID, GARTAROState.ProcedureID, namesender, cr, AddressKind.DefaultAddress, GARTAROState.DebtorID))
                            End If
                    End Select

                Next
                PrintEnvelope.ShowPrintPreview(GARTAROState.MainForm, envelopes.ToArray)
            End If

        End Sub

        ''' <summary>
        ''' Выпуск сообщений о проведении собраний
        ''' </summary>
        Public Sub SendEfrsbMessage()
            Dim al As AssemblyAdapter = CurrentState.AssemblySourceCache
            ' Dispatch uses the cached adapter's own Type, not the controller's AssemblyType;
            ' CreditorAssembly, BuilderAssembly and any other type share the generic message.
            If al.Type = AssemblyType.CommitteeCreditor Then
                Efir.CommAssemblyMessage(al, GartaroState.Manager_ID, GARTAROState.ProcedureID, GARTAROState.DebtorID, GARTAROState.MainForm, Nothing)
            ElseIf al.Type = AssemblyType.WorkerAssembly Then
                Efir.WorkerAssemblyMessage(al, GartaroState.Manager_ID, GARTAROState.ProcedureID, GARTAROState.DebtorID, GARTAROState.MainForm)
            ElseIf al.Type = AssemblyType.DevelopersAssembly Then
                Efir.BuilderAssemblyMessage(al, GartaroState.Manager_ID, GARTAROState.ProcedureID, GARTAROState.DebtorID, GARTAROState.MainForm, Nothing)
            Else
                Efir.AssemblyMessage(al, GartaroState.Manager_ID, GARTAROState.ProcedureID, GARTAROState.DebtorID, GARTAROState.MainForm, Nothing)
            End If
        End Sub

        ''' <summary>
        ''' Выпуск сообщений о результатах собраний
        ''' </summary>
        Public Sub SendEfrsbResultMessage()
            Dim al As AssemblyAdapter = CurrentState.AssemblySourceCache
            If al.Type = AssemblyType.CommitteeCreditor Then
                ' Result messages need the meeting to be Done or Incomplete; otherwise the user is
                ' told so and nothing is sent. Not binds tighter than And, so this reads (Not
                ' Done) And (Not Incomplete), with both sides evaluated.
                If (Not al.Done And Not al.Incomplete) Then
                    Alert.Info(GARTAROState.MainForm, _
                               "Для подачи данного сообщения на ЕФРСБ необходимо, чтобы текущее заседание комитета кредиторов имело статуc ""Проведено"" или ""Не состоялось""")
                Else
                    Efir.CommAssemblyResultMessage(al, GartaroState.Manager_ID, GARTAROState.ProcedureID, GARTAROState.DebtorID, GARTAROState.MainForm)
                End If
            ElseIf al.Type = AssemblyType.WorkerAssembly Then
                If (Not al.Done And Not al.Incomplete) Then
                    Alert.Info(GARTAROState.MainForm, _
                               "Для подачи данного сообщения на ЕФРСБ необходимо, чтобы текущее собрание имело статуc ""Проведено"" или ""Не состоялось""")
                Else
                    Efir.WorkerAssemblyResultMessage(al, GartaroState.Manager_ID, GARTAROState.ProcedureID, GARTAROState.DebtorID, GARTAROState.MainForm)
                End If
            ElseIf al.Type = AssemblyType.DevelopersAssembly Then
                If (Not al.Done And Not al.Incomplete) Then
                    Alert.Info(GARTAROState.MainForm, _
                               "Для подачи данного сообщения на ЕФРСБ необходимо, чтобы текущее собрание имело статуc ""Проведено"" или ""Не состоялось""")
                Else
                    Efir.BuilderAssemblyResultMessage(al, GartaroState.Manager_ID, GARTAROState.ProcedureID, GARTAROState.DebtorID, GARTAROState.MainForm)
                End If
            Else
                If (Not al.Done And Not al.Incomplete) Then
                    Alert.Info(GARTAROState.MainForm, _
                               "Для подачи данного сообщения на ЕФРСБ необходимо, чтобы текущее собрание имело статуc ""Проведено"" или ""Не состоялось""")
                Else
                    Efir.AssemlbyResultMessage(al, GartaroState.Manager_ID, GARTAROState.ProcedureID, GARTAROState.DebtorID, GARTAROState.MainForm, Nothing)
                End If
            End If
        End Sub



        ''' <summary>
        ''' Публикация сообщения о собрании в газете
        ''' </summary>
        Public Sub PublishAssemblyNotice()
            Dim templateId As Guid = Guid.Empty
            Dim typeDocumentId As Guid = Guid.Empty

            Dim manProcData As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(GARTAROState.ManProcId)
            Dim idProc As Guid = GARTAROState.ProcedureID
            If manProcData.ManagerProcedure.Count > 0 AndAlso Not manProcData.ManagerProcedure(0).Isp_parent_idNull Then
                idProc = manProcData.ManagerProcedure(0).p_parent_id
            End If

            Dim al As AssemblyAdapter = CurrentState.AssemblySourceCache
            Dim typeDocument As ActionDocumentDS

            ' Template depends on procedure type and the absentee flag; types outside these five
            ' cases leave templateId empty.
            Select Case idProc
                Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.Deptor_Bankrot),
                     DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsenceControl)
                    If al.IsAbsentee Then
                        templateId = New Guid("00002916-0000-0000-0000-000000000000")
                    Else
                        templateId = New Guid("00002915-0000-0000-0000-000000000000")
                    End If
                Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.Creditor_Bankrot),
                     DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeptorMonitoring)
                    If al.IsAbsentee Then
                        templateId = New Guid("00002914-0000-0000-0000-000000000000")
                    Else
                        templateId = New Guid("00002913-0000-0000-0000-000000000000")
                    End If
                Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.ReturnDeptorProty),
                     DBCommon.GetGuid(DBCommon.ManagerProcedureType.ReallyCrediting)
                    If al.IsAbsentee Then
                        templateId = New Guid("0000291A-0000-0000-0000-000000000000")
                    Else
                        templateId = New Guid("00002919-0000-0000-0000-000000000000")
                    End If
                Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.Gipoteka),
                     DBCommon.GetGuid(DBCommon.ManagerProcedureType.NoReestrTrebovania)
                    If al.IsAbsentee Then
                        templateId = New Guid("00002918-0000-0000-0000-000000000000")
                    Else
                        templateId = New Guid("00002917-0000-0000-0000-000000000000")
                    End If
                Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.ReturnStolen)
                    If al.IsAbsentee Then
                        templateId = New Guid("0000291c-0000-0000-0000-000000000000")
                    Else
                        templateId = New Guid("0000291b-0000-0000-0000-000000000000")
                    End If
            End Select

            typeDocument = ActionDocumentBO.GetByDocumentAndProcedure(GARTAROState.ProcedureID, templateId)
            ' No action document, including the empty-template case, means this publication is not
            ' available for the procedure: a message names the procedure and, for four parent
            ' types, a label, and the method returns. ManagerProcedure(0) is assumed to exist
            ' here.
            If typeDocument.ActionDocument.Count = 0 Then
                Dim message As String = String.Empty
                Select Case If(manProcData.ManagerProcedure(0).Isp_parent_idNull, Guid.Empty, manProcData.ManagerProcedure(0).p_parent_id)
                    Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.ReturnDeptorProty)
                        message = "ОДс - старая редакция"
                    Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsenceControl)
                        message = "КПс - старая редакция"
                    Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.Creditor_Bankrot)
                        message = "Нс - старая редакция"
                    Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.Gipoteka)
                        message = "ВУс - старая редакция"
                End Select
                Alert.Info(Nothing, String.Format("Не найден документ, связанный с публикацией сообщения в Коммерсант.{0}{0}Процедура: {1}{0}На основе процедуры: {2}{0}{0}Публикация на Коммерсант не поддерживается для процедур в 'старой' редакции ЗоБа", vbCrLf, manProcData.ManagerProcedure(0).p_name, message))
                Return
            End If

            typeDocumentId = typeDocument.ActionDocument(0).action_id

            If templateId <> Guid.Empty Then
                Dim docsdata As DocumentGroupValuesDS.DocumentGroupValuesRow = DocumentGroupValuesBO.GetByDocumentIdAndActionID(templateId, typeDocumentId).DocumentGroupValues(0)
                ' Same date and id sync as in OpenDocumentForAssembly, and likewise left in place
                ' after the dialog closes.
                If GetCurrentAssemblyDate(Me.AssemblyType) <> al.AssemblyDate Then
                    ManagerProcedureBO.SetCurrentAssemblyDate(GartaroState.Manager_ID, GARTAROState.ProcedureID, GARTAROState.DebtorID, al.AssemblyDate, False)
                    ManagerProcedureBO.SetCurrentAssemblyIdByType(GartaroState.Manager_ID, GARTAROState.ProcedureID, GARTAROState.DebtorID, al.AssemblyID, AssemblyType)
                End If

                Dim dialogform As Form = CType(View, Form)
                ' No recipient callback is passed, so the form opens without preset recipients.
                Dim documentForm As New DocumentGenerationForm(GARTAROState.ManProcId, docsdata.action_id, docsdata.document_id, dialogform, True, Nothing, Nothing, "")
                documentForm.ShowDialog(CType(View, Form))
            End If
        End Sub

        ''' <summary>
        ''' Формирует список участников для уведомлений по выбранным получателям
        ''' </summary>
        ''' <param name="printMembersJson">json-массив получателей</param>
        Public Function BuildMeetingParticipants(ByVal printMembersJson As String) As List(Of ModelMeetingParticipantForMeetingNotification)
            Dim printMembers As PrintMemberInfo() = JsonConvert.DeserializeObject(Of PrintMemberInfo())(printMembersJson)
            ' Only these seven recipient types become participants; committee members and unknown
            ' types are dropped.
            Dim memberIds As IEnumerable(Of Guid) = printMembers.Where(Function(m) m.TypeName = "кредитор" OrElse m.TypeName = "СРО" OrElse m.TypeName = "Росреестр" OrElse
                                                                                   m.TypeName = "представитель" OrElse m.TypeName = "иной" OrElse m.TypeName = "суд" OrElse
                                                                                   m.TypeName = "должник").Select(Function(m) m.Id)
            Dim participants As New List(Of ModelMeetingParticipantForMeetingNotification)

            For Each memberId As Guid In memberIds
                ' Each id is first tried as a meeting representative; a hit becomes a voting,
                ' non-court participant with the representative's name and address, and the
                ' contact path is skipped.
                Dim representativeData As AssemblyRepresentativeDS = AssemblyRepresentativeBO.GetByID(memberId)
                If representativeData.AssemblyRepresentative.Count > 0 Then
                    Dim representativeRow As AssemblyRepresentativeDS.AssemblyRepresentativeRow = representativeData.AssemblyRepresentative(0)
                    Dim representativeModel As New ModelMeetingParticipantForMeetingNotification
                    representativeModel.наименованиеКредитора = representativeRow.name
                    representativeModel.адресКредитора = representativeRow.address
                    representativeModel.являетсяСудом = False
                    representativeModel.имеетПравоГолоса = True
                    representativeModel.судьяИмя = String.Empty
                    participants.Add(representativeModel)
                Else
                    Dim contactData As ContactDS = ContactBO.GetById(memberId, Nothing)
                    Dim notRegistered As List(Of AssemblyParticipant) = New List(Of AssemblyParticipant)
                    Dim hasPawnQuestions As Boolean = False
                    ' Loaded again for every member: the procedure row and, if it points to a
                    ' current meeting, that meeting's not-registered participant list and its
                    ' ЕстьВопросыДляЗалоговыхКредиторов result.
                    Dim procedureRow As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureBO.GetByManProcId(GARTAROState.ManProcId).ManagerProcedure(0)
                    If Not procedureRow.Isassembly_idNull Then
                        If Not procedureRow.assembly_id.Equals(Guid.Empty) Then
                            Dim currentAdapter As New AssemblyAdapter(procedureRow.assembly_id)
                            notRegistered = currentAdapter.AssemblyParticipantNotRegisteredList
                            hasPawnQuestions = currentAdapter.ЕстьВопросыДляЗалоговыхКредиторов()
                        End If
                    End If

                    If contactData.Contact.Count > 0 Then
                        Dim participantName As String = String.Empty
                        Dim contactRow As ContactDS.ContactRow = contactData.Contact(0)
                        Dim debtorRow As DeptorDS.DeptorRow = DeptorBO.GetById(GARTAROState.DebtorID).Deptor(0)
                        ' Natural persons get their full name; others get the short name, or
                        ' lastname when the short name is empty.
                        If contactRow.type_id = DBCommon.GetGuid(DBCommon.ContactType.Physical) Then
                            participantName = ContactBO.GetFullName(contactRow)
                        Else
                            participantName = If(String.IsNullOrEmpty(contactRow.shortname), contactRow.lastname, contactRow.shortname)
                        End If

                        Dim participantAddress As String = String.Empty
                        ' For the debtor themself (a natural-person contact whose full name with
                        ' double spaces collapsed and INN match the debtor's) the address from
                        ' GetContactAddress comes first and the postal address is the fallback;
                        ' everyone else gets the postal address first.
                        If contactRow.ContactTypeName = "Физическое лицо" AndAlso DeptorBO.IsPhysical(debtorRow) AndAlso
                            contactRow.ContactFullName.Replace("  ", " ") = debtorRow.fullname AndAlso contactRow.inn = debtorRow.inn Then
                            participantAddress = ContactBO.GetContactAddress(memberId)
                            If participantAddress = String.Empty Then
                                participantAddress = ContactBO.GetContactPostAddress(memberId)
                            End If
                        Else
                            participantAddress = ContactBO.GetContactPostAddress(memberId)
                            If participantAddress = String.Empty Then
                                participantAddress = ContactBO.GetContactAddress(memberId)
                            End If
                        End If

                        Dim isCourt As Boolean = False
                        Dim judgeName As String = String.Empty
                        Dim canVote As Boolean
                        Dim participant As ModelMeetingParticipantForMeetingNotification
                        ' A court counts as the procedure's court only when its full name equals
                        ' that of the procedure's contact; only then is the judge name copied, if
                        ' present.
                        If contactRow.ContactTypeName = "Суд" Then
                            Dim courtName As String = ContactBO.GetById(procedureRow.contact_id, Nothing).Contact(0).ContactFullName
                            isCourt = CBool(IIf(contactRow.ContactFullName.Equals(courtName), True, False))
                            If isCourt AndAlso Not procedureRow.Isjudge_nameNull Then
                                judgeName = procedureRow.judge_name
                            End If
                        End If

                        ' Natural persons: the debtor themself never votes, anyone else starts
                        ' with a vote that the not-registered list may take away below.
                        canVote = False
                        If contactRow.ContactTypeName = "Физическое лицо" AndAlso DeptorBO.IsPhysical(debtorRow) Then
                            Dim debtorName As String = DeptorBO.GetDeptorName(GARTAROState.DebtorID, Nothing, Nothing)
                            Dim debtorInn As String = debtorRow.inn
                            If contactRow.ContactFullName.Replace("  ", " ") = debtorName AndAlso contactRow.inn = debtorInn Then
                                canVote = False
                            Else
                                canVote = True
                            End If
                            ' With a not-registered list, a participant missing from it loses the
                            ' vote. For the ReturnStolen parent type the vote stays only with no
                            ' claim, no pledge claim and no VoteNotAllClaims, or when CanVote is
                            ' set; otherwise a positive claim, CanVote or pledge questions keep
                            ' it. Example: ClaimSum 0, CanVote False, hasPawnQuestions True gives
                            ' True outside ReturnStolen.
                            If canVote AndAlso notRegistered.Count > 0 Then
                                Dim participantInfo As AssemblyParticipant = notRegistered.FirstOrDefault(Function(p) p.ID = contactRow.contact_id)
                                If participantInfo Is Nothing Then
                                    canVote = False
                                Else
                                    ' DefineParentId returning Guid.Empty means there is no
                                    ' parent, and the procedure itself decides which rule applies.
                                    Dim parentProcedureId As Guid = ManagerProcedureBO.DefineParentId(GARTAROState.ProcedureID)
                                    If parentProcedureId.Equals(Guid.Empty) Then
                                        parentProcedureId = GARTAROState.ProcedureID
                                    End If
                                    If parentProcedureId.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.ReturnStolen)) Then
                                        canVote = participantInfo.ClaimSum = 0 AndAlso participantInfo.ClaimPawnSum = 0 AndAlso Not participantInfo.VoteNotAllClaims OrElse participantInfo.CanVote
                                    Else
                                        canVote = participantInfo.ClaimSum > 0 OrElse participantInfo.CanVote OrElse hasPawnQuestions
                                    End If
                                End If
                            End If
                        Else
                            ' The Rosreestr contact is recognised by rosreestr_id when the
                            ' procedure has one, otherwise by "росреестр" in the lower-cased name.
                            ' SRO, court and Rosreestr contacts never vote; the others go through
                            ' the same narrowing as above.
                            Dim isRosreestr As Boolean
                            If procedureRow.Isrosreestr_idNull Then
                                isRosreestr = contactRow.ContactFullName.ToLower().IndexOf("росреестр") > -1
                            Else
                                isRosreestr = contactRow.contact_id.Equals(procedureRow.rosreestr_id)
                            End If
                            canVote = CBool(IIf(contactRow.ContactTypeName = "Саморегулируемая организация" OrElse contactRow.ContactTypeName = "Суд" OrElse isRosreestr, False, True))
                            If canVote AndAlso notRegistered.Count > 0 Then
                                Dim participantInfo As AssemblyParticipant = notRegistered.FirstOrDefault(Function(p) p.ID = contactRow.contact_id)
                                If participantInfo Is Nothing Then
                                    canVote = False
                                Else
                                    Dim parentProcedureId As Guid = ManagerProcedureBO.DefineParentId(GARTAROState.ProcedureID)
                                    If parentProcedureId.Equals(Guid.Empty) Then
                                        parentProcedureId = GARTAROState.ProcedureID
                                    End If
                                    If parentProcedureId.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.ReturnStolen)) Then
                                        canVote = participantInfo.ClaimSum = 0 AndAlso participantInfo.ClaimPawnSum = 0 AndAlso Not participantInfo.VoteNotAllClaims OrElse participantInfo.CanVote
                                    Else
                                        canVote = participantInfo.ClaimSum > 0 OrElse participantInfo.CanVote OrElse hasPawnQuestions
                                    End If
                                End If
                            End If
                        End If

                        participant = New ModelMeetingParticipantForMeetingNotification
                        participant.наименованиеКредитора = participantName
                        participant.адресКредитора = participantAddress
                        participant.являетсяСудом = isCourt
                        participant.имеетПравоГолоса = canVote
                        participant.судьяИмя = judgeName
                        participants.Add(participant)
                    End If
                End If
            Next

            Return participants
        End Function

        ''' <summary>
        ''' Данные для страницы уведомления: выбранные получатели и флаги её модели (пакетно, подпись АУ)
        ''' </summary>
        Public Function GetMeetingMembersJson(ByVal participants As List(Of ModelMeetingParticipantForMeetingNotification), ByVal package As Boolean, ByVal addSignature As Boolean) As String
            ' The anonymous object's Russian property names become the JSON keys, so they must
            ' stay in step with whatever reads this JSON.
            Return JsonConvert.SerializeObject(New With {.выбранныеКредиторы = participants, .генерироватьПакетно = package, .добавитьПодписьАУ = addSignature})
        End Function

        ''' <summary>
        ''' Сохранение уведомления в формате Word
        ''' </summary>
        Public Sub GenerateNotificationDocument(ByVal html As String, ByVal fileName As String, ByVal model As ModelForGenerateNotification,
                                                ByVal participants As List(Of ModelMeetingParticipantForMeetingNotification),
                                                Optional ByRef askToRegister As Boolean = True)
            Dim debtorRow As DeptorDS.DeptorRow = DeptorBO.GetById(GARTAROState.DebtorID).Deptor(0)
            ' The meeting files folder is ensured first; the final .doc path is built from it.
            Dim filesFolder As String = GetOrCreateFilesFolder()
            Dim filePath As String = Path.Combine(filesFolder, fileName)
            Dim documentPath As String = Path.Combine(filesFolder, filePath)
            Dim tempPath As String = Path.Combine(Path.GetTempPath(), filePath)
            Try
                Progress.ShowMessage(String.Format("Путь до сохраненных файлов:" & vbCrLf & "{0}", tempPath))
                Progress.ShowMessage(String.Format("Создаем временный файл" & vbCrLf & "{0}", String.Format("{0}.html", filePath)))
                ' The HTML, with the manager's signature put in, is written to a temporary .html
                ' file; a write failure is only logged at debug level and the method carries on.
                Dim writer As New StreamWriter(tempPath & ".html")
                Try
                    LogForm.DebugFormat("Начинаю запись в файл {0}", tempPath & ".html")
                    writer.Write(InsertManagerSignature(110, 110, html))
                    writer.Dispose()
                Catch writeException As Exception
                    LogForm.DebugFormat("Не удалось записать данныe в файл {0} {1}", tempPath & ".html", writeException.Message)
                End Try

                ' Unless HTML output is configured, ComBO.HtmlToWord converts the temporary file;
                ' with AGenerateDocsInHtml the HTML is moved to the target path with a .doc
                ' extension.
                If Not Settings.Instance.AGenerateDocsInHtml Then
                    ComBO.HtmlToWord(tempPath & ".html", False)
                Else
                    File.Move(tempPath & ".html", documentPath & ".doc")
                End If

                ' The temporary .html is deleted if it is still there after the conversion or
                ' move.
                If File.Exists(tempPath & ".html") Then
                    Progress.ShowMessage("Удаляем временные файлы..")
                    File.Delete(tempPath & ".html")
                End If

                ' Registration as outgoing mail: when askToRegister is True the user is asked,
                ' provided model.добавитьВДелопроизводство is set; with it False the records are
                ' made without asking. Either way registration needs at least one participant.
                If askToRegister Then
                    If model.добавитьВДелопроизводство AndAlso Alert.YesNo(Nothing, "Перенести выбранные документы в реестр исходящей корреспонденции?") AndAlso participants.Count > 0 Then
                        RegisterMailOutRecords(participants, fileName)
                    End If
                ElseIf model.добавитьВДелопроизводство AndAlso participants.Count > 0 Then
                    RegisterMailOutRecords(participants, fileName)
                End If

                ' The .doc is opened in Word and progress is closed only on success; errors are
                ' shown through Progress and logged with the document path.
                ComBO.OpenWordDocument(documentPath & ".doc", False, False, False, False, False, "")
                Progress.CloseP()
            Catch ex As Exception
                Progress.ShowMessage(String.Format("Произошла ошибка при сохранении {0}", documentPath.ToString()))
                LogForm.Error(String.Format("Произошла ошибка при сохранении {0}", documentPath.ToString()), ex)
            End Try
        End Sub

        ''' <summary>
        ''' Сохранение уведомления в формате PDF
        ''' </summary>
        Public Sub GenerateNotificationPdf(ByVal html As String, ByVal fileName As String, ByVal model As ModelForGenerateNotificationInPDF,
                                           ByVal participants As List(Of ModelMeetingParticipantForMeetingNotification),
                                           Optional ByRef askToRegister As Boolean = True, Optional ByRef registerConfirmed As Boolean = True)
            Dim debtorRow As DeptorDS.DeptorRow = DeptorBO.GetById(GARTAROState.DebtorID).Deptor(0)
            Dim folderPath As String = model.путьДоФХ
            Dim documentName As String = fileName
            Dim documentPath As String = Path.Combine(folderPath, documentName)
            Dim tempPath As String = Path.Combine(Path.GetTempPath(), documentName)
            Try
                Progress.ShowMessage(String.Format("Путь до сохраненных файлов:" & vbCrLf & "{0}", tempPath))
                Dim writer As StreamWriter
                ' A .doc of the same name still in the temp folder adds a "(n)" suffix to the
                ' temporary name, where n counts files in the target folder containing that name.
                ' Example: two matching files turn "Notice" into "Notice(2)".
                If File.Exists(tempPath & ".doc") Then
                    Dim suffix As String = String.Format("({0})", ReturnContainFilesName(folderPath, documentName))
                    documentName &= suffix
                    tempPath = Path.Combine(Path.GetTempPath(), documentName)
                End If
                Progress.ShowMessage(String.Format("Создаем временный файл" & vbCrLf & "{0}", String.Format("{0}.html", fileName)))
                writer = New StreamWriter(tempPath & ".html")
                Try
                    LogForm.DebugFormat("Начинаю запись в файл {0}", tempPath & ".html")
                    writer.Write(InsertManagerSignature(110, 110, html))
                    writer.Dispose()
                Catch writeException As Exception
                    LogForm.DebugFormat("Не удалось записать данныe в файл {0} {1}", tempPath & ".html", writeException.Message)
                End Try

                ' The Word file is produced in the temp folder; only the PDF is written to
                ' model.путьДоФХ by ComBO.TryConvertDocToPdf, and the temporary .doc is deleted
                ' after that.
                If Not Settings.Instance.AGenerateDocsInHtml Then
                    ComBO.HtmlToWord(tempPath & ".html", False)
                Else
                    File.Move(tempPath & ".html", tempPath & ".doc")
                End If

                If File.Exists(tempPath & ".html") Then
                    Progress.ShowMessage("Удаляем временные файлы..")
                    File.Delete(tempPath & ".html")
                End If

                Progress.ShowMessage(String.Format("Создаем PDF файл" & vbCrLf & "{0}", Path.GetFileNameWithoutExtension(documentPath) & ".pdf"))
                ComBO.TryConvertDocToPdf(tempPath & ".doc", documentPath & ".pdf")

                If File.Exists(tempPath & ".doc") Then
                    Progress.ShowMessage("Удаляем временные файлы..")
                    File.Delete(tempPath & ".doc")
                End If

                ' askToRegister and registerConfirmed are ByRef so a batch asks only once: the
                ' first file asks, records a refusal in registerConfirmed and clears
                ' askToRegister; later files register silently only if the first answer was Yes.
                ' Records use the original fileName, not the suffixed name.
                If askToRegister Then
                    If model.добавитьВДелопроизводство Then
                        If Alert.YesNo(Nothing, "Перенести выбранные документы в реестр исходящей корреспонденции?") Then
                            If participants.Count > 0 Then
                                RegisterMailOutRecords(participants, fileName)
                            End If
                        Else
                            registerConfirmed = False
                        End If
                        askToRegister = False
                    End If
                ElseIf model.добавитьВДелопроизводство Then
                    If registerConfirmed AndAlso participants.Count > 0 Then
                        RegisterMailOutRecords(participants, fileName)
                    End If
                End If

                Progress.CloseP()
                ' Process.Start on a folder path opens that folder in the shell.
                If model.открытьПапкуПослеСохранения Then
                    Process.Start(model.путьДоФХ)
                End If
            Catch ex As Exception
                Progress.ShowMessage(String.Format("Произошла ошибка при сохранении {0}", documentPath.ToString()))
                LogForm.Error(String.Format("Произошла ошибка при сохранении {0}", documentPath.ToString()), ex)
            End Try
        End Sub

        ''' <summary>
        ''' Сохранение уведомлений отдельными PDF-файлами
        ''' </summary>
        Public Sub SaveNotificationsAsPdfFiles(ByVal namesJson As String, ByVal htmlJson As String, ByVal model As ModelForGenerateNotificationInPDF,
                                               ByVal participants As List(Of ModelMeetingParticipantForMeetingNotification))
            Dim fileNames As List(Of String) = JsonConvert.DeserializeObject(Of List(Of String))(namesJson)
            Dim documents As List(Of String) = JsonConvert.DeserializeObject(Of List(Of String))(htmlJson)
            Dim index As Integer = 0
            Dim askToRegister As Boolean = True
            Dim registerConfirmed As Boolean = True
            Progress.ShowMessage("Сохраняем документы отдельными файлами")
            ' Names, HTML documents and participants are matched by index, so all three must be in
            ' the same order and have at least as many entries as documents; quotes are stripped
            ' from each name. Each file registers only its own participant, and the shared flags
            ' make the registration prompt appear once.
            For Each documentHtml As String In documents
                Dim documentName As String = fileNames(index).Replace("""", "")
                Dim singleParticipant As New List(Of ModelMeetingParticipantForMeetingNotification)
                singleParticipant.Add(participants(index))
                GenerateNotificationPdf(documentHtml, documentName, model, singleParticipant, askToRegister, registerConfirmed)
                index += 1
            Next
        End Sub

        ''' <summary>
        ''' Сохранение уведомлений отдельными Word-файлами
        ''' </summary>
        Public Sub SaveNotificationsAsWordFiles(ByVal namesJson As String, ByVal htmlJson As String, ByVal model As ModelForGenerateNotification,
                                                ByVal participants As List(Of ModelMeetingParticipantForMeetingNotification))
            Dim fileNames As List(Of String) = JsonConvert.DeserializeObject(Of List(Of String))(namesJson)
            Dim documents As List(Of String) = JsonConvert.DeserializeObject(Of List(Of String))(htmlJson)
            Dim index As Integer = 0
            Progress.ShowMessage("Сохраняем документы отдельными файлами")
            Dim askToRegister As Boolean = True
            ' Same per-index pairing as the PDF variant: each HTML document is saved with the name
            ' and the single participant at the same position.
            For Each documentHtml As String In documents
                Dim documentName As String = fileNames(index).Replace("""", "")
                Dim singleParticipant As New List(Of ModelMeetingParticipantForMeetingNotification)
                singleParticipant.Add(participants(index))
                GenerateNotificationDocument(documentHtml, documentName, model, singleParticipant, askToRegister)
                index += 1
            Next
        End Sub

        ''' <summary>
        ''' Создание записей в реестре исходящей корреспонденции
        ''' </summary>
        Public Sub RegisterMailOutRecords(ByVal participants As List(Of ModelMeetingParticipantForMeetingNotification), ByVal documentName As String)
            For Each participant As ModelMeetingParticipantForMeetingNotification In participants
                ' One outgoing-mail row per participant, each numbered with the next mail number
                ' for the procedure fetched just before it is created.
                Dim mailNumber As String = MailOutBO.GetNextMailNumber(GARTAROState.ManProcId, Nothing)
                Dim absenteeTitle As String = "Уведомление о собрании кредиторов (заочное собрание)"
                Dim mailOutData As New MailOutDS()
                Dim mailOutRow As MailOutDS.MailOutRow = MailOutBO.NewMailOutRow(mailOutData)
                mailOutRow.mail_id = Guid.NewGuid()
                mailOutRow.manproc_id = GARTAROState.ManProcId
                mailOutRow.is_list = False
                mailOutRow.send_date = DateTime.Now
                mailOutRow.mail_number = mailNumber
                mailOutRow.sender = participant.наименованиеКредитора
                mailOutRow.sender_address = participant.адресКредитора
                ' Envelope type comes from settings and the request type is stored as the text "0"
                ' for every record.
                mailOutRow.type_envelope = Settings.Instance.AMailRegistryTypeEnvelope
                mailOutRow.type_request = CStr(0)
                Dim title As String = documentName
                ' Title rule: a name starting with the absentee notice title is stored as that
                ' title alone; other names are cut at the first "(" when it is not the first
                ' character. Example: "Notice (Ivanov)" becomes "Notice " with its trailing space,
                ' while "(x) Notice" is kept as is.
                If documentName.StartsWith("Уведомление о собрании кредиторов (заочное собрание)") Then
                    title = absenteeTitle
                Else
                    Dim bracketIndex As Integer = documentName.IndexOf("(")
                    Dim tailLength As Integer = 0
                    If bracketIndex > 0 Then
                        tailLength = documentName.Length - bracketIndex
                    End If
                    If bracketIndex > 0 AndAlso tailLength > 0 Then
                        title = documentName.Remove(bracketIndex, tailLength)
                    End If
                End If
                mailOutRow.document_name = title
                mailOutData.MailOut.AddMailOutRow(mailOutRow)
                ' Create is called once per participant with a data set holding just that one row.
                MailOutBO.Create(mailOutData)
                Progress.ShowMessage(String.Format("Создали запись в делопроизводстве для кредитора " & vbCrLf & "{0}", participant.наименованиеКредитора))
            Next
        End Sub

        ''' <summary>
        ''' Вставляет изображение подписи управляющего в html документа
        ''' </summary>
        Private Function InsertManagerSignature(ByVal maxWidth As Integer, ByVal maxHeight As Integer, ByVal html As String) As String
            Dim result As String
            ' Two placeholders are recognised: a div with class manager-sign-img-container,
            ' matched case-insensitively and non-greedily up to the first closing div, and an img
            ' tag whose data-src is manager_sign.png.
            Dim containerRegex As New Regex("(<div class=""manager-sign-img-container"")(.*?)(</div>)", RegexOptions.IgnoreCase Or RegexOptions.Multiline)
            Dim imagePattern As String = "<img data-src='manager_sign.png'(.*?) />"
            Dim imageRegex As New Regex(imagePattern)
            ' Without either placeholder the HTML is returned untouched and no database or file
            ' work is done.
            If Not (containerRegex.IsMatch(html) OrElse imageRegex.IsMatch(html)) Then
                result = html
            Else
                Dim shapeId As Integer = 0
                Dim managerRow As ManagerDS.ManagerRow = ManagerBO.GetById(ManagerProcedureBO.GetByManProcId(GARTAROState.ManProcId).ManagerProcedure(0).manager_id).Manager(0)
                Dim filesFolderName As String = "_files"
                Dim imagesFolder As String = Path.Combine(Path.GetTempPath(), filesFolderName)
                Dim shapeTag As String = String.Empty
                ' The signature comes from the manager of the current procedure; with no stored
                ' sign_image the HTML is returned unchanged, placeholders included.
                If Not managerRow.Issign_imageNull Then
                    Using signStream As New MemoryStream(managerRow.sign_image)
                        Dim signImage As System.Drawing.Image = System.Drawing.Image.FromStream(signStream)
                        Dim imageSize As System.Drawing.Size
                        Dim titlePattern As String
                        Dim imagePath As String
                        Dim ratio As Double = 0
                        ' The image is scaled to fit within maxWidth by maxHeight (both callers
                        ' pass 110 and 110), then a VML shape tag referring to manager_sign.png is
                        ' built and its o:title attribute removed.
                        imageSize = GeneratorUtil.ProportionalScaleImage(signImage, maxWidth, maxHeight, ratio)
                        shapeTag = GeneratorUtil.CreateShapeTagById("manager_sign.png", imageSize.Width, imageSize.Height, CStr(shapeId), imagesFolder)
                        titlePattern = "o:title=""(.*?)"""
                        Dim titleRegex As New Regex(titlePattern)
                        shapeTag = titleRegex.Replace(shapeTag, String.Empty)
                        imagePath = Path.Combine(imagesFolder, "manager_sign.png")
                        ' The PNG is saved into a "_files" folder under the system temp directory,
                        ' the folder name the file-list links added below refer to.
                        Directory.CreateDirectory(imagesFolder)
                        signImage.Save(imagePath, ImageFormat.Png)
                    End Using
                Else
                    Return html
                End If

                ' Every container div is replaced by the shape; any remaining img placeholders
                ' become a line break followed by the shape.
                For Each signMatch As Match In containerRegex.Matches(html)
                    html = html.Replace(signMatch.Value, shapeTag)
                Next

                If imageRegex.Match(html).Success Then
                    html = Regex.Replace(html, imagePattern, "<br/>" & shapeTag)
                End If

                ' VML and Office namespaces are added to the html tag, and unless a filelist.xml
                ' link is already present, file-list and edit-data links plus a VML behaviour
                ' style are inserted before every style tag.
                html = Regex.Replace(html, "<html", "<html xmlns:v=""urn:schemas-microsoft-com:vml"" xmlns:o=""urn:schemas-microsoft-com:office:office""")
                If Not html.Contains("filelist.xml") AndAlso html.Contains("<style>") Then
                    Dim headLinks As String = "<link rel=""File-List"" href=""" & filesFolderName & "\filelist.xml"">"
                    headLinks = headLinks & "<link rel=""Edit-Time-Data"" href=""" & filesFolderName & "\editdata.mso"">"
                    headLinks &= "<!--[if !mso]><style>v\: * {behavior:url(#default#VML);}</style><![endif]-->"
                    html = Regex.Replace(html, "<style>", headLinks & "<style>")
                End If
                ' A manifest listing manager_sign.png is written into the images folder next to
                ' the saved PNG.
                GeneratorUtil.WriteImageManifest(New ArrayList(New String() {"manager_sign.png"}), Guid.Empty, imagesFolder, filesFolderName)
                result = html
            End If
            Return result
        End Function

        ''' <summary>
        ''' Возвращаем текущую дату собрания или собрания работников
        ''' </summary>
        ''' <returns></returns>
        Private Function GetCurrentAssemblyDate(ByVal assemblyKind As GALRIRIX.GARTARO.Data.BO.AssemblyType) As Date
            Log.WarnFormat("AssemblyController начали выполнение GetCurrentAssemblyDate")
            Dim manProcData As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(GARTAROState.ManProcId)
            Dim datePeetingAssembly As Date = Date.MinValue
            ' The general assembly_date wins whenever set; the builder date is used only when the
            ' general date is null and the kind is BuilderAssembly; otherwise Date.MinValue. Row 0
            ' of the procedure must exist.
            If (Not manProcData.ManagerProcedure(0).Isassembly_dateNull) Then
                datePeetingAssembly = manProcData.ManagerProcedure(0).assembly_date
            ElseIf (Not manProcData.ManagerProcedure(0).Isassembly_builder_dateNull And assemblyKind = AssemblyType.BuilderAssembly) Then
                datePeetingAssembly = manProcData.ManagerProcedure(0).assembly_builder_date
            End If
            Log.WarnFormat("AssemblyController закончили выполнение GetCurrentAssemblyDate")
            Return datePeetingAssembly
        End Function

        ''' <summary>
        ''' Возвращаем текущую дату собрания или собрания работников
        ''' </summary>
        ''' <returns></returns>
        Private Function GetCurrentAssemblyDate() As Date
            Log.WarnFormat("AssemblyController начали выполнение GetCurrentAssemblyDate")
            Dim manProcData As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(GARTAROState.ManProcId)
            Dim datePeetingAssembly As Date = Date.MinValue
            ' Unlike the overload above, the builder date, when set, overrides the general date
            ' for every kind; both null gives Date.MinValue.
            If (Not manProcData.ManagerProcedure(0).Isassembly_dateNull) Then
                datePeetingAssembly = manProcData.ManagerProcedure(0).assembly_date
            End If
            If (Not manProcData.ManagerProcedure(0).Isassembly_builder_dateNull) Then
                datePeetingAssembly = manProcData.ManagerProcedure(0).assembly_builder_date
            End If

            Log.WarnFormat("AssemblyController закончили выполнение GetCurrentAssemblyDate")
            Return datePeetingAssembly
        End Function

        ''' <summary>
        ''' Возвращаем id процедуры
        ''' </summary>
        ''' <returns></returns>
        Public Function GetProcedureId() As String
            Log.WarnFormat("AssemblyController начали выполнение GetProcedureId")
            Dim result As String
            Dim tmpManProc As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(GARTAROState.ManProcId)
            ' Without a procedure row or without a parent the current ProcedureID is returned. A
            ' parent is mapped to its pair: Creditor_Bankrot to DeptorMonitoring, AbsenceControl
            ' to Deptor_Bankrot, Gipoteka to NoReestrTrebovania, ReturnDeptorProty to
            ' ReallyCrediting; any other parent is returned as is.
            If (tmpManProc.ManagerProcedure.Count > 0) Then
                Dim idProc As Guid
                If tmpManProc.ManagerProcedure(0).Isp_parent_idNull Then
                    Log.WarnFormat("AssemblyController закончили выполнение GetProcedureId")
                    idProc = GARTAROState.ProcedureID
                    result = idProc.ToString
                Else
                    idProc = tmpManProc.ManagerProcedure(0).p_parent_id
                    If idProc = DBCommon.GetGuid(DBCommon.ManagerProcedureType.Creditor_Bankrot) Then
                        Log.WarnFormat("AssemblyController закончили выполнение GetProcedureId")
                        result = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeptorMonitoring).ToString
                    ElseIf idProc = DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsenceControl) Then
                        Log.WarnFormat("AssemblyController закончили выполнение GetProcedureId")
                        result = DBCommon.GetGuid(DBCommon.ManagerProcedureType.Deptor_Bankrot).ToString
                    ElseIf idProc = DBCommon.GetGuid(DBCommon.ManagerProcedureType.Gipoteka) Then
                        Log.WarnFormat("AssemblyController закончили выполнение GetProcedureId")
                        result = DBCommon.GetGuid(DBCommon.ManagerProcedureType.NoReestrTrebovania).ToString
                    ElseIf idProc = DBCommon.GetGuid(DBCommon.ManagerProcedureType.ReturnDeptorProty) Then
                        Log.WarnFormat("AssemblyController закончили выполнение GetProcedureId")
                        result = DBCommon.GetGuid(DBCommon.ManagerProcedureType.ReallyCrediting).ToString
                    Else
                        Log.WarnFormat("AssemblyController закончили выполнение GetProcedureId")
                        result = tmpManProc.ManagerProcedure(0).p_parent_id.ToString
                    End If
                End If
            Else
                Log.WarnFormat("AssemblyController закончили выполнение GetProcedureId")
                result = GARTAROState.ProcedureID.ToString
            End If
            Return result
        End Function

        ''' <summary>
        ''' Возвращаем наименование должника процедуры
        ''' </summary>
        ''' <returns></returns>
        Public Function GetDebtorName() As String
            Log.WarnFormat("AssemblyController начали выполнение GetDebtorName")
            Return JsonDBFactory.GetDebtorName(GARTAROState.DebtorID)
        End Function

        ''' <summary>
        ''' Возвращаем id действия
        ''' </summary>
        ''' <returns></returns>
        Public Function GetActionId(templateId As String) As String
            Log.WarnFormat("AssemblyController начали выполнение GetActionId")
            Dim result As String

            Dim typeDocuments As ActionDocumentDS = ActionDocumentBO.GetByDocumentAndProcedure(GARTAROState.ProcedureID, New Guid(templateId))

            ' New Guid above throws for a malformed template id; a well-formed id with no matching
            ' action document yields an empty string.
            If typeDocuments.ActionDocument.Count > 0 Then
                Log.WarnFormat("AssemblyController закончили выполнение GetActionId")
                result = typeDocuments.ActionDocument(0).action_id.ToString

            Else
                Log.WarnFormat("AssemblyController закончили выполнение GetActionId")
                result = String.Empty
            End If
            Return result
        End Function

        ''' <summary>
        ''' Возвращаем адрес должника процедуры
        ''' </summary>
        ''' <returns></returns>
        Public Function GetDebtorAddress() As String
            Log.WarnFormat("AssemblyController начали выполнение GetDebtorAddress")
            Return JsonDBFactory.GetDebtorAddress(GARTAROState.DebtorID)
        End Function

        ''' <summary>
        ''' Возвращаем рабочий адрес управляющего
        ''' </summary>
        ''' <returns></returns>
        Public Function GetManagerWorkAddress() As String
            Log.WarnFormat("AssemblyController начали выполнение GetManagerWorkAddress")
            Return JsonDBFactory.GetManagerWorkAddress(GartaroState.Manager_ID)
        End Function

        ''' <summary>
        ''' Возвращает адреса собрания по умолчанию
        ''' </summary>
        ''' <param name="useWorkedDebtorAddress"></param>
        ''' <param name="useManagementDebtorAddress"></param>
        Public Function GetDefaultAddressesForAssembly(useWorkedDebtorAddress As String, useManagementDebtorAddress As Boolean) As String
            Log.WarnFormat("AssemblyController начали выполнение GetDefaultAddressesForAssembly")
            Dim assemblyAddress As String = JsonDBFactory.GetDefaultAddressesForAssembly(GartaroState.Manager_ID, GARTAROState.DebtorID, GARTAROState.ManProcId, Me.AssemblyType, useWorkedDebtorAddress, useManagementDebtorAddress)
            Log.WarnFormat("AssemblyController закончили выполнение GetDefaultAddressesForAssembly")
            Return assemblyAddress
        End Function

        ''' <summary>
        ''' Печать пакета бюллетеней
        ''' </summary>
        ''' <param name="membersJson">json участников собрания</param>
        ''' <param name="openProcedureDocuments">Открыть бюллетени из процедуры</param>
        Public Sub PrintBallotPackage(ByVal membersJson As String, ByVal openProcedureDocuments As Boolean)
            ' With openProcedureDocuments the bulletins are shown in the web documents browser
            ' instead, and no date handling happens.
            If openProcedureDocuments Then
                OpenWebDocumentsBrowser("000000d1-0000-0000-0000-000000000000", String.Empty)
                Return
            End If

            Try
                Dim al As AssemblyAdapter = CurrentState.AssemblySourceCache
                ' The parameterless GetCurrentAssemblyDate prefers the builder date; this
                ' meeting's date is written into the procedure for the dialog and the earlier date
                ' is written back after the dialog closes.
                Dim oldDate As Date = GetCurrentAssemblyDate()
                If oldDate <> al.AssemblyDate Then
                    ManagerProcedureBO.SetCurrentAssemblyDate(GartaroState.Manager_ID, GARTAROState.ProcedureID, GARTAROState.DebtorID, al.AssemblyDate, False)
                End If

                ' The template id is built from a number and its action id is looked up through
                ' GetActionId.
                Dim templateId As Guid = Util.ConvertLongToGuid(209L)
                ' Recipient callback: ids from membersJson are collected by member type in the
                ' order creditors, SRO, representatives, others and passed as the "uchsobr"
                ' parameter. Example: statuses "Конкурсный кредитор" and "Иной" give two ids, the
                ' creditor first.
                Dim fillRecipients As System.Action(Of DocumentGenerationForm) =
                    Sub(generationForm As DocumentGenerationForm)
                        Dim recipientIds As List(Of Guid) = GetArrayByMemberStatus(membersJson, "кредитор")
                        Dim secondIds As List(Of Guid) = GetArrayByMemberStatus(membersJson, "СРО")
                        recipientIds.AddRange(secondIds)
                        Dim thirdIds As List(Of Guid) = GetArrayByMemberStatus(membersJson, "представитель")
                        recipientIds.AddRange(thirdIds)
                        Dim fourthIds As List(Of Guid) = GetArrayByMemberStatus(membersJson, "иной")
                        recipientIds.AddRange(fourthIds)
                        generationForm.EditParamWithGuids("uchsobr", recipientIds, 0)
                    End Sub
                Dim dialogform As Form = CType(View, Form)
                Dim documentForm As New DocumentGenerationForm(GARTAROState.ManProcId, New Guid(GetActionId(templateId.ToString())), templateId, dialogform, True, Nothing, fillRecipients, "")
                documentForm.ShowDialog(CType(View, Form))

                If oldDate <> al.AssemblyDate Then
                    ManagerProcedureBO.SetCurrentAssemblyDate(GartaroState.Manager_ID, GARTAROState.ProcedureID, GARTAROState.DebtorID, oldDate, False)
                End If
            Catch ex As Exception
                Alert.Error("Ошибка при печати пакета бюллетеней", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Возвращаем данные для чекбоксов "Решение по последнему вопросу повестки дня"
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetListBuildersObjects() As String
            Log.WarnFormat("AssemblyController начали выполнение GetListBuildersObjects")
            Dim result As String = JsonDBFactory.GetBuildersObject(GARTAROState.ManProcId)
            Log.WarnFormat("AssemblyController закончили выполнение GetListBuildersObjects")
            Return result
        End Function

        ''' <summary>
        ''' Возвращаем количество кредиторов-застройщиков исключая голосование 
        ''' </summary>
        ''' <param name="dateMembers"></param>
        Public Function GetCountBuildersCreditors(ByVal idProcUchObjSt As Guid, ByVal dateMembers As String) As String
            Log.WarnFormat("AssemblyController начали выполнение GetCountBuildersCreditors")
            Dim date1Members As Date = JsonConvert.DeserializeObject(Of Date)(dateMembers, JsonDBFactory.JsonDateSettings)
            Return JsonDBFactory.GetCountBuildersCreditors(GARTAROState.ManProcId, idProcUchObjSt, date1Members)

        End Function

        ''' <summary>
        ''' Возвращаем вопросы повестки текущей процедуры, сгруппированные по приоритету
        ''' </summary>
        ''' <returns></returns>
        Public Function GetProceduresAgenda() As String
            Log.WarnFormat("AssemblyController - начали выполнение GetProceduresAgenda")
            Return JsonDBFactory.GetProceduresAgenda(GartaroState.Manager_ID, Me.AssemblyType, GARTAROState.ManProcId)
        End Function

        ''' <summary>
        ''' Получение полного списка вопросов для проведенческого собрания (включая дополнительные)
        ''' </summary>
        ''' <returns></returns>
        Public Function GetProcedureAgendaFull() As String
            Log.WarnFormat("AssemblyController - Начали выполнение GetProcedureAgendaFull")

            Return JsonDBFactory.GetProcedureAgendaFull(GARTAROState.ManProcId)
        End Function

        ''' <summary>
        ''' Возвращение массива контрагентов в зависимости от типа участия
        ''' </summary>
        ''' <param name="selectedMembersJson">Json contentView-а</param>
        ''' <param name="typeMember">Тип участия</param>
        ''' <returns>Результат запроса</returns>
        Private Function GetArrayByMemberStatus(selectedMembersJson As String, typeMember As String) As List(Of Guid)
            Log.WarnFormat("AssemblyController - начали выполнение GetArrayByMemberStatus")

            ' JavaScriptSerializer turns the JSON array into a list of dictionaries; each item
            ' needs "status" and "id", the id must parse as a GUID, and the status is mapped by
            ' GetMemberTypeByStatus before comparing with typeMember.
            Dim objectList As IEnumerable(Of Object) = CType(New JavaScriptSerializer().DeserializeObject(selectedMembersJson), IEnumerable).Cast(Of Object)()

            Dim filterList = From selectedObject In objectList
                             Let itemDictionary = CType(selectedObject, IDictionary(Of String, Object))
                             Where GetMemberTypeByStatus(itemDictionary("status").ToString) = typeMember
                             Select New Guid(itemDictionary("id").ToString)
            Return filterList.ToList
        End Function

        ''' <summary>
        ''' Возвращает тип участия по его статусу
        ''' </summary>
        ''' <param name="status">Статус кредитора</param>
        ''' <returns></returns>
        Private Function GetMemberTypeByStatus(ByVal status As String) As String
            Log.WarnFormat("AssemblyController - начали выполнение GetMemberTypeByStatus")

            ' Statuses not listed map to an empty string and so match none of the types
            ' PrintBallotPackage asks for; "СРО" maps to itself.
            Select Case status
                Case "Конкурсный кредитор", "Уполномоченный орган", "Участник строительства"
                    Log.WarnFormat("AssemblyController закончили выполнение GetMemberTypeByStatus")
                    Return "кредитор"
                Case "СРО"
                    Log.WarnFormat("AssemblyController закончили выполнение GetMemberTypeByStatus")
                    Return status
                Case "Представитель собственника имущества должника – унитарного предприятия",
                     "Представитель учредителей (участников) должника",
                     "Представитель работников должника",
                     "Представитель собрания кредиторов"
                    Log.WarnFormat("AssemblyController закончили выполнение GetMemberTypeByStatus")
                    Return "представитель"
                Case "Орган по контролю (надзору)", "Иной"
                    Log.WarnFormat("AssemblyController закончили выполнение GetMemberTypeByStatus")
                    Return "иной"
                Case Else
                    Log.WarnFormat("AssemblyController закончили выполнение GetMemberTypeByStatus")
                    Return String.Empty
            End Select
        End Function

        ''' <summary>
        ''' Возвращает контрагента Суд контента
        ''' </summary>
        ''' <returns></returns>
        Public Function GetJudgeInfo() As String
            Log.WarnFormat("AssemblyController начали выполнение GetJudgeInfo")
            Return JsonDBFactory.GetJudgeInfo(GARTAROState.ManProcId)
        End Function

        ''' <summary>
        ''' Оформление доверенности
        ''' </summary>
        Public Sub OpenRepresentativeDocuments()
            Dim al As AssemblyAdapter = CurrentState.AssemblySourceCache
            Dim myDocuments As WebDocumentsBrowser
            ' The browser is opened for a fixed group id with the cached meeting's JSON and the
            ' current procedure.
            myDocuments = New WebDocumentsBrowser("0000dddd-0000-dddd-0000-dddd0000dddd", GARTAROState.ManProcId, al.Json)
            myDocuments.ShowDialog(CType(View, Form))
        End Sub

        ''' <summary>
        ''' Возвращает Установленные часы приема
        ''' </summary>
        ''' <returns></returns>
        Public Function GetDefaultReceptionTimeJson() As String
            Log.WarnFormat("AssemblyController начали выполнение GetDefaultReceptionTimeJson")
            Return JsonDBFactory.GetDefaultReceptionTimeJson(GartaroState.Manager_ID)
        End Function

        ''' <summary>
        ''' Устанавливаем Установленные часы приема
        ''' </summary>
        ''' <param name="defaultAcceptanceTime"></param>
        ''' <param name="longName"></param>
        Public Sub SetDefaultReceptionTime(ByVal defaultAcceptanceTime As String, ByVal longName As String)
            Log.WarnFormat("AssemblyController начали выполнение SetDefaultReceptionTime")
            JsonDBFactory.SetDefaultReceptionTime(GartaroState.Manager_ID, defaultAcceptanceTime, longName)
        End Sub

        ''' <summary>
        ''' Возвращаем адрес у контрагента Росреестра
        ''' </summary>
        ''' <returns></returns>
        Public Function GetRosreestr() As String
            Log.WarnFormat("AssemblyController начали выполнение GetRosreestr")
            Return JsonDBFactory.GetRosreestr(GARTAROState.DebtorID, GARTAROState.ManProcId)
        End Function

        ''' <summary>
        ''' Сохраняем id Росреестра
        ''' </summary>
        ''' <param name="classified"></param>
        ''' <remarks></remarks>
        Public Sub SaveRosreestr(ByVal classified As String)
            Log.WarnFormat("AssemblyController начали выполнение SaveRosreestr")
            JsonDBFactory.SaveRosreestr(GARTAROState.ManProcId, classified)
        End Sub

        ''' <summary>
        ''' Получаем количество Работников для уведомления
        ''' </summary>
        ''' <remarks></remarks>
        Public Function GetCountWorker() As String
            Log.WarnFormat("AssemblyController начали выполнение GetCountWorker")
            Return JsonDBFactory.GetCountWorker(GARTAROState.DebtorID, GARTAROState.ManProcId)
        End Function

        ''' <summary>
        ''' Вызываем форму лукапа
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub OpenWorkerCountDialog()
            Dim openEdit As New C.ArbitrMainForm(GARTAROState.DebtorID, GARTAROState.ManProcId)
            openEdit.ShowDialog()
        End Sub

        ''' <summary>
        ''' Открытие адреса в браузере
        ''' </summary>
        ''' <param name="url">Адрес страницы</param>
        Public Sub OpenInBrowser(ByVal url As String)
            ' Always starts iexplore.exe explicitly, passing the address as its argument.
            Process.Start("iexplore.exe", url)
        End Sub

#End Region

#Region "SetContextMenu"

        ''' <summary>
        ''' Shared section-change actions whose ids are the section names DetermineAssemblyType
        ''' switches on, so renaming one side breaks type detection.
        ''' </summary>
        Public Class AssemblyActions
            ''' <summary>
            ''' Меню собраний кредиторов (собрания кредиторов/собрания комитета кредиторов)
            ''' </summary>
            Public Shared CreditorAssemblySection As GALRIRIX.Common.UI.Base.Action = New GALRIRIX.Common.UI.Base.Action("AssemblyCreditorSection", "Собрание кредиторов", "claim-list.png", ActionTypes.SectionChange)
            Public Shared CommitteeAssemblySection As GALRIRIX.Common.UI.Base.Action = New GALRIRIX.Common.UI.Base.Action("AssemblyCommitteeCreditorSection", "Комитет кредиторов", "claim-list.png", ActionTypes.SectionChange)
            ''' <summary>
            ''' Меню собраний собраний работников (собрания работников)
            ''' </summary>
            Public Shared WorkerAssemblySection As GALRIRIX.Common.UI.Base.Action = New GALRIRIX.Common.UI.Base.Action("AssemblyWorkerSection", "Собрание работников", "claim-list.png", ActionTypes.SectionChange)
            Public Shared DeveloperAssemblySection As GALRIRIX.Common.UI.Base.Action = New GALRIRIX.Common.UI.Base.Action("AssemblyDevelopers", "Собрание дольщиков", "claim-list.png", ActionTypes.SectionChange)
        End Class

#End Region

#Region "Представители собрания"

        ''' <summary>
        ''' Добавление представителя в список
        ''' </summary>
        ''' <param name="repr"></param>
        Public Sub AddCreditorRepresentative(ByVal repr As String)

            Dim deserializedRepresentative As CreditorMember
            ' Add takes a typed CreditorMember, while EditCreditorRepresentative below hands
            ' AssemblyAdapter a raw key/value dictionary.
            deserializedRepresentative = JsonConvert.DeserializeObject(Of CreditorMember)(repr)
            AssemblyAdapter.AddRepresentative(GARTAROState.ManProcId, deserializedRepresentative)

        End Sub

        ''' <summary>
        ''' Редактирование представителя в списке
        ''' </summary>
        ''' <param name="repr"></param>
        Public Sub EditCreditorRepresentative(ByVal repr As String)

            Dim deserializedRepresentative As Dictionary(Of String, Object)
            ' The cast to Dictionary(Of String, Object) works only when the JSON is an object; an
            ' array or plain value fails the cast.
            deserializedRepresentative = CType(New JavaScriptSerializer().DeserializeObject(repr), Dictionary(Of String, Object))
            AssemblyAdapter.EditRepresentative(GARTAROState.ManProcId, deserializedRepresentative)

        End Sub

        ''' <summary>
        ''' Возврат представителя по id
        ''' </summary>
        ''' <param name="repr">id представителя</param>
        Public Function GetRepresentativeById(ByVal repr As String) As String
            Log.WarnFormat("AssemblyController начали выполнение GetRepresentativeById")
            ' New Guid throws FormatException for an id that is not a GUID; the function-name
            ' assignment sets the return value.
            GetRepresentativeById = JsonDBFactory.GetRepresentativesByID(New Guid(repr))
        End Function

        ''' <summary>
        ''' Возвращает представителей кредитора должника
        ''' </summary>
        ''' <param name="contactId">id контрагента-кредитора</param>
        Public Function GetRepresentativesByContact(ByVal contactId As String) As String
            Dim result As String
            Try
                ' Any failure, including a malformed contact id, is logged and returned as the
                ' empty JSON array "[]".
                Dim creditorContactId As Guid = Guid.Parse(contactId)
                Dim debtorId As Guid = GARTAROState.DebtorID
                result = JsonConvert.SerializeObject(CType(New CreditorRepresentativeController(DB.g_Connection), ICreditorRepresentativeController).GetByDebtorIdByCreditorContactId(debtorId, creditorContactId))
            Catch ex As Exception
                LogForm.ErrorFormat("Ошибка получении списка представителей: {0}", ex)
                result = "[]"
            End Try
            Return result
        End Function

        ''' <summary>
        ''' Создание представителя кредитора
        ''' </summary>
        ''' <param name="representativeJson">json представителя</param>
        Public Function CreateRepresentative(ByVal representativeJson As String) As String
            CType(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(DMStatisticSections.CreditorRepresentative)
            Dim creditorRepresentativeController As CreditorRepresentativeController = New CreditorRepresentativeController(DB.g_Connection)
            Dim representative As CreditorRepresentativeRegister = JsonConvert.DeserializeObject(Of CreditorRepresentativeRegister)(representativeJson)
            ' The created representative, bound to the current debtor and procedure, is returned
            ' serialized as JSON.
            Return JsonConvert.SerializeObject(CType(creditorRepresentativeController, ICreditorRepresentativeController).CreateRepresentative(representative, GARTAROState.DebtorID, GARTAROState.ManProcId))
        End Function

        ''' <summary>
        ''' Удаление представителя кредитора по id
        ''' </summary>
        ''' <param name="representativeId">id представителя</param>
        Public Function DeleteRepresentativeById(ByVal representativeId As Guid) As Boolean
            Return CType(New CreditorRepresentativeController(DB.g_Connection), ICreditorRepresentativeController).DeleteRepresentativeById(representativeId)
        End Function
#End Region

#Region "Методы для работы с шаблонами документов"

        ''' <summary>
        ''' Возвращение json содержащий шаблоны входящих в группу
        ''' </summary>
        ''' <returns>Json Строка, содержащая сгенерированный json шаблонов</returns>
        Public Function GetTemplatesByGroup() As String
            Log.WarnFormat("AssemblyController начали выполнение GetTemplatesByGroup")
            ' Templates are filtered by the current procedure and the controller's AssemblyType,
            ' so AssemblyType must be set before this is called.
            GetTemplatesByGroup = JsonDBFactory.GetTemplatesByGroup(GARTAROState.ProcedureID, Me.AssemblyType)
        End Function

        ''' <summary>
        ''' Печать пакетных бюллетеней
        ''' </summary>
        ''' <param name="templateGroupId">Id шаблона</param>
        ''' <param name="idProcedureTemplateDTO">Id процедуры шаблона</param>
        Public Sub OpenTemplateDocument(ByVal templateGroupId As String, idProcedureTemplateDTO As String)

            ' This fixed group id is shown in the web documents browser instead of a generation
            ' form, as in PrintBallotPackage.
            If templateGroupId = "000000d1-0000-0000-0000-000000000000" Then
                OpenWebDocumentsBrowser(templateGroupId, String.Empty)
                Return
            End If

            Try

                Dim al As AssemblyAdapter = CurrentState.AssemblySourceCache

                ' The meeting kind comes from the template group, so the date comparison uses the
                ' date field that matches that kind; for BuilderAssembly groups this can be the
                ' builder date.
                Dim currentAssemblyType As GALRIRIX.GARTARO.Data.BO.AssemblyType = DocumentBO.GetAssemblyTypeByDocumentGroup(New Guid(templateGroupId))
                Dim oldDate As Date = GetCurrentAssemblyDate(currentAssemblyType)
                ' This meeting's date and id are written into the procedure for the dialog, and
                ' the earlier date is written back after it closes.
                If (oldDate <> al.AssemblyDate) Then
                    ManagerProcedureBO.SetCurrentAssemblyDate(GartaroState.Manager_ID, GARTAROState.ProcedureID, GARTAROState.DebtorID, al.AssemblyDate, False)
                    ManagerProcedureBO.SetCurrentAssemblyIdByType(GartaroState.Manager_ID, GARTAROState.ProcedureID, GARTAROState.DebtorID, al.AssemblyID, AssemblyType)
                End If

                Dim dialogform As Form = CType(View, Form)
                ' Unlike the other generation paths here, this one passes the current user's id to
                ' the generation form.
                Dim packegeDocumentForm As New DocumentGenerationForm(GARTAROState.ManProcId, New Guid(idProcedureTemplateDTO), New Guid(templateGroupId), dialogform, True, GartaroState.CurrentUser.Id, Nothing, "")
                packegeDocumentForm.ShowDialog(CType(View, Form))

                If (oldDate <> al.AssemblyDate) Then
                    ManagerProcedureBO.SetCurrentAssemblyDate(GartaroState.Manager_ID, GARTAROState.ProcedureID, GARTAROState.DebtorID, oldDate, False)
                    ManagerProcedureBO.SetCurrentAssemblyIdByType(GartaroState.Manager_ID, GARTAROState.ProcedureID, GARTAROState.DebtorID, al.AssemblyID, AssemblyType)
                End If

            Catch ex As Exception
                Alert.Error("Не найден шаблон документа", ex)
            End Try

        End Sub

        ''' <summary>
        ''' Отображение бюллетеней из процедуры
        ''' </summary>
        ''' <param name="templateGroupId">ID шаблона</param>
        Public Sub OpenWebDocumentsBrowser(ByVal templateGroupId As String, ByVal parameters As String)

            Try

                Dim al As AssemblyAdapter = CurrentState.AssemblySourceCache

                ' Any error, including one from a missing cached meeting, is shown as the
                ' missing-template alert.
                Dim myDocuments As WebDocumentsBrowser = New WebDocumentsBrowser(templateGroupId, GARTAROState.ManProcId, al.Json)
                myDocuments.ShowDialog(CType(View, Form))

            Catch ex As Exception
                Alert.Error("Не найден шаблон документа", ex)
            End Try

        End Sub
#End Region

    End Class

End Namespace
