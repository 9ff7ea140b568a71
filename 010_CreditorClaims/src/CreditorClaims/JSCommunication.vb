' Holds the logic behind the deals page's script calls, split into two classes. DealsReport loads
' and saves the deals JSON on the current managed procedure's record. It also picks a document
' template from the procedure type and preference, opens the document generation dialog and
' records analytics events. DealsScriptBridge implements IDealsExternal and forwards each call to
' one DealsReport, or sends analytics itself. LoadDealsJson fills procedureDS and procedureRow,
' and SaveDealsJson and OpenFictiousBankruptcyDocument reuse them, so the page must fetch its
' content before saving or opening a conclusion. analyticsActionName passes from
' OpenFictiousBankruptcyDocument to the dialog's open-button handler.
Imports Newtonsoft.Json
Imports GALRIRIX.GARTARO.Analytics
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.DBCommon
Imports GALRIRIX.GARTARO.Domain.Deals
Imports GALRIRIX.GARTARO.Domain.Search
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.WebForms.Interfaces

Namespace CreditorClaims
Public Class DealsReport
    ''' <summary>
    ''' Written only by LogDealsMessage, always at Error level.
    ''' </summary>
    Private ReadOnly logger As log4net.ILog = log4net.LogManager.GetLogger(GetType(DealsReport))

    ''' <summary>
    ''' Cached by LoadDealsJson. SaveDealsJson edits procedureRow and then updates procedureDS, so
    ''' both must come from the same load.
    ''' </summary>
    Private procedureRow As ManagerProcedureDS.ManagerProcedureRow
    Private procedureDS As ManagerProcedureDS
    ''' <summary>
    ''' Template ids grouped by procedure. The plain ids serve receivership, absent debtor and
    ''' external administration, the Rd ids debt restructuring and the Ri ids property sale, as
    ''' chosen in GetDocumentId.
    ''' </summary>
    Private defaultDocumentId As Guid = New Guid("{00002878-0000-0000-0000-000000000000}")
    Private defaultPhysicalDocumentId As Guid = New Guid("{0000289F-0000-0000-0000-000000000000}")
    Private unequalCounterDocumentId As Guid = New Guid("{000001E6-0000-0000-0000-000000000000}")
    Private unequalCounterRdDocumentId As Guid = New Guid("{000001E7-0000-0000-0000-000000000000}")
    Private unequalCounterRiDocumentId As Guid = New Guid("{000001E8-0000-0000-0000-000000000000}")
    Private preferenceP2DocumentId As Guid = New Guid("{000001E9-0000-0000-0000-000000000000}")
    Private preferenceP2RdDocumentId As Guid = New Guid("{000001EA-0000-0000-0000-000000000000}")
    Private preferenceP2RiDocumentId As Guid = New Guid("{000001EB-0000-0000-0000-000000000000}")
    Private preferenceP3DocumentId As Guid = New Guid("{000001EC-0000-0000-0000-000000000000}")
    Private preferenceP3RdDocumentId As Guid = New Guid("{000001ED-0000-0000-0000-000000000000}")
    Private preferenceP3RiDocumentId As Guid = New Guid("{000001EE-0000-0000-0000-000000000000}")
    ''' <summary>
    ''' Set by OpenFictiousBankruptcyDocument for codes 10557 and 10556 and read later by
    ''' OnOpenButtonClick. Other codes leave the previous value in place.
    ''' </summary>
    Private analyticsActionName As String = String.Empty
    ''' <summary>
    ''' Action ids per procedure, returned by GetActionId and paired with a document id to find the
    ''' template group.
    ''' </summary>
    Private receivershipActionId As Guid = New Guid("{00000536-0000-0000-0000-000000000000}")
    Private externalAdministrationActionId As Guid = New Guid("{000004C0-0000-0000-0000-000000000000}")
    Private absentDebtorActionId As Guid = New Guid("{00000521-0000-0000-0000-000000000000}")
    Private debtRestructuringActionId As Guid = New Guid("{00000482-0000-0000-0000-000000000000}")
    Private propertySaleActionId As Guid = New Guid("{00000494-0000-0000-0000-000000000000}")
    ''' <summary>
    ''' Replaces the code-derived document id for code 10557 when the procedure is debt
    ''' restructuring.
    ''' </summary>
    Private fictiousRdDocumentId As Guid = New Guid("{0000293B-0000-0000-0000-000000000000}")
    Private fictiousDocumentId As Guid = New Guid("{0000293D-0000-0000-0000-000000000000}")
    ''' <summary>
    ''' Used as the action filter in OpenFictiousBankruptcyDocument. Procedures other than these two
    ''' search with Guid.Empty.
    ''' </summary>
    Private debtRestructuringEventId As Guid = New Guid("{00000483-0000-0000-0000-000000000000}")
    Private propertySaleEventId As Guid = New Guid("{00000492-0000-0000-0000-000000000000}")

    ''' <summary>
    ''' Parent for the dialogs this class opens. It is Nothing when the bridge is built with its
    ''' parameterless constructor.
    ''' </summary>
    Private ownerForm As Form

    Public Sub New(owner As Form)
        ownerForm = owner
    End Sub

    ''' <summary>
    ''' Read from the controller singleton on every access, so a procedure switch is seen at once.
    ''' The DirectCast throws if the instance is not a MainMenuController.
    ''' </summary>
    Public ReadOnly Property GARTAROState As GartaroState
        Get
            Return DirectCast(GARTAROBaseController.Instance, MainMenuController).GARTAROState
        End Get
    End Property

    ''' <summary>
    ''' Receives diagnostic text from the page script and logs it at Error level whatever its
    ''' content.
    ''' </summary>
    Public Sub LogDealsMessage(message As String)
        logger.[Error](String.Format("Deals (js side): {0}", message))
    End Sub

    ''' <summary>
    ''' Debt restructuring and property sale fall back to defaultPhysicalDocumentId for an unmatched
    ''' preference, while the other three procedures fall back to defaultDocumentId. For example,
    ''' debt restructuring with PreferenceP2 gives preferenceP2RdDocumentId.
    ''' </summary>
    Private Function GetDocumentId(procedureId As Guid, preference As PreferenceType) As Guid
        ' Receivership, absent debtor and external administration share one set of template ids.
        If (procedureId = GetGuid(ManagerProcedureType.Receivership)) OrElse (procedureId = GetGuid(ManagerProcedureType.AbsentDebtor)) OrElse (procedureId = GetGuid(ManagerProcedureType.ExternalAdministration)) Then
            Select Case preference
                Case PreferenceType.UnequalCounter
                    Return unequalCounterDocumentId
                Case PreferenceType.PreferenceP2
                    Return preferenceP2DocumentId
                Case PreferenceType.PreferenceP3
                    Return preferenceP3DocumentId
                Case Else
                    Return defaultDocumentId
            End Select
        End If
        If procedureId = GetGuid(ManagerProcedureType.DebtRestructuring) Then
            Select Case preference
                Case PreferenceType.UnequalCounter
                    Return unequalCounterRdDocumentId
                Case PreferenceType.PreferenceP2
                    Return preferenceP2RdDocumentId
                Case PreferenceType.PreferenceP3
                    Return preferenceP3RdDocumentId
                Case Else
                    Return defaultPhysicalDocumentId
            End Select
        End If
        If procedureId = GetGuid(ManagerProcedureType.PropertySale) Then
            Select Case preference
                Case PreferenceType.UnequalCounter
                    Return unequalCounterRiDocumentId
                Case PreferenceType.PreferenceP2
                    Return preferenceP2RiDocumentId
                Case PreferenceType.PreferenceP3
                    Return preferenceP3RiDocumentId
                Case Else
                    Return defaultPhysicalDocumentId
            End Select
        End If
    End Function

    ''' <summary>
    ''' Short procedure label used as the analytics label. An empty result makes GenerateDealsReport
    ''' skip its analytics event.
    ''' </summary>
    Private Function GetProcedureMark(procedureId As Guid) As String
        If procedureId = GetGuid(ManagerProcedureType.Receivership) Then
            Return "КП"
        End If
        If procedureId = GetGuid(ManagerProcedureType.AbsentDebtor) Then
            Return "ОД"
        End If
        If procedureId = GetGuid(ManagerProcedureType.ExternalAdministration) Then
            Return "ВУ"
        End If
        If procedureId = GetGuid(ManagerProcedureType.DebtRestructuring) Then
            Return "РД"
        End If
        If procedureId = GetGuid(ManagerProcedureType.PropertySale) Then
            Return "РИ"
        End If
        Return String.Empty
    End Function

    Private Function GetActionId(procedureId As Guid) As Guid
        If procedureId = GetGuid(ManagerProcedureType.Receivership) Then
            Return receivershipActionId
        End If
        If procedureId = GetGuid(ManagerProcedureType.AbsentDebtor) Then
            Return absentDebtorActionId
        End If
        If procedureId = GetGuid(ManagerProcedureType.ExternalAdministration) Then
            Return externalAdministrationActionId
        End If
        If procedureId = GetGuid(ManagerProcedureType.DebtRestructuring) Then
            Return debtRestructuringActionId
        End If
        If procedureId = GetGuid(ManagerProcedureType.PropertySale) Then
            Return propertySaleActionId
        End If
    End Function

    ''' <summary>
    ''' Called from script with the deals JSON and a preference number, which is matched against the
    ''' PreferenceType values. It finds the template group for the procedure and opens the
    ''' generation dialog modally with the JSON.
    ''' </summary>
    Public Sub GenerateDealsReport(json As String, preference As Integer)
        ' Raises the serializer's default length limit so large deal lists do not throw during
        ' deserialization.
        Dim serializer As New System.Web.Script.Serialization.JavaScriptSerializer() With {
            .MaxJsonLength = Integer.MaxValue
        }
        ' Runs before the Try, so an exception here is not shown through the template-not-found
        ' alert below.
        Dim jsonModel As Сделки = serializer.Deserialize(Of Сделки)(json)

        Dim mp As ManagerProcedureDS = BO.ManagerProcedureBO.GetByManProcId(GARTAROState.ManProcId)

        Try
            ' Observation procedures stop here with an information message, and no dialog is
            ' opened.
            If GARTAROState.ProcedureID = GetGuid(ManagerProcedureType.Observation) Then
                Alert.Info(Nothing, "Формирование искового заявления по выбранному основанию недоступно в процедуре наблюдения в соответствии со ст. 66 Федерального закона «О несостоятельности (банкротстве)» от 26.10.2002 г. № 127-ФЗ")
                Return
            End If

            Dim documentId As Guid = GetDocumentId(GARTAROState.ProcedureID, preference)
            Dim actionId As Guid = GetActionId(GARTAROState.ProcedureID)

            Dim mark As String = GetProcedureMark(GARTAROState.ProcedureID)

            ' Indexing row 0 throws when the lookup finds nothing. That exception lands in the
            ' Catch and is reported as a missing template.
            Dim documentGroup As DocumentGroupValuesDS.DocumentGroupValuesRow = BO.DocumentGroupValuesBO.GetByDocumentIdAndActionID(documentId, actionId).DocumentGroupValues(0)

            Dim bc As New DocumentGenerationForm(GARTAROState.ManProcId, documentGroup.action_id, documentGroup.document_id, ownerForm, True, Nothing, Nothing, json)

            ' Blocks until the dialog closes, so the analytics event below is sent only
            ' afterwards.
            bc.ShowDialog(Nothing)

            If Not String.IsNullOrEmpty(mark) Then _
                GoogleAnalytics.Instance().SendAction("Анализ сделок", "Заявление о признании недействительной сделки", mark)
        Catch ex As Exception
            ' Every exception in the block, not only a missing row, is reported with this same
            ' message.
            Alert.[Error]("Не найден шаблон документа", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Null or empty JSON is ignored, so a blank payload never overwrites stored deals. It writes
    ''' through the row cached by LoadDealsJson.
    ''' </summary>
    Public Sub SaveDealsJson(json As String)
        If Not String.IsNullOrEmpty(json) Then
            procedureRow.deal_json = json
            BO.ManagerProcedureBO.Update(procedureDS, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Reloads the procedure record on every call and caches its first row for later saves.
    ''' Indexing row 0 throws when there is no record. A null column yields "{}", so the script
    ''' receives an empty JSON object rather than nothing.
    ''' </summary>
    Public Function LoadDealsJson() As String

        procedureDS = BO.ManagerProcedureBO.GetByManProcId(GARTAROState.ManProcId)

        procedureRow = procedureDS.ManagerProcedure(0)

        If Not procedureRow.Isdeal_jsonNull Then
            Return procedureRow.deal_json
        Else
            Return "{}"
        End If

    End Function

    ''' <summary>
    ''' Reads deals from the cached row, not from the page, so it reflects the last load or save
    ''' rather than unsaved edits. The document id comes from the numeric code through
    ''' Util.ConvertIntToGuid, unless code 10557 under debt restructuring swaps it.
    ''' </summary>
    Public Sub OpenFictiousBankruptcyDocument(documentCode As Integer)

        Dim jsonModel As List(Of Сделки) = Nothing
        If (Not procedureRow.Isdeal_jsonNull) AndAlso (Not String.IsNullOrEmpty(procedureRow.deal_json)) Then _
            jsonModel = JsonConvert.DeserializeObject(Of BankrupsyModel)(procedureRow.deal_json).Сделки _
        Else _
            jsonModel = New List(Of Сделки)()
        ' With no deals the user must confirm. Cancel returns, and OK continues without deal data.
        If jsonModel.Count = 0 Then
            Dim message As String = "Данные по сделкам не заполнены." + vbCrLf + "Документ будет сформирован без информации о сделках"
            If Not Alert.OkCancel(Nothing, message) Then Return
        End If
        Dim documentId As Guid = Util.ConvertIntToGuid(documentCode)
        Dim eventId As Guid = Guid.Empty
        Dim txt As String = String.Empty
        ' Any code other than these two keeps the converted id and leaves analyticsActionName
        ' unchanged.
        Select Case documentCode
            Case 10557
                'заключение для ЗПНФБ
                'заключение о признаках фиктивного/преднамеренного банкротства (с формы)
                If GARTAROState.ProcedureID = GetGuid(ManagerProcedureType.DebtRestructuring) Then _
                    documentId = fictiousRdDocumentId
                analyticsActionName = "Заключение о признаках фиктивного/преднамеренного банкротства (с формы)"
                Exit Select
            Case 10556
                'заключение об основаниях для оспаривания сделок (с формы)
                analyticsActionName = "Заключение об основаниях для оспаривания сделок (с формы)"
                Exit Select
        End Select
        If GARTAROState.ProcedureID = GetGuid(ManagerProcedureType.PropertySale) Then
            eventId = propertySaleEventId
        ElseIf GARTAROState.ProcedureID = GetGuid(ManagerProcedureType.DebtRestructuring) Then
            eventId = debtRestructuringEventId
        End If
        ' The first matching group row supplies the action and document ids passed to the dialog.
        Dim dgv As DocumentGroupValuesDS = BO.DocumentGroupValuesBO.GetByDocumentIdAndActionID(documentId, eventId)
        If dgv.DocumentGroupValues.Count > 0 Then
            Dim documentGroup As DocumentGroupValuesDS.DocumentGroupValuesRow = dgv.DocumentGroupValues(0)
            Dim bc As New DocumentGenerationForm(GARTAROState.ManProcId, documentGroup.action_id, documentGroup.document_id, ownerForm, True, Nothing, Nothing, String.Empty)
            ' Sent before the dialog is shown, so it counts openings even if nothing is generated.
            DirectCast(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(Interop.Datamart.DMStatisticSections.DealsConclusion)
            Using bc
                ' The open-button handler is attached only when deals exist, so its analytics
                ' event fires only then. Finally detaches it even if ShowDialog throws, and Using
                ' disposes the dialog afterwards.
                If jsonModel.Count > 0 Then
                    Try
                        AddHandler bc.btnOpen.Click, AddressOf OnOpenButtonClick
                        bc.ShowDialog(ownerForm)
                    Finally
                        RemoveHandler bc.btnOpen.Click, AddressOf OnOpenButtonClick
                    End Try
                Else
                    bc.ShowDialog(ownerForm)
                End If
            End Using
        Else
            Alert.[Error]("Не найдено мероприятие по документу", New ArgumentException("Не найдено мероприятие по документу"))
        End If
    End Sub

    ''' <summary>
    ''' Sends the stored action name with the short name of the current procedure. Nothing is sent
    ''' when no procedure is selected.
    ''' </summary>
    Private Sub OnOpenButtonClick(sender As Object, e As EventArgs)

        Dim controller As MainMenuController = DirectCast(GARTAROBaseController.Instance, MainMenuController)
        If controller.GARTAROState.ProcedureID <> Guid.Empty Then
            Dim proc As String = GetShortCurrentProcedureName(GetProcedureType(controller.GARTAROState.ProcedureID))

            Dim str As String = analyticsActionName

            GoogleAnalytics.Instance().SendAction("Анализ сделок", str, proc)
        End If

    End Sub

    ''' <summary>
    ''' True only for debt restructuring or property sale.
    ''' </summary>
    Public Function IsRdOrRiProcedure() As Boolean
        Return GARTAROState.ProcedureID = GetGuid(ManagerProcedureType.DebtRestructuring) OrElse GARTAROState.ProcedureID = GetGuid(ManagerProcedureType.PropertySale)
    End Function
End Class

''' <summary>
''' Set as the browser's scripting object, so each public member can be called from the page script.
''' Every call goes through a single DealsReport created with the form.
''' </summary>
Public Class DealsScriptBridge
    Implements IDealsExternal

    Private report As DealsReport

    ''' <summary>
    ''' Dialogs opened through this instance have no owner form.
    ''' </summary>
    Public Sub New()
        report = New DealsReport(Nothing)
    End Sub

    Public Sub New(owner As Form)
        report = New DealsReport(owner)
    End Sub

    Public Sub Trace(message As String) Implements IDealsExternal.Trace
        report.LogDealsMessage(message)
    End Sub

    Public Sub GenerateReportContent(json As String, preference As Integer) Implements IDealsExternal.GenerateReportContent
        report.GenerateDealsReport(json, preference)
    End Sub

    Public Sub SaveReportToDb(json As String) Implements IDealsExternal.SaveReportToDb
        report.SaveDealsJson(json)
    End Sub

    Public Function GetContent() As String Implements IDealsExternal.GetContent
        Return report.LoadDealsJson()
    End Function

    Public Sub OnCreateNewDeal() Implements IDealsExternal.OnCreateNewDeal
        ' Adding a deal also sends a datamart statistic, unlike the edit and delete notifications.
        DirectCast(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(Interop.Datamart.DMStatisticSections.Fm)
        GoogleAnalytics.Instance().SendAction("Анализ сделок", "Сделки", "Добавление сделки")
    End Sub

    Public Sub OnEditDeal() Implements IDealsExternal.OnEditDeal
        GoogleAnalytics.Instance().SendAction("Анализ сделок", "Сделки", "Редактирование сделки")
    End Sub

    Public Sub OnDeleteDeal() Implements IDealsExternal.OnDeleteDeal
        GoogleAnalytics.Instance().SendAction("Анализ сделок", "Сделки", "Удаление сделки")
    End Sub

    ''' <summary>
    ''' Sends one event per deleted deal so that bulk and single deletions add up the same. A count
    ''' of zero or less sends nothing.
    ''' </summary>
    Public Sub OnDeleteDeals(count As Integer) Implements IDealsExternal.OnDeleteDeals
        For i As Integer = 1 To count
            GoogleAnalytics.Instance().SendAction("Анализ сделок", "Сделки", "Удаление сделки")
        Next
    End Sub

    Public Sub OnSettlementsForDeal() Implements IDealsExternal.OnSettlementsForDeal
        GoogleAnalytics.Instance().SendAction("Анализ сделок", "Сделки", "Расчеты по сделке")
    End Sub

    Public Sub OpenFictiousBankruptcyDoc(documentCode As Integer) Implements IDealsExternal.OpenFictiousBankruptcyDoc
        report.OpenFictiousBankruptcyDocument(documentCode)
    End Sub

    Public Function IsRDRI() As Boolean Implements IDealsExternal.IsRDRI
        Return report.IsRdOrRiProcedure()
    End Function

    ''' <summary>
    ''' Returns the company search settings as JSON. If reading the license fails, search is marked
    ''' unavailable and the token stays empty, but the URL is still built. Any other failure returns
    ''' all-empty settings, so the script always gets parseable JSON.
    ''' </summary>
    Public Function GetSearchOptions() As String Implements IDealsExternal.GetSearchOptions
        Try

            Dim token = String.Empty
            Dim searchAvailable As Boolean = True
            Try
                token = LicenseService.License.license_id
            Catch ex As Exception
                searchAvailable = False
            End Try
            Dim version = Settings.Instance.PRODUCT_VERSION_FULL

            ' %QUERY stays literal in the string, since nothing here replaces it. Results are
            ' capped at 40 from offset 0, and every option filter is left empty.
            Dim searchUrl As String = $"{Settings.Instance.ALinkAnalytics}/rest/company?auth_token={token}&query=%QUERY&limit=40&offset=0&ver={version}&options[category]=&options[region]=&options[city]=&options[street]=&options[ogrn]=&options[inn]=&options[okpo]=&options[bik]=&options[kpp]=&options[court]="

            ' Support counts as active while its end date is not earlier than the current local
            ' time.
            Dim supportIsActive = GartaroState.MaxSupportDate >= DateTime.Now

            Return JsonConvert.SerializeObject(New SearchSettings With {
                .Token = token,
                .SearchUrl = searchUrl,
                .SupportIsActive = supportIsActive,
                .SearchAvailable = searchAvailable,
                .Version = version
            })
        Catch ex As Exception
            Return JsonConvert.SerializeObject(New SearchSettings With {
                .Token = String.Empty,
                .SearchUrl = String.Empty,
                .SupportIsActive = False,
                .SearchAvailable = False,
                .Version = String.Empty
            })
        End Try
    End Function
End Class
End Namespace
