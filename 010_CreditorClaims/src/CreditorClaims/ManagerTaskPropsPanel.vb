' Acts as the script host for an HTML task-properties page shown in an embedded web browser. The
' constructor caches the ids of one manager procedure, its manager, its procedure type and its
' debtor, and most public methods the page calls through window.external read or write data for
' that procedure. The calls fall into a few groups: JSON getters that feed the page, writers that
' create outgoing-mail rows or update the manager's details, task actions that resolve, skip or
' publish a task and then refresh the task list, and printing actions that write HTML to temporary
' files and hand them to Word. Printing runs on the shared bw BackgroundWorker while the calling
' method pumps messages, so the page's call returns only after the document is produced.
Imports System.IO
Imports System.Web.Script.Serialization
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Common.CS
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.WebForms.Interfaces
Imports GALRIRIX.GARTARO.WebForms.WebHelpers
Imports GALRIRIX.GARTARO.Model.Mail
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Reports
Imports GALRIRIX.GARTARO.WebForms.Helpers
Imports GALRIRIX.GARTARO.Model.Base
Imports GALRIRIX.GARTARO.PDF.Utils
Imports GALRIRIX.GARTARO.Reports.BO
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.Text
Imports System.Text.RegularExpressions
Imports GALRIRIX.PrintEnvelope
Imports GALRIRIX.PrintEnvelopeAPI
Imports GARTARO.Robot
Imports GARTARO.Domain
Imports Common = GALRIRIX.GARTARO.Common
Imports Analytics = GALRIRIX.GARTARO.Analytics
Imports BO = GALRIRIX.GARTARO.Data.BO
Imports Model = GALRIRIX.GARTARO.Model

Namespace CreditorClaims
<ComVisible(True)>
Partial Public Class ManagerTaskPropsPanel
    Implements IManagerTaskPropsExternal

    ''' <summary>
    ''' Массив строк в json представлении, содержащие id которых надо пометить как выделенные
    ''' </summary>
    ''' <remarks></remarks>
    Public Items As String()

    ''' <summary>
    ''' Свойства задачи
    ''' </summary>
    ''' <remarks></remarks>
    Public TaskProps As String = Nothing

    ''' <summary>
    ''' текст сообщения в ЕФРСБ
    ''' </summary>
    ''' <remarks></remarks>
    Public EfirMessageText As String = Nothing

#Region " Фабрики "
    ''' <summary>
    ''' Debtor display name, fetched once in the constructor. PrintBank, bw_DoWork and
    ''' BuildRequestPackage put it into file names after FolderPathHelper.ReplaceInvalidChars
    ''' replaces invalid path characters with underscores.
    ''' </summary>
    Private mDeptorName As String

    ''' <summary>
    ''' Id процедуры менеджера
    ''' </summary>
    Private mProcedureIDForEFRSB As Guid

    ''' <summary>
    ''' Id должника
    ''' </summary>
    Private mDeptorIDForEFRSB As Guid

    ''' <summary>
    ''' Id менеджера для процедуры
    ''' </summary>
    Private mManagerIDForEFRSB As Guid

    ''' <summary>
    ''' Id типа процедуры менеджера
    ''' </summary>
    Private mProcedureTypeIDForEFRSB As Guid

    ''' <summary>
    ''' Индекс фабрики
    ''' </summary>
    Private mIndex As Integer

    ''' <summary>
    ''' Passed unchanged into the view content built by BuildViewContent. Being ReadOnly with an
    ''' initializer of False, it keeps that value unless a constructor assigns it, and the
    ''' constructor here does not.
    ''' </summary>
    Private ReadOnly isPublishBanksByDefault As Boolean = False

#End Region

    Private Const AnalyticsCategory As String = "ДПМ"

    ''' <summary>
    ''' One logger serves the whole class. LogError and LogDebug forward page messages to it, and
    ''' the Catch blocks around analytics calls write here instead of rethrowing.
    ''' </summary>
    Private ReadOnly log As log4net.ILog = log4net.LogManager.GetLogger(GetType(ManagerTaskPropsPanel))

    ''' <summary>
    ''' Конструктор
    ''' </summary>
    ''' <param name="deptorID"></param>
    ''' <param name="manProcId"></param>
    Public Sub New(ByVal deptorID As Guid, ByVal manProcId As Guid)
        ' Every cached id below comes from the procedure row for manProcId. ManagerProcedure(0)
        ' throws when no row exists, so the panel cannot be built for an unknown procedure.
        mProcedureIDForEFRSB = manProcId

        ' Получим менеджера и процедуру
        Dim manProcRow = ManagerProcedureBO.GetByManProcId(mProcedureIDForEFRSB).ManagerProcedure(0)
        ' procedure_id holds the procedure type. BuildReportString compares it with known types,
        ' and PrintEnvelopes passes it when filling sender addresses.
        mManagerIDForEFRSB = manProcRow.manager_id
        mProcedureTypeIDForEFRSB = manProcRow.procedure_id

        mDeptorIDForEFRSB = deptorID

        ' Fetched once, so file names keep using this name even if the debtor record changes while
        ' the panel is open.
        mDeptorName = DeptorBO.GetDeptorName(deptorID, Nothing, Nothing)

        ' mIndex starts at 0 and is passed unchanged into BuildBankContent.
        mIndex = 0

        ' Этот вызов является обязательным для конструктора форм дизайнера.
        InitializeComponent()

        ' Setting the panel as ObjectForScripting lets page script call its public members through
        ' window.external. This needs the ComVisible attribute on the class, and it must happen
        ' before AppLoad navigates to the page.
        Me.wbTaskProps.ObjectForScripting = Me

        ' Turning off drop keeps a file dropped onto the control from replacing the task page.
        ' Script errors are left visible rather than suppressed.
        Me.wbTaskProps.AllowWebBrowserDrop = False
        Me.wbTaskProps.ScriptErrorsSuppressed = False

        'отключаем контекстное меню
        Me.wbTaskProps.IsWebBrowserContextMenuEnabled = False
    End Sub


#Region " IManagerTaskProps Members "

#Region " Фабрики "

    ''' <summary>
    ''' Получить список СРО в json формате
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetSroJson() As String Implements IManagerTaskPropsExternal.GetSroJson

        ' Each list entry is treated as a string-keyed dictionary with an stitle key. An entry
        ' without that key makes the indexer throw and fails the whole call.
        Dim list = Analytics.API.ContactAPI.Instance.GetSROList()

        For Each obj As IDictionary(Of String, Object) In list
            ' Replace is case-sensitive by default and shortens the full legal-form phrase inside
            ' the short title. For example, "Некоммерческое Партнёрство Альфа" becomes "НП Альфа".
            ' Titles without the phrase pass through unchanged, and a null or empty result leaves
            ' the original value in place.
            Dim replaceString = Replace(CStr(obj("stitle")), "Некоммерческое Партнёрство", "НП")
            If Not String.IsNullOrEmpty(replaceString) Then
                obj("stitle") = replaceString
            End If
        Next

        ' The dictionaries are serialized back as they were, so the page gets the same structure
        ' ContactAPI returned, with only stitle altered.
        Dim js As New JavaScriptSerializer()

        Return js.Serialize(list)
    End Function

    ''' <summary>
    ''' Получить сокращенное наименование организации в родительном падеже
    ''' </summary>
    ''' <param name="sroName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetSroNameToPadezh(ByVal sroName As String) As String Implements IManagerTaskPropsExternal.GetSroNameToPadezh
        ' Every part that gets declined uses the genitive case.
        Dim pad As Common.Padezh = Common.Padezh.padRod

        Dim value As String = String.Empty

        ' Only names starting with Ассоциация or Союз are declined, and any other name is returned
        ' as given. When such a name contains quotes, only the text before the first quote is
        ' declined and the rest is appended unchanged. For 'Союз "Альфа"', 'Союз ' goes through
        ' GetTextToPadezh and '"Альфа"' is kept. A straight quote wins over «. A name containing »
        ' but neither " nor « passes the outer test but neither inner test, so an empty string is
        ' returned.
        If sroName.StartsWith("Ассоциация") OrElse sroName.StartsWith("Союз") Then
            If sroName.IndexOf(""""c) > -1 OrElse sroName.IndexOf("«") > -1 OrElse sroName.IndexOf("»") > -1 Then
                If sroName.IndexOf(""""c) > -1 Then

                    value = StringUtils.GetTextToPadezh(sroName.Substring(0, sroName.IndexOf(""""c)), pad)
                    value += sroName.Substring(sroName.IndexOf(""""c))

                ElseIf sroName.IndexOf("«") > -1 Then

                    value = StringUtils.GetTextToPadezh(sroName.Substring(0, sroName.IndexOf("«")), pad)
                    value += sroName.Substring(sroName.IndexOf("«"))

                End If
            Else
                value = StringUtils.GetTextToPadezh(sroName, pad)
            End If
        Else
            value = sroName
        End If

        Return value
    End Function

    ''' <summary>
    ''' Текущая дата
    ''' </summary>
    ''' <remarks></remarks>
    Public Function GetDateTimeNow() As String Implements IManagerTaskPropsExternal.GetDateTimeNow
        ' Uses the current culture's short date pattern, so the page sees the day and month order
        ' configured on the machine.
        Return DateTime.Now.ToShortDateString()
    End Function


    ''' <summary>
    ''' Установка даты принятия заявления
    ''' </summary>
    ''' <param name="date"></param>
    ''' <remarks></remarks>
    Public Sub SaveDateAcceptanceApp(ByVal [date] As String) Implements IManagerTaskPropsExternal.SaveDateAcceptanceApp
        ' The procedure row is reloaded rather than cached, so the update applies to current data.
        ' DBCommon.SetDbValue converts the incoming string as a date, and then the whole dataset
        ' is saved.
        Dim ds As ManagerProcedureDS = BO.ManagerProcedureBO.GetByManProcId(mProcedureIDForEFRSB)
        DBCommon.SetDbValue(ds.ManagerProcedure(0), "declaration_date", [date], DBCommon.DBTypeEnum.vbDate)
        BO.ManagerProcedureBO.Update(ds, Nothing)
    End Sub

    ''' <summary>
    ''' открыть копию документа
    ''' </summary>
    Public Sub OpenProcedureDocCopy() Implements IManagerTaskPropsExternal.OpenProcedureDocCopy

        Dim ds = BO.ManagerProcedureBO.GetByManProcId(mProcedureIDForEFRSB).ManagerProcedure(0)
        ' Nothing happens without a procedure start date, because both the fallback lookup and the
        ' warning text need it.
        If Not ds.Isprocedure_startNull Then
            Dim startDate = ds.procedure_start
            Dim manprocId = ds.manproc_id


            Dim doc As CourtDocInfo = Nothing

            ' A court document linked through open_proc_court_doc_id is preferred. The search by
            ' start date and procedure is used only when no document is linked or the linked id
            ' yields nothing.
            If Not ds.Isopen_proc_court_doc_idNull Then
                doc = CourtDocumentsBO.GetCourtDocumentsInfoById(ds.open_proc_court_doc_id)
            End If

            If IsNothing(doc) Then
                doc = CourtDocumentsBO.GetCourtDocByDateAndManProcId(startDate, manprocId)
            End If

            ' A record whose file is no longer on disk is treated like a missing record. Otherwise
            ' Process.Start opens the file with the program associated with its extension.
            If doc Is Nothing OrElse Not File.Exists(doc.FilePath) Then
                Common.Alert.Warning(Me, "Файл определения суда о введении процедуры на дату " & startDate.ToShortDateString() & " не найден диске.")
            Else
                Process.Start(doc.FilePath)
            End If
        End If
    End Sub
#End Region

#Region " Отладка "
    Private Sub AppLoad(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Navigation waits for Load, after the constructor has set ObjectForScripting, so the page
        ' can call back into the panel as soon as its scripts run.
        wbTaskProps.Navigate(PathHelper.ManagerTaskPropsHtmlPath)
    End Sub

    Public Sub LogError(ByVal log_message As String) Implements IManagerTaskPropsExternal.LogError
        ' The page text is passed as a format argument, not as the format string, so braces in the
        ' message cannot break formatting.
        log.ErrorFormat("{0}", log_message)
    End Sub

    Public Sub LogDebug(ByVal log_message As String) Implements IManagerTaskPropsExternal.LogDebug
        log.DebugFormat("{0}", log_message)
    End Sub
#End Region

#Region " Общие действия "
    ''' <summary>
    ''' Обновить задачи для менеджера
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub DoUpdateManagerTasks() Implements IManagerTaskPropsExternal.DoUpdateManagerTasks
        ' Asks the main form to reload the manager task list with an empty string. The task
        ' actions further down pass the page's fullName instead.
        GARTAROState.MainForm.RefreshManagerTaskList("")
    End Sub

    ''' <summary>
    ''' Добавить запросы в банк
    ''' </summary>
    ''' <param name="jsonText">передаем в качестве данных json строку</param>
    ''' <remarks></remarks>
    Public Sub AddBankToMailOut(ByVal jsonText As String) Implements IManagerTaskPropsExternal.AddBankToMailOut
        ' Expects a JSON array of objects keyed наименованиеБанка, краткоеНаименованиеБанка, адрес
        ' and номерИсходящего. Each object becomes one outgoing-mail row through AddBank.
        ' Afterwards the panel closes and the main window shows the outgoing-mail list.
        Try
            Dim manprocId = mProcedureIDForEFRSB

            Dim serializer As New JavaScriptSerializer()

            ' For a JSON array, DeserializeObject yields an object array of dictionaries. Any
            ' other shape fails the conversion, and the outer Catch rethrows it with the original
            ' as the inner exception.
            Dim json As Object() = serializer.DeserializeObject(jsonText)

            Dim selectedMailOutNumbers As String() = New String() {}
            For Each item As IDictionary(Of String, Object) In json
                Dim nameBank As String = String.Empty
                Dim nameShortBank As String = String.Empty
                Dim addressBank As String = String.Empty
                Dim numberOutgoing As String = String.Empty


                Try
                    nameBank = CType(item("наименованиеБанка"), String)
                    ' An empty short name falls back to the full name, so the sender column is
                    ' filled whenever a full name is present.
                    If Not String.IsNullOrEmpty(CType(item("краткоеНаименованиеБанка"), String)) Then
                        nameShortBank = CType(item("краткоеНаименованиеБанка"), String)
                    Else
                        nameShortBank = CType(item("наименованиеБанка"), String)
                    End If

                    addressBank = CType(item("адрес"), String)
                    numberOutgoing = CType(item("номерИсходящего"), String)
                Catch ex As Exception
                    ' Read failures are only logged. Fields read before the failure keep their
                    ' values, the rest stay empty, and a row is still created for the item.
                    log.Error("Ошибка при получении данных о запросах в банк")
                End Try

                ' Добавим в массив
                Array.Resize(selectedMailOutNumbers, selectedMailOutNumbers.Length + 1)
                ' This read is outside the inner Try. An item without номерИсходящего therefore
                ' throws KeyNotFoundException and aborts the loop, while rows already created for
                ' earlier items stay saved.
                selectedMailOutNumbers(selectedMailOutNumbers.Length - 1) = CType(item("номерИсходящего"), String)

                ' Every item is passed the business process 'Запрос в банк', so AddBank gives each
                ' row request type 3.
                AddBank(nameBank, nameShortBank, addressBank, "Запрос в банк", DateTime.Now(), numberOutgoing, manprocId)
            Next

            ' The panel is closed first, so the outgoing-mail section can take its place.
            GARTAROBaseController.Instance.DoCommand("ServiceCloseManagerTaskPropsPanel")

            ' Если Manger Proc другая запускаем
            If manprocId <> DirectCast(GARTAROBaseController.Instance, MainMenuController).GARTAROState.ManProcId Then
                ' The main window is switched only when it shows a different procedure, so the new
                ' rows appear under the procedure they were created for.
                DirectCast(GARTAROBaseController.Instance, MainMenuController).SwitchManagerProcedure(mManagerIDForEFRSB, mDeptorIDForEFRSB, mProcedureTypeIDForEFRSB)
            End If

            ' The order matters: open the mail section, then its outgoing subsection, then set
            ' CurrentSection before Refresh. This makes the refreshed view the outgoing list that
            ' holds the new rows.
            GARTAROBaseController.Instance.DoCommand("MailSection")
            GARTAROBaseController.Instance.DoCommand("MailOutSection")

            GARTAROState.CurrentSection = "MailOutSection"
            GARTAROBaseController.Instance.DoCommand("Refresh")
        Catch ex As Exception
            Throw New Exception("Ошибка при получении номера исходящего", ex)
        End Try
    End Sub

    Private Sub AddBank(ByVal nameBank As String, _
                        ByVal shortNameBank As String, _
                        ByVal addressBank As String, _
                        ByVal businessProcess As String, _
                        ByVal sendDate As DateTime, _
                        ByVal mailNumberOutgoing As String, _
                        ByVal manproc_id As Guid)
        Try
            ' Only the business process text 'Запрос в банк' maps to request type 3, and any other
            ' text leaves 0.
            Dim includeInLetter As Integer = 0
            Select Case businessProcess
                Case "Запрос в банк"
                    includeInLetter = 3
            End Select

            Dim ds As New MailOutDS()

            ' Each bank request gets its own dataset and is created separately. A failure on one
            ' bank therefore leaves the earlier banks' rows saved.
            Dim newEl = MailOutBO.NewMailOutRow(ds)
            DBCommon.SetDbValue(newEl, "manproc_id", Util.FormatGuid(manproc_id), DBCommon.DBTypeEnum.time_stamp)
            DBCommon.SetDbValue(newEl, "is_list", False, DBCommon.DBTypeEnum.vbBoolean)
            ' Only the date part of sendDate is stored. receipt_date starts empty and is_list is
            ' False.
            DBCommon.SetDbValue(newEl, "send_date", Util.GetDate(sendDate.Date), DBCommon.DBTypeEnum.vbDate)
            DBCommon.SetDbValue(newEl, "mail_number", IIf(Not String.IsNullOrEmpty(mailNumberOutgoing), mailNumberOutgoing, String.Empty), DBCommon.DBTypeEnum.vbString)
            DBCommon.SetDbValue(newEl, "receipt_date", String.Empty, DBCommon.DBTypeEnum.vbString)
            DBCommon.SetDbValue(newEl, "sender", IIf(Not String.IsNullOrEmpty(shortNameBank), shortNameBank, String.Empty), DBCommon.DBTypeEnum.vbString)
            DBCommon.SetDbValue(newEl, "sender_address", IIf(Not String.IsNullOrEmpty(addressBank), addressBank, String.Empty), DBCommon.DBTypeEnum.vbString)
            ' The document name joins the business process and the full bank name: 'Запрос в банк'
            ' and 'Банк Альфа' give 'Запрос в банк Банк Альфа'. The short name goes into sender.
            DBCommon.SetDbValue(newEl, "document_name", IIf(Not String.IsNullOrEmpty(businessProcess), String.Format("{0} {1}", businessProcess, nameBank), "Запрос в банк"), DBCommon.DBTypeEnum.vbString)
            DBCommon.SetDbValue(newEl, "type_request", IIf(includeInLetter > 0, includeInLetter, String.Empty), DBCommon.DBTypeEnum.vbInteger)

            ds.MailOut.AddMailOutRow(newEl)
            MailOutBO.Create(ds)
        Catch ex As Exception
            ' Any failure is wrapped with a message and the original exception, and
            ' AddBankToMailOut then wraps it once more.
            Throw New Exception("Произошла ошибка при создании исходящего запроса в банк", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Получения маски исходящих
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetMaskMailOut() As String Implements IManagerTaskPropsExternal.GetMaskMailOut
        Try
            Dim ds As ManagerProcedureDS = BO.ManagerProcedureBO.GetByManProcId(mProcedureIDForEFRSB)
            Dim dr As ManagerProcedureDS.ManagerProcedureRow = ds.ManagerProcedure(0)
            ' A null mask, or one made only of spaces, yields an empty string; otherwise the
            ' stored mask is returned untrimmed. BuildViewContent applies the same rule.
            If dr.Ismask_mail_outNull OrElse String.IsNullOrEmpty(dr.mask_mail_out.Trim) Then
                Return String.Empty
            End If
            Return dr.mask_mail_out
        Catch ex As Exception
            Throw New Exception("Ошибка при получении маски исходящих")
        End Try
    End Function

    ''' <summary>
    ''' 1. создаем пакет исходящих
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub PrintBank(ByVal html As String) Implements IManagerTaskPropsExternal.PrintBank
        ' The UtcNow.Ticks suffix makes each temporary file name distinct between calls.
        Dim docTitleBody = "Пакет_запросов_в_банк_для_" & FolderPathHelper.ReplaceInvalidChars(mDeptorName, "_"c) & "_" & DateTime.UtcNow.Ticks.ToString()
        Dim tempFile = Path.Combine(Path.GetTempPath(), String.Format("{0}.html", docTitleBody))

        ' 2. создаем и открываем html документ
        Using outputFile As New StreamWriter(tempFile, False, Encoding.UTF8)
            outputFile.Write(html)
        End Using
        ' 3. конвертируем в Word

        ComBO.PrintHtmlWordDocument(tempFile, Nothing, False)

        Try
            ' Statistics are sent only after printing has been started, and a failure is only
            ' logged, so analytics cannot stop the print.
            Analytics.GoogleAnalytics.Instance().SendAction("Печать пакета запросов в банк", "ДПМ", docTitleBody)
        Catch ex As Exception
            log.ErrorFormat("Ошибка при отправке статистики: {0}", ex)
        End Try
    End Sub

    Public Sub PrintRequestArgs(ByVal jsonText As String, ByVal selectedNumbersJson As String) Implements IManagerTaskPropsExternal.PrintRequestArgs
        Try
            ' jsonText is expected to be a JSON string array. Its items are joined with trailing
            ' underscores to form the analytics label: ["ИФНС","ГИБДД"] gives "ИФНС_ГИБДД_".
            Dim data = New JavaScriptSerializer().Deserialize(Of String())(jsonText)

            If data IsNot Nothing And data.Length > 0 Then

                Dim sb = New StringBuilder()

                For Each item In data
                    sb.AppendFormat("{0}_", item)
                Next

                Try
                    Analytics.GoogleAnalytics.Instance().SendAction("Печать пакета запросов", "ДПМ", sb.ToString())
                Catch ex As Exception
                    log.ErrorFormat("Ошибка при отправке статистики: {0}", ex)
                End Try
            End If
        Catch ex As Exception
        Finally
            ' Because this runs in Finally, the package is printed even when jsonText is not a JSON
            ' string array or the analytics call throws.
            PrintRequest(selectedNumbersJson)
        End Try
    End Sub

    ''' <summary>
    ''' 2. Открытие пакета запросов 
    '''   а. Генерация пакета запросов как html
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub PrintRequest(ByVal selectedNumbersJson As String) Implements IManagerTaskPropsExternal.PrintRequest
        ' Each call creates a new worker and stores it in the shared bw field, replacing any
        ' earlier one. bw_DoWork writes the argument to HTML and prints it, and
        ' bw_RunWorkerCompleted closes the progress window and re-enables the panel.
        bw = New BackgroundWorker
        bw.WorkerSupportsCancellation = True
        AddHandler bw.DoWork, AddressOf bw_DoWork
        AddHandler bw.RunWorkerCompleted, AddressOf bw_RunWorkerCompleted 'Вызывается, когда будет результат

        If bw.IsBusy = False Then
            ' The progress window is started on the UI thread before the worker runs. bw_DoWork
            ' then updates its message from the worker thread.
            Progress.Start(Me, "Печать запросов", "Формируем название файла", True)
            bw.RunWorkerAsync(selectedNumbersJson)
        End If
        ' Pumping messages until the worker finishes keeps the window and the progress dialog
        ' painting. Meanwhile the page's call to PrintRequest does not return until printing is
        ' done.
        Do While bw.IsBusy = True
            Application.DoEvents()
        Loop
    End Sub

    ''' <summary>
    ''' Открыть карточку дела на федресурс
    ''' </summary>
    ''' <param name="idAsString"></param>
    ''' <remarks></remarks>
    Public Sub OpenFedresursMessageLink(ByVal idAsString As String) Implements IManagerTaskPropsExternal.OpenFedresursMessageLink
        ' idAsString is inserted into the query string without encoding, so the page must pass an
        ' id that is valid there as is.
        Process.Start(String.Format("{0}/MessageWindow.aspx?ID={1}", Common.Settings.Instance.FedresursLink, idAsString))
    End Sub

    Private Sub bw_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        ' Runs after bw_DoWork, which catches its own exceptions. It only closes the progress
        ' window and undoes the disabling done at the start of the work.
        Progress.CloseP()
        Me.Enabled = True
    End Sub

    ''' <summary>
    ''' Последний номер исходящего, количество исходящих и количество исходящих за год
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetLastMailOutNumber() As String Implements IManagerTaskPropsExternal.GetLastMailOutNumber
        Try
            Dim manprocId = mProcedureIDForEFRSB
            Dim timeProvider As GALRIRIX.Common.ITimeProvider = New GALRIRIX.Common.SimpleTimeProvider()
            ' The last used number is derived from the next free one, so a next number of 15 gives
            ' 14. The page receives a JSON array such as [14,20,5]: the last number, the total
            ' count, and the count for the year given by SimpleTimeProvider.
            Dim lastNumber As Long = MailOutBO.GetNextMailNumberSimply(manprocId) - 1
            Dim countMail As Long = MailOutBO.GetCountMail(manprocId)
            Dim countMailInYear As Long = MailOutBO.GetCountMailInYear(manprocId, timeProvider)
            Return New JavaScriptSerializer().Serialize(New Long() {lastNumber, countMail, countMailInYear})
        Catch ex As Exception
            Throw New Exception("Ошибка при получении последнего номера исходящего")
        End Try
    End Function

    ''' <summary>
    ''' Добавить исходящие при пакетной генерации запросов
    ''' </summary>
    ''' <param name="jsonText">передаем в качестве данных json строку</param>
    ''' <remarks></remarks>
    Public Sub AddToMailOut(ByVal jsonText As String) Implements IManagerTaskPropsExternal.AddToMailOut
        ' Expects a JSON array of objects with senderName, shortSenderName, address, mailOutNumber
        ' and title. Each item becomes one outgoing request row through AddRequest. The window is
        ' then switched and refreshed in the same order as AddBankToMailOut.
        Try
            Dim manprocId = mProcedureIDForEFRSB

            Me.Cursor = Cursors.WaitCursor

            Dim json As Object() = New JavaScriptSerializer().DeserializeObject(jsonText)

            Dim selectedMailOutNumbers As String() = New String() {}
            For Each item As IDictionary(Of String, Object) In json
                Dim senderName As String = String.Empty
                Dim address As String = String.Empty
                Dim mailOutNumber As String = String.Empty
                Dim title As String = String.Empty

                ' Read errors here are swallowed without logging. An item missing a key keeps the
                ' values read before it and leaves the later ones empty, and its row is still
                ' created.
                Try
                    senderName = CType(item("senderName"), String)
                    ' A name over 145 characters is replaced by the short name when the short name
                    ' fits in 145. A 160-character name with a 60-character short name stores the
                    ' short one; if both are longer, the long name stays. AndAlso means
                    ' shortSenderName is read only for long names.
                    If senderName.Length > 145 AndAlso CType(item("shortSenderName"), String).Length <= 145 Then
                        senderName = CType(item("shortSenderName"), String)
                    End If
                    address = CType(item("address"), String)
                    mailOutNumber = CType(item("mailOutNumber"), String)
                    title = CType(item("title"), String)
                Catch ex As Exception
                End Try

                ' Добавим в массив
                Array.Resize(selectedMailOutNumbers, selectedMailOutNumbers.Length + 1)
                ' This read is outside the inner Try, so an item without mailOutNumber throws and
                ' aborts the batch through the outer Catch. Rows already created stay saved.
                selectedMailOutNumbers(selectedMailOutNumbers.Length - 1) = CType(item("mailOutNumber"), String)

                ' DateTime.Now is read for each item, and AddRequest keeps only its date part.
                AddRequest(senderName, address, title, DateTime.Now, mailOutNumber, manprocId)
            Next

            ' The default cursor is restored around closing the panel and again at the end. The
            ' Catch restores it too, so a failure does not leave the wait cursor behind.
            Me.Cursor = Cursors.Default
            GARTAROBaseController.Instance.DoCommand("ServiceCloseManagerTaskPropsPanel")
            Me.Cursor = Cursors.WaitCursor

            ' Если Manger Proc другая запускаем
            If manprocId <> DirectCast(GARTAROBaseController.Instance, MainMenuController).GARTAROState.ManProcId Then
                DirectCast(GARTAROBaseController.Instance, MainMenuController).SwitchManagerProcedure(mManagerIDForEFRSB, mDeptorIDForEFRSB, mProcedureTypeIDForEFRSB)
            End If

            GARTAROBaseController.Instance.DoCommand("MailSection")
            GARTAROBaseController.Instance.DoCommand("MailOutSection")

            GARTAROState.CurrentSection = "MailOutSection"
            GARTAROBaseController.Instance.DoCommand("Refresh")
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            ' Only the message text is logged; the full exception is rethrown as the inner
            ' exception of a new one.
            log.ErrorFormat("Ошибка при добавлении записей об исходящих при пакетной генерации запросов {0}", ex.Message)
            Throw New Exception("Ошибка при добавлении записей об исходящих при пакетной генерации запросов ", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Выделить в таблице исходящие с указанными номерами
    ''' </summary>
    ''' <param name="mailNumbers"></param>
    ''' <remarks></remarks>
    Private Sub SelectMailOutRows(ByVal mailNumbers As Object())
        ' Works on the grid of the current content view, so it is meaningful only once the
        ' outgoing-mail section is shown. The previous selection is always cleared first.
        Dim grid As Xceed.Grid.GridControl = GARTAROState.ContentView.ContentViewState.GridControl.Grid
        grid.SelectedRows.Clear()

        For Each number As Object In mailNumbers
            Dim _mailNo As String = CStr(number)
            ' Numbers are compared as strings against the _mail_no cell. Only the first matching
            ' row is selected for each number, and numbers without a row are skipped.
            Dim row As Xceed.Grid.DataRow = grid.DataRows.Cast(Of Xceed.Grid.DataRow)().FirstOrDefault(Function(r) r.Cells("_mail_no").Value.ToString() = _mailNo)
            If row IsNot Nothing Then
                grid.SelectedRows.Add(row)
            End If
        Next
    End Sub

    Private Sub AddRequest(ByVal senderName As String, _
                           ByVal address As Object, _
                           ByVal title As Object, _
                           ByVal sendDate As DateTime, _
                           ByVal mailNumber As Object, _
                           ByVal manprocId As Guid)
        Dim senderText As String = String.Empty
        Dim addressText As String = String.Empty
        Dim mailNumberText As String = String.Empty
        Dim titleText As String = String.Empty

        ' Each value is turned into text, with Nothing becoming an empty string, so the columns
        ' below receive strings rather than nulls.
        If senderName IsNot Nothing Then
            senderText = senderName.ToString()
        End If
        If address IsNot Nothing Then
            addressText = address.ToString()
        End If
        If mailNumber IsNot Nothing Then
            mailNumberText = mailNumber.ToString()
        End If
        If title IsNot Nothing Then
            titleText = title.ToString()
        End If

        Dim ds As New MailOutDS()
        Dim newEl As MailOutDS.MailOutRow = MailOutBO.NewMailOutRow(ds)
        DBCommon.SetDbValue(newEl, "manproc_id", Util.FormatGuid(manprocId), DBCommon.DBTypeEnum.time_stamp)
        DBCommon.SetDbValue(newEl, "is_list", False, DBCommon.DBTypeEnum.vbBoolean)
        DBCommon.SetDbValue(newEl, "send_date", Util.GetDate(sendDate.Date), DBCommon.DBTypeEnum.vbDate)
        DBCommon.SetDbValue(newEl, "mail_number", mailNumberText, DBCommon.DBTypeEnum.vbString)
        DBCommon.SetDbValue(newEl, "receipt_date", String.Empty, DBCommon.DBTypeEnum.vbString)
        DBCommon.SetDbValue(newEl, "sender", senderText, DBCommon.DBTypeEnum.vbString)
        DBCommon.SetDbValue(newEl, "sender_address", addressText, DBCommon.DBTypeEnum.vbString)

        ' The envelope type comes from settings and is written only when configured. Otherwise the
        ' column keeps whatever NewMailOutRow gave it.
        Dim typeEnvelope As String = Common.Settings.Instance.AMailRegistryTypeEnvelope
        If Not String.IsNullOrEmpty(typeEnvelope) Then
            DBCommon.SetDbValue(newEl, "type_envelope", typeEnvelope, DBCommon.DBTypeEnum.vbString)
        End If

        Dim requestType As Integer = 0
        Dim documentName As String = String.Empty

        ' The exact-case titles Коммерсант and ЕГРЮЛ get their own document names. Every other
        ' title becomes 'Запрос в ' plus the title, which the Select below may still replace.
        If titleText.Equals("Коммерсант") Then
            documentName = "Заявка-договор в " & titleText
        ElseIf titleText.Equals("ЕГРЮЛ") Then
            documentName = "Заявление в " & titleText
        Else
            documentName = "Запрос в " & titleText
        End If

        ' Titles are matched lower-cased to request type codes, and a title not listed, including
        ' an empty one, leaves the code at 0. Some cases also replace the document name.
        ' 'Росреестр' gives code 12 and 'Уведомление в Росреестр'; 'Руководителю' gives 11 and
        ' 'Запрос руководителю должника'.
        Select Case titleText.ToLower()
            Case "ифнс"
                requestType = 1
            Case "гибдд"
                requestType = 2
            Case "фсс"
                requestType = 5
            Case "сфр"
                requestType = 33
                documentName = "Запрос в СФР"
            Case "ссп"
                requestType = 7
            Case "гимс"
                requestType = 8
            Case "гостехнадзор"
                requestType = 9
            Case "росимущество"
                requestType = 10
            Case "руководителю"
                documentName = "Запрос руководителю должника"
                requestType = 11
            Case "росреестр"
                requestType = 12
                documentName = "Уведомление в " & titleText
            Case "должнику"
                documentName = "Запрос должнику"
                requestType = 13
            Case "егрн"
                requestType = 14
            Case "загс"
                requestType = 15
            Case "бти"
                requestType = 16
            Case "роспатент"
                requestType = 17
            Case "ломбард"
                requestType = 18
            Case "службу занятости"
                requestType = 19
            Case "администрацию"
                requestType = 20
            Case "работодателю"
                documentName = "Запрос работодателю"
                requestType = 21
            Case "ростехнадзор"
                requestType = 22
            Case "росавиацию"
                requestType = 23
            Case "бки"
                requestType = 24
            Case "рса"
                requestType = 25
            Case "росгвардию"
                requestType = 26
            Case "увм"
                requestType = 27
            Case "егрюл"
                requestType = 28
            Case "цкки через бки"
                requestType = 31
            Case ""
        End Select

        ' The code is passed as text and written through DBCommon.SetDbValue as an integer column.
        DBCommon.SetDbValue(newEl, "type_request", CStr(requestType), DBCommon.DBTypeEnum.vbInteger)

        ' The listed codes and the exact titles ЕГРЮЛ and Коммерсант are left out of the report;
        ' all others are included with text from BuildReportString. Example: title 'ГИБДД' gives
        ' 'Запрос в ГИБДД', code 2, include_report True and an empty report string, because
        ' BuildReportString has no case for 2.
        If requestType = 5 OrElse requestType = 6 OrElse requestType = 7 OrElse requestType = 12 OrElse requestType = 15 OrElse requestType = 31 OrElse requestType = 33 OrElse titleText.Equals("ЕГРЮЛ") OrElse titleText.Equals("Коммерсант") Then
            DBCommon.SetDbValue(newEl, "include_report", False, DBCommon.DBTypeEnum.vbBoolean)
        Else
            DBCommon.SetDbValue(newEl, "include_report", True, DBCommon.DBTypeEnum.vbBoolean)
            DBCommon.SetDbValue(newEl, "report_string", BuildReportString(requestType, senderText, documentName), DBCommon.DBTypeEnum.vbString)
        End If

        ' The document name is written last because the Select above may have replaced it.
        DBCommon.SetDbValue(newEl, "document_name", documentName, DBCommon.DBTypeEnum.vbString)

        ds.MailOut.AddMailOutRow(newEl)
        ' The row is saved before the log entry is built, so the log describes the stored values.
        MailOutBO.Create(ds)

        Dim logs As New LogsController()
        ' An audit entry described by DescribeMailOutRow is recorded for the current user against
        ' the cached procedure, then saved at once.
        logs.AddLogsToRow(newEl, "Создана запись ", DescribeMailOutRow(newEl), GartaroState.CurrentUser.Id, mProcedureIDForEFRSB)
        logs.SaveLogsToDB(Nothing)
    End Sub

    ''' <summary>
    ''' Описание исходящего для журнала
    ''' </summary>
    ''' <param name="row"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DescribeMailOutRow(ByVal row As MailOutDS.MailOutRow) As String
        ' Reads typed row properties, which throw on DBNull columns. AddRequest sets every column
        ' read here before calling it, including include_report on both branches and report_string
        ' whenever include_report is True. A typical result is 'Номер исх. 12, Запрос в ГИБДД,
        ' получатель ГИБДД, дата отправки' followed by the short date.
        Dim result As String = String.Empty
        result = result & "Номер исх. " & row.mail_number
        result = result & ", " & row.document_name
        result = result & ", получатель " & row.sender
        result = result & ", дата отправки " & row.send_date.ToShortDateString()
        If row.include_report Then
            result &= ", установлен признак отображения в отчёте"
            result = result & ", формулировка для отчёта: """ & row.report_string & """"
        End If
        Return result
    End Function

    ''' <summary>
    ''' Report wording exists only for codes 17, 3, 11 and 13, and every other code returns an empty
    ''' string. The sender name is declined with StringUtils.GetTextToPadezh: accusative for 17 and
    ''' 3, nominative for the general case of 11.
    ''' </summary>
    Private Function BuildReportString(ByVal requestType As Integer, ByVal senderName As String, ByVal documentName As String) As String
        Dim result As String = String.Empty

        Select Case requestType
            Case 17
                result = String.Format("Направлен запрос об имеющихся у должника исключительных правах на результаты интеллектуальной деятельности в {0}", StringUtils.GetTextToPadezh(senderName, Common.Padezh.padVin))
            Case 3
                result = String.Format("Направлен запрос в {0} о наличии денежных средств на счете", StringUtils.GetTextToPadezh(senderName, Common.Padezh.padVin))
            Case 11
                ' For code 11 the wording depends on the cached procedure type. Observation and
                ' BankruptcyNotFound each get a fixed text; any other type gets a sentence ending
                ' with the sender's name.
                If mProcedureTypeIDForEFRSB = DBCommon.GetGuid(DBCommon.ManagerProcedureType.Observation) Then
                    result = "Направлено уведомление органам управления должника об ограничениях и обязанностях должника в ходе наблюдения в соответствии со ст. 64 Федерального закона «О несостоятельности (банкротстве)» от 26.10.2002 г. № 127-ФЗ, а также запрошены сведения об имеющемся имуществе должника."
                ElseIf mProcedureTypeIDForEFRSB = DBCommon.GetGuid(DBCommon.ManagerProcedureType.BankruptcyNotFound) Then
                    result = "Направлен запрос руководителю должника с требованием предоставить сведения об имеющемся имуществе должника и обеспечить передачу бухгалтерской и иной документации должника, печатей, штампов, материальных и иных ценностей конкурсному управляющему на основании абз. 2 п. 2 ст. 126 Федерального закона «О несостоятельности (банкротстве)» от 26.10.2002 г. № 127-ФЗ."
                Else
                    result = String.Format("Направлен запрос об имеющемся имуществе должника руководителю должника {0}", StringUtils.GetTextToPadezh(senderName, Common.Padezh.padIm))
                End If
            Case 13
                ' Code 13 gets wording only for financial recovery; other procedure types leave
                ' the result empty.
                If mProcedureTypeIDForEFRSB = DBCommon.GetGuid(DBCommon.ManagerProcedureType.FinancialRecovery) Then
                    result = "Направлен запрос должнику с требованием предоставить сведения об имеющемся имуществе должника и обеспечить передачу финансовому управляющему всех имеющихся банковских карт, ценных бумаг, товарно-материальных и иных ценностей."
                End If
        End Select

        Return result
    End Function

    Private Function BuildDeptorInfo() As Object
        ' These three builders feed both BuildViewContent and BuildBankContent, so the page's view
        ' data and bank data describe the same debtor, manager and procedure.
        Return DeptorBO.GetDebtorInfo(mDeptorIDForEFRSB)
    End Function
    Private Function BuildManagerInfo() As Object
        Return ManagerBO.GetManagerInfo(mManagerIDForEFRSB)
    End Function

    Private Function BuildManagerProcedureInfo() As Object
        Return ManagerProcedureBO.GetManagerProcedureInfo(mProcedureIDForEFRSB)
    End Function
    Private Function BuildBankContent() As Object
        ' Bundles debtor, manager, procedure, the debtor's accounts and mIndex into the object
        ' that GetBankContent serializes. The accounts result must convert to List(Of Object), or
        ' CType throws.
        Return New Global.CourtRecords.DebtorOperation(Of Object, Object, Object, List(Of Object), Integer)(BuildDeptorInfo(), BuildManagerInfo(), BuildManagerProcedureInfo(), CType(DeptorAccountBO.GetDebtorAccountsInfo(mDeptorIDForEFRSB), List(Of Object)), mIndex)
    End Function

    ''' <summary>
    ''' Версия приложения
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetVersion() As String Implements IManagerTaskPropsExternal.GetVersion
        Return Common.Settings.Instance.PRODUCT_VERSION_FULL
    End Function

    ''' <summary>
    ''' Открыть url в браузере
    ''' </summary>
    ''' <param name="url"></param>
    ''' <remarks></remarks>
    Public Sub OpenUrl(ByVal url As String) Implements IManagerTaskPropsExternal.OpenUrl
        If Not String.IsNullOrEmpty(url) Then
            If url.StartsWith("https://") OrElse url.StartsWith("http://") Then
                Process.Start(url)
            End If
        End If
    End Sub

#End Region

#Region " Задачи "

    ''' <summary>
    ''' Получить свойства задачи
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetTaskProps() As String Implements IManagerTaskPropsExternal.GetTaskProps
        ' TaskProps is set from outside these methods and returned as is. IsPublishEfirm parses
        ' the same string as a JSON object.
        Return TaskProps
    End Function

    ''' <summary>
    ''' Получить текст сообщения в ЕФРСБ
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetEfirMessageText() As String Implements IManagerTaskPropsExternal.GetEfirMessageText
        Return EfirMessageText
    End Function

    ''' <summary>
    ''' Отметить задачу как выполена
    ''' </summary>
    ''' <param name="taskIdAsString">Id задачи</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function OnCompleteTask(ByVal taskIdAsString As String, ByVal fullName As String, ByVal isHavePopulation As Boolean, ByVal selectedNumbersJson As String) As Boolean Implements IManagerTaskPropsExternal.OnCompleteTask
        ' A string that is not a valid GUID throws here, before any statistics or task change.
        Dim taskId As New Guid(taskIdAsString)
        ' Отправка статистики на Google
        Try
            Analytics.GoogleAnalytics.Instance().SendAction("Отметить задачу как выполнена", "ДПМ")

            ' The Datamart statistic is sent only when IsPublishEfirm matches the task's short
            ' wording. A failure while parsing TaskProps or sending is only logged, so completion
            ' goes on.
            Dim infMessage = IsPublishEfirm()

            If infMessage Then
                DirectCast(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(Interop.Datamart.DMStatisticSections.dms_efirm)
            End If

        Catch ex As Exception
            log.ErrorFormat("Ошибка при отправке статистики на Google: {0}", ex)
        End Try

        ' Если заведено заявление
        GARTAROState.MainForm.ManagerTaskController.ResolveAs(taskId, selectedNumbersJson, GartaroState.CurrentUser.Id)

        ' ResolveAs runs outside the statistics Try, so its exceptions reach the page. The list is
        ' refreshed with fullName only when the page reports isHavePopulation, and True is
        ' returned whenever execution gets this far.
        If isHavePopulation Then
            GARTAROState.MainForm.RefreshManagerTaskList(fullName)
        End If

        Return True
    End Function

    Private Function IsPublishEfirm() As Boolean
        ' А может больше никак нету? 
        Dim serializer As Web.Script.Serialization.JavaScriptSerializer = New Web.Script.Serialization.JavaScriptSerializer()
        ' TaskProps must be a JSON object. Nothing or any other JSON throws, and OnCompleteTask's
        ' Try only logs that.
        Dim json As Dictionary(Of String, Object) = serializer.Deserialize(Of Dictionary(Of String, Object))(TaskProps)

        Dim result As Boolean = False
        If json.ContainsKey("КраткаяФормулировка") Then
            Dim briefFormulation As String = json("КраткаяФормулировка").ToString()
            If briefFormulation IsNot Nothing Then
                briefFormulation = briefFormulation.ToLower()
            End If

            ' ToLower makes the comparison case-insensitive: 'Провести СК' and 'провести 1ск'
            ' match, but a value with a trailing space does not.
            result = briefFormulation = "провести ск" OrElse briefFormulation = "провести 1ск"
        End If

        Return result
    End Function

    ''' <summary>
    ''' Пропустить задачу
    ''' </summary>
    ''' <param name="taskIdAsString">Id задачи</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function OnForcedIgnoreTask(ByVal taskIdAsString As String, ByVal fullName As String, ByVal isHavePopulation As Boolean, ByVal selectedNumbersJson As String) As Boolean Implements IManagerTaskPropsExternal.OnForcedIgnoreTask
        ' Same order as OnCompleteTask: parse the GUID first, send statistics on a best-effort
        ' basis, then call ForcedIgnore, whose exceptions are not caught here.
        Dim taskId As New Guid(taskIdAsString)

        ' Отправка статистики на Google
        Try
            Analytics.GoogleAnalytics.Instance().SendAction("Пропустить задачу", "ДПМ")
        Catch ex As Exception
            log.ErrorFormat("Ошибка при отправке статистики на Google: {0}", ex)
        End Try

        GARTAROState.MainForm.ManagerTaskController.ForcedIgnore(taskId, selectedNumbersJson, GartaroState.CurrentUser.Id)

        If isHavePopulation Then
            GARTAROState.MainForm.RefreshManagerTaskList(fullName)
        End If

        Return True
    End Function

    ''' <summary>
    ''' Закрыть окно со свойствами задачи
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CloseTaskPropsPanel() As Boolean Implements IManagerTaskPropsExternal.CloseTaskPropsPanel
        Try
            ' The stored panel index is reset to -1 before closing, so it stays reset even if the
            ' close command fails.
            Common.Settings.Instance.AManagerTaskPropsIndex = -1

            ' Отправка статистики на Google
            Try
                Analytics.GoogleAnalytics.Instance().SendAction("Закрыть панель со свойствами задачи", "ДПМ")
            Catch ex As Exception
                log.ErrorFormat("Ошибка при отправке статистики на Google: {0}", ex)
            End Try

            GARTAROBaseController.Instance.DoCommand("ServiceCloseManagerTaskPropsPanel")
            Return True
        Catch ex As Exception
            ' The error is logged and shown to the user, and False tells the page the panel stayed
            ' open.
            log.Error("Ошибка при закрытии окна с информацией по задаче " & ex.Message)
            Common.Alert.Error("Ошибка при закрыти формы свойств задачи", ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Показать предупреждение если передача данных не может быть запущена
    ''' </summary>
    Public Function ShowWarningIfDataTransferCannotStart() As Boolean Implements IManagerTaskPropsExternal.ShowWarningIfDataTransferCannotStart
        ' The controller's answer is handed back to the page unchanged.
        Return GARTAROState.MainForm.ManagerTaskController.ShowWarningIfDataTransferCannotStart()
    End Function

    ''' <summary>
    ''' Проверить наличие сообщения в ЕФРСБ
    ''' </summary>
    ''' <param name="taskIdAsString">Id задачи</param>
    ''' <param name="deptorIdAsString">Id должника</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CheckEfirMessage(ByVal taskIdAsString As String, ByVal deptorIdAsString As String) As String Implements IManagerTaskPropsExternal.CheckEfirMessage
        ' Both strings must be valid GUIDs, or the constructor throws before any lookup.
        Dim taskId As New Guid(taskIdAsString)
        Dim deptorId As New Guid(deptorIdAsString)

        ' Получим manprocID
        Dim row = ManagerProcedureBO.GetByManProcId(deptorId).ManagerProcedure(0)
        ' The procedure row is fetched with the parsed second id. Its deptor_id then loads the
        ' debtor row, which the controller receives together with both parsed ids.
        Dim deptorRow = DeptorBO.GetById(row.deptor_id).Deptor(0)

        ' Отправка статистики на Google
        Try
            Analytics.GoogleAnalytics.Instance().SendAction("Проверить и получить сообщение из ЕФРСБ", "ДПМ")
        Catch ex As Exception
            log.ErrorFormat("Ошибка при отправке статистики на Google: {0}", ex)
        End Try
        ' The controller's string goes back to the page as is; statistics failures are only
        ' logged.
        Return GARTAROState.MainForm.ManagerTaskController.CheckEfirMessage(taskId, deptorId, deptorRow)
    End Function

#End Region


    Public Function GetViewContent() As String Implements IManagerTaskPropsExternal.GetViewContent
        Dim javaScriptSerializer = New JavaScriptSerializer()
        ' Serialized with JavaScriptSerializer, so the page receives plain JSON built by
        ' BuildViewContent.
        Return javaScriptSerializer.Serialize(BuildViewContent())
    End Function

    Public Function GetBankContent() As String Implements IManagerTaskPropsExternal.GetBankContent
        Dim javaScriptSerializer = New JavaScriptSerializer()
        Return javaScriptSerializer.Serialize(BuildBankContent())
    End Function

    Private Function BuildViewContent() As Object
        Dim manprocId = mProcedureIDForEFRSB

        Dim manproc = ManagerProcedureBO.GetByManProcId(manprocId).ManagerProcedure(0)
        Dim mask As String = String.Empty
        ' The outgoing-number mask follows the same rule as GetMaskMailOut: empty when null or
        ' blank, otherwise stored untrimmed.
        If Not manproc.Ismask_mail_outNull AndAlso Not String.IsNullOrEmpty(manproc.mask_mail_out.Trim()) Then
            mask = manproc.mask_mail_out
        End If

        ' Both strings below come from one DateTime.Now read, so the date and the timestamp cannot
        ' disagree.
        Dim dNow As DateTime = DateTime.Now

        ' Packs debtor, manager and procedure info with several scalars. The declaration date
        ' comes as text, or empty when the column is DBNull. Then follow the constant "1", the
        ' banks flag, the mask, today as dd.MM.yyyy, and the current date and time as dd.MM.yyyy
        ' HH:mm.
        Dim value As New Global.Cases.BankruptcyCase(Of Object, Object, Object, Object, String, Boolean, String, String, String)(BuildDeptorInfo(), BuildManagerInfo(), BuildManagerProcedureInfo(), _
                                         IIf(IsDBNull(manproc("declaration_date")), String.Empty, DBCommon.StringDBValue(manproc, "declaration_date", DBCommon.DBTypeEnum.vbDate)), "1", isPublishBanksByDefault, mask, dNow.ToString("dd.MM.yyyy"), dNow.ToString("dd.MM.yyyy HH:mm"))
        Return value
    End Function


    ''' <summary>
    ''' The page's JSON is used late-bound: json and the nested objects are treated as dictionaries
    ''' through ContainsKey and indexers, which needs Option Strict Off. Every change goes onto the
    ''' manager row for the cached manager id, and the row is saved once at the end.
    ''' </summary>
    Public Function UpdateManagerParametrs(ByVal jsonText As String) As String Implements IManagerTaskPropsExternal.UpdateManagerParametrs
        Dim ser As System.Web.Script.Serialization.JavaScriptSerializer = New System.Web.Script.Serialization.JavaScriptSerializer()

        Dim _sError As String = String.Empty
        Dim json = New Object
        Try

            json = ser.Deserialize(Of Object)(jsonText)

            Dim managerDs As ManagerDS = BO.ManagerBO.GetById(mManagerIDForEFRSB)
            Dim manager As ManagerDS.ManagerRow = managerDs.Manager(0)

            ' Plain fields are overwritten only when their key is present and the value is not an
            ' empty string. A missing or empty value keeps what is stored.
            If json.ContainsKey("паспортВыдан") AndAlso Not json("паспортВыдан").Equals(String.Empty) Then
                manager.passport_given = CType(json("паспортВыдан"), String)
            End If
            If json.ContainsKey("паспортНомер") AndAlso Not json("паспортНомер").Equals(String.Empty) Then
                manager.passport_number = CType(json("паспортНомер"), String)
            End If
            If json.ContainsKey("паспортСерия") AndAlso Not json("паспортСерия").Equals(String.Empty) Then
                manager.passport_series = CType(json("паспортСерия"), String)
            End If
            If json.ContainsKey("инн") AndAlso Not json("инн").Equals(String.Empty) Then
                manager.inn = CType(json("инн"), String)
            End If
            If json.ContainsKey("снилс") AndAlso Not json("снилс").Equals(String.Empty) Then
                manager.snils = CType(json("снилс"), String)
            End If
            If json.ContainsKey("телефон") AndAlso Not json("телефон").Equals(String.Empty) Then
                manager.phone = CType(json("телефон"), String)
            End If
            If json.ContainsKey("элПочта") AndAlso Not json("элПочта").Equals(String.Empty) Then
                manager.email = CType(json("элПочта"), String)
            End If

            ' Home address parts update both the flat h_ columns and a new AddressModel serialized
            ' into h_address_json. Because the model starts empty, parts missing from the JSON are
            ' also missing from the stored JSON.
            If json.ContainsKey("домашнийАдресЧасти") Then
                Dim obj As Object = json("домашнийАдресЧасти")
                Dim address As AddressModel = New AddressModel()

                If obj.ContainsKey("Регион") Then
                    manager.h_region = CType(obj("Регион"), String)
                    address.субъект.text = CType(obj("Регион"), String)
                End If
                If obj.ContainsKey("Город") Then
                    manager.h_city = CType(obj("Город"), String)
                    address.город.text = CType(obj("Город"), String)
                End If
                If obj.ContainsKey("Индекс") Then
                    manager.h_index = CType(obj("Индекс"), String)
                    address.индекс = CType(obj("Индекс"), String)
                End If
                If obj.ContainsKey("Улица") Then
                    ' The street line is rebuilt from scratch. It starts with the street, or
                    ' empty, and house, building, korpus and flat are appended with ', '. Улица
                    ' 'Ленина', Дом '5', Корпус '2' and Квартира '10' give 'Ленина, 5, 2, 10'.
                    ' Without a street, the house alone starts the line.
                    manager.h_address = ""
                    If Not String.IsNullOrEmpty(CType(obj("Улица"), String)) Then
                        manager.h_address = CType(obj("Улица"), String)
                    End If
                    address.улица.text = CType(obj("Улица"), String)
                End If

                If obj.ContainsKey("Дом") Then
                    If Not String.IsNullOrEmpty(CType(obj("Дом"), String)) And Not String.IsNullOrEmpty(manager.h_address) Then
                        manager.h_address += ", " + obj("Дом")
                    ElseIf Not String.IsNullOrEmpty(CType(obj("Дом"), String)) Then
                        manager.h_address = CType(obj("Дом"), String)
                    End If
                    address.дом += obj("Дом")
                End If
                If obj.ContainsKey("Строение") Then
                    If Not String.IsNullOrEmpty(CType(obj("Строение"), String)) Then
                        manager.h_address += ", " + obj("Строение")
                    End If
                End If
                If obj.ContainsKey("Корпус") Then
                    If Not String.IsNullOrEmpty(CType(obj("Корпус"), String)) Then
                        manager.h_address += ", " + obj("Корпус")
                    End If
                    address.корпус += obj("Корпус")
                End If
                If obj.ContainsKey("Квартира") Then
                    If Not String.IsNullOrEmpty(CType(obj("Квартира"), String)) Then
                        manager.h_address += ", " + obj("Квартира")
                    End If
                    address.квартира += obj("Квартира")

                End If
                If obj.ContainsKey("полныйАдрес") Then
                    address.полныйАдрес = obj("полныйАдрес")
                End If

                manager.h_address_json = ser.Serialize(address)
            End If

            ' The postal address is kept only as JSON plus c_address, which takes the full address
            ' text. No separate region, city or index columns are written for it.
            If json.ContainsKey("почтовыйАдресЧасти") Then
                Dim obj As Object = json("почтовыйАдресЧасти")
                Dim address As AddressModel = New AddressModel()

                If obj.ContainsKey("Регион") Then
                    address.субъект.text = CType(obj("Регион"), String)
                End If
                If obj.ContainsKey("Город") Then
                    address.город.text = CType(obj("Город"), String)
                End If
                If obj.ContainsKey("Индекс") Then
                    address.индекс = CType(obj("Индекс"), String)
                End If
                If obj.ContainsKey("Улица") Then
                    address.улица.text = CType(obj("Улица"), String)
                End If
                If obj.ContainsKey("Дом") Then
                    address.дом += obj("Дом")
                End If
                If obj.ContainsKey("Корпус") Then
                    address.корпус += obj("Корпус")
                End If
                If obj.ContainsKey("Квартира") Then
                    address.квартира += obj("Квартира")
                End If
                If obj.ContainsKey("полныйАдрес") Then
                    address.полныйАдрес = obj("полныйАдрес")
                    manager.c_address = obj("полныйАдрес")
                End If

                manager.corresp_address_json = ser.Serialize(address)
            End If

            ' The legal address arrives already in AddressModel shape, with субъект, город and
            ' улица as objects holding a text value. Its parts fill the a_ columns the same way
            ' the home address fills h_address, without a building part, and no JSON copy is
            ' stored.
            If json.ContainsKey("юрАдрес") Then
                Dim obj As Object = json("юрАдрес")
                If obj.ContainsKey("субъект") Then
                    Dim region = obj("субъект")
                    manager.a_region = region("text")
                End If
                If obj.ContainsKey("город") Then
                    Dim city = obj("город")
                    manager.a_city = city("text")
                End If
                If obj.ContainsKey("индекс") Then
                    manager.a_index = obj("индекс")
                End If
                If obj.ContainsKey("улица") Then
                    manager.a_address = ""
                    Dim addressStreet = obj("улица")
                    If Not String.IsNullOrEmpty(addressStreet("text")) Then
                        manager.a_address = addressStreet("text")
                    End If
                End If
                If obj.ContainsKey("дом") Then
                    If Not String.IsNullOrEmpty(CType(obj("дом"), String)) And Not String.IsNullOrEmpty(manager.a_address) Then
                        manager.a_address += ", " + obj("дом")
                    ElseIf Not String.IsNullOrEmpty(CType(obj("дом"), String)) Then
                        manager.a_address = CType(obj("дом"), String)
                    End If
                End If
                If obj.ContainsKey("корпус") Then
                    If Not String.IsNullOrEmpty(CType(obj("корпус"), String)) Then
                        manager.a_address += ", " + obj("корпус")
                    End If
                End If
                If obj.ContainsKey("квартира") Then
                    If Not String.IsNullOrEmpty(CType(obj("квартира"), String)) Then
                        manager.a_address += ", " + obj("квартира")
                    End If
                End If
            End If

            ' SRO details are read from сро.подробно, and each key present overwrites the matching
            ' manager column.
            If json.ContainsKey("сро") Then
                Dim obj As Object = json("сро")
                If obj.ContainsKey("подробно") Then
                    Dim sro As Object = obj("подробно")

                    If sro.ContainsKey("title") Then
                        manager.memberof = sro("title")
                    End If

                    If sro.ContainsKey("stitle") Then
                        manager.shortsro = sro("stitle")
                    End If

                    If sro.ContainsKey("inn") Then
                        manager.sro_inn = sro("inn")
                    End If

                    If sro.ContainsKey("ogrn") Then
                        manager.sro_ogrn = sro("ogrn")
                    End If

                    If sro.ContainsKey("reg_num") Then
                        manager.member_no = sro("reg_num")
                    End If

                    If sro.ContainsKey("address") Then
                        Dim address As AddressModel = New AddressModel()

                        Dim sroAddress As Object = sro("address")
                        address.индекс = sroAddress("index")
                        address.субъект.text = sroAddress("subject")
                        address.город.text = sroAddress("locality")
                        address.улица.text = sroAddress("address")
                        ' The SRO address is rebuilt into an AddressModel from index, subject,
                        ' locality and address. StringUtils.GetFullAddress composes the full text,
                        ' which is stored both inside sro_address_json and in sro_address.
                        address.полныйАдрес = GALRIRIX.GARTARO.Common.StringUtils.GetFullAddress(address.индекс, address.субъект.text, address.город.text, address.улица.text)
                        manager.sro_address_json = New JavaScriptSerializer().Serialize(address)
                        manager.sro_address = address.полныйАдрес

                    End If
                End If
            End If

            ' The row is saved only when every step above succeeded. Any exception skips the
            ' update, and its message is returned to the page.
            ManagerBO.Update(managerDs)
        Catch ex As Exception
            _sError = ex.Message
        End Try

        ' The page gets either a serialized success result holding True, or a serialized outcome
        ' holding False and the exception message.
        If String.IsNullOrEmpty(_sError) Then
            Return ser.Serialize(New Global.App.Mail.SingleResult(Of Boolean)(True))
        End If

        Return ser.Serialize(New Global.CardIndex.Outcome(Of Boolean, String)(False, _sError))
    End Function

    Public Sub StartEfirPublish(ByVal taskIdAsString As String, ByVal manprocIdAsString As String, ByVal vel As String) Implements IManagerTaskPropsExternal.StartEfirPublish
        Try
            Dim manprocId = New Guid(manprocIdAsString)
            Dim manProc As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureBO.GetByManProcId(manprocId).ManagerProcedure(0)

            Dim task As IЗадача = GARTAROState.MainForm.ManagerTaskController.GetTaskByID(New Guid(taskIdAsString))

            ' Dispatch depends on the task's secondary type. Three types post a message
            ' automatically; any other type asks the user whether to open the EFRSB account
            ' instead.
            Select Case task.Тип.Второстепенный
                Case "О_введении_процедуры"
                    GALRIRIX.GARTARO.Interop.Efir.PostEfirMessage(manProc.manager_id, manProc.procedure_id, manProc.deptor_id, Nothing, vel)

                    ' After a procedure-introduction message is posted, Datamart statistics are
                    ' sent only for the two procedure types checked here.
                    If manProc.procedure_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.BankruptcyNotFound) Then
                        ' Отправка статистики в DataMart (Отсутствует имущество должника)
                        CType(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(Interop.Datamart.DMStatisticSections.dms_publish_no_property)
                    ElseIf manProc.procedure_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.FinancialRecovery) Then
                        ' Отправка статистики в DataMart (Финансовое оздоровление)
                        CType(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(Interop.Datamart.DMStatisticSections.dms_publish_financial_recovery)
                    End If
                Case "О_собрании_кредиторов"
                    ' The victims' meeting is used when the debtor is a builder, otherwise the
                    ' creditors' meeting. The current meeting's date and type build the adapter
                    ' for the message.
                    Dim assembl As AssemblyDS.AssemblyRow = BO.AssemblyBO.GetCurrentAssembly(manprocId, IIf(BO.DeptorBO.IsBuilder(manProc.deptor_id, Nothing), BO.AssemblyType.Victims, BO.AssemblyType.Creditors))
                    GALRIRIX.GARTARO.Interop.Efir.AssemblyMessage(New Model.Assembly.AssemblyAdapter(manprocId, assembl.assembly_date, assembl.type), manProc.manager_id, manProc.procedure_id, manProc.deptor_id, Nothing, vel)
                Case "О_результатах_собрания_кредиторов"
                    Dim assembl As AssemblyDS.AssemblyRow = BO.AssemblyBO.GetCurrentAssembly(manprocId, IIf(BO.DeptorBO.IsBuilder(manProc.deptor_id, Nothing), BO.AssemblyType.Victims, BO.AssemblyType.Creditors))
                    GALRIRIX.GARTARO.Interop.Efir.AssemlbyResultMessage(New Model.Assembly.AssemblyAdapter(manprocId, assembl.assembly_date, assembl.type), manProc.manager_id, manProc.procedure_id, manProc.deptor_id, Nothing, vel)
                Case Else
                    If MessageBox.Show(String.Format("Автоматическая отправка сообщения {0} не реализована. Открыть личный кабинет на ЕФРСБ?", task.Тип.Второстепенный), "Открыть личный кабинет на ЕФРСБ", MessageBoxButtons.YesNo) = DialogResult.Yes Then
                        GALRIRIX.GARTARO.Interop.Efir.EfirAuth(manProc.manager_id)
                    End If
            End Select

            Try
                ' Statistics are sent after any branch, including the account question, whatever
                ' the user answered.
                Analytics.GoogleAnalytics.Instance().SendAction("Запуск публикации сообщения в ЕФРСБ", "ДПМ")
            Catch ex As Exception
                log.Error("Ошибка при отправке статистики", ex)
            End Try

        Catch ex As Exception
            ' Every failure, from GUID parsing to publishing, is logged and not rethrown, so the
            ' page receives no error.
            log.Error("Произошла ошибка при публикации сообщения на ЕФРСБ из ДПМ", ex)
        End Try
    End Sub

    Public Sub OpenRequestWordArgs(ByVal jsonText As String, ByVal selectedNumbersJson As String) Implements IManagerTaskPropsExternal.OpenRequestWordArgs
        Try
            ' The analytics label is built as in PrintRequestArgs, so ["ИФНС","ЗАГС"] gives
            ' "ИФНС_ЗАГС_", but it is filed under the editing category.
            Dim data = New JavaScriptSerializer().Deserialize(Of String())(jsonText)

            If data IsNot Nothing And data.Length > 0 Then

                Dim sb As New StringBuilder()

                For Each item In data
                    sb.AppendFormat("{0}_", item)
                Next

                Try
                    Analytics.GoogleAnalytics.Instance().SendAction("Открыть пакет запросов в MS Word", "Редактирование", sb.ToString())
                Catch ex As Exception
                    log.ErrorFormat("Ошибка при отправке статистики: {0}", ex)
                End Try
            End If
        Catch ex As Exception
        Finally
            ' Because this runs in Finally, the Word package opens even when jsonText cannot be parsed
            ' or the analytics call fails.
            OpenRequrestWord(selectedNumbersJson)
        End Try
    End Sub

    Private Function CreateNewProcIDForRequests(ByVal s As String) As String
        ' Finds the first free folder name in the procedure's request folder, numbering from 1: if
        ' 'X_1' and 'X_2' exist, 'X_3' is returned. Only the name is returned. BuildRequestPackage
        ' creates the folder later, when it copies the document.
        Dim cnt As Integer = 1

        Dim dirName As String = s & "_" & cnt.ToString()

        ' If the request mail folder is missing it is created, so the existence checks below run
        ' inside a real directory.
        Dim procId As Guid = ManagerProcedureBO.GetByManProcId(mProcedureIDForEFRSB).ManagerProcedure(0).manproc_id

        ' Получим папку открытого манагера
        Dim manProcDir As String = Global.Correspondence.MailFolderLocator.GetMailFolderPath(procId, DBCommon.MailTypeEnum.Запросы)
        ' Проверка наличия папки
        If Not Directory.Exists(manProcDir) Then
            ' Создаем отсутствующую папку
            Directory.CreateDirectory(manProcDir)
        End If

        Dim docDir As String = Path.Combine(manProcDir, dirName)
        While Directory.Exists(docDir)
            cnt += 1
            dirName = s & "_" & cnt.ToString()
            docDir = Path.Combine(manProcDir, dirName)
        End While

        Return dirName
    End Function
#End Region

    Public Function BuildImageTag(ByVal img As String, ByVal width As Integer, ByVal height As Integer, ByVal imgList As ArrayList, ByVal folder As String) As String
        ' The shape number is the list's current count padded to four digits, so a list holding
        ' one name gives '0001'. The image name is appended afterwards, so a later call gets a
        ' higher number.
        Dim imgNumber As String = String.Format("{0:0000}", imgList.Count)

        Dim sb As New StringBuilder()

        ' Word reads the VML shape inside the conditional comment, while other renderers skip it
        ' and use the plain img tag. Both point to folder\img and carry the same shape id, which
        ' links them.
        sb.Append("<!--[if gte vml 1]>")
        sb.Append("<v:shape id=""_x0000_i" & imgNumber & """")
        sb.Append(" type=""#_x0000_t75""")
        sb.Append(" style='width:" & width & "px; height:" & height & "px; color: ffffff;'")
        sb.Append(" o:allowoverlap=""f"">")
        sb.Append("<v:imagedata src=""" & folder & "\" & img & """ o:title=""img" & imgNumber & """ />")
        sb.Append("</v:shape>")
        sb.Append("<![endif]-->")
        sb.Append("<![if !vml]>")
        sb.Append("<img src=""" & folder & "\" & img & """ v:shapes=""_x0000_i" & imgNumber & """>")
        sb.Append("<![endif]>")

        imgList.Add(img)

        Return sb.ToString()
    End Function

    Public Sub PrintEnvelopes(ByVal jsonText As String) Implements IManagerTaskPropsExternal.PrintEnvelopes
        Try
            Dim js As Web.Script.Serialization.JavaScriptSerializer = New Web.Script.Serialization.JavaScriptSerializer()
            ' Expects a JSON array of flat string objects with optional name, address and index; a
            ' missing key becomes an empty string. An empty array shows no preview and sends no
            ' statistics.
            Dim str = js.Deserialize(Of List(Of Dictionary(Of String, String)))(jsonText)

            If str.Count > 0 Then

                Dim l As Data() = New Data(str.Count - 1) {}

                Dim i As Integer = 0
                For Each obj As Dictionary(Of String, String) In str
                    Dim envelope As Data = New Data()

                    If obj.ContainsKey("name") Then

                        Dim recipientName = obj("name")
                        envelope.ToName = recipientName

                        ' The recipient is declined into the dative only when the morphology
                        ' setting is on, the name has no quotes, and the analyser returns a
                        ' result. Otherwise the name is printed as given.
                        If Common.Settings.Instance.AUseMorpher Then

                            ' Поддержка Морфера
                            If recipientName.IndexOf(""""c) = -1 AndAlso recipientName.IndexOf("«") = -1 AndAlso recipientName.IndexOf("»") = -1 Then
                                Dim склонятель = New Slepov.Russian.Morpher.Склонятель()
                                Dim склоненное = склонятель.Проанализировать(recipientName)

                                If склоненное IsNot Nothing Then


                                    Dim fio As Boolean = склоненное.ЯвляетсяФИО
                                    ' A non-zero РодЧисло becomes True and is passed to
                                    ' ExclusionWordsName.GetFIOToPadezh along with the name.
                                    Dim pol As Boolean = CInt(склоненное.РодЧисло) <> 0


                                    ' Names starting with 'ИП ', 'ООО ' or 'ПАО ' are declined as
                                    ' ordinary text even when the analyser took them for a full
                                    ' personal name.
                                    If recipientName.StartsWith("ИП ") OrElse recipientName.StartsWith("ООО ") OrElse recipientName.StartsWith("ПАО ") Then
                                        fio = False
                                    End If

                                    envelope.ToName = IIf(fio, ExclusionWordsName.GetFIOToPadezh(recipientName, Common.Padezh.padDat, pol), StringUtils.GetTextToPadezh(recipientName, Common.Padezh.padDat))

                                End If
                            End If
                        End If
                    Else
                        envelope.ToName = String.Empty
                    End If

                    If obj.ContainsKey("address") Then
                        envelope.ToAddr = obj("address")
                    Else
                        envelope.ToAddr = String.Empty
                    End If

                    If obj.ContainsKey("index") Then
                        envelope.ToIndex = obj("index")
                    Else
                        envelope.ToIndex = String.Empty
                    End If

                    ' The sender name is the debtor's short name for the two interlocutor settings
                    ' and the full name for any other setting.
                    Dim managerName = IIf(Common.Settings.Instance.EnvelopeFrom = Common.Settings.EnvelopeFromEnum.egeInterlocutor OrElse Common.Settings.Instance.EnvelopeFrom = Common.Settings.EnvelopeFromEnum.egeInterlocutorMale, GARTAROState.DebtorShortName, GARTAROState.DebtorName).ToString()
                    ' For a physical-person debtor, the debtor's sex is passed to
                    ' FillEnvelopeAddress; for any other debtor, False is passed.
                    Dim debtor As DeptorDS.DeptorRow = DeptorBO.GetById(mDeptorIDForEFRSB).Deptor(0)
                    If (DeptorBO.IsPhysical(debtor)) Then
                        EnvelopeBuilder.FillEnvelopeAddress(envelope, mManagerIDForEFRSB, mProcedureTypeIDForEFRSB, AddressKind.DefaultAddress, managerName, debtor.sex)
                    Else
                        EnvelopeBuilder.FillEnvelopeAddress(envelope, mManagerIDForEFRSB, mProcedureTypeIDForEFRSB, AddressKind.DefaultAddress, managerName, False)
                    End If
                    l(i) = envelope
                    i += 1
                Next

                ' All envelopes are shown together in one preview owned by this panel.
                PrintEnvelope.ShowPrintPreview(Me, l)

                Try
                    Analytics.GoogleAnalytics.Instance().SendAction("Печать конвертов", "ДПМ")
                Catch ex As Exception
                    log.ErrorFormat("Ошибка при отправки статистики: {0}", ex)
                End Try

            End If
        Catch ex As Exception
            Throw New Exception("Ошибка при печати конвертов")
        End Try
    End Sub

#Region " Печатные формы "

#Region " Запросы в банки "

    ''' <summary>
    ''' Shared by PrintRequest and OpenRequrestWord. Each call assigns a new worker, and their
    ''' DoEvents loops wait on whichever worker is currently stored here.
    ''' </summary>
    Dim bw As BackgroundWorker

    Private Sub bw_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Try
            ' The handler runs off the UI thread, so disabling the panel is marshalled through
            ' Invoke; bw_RunWorkerCompleted re-enables it.
            Me.Invoke(New MethodInvoker(Sub() Me.Enabled = False))

            ' The ticks suffix keeps temporary file names distinct between runs.
            Dim docTitleBody As String = "Пакет_запросов_для_" & FolderPathHelper.ReplaceInvalidChars(mDeptorName, "_"c) & "_" & DateTime.UtcNow.Ticks.ToString()
            Dim tempFile = Path.Combine(Path.GetTempPath(), String.Format("{0}.html", docTitleBody))

            Progress.ShowMessage(String.Format("В файле" & vbCrLf & """{0}""", tempFile))

            Progress.ShowMessage("Формируем HTML файл..")
            Using outputFile As New StreamWriter(tempFile, False, System.Text.Encoding.UTF8)
                ' The argument from PrintRequest is written verbatim as the HTML document, so the
                ' page must pass complete HTML in the parameter PrintRequest calls
                ' selectedNumbersJson.
                outputFile.Write(e.Argument.ToString())
            End Using
            Progress.ShowMessage("..Сформировали HTML файл.")

            ComBO.PrintHtmlWordDocument(tempFile, Me, True)
        Catch ex As Exception
            ' Errors are shown through Progress.ShowError inside the handler, so they normally do
            ' not reach the completion handler as e.Error.
            Progress.ShowError(Me, ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Worker body for OpenRequrestWord. It turns the page's HTML into a Word document with
    ''' embedded barcode images, copies it into the procedure's request folder with a hidden
    ''' read-only .orig backup, and opens it. Only PathTooLongException is handled here; other
    ''' exceptions surface as e.Error in OnRequestWorkerCompleted.
    ''' </summary>
    Public Sub BuildRequestPackage(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Try
            '   обработка параметров

            ' Путь к html документу
            Dim body As String = e.Argument.ToString()

            ' CreateNewProcIDForRequests makes the name unique. The same name is used for the temp
            ' HTML file, its _files image folder and the final .doc.
            Dim docTitleBody As String = CreateNewProcIDForRequests("Пакет_запросов_для_" & FolderPathHelper.ReplaceInvalidChars(mDeptorName, "_"c) & "_" & DateTime.UtcNow.ToShortDateString())
            Dim tempFile = Path.Combine(Path.GetTempPath(), String.Format("{0}.html", docTitleBody))
            Dim tempDir = Path.Combine(Path.GetTempPath(), String.Format("{0}_files", docTitleBody))

            If Not Directory.Exists(tempDir) Then
                Directory.CreateDirectory(tempDir)
            End If

            Progress.ShowMessage("Подготавливаем изображения для шаблона..")

            Dim imgList As New ArrayList()
            Dim digit As String
            Dim filename As String
            Dim img As Image

            Try
                ' Each barcode PNG is loaded from IconList and saved into the _files folder. The
                ' page's placeholder <img data-src='name' src='...'/> is then replaced with the
                ' markup from BuildImageTag. Any failure in this block is swallowed, leaving the
                ' remaining placeholders unchanged.
                Dim imgsPng As List(Of String) = New List(Of String)() From {"egrul_barcode_1.png", "egrul_barcode_2.png", "egrul_barcode_2-2.png", _
                              "egrul_barcode_3.png", "egrul_barcode_4.png", _
                              "egrul_barcode_5.png", "egrul_barcode_6.png", _
                              "egrul_barcode_7.png"}

                img = IconList.GetImage("egrul_barcode_1.png")

                For Each imgName As String In imgsPng

                    Select Case imgName
                        Case "egrul_barcode_1.png"
                            img = IconList.GetImage("egrul_barcode_1.png")
                        Case "egrul_barcode_2.png"
                            img = IconList.GetImage("egrul_barcode_2.png")
                        Case "egrul_barcode_2-2.png"
                            img = IconList.GetImage("egrul_barcode_2-2.png")
                        Case "egrul_barcode_3.png"
                            img = IconList.GetImage("egrul_barcode_3.png")
                        Case "egrul_barcode_4.png"
                            img = IconList.GetImage("egrul_barcode_4.png")
                        Case "egrul_barcode_5.png"
                            img = IconList.GetImage("egrul_barcode_5.png")
                        Case "egrul_barcode_6.png"
                            img = IconList.GetImage("egrul_barcode_6.png")
                        Case "egrul_barcode_7.png"
                            img = IconList.GetImage("egrul_barcode_7.png")
                    End Select

                    filename = Path.Combine(tempDir, imgName)
                    img.Save(filename, Imaging.ImageFormat.Png)
                    imgList.Add(imgName)

                    digit = BuildImageTag(imgName, 115, 48, imgList, String.Format("{0}_files", docTitleBody))
                    body = Regex.Replace(body, "<img data-src='" & imgName & "' src='.*?'/>", digit)
                Next
            Catch ex As Exception
            End Try

            Progress.ShowMessage("..Подготовили изображения для шаблона")

            ' Adding the VML and Office namespaces to the html tag lets Word interpret the v: and
            ' o: markup inserted above.
            Dim wordHtml = Regex.Replace(body, "<html", "<html xmlns:v=""urn:schemas-microsoft-com:vml"" xmlns:o=""urn:schemas-microsoft-com:office:office""")

            ' добавляем стили, если их нет
            If Not wordHtml.Contains("filelist.xml") Then
                ' The filelist.xml and editdata.mso links and the VML behaviour style are inserted
                ' before every <style> tag. This happens only when the page has not already
                ' referenced filelist.xml and contains a plain <style> tag.
                If wordHtml.Contains("<style>") Then
                    Dim head As String = "<link rel=""File-List"" href=""" & docTitleBody & "_files\filelist.xml"">"
                    head += "<link rel=""Edit-Time-Data"" href=""" & docTitleBody & "_files\editdata.mso"">"
                    head += "<!--[if !mso]><style>v\:* {behavior:url(#default#VML);}</style><![endif]-->"

                    wordHtml = Regex.Replace(wordHtml, "<style>", head & "<style>")
                End If

            End If

            Progress.ShowMessage("Формируем HTML файл..")
            Using outputFile As New StreamWriter(tempFile, False, System.Text.Encoding.UTF8)
                outputFile.Write(wordHtml)
            End Using
            Progress.ShowMessage("..Сформировали HTML файл.")

            ' конвертируем в Word
            Dim docfile1 As String = ComBO.HtmlToWord(tempFile, True)

            ' The logo and the image manifest are written into the same _files folder as the
            ' barcodes, with imgList naming the images.
            GeneratorUtil.WriteLogo(mManagerIDForEFRSB, tempDir, imgList)
            GeneratorUtil.WriteImageManifest(imgList, Util.ConvertLongToGuid(166), tempDir, tempDir)


            ' 5. копируем в папку и открываем
            Dim filePath = Path.Combine(Me.GetProcTempDir(docTitleBody), docTitleBody & ".doc")
            ' The copy goes to RequestFolder\Name\Name.doc when that path is at most 254
            ' characters. Longer paths open the converted temp file instead, and no backup is
            ' made.
            If filePath.Length <= 254 Then
                If Not Directory.Exists(Path.GetDirectoryName(filePath)) Then
                    Directory.CreateDirectory(Path.GetDirectoryName(filePath))
                End If

                File.Copy(docfile1, filePath, True)
                ' The backup is made before the document opens, so it holds the document exactly
                ' as generated.
                MakeFileBackupAndSetRaOnly(filePath)

                ComBO.OpenWordDocument(filePath, True, False, False, False, False, "")
            Else
                ComBO.OpenWordDocument(docfile1, True, False, False, False, False, "")
            End If

        Catch ex As PathTooLongException

            Common.Alert.Warning(Me, ex.Message)

        End Try
    End Sub

    Private Sub MakeFileBackupAndSetRaOnly(ByVal filePath As String)
        ' создаем ориг файл и указываем только для просмотра
        Dim parts As String() = filePath.Split("."c)
        ' Only the last dot-separated part gets the prefix, so 'D:\a.b\Pkg\Pkg.doc' becomes
        ' 'D:\a.b\Pkg\Pkg.orig.doc'. File.Copy without overwrite throws if that backup already
        ' exists; the fresh folder from CreateNewProcIDForRequests keeps the name unused.
        parts(parts.Count() - 1) = "orig." & parts(parts.Count() - 1)
        Dim filePathBackup = String.Join(".", parts)

        ' делаем резерв (копия + только для чтения)
        File.Copy(filePath, filePathBackup)

        ' Получаем текущие атрибуты файла
        Dim attributes As FileAttributes = File.GetAttributes(filePathBackup)

        ' Устанавливаем атрибут - только для чтения
        File.SetAttributes(filePathBackup, attributes Or FileAttributes.ReadOnly Or FileAttributes.Hidden)
    End Sub

    Private Function GetProcTempDir(ByVal s As String) As String
        ' Returns the request mail folder joined with s. Only the mail folder itself is created
        ' here; the caller creates the subfolder.
        Dim docDir As String = Global.Correspondence.MailFolderLocator.GetMailFolderPath(BO.ManagerProcedureBO.GetByManProcId(mProcedureIDForEFRSB).ManagerProcedure(0).manproc_id, DBCommon.MailTypeEnum.Запросы)

        ' Проверка наличя папки
        If Not Directory.Exists(docDir) Then
            ' Создаем отсутствующую папку
            Directory.CreateDirectory(docDir)
        End If
        docDir = Path.Combine(docDir, s)
        Return docDir
    End Function

    Public Sub OpenRequrestWord(ByVal selectedNumbersJson As String)

        ' Mirrors PrintRequest, but runs BuildRequestPackage and reports worker errors in
        ' OnRequestWorkerCompleted. The panel is disabled here on the UI thread before the worker
        ' starts.
        bw = New BackgroundWorker
        bw.WorkerSupportsCancellation = True
        AddHandler bw.DoWork, AddressOf BuildRequestPackage
        AddHandler bw.RunWorkerCompleted, AddressOf OnRequestWorkerCompleted 'Вызывается, когда будет результат

        If bw.IsBusy = False Then
            Me.Enabled = False
            Progress.Start(Me, "Редактирование шаблона", "Формируем название файла", True)
            bw.RunWorkerAsync(selectedNumbersJson)
        End If
        ' Waits with DoEvents, so the page's call returns only after the Word package has been
        ' built and opened.
        Do While bw.IsBusy = True
            Application.DoEvents()
        Loop

    End Sub


    Public Sub OnRequestWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        Progress.CloseP()
        Me.Enabled = True
        ' Exceptions that escape BuildRequestPackage are logged and shown after the panel is
        ' re-enabled.
        If e.Error IsNot Nothing Then
            log.Error("Ошибка при формировании пакета запросов", e.Error)
            Common.Alert.Error("Ошибка при формировании пакета запросов", e.Error)
        End If
    End Sub

#End Region

#End Region

    Protected ReadOnly Property GARTAROState() As GartaroState
        Get
            ' The state is read from the controller singleton. The cast throws
            ' InvalidCastException if that controller is not a MainMenuController.
            Return DirectCast(GARTAROBaseController.Instance, MainMenuController).GARTAROState
        End Get
    End Property
End Class
End Namespace
