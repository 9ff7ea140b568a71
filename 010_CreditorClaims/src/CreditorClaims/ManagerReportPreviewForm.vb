' Hosts the manager report preview. An embedded web page is loaded into wbManagerReportPreview,
' and through ObjectForScripting and the COM-visible class it calls the public members here to
' fetch data, open edit dialogs, export the report and register outgoing mail. Long operations
' start on a BackgroundWorker and return a callback id at once; when the worker ends, the result
' string is pushed back by calling window.externalObj.success(callbackId, data), with "error" in
' place of data when the work threw. Export calls first store procedureName, Extender,
' OpenPrintedPDF and printedPDFTitle in fields that the worker later reads, so those fields must
' be set before the worker starts. HTML export writes a temporary .html file plus an image folder
' for the manager signature, converts it through ComBO and deletes the temporaries; the
' Open*Section methods instead close the form with RequestedSection naming the section asked for.
Imports System.ComponentModel
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports System.Web.Script.Serialization
Imports GARTARO.Data.CS.ManagerProcedure.Report
Imports GARTARO.Data.CS.ManagerProcedure.Report.Helpers
Imports GARTARO.Data.CS.Subsidiary
Imports GARTARO.Data.CS.Subsidiary.Forms
Imports Hashing
Imports Newtonsoft.Json
Imports GALRIRIX.GARTARO.Analytics
Imports GALRIRIX.GARTARO.CaseBook.Report.Xml
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Common.CS
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.RecipientsSerialization
Imports GALRIRIX.GARTARO.Reports.BO
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.UIBase.Lookup
Imports GALRIRIX.GARTARO.UIBase.Lookup.StandartLookup
Imports GALRIRIX.GARTARO.WebForms.Browsers
Imports GALRIRIX.GARTARO.WebForms.Helpers
Imports GALRIRIX.GARTARO.WebForms.Interfaces
Imports GALRIRIX.GARTARO.WebForms.Model
Imports GeneratorUtil = GALRIRIX.GARTARO.Reports.GeneratorUtil

Namespace CreditorClaims
''' <summary>
''' Форма предварительного отчёта
''' </summary>
<ComVisible(True)>
Public Class ManagerReportPreviewForm
    Implements IManagerReportPreviewExternal
    Implements IGenerateReportInPDFExternal

    ''' <summary>
    ''' Наименование процедуры
    ''' </summary>
    Private procedureName As String = Nothing

    ''' <summary>
    ''' Модель поиска
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly SearchModel As RecipientsBuilder

    ''' <summary>
    ''' Формирует исходящие письма
    ''' </summary>
    Private ReadOnly _mailOutGenerator As MailOutGenerator

    ''' <summary>
    ''' ID типовой процедуры
    ''' </summary>
    Private ReadOnly procedureId As Guid

    ''' <summary>
    ''' Наименование файла, в который сохраняется .pdf
    ''' </summary>
    Private printedPDFTitle As String = String.Empty

    ''' <summary>
    ''' Открывать ли pdf-файл сразу после печати
    ''' </summary>
    Private OpenPrintedPDF As Boolean = False

    ''' <summary>
    ''' Модель юр.лиц. контактов
    ''' </summary>
    Private ReadOnly regulationContactsBO As GARTARO.Data.CS.RegulationContacts.BO.RegulationContactsBO

    Private Const DefaultValue As Integer = 0

    ''' <summary>
    ''' Логгер
    ''' </summary>
    Private ReadOnly log As log4net.ILog = log4net.LogManager.GetLogger(GetType(ManagerReportPreviewForm))

    'Название кнопки закрытия превью
    Public RequestedSection As String = String.Empty

    ''' <summary>
    ''' Worker for the edit-dialog requests made through the single-argument InvokeScript overload;
    ''' PrintReportInPDFBW_RunWorkerCompleted detaches its handlers and sets it back to Nothing, so
    ''' it refers to the worker started most recently.
    ''' </summary>
    Private BWPrintPDF As BackgroundWorker

    ''' <summary>
    ''' Вставляются ли в содержимое изображения подписей
    ''' </summary>
    Private Extender As Boolean = False

#Region "Конструктор"

    ''' <summary>
    ''' Конструктор
    ''' </summary>
    ''' <param name="procId">Идентификатор типовой процедуры</param>
    Public Sub New(ByVal procId As Guid)

        ' Этот вызов является обязательным для конструктора форм Windows Forms.
        InitializeComponent()

        ' The recipient search model and the mail generator are both bound to the same procedure
        ' id; MailOutGenerator also receives this form, and AddMailOut later hands it the
        ' recipients to write.
        Me.SearchModel = New RecipientsBuilder(procId)
        Me._mailOutGenerator = New MailOutGenerator(Me, procId)
        Me.procedureId = procId

        ' The contacts model is built with the shared database connection, the analytics link from
        ' settings and the current license id; GetKO forwards its argument to it.
        Dim licenseId As String = LicenseService.License.license_id
        Me.regulationContactsBO = New GARTARO.Data.CS.RegulationContacts.BO.RegulationContactsBO(DB.g_Connection, Settings.Instance.ALinkAnalytics, licenseId)

        wbManagerReportPreview.ScrollBarsEnabled = False

        ' Exposing the form as the scripting object, together with ComVisible(True) on the class,
        ' lets the page's script call the public members of this form through window.external; the
        ' public Get*, Open*, Print* and Alert members below are reached that way.
        wbManagerReportPreview.ObjectForScripting = Me

    End Sub

#End Region

#Region "Собственные методы работы с контентом"

    ''' <summary>
    ''' Данные для отображения содержимого отчёта
    ''' </summary>
    ''' <returns></returns>
    Function GetViewContent() As String Implements IManagerReportPreviewExternal.GetViewContent
        ' Returns only a callback id; the serialized report data is computed on a worker in
        ' GetManagerReportViewContent and delivered later to window.externalObj.success under that
        ' id.
        Return InvokeScript("GetViewContent")
    End Function

    ''' <summary>
    ''' Данные для отображения настроек отчёта
    ''' </summary>
    ''' <returns></returns>
    Function GetReportPreviewOptions() As String Implements IManagerReportPreviewExternal.GetReportPreviewOptions
        ' Reads the first procedure row for this procedure id (index 0 is read directly, so a row
        ' must exist), builds the report settings from it and returns them as JSON.
        Dim managerProcedure As ManagerProcedureDS.ManagerProcedureRow = BO.ManagerProcedureBO.GetByManProcId(Me.procedureId).ManagerProcedure(0)
        Dim options = ManagerReportSettingHelper.GetManagerReportSettings(managerProcedure)
        Return JsonConvert.SerializeObject(options)
    End Function

    ''' <summary>
    ''' Путь к папке для сохранения файлов в хранилище
    ''' </summary>
    ''' <returns></returns>
    Function GetFoldersForReportDocs() As String Implements IManagerReportPreviewExternal.GetFoldersForReportDocs
        ' Resolves the attached-files folder of the procedure and creates it on first use, so a
        ' returned non-empty path points to a folder that was present or was just created.
        Dim filesFilder As String = GARTARO.Data.CS.AttachedFile.AttachedFileHelper.GetCurrentFilesPath(procedureId)

        If Not Directory.Exists(filesFilder) Then
            Directory.CreateDirectory(filesFilder)

        End If

        Return IIf(String.IsNullOrEmpty(filesFilder) = True, String.Empty, filesFilder)
    End Function

    Public Function GetKO(contactCode As String) As String Implements IManagerReportPreviewExternal.GetKO
        Return Me.regulationContactsBO.GetRegulationContactFromProbili(contactCode)
    End Function

    ''' <summary>
    ''' Данные для отображения содержимого реестра
    ''' </summary>
    ''' <returns></returns>
    Function GetCreditorRegistyContent() As String
        ' Public but not part of the interface, so the page reaches it only through the scripting
        ' object. The operation string must match the worker's Case text exactly, including this
        ' spelling; the worker maps it to GetCreditorRegistryViewContent, which throws, so the
        ' page receives "error" for this callback id.
        Return InvokeScript("GetCreditorRegistyContent")
    End Function

    ''' <summary>
    ''' Данные для отображения содержимого текущего реестра с суммами требований кредиторов
    ''' </summary>
    ''' <returns></returns>
    Public Function GetCurrentRegistryContent() As String Implements IManagerReportPreviewExternal.GetCurrentRegistryContent
        ' Follows the same path as above: the worker calls GetCurrentRegistryViewContent, which
        ' throws, so the callback delivers "error".
        Return InvokeScript("GetCurrentRegistryContent")
    End Function

    ''' <summary>
    ''' Получает адрес АУ
    ''' </summary>
    ''' <returns>Адрес АУ</returns>
    Function GetManagerAddress() As String Implements IManagerReportPreviewExternal.GetManagerAddress
        ' Builds a one-line contact string: the manager's address followed by phone, fax and
        ' e-mail, each appended only when its column is neither null nor empty.
        Dim managerProcedure As ManagerProcedureDS.ManagerProcedureRow = BO.ManagerProcedureBO.GetByManProcId(Me.procedureId).ManagerProcedure(0)
        Dim address = BO.ManagerBO.GetManagerAddress(managerProcedure.manager_id, Nothing)

        Dim managerDS As ManagerDS = BO.ManagerBO.GetById(managerProcedure.manager_id)

        ' Добавляем телефон АУ
        If Not managerDS.Manager(0).IsphoneNull AndAlso Not String.IsNullOrEmpty(managerDS.Manager(0).phone) Then
            ' Example: address "A" with phone "P" and e-mail "E" but no fax gives "A, тел.: P, эл.
            ' почта: E".
            address = $"{address}, тел.: {managerDS.Manager(0).phone}"
        End If

        ' Добавляем факс АУ
        If Not managerDS.Manager(0).IsfaxNull AndAlso Not String.IsNullOrEmpty(managerDS.Manager(0).fax) Then
            address = $"{address}, факс: {managerDS.Manager(0).fax}"
        End If

        ' Добавляем электронную почту АУ
        If Not managerDS.Manager(0).IsemailNull AndAlso Not String.IsNullOrEmpty(managerDS.Manager(0).email) Then
            address = $"{address}, эл. почта: {managerDS.Manager(0).email}"
        End If

        ' Trim removes only leading and trailing white space; the separators added above stay in
        ' place.
        Return address.Trim()
    End Function

    ''' <summary>
    ''' Получает информацию о подписи ау
    ''' </summary>
    ''' <returns>Изображение подписи АУ в base64</returns>
    Function GetManagerSign() As String Implements IManagerReportPreviewExternal.GetManagerSign
        ' Loads the procedure row, then the manager row through its manager_id; index 0 is read
        ' directly on both, so each lookup must return a row.
        Dim managerDS As ManagerDS.ManagerRow = BO.ManagerBO.GetById(BO.ManagerProcedureBO.GetByManProcId(Me.procedureId).ManagerProcedure(0).manager_id).Manager(0)
        Dim imgsrc As String

        ' A null signature column and any failure while encoding both yield String.Empty, so the
        ' page sees the same empty result in either case.
        If managerDS.Issign_imageNull Then
            imgsrc = String.Empty
        Else
            Try
                ' MemoryStream.ToArray copies the stored bytes before they are base64-encoded.
                imgsrc = Convert.ToBase64String(New MemoryStream(managerDS.sign_image).ToArray)
            Catch ex As Exception
                log.ErrorFormat("Ошибка при получении подписи АУ: {0}", ex)
                imgsrc = String.Empty
            End Try
        End If

        Return imgsrc
    End Function

    ''' <summary>
    ''' Получает следующий номер письма
    ''' </summary>
    ''' <returns>Номер письма</returns>
    Function GetMailOutNumber() As String Implements IManagerReportPreviewExternal.GetMailOutNumber
        ' Asks the mail-out model for the next outgoing number of this procedure; AddMailOut makes
        ' the same call when the page passes no number, so the number shown before saving and the
        ' one saved come from the same source.
        Return BO.MailOutBO.GetNextMailNumber(Me.procedureId, Nothing)
    End Function

    ''' <summary>
    ''' Получает получателей по умолчанию
    ''' </summary>
    ''' <returns>Получатели по умолчанию</returns>
    Function GetDefaultSelectedRecipients() As String Implements IManagerReportPreviewExternal.GetDefaultSelectedRecipients
        ' Produces a JSON array with at most one entry, the court recipient; when
        ' CreateCourtRecipient returns Nothing the result is the empty array "[]".
        Dim recipients = New List(Of DefaultRecipientsModel)
        Dim courtRecipient = RecipientsBuilder.CreateCourtRecipient(Me.procedureId)

        If Not courtRecipient Is Nothing Then
            recipients.Add(courtRecipient)
        End If

        Return JsonConvert.SerializeObject(recipients)
    End Function

    ''' <summary>
    ''' Сохраняет письма
    ''' </summary>
    ''' <param name="recipientsJson">Данные для сохранения писем</param>
    ''' <param name="mailNumber">Номер письма</param>
    ''' <returns>Результат сохранения писем</returns>
    Function AddMailOut(ByVal recipientsJson As String, Optional mailNumber As String = Nothing) As Boolean Implements IManagerReportPreviewExternal.AddMailOut
        ' Reads the procedure row for its procedure type id, deserializes the recipient array sent
        ' by the page and asks the user to confirm before any mail is written.
        Dim procedureRow As ManagerProcedureDS.ManagerProcedureRow = BO.ManagerProcedureBO.GetByManProcId(Me.procedureId).ManagerProcedure(0)
        Dim recipients As RecipientsModel() = JsonConvert.DeserializeObject(Of RecipientsModel())(recipientsJson)
        Dim folderId As Guid = Guid.Empty
        Dim docId As Guid = Guid.Empty
        Dim managerType As String = String.Empty
        ' Wrapping procedureRow.procedure_id in parentheses passes a copy to the ByRef parameter,
        ' so the row value is not touched; managerType, folderId and docId come back filled, and
        ' they keep their empty starting values when the type id matches none of the cases.
        SetAnalyticsData((procedureRow.procedure_id), managerType, folderId, docId)
        ' The three word forms are given to StringUtils.GetNumEnding together with the count, and
        ' the form it picks goes into the confirmation text.
        Dim names As String() = New String() {"запись", "записи", "записей"}
        Dim nameForCount = New String() {"будет добавлена", "будет добавлено", "будет добавлено"}
        Dim message As New Text.StringBuilder()
        Dim countRecipients = recipients.Length
        ' A null or empty mailNumber falls back to the next number from the mail-out model;
        ' otherwise the number sent by the page is used as is.
        Dim ID As String = IIf(String.IsNullOrEmpty(mailNumber), BO.MailOutBO.GetNextMailNumber(Me.procedureId, Nothing), mailNumber)
        ' Example: with 3 recipients the text says how many records will be added and asks to
        ' continue; with exactly 1 it also names the mail number ID; with 0 no text is built at
        ' all.
        If (countRecipients > 1) Then
            message.AppendFormat("В реестр исходящей корреспонденции {0} {1}", StringUtils.GetNumEnding(countRecipients, nameForCount), countRecipients)
            message.AppendFormat(vbNewLine & "{0}. Продолжить?", StringUtils.GetNumEnding(countRecipients, names))
        ElseIf (countRecipients = 1) Then
            message.AppendFormat("В реестр исходящей корреспонденции {0} {1}", StringUtils.GetNumEnding(countRecipients, nameForCount), countRecipients)
            message.AppendFormat(vbNewLine & "{0} под номером {1}. Продолжить?", StringUtils.GetNumEnding(countRecipients, names), ID)
        End If

        ' AndAlso stops at a zero count, so no dialog appears and False is returned; cancelling
        ' the dialog also returns False and writes nothing.
        If ((countRecipients > 0) AndAlso Alert.OkCancel(Me, message.ToString)) Then
            GoogleAnalytics.Instance.SendAction("Превью отчета (главная форма).", "Добавить в делопроизводство", managerType)
            ' The document row is looked up by the folderId chosen in SetAnalyticsData, and its
            ' name is passed to the mail generator along with the recipients and the number ID.
            Dim doc As DocumentDS.DocumentRow = BO.DocumentBO.GetById(folderId).Document(0)

            Me._mailOutGenerator.CreateMailOuts(recipients,
                                                        False,
                                                        True,
                                                        doc.name,
                                                        PartyRole.Debtor,
                                                        RequestDescriptionBuilder.DebtorRelation.None,
                                                        ID,
                                                        Guid.Empty)
            ' True is returned once CreateMailOuts has returned without throwing.
            Return True
        Else
            Return False

        End If

    End Function

#End Region

#Region "Имплемент интерфейса IManagerReportPreviewExternal"

    ''' <summary>
    ''' Отображение содержимого на форме
    ''' </summary>
    Private Sub FormManagerReportPreview_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        ' Loading the preview page starts the exchange: the page then calls back into this form
        ' through the scripting object to get its data.
        wbManagerReportPreview.Navigate(PathHelper.ManagerReportPreviewIndexPath)

    End Sub

    ''' <summary>
    ''' Готовит и форматирует данные для отображения содержимого отчёта
    ''' </summary>
    ''' <returns></returns>
    Private Function GetManagerReportViewContent() As String
        ' Serializes the prepared report data; if preparation throws, the error is logged, a
        ' message box is shown and execution falls through to the second return, which serializes
        ' the data collected by ReportInfoXmlBuilder instead.
        Try
            Return JsonConvert.SerializeObject(ManagerReportData.Prepare(procedureId, True))
        Catch ex As Exception
            log.ErrorFormat($"Ошибка при подготовке данных для показа отчёта: {ex}")
            MessageBox.Show("Произошла ошибка при подготовке данных для показа отчёта")
        End Try

        Return JsonConvert.SerializeObject(ReportInfoXmlBuilder.CollectData(procedureId, True))
    End Function

    ''' <summary>
    ''' Устаревший способ получения содержимого реестра
    ''' </summary>
    Private Function GetCreditorRegistryViewContent() As String
        ' Kept only as a dispatch target; the exception it throws is caught in
        ' InvokeScriptAsyncDoWork and sent to the page as "error".
        Throw New Exception("Устарело")
    End Function

    ''' <summary>
    ''' Устаревший способ получения содержимого текущего реестра
    ''' </summary>
    Private Function GetCurrentRegistryViewContent() As String
        Throw New Exception("Устарело")
    End Function

    ''' <summary>
    ''' Данные для отображения настроек отчёта
    ''' </summary>
    ''' <returns></returns>
    Function GetSearchOptions() As String
        ' Public and reachable from the page script; returns the search settings JSON from the
        ' RecipientsBuilder created in the constructor.
        Return SearchModel.GetSearchSettingsJson()
    End Function


    ''' <summary>
    ''' Получает модель формы
    ''' </summary>
    ''' <returns></returns>
    Function GetContentModel() As String
        ' Returns the recipients JSON from the same RecipientsBuilder instance, so it reflects the
        ' procedure id given to the constructor.
        Return SearchModel.GetRecipientsJson()
    End Function

    ''' <summary>
    ''' Получение индефикаторов и наименований документа
    ''' </summary>
    Private Sub SetAnalyticsData(ByRef procedureTypeId As Guid, ByRef managerType As String, ByRef folderId As Guid, ByRef docId As Guid)

        ' Works through output parameters: procedureTypeId is only read to choose a branch, and
        ' each branch assigns managerType, folderId and docId together; for a type id matching no
        ' case, all three keep the caller's values.
        Dim pauFolderIsId As New Guid("00000032-0000-0000-0000-000000000000")
        Dim pauFolderIsToId As New Guid("000003f7-0000-0000-0000-000000000000")
        Dim kpFolderIsId As New Guid("000001cd-0000-0000-0000-000000000000")
        Dim kpFolderIsToId As New Guid("00000464-0000-0000-0000-000000000000")
        Dim pdFolderIsId As New Guid("000001b3-0000-0000-0000-000000000000")
        Dim pdFolderIsToId As New Guid("00000485-0000-0000-0000-000000000000")
        Dim piFolderIsId As New Guid("000001b4-0000-0000-0000-000000000000")
        Dim piFolderIsToId As New Guid("00000495-0000-0000-0000-000000000000")
        Dim odFolderIsId As New Guid("000001cd-0000-0000-0000-000000000000")
        Dim odFolderIsToId As New Guid("0000052d-0000-0000-0000-000000000000")

        ' Select Case compares Guid values for equality, so each Case line builds a Guid from its
        ' string and matches on the full value.
        Select Case procedureTypeId

            Case New Guid("00000005-0000-0000-0000-000000000000")
                managerType = "Н"
                folderId = pauFolderIsId
                docId = pauFolderIsToId

            Case New Guid("00000006-0000-0000-0000-000000000000")
                managerType = "КП"
                folderId = kpFolderIsId
                docId = kpFolderIsToId

            Case New Guid("00000009-0000-0000-0000-000000000000")
                managerType = "РД"
                folderId = pdFolderIsId
                docId = pdFolderIsToId

            Case New Guid("0000000A-0000-0000-0000-000000000000")
                managerType = "РИ"
                folderId = piFolderIsId
                docId = piFolderIsToId

            Case New Guid("00000008-0000-0000-0000-000000000000")
                managerType = "ОД"
                folderId = odFolderIsId
                docId = odFolderIsToId

        End Select

    End Sub

#End Region

#Region "Собственные методы распечатки"

    ''' <summary>
    ''' Получаем содержимое для окна превью
    ''' </summary>
    ''' <param name="operation"></param>
    ''' <returns></returns>
    Private Function InvokeScript(operation As String) As String
        ' The one-argument form starts the same worker with Data set to Nothing.
        Return InvokeScript(operation, Nothing)
    End Function

    ''' <summary>
    ''' Метод, вызываемый для загрузки на страницу превью отчёта данных отчёта
    ''' </summary>
    ''' <param name="operation">Название операции</param>
    ''' <returns>Идентификатор обратного вызова формы превью в рамках которого загрузятся данные</returns>
    ''' <param name="data">Данные для скрипта</param>
    Private Function InvokeScript(operation As String, data As String) As String

        ' A fresh BackgroundWorker is made for each call, so several preview operations can run at
        ' once; the page tells them apart only by their callback ids.
        Dim bw As New BackgroundWorker()

        AddHandler bw.DoWork, AddressOf InvokeScriptAsyncDoWork
        AddHandler bw.RunWorkerCompleted, AddressOf InvokeScriptDidComplete

        Dim formArgs As New BwFormArgs()
        formArgs.FormName = "FormManagerReportPreview"
        formArgs.FormOperation = operation
        ' The new Guid is the only link between this request and the later success call; the page
        ' must keep the returned string to match the result to its request.
        formArgs.CallbackId = Guid.NewGuid()
        formArgs.Data = data

        bw.RunWorkerAsync(formArgs)

        ' Returns right after the worker is started, before any data exists.
        Return formArgs.CallbackId.ToString()

    End Function

    ''' <summary>
    ''' В асинхронном потоке получает данные для скрипта
    ''' </summary>
    Private Sub InvokeScriptAsyncDoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        ' Runs on the worker thread. The same BwFormArgs object goes in and comes back as
        ' e.Result, with Data replaced by the output of the operation.
        Dim formArgs = DirectCast(e.Argument, BwFormArgs)
        If (TypeOf sender Is BackgroundWorker) Then
            Try
                ' Dispatch is by exact string match on FormOperation; an operation with no
                ' matching case returns its input Data unchanged.
                Select Case formArgs.FormOperation
                    Case "GetViewContent"
                        formArgs.Data = GetManagerReportViewContent()

                    Case "GetCreditorRegistyContent"
                        formArgs.Data = GetCreditorRegistryViewContent()

                    Case "GetCurrentRegistryContent"
                        formArgs.Data = GetCurrentRegistryViewContent()

                    ' The export cases read the report content from Data and then clear it, so on
                    ' success the page receives an empty string.
                    Case "EditReport"
                        MakeWordFile(formArgs)
                        formArgs.Data = String.Empty

                    Case "PrintReport"
                        PrintReportInWord(formArgs)
                        formArgs.Data = String.Empty

                    ' The statistics call runs after PrintReportToPdf returns and is skipped if
                    ' the export throws first.
                    Case "PrintReportInPDF"
                        PrintReportToPdf(formArgs)
                        formArgs.Data = String.Empty
                        DirectCast(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(Interop.Datamart.DMStatisticSections.DFormReportPreview_GenerateReportInPDF)

                    Case "PrintOldReportInPDF"
                        Me.PrintOldReportInPDF(formArgs)
                        formArgs.Data = String.Empty

                End Select

                e.Result = formArgs

            Catch ex As Exception
                ' Any exception from the chosen operation, including the deliberate ones from the
                ' obsolete methods and the rethrows in MakeWordFile and PrintOldReportInPDF, is
                ' reported to the page as the literal "error".
                formArgs.Data = "error"
                e.Result = formArgs

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Отправляем данные на страницу превью отчёта
    ''' </summary>
    Private Sub InvokeScriptDidComplete(sender As Object, e As RunWorkerCompletedEventArgs)

        ' Runs through the synchronization context of the thread that started the worker; script
        ' calls reach this form on the UI thread, which lets the browser control be used here
        ' directly.
        Dim backgroundWorker As BackgroundWorker = Nothing

        backgroundWorker = TryCast(sender, BackgroundWorker)

        If backgroundWorker IsNot Nothing Then
            Dim resultArgs = New BwFormArgs()

            Try
                ' If DoWork threw outside its own Try, reading e.Result throws; the catch then
                ' logs the operation name of the empty BwFormArgs made above, because resultArgs
                ' was never replaced.
                resultArgs = DirectCast(e.Result, BwFormArgs)

                ' The handle check avoids calling into a browser control whose window is already
                ' gone, for example after the form closed while the worker was running.
                If wbManagerReportPreview.IsHandleCreated Then
                    wbManagerReportPreview.InvokeScript("window.externalObj.success", resultArgs.CallbackId, resultArgs.Data)
                End If

            Catch ex As Exception
                Dim str As String = String.Format("Ошибка при загрузке данных на форму превью отчёта АУ. Название операции: {0}", resultArgs.FormOperation)

                log.[Error](str, ex)
            End Try

            ' The handlers are detached and the worker disposed after both success and a logged
            ' failure.
            RemoveHandler backgroundWorker.DoWork, AddressOf InvokeScriptAsyncDoWork
            RemoveHandler backgroundWorker.RunWorkerCompleted, AddressOf InvokeScriptDidComplete

            backgroundWorker.Dispose()

        End If
    End Sub

    ''' <summary>
    ''' Открывает форму редактирования данных в отдельном потоке
    ''' </summary>
    ''' <param name="formArgs"></param>
    Private Sub InvokeScript(formArgs As BwFormArgs)
        ' Edit-dialog requests use the BWPrintPDF field rather than a local worker; its completion
        ' handler clears the field.
        BWPrintPDF = New BackgroundWorker()

        AddHandler BWPrintPDF.DoWork, AddressOf PrintReportInPDFBW_DoWork
        AddHandler BWPrintPDF.RunWorkerCompleted, AddressOf PrintReportInPDFBW_RunWorkerCompleted

        BWPrintPDF.RunWorkerAsync(formArgs)

    End Sub

    ''' <summary>
    ''' Открывает форму редактирования данных и собирает обновлённые данные для превью
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub PrintReportInPDFBW_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        ' Only the procedure lookup runs on the worker thread; everything that shows a dialog is
        ' wrapped in Me.Invoke below and runs on the UI thread.
        Dim formArgs = DirectCast(e.Argument, BwFormArgs)
        ' The result object keeps the callback id, name and operation of the request but starts
        ' with empty Data; whatever the chosen branch serializes into actions replaces it.
        Dim formArgsModel As BwFormArgs = New BwFormArgs(formArgs.CallbackId, formArgs.FormName, formArgs.FormOperation, String.Empty)
        Dim actions As String = String.Empty

        Dim managerProcedure As ManagerProcedureDS.ManagerProcedureRow = BO.ManagerProcedureBO.GetByManProcId(Me.procedureId).ManagerProcedure(0)
        Dim isPhysicalProcedure = DBCommon.ProcedureForPhysical(managerProcedure.procedure_id)

        Dim cawrf As New GetManDebtCourtAppealRegholder()

        Try

            ' Me.Invoke blocks this worker until the lambda finishes, because modal dialogs must
            ' run on the UI thread that owns the form. If the user cancels a dialog, actions stays
            ' empty and the page gets an empty string.
            Me.Invoke(Sub()
                          ' Here FormName picks the dialog, while FormOperation and Data narrow
                          ' what is reloaded; InvokeScriptAsyncDoWork, by contrast, dispatches on
                          ' FormOperation.
                          Select Case formArgs.FormName
                              Case "OpenSubsidiaryForm"
                                  Dim bridge As New SubsidiaryBridge()
                                  ' The result of the subsidiary dialog is not checked: its data
                                  ' is collected again whenever the dialog closes.
                                  Using subsidiaryForm As New FormSubsidiaryMain(DB.g_Connection, Me.procedureId, bridge, SubsidiaryTabs.Main)
                                      subsidiaryForm.ShowDialog(Me)
                                  End Using
                                  actions = JsonConvert.SerializeObject(ManagerReportData.SubsidiaryDataCollect(Me.procedureId))

                              Case "OpenManagerProps"
                                  ' On OK the procedure row is read again so that the collected
                                  ' manager data reflects what the dialog saved.
                                  Dim managerForm As New ManagerEditForm(GartaroState.Manager_ID, False)
                                  If managerForm.ShowDialog() = DialogResult.OK Then
                                      managerProcedure = BO.ManagerProcedureBO.GetByManProcId(Me.procedureId).ManagerProcedure(0)
                                      actions = JsonConvert.SerializeObject(ManagerReportData.ManagerDataCollect(managerProcedure))
                                  End If

                              Case "OpenManagerProcedureProps"
                                  ' FormOperation names the tab to open and, after OK, which
                                  ' section to send back; Data further selects the subsection for
                                  ' MainTab and OtherTab.
                                  Dim procedureForm As New ManagerProcedureForm(Me.procedureId, formArgs.FormOperation)
                                  If procedureForm.ShowDialog() = DialogResult.OK Then
                                      managerProcedure = BO.ManagerProcedureBO.GetByManProcId(Me.procedureId).ManagerProcedure(0)

                                      Select Case formArgs.FormOperation
                                          Case "MainTab"
                                              ' Example:
                                              ' OpenManagerProcedurePropsMainTabRestructuring
                                              ' sends MainTab with "Restructuring" and gets the
                                              ' restructuring plan; the plain MainTab call sends
                                              ' an empty Data and gets the court case data; any
                                              ' other Data yields an empty string.
                                              Select Case formArgs.Data
                                                  Case String.Empty
                                                      actions = JsonConvert.SerializeObject(ManagerReportData.CourtCaseDataCollect(managerProcedure))
                                                  Case "Restructuring"
                                                      actions = JsonConvert.SerializeObject(ManagerReportData.RestructPlanCollect(managerProcedure))
                                                  Case Else
                                                      actions = String.Empty
                                              End Select

                                          Case "ManagerTeamTab"
                                              actions = JsonConvert.SerializeObject(ManagerReportData.ManagerTeamDataCollect(Me.procedureId))

                                          Case "AppealsTab"
                                              actions = New JavaScriptSerializer().Serialize(ManagerReportData.AppealDataCollect(managerProcedure))

                                          Case "MeasureTab"
                                              actions = JsonConvert.SerializeObject(ManagerReportData.MeasureDataCollect(managerProcedure))

                                          Case "MemoTab"
                                              ' A null memo column is sent as the JSON of an empty
                                              ' string, so the page receives a quoted empty value
                                              ' rather than nothing.
                                              If Not managerProcedure.IsdescriptionNull() Then
                                                  actions = JsonConvert.SerializeObject(managerProcedure.description)
                                              Else
                                                  actions = JsonConvert.SerializeObject(String.Empty)
                                              End If

                                          Case "OtherTab"
                                              ' Inventory and Estimate send the stored column text
                                              ' as a JSON string, or an empty JSON string when the
                                              ' column is null; RegistryHolder sends the collected
                                              ' registry holder data.
                                              Select Case formArgs.Data
                                                  Case "Inventory"
                                                      If Not managerProcedure.Isinventory_dataNull() Then
                                                          actions = JsonConvert.SerializeObject(managerProcedure.inventory_data)
                                                      Else
                                                          actions = JsonConvert.SerializeObject(String.Empty)
                                                      End If
                                                  Case "Estimate"
                                                      If Not managerProcedure.Isestimate_dataNull() Then
                                                          actions = JsonConvert.SerializeObject(managerProcedure.estimate_data)
                                                      Else
                                                          actions = JsonConvert.SerializeObject(String.Empty)
                                                      End If
                                                  Case "RegistryHolder"
                                                      actions = JsonConvert.SerializeObject(ManagerReportData.RegistryHolderDataCollect(managerProcedure))
                                                  Case Else
                                                      actions = String.Empty
                                              End Select

                                          Case "PublishInfo"
                                              actions = JsonConvert.SerializeObject(ManagerReportData.RegistryInfoDataCollect(managerProcedure))
                                      End Select
                                  End If

                              Case "OpenDebtorProps"
                                  ' On OK the debtor data is collected using ids from the
                                  ' procedure row read before the dialog was shown.
                                  Dim debtorForm As New DebtorPropertiesForm(managerProcedure.manager_id, managerProcedure.deptor_id, managerProcedure.procedure_id)
                                  If debtorForm.ShowDialog() = DialogResult.OK Then
                                      actions = JsonConvert.SerializeObject(ManagerReportData.DebtorDataCollect(managerProcedure.manproc_id, managerProcedure.deptor_id, managerProcedure.procedure_id))
                                  End If

                              Case "OpenDebtorWorkersProps"
                                  Dim workersForm As New C.ArbitrMainForm(managerProcedure.deptor_id, managerProcedure.manproc_id)
                                  If workersForm.ShowDialog() = DialogResult.OK Then
                                      actions = JsonConvert.SerializeObject(ManagerReportData.WorkerDataCollect(managerProcedure))
                                  End If

                              Case "OpenDebtorPropsAccountsTab"
                                  ' This constructor opens the debtor dialog on the accounts tab;
                                  ' on OK the bank accounts are collected again.
                                  Dim accountsForm As New DebtorPropertiesForm(managerProcedure.manproc_id, "DebtorAccountTab")
                                  If accountsForm.ShowDialog() = DialogResult.OK Then
                                      actions = JsonConvert.SerializeObject(ManagerReportData.GetDebtorBankAccountsDataCollect(managerProcedure.manproc_id, managerProcedure.deptor_id))
                                  End If

                              Case "OpenDebtorBankCards"
                                  Dim cardsForm As New DebtorCardsForm(managerProcedure.deptor_id, managerProcedure.procedure_id, managerProcedure.manproc_id)
                                  If cardsForm.ShowDialog() = DialogResult.OK Then
                                      actions = JsonConvert.SerializeObject(ManagerReportData.DebtorBankCardsDataCollect(managerProcedure.deptor_id))
                                  End If

                              Case "OpenContactForm"
                                  ' The lookup lists all contacts; a result is built only when the
                                  ' user confirms and an item is actually selected.
                                  Dim lookupForm As New FormLookup(New LookupSettings("Все контрагенты", New LookupFilter() {LFilters.Contacts}, TypeLookup.Default))
                                  If lookupForm.ShowDialog() = DialogResult.OK AndAlso lookupForm.MyState.SelectItem IsNot Nothing Then
                                      Dim fullName As String = String.Empty
                                      Dim address As String = String.Empty
                                      Dim shortName As String = String.Empty
                                      fullName = CStr(lookupForm.MyState.SelectItem("ContactFullName"))
                                      ' Optional columns are checked with IsDBNull and replaced by
                                      ' empty strings; ContactFullName is converted with CStr
                                      ' without such a check.
                                      shortName = IIf(IsDBNull(lookupForm.MyState.SelectItem("shortname")), String.Empty, lookupForm.MyState.SelectItem("shortname"))
                                      Dim aAddress As String = String.Empty
                                      Dim region As String = String.Empty
                                      Dim city As String = String.Empty
                                      Dim postIndex As String = IIf(IsDBNull(lookupForm.MyState.SelectItem("post_index")), String.Empty, lookupForm.MyState.SelectItem("post_index"))
                                      aAddress = IIf(IsDBNull(lookupForm.MyState.SelectItem("a_address")), String.Empty, lookupForm.MyState.SelectItem("a_address"))
                                      region = IIf(IsDBNull(lookupForm.MyState.SelectItem("region1")), String.Empty, lookupForm.MyState.SelectItem("region1"))
                                      city = IIf(IsDBNull(lookupForm.MyState.SelectItem("city")), String.Empty, lookupForm.MyState.SelectItem("city"))
                                      ' A missing contact_id becomes Guid.Empty, which is then
                                      ' sent to the page as is.
                                      Dim contactId As Guid = IIf(IsDBNull(lookupForm.MyState.SelectItem("contact_id")), Guid.Empty, lookupForm.MyState.SelectItem("contact_id"))
                                      ' The address is assembled in full form from post index,
                                      ' region, city and the address line.
                                      address = StringUtils.Address(postIndex, region, city, aAddress, StringUtils.AddressForm.Full)
                                      ' The display name prefers the short name and falls back to
                                      ' the full name when the short name is empty; the JSON holds
                                      ' that name, the address and the contact id.
                                      actions = New JavaScriptSerializer().Serialize(New ContactAddress(Of Object, String, Guid)(IIf(shortName <> String.Empty, shortName, fullName), address, contactId))
                                  End If

                              Case "OpenContactProps"
                                  ' Data carries the contact id text from OpenContactProps; when
                                  ' it parses to Guid.Empty the user is told the record was not
                                  ' found and the page gets an empty string.
                                  Dim contactId As Guid = Util.ParseGuid(formArgs.Data)
                                  If contactId <> Guid.Empty Then
                                      Dim contactDialog As New CreditorContactDialog(contactId)
                                      If contactDialog.ShowDialog(Me) = DialogResult.OK Then
                                          Dim contact As ContactDS.ContactRow = BO.ContactBO.GetById(contactId, Nothing).Contact(0)
                                          Dim fullName As String = If(Not contact.IsContactFullNameNull(), contact.ContactFullName, String.Empty)
                                          Dim shortName As String = If(Not contact.IsshortnameNull(), contact.shortname, String.Empty)
                                          Dim postIndex As String = If(Not contact.Ispost_indexNull(), contact.post_index, String.Empty)
                                          Dim aAddress As String = If(Not contact.Isa_addressNull(), contact.a_address, String.Empty)
                                          Dim region As String = If(Not contact.Isregion1Null(), contact.region1, String.Empty)
                                          Dim city As String = If(Not contact.IscityNull(), contact.city, String.Empty)
                                          Dim address As String = StringUtils.Address(postIndex, region, city, aAddress, StringUtils.AddressForm.Full)
                                          ' After the dialog the contact is read again so the
                                          ' returned name and address are the saved ones; the id
                                          ' is echoed back as the original string from Data.
                                          actions = New JavaScriptSerializer().Serialize(New ContactAddress(Of Object, String, String)(IIf(shortName <> String.Empty, shortName, fullName), address, formArgs.Data))
                                      End If
                                  Else
                                      Alert.Info(Me, "Выбранная запись не найдена в таблице контрагентов.")
                                  End If

                              Case "OpenRegistryDataForm"
                                  ' The registry form receives the JSON currently stored on the
                                  ' row; on OK the new JSON is assigned to the row before the
                                  ' registry info is collected from it.
                                  Dim registryForm As New RegistryReportForm(Me.procedureId, managerProcedure.registry_report_data, managerProcedure.p_shortname, managerProcedure)
                                  If registryForm.ShowDialog(Me) = DialogResult.OK Then
                                      managerProcedure.registry_report_data = registryForm.RegistryReportJson
                                      actions = JsonConvert.SerializeObject(ManagerReportData.RegistryInfoDataCollect(managerProcedure))
                                  End If
                          End Select

                          ' Assigning e.Result inside the lambda is enough, because Invoke returns
                          ' only after the lambda has run.
                          formArgsModel.Data = actions
                          e.Result = formArgsModel
                      End Sub)

        Catch ex As Exception
            ' An exception raised inside the invoked lambda propagates out of Me.Invoke to this
            ' catch, and the page then gets "error".
            formArgsModel.Data = "error"
            e.Result = formArgsModel
        End Try
    End Sub

    ''' <summary>
    ''' Открывает ворд и вставляет в него содержимое отчета
    ''' </summary>
    ''' <param name="formArgs"></param>
    ''' <remarks></remarks>
    Private Sub MakeWordFile(formArgs As BwFormArgs)
        Try
            Dim exporter As New WordReportExporter()
            ' Uses procedureName and Extender as stored by EditReport. Compared with
            ' PrintOldReportInPDF, this call passes False and an empty path instead of True and
            ' printedPDFTitle.
            exporter.ShowManagerReportInWord(procedureId, Now, procedureName, Extender, formArgs.Data, False, "")

            DirectCast(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(Interop.Datamart.DMStatisticSections.DFormReportPreview_MakeWordFile)
            GoogleAnalytics.Instance.SendAction("Превью отчета (главная форма).", "Открыть в MS Word превью отчет", "Открыть в MS Word превью отчет")

        Catch ex As Exception
            Alert.ShowErrorBox(ex)
            ' After the error box the exception is rethrown so that the worker reports "error" to
            ' the page.
            Throw

        End Try
    End Sub

    ''' <summary>
    ''' Создание pdf-файла отчёта
    ''' </summary>
    ''' <param name="formArgs"></param>
    Private Sub PrintOldReportInPDF(formArgs As BwFormArgs)
        Try
            Dim exporter As New WordReportExporter()
            ' printedPDFTitle is passed to the exporter and, when OpenPrintedPDF is set, started
            ' directly with Process.Start, so here it is used as a file path.
            exporter.ShowManagerReportInWord(procedureId, Now, procedureName, Extender, formArgs.Data, True, printedPDFTitle)

            If OpenPrintedPDF Then
                Process.Start(printedPDFTitle)

            End If

        Catch ex As Exception
            Alert.ShowErrorBox(ex)
            Throw

        End Try
    End Sub

    ''' <summary>
    ''' Формирует отчет в формате MS Word и открывает его
    ''' </summary>
    ''' <param name="formArgs"></param>
    ''' <remarks></remarks>
    Private Sub PrintReportInWord(formArgs As BwFormArgs)

        ' Runs on the worker thread; ShowProgress and the other progress helpers move to the UI
        ' thread themselves.
        ShowProgress(Me, "Отчет арбитражного управляющего", "Подготовка документа")

        Try
            ' GetHtmlString returns the converted document path, or an empty string if it stopped
            ' early or failed.
            Dim html = Me.GetHtmlString(formArgs.Data)
            UpdateProgress("Копируем отчет в файловое хранилище")

            ' Сохраняем файлы в репозиторий
            Dim filesPathForEdit = Path.Combine(BO.FileStorageBO.GetProcedureFolderPath(procedureId), "Отчеты")
            ' A copy of the document goes into the Отчеты folder of the procedure in storage,
            ' overwriting a file of the same name, while the temporary file is the one that gets
            ' opened.
            File.Copy(html, Path.Combine(filesPathForEdit, Path.GetFileName(html)), True)

            UpdateProgress("Открываем файл с отчетом")

            If Not String.IsNullOrEmpty(html) Then
                Process.Start(html)

            End If

            DirectCast(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(Interop.Datamart.DMStatisticSections.DFormReportPreview_PrintOldReportInPDF)

        Catch ex As Exception
            ShowError(Me, ex.Message, ex)
        End Try

        ' The progress window is closed after the Try, so it closes both after success and after
        ' an error has been shown.
        FinishProgress()

    End Sub

    ''' <summary>
    ''' Получает html-содержимое отчёта
    ''' </summary>
    ''' <param name="content">Контент с изображениями-подписями</param>
    ''' <returns>Путь до документа</returns>
    Private Function GetHtmlString(content As String) As String
        ' Builds a Word document from the page's HTML: picks a file name, prepares the temporary
        ' and storage folders, saves the signature image, rewrites signature markup into VML
        ' shapes, writes a temporary .html file, converts it with ComBO and deletes the
        ' temporaries. Any failure shows an error and returns whatever html held at that point.
        Dim html As String = String.Empty

        Try
            UpdateProgress("Получаем сведения о процедуре")
            ' Both rows are read at index 0, so the procedure and its debtor must exist.
            Dim managerProcedure As ManagerProcedureDS.ManagerProcedureRow = BO.ManagerProcedureBO.GetByManProcId(Me.procedureId).ManagerProcedure(0)
            UpdateProgress("Получаем сведения о должнике")
            Dim managerDeptor As DeptorDS.DeptorRow = BO.DeptorBO.GetByManprocId(Me.procedureId, Nothing).Deptor(0)
            ' The short procedure name selects the report title used in the file name.
            Dim shortCurentProcedureName = DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(managerProcedure.procedure_id))

            Dim fileName As String
            Dim fio As String = "Отчет арбитражного управляющего"

            Select Case shortCurentProcedureName
                Case "Н"
                    fio = "Отчет временного управляющего"
                Case "КП"
                    fio = "Отчет конкурсного управляющего"
                Case "РД"
                Case "РИ"
                    fio = "Отчет финансового управляющего"
                Case Else
                    fio = "Отчет арбитражного управляющего"
            End Select

            ' Example: for the short name "КП" the name becomes "Отчет конкурсного управляющего
            ' (КП) от " followed by the date as dd.MM.yyyy. The date comes from DateTime.UtcNow,
            ' not from local time.
            fileName = $"{fio} ({shortCurentProcedureName}) от {DateTime.UtcNow.ToString("dd.MM.yyyy")}"

            ' Temporary files go to an Отчеты folder under the user's temp path; if that folder
            ' still does not exist after the create attempt, an empty path is returned.
            Dim reportsTempPath As String = Path.Combine(Path.GetTempPath(), "Отчеты")
            If Not Directory.Exists(reportsTempPath) Then
                UpdateProgress("Создаем временную папку для отчетов")
                UpdateProgress($"...{reportsTempPath}")
                Directory.CreateDirectory(reportsTempPath)

            End If

            If Not Directory.Exists(reportsTempPath) Then
                Return String.Empty
            End If

            UpdateProgress("Создали временную папку для отчетов")

            ' The storage folder is prepared here as well, because PrintReportInWord and
            ' PrintReportToPdf copy the finished file into it.
            Dim reportsRepositoryPath As String = Path.Combine(BO.FileStorageBO.GetProcedureFolderPath(procedureId), "Отчеты")
            If Not Directory.Exists(reportsRepositoryPath) Then
                UpdateProgress("Создаем папку для отчетов в файловом хранилище")
                UpdateProgress($"...{reportsRepositoryPath}")
                Directory.CreateDirectory(reportsRepositoryPath)

            End If

            If Not Directory.Exists(reportsRepositoryPath) Then
                Return String.Empty
            End If

            UpdateProgress("Создали папку для отчетов в файловом хранилище")
            Dim htmlFileTitle As String = String.Empty
            ' При создании файла не заменяем существующий,
            ' т.к. другой файл может сейчас открытым в Word
            If File.Exists(Path.Combine(reportsTempPath, fileName & ".doc")) Then
                ' Example: if "Name.doc" and "Name (1).doc" already exist in the temp folder, j
                ' stops at 2 and the base title becomes "Name (2)"; the .doc suffix is used only
                ' for the existence test and is dropped afterwards.
                Dim j = 1
                htmlFileTitle = $"{fileName} ({j}).doc"
                While File.Exists(Path.Combine(reportsTempPath, htmlFileTitle))
                    j += 1
                    htmlFileTitle = $"{fileName} ({j}).doc"
                End While
                htmlFileTitle = $"{fileName} ({j})"
            Else
                htmlFileTitle = fileName
            End If

            ' The images folder sits beside the HTML file as "<title>_files", the same path
            ' ReplacehtmlTagsToWordTags rebuilds from filePath plus "_files", so the shape tags
            ' point at the saved signature.
            Dim fileImagesPath As String = Path.Combine(reportsTempPath, $"{htmlFileTitle}_files")

            ' Сохраняем все подписи во временную папку
            If Not Directory.Exists(fileImagesPath) Then
                Directory.CreateDirectory(fileImagesPath)
            End If
            UpdateProgress("Сохраняем изображения")
            Dim size As Size
            ' size is filled by SaveImages with the scaled signature size and later used for the
            ' shape width and height.
            SaveImages(content, fileImagesPath, size)

            ' Заменяем html-теги на ворд-теги
            content = Me.ReplacehtmlTagsToWordTags(content, Path.Combine(reportsTempPath, htmlFileTitle), fileImagesPath, size)

            ' Вставляем пространство имён VML и Office в html-код
            content = Regex.Replace(content, "<html", "<html xmlns:v=""urn:schemas-microsoft-com:vml"" xmlns:o=""urn:schemas-microsoft-com:office:office""")

            ' The file-list and edit-data links, plus the VML behavior style for readers other
            ' than Office, are inserted before each "<style>" tag, but only when the content has
            ' no filelist.xml reference yet and does contain a plain "<style>" tag.
            If Not content.Contains("filelist.xml") AndAlso content.Contains("<style>") Then
                Dim shapesTags As String = "<link rel=""File-List"" href=""" & fileImagesPath & "\filelist.xml"">"
                shapesTags += "<link rel=""Edit-Time-Data"" href=""" & fileImagesPath & "\editdata.mso"">"
                shapesTags += "<!--[if !mso]><style>v\:* {behavior:url(#default#VML);}</style><![endif]-->"
                content = Regex.Replace(content, "<style>", shapesTags & "<style>")

            End If

            ' The HTML goes to "<title>.html" in the temp folder; a write failure is only logged
            ' at debug level and the conversion still runs.
            Dim fileName1 As String = Path.Combine(reportsTempPath, htmlFileTitle & ".html")
            UpdateProgress($"Создаем временный файл{vbNewLine}{fileName1}")
            Dim sw As New StreamWriter(fileName1)

            Try
                UpdateProgress("Записываем на диск сформированный отчет")
                sw.Write(content)
                sw.Dispose()

            Catch ex As Exception
                log.DebugFormat("Не удалось записать данныe в файл {0} {1}", fileName1, ex.Message)

            End Try

            UpdateProgress("Конвертируем в .doc")
            ' Conversion must run before the temporaries below are deleted, because the HTML links
            ' to the signature image in the images folder.
            html = ComBO.HtmlToWord(fileName1, False)

            ' Only the temporary .html file and the images folder are removed; the document path
            ' returned by ComBO is kept as the result.
            If File.Exists(fileName1) Then
                UpdateProgress("Удаляем временные файлы...")
                File.Delete(fileName1)

            End If

            If Directory.Exists(fileImagesPath) Then
                UpdateProgress("Удаляем папку с изображениями...")
                Directory.Delete(fileImagesPath, True)
            End If

            DirectCast(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(Interop.Datamart.DMStatisticSections.DFormReportPreview_PrintOldReportInPDF)

        Catch ex As Exception
            ShowError(Me, ex.Message, ex)
        End Try

        ' Holds String.Empty when either folder could not be created or an exception occurred
        ' before the conversion assigned html.
        Return html

    End Function

    ''' <summary>
    ''' Показывает Progress
    ''' </summary>
    ''' <param name="owner">Владелец диалога</param>
    ''' <param name="caption">Заголовок диалога</param>
    ''' <param name="information">Сообщение о ходе выполнения</param>
    ''' <remarks></remarks>
    Private Sub ShowProgress(owner As Form, caption As String, information As String)
        ' When called from a worker thread, the call is re-sent to the UI thread with Invoke and
        ' the same arguments, then returns; on the UI thread the progress window is started.
        If Me.InvokeRequired Then
            Me.Invoke(Sub()
                          Me.ShowProgress(owner, caption, information)
                      End Sub)
            Return
        End If

        Progress.Start(owner, caption, information, True)

    End Sub

    Private Sub UpdateProgress(message As String)
        ' Uses the same marshalling pattern: re-enter on the UI thread, then update the progress
        ' text.
        If Me.InvokeRequired Then
            Me.Invoke(Sub()
                          Me.UpdateProgress(message)
                      End Sub)
            Return

        End If

        Progress.ShowMessage(message)
    End Sub

    Private Sub ShowError(owner As Form, caption As String, ex As Exception)

        ' Marshals like the helpers above; the text shown is ex.Message, passed along with the
        ' exception itself.
        If Me.InvokeRequired Then
            Me.Invoke(Sub()
                          Me.ShowError(owner, caption, ex)
                      End Sub)
            Return
        End If

        Progress.ShowError(owner, ex.Message, ex)
    End Sub

    Private Sub FinishProgress()

        ' Closes the progress window on the UI thread; Invoke blocks until it is closed.
        If Me.InvokeRequired Then
            Me.Invoke(Sub()
                          Progress.CloseP()
                      End Sub)
            Return
        End If
        Progress.CloseP()
    End Sub

    ''' <summary>
    ''' Completion of the edit-dialog worker: sends the collected data to the page under the
    ''' request's callback id and ignores any error while doing so.
    ''' </summary>
    Private Sub PrintReportInPDFBW_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs)

        Try
            Dim resultArgs = DirectCast(e.Result, BwFormArgs)

            If wbManagerReportPreview.IsHandleCreated Then
                wbManagerReportPreview.InvokeScript("window.externalObj.success", resultArgs.CallbackId, resultArgs.Data)
            End If

        Catch ex As Exception
        End Try

        ' The handlers are detached from the worker held in the field and the field is cleared, so
        ' the next edit request creates a new worker.
        RemoveHandler BWPrintPDF.DoWork, AddressOf PrintReportInPDFBW_DoWork
        RemoveHandler BWPrintPDF.RunWorkerCompleted, AddressOf PrintReportInPDFBW_RunWorkerCompleted

        BWPrintPDF = Nothing

    End Sub

    ''' <summary>
    ''' Готовит и форматирует содержимое отчёта в word-документ для редактирования
    ''' </summary>
    ''' <param name="content">Содержимое отчёта</param>
    ''' <param name="addSign">Вставляются ли в содержимое изображения подписей</param>
    ''' <param name="procName">Наименование процедуры</param>
    ''' <returns>Идентификатор обратного вызова формы превью в рамках которого загрузятся данные</returns>
    Function EditReport(content As String, addSign As Boolean, Optional procName As String = Nothing) As String Implements IManagerReportPreviewExternal.EditReport
        ' The procedure name and the sign flag are stored before the worker starts, because
        ' MakeWordFile reads them from these fields on the worker thread.
        procedureName = procName
        Extender = addSign

        ' The callback id is taken before the analytics event is sent, so an analytics failure,
        ' which is only logged, does not change what the page receives.
        Dim result As String = InvokeScript("EditReport", content)
        Try
            If addSign Then
                Extender = addSign
                GoogleAnalytics.Instance.SendAction("Подпись", "Добавить подпись АУ", "Добавление подписи АУ в превью отчета")
            End If

        Catch ex As Exception
            log.ErrorFormat("Ошибка при отправки события о выборе подписи АУ: {0}", ex)

        End Try

        Return result

    End Function

    ''' <summary>
    ''' Готовит и форматирует содержимое отчёта в word-документ
    ''' </summary>
    ''' <param name="content">Содержимое</param>
    ''' <param name="addSign">Вставлять ли изображения в содержимое</param>
    ''' <param name="procName">Наименование процедуры</param>
    ''' <returns>Идентификатор обратного вызова формы превью в рамках которого загрузятся данные</returns>
    Function PrintReport(content As String, addSign As Boolean, Optional procName As String = Nothing) As String Implements IManagerReportPreviewExternal.PrintReport
        ' Follows the same sequence as EditReport, but the worker runs PrintReportInWord with the
        ' content in Data.
        procedureName = procName
        Extender = addSign
        Dim result As String = InvokeScript("PrintReport", content)
        Try
            If addSign Then
                Extender = addSign
                GoogleAnalytics.Instance.SendAction("Подпись", "Добавить подпись АУ", "Добавление подписи АУ в превью отчета")
            End If

        Catch ex As Exception
            log.ErrorFormat("Ошибка при отправки события о выборе подписи АУ: {0}", ex)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Готовит и форматирует содержимое отчёта в pdf-документ, отправляет его на печать
    ''' </summary>
    ''' <param name="content">Содержимое отчёта</param>
    ''' <param name="addSign">Вставлять ли изображения в содержимое</param>
    ''' <param name="pdfPath">Наименование файла, в который сохраняется pdf</param>
    ''' <param name="openFile">Открывать ли файл сразу же</param>
    ''' <param name="procName">Наименование процедуры</param>
    ''' <returns>Идентификатор обратного вызова формы превью в рамках которого загрузятся данные</returns>
    Public Function PrintReportInPDF(content As String, addSign As Boolean, pdfPath As String, openFile As Boolean, Optional procName As String = Nothing) As String Implements IGenerateReportInPDFExternal.PrintReportInPDF
        ' Besides the name and sign flag, the open flag and the target path are stored for the
        ' worker; PrintReportToPdf treats printedPDFTitle as the destination folder, or uses the
        ' storage Отчеты folder when it is empty.
        procedureName = procName
        Extender = addSign
        OpenPrintedPDF = openFile
        printedPDFTitle = pdfPath

        Dim result = InvokeScript("PrintReportInPDF", content)
        Try
            If addSign Then
                Extender = addSign
                GoogleAnalytics.Instance.SendAction("Подпись", "Добавить подпись АУ", "Добавление подписи АУ в превью отчета")
            End If

        Catch ex As Exception
            log.ErrorFormat("Ошибка при отправки события о выборе подписи АУ: {0}", ex)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Готовит и форматирует содержимое отчёта в pdf-документ, отправляет его на печать
    ''' </summary>
    ''' <param name="content">Содержимое отчёта</param>
    ''' <param name="addSign">Вставляются ли в содержимое изображения подписей</param>
    ''' <param name="pdfPath">Наименование файла, в который сохраняется pdf</param>
    ''' <param name="openFile">Открывать ли файл сразу же</param>
    ''' <param name="procName">Наименование процедуры</param>
    ''' <returns>Идентификатор обратного вызова формы превью в рамках которого загрузятся данные</returns>
    Public Function PrintOldReportInPDF(content As String, addSign As Boolean, pdfPath As String, openFile As Boolean, Optional procName As String = Nothing) As String Implements IGenerateReportInPDFExternal.PrintOldReportInPDF
        ' Stores the same four fields, but the worker's PrintOldReportInPDF passes printedPDFTitle
        ' to the Word exporter and opens that path itself.
        procedureName = procName
        Extender = addSign
        OpenPrintedPDF = openFile
        printedPDFTitle = pdfPath

        Dim result = InvokeScript("PrintOldReportInPDF", content)
        Try
            If addSign Then
                Extender = addSign
                GoogleAnalytics.Instance.SendAction("Подпись", "Добавить подпись АУ", "Добавление подписи АУ в превью отчета")
            End If

        Catch ex As Exception
            log.ErrorFormat("Ошибка при отправки события о выборе подписи АУ: {0}", ex)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Открывает форму сведений об АУ
    ''' </summary>
    ''' <returns>Идентификатор обратного вызова формы превью в рамках которого загрузятся данные</returns>
    Public Function OpenManagerProps() As String Implements IManagerReportPreviewExternal.OpenManagerProps
        ' The callback id is created here and passed into BwFormArgs, because the form-dialog
        ' overload of InvokeScript returns nothing.
        Dim callbackId As Guid = Guid.NewGuid()
        ' The arguments are callback id, dialog name, operation and data; an empty operation and
        ' data are enough for the manager dialog.
        Dim formArgs = New BwFormArgs(callbackId, "OpenManagerProps", String.Empty, String.Empty)
        InvokeScript(formArgs)

        Return callbackId.ToString()
    End Function

#End Region

    Public Function OpenManagerProcedurePropsMainTab() As String Implements IManagerReportPreviewExternal.OpenManagerProcedurePropsMainTab
        Dim callbackId As Guid = Guid.NewGuid()
        Try
            ' The Try swallows any error from starting the worker; the id is returned either way,
            ' and in that case no success call follows for it.
            Dim formArgs = New BwFormArgs(callbackId, "OpenManagerProcedureProps", "MainTab", String.Empty)
            InvokeScript(formArgs)

        Catch ex As Exception

        End Try


        Return callbackId.ToString()
    End Function

    Public Function OpenManagerProcedurePropsMainTabRestructuring() As String Implements IManagerReportPreviewExternal.OpenManagerProcedurePropsMainTabRestructuring
        Dim callbackId As Guid = Guid.NewGuid()
        Try
            ' Data "Restructuring" makes the completion send the restructuring plan instead of the
            ' court case data.
            Dim formArgs = New BwFormArgs(callbackId, "OpenManagerProcedureProps", "MainTab", "Restructuring")
            InvokeScript(formArgs)

        Catch ex As Exception
        End Try

        Return callbackId.ToString()

    End Function

    Public Function OpenManagerProcedurePropsInventoryInfo() As String Implements IManagerReportPreviewExternal.OpenManagerProcedurePropsInventoryInfo
        Dim callbackId As Guid = Guid.NewGuid()
        ' Example of the three-part routing: the procedure dialog opens on OtherTab and, after OK,
        ' the Inventory branch sends inventory_data as a JSON string.
        Dim formArgs = New BwFormArgs(callbackId, "OpenManagerProcedureProps", "OtherTab", "Inventory")
        InvokeScript(formArgs)

        Return callbackId.ToString()
    End Function

    Public Function OpenManagerProcedurePropsEstimateInfo() As String Implements IManagerReportPreviewExternal.OpenManagerProcedurePropsEstimateInfo
        Dim callbackId As Guid = Guid.NewGuid()
        Dim formArgs = New BwFormArgs(callbackId, "OpenManagerProcedureProps", "OtherTab", "Estimate")
        InvokeScript(formArgs)

        Return callbackId.ToString()
    End Function

    Public Function OpenManagerProcedurePropsRegistryOwner() As String Implements IManagerReportPreviewExternal.OpenManagerProcedurePropsRegistryOwner
        Dim callbackId As Guid = Guid.NewGuid()
        Dim formArgs = New BwFormArgs(callbackId, "OpenManagerProcedureProps", "OtherTab", "RegistryHolder")
        InvokeScript(formArgs)

        Return callbackId.ToString()

    End Function

    Public Function OpenManagerProcedurePropsRegistrySummary() As String Implements IManagerReportPreviewExternal.OpenManagerProcedurePropsRegistrySummary
        Dim callbackId As Guid = Guid.NewGuid()
        ' PublishInfo sends back the registry information collected from the procedure row after
        ' the dialog.
        Dim formArgs = New BwFormArgs(callbackId, "OpenManagerProcedureProps", "PublishInfo", String.Empty)
        InvokeScript(formArgs)

        Return callbackId.ToString()
    End Function

    Public Function OperCreditorRegistryDataAboutTK() As String Implements IManagerReportPreviewExternal.OperCreditorRegistryDataAboutTK
        Dim callbackId As Guid = Guid.NewGuid()
        ' Opens the registry report form; on OK its JSON is placed on the row and the registry
        ' info is sent back.
        Dim formArgs = New BwFormArgs(callbackId, "OpenRegistryDataForm", String.Empty, String.Empty)
        InvokeScript(formArgs)

        Return callbackId.ToString()
    End Function

    Public Function OpenManagerProcedurePropsManagerTeamTab() As String Implements IManagerReportPreviewExternal.OpenManagerProcedurePropsManagerTeamTab
        Dim callbackId As Guid = Guid.NewGuid()
        Dim formArgs = New BwFormArgs(callbackId, "OpenManagerProcedureProps", "ManagerTeamTab", String.Empty)
        InvokeScript(formArgs)

        Return callbackId.ToString()

    End Function

    Public Function OpenManagerProcedurePropsAppealsTab() As String Implements IManagerReportPreviewExternal.OpenManagerProcedurePropsAppealsTab
        Dim callbackId As Guid = Guid.NewGuid()
        Dim formArgs = New BwFormArgs(callbackId, "OpenManagerProcedureProps", "AppealsTab", String.Empty)
        InvokeScript(formArgs)

        Return callbackId.ToString()
    End Function

    Public Function OpenManagerProcedurePropsMeasureTab() As String Implements IManagerReportPreviewExternal.OpenManagerProcedurePropsMeasureTab
        Dim callbackId As Guid = Guid.NewGuid()
        Dim formArgs = New BwFormArgs(callbackId, "OpenManagerProcedureProps", "MeasureTab", String.Empty)
        InvokeScript(formArgs)

        Return callbackId.ToString()
    End Function

    Public Function OpenManagerProcedurePropsMemoTab() As String Implements IManagerReportPreviewExternal.OpenManagerProcedurePropsMemoTab
        Dim callbackId As Guid = Guid.NewGuid()
        Dim formArgs = New BwFormArgs(callbackId, "OpenManagerProcedureProps", "MemoTab", String.Empty)
        InvokeScript(formArgs)

        Return callbackId.ToString()
    End Function

    Public Function OpenSubsidiaryForm() As String Implements IManagerReportPreviewExternal.OpenSubsidiaryForm
        Dim callbackId As Guid = Guid.NewGuid()
        Try
            Dim formArgs = New BwFormArgs(callbackId, "OpenSubsidiaryForm", String.Empty, String.Empty)
            InvokeScript(formArgs)

        Catch ex As Exception
        End Try

        Return callbackId.ToString()
    End Function


    Public Function OpenDebtorWorkersProps() As String Implements IManagerReportPreviewExternal.OpenDebtorWorkersProps
        Dim callbackId As Guid = Guid.NewGuid()
        Dim formArgs = New BwFormArgs(callbackId, "OpenDebtorWorkersProps", String.Empty, String.Empty)
        InvokeScript(formArgs)
        Return callbackId.ToString()
    End Function

    Public Function OpenDebtorBankCards() As String Implements IManagerReportPreviewExternal.OpenDebtorBankCards
        Dim callbackId As Guid = Guid.NewGuid()
        Dim formArgs = New BwFormArgs(callbackId, "OpenDebtorBankCards", String.Empty, String.Empty)
        InvokeScript(formArgs)
        Return callbackId.ToString()
    End Function

    Public Function OpenContactForm() As String Implements IManagerReportPreviewExternal.OpenContactForm
        Dim callbackId As Guid = Guid.NewGuid()
        Dim formArgs = New BwFormArgs(callbackId, "OpenContactForm", String.Empty, String.Empty)
        InvokeScript(formArgs)
        Return callbackId.ToString()

    End Function

    Public Function OpenContactProps(contactId As String) As String Implements IManagerReportPreviewExternal.OpenContactProps
        Dim callbackId As Guid = Guid.NewGuid()
        ' The contact id travels as text in Data and is parsed in the worker's OpenContactProps
        ' branch.
        Dim formArgs = New BwFormArgs(callbackId, "OpenContactProps", String.Empty, contactId)
        InvokeScript(formArgs)
        Return callbackId.ToString()
    End Function

    Public Function OpenDebtorProps() As String Implements IManagerReportPreviewExternal.OpenDebtorProps
        Dim callbackId As Guid = Guid.NewGuid()
        Dim formArgs = New BwFormArgs(callbackId, "OpenDebtorProps", String.Empty, String.Empty)
        InvokeScript(formArgs)
        Return callbackId.ToString()
    End Function

    Public Function OpenDebtorPropsAccountsTab() As String Implements IManagerReportPreviewExternal.OpenDebtorPropsAccountsTab
        Dim callbackId As Guid = Guid.NewGuid()
        Dim formArgs = New BwFormArgs(callbackId, "OpenDebtorPropsAccountsTab", String.Empty, String.Empty)
        InvokeScript(formArgs)
        Return callbackId.ToString()
    End Function

    Public Sub OpenAccountingSummarySection() Implements IManagerReportPreviewExternal.OpenAccountingSummarySection
        ' Each section method records its own name in RequestedSection and sets DialogResult to
        ' OK, which closes the form when it is shown modally; the caller can then read
        ' RequestedSection to learn which section was asked for.
        RequestedSection = NameOf(OpenAccountingSummarySection)
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Public Sub OpenCreditorRegistrySection() Implements IManagerReportPreviewExternal.OpenCreditorRegistrySection
        RequestedSection = NameOf(OpenCreditorRegistrySection)
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Public Sub OpenBankruptEstateSection() Implements IManagerReportPreviewExternal.OpenBankruptEstateSection
        RequestedSection = NameOf(OpenBankruptEstateSection)
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Public Sub OpenBankruptEstatePersonalSection() Implements IManagerReportPreviewExternal.OpenBankruptEstatePersonalSection
        RequestedSection = NameOf(OpenBankruptEstatePersonalSection)
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Public Sub OpenCurrentClaimsSection() Implements IManagerReportPreviewExternal.OpenCurrentClaimsSection
        RequestedSection = NameOf(OpenCurrentClaimsSection)
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Public Sub OpenCreditorMeetingSection() Implements IManagerReportPreviewExternal.OpenCreditorMeetingSection
        RequestedSection = NameOf(OpenCreditorMeetingSection)
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Public Sub OpenDebtorDebtsSection() Implements IManagerReportPreviewExternal.OpenDebtorDebtsSection
        RequestedSection = NameOf(OpenDebtorDebtsSection)
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Public Sub OpenActionsSection() Implements IManagerReportPreviewExternal.OpenActionsSection
        RequestedSection = NameOf(OpenActionsSection)
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Public Sub OpenMailsSection() Implements IManagerReportPreviewExternal.OpenMailsSection
        RequestedSection = NameOf(OpenMailsSection)
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub


#Region "Методы работы с путём"

    ''' <summary>
    ''' Диалоговое окно открытия папки
    ''' </summary>
    ''' <param name="path">Путь</param>
    ''' <returns>Выбранная папка</returns>
    Function OpenFolderDialog(path As String) As String Implements IManagerReportPreviewExternal.OpenFolderDialog
        ' The path argument does not set the start folder; AFMRoot from settings does, when that
        ' folder exists. Cancel or an empty selection returns an empty string.
        Dim result = String.Empty
        Dim folderDialog As New FolderBrowserDialog()

        If Directory.Exists(Settings.Instance.AFMRoot) Then
            folderDialog.SelectedPath = Settings.Instance.AFMRoot
        End If

        If folderDialog.ShowDialog() = DialogResult.OK AndAlso Not String.IsNullOrEmpty(folderDialog.SelectedPath) Then
            result = folderDialog.SelectedPath
        End If

        Return result

    End Function

    ''' <summary>
    ''' Диалоговое окно открытия файла
    ''' </summary>
    ''' <param name="path">Путь</param>
    ''' <returns>Выбранный файл</returns>
    Function OpenFolder(path As String) As String Implements IManagerReportPreviewExternal.OpenFolder
        Dim openFileDialog As New OpenFileDialog()
        ' On cancel the given path is returned unchanged, so the caller's value is kept.
        openFileDialog.InitialDirectory = path
        If openFileDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Return openFileDialog.FileName
        Else
            Return path
        End If

    End Function

    ''' <summary>
    ''' Диалоговое окно с согласием создания папки
    ''' </summary>
    ''' <param name="path">Создаваемая папка</param>
    ''' <returns>Создана ли папка</returns>
    Function AskAndCreateDirectory(path As String) As Boolean Implements IManagerReportPreviewExternal.AskAndCreateDirectory
        ' The question names only the last segment of the path. After a confirmed attempt the
        ' result is whether the folder now exists, so a failed create, already shown to the user
        ' and logged, returns False.
        If Alert.OkCancel(Nothing, $"Папки с названием {IO.Path.GetFileName(path)} не существует. Создать и продолжить?") Then
            Try
                Directory.CreateDirectory(path)
            Catch ex As Exception
                Dim message As String = $"Не удалось создать путь {path}"
                Alert.ErrorMessage(Nothing, ex)
                log.[Error](message, ex)
            End Try
            Return Directory.Exists(path)
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Проверяет правильность пути
    ''' </summary>
    ''' <param name="path">Проверяемый путь</param>
    ''' <returns>Существует ли путь</returns>
    Function ValidatePath(path As String) As Boolean Implements IManagerReportPreviewExternal.ValidatePath
        ' An empty path counts as valid; otherwise the folder must exist. In VB, comparing Nothing
        ' with String.Empty gives True, so Nothing is treated as valid too.
        If path = String.Empty Then
            Return True
        Else
            Return Directory.Exists(path)
        End If
    End Function

#End Region

    Public Sub OnClickSelectDocumentRecipient() Implements IManagerReportPreviewExternal.OnClickSelectDocumentRecipient
        ' Only reports a statistics event; nothing else happens on this click.
        DirectCast(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(Interop.Datamart.DMStatisticSections.DFormReportPreview_OnClickSelectDocumentRecipient)
    End Sub

    ''' <summary>
    '''  Формирует отчёт в формате pdf
    ''' </summary>
    ''' <param name="formArgs"></param>
    Public Sub PrintReportToPdf(formArgs As BwFormArgs)

        ' Runs on the worker thread for "PrintReportInPDF"; the progress calls move to the UI
        ' thread themselves.
        ShowProgress(Me, "Отчет арбитражного управляющего", "Подготовка документа")

        Try
            Dim html = Me.GetHtmlString(formArgs.Data)

            ' Example: for "<temp>\Отчеты\Name (2).doc" the PDF name is "<temp>\Отчеты\Name
            ' (2).pdf", beside the document.
            Dim pdfName = Path.Combine(Path.GetDirectoryName(html), Path.GetFileNameWithoutExtension(html) & ".pdf")

            UpdateProgress($"Создаем PDF файл {Path.GetFileNameWithoutExtension(pdfName)}")

            ' When the conversion reports failure, only a progress message is shown and no file is
            ' copied or opened.
            If ComBO.TryConvertDocToPdf(html, pdfName) Then
                Dim destDir As String = String.Empty

                If Not String.IsNullOrEmpty(printedPDFTitle) Then
                    destDir = printedPDFTitle
                Else
                    destDir = Path.Combine(BO.FileStorageBO.GetProcedureFolderPath(procedureId), "Отчеты")
                End If

                ' The PDF is copied into the destination folder under its own file name, replacing
                ' an existing file; OpenPrintedPDF additionally opens that folder, and the copied
                ' PDF is opened afterwards.
                Dim pdfDestPath As String = Path.Combine(destDir, Path.GetFileName(pdfName))
                File.Copy(pdfName, pdfDestPath, True)

                If OpenPrintedPDF Then
                    Process.Start(destDir)
                End If

                UpdateProgress("Открываем файл с отчетом")

                If Not String.IsNullOrEmpty(pdfDestPath) Then
                    Process.Start(pdfDestPath)

                End If

            Else
                UpdateProgress("Произошла ошибка при формированиие отчета в PDF")

            End If

        Catch ex As Exception
            ShowError(Me, ex.Message, ex)

        End Try

        ' The progress window is closed both after success and after a shown error.
        FinishProgress()

    End Sub

    ''' <summary>
    ''' Показ сообщения
    ''' </summary>
    ''' <param name="message">Сообщение</param>
    Sub AlertInfo(message As String) Implements IManagerReportPreviewExternal.AlertInfo
        ' Lets the page script show an information box owned by this form.
        Alert.Info(Me, message)
    End Sub

    ''' <summary>
    ''' Сохраняет изображения подпси во временную папку
    ''' </summary>
    '''<param name="content">Контент с изображениями-подписями</param>
    ''' <param name="imagesPath">Путь временной папки с изображениями</param>
    ''' <param name="imageSize">Размер изображения</param>
    ''' <remarks></remarks>
    Private Sub SaveImages(content As String, imagesPath As String, Optional ByRef imageSize As Size = Nothing)
        ' Writes the signature image used by the Word export into imagesPath and reports its
        ' scaled size through imageSize; errors are only logged, which leaves the size at its
        ' default.
        Try
            ' The list holds one tag, manager_sign.png; the shape tags built in
            ' ReplacehtmlTagsToWordTags refer to the same file name.
            Dim signTags As List(Of String) = New List(Of String)() From {"manager_sign.png"}

            ' The signature is scaled proportionally to fit a 110 by 110 box, and
            ' GeneratorUtil.ProportionalScaleImage returns the resulting size.
            Dim mapImageWidth As Integer = 110
            Dim mapImageHeight As Integer = 110
            Dim managerProcedure As ManagerProcedureDS.ManagerProcedureRow = BO.ManagerProcedureBO.GetByManProcId(procedureId).ManagerProcedure(0)

            Dim signImage As Image = Nothing

            For Each tag As String In signTags
                ' The image is saved only if the content has an img tag whose data-src equals the
                ' tag name, so a report without the signature placeholder writes no file.
                Dim regexTemplate As String = "<img data-src='" & tag & "'(.*?) />"
                Dim signRegex As Regex = New Regex(regexTemplate)

                If signRegex.Match(content).Success Then
                    If tag = "manager_sign.png" Then
                        Dim managerDS As ManagerDS.ManagerRow = BO.ManagerBO.GetById(managerProcedure.manager_id).Manager(0)
                        If Not managerDS.Issign_imageNull Then
                            ' A null sign_image leaves signImage as Nothing, and then nothing is
                            ' saved.
                            signImage = Image.FromStream(New MemoryStream(managerDS.sign_image))
                        End If
                    End If

                    If Not IsNothing(signImage) Then
                        Dim fileName As String = Path.Combine(imagesPath, tag)

                        If Not IsNothing(imageSize) Then
                            imageSize = GeneratorUtil.ProportionalScaleImage(signImage, mapImageWidth, mapImageHeight, 0.0)
                        End If

                        ' Saved as PNG at imagesPath\manager_sign.png, the file the VML shape
                        ' points to.
                        signImage.Save(fileName, ImageFormat.Png)

                    End If

                End If
            Next

        Catch ex As Exception
            log.ErrorFormat("Ошибка при сохранении изображений во временную папку: {0}", ex)

        End Try

    End Sub

    ''' <summary>
    ''' Убираем переносы строки и пробелы
    ''' </summary>
    ''' <param name="content"></param>
    ''' <returns></returns>
    Private Function RemoveSpaces(content As String) As String
        ' Line breaks are turned into spaces because the regexes below use '.', which does not
        ' match a newline even with RegexOptions.Multiline; without this, a signature div spread
        ' over several lines would not be found.
        Return content.Replace(vbCrLf, " ").Trim()
    End Function

    ''' <summary>
    ''' Заменяет html-тэг div на вордовский тэг v:shape
    ''' </summary>
    ''' <param name="content">Содержимое отчёта</param>
    ''' <param name="filePath">Путь к сохраняемому файлу отчёта</param>
    ''' <param name="imagesPath">Путь к папке с изображениями</param>
    ''' <param name="imageSize">Размер изображения</param>
    ''' <param name="removeTitle">Необходимо удалять содержимое вставки изображений в word-код (когда в браузере)</param>
    ''' <returns>Ворд-версия html-кода отчёта</returns>
    ''' <remarks></remarks>
    Private Function ReplacehtmlTagsToWordTags(content As String, filePath As String, imagesPath As String, imageSize As Size, Optional removeTitle As Boolean = False) As String

        ' Works on the flattened copy of the content: each signature container div and each
        ' signature img placeholder is replaced by a VML shape from
        ' GeneratorUtil.CreateShapeTagById. On an error it is logged and the HTML rewritten so far
        ' is returned.
        Dim html = RemoveSpaces(content)
        Dim signDivTags As List(Of String)
        Dim imgTagsToRepalce As String

        Try
            signDivTags = New List(Of String)() From {"manager_sign.png"}

            For Each tag As String In signDivTags

                If tag = "manager_sign.png" Then
                    ' The lazy group ends at the first "</div>" after the container start, so the
                    ' container must not hold a nested div.
                    Dim divRegex As Regex = New Regex("(<div class=""manager-sign-img-container"")(.*?)(</div>)", RegexOptions.IgnoreCase Or RegexOptions.Multiline)

                    If divRegex.IsMatch(html) Then
                        For Each match As Match In divRegex.Matches(html)
                            Dim regex1 As Regex = New Regex("(?<=(<div\sclass=)(.*?)(left:\s))(.*?)(?=;)", RegexOptions.IgnoreCase Or RegexOptions.Multiline)
                            ' The shape gets the scaled signature size, the list count ("1") as
                            ' its id and the images folder filePath & "_files", which matches the
                            ' folder GetHtmlString created.
                            Dim matchV3 As String = GeneratorUtil.CreateShapeTagById(tag, imageSize.Width, imageSize.Height, CStr(signDivTags.Count), filePath & "_files")

                            ' With removeTitle the o:title attribute is stripped from the shape;
                            ' GetHtmlString calls this method without the flag, so the title is
                            ' kept there.
                            If removeTitle Then
                                Dim titleAttributeRegexExpr As String = "o:title=""(.*?)"""
                                Dim regex_changed As Regex = New Regex(titleAttributeRegexExpr)
                                matchV3 = regex_changed.Replace(matchV3, String.Empty)
                            End If

                            ' String.Replace swaps every identical copy of the matched div at
                            ' once.
                            html = html.Replace(match.Value, matchV3)
                        Next
                    End If

                    ' The img placeholder pattern is the same one SaveImages uses to decide
                    ' whether to save the image.
                    imgTagsToRepalce = "<img data-src='" & tag & "'(.*?) />"
                    Dim regex2 As Regex = New Regex(imgTagsToRepalce)

                    If regex2.Match(content).Success Then
                        ' The shape is preceded by a line break, and Regex.Replace puts it in
                        ' place of every img placeholder.
                        Dim stringToInsert As String = "<br/>" & GeneratorUtil.CreateShapeTagById(tag, imageSize.Width, imageSize.Height, CStr(signDivTags.Count), filePath & "_files")

                        If removeTitle Then
                            Dim titleAttributeRegexExpr As String = "o:title=""(.*?)"""
                            Dim regex_changed As Regex = New Regex(titleAttributeRegexExpr)
                            stringToInsert = regex_changed.Replace(stringToInsert, String.Empty)
                        End If

                        html = Regex.Replace(html, imgTagsToRepalce, stringToInsert)
                    End If
                End If
            Next

        Catch ex As Exception
            log.ErrorFormat("Ошибка при замене html-тэгов на word-тэги: {0}", ex)

        End Try

        Return html

    End Function

End Class
End Namespace
