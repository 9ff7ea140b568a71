' Builds the recipient data for one manager procedure and serializes it as JSON: default
' recipients (court, debtor, declarant, SRO, Rosreestr, tax office), creditor-registry entries,
' debtor info and the short procedure name. An instance is bound to one procedure id; the
' constructor loads that procedure's row once, and the private Add* helpers and GetAllCreditors
' read from it. Each data source is fetched inside its own Try block, so a failing source is
' logged and skipped while the others are still returned. Shared helpers build single court or
' debtor models, describe and format chosen recipients, and decide whether a recipient field may
' be edited for a given template and report.
Imports System.ComponentModel
Imports log4net
Imports Newtonsoft.Json
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Domain
Imports GALRIRIX.GARTARO.Domain.Enums
Imports GALRIRIX.GARTARO.Domain.RecipientsSearch
Imports GALRIRIX.GARTARO.Domain.Search
Imports GALRIRIX.GARTARO.RecipientsSerialization
Imports GALRIRIX.GARTARO.Common

Namespace CreditorClaims
Public Class RecipientsBuilder
    ''' <summary>
    ''' Procedure id fixed at construction; the court, IFNS and Rosreestr lookups and GetDebtorInfo
    ''' query by it.
    ''' </summary>
    Private ReadOnly _manProcId As Guid
    ''' <summary>
    ''' First procedure row loaded once in the constructor; supplies debtor, declarant, manager and
    ''' procedure type ids to the builders.
    ''' </summary>
    Private ReadOnly _managerProcedure As ManagerProcedureDS.ManagerProcedureRow

    Private Shared ReadOnly _log As ILog = LogManager.GetLogger(GetType(RecipientsBuilder))
    ''' <summary>
    ''' Lazily built map from a report id to the template ids whose recipient field is locked; see
    ''' IsRecipientEditable.
    ''' </summary>
    Private Shared _docWithoutDebtor As Dictionary(Of Guid, IEnumerable(Of Guid))
    Public Shared ReadOnly Property DocWithoutDebtor() As Dictionary(Of Guid, IEnumerable(Of Guid))
        Get
            ' Built on first access and then kept for the life of the process; later reads return
            ' the same dictionary instance.
            If _docWithoutDebtor Is Nothing Then _docWithoutDebtor = CreateDocWithoutDebtor()
            Return _docWithoutDebtor
        End Get
    End Property
    ''' <summary>
    ''' Text returned by DescribeRecipients when nothing is selected ("Select…").
    ''' </summary>
    Private Const SelectText As String = "Выбрать…"
    ''' <summary>
    ''' Three word forms passed with a count to GetNumEnding, so the noun can be matched to the
    ''' number of recipients.
    ''' </summary>
    Private Shared ReadOnly RecipientWordForms As String() = {"получатель", "получателя", "получателей"}
    ''' <summary>
    ''' Matching forms of the "selected" participle, used the same way as RecipientWordForms.
    ''' </summary>
    Private Shared ReadOnly SelectedWordForms As String() = {"Выбран", "Выбрано", "Выбрано"}
    ''' <summary>
    ''' Ids checked by IsRecipientEditable as template ids and by FormatRecipientField as procedure
    ''' ids; membership locks editing or is passed through as formatting flags.
    ''' </summary>
    Public Shared ReadOnly _exemptContactIds As IEnumerable(Of Guid) = {New Guid("000001b4-0000-0000-0000-000000000000"), New Guid("000001b3-0000-0000-0000-000000000000"),
                                                                         New Guid("00000032-0000-0000-0000-000000000000"), New Guid("000001cd-0000-0000-0000-000000000000")}

    ''' <summary>
    ''' Procedure types for which IsRecipientEditable returns False whatever the template is.
    ''' </summary>
    Public Shared ReadOnly _noDebtorProcedureIds As IEnumerable(Of Guid) = {DBCommon.GetGuid(DBCommon.ManagerProcedureType.PorjectGroup),
                                                          DBCommon.GetGuid(DBCommon.ManagerProcedureType.ProjectGroupXML),
                                                          DBCommon.GetGuid(DBCommon.ManagerProcedureType.Meeting),
                                                          DBCommon.GetGuid(DBCommon.ManagerProcedureType.ElectronicMeeting),
                                                          DBCommon.GetGuid(DBCommon.ManagerProcedureType.FinalMeeting),
                                                          DBCommon.GetGuid(DBCommon.ManagerProcedureType.ElectronicFinalMeeting)}
    ''' <summary>
    ''' Precondition: the procedure must exist, because indexing row 0 of an empty table throws and
    ''' the builder cannot be created.
    ''' </summary>
    Public Sub New(as_ManProcId As Guid)
        _manProcId = as_ManProcId
        _managerProcedure = ManagerProcedureBO.GetByManProcId(as_ManProcId).ManagerProcedure(0)
    End Sub

    ''' <summary>
    ''' Each key maps to a one-element array, so IsRecipientEditable matches exactly one template
    ''' per listed report.
    ''' </summary>
    Private Shared Function CreateDocWithoutDebtor() As Dictionary(Of Guid, IEnumerable(Of Guid))
        Dim as_DocumentId As New Dictionary(Of Guid, IEnumerable(Of Guid))

        as_DocumentId.Add(New Guid("00000004-0000-0000-0000-000000000000"), {New Guid("00002888-0000-0000-0000-000000000000")})
        as_DocumentId.Add(New Guid("00000008-0000-0000-0000-000000000000"), {New Guid("00002888-0000-0000-0000-000000000000")})

        Return as_DocumentId
    End Function

    ''' <summary>
    ''' Returns the column value as a string, or an empty string when conversion fails.
    ''' </summary>
    Private Shared Function GetFieldValue(row As DataRow, columnName As String) As String
        Dim result As String = String.Empty
        Try
            ' A database null is DBNull rather than Nothing, so it reaches CType, throws and is
            ' turned into an empty string by the Catch, as is a missing column.
            If IsNothing(row(columnName)) Then
                result = String.Empty
            Else
                result = CType(row(columnName), String)
            End If
        Catch ex As Exception
            result = String.Empty
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Returns search settings as JSON and never throws; failures yield a serialized object with
    ''' empty values instead.
    ''' </summary>
    Public Function GetSearchSettingsJson() As String
        Try
            Dim searchToken As String = String.Empty
            Dim searchAvailable As Boolean = True
            ' A license that cannot be read only disables search: the token stays empty,
            ' SearchAvailable becomes False, and the rest of the settings are still filled in.
            Try
                searchToken = LicenseService.License.license_id
            Catch ex As Exception
                searchAvailable = False
            End Try
            Dim searchUrl = $"{GALRIRIX.GARTARO.Common.Settings.Instance.ALinkAnalytics}"

            ' Support counts as active while its end date is now or later.
            Dim supportIsActive As Boolean = GartaroState.MaxSupportDate >= Date.Now

            Return JsonConvert.SerializeObject(New SearchOptions() With {.Token = searchToken, .SearchUrl = searchUrl,
                                                                          .SupportIsActive = supportIsActive, .SearchAvailable = searchAvailable,
                                                                          .Version = GALRIRIX.GARTARO.Common.Settings.Instance.PRODUCT_VERSION_FULL})
        Catch exNet As Exception
            Return JsonConvert.SerializeObject(New SearchOptions() With {.Token = String.Empty, .SearchUrl = String.Empty,
                                                                          .SupportIsActive = False, .SearchAvailable = False,
                                                                          .Version = GALRIRIX.GARTARO.Common.Settings.Instance.PRODUCT_VERSION_FULL})
        End Try


    End Function

    ''' <summary>
    ''' Combines default recipients, debtor info, creditors and the short procedure name into one
    ''' JSON payload for this procedure.
    ''' </summary>
    Public Function GetRecipientsJson() As String
        Dim json As String
        Try

            ' The Add* helpers and GetAllCreditors catch their own errors, so only a failure in
            ' GetDebtorInfo or the procedure-name lookup reaches the outer Catch.
            Dim contactContentModel = New RecipientsContentModel() _
                                          With _
                                              {.AllTypesResponse = GetDefaultRecipients(), .DebtorInfo = GetDebtorInfo(),
                                               .AllCreditorResponse = GetAllCreditors(), .ProcType = DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(_managerProcedure.procedure_id))}

            json = JsonConvert.SerializeObject(contactContentModel)
        Catch ex As Exception
            _log.Error("Произошла ошибка при получении данных для получателей", ex)
            ' On failure an empty model is serialized, so callers still get valid JSON.
            json = JsonConvert.SerializeObject(New RecipientsContentModel())
        End Try

        Return json
    End Function

    Private Function GetDebtorInfo() As Object
        ' Loads the procedure again by id rather than reading the cached row, then asks for that
        ' procedure's debtor info.
        Return BO.DeptorBO.GetDebtorInfo(BO.ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0).deptor_id)
    End Function

    ''' <summary>
    ''' Registry rows name their address columns with a leading underscore; isRegistryRow picks that
    ''' set of names.
    ''' </summary>
    Private Function GetCreditorAddress(row As DataRow, Optional isRegistryRow As Boolean = False) As String
        Dim as_FullAddress As String = String.Empty
        Dim amp_FactAddress As String = String.Empty
        ' Both addresses are built first, then the second set ("post_index" and so on) is used
        ' only if the first ("post_index2" and so on) is empty.
        Try
            If isRegistryRow Then
                as_FullAddress = StringUtils.GetFullAddress(GetFieldValue(row, "_post_index2"), GetFieldValue(row, "_region2"), GetFieldValue(row, "_city2"), GetFieldValue(row, "_a_address2"))
                amp_FactAddress = StringUtils.GetFullAddress(GetFieldValue(row, "_post_index"), GetFieldValue(row, "_region"), GetFieldValue(row, "_city"), GetFieldValue(row, "_a_address"))
            Else
                as_FullAddress = StringUtils.GetFullAddress(GetFieldValue(row, "post_index2"), GetFieldValue(row, "region2"), GetFieldValue(row, "city2"), GetFieldValue(row, "a_address2"))
                amp_FactAddress = StringUtils.GetFullAddress(GetFieldValue(row, "post_index"), GetFieldValue(row, "region"), GetFieldValue(row, "city"), GetFieldValue(row, "a_address"))
            End If
        Catch ex As Exception
            _log.Error("Произошла ошибка при получени адреса в Получателях", ex)
        End Try

        ' If the first set is empty, the second set is returned; if building threw, whatever was
        ' built before the error is used.
        If String.IsNullOrEmpty(as_FullAddress) Then
            Return amp_FactAddress
        Else
            Return as_FullAddress
        End If
    End Function


    ''' <summary>
    ''' Order in the list is court, debtor, declarant, SRO, Rosreestr, IFNS; any entry whose lookup
    ''' finds nothing or fails is left out, and the others keep their order.
    ''' </summary>
    Private Function GetDefaultRecipients() As List(Of DefaultRecipientsModel)

        Dim recipients As New List(Of DefaultRecipientsModel)

        AddCourt(recipients)

        AddDebtor(recipients, _managerProcedure.deptor_id)

        AddDeclarant(recipients, _managerProcedure)

        AddSro(recipients, _managerProcedure.manager_id)

        AddRosreestr(recipients)

        AddIfns(recipients)

        Return recipients
    End Function

    Private Sub AddCourt(ByRef recipients As List(Of DefaultRecipientsModel))
        Try
            Dim court As ContactDS.ContactRow = ManagerProcedureBO.GetCourt(_manProcId)
            If (Not IsNothing(court)) Then
                ' Title is the court's lastname column; ContactId carries the court contact id for
                ' later matching.
                recipients.Add(New DefaultRecipientsModel() With {.Title = court.lastname, .Address = GetContactAddress(court), .RecipientType = "recipient", .Value = "Суд", .ContactId = court.contact_id.ToString()})
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при получении данных арбитражного суда: {0}", ex.Message)
        End Try
    End Sub

    Private Sub AddDebtor(ByRef recipients As List(Of DefaultRecipientsModel), as_DeptorId As Guid)
        Try
            Dim debtor As DeptorDS.DeptorRow = DeptorBO.GetById(as_DeptorId).Deptor(0)
            If (Not IsNothing(debtor)) Then
                ' The debtor entry carries no contact id of its own, unlike the court and
                ' declarant entries.
                recipients.Add(New DefaultRecipientsModel() With {.Title = debtor.name, .Address = GetContactAddress(debtor), .RecipientType = "recipient", .Value = "Должник", .ContactId = System.Guid.Empty.ToString()})
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при получении данных должника: {0}", ex.Message)
        End Try
    End Sub

    Private Sub AddDeclarant(ByRef recipients As List(Of DefaultRecipientsModel), procedureRow As ManagerProcedureDS.ManagerProcedureRow)
        Try
            ' Declarant id is optional on a procedure; when it is null no declarant entry is
            ' added.
            If Not procedureRow.Isdeclarant_idNull() Then
                Dim as_Declar As ContactDS.ContactRow = ContactBO.GetById(procedureRow.declarant_id, Nothing).Contact(0)
                If Not IsNothing(as_Declar) Then
                    recipients.Add(New DefaultRecipientsModel() With {.Title = as_Declar.lastname, .Address = GetContactAddress(as_Declar), .RecipientType = "recipient", .Value = "Заявитель", .ContactId = as_Declar.contact_id.ToString()})
                End If
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при получении данных заявителя по делу: {0}", ex.Message)
        End Try
    End Sub

    Private Sub AddSro(ByRef recipients As List(Of DefaultRecipientsModel), as_ManagerId As Guid)
        Try
            Dim manager As ManagerDS.ManagerRow = ManagerBO.GetById(as_ManagerId).Manager(0)
            If (Not IsNothing(manager)) Then
                ' SRO comes from the manager's record: memberof as name, sro_address as the
                ' address, without splitting into address parts.
                recipients.Add(New DefaultRecipientsModel() With {.Title = manager.memberof, .Address = manager.sro_address, .RecipientType = "recipient", .Value = "СРО", .ContactId = System.Guid.Empty.ToString()})
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при получении данных СРО: {0}", ex.Message)
        End Try
    End Sub

    Private Sub AddIfns(ByRef recipients As List(Of DefaultRecipientsModel))
        Try
            ' The result is late-bound, so shortname, address and contact_id are resolved at run
            ' time; a missing member throws and is logged by the Catch.
            Dim ifnsInfo As Object = ManagerProcedureBO.GetIFNSInfo(_manProcId)
            If (Not IsNothing(ifnsInfo)) Then
                recipients.Add(New DefaultRecipientsModel() With {.Title = CStr(ifnsInfo.shortname), .Address = CStr(ifnsInfo.address), .RecipientType = "recipient", .Value = "ФНС", .ContactId = ifnsInfo.contact_id.ToString()})
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при получении данных ФНС: {0}", ex.Message)
        End Try
    End Sub

    Private Sub AddRosreestr(ByRef recipients As List(Of DefaultRecipientsModel))
        Try
            ' Read late-bound in the same way as the IFNS info.
            Dim rosreestrInfo As Object = ManagerProcedureBO.GetRosreestInfo(_manProcId)
            If (Not IsNothing(rosreestrInfo)) Then
                recipients.Add(New DefaultRecipientsModel() With {.Title = CStr(rosreestrInfo.shortname), .Address = CStr(rosreestrInfo.address), .RecipientType = "recipient", .Value = "Росреестр", .ContactId = rosreestrInfo.contact_id.ToString()})
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при получении данных Росреестра: {0}", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns creditors from the registry (excluding the current one, per the BO call), one entry
    ''' per distinct name, marked as included or excluded.
    ''' </summary>
    Private Function GetAllCreditors() As List(Of DefaultRecipientsModel)

        Dim recipients As New List(Of DefaultRecipientsModel)
        Try


            Dim as_CrRegDS As New CreditorRegistryDS()
            CreditorRegistryBO.GetAllByManProcIdWithoutCurrent(_manProcId, as_CrRegDS)
            'удаление строк в таблице get_creditor_registry_whith_customers где registry_id и root_id не равны, т.е. дублируют строки если у кредитора более 1 контакта

            For i As Integer = as_CrRegDS.CreditorRegistry.Count - 1 To 0 Step -1
                Dim CreditorRegistryRow As CreditorRegistryDS.CreditorRegistryRow = as_CrRegDS.CreditorRegistry(i)
                If CreditorRegistryRow.registry_id <> CreditorRegistryRow.root_id Then as_CrRegDS.CreditorRegistry.RemoveCreditorRegistryRow(CreditorRegistryRow)
            Next

            Dim as_CreditorRowname As New List(Of String)

            ' The first row for a name wins; a later row with the same name is skipped even if its
            ' contact differs.
            For Each CreditorRegistryRow As CreditorRegistryDS.CreditorRegistryRow In as_CrRegDS.CreditorRegistry
                ' Rows in registry state 2 or 3 are left out; state 0 becomes "includeCreditors"
                ' and any other state, e.g. 1, becomes "excludeCreditors".
                If ((Not as_CreditorRowname.Contains(CreditorRegistryRow._name))) AndAlso (CreditorRegistryRow._registry_state <> 2 AndAlso CreditorRegistryRow._registry_state <> 3) Then
                    ' Creditor rows carry their address in the underscore-prefixed columns, so the
                    ' isRegistryRow flag is passed as True here.
                    recipients.Add(New DefaultRecipientsModel() With {.Title = CreditorRegistryRow._name, .Address = GetCreditorAddress(CreditorRegistryRow, True), .RecipientType = "category", .Value = If(CreditorRegistryRow._registry_state = 0, "includeCreditors", "excludeCreditors"), .ContactId = CreditorRegistryRow.contact_id.ToString()})
                    as_CreditorRowname.Add(CreditorRegistryRow._name)
                End If
            Next
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при получении данных всех кредиторов: {0}", ex.Message)
        End Try

        Return recipients
    End Function

    ''' <summary>
    ''' Builds the court entry from a procedure id without an instance; returns Nothing when no
    ''' court is found or the lookup fails, so callers must check.
    ''' </summary>
    Public Shared Function CreateCourtRecipient(as_ManProcId As Guid) As DefaultRecipientsModel
        Try
            Dim court As ContactDS.ContactRow = ManagerProcedureBO.GetCourt(as_ManProcId)
            If (Not IsNothing(court)) Then
                Return New DefaultRecipientsModel() With {.Title = court.lastname, .Address = GetContactAddress(court), .RecipientType = "recipient", .Value = "Суд", .ContactId = court.contact_id.ToString()}
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при получении данных арбитражного суда: {0}", ex.Message)
        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' Same court lookup, producing a RecipientsModel in which Title holds the role ("Суд") and
    ''' SenderName the court name.
    ''' </summary>
    Public Shared Function CreateCourtRecipientModel(as_ManProcId As Guid) As RecipientsModel
        Try
            Dim court As ContactDS.ContactRow = ManagerProcedureBO.GetCourt(as_ManProcId)
            If (court IsNot Nothing) Then
                Return New RecipientsModel() With {.Address = GetContactAddress(court), .Contact_id = court.contact_id.ToString(), .SenderName = court.lastname, .Title = "Суд"}
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при получении данных арбитражного суда: {0}", ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Debtor counterpart of CreateCourtRecipientModel; returns Nothing on missing data or failure.
    ''' </summary>
    Public Shared Function CreateDebtorRecipientModel(as_DeptorId As Guid) As RecipientsModel
        Try
            Dim debtor As DeptorDS.DeptorRow = DeptorBO.GetById(as_DeptorId).Deptor(0)
            If (debtor IsNot Nothing) Then
                Return New RecipientsModel() With {.Address = GetContactAddress(debtor), .Contact_id = System.Guid.Empty.ToString(), .SenderName = debtor.name, .Title = "Должник"}
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при получении данных должника: {0}", ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Prefers the address from the "2"-suffixed columns and falls back to the unsuffixed set;
    ''' returns an empty string if building either address throws.
    ''' </summary>
    Private Shared Function GetContactAddress(row As DataRow) As String
        Try
            Dim as_FullAddress = StringUtils.GetFullAddress(GetFieldValue(row, "post_index2"), GetFieldValue(row, "region2"), GetFieldValue(row, "city2"), GetFieldValue(row, "a_address2"))
            If (Not String.IsNullOrEmpty(as_FullAddress)) Then
                Return as_FullAddress
            End If
            Return StringUtils.GetFullAddress(GetFieldValue(row, "post_index"), GetFieldValue(row, "region"), GetFieldValue(row, "city"), GetFieldValue(row, "a_address"))
        Catch ex As Exception
            _log.Error("Произошла ошибка при получени адреса в Получателях", ex)
        End Try
        Return String.Empty
    End Function

#Region "Recipients cards"

    ''' <summary>
    ''' Null or empty input gives "Выбрать…"; otherwise the text has the form "&lt;selected
    ''' form&gt;: &lt;count&gt; &lt;recipient form&gt;", with both words chosen from the count.
    ''' </summary>
    Public Shared Function DescribeRecipients(recipients As IEnumerable(Of RecipientsModel)) As String
        If recipients IsNot Nothing AndAlso recipients.Any() Then
            Dim selectedCount = recipients.Count
            Return $"{StringUtils.GetNumEnding(selectedCount, SelectedWordForms)}: {selectedCount} {StringUtils.GetNumEnding(selectedCount, RecipientWordForms)}"
        End If

        Return SelectText
    End Function

    ''' <summary>
    ''' A null list gives an empty string; otherwise formatting is delegated, with procedure-id
    ''' membership in _exemptContactIds passed as both flags.
    ''' </summary>
    Public Shared Function FormatRecipientField(as_GuidCardRec As Guid, as_GuidProcedure As Guid, type As String, recipients As IEnumerable(Of RecipientsModel)) As String
        If recipients IsNot Nothing Then
            Return RecipientsTextBuilder.Create(as_GuidCardRec, type, recipients, _exemptContactIds.Contains(as_GuidProcedure), _exemptContactIds.Contains(as_GuidProcedure))
        End If

        Return String.Empty
    End Function

    ''' <summary>
    ''' Editing is refused in three cases: the template id is in _exemptContactIds; the report id is
    ''' a DocWithoutDebtor key whose array holds the template; or the report id is a no-debtor
    ''' procedure id. For example, report 00000004-… with template 00002888-… returns False.
    ''' </summary>
    Public Shared Function IsRecipientEditable(as_DocTemplateId As Guid, rpt_Id As Guid) As Boolean
        Return Not (_exemptContactIds.Contains(as_DocTemplateId) OrElse (DocWithoutDebtor.ContainsKey(rpt_Id) AndAlso DocWithoutDebtor(rpt_Id).Contains(as_DocTemplateId)) OrElse
                    _noDebtorProcedureIds.Contains(rpt_Id))
    End Function


#End Region

End Class
End Namespace
