' Builds a financial-analysis report for one procedure, debtor and manager, and turns it into a
' Word document saved in the procedure's file folder. StartGeneration runs BuildReport on a worker
' thread. BuildReport reads the database, maps the rows into view models and serializes them to
' JSON in ReportContent. Then, on the browser's own thread, it hands this object to a WebBrowser
' as its script object and navigates to the report page. Script on that page can call the IFinan
' members to fetch the JSON, send diagram images and trigger GenerateReport, which exports the
' HTML, converts it through Word and stores it. Fields set during BuildReport (folder, debtor
' name, date) are read later by GenerateReport, so that order must hold.
Imports System.Text.RegularExpressions
Imports GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.FA
Imports GALRIRIX.GARTARO.Domain.FA.PhysBanruptcyDoc
Imports System.Runtime.InteropServices
Imports GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal
Imports GARTARO.PersonalProperty.Core
Imports System.Web.Script.Serialization
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Common.StringUtils
Imports GARTARO.PersonalProperty.Core.Interfaces
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Data.DB
Imports GALRIRIX.GARTARO.Data.Reports
Imports GALRIRIX.GARTARO.WebForms
Imports GALRIRIX.GARTARO.WebForms.Helpers
Imports System.IO
Namespace CreditorClaims
    ''' <summary>
    ''' COM visibility is what lets the WebBrowser accept this object as ObjectForScripting. With
    ''' ClassInterfaceType.None only the IFinan members are exposed to the page's script, so a new
    ''' script-callable member must also be added to IFinan.
    ''' </summary>
    <ComVisible(True)> _
    <ClassInterface(ClassInterfaceType.None)> _
    <ComDefaultInterface(GetType(IFinan))> _
    Public Class FinancialAnalysisReporter
        Inherits GALRIRIX.Common.Sys.ThreadProc
        Implements IFinan

        ''' <summary>
        ''' JSON text of the whole report model. BuildReport fills it before navigation, and
        ''' GetContentForReport returns it unchanged to the page; it is Nothing until then.
        ''' </summary>
        Public ReportContent As String
        ''' <summary>
        ''' Procedure folder from FileStorageBO, set in BuildReport; GenerateReport creates its
        ''' report subfolder under it.
        ''' </summary>
        Private reportFolder As String
        ''' <summary>
        ''' Set as a side effect of CollectReportData from the debtor's fullname column and used
        ''' only in the saved file name, where an empty value leaves that part of the name blank.
        ''' </summary>
        Private debtorFullName As String
        ''' <summary>
        ''' UTC date of the build as yyyyMMdd, set in BuildReport and used only as the suffix of the
        ''' saved file name.
        ''' </summary>
        Private ManProcDate As String
        ''' <summary>
        ''' Created by the field initializer when the reporter is constructed, on the same thread
        ''' whose context browserContext captures; GenerateReport disposes it.
        ''' </summary>
        Private browser As New WebBrowser
        ' The thread that made the browser: the browser is used only there.
        Private browserContext As System.Threading.SynchronizationContext = If(System.Threading.SynchronizationContext.Current, New WindowsFormsSynchronizationContext())
        Private logger As log4net.ILog = log4net.LogManager.GetLogger(GetType(FinancialAnalysisReporter))
        ''' <summary>
        ''' These ids come from the constructor and drive every database read; manProcId also
        ''' selects the target folder.
        ''' </summary>
        Private manProcId As System.Guid
        Private debtorId As System.Guid
        Private managerId As System.Guid
        ''' <summary>
        ''' When False, State writes nothing, so the progress position and message keep their
        ''' earlier values; MapAccounts still writes ProcArgs.Message directly.
        ''' </summary>
        Private reportProgress As Boolean
        ''' <summary>
        ''' Starts empty, so GenerateReport exports without diagrams if the page never calls
        ''' PushDiagrammArray or its JSON fails to parse.
        ''' </summary>
        Private diagramImages As List(Of DiagramImage) = New List(Of DiagramImage)
        ''' <summary>
        ''' One serializer instance serves the debtor and assembly JSON, the personal-items round
        ''' trip, the final model and the diagram list.
        ''' </summary>
        Private serializer As JavaScriptSerializer = New JavaScriptSerializer()
        ''' <summary>
        ''' Set by StartGeneration before the worker starts; when True, GetCreditorClaims also adds
        ''' the claims not included in the registry.
        ''' </summary>
        Private includeExcluded As Boolean = False
        ''' <summary>
        ''' Optional JSON from the constructor; MapDebtor deserializes it into PersonParamsFAData
        ''' only when it is non-empty.
        ''' </summary>
        Private appraisersResults As String

        ''' <summary>
        ''' Only stores its arguments, and no database access happens until BuildReport runs. The
        ''' field initializers create the browser and capture the current context, so the reporter
        ''' should be built on the thread that will host the browser.
        ''' </summary>
        Public Sub New(ByVal ManProc As Guid, ByVal Manager As Guid, ByVal Debtor As Guid, ByVal showProgress As Boolean, appraisersResults As String)
            manProcId = ManProc
            managerId = Manager
            debtorId = Debtor
            reportProgress = showProgress
            Me.appraisersResults = appraisersResults
        End Sub

        ''' <summary>
        ''' includeExcluded and the ProcArgs state are set before Start, so the worker sees them
        ''' from its first step. A Count of 100 is the scale for the positions State writes, from 10
        ''' up to 100. The call returns at once; the result arrives later through ProcArgs and the
        ''' browser.
        ''' </summary>
        Public Sub StartGeneration(Optional ByVal withExcluded As Boolean = False)
            includeExcluded = withExcluded
            Dim worker As New System.Threading.Thread(AddressOf BuildReport)
            ProcArgs.State = GALRIRIX.Common.Sys.State.Running
            ProcArgs.Count = 100
            worker.Start()
        End Sub

        ''' <summary>
        ''' Progress updates are optional: with reportProgress False nothing is written and the
        ''' callers carry on unchanged.
        ''' </summary>
        Private Sub State(ByVal message As String, ByVal position As Integer)
            If reportProgress Then
                ProcArgs.Position = position
                ProcArgs.Message = message
            End If
        End Sub

        ''' <summary>
        ''' Runs on the worker thread. Collection and serialization finish before anything is posted
        ''' to the browser, so ReportContent is filled before the page can ask for it. Post queues
        ''' the navigation on the browser's thread and returns without waiting. ProcArgs.State stays
        ''' Running here and becomes Finished only in GenerateReport.
        ''' </summary>
        Public Sub BuildReport()
            Try
                Dim reportData As Dictionary(Of String, Object) = CollectReportData()
                ReportContent = WebFormHtml(reportData)
                reportFolder = FileStorageBO.GetFolderByManProcId(manProcId, Nothing)
                ManProcDate = DateTime.UtcNow.ToString("yyyyMMdd")
                State("Открываю документ", 100)
                ' Setting ObjectForScripting before Navigate makes this object reachable as
                ' window.external from the first script that runs on the page.
                browserContext.Post(Sub(s)
                                        browser.ObjectForScripting = Me
                                        browser.Navigate(PathHelper.FaPhysBancrDocIndexPath)
                                    End Sub, Nothing)
            Catch ex As Exception
                ' Any failure in collection, mapping or serialization ends here, including
                ' MapDebtor's rethrow, and the browser is then never opened.
                logger.ErrorFormat("Ошибка при подготовке отчета {0}", ex)
                ErrorThread(ex)
            End Try
        End Sub

        ''' <summary>
        ''' All queries run first; then each mapping step reports its progress. The dictionary keys
        ''' are the names WebFormHtml reads back, so renaming one means changing both. MapManager,
        ''' MapPersonalItems, MapAccount, GetRequests and GetItemsList catch their own errors and
        ''' return empty results. The debtor, procedure, contact, assembly and creditor steps let
        ''' exceptions reach BuildReport.
        ''' </summary>
        Public Function CollectReportData() As Dictionary(Of String, Object)
            logger.DebugFormat("Начинаю собирать данные из базы для отчета")
            ' This procedure dataset is read once and used by both MapManProc and MapContact.
            Dim manProcData As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(manProcId)
            Dim debtorData As DeptorDS = DeptorBO.GetById(debtorId)
            Dim propertyController As PersonalPropertyController = New PersonalPropertyController(g_Connection)
            Dim personalItems As IList(Of GALRIRIX.GARTARO.Domain.PersonalProperty.PersonalPropertyItem) = DirectCast(propertyController, IPersonalPropertyController).GetPersonalPropertyList(manProcId)
            Dim personalGroups As IList(Of GALRIRIX.GARTARO.Domain.PersonalProperty.PersonalPropertyGroup) = DirectCast(propertyController, IPersonalPropertyController).GetPersonalPropertyGroups
            Dim accountData As AccountDS = AccountBO.GetAll(manProcId)
            Dim managerData As ManagerDS = ManagerBO.GetById(managerId)
            Dim assemblyData As AssemblyDS = AssemblyBO.GetByManProcIDByOrder(manProcId)
            State("Получаю данные по должнику", 10)
            Dim debtor As DebtorModel = MapDebtor(debtorData)
            State("Получаю данные по личному имуществу должника", 20)
            Dim personalItemList As List(Of Object) = MapPersonalItems(personalItems)
            State("Получаю данные по счетам", 30)
            Dim accounts As List(Of AccountsModel) = MapAccounts(accountData)
            State("Получаю данные по управляющему", 40)
            Dim manager As ManagerModel = MapManager(managerData)
            State("Получаю данные по процедурe", 50)
            Dim manProc As ManProcModel = MapManProc(manProcData)
            State("Получаю данные по контактам", 60)
            Dim contact As ContactModel = MapContact(manProcData)
            State("Получаю данные по собраниям", 70)
            Dim assemblyInfo As Object = MapAssembly(assemblyData)
            State("Получаю данные по кредиторам", 80)
            Dim creditors As List(Of CreditorClaimFafLmodel) = GetCreditorClaims(manProcId)
            State("Получаю данные по имуществу", 90)
            Dim itemsList As List(Of ItemsListModel) = GetItemsList(manProcId)
            State("Получаю данные о запросах в контролирующие органы и банки", 95)
            Dim requests As List(Of RequestItemModel) = GetRequests(manProcId)
            Dim reportData As Dictionary(Of String, Object) = New Dictionary(Of String, Object)()
            reportData.Add("debtorObj", debtor)
            reportData.Add("persItemObj", personalItemList)
            reportData.Add("persItemGroupObj", personalGroups)
            reportData.Add("accountsObj", accounts)
            reportData.Add("managerObj", manager)
            reportData.Add("manprocObj", manProc)
            reportData.Add("contactObj", contact)
            reportData.Add("assemblyObj", assemblyInfo)
            reportData.Add("creditorsObj", creditors)
            reportData.Add("listItemsObj", itemsList)
            reportData.Add("requestItemsObj", requests)
            ' Taken from the mapped model, so it is the Fullname column, or an empty string when
            ' that column is null.
            debtorFullName = debtor.Fullname
            Return reportData
        End Function

        ''' <summary>
        ''' Picks one meeting and returns its stored json as a deserialized object graph for the
        ''' report. With no rows, or no dated row, the result is a bare Object with no properties.
        ''' </summary>
        Private Function MapAssembly(ByVal assemblies As AssemblyDS) As Object
            Dim result As Object = New Object()
            If assemblies.Assembly.Count > 0 Then
                ' Rows without a date are ignored. The first choice is the nearest meeting today
                ' or later: the descending sort puts it last. For rows 2 and 9 days ahead the
                ' order is 9, 2, and LastOrDefault gives the one 2 days ahead. A meeting dated
                ' today matches this filter.
                Dim selected As AssemblyDS.AssemblyRow = assemblies.Assembly.Where(Function(row) (If(Not row.Isassembly_dateNull(), Date.Compare(row.assembly_date.Date, DateTime.Now.Date) >= 0, False))).OrderByDescending(Function(row) row.assembly_date).LastOrDefault
                If selected Is Nothing Then
                    ' Only if no current or future meeting exists is the latest past one taken:
                    ' ascending sort, last row.
                    selected = assemblies.Assembly.Where(Function(row) (If(Not row.Isassembly_dateNull(), Date.Compare(row.assembly_date.Date, DateTime.Now.Date) <= 0, False))).OrderBy(Function(row) row.assembly_date).LastOrDefault
                End If
                If selected Is Nothing Then
                    Return result
                Else
                    ' A null json becomes an array holding one empty object, so a chosen meeting
                    ' always yields an array shape.
                    Dim json As String = If(selected.IsjsonNull(), "[{}]", selected.json)
                    ' DeserializeObject returns dictionaries and arrays rather than a typed model,
                    ' so the page sees the stored JSON structure as it is.
                    result = serializer.DeserializeObject(json)
                    Return result
                End If
            End If
            Return result
        End Function

        ''' <summary>
        ''' Reads the procedure's registry and keeps only rows with no exclude_date, no next_id and
        ''' a status that is null or not ExcludeFromProcRegistry. Included rows are mapped first
        ''' with their part and queue. With includeExcluded, rows whose include flag is False
        ''' follow. The two filters differ only in include, so a row can appear in only one of them.
        ''' </summary>
        Public Function GetCreditorClaims(ByVal manProc As Guid) As List(Of CreditorClaimFafLmodel)
            Dim registry As CreditorRegistryDS = CreditorClaimBO.GetAllByManProcId(manProc, False)
            Dim result As List(Of CreditorClaimFafLmodel) = New List(Of CreditorClaimFafLmodel)()
            Dim claims As List(Of CreditorRegistryDS.CreditorClaimRow) = registry.CreditorClaim.Where(Function(row) row.include AndAlso row.Isexclude_dateNull() AndAlso row.Isnext_idNull() AndAlso (row.IsstatusNull() OrElse Not row.status = CreditorClaimStatus.ExcludeFromProcRegistry)).ToList()
            result.AddRange(MapCreditorClaims(claims, False))
            If includeExcluded Then
                claims = registry.CreditorClaim.Where(Function(row) Not row.include AndAlso row.Isexclude_dateNull() AndAlso row.Isnext_idNull() AndAlso (row.IsstatusNull() OrElse Not row.status = CreditorClaimStatus.ExcludeFromProcRegistry)).ToList()
                result.AddRange(MapCreditorClaims(claims, True))
            End If
            Return result
        End Function

        ''' <summary>
        ''' Turns registry rows into claim models, merging rows that share claim_group_id into one
        ''' model. The first row of a group in list order produces the model, and its sums, part,
        ''' queue, reason and texts are used. The name is the group's names joined with ", ", so
        ''' rows A and B give "A, B". Grouping looks only inside the given list, so included and
        ''' excluded rows of one group are grouped separately.
        ''' </summary>
        Public Function MapCreditorClaims(ByVal claims As List(Of CreditorRegistryDS.CreditorClaimRow), Optional ByVal excluded As Boolean = False) As List(Of CreditorClaimFafLmodel)
            Dim result As List(Of CreditorClaimFafLmodel) = New List(Of CreditorClaimFafLmodel)()
            ' One history dataset serves every claim of the loop and is filled per claim by
            ' GetListByQueue. The loop below therefore keeps rows by claim id and group rather
            ' than taking every row.
            Dim history As CreditorRegistryDS = New CreditorRegistryDS()
            Dim groupIds As List(Of Guid) = New List(Of Guid)()

            For Each claim As CreditorRegistryDS.CreditorClaimRow In claims
                Dim model As CreditorClaimFafLmodel = New CreditorClaimFafLmodel()
                Dim historyItems As List(Of ClaimHistoryFAFLModel) = New List(Of ClaimHistoryFAFLModel)()
                Dim claimNames As String = String.Empty
                If Not claim.Isclaim_group_idNull Then
                    Dim groupId As Guid = claim.claim_group_id
                    ' groupIds records the groups already emitted, so a group yields one model
                    ' however many rows it has; its later rows are skipped.
                    If groupIds.FindIndex(Function(id) id = groupId) <> -1 Then Continue For
                    groupIds.Add(groupId)
                    For Each groupClaim As CreditorRegistryDS.CreditorClaimRow In claims.FindAll(Function(row) (If(Not row.Isclaim_group_idNull(), row.claim_group_id.Equals(claim.claim_group_id), False)))
                        If String.IsNullOrEmpty(claimNames) Then
                            claimNames = groupClaim._name
                        Else
                            claimNames = $"{claimNames}, {groupClaim._name}"
                        End If
                    Next
                End If
                CreditorClaimHistoryBO.GetListByQueue(claim.claim_id, history, Nothing)
                model.CreditorId = claim._contact_id
                ' An empty join, as for an ungrouped claim, falls back to the row's own name, or
                ' "" when that is null.
                If String.IsNullOrEmpty(claimNames) Then
                    model.ClaimName = If(claim.Is_nameNull(), "", claim._name)
                Else
                    model.ClaimName = claimNames
                End If

                model.ClaimSum = If(claim.Isclaim_sumNull(), Decimal.Zero, claim.claim_sum)
                ' SumPaid is filled from the _sum_rest column, with null giving zero.
                model.SumPaid = If(claim.Is_sum_restNull(), Decimal.Zero, claim._sum_rest)
                ' Claims mapped as outside the registry carry zero part and queue in the report.
                If excluded Then
                    model.Part = 0
                    model.Queue = 0
                Else
                    model.Part = If(Not claim.Is_partNull(), claim._part, 0)
                    model.Queue = If(Not claim.Is_queueNull(), claim._queue, 0)
                End If
                model.Reason = If(claim.IsreasonNull(), "", claim.reason)
                model.Claim = If(claim.IsclaimNull(), "", claim.claim)
                model.Commitment = If(claim.IscommitmentNull(), "", claim.commitment)
                ' Only history rows with no next_id are used. A row counts when its owner, found
                ' in the given list, shares this claim's group, or when it belongs to this claim
                ' directly. An ungrouped claim therefore shows only its own rows. Dates use the
                ' default DateTime string of the current culture.
                For i As Integer = 0 To history.CreditorClaimHistory.Count - 1
                    Dim historyItem As ClaimHistoryFAFLModel = New ClaimHistoryFAFLModel()
                    Dim historyRow As CreditorRegistryDS.CreditorClaimHistoryRow = history.CreditorClaimHistory(i)
                    If historyRow.Isnext_idNull Then
                        Dim owner As CreditorRegistryDS.CreditorClaimRow = claims.Find(Function(row) row.claim_id = historyRow.claim_id)
                        If Not owner Is Nothing AndAlso Not owner.Isclaim_group_idNull AndAlso Not claim.Isclaim_group_idNull AndAlso owner.claim_group_id = claim.claim_group_id Then
                            historyItem.SumPaid = If(historyRow.Issum_paidNull(), Decimal.Zero, historyRow.sum_paid)
                            historyItem.DateIn = If(historyRow.Isdate_paidNull(), "", historyRow.date_paid.ToString())
                            historyItems.Add(historyItem)
                        Else
                            historyItem.SumPaid = If(historyRow.Issum_paidNull(), Decimal.Zero, historyRow.sum_paid)
                            historyItem.DateIn = If(historyRow.Isdate_paidNull(), "", historyRow.date_paid.ToString())
                            If claim.claim_id = historyRow.claim_id Then
                                historyItems.Add(historyItem)
                            End If
                        End If
                    End If
                Next
                model.ClaimHistory = historyItems
                result.Add(model)
            Next
            Return result
        End Function

        ''' <summary>
        ''' Reads only the first procedure row, so an empty dataset throws and stops the report. The
        ''' procedure type comes from a second lookup and is left unset when that finds nothing.
        ''' Each date prefers its resolution value: VerdictDate uses proc_start_resolute, then
        ''' procedure_start, then "". AssignedManagerDate uses assigned_manager_resolute, then
        ''' assigned_manager_date, then "".
        ''' </summary>
        Private Function MapManProc(ByVal manProcData As ManagerProcedureDS) As ManProcModel
            Dim manProcRow As ManagerProcedureDS.ManagerProcedureRow = manProcData.ManagerProcedure(0)
            Dim model As ManProcModel = New ManProcModel()
            Dim procedureData As ProcedureDS = ProcedureBO.GetById(manProcData.ManagerProcedure(0).procedure_id, Nothing)
            If procedureData.Procedure.Count > 0 Then
                Dim procedureRow As ProcedureDS.ProcedureRow = procedureData.Procedure(0)
                model.ProcedureType = If(procedureRow.IsnameNull(), "", procedureRow.name)
            End If
            If manProcRow.Isproc_start_resoluteNull Then
                model.VerdictDate = If(Not manProcRow.Isprocedure_startNull(), manProcRow.procedure_start.ToString(), "")
            Else
                model.VerdictDate = manProcRow.proc_start_resolute.ToString()
            End If
            model.DeclarationDate = If(manProcRow.Isdeclaration_dateNull(), "", manProcRow.declaration_date.ToString())
            model.VerdictDefId = If(manProcRow.Isverdict_def_idNull(), "", manProcRow.verdict_def_id)
            If manProcRow.Isassigned_manager_resoluteNull Then
                model.AssignedManagerDate = If(manProcRow.Isassigned_manager_dateNull(), "", manProcRow.assigned_manager_date.ToString())
            Else
                model.AssignedManagerDate = manProcRow.assigned_manager_resolute.ToString()
            End If
            ' A null manager fee becomes zero.
            model.Managerfee = If(manProcRow.IsmanagerfeeNull(), 0.0R, manProcRow.managerfee)
            Return model
        End Function

        ''' <summary>
        ''' Returns Nothing when there is no procedure row at all. Otherwise it reads the first
        ''' row's contact and indexes the first returned contact row, so an id with no contact
        ''' throws. A non-null last name is replaced by ContactFullName, so Lastname carries the
        ''' full name.
        ''' </summary>
        Private Function MapContact(ByVal manProcData As ManagerProcedureDS) As ContactModel
            Dim contact As ContactModel = New ContactModel()
            If manProcData.ManagerProcedure.Count > 0 Then
                ' A procedure registered without a court has no contact: the court's fields stay empty.
                If manProcData.ManagerProcedure(0).Iscontact_idNull() Then Return New ContactModel With {.Lastname = "", .AAddress = "", .AAddress2 = ""}
                Dim contactData As ContactDS = ContactBO.GetById(manProcData.ManagerProcedure(0).contact_id, Nothing)
                Dim contactRow As ContactDS.ContactRow = contactData.Contact(0)
                contact.Lastname = If(contactRow.IslastnameNull(), "", contactRow.ContactFullName)
                contact.AAddress = If(contactRow.Isa_addressNull(), "", contactRow.a_address)
                contact.AAddress2 = If(contactRow.Isa_address2Null(), "", contactRow.a_address2)
                Return contact
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Despite its name it returns JSON: the report model serialized by the shared serializer,
        ''' which BuildReport stores in ReportContent. Each section is cast back from the dictionary
        ''' CollectReportData built, so the stored types must match these casts.
        ''' </summary>
        Private Function WebFormHtml(ByVal reportData As Dictionary(Of String, Object)) As String
            Dim model As FaFlModel = New FaFlModel()
            model.highlightReplacement = True
            model.Manager = DirectCast(reportData.Item("managerObj"), ManagerModel)
            model.Contacts = DirectCast(reportData.Item("contactObj"), ContactModel)
            model.ManProc = DirectCast(reportData.Item("manprocObj"), ManProcModel)
            model.Debtor = DirectCast(reportData.Item("debtorObj"), DebtorModel)
            model.Accounts = DirectCast(reportData.Item("accountsObj"), List(Of AccountsModel))
            model.Assembly = reportData.Item("assemblyObj")
            model.Creditors = DirectCast(reportData.Item("creditorsObj"), List(Of CreditorClaimFafLmodel))
            model.ItemsListModel = DirectCast(reportData.Item("listItemsObj"), List(Of ItemsListModel))
            model.RequestItemList = DirectCast(reportData.Item("requestItemsObj"), List(Of RequestItemModel))
            Dim personalItems As List(Of Object) = DirectCast(reportData.Item("persItemObj"), List(Of Object))
            model.PersonalItemsGroup = DirectCast(reportData.Item("persItemGroupObj"), List(Of GALRIRIX.GARTARO.Domain.PersonalProperty.PersonalPropertyGroup))
            Dim personalJson As String = serializer.Serialize(personalItems)
            ' Matches the four cost fields whose serialized string value is digits, comma, digits,
            ' and swaps the comma for a dot. So "cost_FU":"1234,56" becomes "cost_FU":"1234.56".
            ' Values with no comma, more than one comma or any other character stay as they are.
            Dim costPattern As String = String.Format("""cost_appraiser"":""[0-9]+,[0-9]+""|""cost_FU"":""[0-9]+,[0-9]+""|""balance"":""[0-9]+,[0-9]+""|""total_cost"":""[0-9]+,[0-9]+""")
            personalJson = Regex.Replace(personalJson, costPattern, Function(match As Match) match.Value.Replace(",", "."))
            ' Parsing the fixed JSON back into dictionaries lets the final Serialize emit the
            ' corrected values inside the model rather than as one nested JSON string.
            model.PersonalItems = serializer.DeserializeObject(personalJson)
            Return serializer.Serialize(model).ToString()
        End Function

        ''' <summary>
        ''' Maps the first debtor row, with null text columns becoming "". The genitive name forms
        ''' come from ExclusionWordsName, which is passed the negated sex flag. Unlike the other
        ''' mappers, a failure here is logged and does not fall back to an empty model.
        ''' </summary>
        Private Function MapDebtor(ByVal debtorData As DeptorDS) As DebtorModel
            logger.DebugFormat("Получаю данные из таблицы Deb(p)tor")
            Try
                Dim debtorRow As DeptorDS.DeptorRow = debtorData.Deptor(0)
                Dim model As DebtorModel = New DebtorModel()
                model.FirstName = If(debtorRow.Isfirst_nameNull(), "", debtorRow.first_name)
                model.MiddleName = If(debtorRow.Ismiddle_nameNull(), "", debtorRow.middle_name)
                model.LastName = If(debtorRow.Islast_nameNull(), "", debtorRow.last_name)
                model.PadezhFirstName = If(debtorRow.Isfirst_nameNull(), "", ExclusionWordsName.GetFirstNameToPadezh(debtorRow.first_name, Padezh.Genitive, Not CBool(debtorRow.sex)))
                model.PadezhMiddleName = If(debtorRow.Ismiddle_nameNull(), "", ExclusionWordsName.GetMiddleNameToPadezh(debtorRow.middle_name, Padezh.Genitive, Not CBool(debtorRow.sex)))
                model.PadezhLastName = If(debtorRow.Islast_nameNull(), "", ExclusionWordsName.GetLastNameToPadezh(debtorRow.last_name, Padezh.Genitive, Not CBool(debtorRow.sex)))
                ' After trimming, a genitive last name that starts with "ИПА " and has more words
                ' is rewritten with "ИП " in front, so "ИПА Петрова" becomes "ИП Петрова". The
                ' length check keeps Substring from failing on names under four characters.
                model.PadezhLastName = model.PadezhLastName.Trim()
                If model.PadezhLastName.Length > 3 Then
                    If model.PadezhLastName.Split(" "c).Count > 1 Then
                        If model.PadezhLastName.Substring(0, 4) = "ИПА " Then
                            model.PadezhLastName = $"ИП {model.PadezhLastName.Remove(0, 4)}"
                        End If
                    End If
                End If
                model.DateBirth = If(debtorRow.Isdate_birthNull(), "", debtorRow.date_birth.ToString())
                model.PlaceBirth = If(debtorRow.Isplace_birthNull(), "", debtorRow.place_birth)
                model.Snils = If(debtorRow.IssnilsNull(), "", debtorRow.snils)
                model.Inn = If(debtorRow.IsinnNull(), "", debtorRow.inn)
                model.PassportNumber = If(debtorRow.Ispassport_numberNull(), "", debtorRow.passport_number)
                model.PassportGiven = If(debtorRow.Ispassport_givenNull(), "", debtorRow.passport_given)
                model.PassportSeries = If(debtorRow.Ispassport_seriesNull(), "", debtorRow.passport_series)
                ' A null sex gives 0, True gives 1 and False gives 0.
                model.Sex = If(debtorRow.IssexNull(), 0, If(debtorRow.sex, 1, 0))
                model.AAddress = If(debtorRow.Isa_addressNull(), "", debtorRow.a_address)
                model.Fullname = If(debtorRow.IsfullnameNull(), "", debtorRow.fullname)
                model.City = If(debtorRow.IscityNull(), "", debtorRow.city)
                model.Region1 = If(debtorRow.Isregion1Null(), "", debtorRow.region1)
                model.PostIndex = If(debtorRow.Ispost_indexNull(), "", debtorRow.post_index)
                model.PreviousFioList = If(debtorRow.Isprevious_fio_listNull(), "", Deptor.PreviousFIOFormulation.GetFormulationEnd(debtorRow, True))
                model.PreviousFioListGenitive = If(debtorRow.Isprevious_fio_listNull(), "", Deptor.PreviousFIOFormulation.GetFormulationEndToPadezh(debtorRow, Padezh.Genitive))
                ' Stored person JSON becomes the typed DebtorPhysicalModel. When it is null or
                ' empty, a model prepared by GetEmptyDebtorPhysicalModel is used instead.
                If Not debtorRow.IsjsonNull AndAlso Not String.IsNullOrEmpty(debtorRow.json) Then
                    Dim personData As GALRIRIX.GARTARO.Domain.Debtor.DebtorPhysicalModel = serializer.Deserialize(Of GALRIRIX.GARTARO.Domain.Debtor.DebtorPhysicalModel)(debtorRow.json)
                    model.PersonData = personData
                Else
                    Dim emptyPersonData As GALRIRIX.GARTARO.Domain.Debtor.DebtorPhysicalModel = New GALRIRIX.GARTARO.Domain.Debtor.DebtorPhysicalModel()
                    emptyPersonData.GetEmptyDebtorPhysicalModel()
                    model.PersonData = emptyPersonData
                End If
                ' appraisersResults is expected to be JSON shaped like DebtorPersonParamsFAModel;
                ' a parse failure goes to the catch below and stops the report.
                If Not String.IsNullOrEmpty(appraisersResults) Then
                    Dim personParams As DebtorPersonParamsFAModel = serializer.Deserialize(Of DebtorPersonParamsFAModel)(appraisersResults)
                    model.PersonParamsFAData = personParams
                End If
                Return model
            Catch ex As Exception
                logger.DebugFormat("Ошибка при получении данных из таблицы Debtor {0}", ex.Message)
                ' A report without its debtor is no report: the failure goes to BuildReport, which reports it.
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Builds the manager model from the first row; the address joins index, region, city and
        ''' address in short form via StringUtils.Address. Any exception while reading, including an
        ''' empty table, is logged and an empty ManagerModel is returned, so the report still
        ''' renders without manager details.
        ''' </summary>
        Private Function MapManager(ByVal managerData As ManagerDS) As ManagerModel
            logger.DebugFormat("Получаю данные из таблицы Manager")
            Try
                Dim managerRow As ManagerDS.ManagerRow = managerData.Manager(0)
                Return New ManagerModel() With {.FirstName = If(managerRow.IsfirstnameNull(), "", managerRow.firstname), .MiddleName = If(managerRow.IsmiddlenameNull(), "", managerRow.middlename), .AAdress = StringUtils.Address(managerRow.a_index, managerRow.a_region, managerRow.a_city, managerRow.a_address, StringUtils.AddressForm.Short), .AIndex = If(managerRow.Isa_indexNull(), "", managerRow.a_index), .Phone = If(managerRow.IsphoneNull(), "", managerRow.phone), .Email = If(managerRow.IsemailNull(), "", managerRow.email), .LastName = If(managerRow.IslastnameNull(), "", managerRow.lastname), .MemeberOf = If(managerRow.IsmemberofNull(), "", managerRow.memberof), .MemberNumber = If(managerRow.Ismember_noNull(), "", managerRow.member_no), .SroAddress = If(managerRow.Issro_addressNull(), "", managerRow.sro_address), .ShortSro = If(managerRow.IsshortsroNull(), "", managerRow.shortsro)}
            Catch ex As Exception
                logger.DebugFormat("Ошибка при получении данных из таблицы Manager {0}", ex.Message)
            End Try
            Return New ManagerModel()
        End Function

        ''' <summary>
        ''' Copies the items into a List(Of Object), which WebFormHtml serializes for its comma fix.
        ''' A Nothing list makes For Each throw; that failure, like any other, is logged and returns
        ''' an empty list.
        ''' </summary>
        Public Function MapPersonalItems(ByVal items As IList(Of GALRIRIX.GARTARO.Domain.PersonalProperty.PersonalPropertyItem)) As List(Of Object)
            logger.DebugFormat("Получаю данные из таблицы ItemList")
            Try
                Dim result As List(Of Object) = New List(Of Object)()
                For Each item As GALRIRIX.GARTARO.Domain.PersonalProperty.PersonalPropertyItem In items
                    result.Add(item)
                Next
                Return result
            Catch ex As Exception
                logger.DebugFormat("Ошибка при получении данных из таблицы ItemList {0}", ex.Message)
            End Try
            Return New List(Of Object)()
        End Function

        ''' <summary>
        ''' Keeps every request type except RequestMortgage, RequestStateRegistration and Unknown.
        ''' RequestOther titles get the sender appended after a space, changing the returned objects
        ''' in place. On failure the error is logged and the current contents of requests are
        ''' returned; that is the empty list if the fetch itself failed.
        ''' </summary>
        Private Function GetRequests(ByVal manProc As Guid) As List(Of RequestItemModel)
            logger.DebugFormat("Получаю данные из таблиц MailIn и MailOut")
            Dim requests As List(Of RequestItemModel) = New List(Of RequestItemModel)()
            Try
                requests = Mail.MailInBO.GetWithReplyWithRequestType(manProc)
                Dim allRequests As List(Of RequestItemModel) = requests
                requests = allRequests.Where(Function(item) Not item.RequestType = ManagerProcedure.MailInTypeEnum.RequestMortgage And Not item.RequestType = ManagerProcedure.MailInTypeEnum.RequestStateRegistration And item.RequestType <> ManagerProcedure.MailInTypeEnum.Unknown).ToList()
                For Each request As RequestItemModel In requests
                    If request.RequestType = ManagerProcedure.MailInTypeEnum.RequestOther Then request.Title = $"{request.Title} {request.Sender}"
                Next
            Catch ex As Exception
                logger.ErrorFormat("Ошибка при получении списка запросов в контролирующие органы и банки: {0}", ex)
            End Try
            Return requests
        End Function

        ''' <summary>
        ''' Concatenates three sources in order: debtor property rows, then debt rows, then item
        ''' list rows. Each source has its own Try, so a failure keeps the rows already added and
        ''' moves on to the next source. A fresh ItemsListModel is made after every Add, because
        ''' reusing one instance would add the same object many times.
        ''' </summary>
        Public Function GetItemsList(ByVal manProc As Guid) As List(Of ItemsListModel)
            Dim item As ItemsListModel = New ItemsListModel()
            Dim result As List(Of ItemsListModel) = New List(Of ItemsListModel)()
            logger.DebugFormat("Получаю данные из таблицы DeptorsProperty")
            Try
                Dim propertyData As DeptorsPropertyDS = DeptorsPropertyBO.GetByFilter(manProc, "", New ArrayList())
                For i As Integer = 0 To propertyData.DeptorsProperty.Count - 1
                    Dim propertyRow As DeptorsPropertyDS.DeptorsPropertyRow = propertyData.DeptorsProperty(i)
                    ' Property rows are always marked as mortgaged and get an empty group name,
                    ' while Exclude and Quantity keep their defaults.
                    item.Mortagee = True
                    item.Name = If(propertyRow.IsPropNameNull(), "", propertyRow.PropName)
                    item.PricePermanent = If(propertyRow.IsPropPricePermanentNull(), 0.0R, propertyRow.PropPricePermanent)
                    item.PriceEstimation = If(propertyRow.IsPropPriceEstimationNull(), 0.0R, propertyRow.PropPriceEstimation)
                    item.PriceBalance = If(propertyRow.IsPropPriceBalanceNull(), 0.0R, propertyRow.PropPriceBalance)
                    item.Gname = ""
                    result.Add(item)
                    item = New ItemsListModel()
                Next
            Catch ex As Exception
                logger.DebugFormat("Ошибка при получении данных из таблицы DeptorsProperty {0}", ex.Message)
            End Try
            logger.DebugFormat("Получаю данные из таблицы DeptorsDebtsProperty")
            Try
                Dim debtsData As ItemListDS = ItemListBO.GetDeptorDebtsByFilter(manProc, "", New ArrayList())
                For i As Integer = 0 To debtsData.ItemList.Count - 1
                    Dim debtRow As ItemListDS.ItemListRow = debtsData.ItemList(i)
                    item.Mortagee = debtRow.item_deposit
                    item.Name = If(debtRow.IsnameNull(), "", debtRow.name)
                    ' A null item_exclude counts as excluded, here and for the item list rows
                    ' below.
                    item.Exclude = debtRow.Isitem_excludeNull OrElse debtRow.item_exclude
                    item.PricePermanent = If(debtRow.Isprice_permanentNull, 0.0R, debtRow.price_permanent)
                    item.PriceEstimation = If(debtRow.Isprice_estimationNull, 0.0R, debtRow.price_estimation)
                    item.PriceBalance = If(debtRow.Isprice_balanceNull, 0.0R, debtRow.price_balance)
                    item.Gname = If(debtRow.Isg_nameNull, "", debtRow.g_name)
                    item.Quantity = If(debtRow.IsquantityNull, 0.0R, debtRow.quantity)
                    result.Add(item)
                    item = New ItemsListModel()
                Next
            Catch ex As Exception
                logger.DebugFormat("Ошибка при получении данных из таблицы DeptorsDebtsProperty {0}", ex.Message)
            End Try
            logger.DebugFormat("Получаю данные из таблицы ItemList")
            Try
                Dim itemData As ItemListDS = ItemListBO.GetList(manProc)
                For i As Integer = 0 To itemData.ItemList.Count - 1
                    Dim itemRow As ItemListDS.ItemListRow = itemData.ItemList(i)
                    item.Mortagee = itemRow.item_deposit
                    item.Name = If(itemRow.IsnameNull(), "", itemRow.name)
                    item.Exclude = itemRow.Isitem_excludeNull OrElse itemRow.item_exclude
                    item.PricePermanent = If(itemRow.Isprice_permanentNull, 0.0R, itemRow.price_permanent)
                    ' For the Juveniles and Pets system groups, the estimation price comes from
                    ' item_sum instead of price_estimation.
                    If itemRow.group_id = DBCommon.GetGuid(DBCommon.SystemItemGroups.Juveniles) OrElse itemRow.group_id = DBCommon.GetGuid(DBCommon.SystemItemGroups.Pets) Then
                        item.PriceEstimation = If(itemRow.Isitem_sumNull, 0.0R, itemRow.item_sum)
                    Else
                        item.PriceEstimation = If(itemRow.Isprice_estimationNull, 0.0R, itemRow.price_estimation)
                    End If
                    item.PriceBalance = If(itemRow.Isprice_balanceNull, 0.0R, itemRow.price_balance)
                    item.Gname = If(itemRow.Isg_nameNull, "", itemRow.g_name)
                    item.Quantity = If(itemRow.IsquantityNull, 0.0R, itemRow.quantity)
                    ' Only item list rows carry a currency value; rows from the other two sources
                    ' leave it at its default.
                    item.Valuta = If(itemRow.IsvalutaNull, "", itemRow.valuta)
                    result.Add(item)
                    item = New ItemsListModel()
                Next
            Catch ex As Exception
                logger.DebugFormat("Ошибка при получении данных из таблицы ItemList{0}", ex.Message)
            End Try
            Return result
        End Function

        ''' <summary>
        ''' Makes one AccountsModel per account row, in table order. ProcArgs.Message is written
        ''' here even when reportProgress is False.
        ''' </summary>
        Private Function MapAccounts(ByVal accountData As AccountDS) As List(Of AccountsModel)
            ProcArgs.Message = "Получаю данные по cчетам"
            Dim result As List(Of AccountsModel) = New List(Of AccountsModel)()
            For i As Integer = 0 To accountData.Account.Count - 1
                Dim accountRow As AccountDS.AccountRow = accountData.Account(i)
                result.Add(MapAccount(accountRow))
            Next
            Return result
        End Function

        ''' <summary>
        ''' Balance is the balance column of the first row GetAll returns, or zero when there are
        ''' none. A failure in any query is logged and yields an empty AccountsModel. MapAccounts
        ''' still adds it, so the list keeps one entry per account.
        ''' </summary>
        Private Function MapAccount(ByVal accountRow As AccountDS.AccountRow) As AccountsModel
            logger.DebugFormat("Получаю данные из таблицы AccountTransactions")
            Try
                Dim income As InternalDS = AccountTransactionBO.GetIncome(accountRow.manproc_id, accountRow.account_id, Nothing, Nothing)
                Dim outcome As InternalDS = AccountTransactionBO.GetOutcome(accountRow.manproc_id, accountRow.account_id, Nothing, Nothing)
                Dim allTransactions As InternalDS = AccountTransactionBO.GetAll(accountRow.manproc_id, accountRow.account_id, True)
                Return New AccountsModel() With {.Balance = If(allTransactions.AccountingAll.Count > 0, allTransactions.AccountingAll(0).balance, Decimal.Zero), .AccountName = If(accountRow.Isaccount_nameNull(), "", accountRow.account_name), .Income = MapIncome(income), .Outcome = MapOutcome(outcome)}
            Catch ex As Exception
                logger.DebugFormat("Ошибка при получении данных из таблицы AccountTransactions {0}", ex.Message)
            End Try
            Return New AccountsModel()
        End Function

        ''' <summary>
        ''' Makes one Transaction per income row: a null amount gives zero, and the category is
        ''' converted with ToString or set to "".
        ''' </summary>
        Private Function MapIncome(ByVal transactions As InternalDS) As List(Of Transaction)
            Dim incomeTable As InternalDS.AccountingIncomeDataTable = transactions.AccountingIncome
            Dim result As List(Of Transaction) = New List(Of Transaction)()
            For i As Integer = 0 To incomeTable.Count - 1
                Dim transaction As Transaction = New Transaction()
                transaction.Amount = If(incomeTable(i).IsamountNull(), Decimal.Zero, incomeTable(i).amount)
                transaction.Category = If(incomeTable(i).IscategoryNull(), "", incomeTable(i).category.ToString())
                result.Add(transaction)
            Next
            Return result
        End Function

        ''' <summary>
        ''' Same mapping as MapIncome, over the outcome table.
        ''' </summary>
        Private Function MapOutcome(ByVal transactions As InternalDS) As List(Of Transaction)
            Dim outcomeTable As InternalDS.AccountingOutcomeDataTable = transactions.AccountingOutcome
            Dim result As List(Of Transaction) = New List(Of Transaction)()
            For i As Integer = 0 To outcomeTable.Count - 1
                Dim transaction As Transaction = New Transaction()
                transaction.Amount = If(outcomeTable(i).IsamountNull(), Decimal.Zero, outcomeTable(i).amount)
                transaction.Category = If(outcomeTable(i).IscategoryNull(), "", outcomeTable(i).category.ToString())
                result.Add(transaction)
            Next
            Return result
        End Function

#Region "IFinan"

        ''' <summary>
        ''' Counts the files in folder whose full path contains fileName as a substring and returns
        ''' the count as text. GenerateReport uses it to suffix a duplicate name. With only name.doc
        ''' present the count is 1, so the copy becomes name(1).doc; with name.doc and name(1).doc
        ''' it is 2. fileName is not changed despite ByRef.
        ''' </summary>
        Private Function CountFile(ByVal folder As String, ByRef fileName As String) As String
            Dim matches As List(Of String) = New List(Of String)()
            Dim files As String() = Directory.GetFiles(folder)
            For i As Integer = 0 To files.Length - 1
                If files(i).Contains(fileName) Then
                    matches.Add(files(i))
                End If
            Next
            Return matches.Count.ToString
        End Function

        ''' <summary>
        ''' Called from the page's script; returns the JSON BuildReport prepared, or Nothing if that
        ''' has not finished.
        ''' </summary>
        Public Function GetContentForReport() As String Implements IFinan.GetContentForReport
            Return ReportContent
        End Function

        ''' <summary>
        ''' Replaces the diagram list with the images sent by the page. Bad JSON is logged and the
        ''' previous list is kept, empty at first. It must run before GenerateReport for the
        ''' diagrams to reach the export.
        ''' </summary>
        Public Sub PushDiagrammArray(ByVal diagramsJson As String) Implements IFinan.PushDiagrammArray
            Try
                diagramImages = serializer.Deserialize(Of List(Of DiagramImage))(diagramsJson)
            Catch ex As Exception
                logger.ErrorFormat("Ошибка при сохранении изображений {0}", ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' The final step, called by the page with its report data. It releases the browser and
        ''' exports HTML with the diagrams. A hidden Word instance then converts that file to .doc,
        ''' and a uniquely named copy goes into the procedure's analysis folder and is opened. It
        ''' relies on reportFolder, debtorFullName and ManProcDate from BuildReport. ProcArgs.State
        ''' becomes Finished only when the Word part succeeds; its failures go to ErrorThread.
        ''' </summary>
        Public Sub GenerateReport(ByVal reportData As String) Implements IFinan.GenerateReport
            browser.Dispose()
            Dim exporter As New HtmlReportExporter
            exporter.ExportReport("",
                    diagramImages,
                    reportData)

            ' The temporary .html and .doc share the exporter's report name and working directory;
            ' any old .html is deleted before writing.
            Dim text_report_path As String = IO.Path.Combine(exporter.WorkingDirectory, $"{exporter.ReportName}.html")
            Dim word_report_path As String = IO.Path.Combine(exporter.WorkingDirectory, $"{exporter.ReportName}.doc")
            If File.Exists(text_report_path) Then File.Delete(text_report_path)
            ' A failure while writing is only logged, and conversion then goes ahead with whatever
            ' file is on disk.
            Dim file_stream As New StreamWriter(text_report_path, False, System.Text.Encoding.UTF8)
            Try
                logger.DebugFormat("Начинаю запись данных отчета в файл {0}", text_report_path & ".html")
                file_stream.WriteLine(exporter.Content)
                file_stream.Close()
            Catch e As Exception
                logger.DebugFormat("Не удалось записать данныe отчета в файл {0} {1}", text_report_path & ".html", e.Message)
            End Try
            Dim objDoc_1 As Word.Document
            objDoc_1 = Nothing
            Try
                Dim objApp As New Word.ApplicationClass
                objApp.Visible = False
                ' Turning off conversion prompts, marking the Normal template as saved and
                ' suppressing alerts keep the hidden Word from stopping on a dialog when it opens
                ' the HTML and quits.
                objApp.Options.ConfirmConversions = False
                objApp.NormalTemplate.Saved = True

                objApp.DisplayAlerts = Word.WdAlertLevel.wdAlertsNone
                objDoc_1 = objApp.Documents.Open(text_report_path)
                objDoc_1.Activate()
                ' SaveAs with format 0 writes the .doc beside the HTML. The cast to _Document
                ' calls the Close method rather than the Close event of the same name.
                objDoc_1.SaveAs(word_report_path, 0)
                CType(objDoc_1, Word._Document).Close()
                objApp.Quit()
                ' Releasing both COM objects after Quit drops this process's references, so the
                ' Word process is not held open by them.
                System.Runtime.InteropServices.Marshal.ReleaseComObject(objDoc_1)
                System.Runtime.InteropServices.Marshal.ReleaseComObject(objApp)
                If File.Exists(text_report_path) Then File.Delete(text_report_path)
                ' A failure to create the folder is only logged; the copy below then fails and
                ' lands in the outer handler.
                Dim path_arbitr_user As String = IO.Path.Combine(reportFolder, "Финансовый aнализ")
                Try
                    If Not IO.Directory.Exists(path_arbitr_user) Then
                        logger.DebugFormat("Директория отсутствует. Создаю директорию {0}", path_arbitr_user)
                        IO.Directory.CreateDirectory(path_arbitr_user)
                    End If
                Catch ex As Exception
                    logger.DebugFormat("Не удается создать директорию {0}. {1}", path_arbitr_user, ex.Message)
                End Try
                'помещаем отчет в папку
                Dim path_folder As String = path_arbitr_user
                ' The name joins the debtor's full name and the build date. When that .doc already
                ' exists, a count suffix from CountFile is added before copying.
                Dim report_name As String = $"Финанализ_{debtorFullName}-{ManProcDate}"
                Dim full_path_report As String = IO.Path.Combine(path_folder, report_name)
                If File.Exists(full_path_report & ".doc") Then
                    Dim count As String = $"({CountFile(path_folder, report_name)})"
                    report_name &= count
                    full_path_report = System.IO.Path.Combine(path_folder, report_name)
                End If

                ' File.Copy does not overwrite, so the target name must be free; the temporary
                ' .doc is removed afterwards.
                File.Copy(word_report_path, full_path_report & ".doc")
                If File.Exists(word_report_path) Then
                    File.Delete(word_report_path)
                End If
                ' The document opens through OpenDocumentInPDF only in a trial configuration and
                ' for a manager whose name equals the fixed name here; otherwise a new visible
                ' Word instance opens it.
                Dim visibility As Boolean = IIf(ManagerBO.GetManagerName(managerId, False, Nothing, False).Equals("Тестов Тест Тестович"), True, False)
                If StartupModule.PendingConfig.IsTrial AndAlso visibility Then
                    GALRIRIX.GARTARO.Reports.BO.ComBO.OpenDocumentInPDF(full_path_report & ".doc")
                    ProcArgs.State = GALRIRIX.Common.Sys.State.Finished
                Else
                    ' This Word instance is left running for the user, so it is neither quit nor
                    ' released here. Finished is set before Open, so progress watchers see
                    ' completion while Word is still loading.
                    Dim app_copy_To As New Word.ApplicationClass
                    app_copy_To.Visible = False
                    app_copy_To.Options.ConfirmConversions = False
                    ProcArgs.State = GALRIRIX.Common.Sys.State.Finished
                    app_copy_To.Visible = True
                    app_copy_To.Documents.Open(full_path_report & ".doc")
                End If
            Catch ex As Exception
                logger.ErrorFormat("Ошибка при создании документа {0}", ex.Message)
                ErrorThread(ex)
            End Try
            ' Reached after success and after a handled failure alike; Dispose only logs.
            Dispose()
        End Sub

        ''' <summary>
        ''' Holds no resources itself and only writes a log line; the browser is released in
        ''' GenerateReport.
        ''' </summary>
        Public Sub Dispose() Implements IFinan.Dispose
            logger.DebugFormat("Высвобождение объекта")
        End Sub

#End Region

    End Class
End Namespace
