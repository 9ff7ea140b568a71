' Connects the manager procedure form with the embedded browser pages that make up its tabs. Each
' tab browser loads the same props page. The form reads each tab's content as JSON through
' window.getContentFromTab into typed tab models, hands one tab's content to the next tab's
' window.validateTab, and asks every page to validate itself. When a page asks for a desktop form,
' the request runs through a BackgroundWorker whose work is marshalled back to the UI thread, and
' the result goes back to the page through window.externalObj callbacks. Editing the continuation
' history updates the procedure row and sets a flag that the closing handler checks before the
' form may close.
Imports System.ComponentModel
Imports Newtonsoft.Json
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Domain.Procedures
Imports GALRIRIX.GARTARO.ManagerProcedureSerialization
Imports GALRIRIX.GARTARO.WebForms.Browsers
Imports GALRIRIX.GARTARO.WebForms.Helpers
Imports GALRIRIX.GARTARO.WebForms.Interfaces
Imports GALRIRIX.GARTARO.WebForms.Model

Namespace CreditorClaims
Partial Public Class ManagerProcedureForm
    Inherits Form
    Implements IManagerProcedurePropsExternal
    Implements IManagerProcedureForm

#Region "Поля"

#End Region

#Region "Обмен данными между вкладками"
    ''' <summary>
    ''' All five tab browsers are pointed at the same props page path; these helpers differ only in
    ''' which browser they drive.
    ''' </summary>
    Private Sub NavigateMainInfo()
        wbMainInfo.Navigate(PathHelper.ManagerProcedureProps)
    End Sub

    Private Sub NavigatePublishInfo()
        wbPublishInfo.Navigate(PathHelper.ManagerProcedureProps)
    End Sub

    Private Sub NavigateAdditionalInfo()
        wbAdditionalInfo.Navigate(PathHelper.ManagerProcedureProps)
    End Sub

    Private Sub NavigateAttachedFiles()
        wbAttacedFiles.Navigate(PathHelper.ManagerProcedureProps)
    End Sub

    Private Sub NavigateManProcTeam()
        wbManProcTeam.Navigate(PathHelper.ManagerProcedureProps)
    End Sub

    ''' <summary>
    ''' Reads the current state of every tab into the typed fields _generalTab, _publishInfoTab,
    ''' _additionalTab and _teamTab, which the rest of the form uses instead of the pages
    ''' themselves.
    ''' </summary>
    Private Sub LoadTabContents()
        ' The cross-tab pushes run before the reads, so the publish and additional pages have
        ' already received their predecessor's data when their content is read below.
        PushMainDataToPublishTab()
        PushPublishDataToAdditionalTab()
        ' Each tab is read in its own Try, so a script or JSON failure on one tab is only logged
        ' and the others are still read; the failed tab's field keeps whatever value it held
        ' before.
        Try
            Dim mainData As String = CStr(InvokeScript(wbMainInfo, "return window.getContentFromTab();"))
            _generalTab = JsonConvert.DeserializeObject(Of ManProcGeneralTab)(mainData)
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при получении данных с вкладки 'Общая информация': {0}", ex)
        End Try
        Try
            Dim publishData As String = CStr(InvokeScript(wbPublishInfo, "return window.getContentFromTab();"))
            _publishInfoTab = JsonConvert.DeserializeObject(Of ManProcPublishInfoTab)(publishData)
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при получении данных с вкладки 'Публикация о введении': {0}", ex)
        End Try
        Try
            Dim additionalData As String = CStr(InvokeScript(wbAdditionalInfo, "return window.getContentFromTab();"))
            _additionalTab = JsonConvert.DeserializeObject(Of ManProcAdditionalTab)(additionalData)
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при получении данных с вкладки 'Дополнительно': {0}", ex)
        End Try
        Try
            Dim teamData As String = CStr(InvokeScript(wbManProcTeam, "return window.getContentFromTab();"))
            _teamTab = JsonConvert.DeserializeObject(Of ManProcTeamTab)(teamData)
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при получении данных с вкладки 'Привлеченные специалисты': {0}", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Called from the page side through the external interface with a tab key; only the four keys
    ''' listed set a flag, and any other value matches no Case and changes nothing.
    ''' </summary>
    Public Sub SetTabReady(tabFile As String) Implements IManagerProcedurePropsExternal.SetTabReady
        Select Case tabFile
            Case("main")
                _isGeneralChanged = True
            Case("additional")
                _additionalTabReady = True
            Case("publish")
                _isAdditionalChanged = True
            Case("manProcTeam")
                _isTeamChanged = True
        End Select
    End Sub

#End Region

#Region "Обработка событий от IManagerProcedureForm"

#Region "Открытие внешних форм"
    ''' <summary>
    ''' A new worker is created for every request and stored in _backgroundWorker; its handlers are
    ''' detached again in CompleteFormWork.
    ''' </summary>
    Private Sub OpenModalBackgroundForm(uiData As BwFormArgs) Implements IManagerProcedureForm.OpenModalBackgroundForm
        _backgroundWorker = New BackgroundWorker
        AddHandler _backgroundWorker.DoWork, AddressOf DoFormWork
        AddHandler _backgroundWorker.RunWorkerCompleted, AddressOf CompleteFormWork
        _backgroundWorker.RunWorkerAsync(uiData)
    End Sub

    Private Sub DoFormWork(sender As Object, e As DoWorkEventArgs)
        Dim formData = CType(e.Argument, BwFormArgs)
        ' The result carries the same callback id, form name and operation as the request, so the
        ' completion handler can route Data back to the page call that asked for it.
        Dim result = New BwFormArgs(formData.CallbackId, formData.FormName, formData.FormOperation, String.Empty)
        Dim data As String = String.Empty
        Try
            ' The form must be shown on the UI thread, so the work is marshalled back with Invoke;
            ' the worker thread waits until the form closes and its string data is returned.
            Invoke(Sub()
                       data = OpenFormAndGetStringData(formData.FormName)
                       result.Data = data
                       e.Result = result
                   End Sub)
        Catch ex As Exception
            ' An exception raised inside the Invoked delegate reaches this Catch, and the page
            ' then receives the literal "error" as its data.
            result.Data = "error"
            e.Result = result
            Dim errMess As String = $"Ошибка при выполнении запроса: {JsonConvert.SerializeObject(formData)}, {JsonConvert.SerializeObject(result)}"
            _log.Error(errMess, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Runs on the UI thread after DoFormWork and routes the result by form name to the browser
    ''' whose page made the request; a form name with no matching Case sends nothing back.
    ''' </summary>
    Private Sub CompleteFormWork(sender As Object, e As RunWorkerCompletedEventArgs)
        Try
            Dim result As BwFormArgs = CType(e.Result, BwFormArgs)
            Select Case result.FormName
                Case("OpenDebtorProps")
                    ' If the target browser has no window handle, Exit Try skips the callback, but
                    ' the cleanup after the Try block still runs.
                    If Not wbMainInfo.IsHandleCreated Then
                        Exit Try
                    End If
                    InvokeScript(wbMainInfo, "window.externalObj.success", result.CallbackId, result.Data)
                Case("OpenManagerProps")
                    If Not wbMainInfo.IsHandleCreated Then
                        Exit Try
                    End If
                    InvokeScript(wbMainInfo, "window.externalObj.success", result.CallbackId, result.Data)
                Case("OpenManagerList")
                    If Not wbMainInfo.IsHandleCreated Then
                        Exit Try
                    End If
                    InvokeScript(wbMainInfo, "window.externalObj.success", result.CallbackId, result.Data)
                Case "OpenNewsPaperLookup"
                    If Not wbPublishInfo.IsHandleCreated Then
                        Exit Try
                    End If
                    InvokeScript(wbPublishInfo, "window.externalObj.success", result.CallbackId, result.Data)
                Case "OpenCreditorRegistryHolderLookup"
                    If Not wbAdditionalInfo.IsHandleCreated Then
                        Exit Try
                    End If
                    InvokeScript(wbAdditionalInfo, "window.externalObj.success", result.CallbackId, result.Data)
                Case "OpenInsuranceList"
                    If Not wbAdditionalInfo.IsHandleCreated Then
                        Exit Try
                    End If
                    InvokeScript(wbAdditionalInfo, "window.externalObj.success", result.CallbackId, result.Data)
                Case "AddNewInsurance"
                    If Not wbAdditionalInfo.IsHandleCreated Then
                        Exit Try
                    End If
                    InvokeScript(wbAdditionalInfo, "window.externalObj.success", result.CallbackId, result.Data)
                Case "OpenProcedureContinueHistoryForm"
                    If Not wbMainInfo.IsHandleCreated Then
                        Exit Try
                    End If
                    ' Only this form reports the "error" marker through window.externalObj.fail;
                    ' in every other Case the marker is passed to success like ordinary data.
                    If result.Data = "error" Then
                        InvokeScript(wbMainInfo, "window.externalObj.fail", result.CallbackId, result.Data)
                    Else
                        InvokeScript(wbMainInfo, "window.externalObj.success", result.CallbackId, result.Data)
                    End If
            End Select
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при завершении фоновой операции: {0}", ex)
        End Try
        ' Detaching both handlers from the finished worker lets a later request attach them to a
        ' new worker without the old one also firing.
        RemoveHandler CType(sender, BackgroundWorker).DoWork, AddressOf DoFormWork
        RemoveHandler CType(sender, BackgroundWorker).RunWorkerCompleted, AddressOf CompleteFormWork
        ' The field is cleared only if it still points to this worker, so a newer worker started
        ' in the meantime is left in place.
        If _backgroundWorker Is sender Then _backgroundWorker = Nothing
    End Sub

    ''' <summary>
    ''' возвращаем продленную до дату, или Nothing в случае ошибки (если форма не открылась)
    ''' </summary>
    Private Function EditProcedureContinueHistory() As Date?
        ' The history is kept on the first procedure row, so without a loaded row there is nothing
        ' to edit and the caller receives Nothing.
        If _managerProcedureData.ManagerProcedure.Count = 0 Then
            Dim ex As New ApplicationException("Для открытия формы истории продлений процедуры должны быть загружены данные по процедуре.")
            Alert.Error(Me, ex.Message, ex)
            Return Nothing
        End If

        Dim maninfo = _managerProcedureData.ManagerProcedure(0)
        Dim data = String.Empty
        If Not maninfo.Isprocedure_continue_history_jsonNull Then
            data = maninfo.procedure_continue_history_json
        End If
        ' If a continuation date exists but no history JSON was stored, a one-entry history is
        ' built from that date and written back to the row before the dialog opens. If there is
        ' neither, the dialog starts from an empty JSON array.
        Dim proceudureIsContinuing = Not maninfo.Isprocedure_continueNull
        If proceudureIsContinuing AndAlso String.IsNullOrEmpty(data) Then
            Dim pci As New ProcedureContinueInfo()
            pci.ProcedureContinueDate = maninfo.procedure_continue
            data = JsonConvert.SerializeObject(New List(Of ProcedureContinueInfo) From {pci})
            maninfo.procedure_continue_history_json = data
        ElseIf Not proceudureIsContinuing AndAlso String.IsNullOrEmpty(data) Then
            data = "[]"
        End If

        Using phf = New ProcedureContinueHistoryForm(data)
            Dim formtitle = phf.Text
            formtitle = String.Format("{0} {1}, {2}", formtitle, maninfo.d_name, maninfo.p_shortname)
            phf.Text = formtitle
            phf.ShowDialog(Me)
            ' Changes are detected by comparing the dialog's JSON text with the text it was given,
            ' so closing the dialog without changes leaves the row and the unsaved flag as they
            ' were.
            If Not data = phf.ProcedureContinueDatesJson Then
                maninfo.procedure_continue_history_json = phf.ProcedureContinueDatesJson
                If phf.ProcedureContinueDate Is Nothing Then
                    maninfo.Setprocedure_continueNull()
                Else
                    maninfo.procedure_continue = phf.ProcedureContinueDate
                    If maninfo.Isnext_session_dateNull = False Then
                        ' A continuation date later than the next court session triggers an
                        ' informational alert only; the session date itself is not changed.
                        If maninfo.procedure_continue > maninfo.next_session_date Then
                            Dim txt = $"Процедура была продлена до {maninfo.procedure_continue.ToString("dd.MM.yyyy")}. Рекомендуем изменить дату и время судебного заседания по результатам процедуры."
                            Alert.Info(Me, txt)
                        End If

                    End If
                End If
                ' This flag makes ConfirmCloseWithUnsavedContinue ask before the form closes.
                _continueDateChanged = True
            End If
        End Using

        ' The return value is read back from the row, so it reflects the dialog's result when
        ' something changed, and otherwise the date the row already held.
        If Not maninfo.Isprocedure_continueNull Then
            Return maninfo.procedure_continue
        Else
            Return Nothing
        End If
    End Function
#End Region

#End Region

#Region "Валидация вкладок"
    ''' <summary>
    ''' A tab whose browser has no window handle counts as invalid, so every one of the three pages
    ''' must be created and report true for the result to be True; the team tab is not checked.
    ''' </summary>
    Private Function AreAllTabsValid() As Boolean
        Dim main As Boolean = False
        Dim publish As Boolean = False
        Dim additional As Boolean = False

        If wbMainInfo.IsHandleCreated Then
            main = InvokeScript(wbMainInfo, "return window.validate();")
        End If
        If wbPublishInfo.IsHandleCreated Then
            publish = InvokeScript(wbPublishInfo, "return window.validate();")
        End If
        If wbAdditionalInfo.IsHandleCreated Then
            additional = InvokeScript(wbAdditionalInfo, "return window.validate();")
        End If

        If (main And publish And additional) Then
            Return True
        End If

        Return False
    End Function
    'Проверка вкладок:
    Private Sub PushMainDataToPublishTab()
        ' Both push methods do nothing until _isAllTabsReady is set. Any failure is only logged,
        ' so validation on the receiving tab is skipped rather than stopping LoadTabContents.
        Try
            If _isAllTabsReady Then
                'Инициализация объекта Manager Procedure Json с первой вкладки;
                Dim publishData = CStr(InvokeScript(wbMainInfo, "return window.getContentFromTab();"))
                ' Passing the content through the typed model means the publish tab receives the
                ' JSON as ManProcGeneralTab serializes it, not the raw page output.
                Dim generalForvalidate = JsonConvert.DeserializeObject(Of ManProcGeneralTab)(publishData)
                'Проверка нужно проходить по документации:
                InvokeVoidScript(wbPublishInfo, "window.validateTab", JsonConvert.SerializeObject(generalForvalidate))
            End If
        Catch ex As Exception
            _log.Error("Ошибка при валидации вкладки 'Сведения о публикации'", ex)
        End Try
    End Sub
    Private Sub PushPublishDataToAdditionalTab()
        Try
            If _isAllTabsReady Then
                'Инициализация объекта Manager Procedure Json со второй вкладки;
                Dim publishData = CStr(InvokeScript(wbPublishInfo, "return window.getContentFromTab();"))
                ' Passing the content through the typed model means the additional tab receives
                ' the JSON as ManProcPublishInfoTab serializes it.
                Dim publishForvalidate = JsonConvert.DeserializeObject(Of ManProcPublishInfoTab)(publishData)
                'Проверка нужно проходить по документации:
                InvokeVoidScript(wbAdditionalInfo, "window.validateTab", JsonConvert.SerializeObject(publishForvalidate))
            End If
        Catch ex As Exception
            _log.Error("Ошибка при валидации вкладки 'Дополнительно'", ex)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Setting e.Cancel when the user answers No keeps the form open, so the unsaved continuation
    ''' changes are not lost.
    ''' </summary>
    Private Sub ConfirmCloseWithUnsavedContinue(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If _continueDateChanged = True Then
            Dim sb As New System.Text.StringBuilder
            sb.AppendLine("При закрытии окна внесённые данные о продлении процедуры не сохранятся.")
            sb.AppendLine()
            sb.Append("Вы уверены что хотите закрыть окно свойств процедуры?")
            e.Cancel = Not Alert.YesNoWarning(Me, sb.ToString)
        End If
    End Sub

    ''' <summary>
    ''' Joins last, first and middle name with single spaces and skips null columns. For example, a
    ''' last name "A", a null first name and a middle name "C" give "A C". All-null columns give an
    ''' empty string, a missing row gives String.Empty, and an exception gives Nothing.
    ''' </summary>
    Private Function BuildArbitratorFullName(personRow As DataRow) As String
        Try
            If personRow Is Nothing Then
                Return String.Empty
            End If

            Dim arbitrName = String.Empty
            If personRow.IsNull("lastname") = False Then
                arbitrName &= CStr(personRow("lastname"))
            End If
            If personRow.IsNull("firstname") = False Then
                If Not String.IsNullOrEmpty(arbitrName) Then
                    arbitrName &= " "
                End If
                arbitrName &= CStr(personRow("firstname"))
            End If
            If personRow.IsNull("middlename") = False Then
                If Not String.IsNullOrEmpty(arbitrName) Then
                    arbitrName &= " "
                End If
                arbitrName &= CStr(personRow("middlename"))
            End If

            Return arbitrName
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при получении полного имени")
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Follows the same joining rules as BuildArbitratorFullName, but reads the manager's
    ''' m_lastname, m_firstname and m_middlename columns from the procedure row.
    ''' </summary>
    Private Function GetManagerFullName(procedureRow As ManagerProcedureDS.ManagerProcedureRow) As String
        Try
            If procedureRow Is Nothing Then
                Return String.Empty
            End If

            Dim arbitrName = String.Empty
            If procedureRow.IsNull("m_lastname") = False Then
                arbitrName &= CStr(procedureRow("m_lastname"))
            End If
            If procedureRow.IsNull("m_firstname") = False Then
                If Not String.IsNullOrEmpty(arbitrName) Then
                    arbitrName &= " "
                End If
                arbitrName &= CStr(procedureRow("m_firstname"))
            End If
            If procedureRow.IsNull("m_middlename") = False Then
                If Not String.IsNullOrEmpty(arbitrName) Then
                    arbitrName &= " "
                End If
                arbitrName &= CStr(procedureRow("m_middlename"))
            End If

            Return arbitrName
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при получении полного имени арбитражного управляющего")
        End Try
        Return Nothing
    End Function

    Private Sub OpenCompanyWebsite(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkAboutEnterprise.LinkClicked
        System.Diagnostics.Process.Start("https://products.example/pau/uprcompany/")
    End Sub

    Private Sub SendInfoEmail(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkSendEmail.LinkClicked
        ' Opens the default mail client with the recipient taken from the application settings.
        System.Diagnostics.Process.Start("mailto:" & Settings.Instance.InfoEmail)
    End Sub

    ''' <summary>
    ''' Detaching event subscriptions when the form closes keeps outside sources from calling back
    ''' into a closed form.
    ''' </summary>
    Private Sub OnRefreshRequested(sender As Object, e As EventArgs) Handles Me.Closed
        UnsubscribeEvents()
    End Sub

    ''' <summary>
    ''' Decides, per element under the cursor, whether the browser may show its own context menu; a
    ''' ReturnValue of False suppresses it.
    ''' </summary>
    Private Sub HandleContextMenuRequest(sender As Object, e As HtmlElementEventArgs)
        Dim doc = TryCast(sender, HtmlDocument)

        ' If the sender is not an HtmlDocument, ReturnValue is left untouched and the browser's
        ' default behaviour applies.
        If doc Is Nothing Then
            Exit Sub
        End If

        Dim element As HtmlElement = doc.GetElementFromPoint(e.ClientMousePosition)
        e.ReturnValue = ContextMenuHelper.IsHtmlElementContextMenuAvailable(element)
    End Sub
End Class
End Namespace
