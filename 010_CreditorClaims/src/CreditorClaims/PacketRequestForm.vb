' Hosts the batch request page in the embedded browser and serves the calls that the page's script
' makes into the form, which is exposed to it through COM. The page first asks for its view state:
' debtor, manager, procedure, sign image and request kinds, serialised to JSON. It then calls back
' to print, save, open a request package in Word, register outgoing mail, print envelopes, or
' write edited manager and debtor data to the database. Printing, saving and opening in Word run
' on a BackgroundWorker while the calling method pumps messages until the worker ends, so each
' script call returns only when its work is done. For print and Word, the page HTML is made
' Word-ready by saving its known images into a "<name>_files" temp folder and swapping their tags
' for VML shapes. The folder dialog instead returns a callback id at once and reports the chosen
' path later through window.externalObj.success.
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web.Script.Serialization
Imports GARTARO.Data.CS.PassportDocument.Forms
Imports GARTARO.Data.CS.RegulationContacts.BO
Imports GARTARO.Domain
Imports GARTARO.UserPermission
Imports Interop.Datamart
Imports Interop.Instruction
Imports Newtonsoft.Json
Imports GALRIRIX.GARTARO.Analytics
Imports GALRIRIX.GARTARO.Analytics.API
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Common.CS
Imports GALRIRIX.GARTARO.Common.CS.UI.Dialogs
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Domain.PassportDocument
Imports GALRIRIX.GARTARO.Domain.Search
Imports GALRIRIX.GARTARO.FM
Imports GALRIRIX.GARTARO.Model.Base
Imports GALRIRIX.GARTARO.PacketRequestModels
Imports GALRIRIX.GARTARO.Reports
Imports GALRIRIX.GARTARO.Reports.BO
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.UIBase.Lookup
Imports GALRIRIX.GARTARO.UIBase.Lookup.StandartLookup
Imports GALRIRIX.GARTARO.WebForms
Imports GALRIRIX.GARTARO.WebForms.Browsers
Imports GALRIRIX.GARTARO.WebForms.Helpers
Imports GALRIRIX.GARTARO.WebForms.Interfaces
Imports GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Procedures
Imports GALRIRIX.GARTARO.WebForms.Model
Imports Slepov.Russian.Morpher
Imports Xceed.Grid

Namespace CreditorClaims

    <ComVisible(True)>
    Partial Public Class PacketRequestForm
        Inherits WebBrowserFormBase
        Implements IExternalPacketRequest, IRegulationContactExternal, IUserPermissionChecker, IGoogleAnalyticsExternal

#Region "Properties"
        ''' <summary>
        ''' Image names the page may reference as &lt;img data-src='name' ... /&gt;. SaveImages
        ''' writes each one it finds into the "_files" folder, and the logo and manifest writers get
        ''' the same list. ReplaceHTMLTagsToWordTags only acts on "manager_sign.png", and it passes
        ''' the list's Count as the shape id, so with these nine entries every sign shape gets id
        ''' "9".
        ''' </summary>
        Private ReadOnly m_ProcessCases As List(Of String) = New List(Of String) From {"egrul_barcode_1.png", "egrul_barcode_2.png", "egrul_barcode_2-2.png", "egrul_barcode_3.png", "egrul_barcode_4.png", "egrul_barcode_5.png", "egrul_barcode_6.png", "egrul_barcode_7.png", "manager_sign.png"}
        Public ExtraFileNames As String()

#Region "GARTARO instanse"

        ''' <summary>
        ''' Reads the application state through the global controller. The CType cast throws
        ''' InvalidCastException if the controller instance is not a MainMenuController. Used for
        ''' debtor names on envelopes, the content grid and the permission check's project group.
        ''' </summary>
        Private ReadOnly Property CurrentState() As GartaroState
            Get
                Return CType(GARTAROBaseController.Instance, MainMenuController).GARTAROState
            End Get
        End Property
#End Region

#Region "Constants"

        ''' <summary>
        ''' Bounding box, in pixels, handed to GeneratorUtil.ProportionalScaleImage in SaveImages;
        ''' the scaled size becomes the shape size used for the Word image tags.
        ''' </summary>
        Private Const thumbWidth As Integer = 110
        Private Const thumbHeight As Integer = 110
        ''' <summary>
        ''' 4 * 1024 * 1024 = 4,194,304. JavaScriptSerializer counts MaxJsonLength in characters and
        ''' throws InvalidOperationException when a string to serialise or deserialise is longer, so
        ''' this raises the limit for large view states and request payloads.
        ''' </summary>
        Private Const m_cbMaxJsonValue As Integer = 4 * 1024 * 1024
#End Region
#End Region
        ''' <summary>
        ''' One serializer shared by the view state, mail counters, envelope recipients and the
        ''' manager and debtor update replies, so all of them get the raised length limit.
        ''' </summary>
        Private ReadOnly jss As New JavaScriptSerializer With {.MaxJsonLength = m_cbMaxJsonValue}
#Region "old Fields"

        ''' <summary>
        ''' Identity of the procedure the form works on. Only the parameterised constructors set
        ''' these; after the parameterless one they stay Guid.Empty and the database lookups that
        ''' use them have nothing to find.
        ''' </summary>
        Private manproc_id As Guid
        Private procedure_id As Guid
        Private manager_id As Guid
        Private deptor_id As Guid

        ''' <summary>
        ''' Debtor display name, loaded once in the constructor and put into the print and Word file
        ''' names after invalid file-name characters are replaced.
        ''' </summary>
        Private deptorName As String

        ''' <summary>
        ''' Set by OpenRequestWordArgs just before it starts OpenRequrestWord and read by the Word
        ''' worker to build the file name. This is why the page must go through OpenRequestWordArgs
        ''' for the spouse and subsidiary roles.
        ''' </summary>
        Private mSpouseName As String

        Private mControlPersonName As String
        Private mHeading As String

        ''' <summary>
        ''' Role the package is built for. It chooses the window title, the statistics section sent
        ''' after save, print and edit, the Word file-name pattern, the isSpouse and isSubsidiary
        ''' flags of the view state, and whether control persons are loaded.
        ''' </summary>
        Private ReadOnly mType As PartyRole = PartyRole.Debtor
        ''' <summary>
        ''' Does the actual save-to-files work and folder checks. It is created only in the
        ''' parameterised constructors, so SaveAsPDF, ValidatePath, AskAndCreateDirectory,
        ''' GetOutcomesFolder and OpenFolder need one of those.
        ''' </summary>
        Private ReadOnly _batchGenerator As RequestBatchGenerator
        Private ReadOnly _MailOutHelper As MailOutGenerator
        ''' <summary>
        ''' Request kinds offered to the page. Nothing means GetViewState falls back to
        ''' GetDefaultRequestTypes.
        ''' </summary>
        Private ReadOnly m_requestTypes As DBCommon.RequestTypeEnum()

#End Region
        Private ReadOnly regulationContactBO As RegulationContactsBO
        Private drdeptor As DeptorDS.DeptorRow
        Private ReadOnly logger As log4net.ILog

        'BackgroundWorker for save, print and edit
        Private bw_request As BackgroundWorker
        'BackgroundWorker for folder dialog
        Private bw_folderDialog As BackgroundWorker

#Region "Constructor"

        ''' <summary>
        ''' Common setup that both other constructors chain to with Me.New(): logger, window size,
        ''' the regulation-contacts service built from the shared connection, the API link and the
        ''' license id, and the Load handler that navigates the browser.
        ''' </summary>
        Public Sub New()
            logger = log4net.LogManager.GetLogger(GetType(PacketRequestForm))
            InitializeLayout()
            Dim licenseId As String = LicenseService.License.license_id
            regulationContactBO = New RegulationContactsBO(DB.g_Connection, APIStorageLinks.LinkUrl, licenseId)
            AddHandler Me.Load, AddressOf OnFormLoad
        End Sub

        ''' <summary>
        ''' Finds the debtor, manager and procedure from the first manager-procedure row of
        ''' manprocId. If that lookup returns no rows, indexing row 0 throws before the form is
        ''' built.
        ''' </summary>
        Public Sub New(ByVal manprocId As Guid, Optional ByVal role As PartyRole = PartyRole.Debtor, Optional ByVal requestTypes As DBCommon.RequestTypeEnum() = Nothing)
            Me.New()
            Dim manproc As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(manprocId)
            Me.manproc_id = manprocId
            Me.deptor_id = manproc.ManagerProcedure(0).deptor_id
            Me.manager_id = manproc.ManagerProcedure(0).manager_id
            Me.procedure_id = manproc.ManagerProcedure(0).procedure_id
            Me.deptorName = DeptorBO.GetDeptorName(Me.deptor_id, Nothing, Nothing)
            mType = role

            ' Both helpers receive this form, so the generator and mail-out code can call back
            ' into it, for example to show dialogs over it.
            _batchGenerator = New RequestBatchGenerator(Me, manprocId, deptor_id, role, False)
            _MailOutHelper = New MailOutGenerator(Me, manprocId)
            Me.m_requestTypes = requestTypes

            ' The title also serves as the screen name sent to the analytics tracker below and
            ' again in OnFormLoad.
            Select Case role
                Case PartyRole.Spouse
                    Me.Text = "Пакетная генерация запросов — запросы по супругам"

                Case PartyRole.Subsidiary
                    Me.Text = "Пакетная генерация запросов — субсидиарная ответственность"
                Case Else
                    Me.Text = "Пакетная генерация запросов"
            End Select

            drdeptor = DeptorBO.GetById(Me.deptor_id).Deptor(0)
            GoogleAnalytics.Instance().SendScreen(Me.Text)
        End Sub

        ''' <summary>
        ''' Same setup as the constructor above, but the caller supplies the manager, debtor and
        ''' procedure ids, so the manager-procedure row is not read.
        ''' </summary>
        Public Sub New(ByVal manprocId As Guid, ByVal managerId As Guid, ByVal deptorId As Guid, ByVal procedureId As Guid, Optional ByVal role As PartyRole = PartyRole.Debtor, Optional ByVal requestTypes As DBCommon.RequestTypeEnum() = Nothing)
            Me.New()
            Me.manproc_id = manprocId
            Me.deptor_id = deptorId
            Me.manager_id = managerId
            Me.procedure_id = procedureId
            Me.deptorName = DeptorBO.GetDeptorName(Me.deptor_id, Nothing, Nothing)
            mType = role

            _batchGenerator = New RequestBatchGenerator(Me, manprocId, deptor_id, role, False)
            _MailOutHelper = New MailOutGenerator(Me, manprocId)
            Me.m_requestTypes = requestTypes

            Select Case role
                Case PartyRole.Spouse
                    Me.Text = "Пакетная генерация запросов — запросы по супругам"

                Case PartyRole.Subsidiary
                    Me.Text = "Пакетная генерация запросов — субсидиарная ответственность"
                Case Else
                    Me.Text = "Пакетная генерация запросов"
            End Select

            drdeptor = DeptorBO.GetById(Me.deptor_id).Deptor(0)
            GoogleAnalytics.Instance().SendScreen(Me.Text)
        End Sub

        ''' <summary>
        ''' Настройки формы
        ''' </summary>
        Public Sub InitializeLayout()
            ' Sizes the window from the working area of the screen the form is on. Up to 1024
            ' pixels wide, it takes the full width; up to 768 high, the height minus 20. On a
            ' wider screen the client area becomes 5/6 of the width by 3/4 of the height, divided
            ' by the DPI factor. Example: 1920 x 1040 at 120 dpi gives 1600 x 780, then /1.25 =
            ' 1280 x 624. The MinimumSize of 860 x 900 set here still bounds the final window
            ' size.
            SuspendLayout()

            AutoScaleDimensions = New SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            MinimumSize = New Drawing.Size(860, 900)

            If Screen.FromControl(Me).WorkingArea.Width <= 1024 Then
                Width = Screen.FromControl(Me).WorkingArea.Width
            End If

            If Screen.FromControl(Me).WorkingArea.Height <= 768 Then
                Height = Screen.FromControl(Me).WorkingArea.Height - 20
            End If

            If Screen.FromControl(Me).WorkingArea.Width > 1024 Then
                Dim newHeight As Integer = CType(Screen.FromControl(Me).WorkingArea.Height * 0.75, Integer)
                Dim newWidth As Integer = CType(Screen.FromControl(Me).WorkingArea.Width * (5 / 6), Integer)

                Using g As Drawing.Graphics = Me.CreateGraphics()
                    Dim dpi As Integer = CType(g.DpiX, Integer)
                    Dim scaleFactor As Double = 1

                    ' At 96 dpi or below the factor stays 1, so sizes are never enlarged for
                    ' low-DPI screens.
                    If dpi > 96 Then
                        scaleFactor = dpi / 96
                    End If

                    newHeight = CType(newHeight / scaleFactor, Integer)
                    newWidth = CType(newWidth / scaleFactor, Integer)
                End Using

                Me.ClientSize = New Drawing.Size(newWidth, newHeight)
            End If

            MinimizeBox = False
            StartPosition = FormStartPosition.CenterScreen

            ' False skips an immediate layout pass; layout happens when the form is shown.
            ResumeLayout(False)
        End Sub

#End Region

#Region "Initialization form"

        ''' <summary>
        ''' Navigating here, not in the constructor, means the page starts loading only once the
        ''' form exists. The page then pulls its data through GetViewContent.
        ''' </summary>
        Public Sub OnFormLoad(sender As Object, e As EventArgs)
            WebBrowser.Navigate(PathHelper.PacketRequestHtmlPath)
            SetContextMenuItemForInputElement()

            SendScreenToGoogleAnalitycs(Text)
        End Sub

#End Region

        Public Overrides Function GetFormName() As String
            Return "srequest"
        End Function

        Public Overrides Sub CloseForm()
            Close()
        End Sub

        ''' <summary>
        ''' Вывод отладочных сообщений
        ''' </summary>
        Public Sub LogDebug(message As String) Implements IExternalPacketRequest.LogDebug
        End Sub

        Public Function GetViewName() As String Implements IExternalPacketRequest.GetViewName
            Return "SRequest"
        End Function

        ''' <summary>
        ''' Opens the court ruling file of the procedure, but only when the procedure has a start
        ''' date. The ruling is looked up by its stored id first, then by the manager-assignment
        ''' date. The stored relative path is appended to the file-storage root, and the file is
        ''' opened with the shell's default program.
        ''' </summary>
        Public Sub OpenProcedureDocCopy() Implements IExternalPacketRequest.OpenProcedureDocCopy
            Dim mp_dr As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureBO.GetByManProcId(manproc_id).ManagerProcedure(0)
            If (Not mp_dr.Isprocedure_startNull) Then
                Dim assigned_manager_date As Date = mp_dr.assigned_manager_date
                Dim manproc_id As Guid = mp_dr.manproc_id
                Dim cdi As CourtDocInfo = Nothing
                If (Not mp_dr.Isopen_proc_court_doc_idNull) Then
                    cdi = CourtDocumentsBO.GetCourtDocumentsInfoById(mp_dr.open_proc_court_doc_id)
                End If

                If IsNothing(cdi) Then
                    cdi = CourtDocumentsBO.GetCourtDocByDateAndManProcId(assigned_manager_date, manproc_id)
                End If

                Dim filePath As String = Nothing
                If (cdi IsNot Nothing) Then
                    filePath = Settings.Instance.AConnectedFMRoot + cdi.FilePath
                End If
                ' Both a missing court document and a missing file on disk end in the same
                ' warning, which quotes the assignment date.
                If filePath Is Nothing OrElse (Not File.Exists(filePath)) Then
                    Alert.Warning(Me, "Файл определения суда об утверждении управляющего на дату " + assigned_manager_date.ToShortDateString() + " не найден на диске.")
                    Exit Sub
                End If

                Process.Start(filePath)
            End If
        End Sub

        ''' <summary>
        ''' JSON of GetViewState; the page calls this once loaded to fill its template fields.
        ''' </summary>
        Public Function GetViewContent() As String Implements IExternalPacketRequest.GetViewContent
            Return jss.Serialize(GetViewState())
        End Function

        ''' <summary>
        ''' Returns the raw page HTML from the same path OnFormLoad navigates to. File.ReadAllText
        ''' throws if the file is missing.
        ''' </summary>
        Public Function LoadPacketRequestForm() As String Implements IExternalPacketRequest.LoadPacketRequestForm
            Dim strAnswer As String
            Dim htmlPath As String = PathHelper.PacketRequestHtmlPath
            If Not String.IsNullOrEmpty(htmlPath) Then
                strAnswer = File.ReadAllText(htmlPath)
            Else
                Throw New Exception($"Не найден файл: {htmlPath}")
            End If

            Return strAnswer
        End Function

        ''' <summary>
        ''' Возвращает номер последнего исходящего в формате json
        ''' </summary>
        Public Function GetLastMailOutNumber() As String Implements IExternalPacketRequest.GetLastMailOutNumber
            ' Returns a JSON array of three numbers: the last outgoing number, the total outgoing
            ' count, and the count for the current year. The last number is the next free one
            ' minus 1, so with 15 as next it reports 14. Any failure becomes one fixed-message
            ' exception for the page.
            Try
                Dim manprocId As Guid = manproc_id
                Dim timeProvider As ITimeProvider = New SimpleTimeProvider()
                Dim lastMailOut = MailOutBO.GetNextMailNumberSimply(manprocId) - 1
                Dim countMailOut = MailOutBO.GetCountMail(manprocId)
                Dim countMailOutInYear = MailOutBO.GetCountMailInYear(manprocId, timeProvider)

                Return jss.Serialize({lastMailOut, countMailOut, countMailOutInYear})
            Catch ex As Exception
                Throw New Exception("Ошибка при получении последнего номера исходящего")
            End Try
        End Function

        Public Sub PrintRequestArgs(actions As String, content As String) Implements IExternalPacketRequest.PrintRequestArgs
            Try

                ' actions is a JSON string array that only feeds the analytics label. Each item is
                ' followed by "_", so ["a","b"] gives "a_b_". Errors here are swallowed and the
                ' Finally block always runs PrintRequest.
                Dim collection As String() = jss.Deserialize(Of String())(actions)
                If Not collection Is Nothing And collection.Length > 0 Then
                    Dim sb = New StringBuilder
                    For Each item In collection
                        sb.AppendFormat("{0}_", item)
                    Next
                    GoogleAnalytics.Instance.SendAction("Пакетная генерация запросов", "Печать", sb.ToString)
                End If
            Catch ex As Exception
            Finally
                PrintRequest(content)
            End Try
        End Sub

#Region "Save as Images"
        ''' <summary>
        ''' Сохранение в формате PDF
        ''' </summary>
        Public Sub SaveAsPDF(items As String, savePath As String, fileType As String, addHeader As Boolean, singleFile As Boolean, Optional pathInTreeElements As String = "") Implements IExternalPacketRequest.SaveAsPDF
            ' Saves the package as files through the batch generator on a worker thread and
            ' blocks, pumping messages, until the worker ends. The worker is created fresh on each
            ' call, so IsBusy is always False before the start. The two branches differ only in
            ' savePath: one plain path for a single file, or a JSON value parsed by Json.NET when
            ' each request goes to its own file. The items JSON is parsed the same way and handed
            ' to GenerateRequests inside an anonymous object.
            bw_request = New BackgroundWorker()
            bw_request.WorkerSupportsCancellation = True
            AddHandler bw_request.DoWork, AddressOf bw_imgSave_DoWork
            If singleFile Then
                Dim workerArgs As Object = New With {.Items = JsonConvert.DeserializeObject(items), .Path = savePath, .FileType = fileType, .AddHeader = addHeader, .SingleFile = singleFile, .PathInTreeElements = pathInTreeElements}
                If bw_request.IsBusy <> True Then
                    Progress.Start(Me, "Печать запросов", "Сохраняем одним файлом", True)
                    bw_request.RunWorkerAsync(workerArgs)
                    ' The statistics counter is sent as soon as the worker starts, without waiting
                    ' for the result.
                    IncrementImageCounter()
                End If

                ' Application.DoEvents keeps the form and the browser responsive while this script
                ' call stays inside the method, so the page gets control back only after saving
                ' ends.
                Do While bw_request.IsBusy
                    Application.DoEvents()
                Loop
            Else
                Dim workerArgs As Object = New With {.Items = JsonConvert.DeserializeObject(items), .Path = JsonConvert.DeserializeObject(savePath), .FileType = fileType, .AddHeader = addHeader, .SingleFile = singleFile, .PathInTreeElements = pathInTreeElements}
                If bw_request.IsBusy <> True Then
                    Progress.Start(Me, "Печать запросов", "Сохраняем отдельными файлами", True)
                    bw_request.RunWorkerAsync(workerArgs)
                    IncrementImageCounter()
                End If

                Do While bw_request.IsBusy
                    Application.DoEvents()
                Loop
            End If
        End Sub

        ''' <summary>
        ''' Maps the role to its save statistic; a role other than these three sends nothing.
        ''' </summary>
        Private Sub IncrementImageCounter()
            Dim controller = CType(GARTAROBaseController.Instance, MainMenuController)

            Select Case mType
                Case PartyRole.Debtor
                    controller.SendDatamartStatistic(DMStatisticSections.p_MeetingsDaily)
                Case PartyRole.Spouse
                    controller.SendDatamartStatistic(DMStatisticSections.p_MeetingsCreditors)
                Case PartyRole.Subsidiary
                    controller.SendDatamartStatistic(DMStatisticSections.p_MeetingsRegistry)
            End Select

        End Sub

        ''' <summary>
        ''' Runs on a pool thread; e.Argument is the anonymous object built in SaveAsPDF.
        ''' </summary>
        Private Sub bw_imgSave_DoWork(sender As Object, e As DoWorkEventArgs)
            _batchGenerator.GenerateRequests(e.Argument)
        End Sub

        ''' <summary>
        ''' Проверяется наличие пути для сохранения
        ''' </summary>
        Public Function ValidatePath(folderPath As String) As Boolean Implements IExternalPacketRequest.ValidatePath
            Return _batchGenerator.FolderExists(folderPath)
        End Function

        ''' <summary>
        ''' проверяется наличие пути для сохранения файлов и если его не существует, то выдаем вопрос о его создании
        ''' </summary>
        Public Function AskAndCreateDirectory(folderPath As String) As Boolean Implements IExternalPacketRequest.AskAndCreateDirectory
            Return _batchGenerator.EnsureFolderExists(folderPath)
        End Function

#End Region

#Region "Print"

        ''' <summary>
        ''' Prints the HTML in content. The print worker disables the form, and the completed
        ''' handler closes the progress window, sends the print statistic and enables the form
        ''' again. Like SaveAsPDF, the method waits in a DoEvents loop, so the caller returns only
        ''' after printing ends.
        ''' </summary>
        Public Sub PrintRequest(content As String) Implements IExternalPacketRequest.PrintRequest
            bw_request = New BackgroundWorker()
            bw_request.WorkerSupportsCancellation = True
            AddHandler bw_request.DoWork, AddressOf bw_print_DoWork
            AddHandler bw_request.RunWorkerCompleted, AddressOf bw_print_RunWorkerCompleted
            If bw_request.IsBusy <> True Then
                ' Start the asynchronous operation.
                Progress.Start(Me, "Печать запросов", "Формируем название файла", True)
                bw_request.RunWorkerAsync(content)
            End If

            Do While bw_request.IsBusy
                Application.DoEvents()
            Loop
        End Sub

        Private Sub bw_print_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs)
            Progress.CloseP()
            Dim controller = CType(GARTAROBaseController.Instance, MainMenuController)

            Select Case mType
                Case PartyRole.Debtor
                    controller.SendDatamartStatistic(DMStatisticSections.p_MeetingsDailyPrint)
                Case PartyRole.Spouse
                    controller.SendDatamartStatistic(DMStatisticSections.p_MeetingsCreditorsPrint)
                Case PartyRole.Subsidiary
                    controller.SendDatamartStatistic(DMStatisticSections.p_MeetingsRegistryPrint)
            End Select

            Me.Enabled = True
        End Sub

        ''' <summary>
        ''' Runs off the UI thread, so cursor and Enabled changes go through Invoke. The temp HTML
        ''' and its "_files" image folder share the name "Пакет_запросов_для_&lt;debtor&gt;_&lt;UTC
        ''' ticks&gt;"; the ticks make each print use new paths.
        ''' </summary>
        Private Sub bw_print_DoWork(sender As Object, e As DoWorkEventArgs)
            Invoke(Sub() Me.Cursor = Cursors.WaitCursor)
            Dim shapeSize As New Drawing.Size

            Try
                Invoke(Sub() Me.Enabled = False)
                Dim fileInscription As String = "Пакет_запросов_для_" & FolderPathHelper.ReplaceInvalidChars(deptorName, "_"c) & "_" & DateTime.UtcNow.Ticks.ToString()

                Dim fullPathForSend As String = Path.Combine(Path.GetTempPath(), $"{fileInscription}.html")

                Progress.ShowMessage($"В файле{vbCrLf}""{fullPathForSend}""")
                Progress.ShowMessage("Формируем HTML файл..")

                'Путь с локальными файлами изображений
                Dim fileFolderPath As String = Path.Combine(Path.GetTempPath(), $"{fileInscription}_files")
                If Not Directory.Exists(fileFolderPath) Then
                    Directory.CreateDirectory(fileFolderPath)
                End If

                Dim template As String = e.Argument.ToString()

                Progress.ShowMessage("Подготавливаем изображения для шаблона..")
                'Сохраняем картинки в "fileFolderPath"
                SaveImages(template, fileFolderPath, shapeSize)
                template = ReplaceHTMLTagsToWordTags(template, fileInscription, fileFolderPath, shapeSize)
                ' The VML and Office namespaces must be on the html element for the v: and o:
                ' shape tags to be read as drawing markup. Regex.Replace changes every "<html" in
                ' the text, not just the first.
                template = Regex.Replace(template, "<html", "<html xmlns:v=""urn:schemas-microsoft-com:vml"" xmlns:o=""urn:schemas-microsoft-com:office:office""")
                ' The File-List and Edit-Time-Data links point Word at the "_files" folder next to
                ' the HTML, the layout Word uses for HTML with attached files. They are added only
                ' once, and only when a <style> tag exists to put them in front of.
                If Not template.Contains("filelist.xml") AndAlso template.Contains("<style>") Then
                    Dim additionalStyleData = "<link rel=""File-List"" href=""" & fileInscription & "_files\filelist.xml"">"
                    additionalStyleData &= "<link rel=""Edit-Time-Data"" href=""" & fileInscription & "_files\editdata.mso"">"
                    additionalStyleData &= "<!--[if !mso]><style>v\:* {behavior:url(#default#VML);}</style><![endif]-->"

                    template = Regex.Replace(template, "<style>", additionalStyleData & "<style>")
                End If

                ' Encoding.UTF8 makes StreamWriter write a byte-order mark, which lets the
                ' Cyrillic text be read as UTF-8 when the file is opened.
                Using sw As New StreamWriter(fullPathForSend, False, Encoding.UTF8)
                    sw.Write(template)
                End Using

                Progress.ShowMessage("..Сформировали HTML файл.")
                ComBO.PrintHtmlWordDocument(fullPathForSend, Me, True)
            Catch ex As Exception
                ' Errors are shown in the progress window instead of being rethrown. The Return
                ' still runs Finally, which restores the cursor.
                Progress.ShowError(Me, ex.Message, ex)
                Return
            Finally
                Invoke(Sub() Me.Cursor = Cursors.Default)
            End Try
        End Sub
#End Region

        ''' <summary>
        ''' Returns fFileName placed inside the outgoing-mail folder of the procedure, creating that
        ''' folder if needed. The Word worker uses the result as a folder, so the final file becomes
        ''' &lt;mail folder&gt;\&lt;name&gt;\&lt;name&gt;.doc.
        ''' </summary>
        Private Function GetFullFileNamePrint(fFileName As String) As String
            Dim foderPath As String = Correspondence.MailFolderLocator.GetMailFolderPath(ManagerProcedureBO.GetByManProcId(manproc_id).ManagerProcedure(0).manproc_id, DBCommon.MailTypeEnum.Outgoing)
            If Not Directory.Exists(foderPath) Then
                Directory.CreateDirectory(foderPath)
            End If
            fFileName = Path.Combine(foderPath, fFileName)

            Return fFileName
        End Function

        ''' <summary>
        ''' Keeps a hidden copy next to the saved document by putting "orig." before the last
        ''' extension: "C:\out\Пакет_1.doc" becomes "C:\out\Пакет_1.orig.doc". Earlier dots in the
        ''' path survive because all parts are joined back with ".". File.Copy without overwrite
        ''' throws IOException if that copy already exists.
        ''' </summary>
        Private Sub CloneWordDocument(filePath As String)
            Dim fileParts = filePath.Split(CType(".", Char()))
            fileParts(fileParts.Count - 1) = "orig." & fileParts(fileParts.Count - 1)
            Dim origFilePath = String.Join(".", fileParts)
            File.Copy(filePath, origFilePath)
            File.SetAttributes(origFilePath, File.GetAttributes(origFilePath) Or FileAttributes.Hidden)
        End Sub

        ''' <summary>
        ''' Finds a free suffix for a package name, starting at "_1". The name counts as taken if
        ''' &lt;mail folder&gt;\&lt;name&gt;_N exists as a folder (where the final .doc goes) or
        ''' &lt;temp&gt;\&lt;name&gt;_N.doc exists as a file. Example: if "X_1" and "X_2" exist in
        ''' the mail folder, the result is "X_3".
        ''' </summary>
        Private Function GetComputedFileName(fileName As String) As String
            Dim index = 1
            Dim fFileName As String = fileName & "_" & index.ToString()
            Dim foderPath As String = Correspondence.MailFolderLocator.GetMailFolderPath(ManagerProcedureBO.GetByManProcId(manproc_id).ManagerProcedure(0).manproc_id, DBCommon.MailTypeEnum.Outgoing)
            If Not Directory.Exists(foderPath) Then
                Directory.CreateDirectory(foderPath)
            End If
            Dim FullFileName As String = Path.Combine(foderPath, fFileName)
            Dim origFullFileName As String = Path.Combine(Path.GetTempPath(), $"{fFileName}.doc")

            Do While Directory.Exists(FullFileName) OrElse File.Exists(origFullFileName)
                index += 1
                fFileName = fileName & "_" & index.ToString()
                FullFileName = Path.Combine(foderPath, fFileName)
                origFullFileName = Path.Combine(Path.GetTempPath(), $"{fFileName}.doc")
            Loop

            Return fFileName
        End Function

        ''' <summary>
        ''' Reads a PacketRequestBody JSON. Content is the request HTML, stored in a variable called
        ''' fileName. Both names are reset first so values from an earlier call are not reused in
        ''' the next file name. The Finally block opens Word even if analytics fails, but only when
        ''' the JSON gave non-empty content, so a parse error opens nothing.
        ''' </summary>
        Public Sub OpenRequestWordArgs(strargs As String) Implements IExternalPacketRequest.OpenRequestWordArgs
            Dim fileName As String = String.Empty
            Try
                Dim requestData = JsonConvert.DeserializeObject(Of PacketRequestBody)(strargs)
                fileName = requestData.Content
                mSpouseName = String.Empty
                If (Not String.IsNullOrEmpty(requestData.SpouseName)) Then
                    mSpouseName = requestData.SpouseName
                End If
                mControlPersonName = String.Empty
                If (Not String.IsNullOrEmpty(requestData.ControlPersonName)) Then
                    mControlPersonName = requestData.ControlPersonName
                End If
                If (Not requestData.DocumentList Is Nothing) AndAlso requestData.DocumentList.Any Then
                    Dim listGoogleAction As String = String.Join("_", requestData.DocumentList)
                    GoogleAnalytics.Instance.SendAction("Пакетная генерация запросов", "Редактирование", listGoogleAction)
                End If
            Catch ex As Exception
                logger.Error("Ошибка при формировании пакета запросов на редактирование", ex)
            Finally
                If (Not String.IsNullOrEmpty(fileName)) Then
                    OpenRequrestWord(fileName)
                End If

            End Try

        End Sub

#Region "OpenRequrestWord"
        ''' <summary>
        ''' Turns request HTML into a Word document and opens it; fFileName carries the HTML, not a
        ''' path. The form is disabled here and enabled again in the completed handler; the DoEvents
        ''' loop keeps the call blocking until then.
        ''' </summary>
        Public Sub OpenRequrestWord(fFileName As String) Implements IExternalPacketRequest.OpenRequrestWord
            bw_request = New BackgroundWorker()
            bw_request.WorkerSupportsCancellation = True
            AddHandler bw_request.DoWork, AddressOf bw_OpenRequest_DoWork
            AddHandler bw_request.RunWorkerCompleted, AddressOf bw_OpenRequest_RunWorkerCompleted
            If bw_request.IsBusy <> True Then
                Me.Enabled = False
                ' Start the asynchronous operation.
                Progress.Start(Me, "Редактирование шаблона", "Формируем название файла", True)
                bw_request.RunWorkerAsync(fFileName)
            End If

            Do While bw_request.IsBusy
                Application.DoEvents()
            Loop
        End Sub

        ''' <summary>
        ''' Exceptions that escaped the worker arrive here as e.Error and are logged and shown. The
        ''' edit statistic is still sent and the form is enabled in every case.
        ''' </summary>
        Public Sub bw_OpenRequest_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs)
            Progress.CloseP()
            If e.Error IsNot Nothing Then
                logger.Error("Ошибка при формировании пакета запросов на редактирование", e.Error)
                Alert.Warning(Me, e.Error.Message)
            End If
            Dim controller = CType(GARTAROBaseController.Instance, MainMenuController)

            Select Case mType
                Case PartyRole.Debtor
                    controller.SendDatamartStatistic(DMStatisticSections.p_MeetingsDailyEdit)
                Case PartyRole.Spouse
                    controller.SendDatamartStatistic(DMStatisticSections.p_MeetingsCreditorsEdit)
                Case PartyRole.Subsidiary
                    controller.SendDatamartStatistic(DMStatisticSections.p_MeetingsRegistryEdit)
            End Select

            Me.Enabled = True
        End Sub

        ''' <summary>
        ''' Builds the temp HTML and "_files" folder, converts them with ComBO.HtmlToWord, copies
        ''' the result into the outgoing-mail folder with a hidden original, and opens it. Only
        ''' PathTooLongException is caught here; any other exception goes to the BackgroundWorker
        ''' and is reported by bw_OpenRequest_RunWorkerCompleted.
        ''' </summary>
        Public Sub bw_OpenRequest_DoWork(sender As Object, e As DoWorkEventArgs)
            Dim shapeSize As New Drawing.Size
            Try
                Dim jsonData As String = e.Argument.ToString()

                Me.Cursor = Cursors.WaitCursor
                Dim fileInscription As String = String.Empty
                ' Name patterns by role: spouse "Пакет_запросов_для_<spouse>_(<debtor>)_<date>",
                ' subsidiary "Пакет_запросов_по_КДЛ_<person>_(<debtor>)_<date>", otherwise
                ' "Пакет_запросов_для_<debtor>_<date>". Each goes through GetComputedFileName,
                ' which adds the free "_N" suffix.
                If (mType = PartyRole.Spouse) Then
                    fileInscription = GetComputedFileName("Пакет_запросов_для_" & FolderPathHelper.ReplaceInvalidChars(mSpouseName, "_"c) & "_(" & FolderPathHelper.ReplaceInvalidChars(deptorName, "_"c) & ")_" & DateTime.UtcNow.ToShortDateString)
                ElseIf (mType = PartyRole.Subsidiary) Then
                    fileInscription = $"Пакет_запросов_по_КДЛ_{FolderPathHelper.ReplaceInvalidChars(mControlPersonName, "_"c)}_({FolderPathHelper.ReplaceInvalidChars(deptorName, "_"c)})_{DateTime.UtcNow.ToShortDateString}"
                    fileInscription = GetComputedFileName(fileInscription)
                Else
                    fileInscription = GetComputedFileName("Пакет_запросов_для_" & FolderPathHelper.ReplaceInvalidChars(deptorName, "_"c) & "_" & DateTime.UtcNow.ToShortDateString)
                End If

                Dim fullPathForSend As String = Path.Combine(Path.GetTempPath(), $"{fileInscription}.html")

                ' At 255 characters or more, the HTML name is replaced by the base name of a fresh
                ' Path.GetTempFileName file, which creates an empty .tmp file in the temp folder.
                ' The "_files" folder below keeps the long name, matching the links added to the
                ' HTML.
                If fullPathForSend.Length >= 255 Then
                    fullPathForSend = Path.GetFileNameWithoutExtension(Path.GetTempFileName) + ".html"
                End If

                'Путь с локальными файлами изображений
                Dim fileFolderPath As String = Path.Combine(Path.GetTempPath(), $"{fileInscription}_files")
                If Not Directory.Exists(fileFolderPath) Then
                    Directory.CreateDirectory(fileFolderPath)
                End If

                Progress.ShowMessage("Подготавливаем изображения для шаблона..")
                'Сохраняем картинки в "fileFolderPath"
                SaveImages(jsonData, fileFolderPath, shapeSize)
                jsonData = ReplaceHTMLTagsToWordTags(jsonData, fileInscription, fileFolderPath, shapeSize)
                Progress.ShowMessage("..Подготовили изображения для шаблона")

                jsonData = Regex.Replace(jsonData, "<html", "<html xmlns:v=""urn:schemas-microsoft-com:vml"" xmlns:o=""urn:schemas-microsoft-com:office:office""")
                If Not jsonData.Contains("filelist.xml") AndAlso jsonData.Contains("<style>") Then
                    Dim additionalStyleData = "<link rel=""File-List"" href=""" & fileInscription & "_files\filelist.xml"">"
                    additionalStyleData &= "<link rel=""Edit-Time-Data"" href=""" & fileInscription & "_files\editdata.mso"">"
                    additionalStyleData &= "<!--[if !mso]><style>v\:* {behavior:url(#default#VML);}</style><![endif]-->"

                    jsonData = Regex.Replace(jsonData, "<style>", additionalStyleData & "<style>")
                End If

                Progress.ShowMessage("Формируем HTML файл..")
                Using sw As New StreamWriter(fullPathForSend, False, Encoding.UTF8)
                    sw.Write(jsonData)
                End Using

                Progress.ShowMessage("..Сформировали HTML файл.")
                Dim htmlToWord = ComBO.HtmlToWord(fullPathForSend, True)

                ' The logo and the image manifest go into the same folder as the saved images,
                ' after conversion; GeneratorUtil receives the full list of image names.
                GeneratorUtil.WriteLogo(manager_id, fileFolderPath, New ArrayList(m_ProcessCases))
                GeneratorUtil.WriteImageManifest(New ArrayList(m_ProcessCases), Util.ConvertLongToGuid(166L), fileFolderPath, fileFolderPath)

                ' The limit of 254 characters is checked on the final path. Beyond it, the
                ' converted file is opened from where HtmlToWord left it, with no copy to the mail
                ' folder and no hidden original.
                Dim finalFileName As String = Path.Combine(GetFullFileNamePrint(fileInscription), fileInscription & ".doc")

                If (finalFileName.Length <= 254) Then
                    If Not Directory.Exists(Path.GetDirectoryName(finalFileName)) Then
                        Directory.CreateDirectory(Path.GetDirectoryName(finalFileName))
                    End If
                    ' Overwrite is allowed because GetComputedFileName already chose a name whose
                    ' folder did not exist.
                    File.Copy(htmlToWord, finalFileName, True)
                    CloneWordDocument(finalFileName)
                    ComBO.OpenWordDocument(finalFileName, True, False, False, False, False, "")
                Else
                    ComBO.OpenWordDocument(htmlToWord, True, False, False, False, False, "")
                End If

            Catch ex As PathTooLongException
                Alert.Warning(Me, ex.Message)
            Finally
                Me.Cursor = Cursors.Default
            End Try
        End Sub
#End Region

#Region "Images"
        ''' <summary>
        ''' Замена в html-коде тэгов обычных изображений на тэги word
        ''' </summary>
        Private Function ReplaceHTMLTagsToWordTags(strHTML As String, fileInscription As String, fileFolderPath As String, shapeSize As Drawing.Size) As String
            ' Returns the HTML with CRLFs turned into spaces and the manager sign changed into
            ' Word VML shapes; only the "manager_sign.png" entry is handled. First each sign
            ' container div, up to its first closing </div>, is replaced by a shape. Then each
            ' <img data-src='manager_sign.png' ... /> tag becomes "<br/>" plus a shape. On error
            ' the text processed so far is logged and returned.
            Dim documentPath As String = PathWithOutHTTP(strHTML)

            Try
                For Each pathImgInHtml As String In m_ProcessCases
                    If pathImgInHtml = "manager_sign.png" Then

                        Dim signContainerRegex = New Regex("(<div class=""manager-sign-img-container"")(.*?)(</div>)", (RegexOptions.IgnoreCase Or RegexOptions.Multiline))

                        If (signContainerRegex.IsMatch(documentPath)) Then
                            Dim matches As MatchCollection = signContainerRegex.Matches(documentPath)

                            For Each m As Match In matches
                                Dim searchdivStyle As Regex = New Regex("(?<=(<div\sclass=)(.*?)(left:\s))(.*?)(?=;)", (RegexOptions.IgnoreCase Or RegexOptions.Multiline))
                                documentPath = documentPath.Replace(m.Value, GeneratorUtil.CreateShapeTagById(pathImgInHtml, shapeSize.Width, shapeSize.Height, m_ProcessCases.Count.ToString(), fileInscription & "_files"))
                            Next
                        End If

                        ' The tag must match exactly: single-quoted data-src and " />" with a
                        ' space. The file name is used unescaped, so its dot matches any
                        ' character.
                        Dim strPatternimg2 As String = "<img data-src='" & pathImgInHtml & "'(.*?) />"

                        Dim rg2 As New Regex(strPatternimg2)
                        ' The match is tested against the original HTML, but the replacement is
                        ' made in the text already changed above.
                        If (rg2.Match(strHTML).Success) Then
                            Dim newtagWord As String = "<br/>" & GeneratorUtil.CreateShapeTagById(pathImgInHtml, shapeSize.Width, shapeSize.Height, m_ProcessCases.Count.ToString(), fileInscription & "_files")
                            documentPath = Regex.Replace(documentPath, strPatternimg2, newtagWord)
                        End If
                    End If
                Next

            Catch ex As Exception
                logger.ErrorFormat("Ошибка при замене html-тэгов на word-тэги: {0}", ex)
            End Try
            Return documentPath
        End Function

        ''' <summary>
        ''' Always returns "0pt", whatever value is passed.
        ''' </summary>
        Private Function GetCssMarginLeft(value As String) As String
            Return "0pt"
        End Function

        ''' <summary>
        ''' Удаление в HTML-коде символов перевода строки
        ''' </summary>
        ''' <param name="strHTML"></param>
        ''' <returns>Возвращает код без символов перевода строки</returns>
        Private Function PathWithOutHTTP(strHTML As String) As String

            ' Only CR+LF pairs become spaces; a lone LF stays, and the ends are trimmed: "a" &
            ' vbCrLf & "b " gives "a b".
            PathWithOutHTTP = strHTML.Replace(vbCrLf, " ").Trim()

        End Function

        ''' <summary>
        ''' Сохраняем изображения во временную папку
        ''' </summary>
        Private Sub SaveImages(strHTML As String, tempFolder As String, Optional ByRef shapeSize As Drawing.Size = Nothing)
            ' For each known image name that appears as a matching img tag in strHTML, loads the
            ' image and saves it as PNG under tempFolder with the same name. Barcodes come from
            ' IconList; the sign comes from the manager's stored bytes and is skipped when null.
            ' shapeSize is ByRef and takes the scaled size of each saved image in turn, so the
            ' caller keeps the size of the last one. One try block wraps the whole loop, so one
            ' failure logs and skips all remaining images.
            Try
                Dim img As Drawing.Image = Nothing

                For Each pathImgInHtml As String In m_ProcessCases
                    img = Nothing
                    Dim strPatternimg As String = "<img data-src='" & pathImgInHtml & "'(.*?) />"
                    Dim processDocument As New Regex(strPatternimg)

                    If processDocument.Match(strHTML).Success = True Then

                        Select Case pathImgInHtml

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
                            Case "manager_sign.png"

                                Dim managerRow As ManagerDS.ManagerRow = ManagerBO.GetById(Me.manager_id).Manager(0)
                                If Not managerRow.Issign_imageNull Then
                                    img = Drawing.Image.FromStream(New MemoryStream(managerRow.sign_image))
                                End If

                        End Select

                        If Not IsNothing(img) Then
                            Dim filePathTmpShp As String = Path.Combine(tempFolder, pathImgInHtml)
                            If (Not IsNothing(shapeSize)) Then
                                shapeSize = GeneratorUtil.ProportionalScaleImage(img, thumbWidth, thumbHeight, 0.0)
                            End If

                            img.Save(filePathTmpShp, Drawing.Imaging.ImageFormat.Png)
                            ' Only the sign image, which this method creates from a stream, is
                            ' disposed here.
                            If pathImgInHtml = "manager_sign.png" Then
                                img.Dispose()
                                img = Nothing
                            End If
                        End If
                    End If
                Next
            Catch ex As Exception
                logger.ErrorFormat("Ошибка при сохранении изображений во временную папку: {0}", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Builds Word HTML for one picture: a VML shape inside an "[if gte vml 1]" conditional
        ''' comment, and a plain &lt;img&gt; fallback for readers without VML. The sign gets a fixed
        ''' absolute box of 86.25pt x 36pt, which is 115 x 48 pixels at 96 dpi (1pt = 4/3 px), the
        ''' same size as its fallback img. Other images use the given pixel width and height.
        ''' </summary>
        Private Function CreateShapeTag(imgName As String, shapeWidth As Integer, shapeHeight As Integer, imageNumber As Integer, fileFolderPath As String, Optional marginLeft As String = "0pt") As String
            Dim imageNumberFormatted As String = String.Format("{0:0000}", imageNumber.ToString)

            Dim shapeTag As New StringBuilder()

            If imgName = "manager_sign.png" Then

                shapeTag.Append("<!--[if gte vml 1]>")
                ' spt 75 is the VML picture-frame shape type; the formulas and the locked aspect
                ' ratio define how the image fills the frame.
                shapeTag.Append("<v:shapetype id=""_x0000_t75"" coordsize=""21600, 21600"" o:spt=""75"" o:preferrelative=""t"" path=""m@4@5L@4@11@9@11@9@5xe"" filled=""f"" stroked=""f"">")
                shapeTag.Append("<v:stroke joinstyle=""miter""/>")
                shapeTag.Append("<v:formulas>")
                shapeTag.Append("<v:f eqn=""If lineDrawn pixelLineWidth 0""/>")
                shapeTag.Append("<v:f eqn = ""sum @0 1 0""/>")
                shapeTag.Append("<v:f eqn=""sum 0 0 @1""/>")
                shapeTag.Append("<v:f eqn = ""prod @2 1 2""/>")
                shapeTag.Append("<v:f eqn=""prod @3 21600 pixelWidth""/>")
                shapeTag.Append("<v:f eqn = ""prod @3 21600 pixelHeight""/>")
                shapeTag.Append("<v:f eqn=""sum @0 0 1""/>")
                shapeTag.Append("<v:f eqn = ""prod @6 1 2""/>")
                shapeTag.Append("<v:f eqn=""prod @7 21600 pixelWidth""/>")
                shapeTag.Append("<v:f eqn = ""sum @8 21600 0""/>")
                shapeTag.Append("<v:f eqn=""prod @7 21600 pixelHeight""/>")
                shapeTag.Append("<v:f eqn = ""sum @10 21600 0""/>")
                shapeTag.Append("</v:formulas>")
                shapeTag.Append("<v:path o:extrusionok=""f"" gradientshapeok=""t"" o:connecttype=""rect""/>")
                shapeTag.Append("<o:lock v:ext=""edit"" aspectratio=""t""/>")
                shapeTag.Append("</v:shapetype>")

                shapeTag.Append("<v:shape id=""_x0000_i" + imageNumberFormatted + """ o:spid=""_x0000_s1026"" type=""#_x0000_t75"" style='position:absolute;left:0;text-align:left;")
                shapeTag.Append("margin-left:" + marginLeft + ";margin-top:3.35pt;width:86.25pt;height:36pt;z-index:251659264;visibility:visible; mso-position-horizontal-relative:text;mso-position-vertical-relative:text; mso-width-relative:page;mso-height-relative:page'>")
                shapeTag.Append("<v:imagedata src=""" & fileFolderPath & "\" & imgName & """ o:title=""img""/>")
                shapeTag.Append("</v:shape>")
                shapeTag.Append("<![endif]-->")

                shapeTag.Append("<![if !vml]>")
                shapeTag.Append("<span style='mso-ignore:vglayout; position:absolute;z-index:251659264;left:0px;margin-left:154px;margin-top: 5px;width:115px;height:48px'><img width=115 height=48 src=""" & fileFolderPath & "\" & imgName & """ v:shapes=""_x0000_i" + imageNumberFormatted + """></span>")
                shapeTag.Append("<![endif]>")

            Else

                shapeTag.Append("<!--[if gte vml 1]>")
                shapeTag.Append("<v:shape id=""_x0000_i" + imageNumberFormatted + """")
                shapeTag.Append(" type=""#_x0000_t75""")
                shapeTag.Append(" style='width:" & shapeWidth & "px; height:" & shapeHeight & "px; color: ffffff;'")
                shapeTag.Append(" o:allowoverlap=""f"">")
                shapeTag.Append("<v:imagedata src=""" & fileFolderPath & "\" & imgName & """ o:title=""img" + imageNumberFormatted + """ />")
                shapeTag.Append("</v:shape>")
                shapeTag.Append("<![endif]-->")

                shapeTag.Append("<![if !vml]>")
                shapeTag.Append("<img src=""" & fileFolderPath & "\" & imgName & """ v:shapes=""_x0000_i" + imageNumberFormatted + """>")
                shapeTag.Append("<![endif]>")

            End If

            Return shapeTag.ToString
        End Function

#End Region

#Region "Mail Out"
        ''' <summary>
        ''' The JSON gives the recipients and the report kind; MailOutGenerator creates the
        ''' outgoing-mail entries for them under the current role.
        ''' </summary>
        Public Sub AddToMailOut(argument As String) Implements IExternalPacketRequest.AddToMailOut
            Dim model As PacketRequestMailOutModel = JsonConvert.DeserializeObject(Of PacketRequestMailOutModel)(argument)

            _MailOutHelper.CreateMailOuts(model.Recipients, True, False, String.Empty, mType, model.MeasureReportType, Nothing, Guid.Empty)
        End Sub

#End Region

#Region "Get Data From Lookoup"
        ''' <summary>
        ''' Opens a multi-select contact picker whose filters depend on lookupType: "ifns", "court",
        ''' "gibdd" or any other value for all contacts. Only the first selected contact is turned
        ''' into an addressee JSON. Cancel gives "{}". An empty selection fails while the address is
        ''' built and, like any other error, becomes the fixed "Ошибка при выборе организации"
        ''' exception.
        ''' </summary>
        Public Function GetDataFromLookup(lookupType As String) As String Implements IExternalPacketRequest.GetDataFromLookup
            Dim jsonAnswer As String
            Try
                Dim settingsLookup As LookupSettings

                Select Case lookupType
                    Case "ifns"
                        settingsLookup = New LookupSettings("Выбор ИФНС", {LFilters.ContactsTax, LFilters.Contacts}, TypeLookup.MultiSelect)
                    Case "court"
                        settingsLookup = New LookupSettings("Выбор суда", {LFilters.ContactsJudg, LFilters.Contacts}, TypeLookup.MultiSelect)
                    Case "gibdd"
                        settingsLookup = New LookupSettings("Выбор ГИБДД", {LFilters.ContactsCommissioner, LFilters.Contacts}, TypeLookup.MultiSelect)
                    Case Else
                        settingsLookup = New LookupSettings("Выбор контрагента", {LSuiteFilters.ContactsAndChildren}, TypeLookup.MultiSelect)
                End Select

                Dim lookupForm = New FormLookup(settingsLookup)
                If (lookupForm.ShowDialog = DialogResult.OK) Then
                    Dim selectedRows As IEnumerable(Of ContactDS.ContactRow) = lookupForm.MyState.SelectRows(True).Cast(Of ContactDS.ContactRow)()
                    jsonAnswer = GetCommonAddresseeModel(selectedRows)
                Else
                    jsonAnswer = "{}"
                End If
            Catch ex As Exception
                Throw New Exception("Ошибка при выборе организации")
            End Try

            Return jsonAnswer
        End Function

#End Region

#Region "Print Envelope"
        ''' <summary>
        ''' Builds one envelope per recipient from a JSON list of objects with optional "name",
        ''' "address" and "index" keys, then shows a print preview. returnUserAction is cast
        ''' directly to AddressKind and passed to the sender filler. A missing key leaves that field
        ''' empty. Any error resets the cursor and becomes one fixed exception.
        ''' </summary>
        Public Sub PrintEnvelopes(jsonText As String, Optional returnUserAction As Integer = -1) Implements IExternalPacketRequest.PrintEnvelopes
            Try
                Dim mailType As AddressKind = CType(returnUserAction, AddressKind)
                Me.Cursor = Cursors.WaitCursor

                ' With the two envelope settings named here, the sender line uses the debtor's
                ' short name; otherwise it uses the full name.
                Dim deptorFullName As String = IIf(Settings.Instance.EnvelopeFrom = Settings.EnvelopeFromEnum.EnvelopeFrom_2013_wo_chief OrElse Settings.Instance.EnvelopeFrom = Settings.EnvelopeFromEnum.EnvelopeFrom_2014, CurrentState.DebtorShortName, CurrentState.DebtorName).ToString

                Dim deptor = DeptorBO.GetById(deptor_id).Deptor(0)
                Dim recipients As List(Of Dictionary(Of String, String)) = jss.Deserialize(Of List(Of Dictionary(Of String, String)))(jsonText)
                If recipients.Count > 0 Then
                    Dim envelopDatas(recipients.Count - 1) As GALRIRIX.PrintEnvelope.Data
                    Dim countDebtor As Integer = 0
                    For Each recipientsItem In recipients
                        Dim envelopData As New GALRIRIX.PrintEnvelope.Data
                        If recipientsItem.ContainsKey("name") Then
                            Dim nameKO As String = recipientsItem("name")
                            envelopData.ToName = nameKO

                            ' When the morpher cannot analyse the name, ToName keeps the
                            ' nominative form set above.
                            Dim nameMorpher = (New Склонятель).Проанализировать(nameKO)
                            If Not nameMorpher Is Nothing Then
                                Dim isHuman As Boolean = nameMorpher.ЯвляетсяФИО
                                Dim IsSuccess As Boolean = False

                                Dim IsMan As Boolean = (nameMorpher.РодЧисло <> 0)
                                ' For the debtor itself, the gender comes from the stored sex
                                ' field, with 0 taken as male by Not CBool. Names starting with
                                ' "ИП ", "ООО " or "ПАО " are inflected as text, others as a
                                ' personal name, all into the dative.
                                If CurrentState.DebtorName = nameKO Then
                                    IsMan = Not CBool(deptor.sex)
                                    If nameKO.StartsWith("ИП ") OrElse nameKO.StartsWith("ООО ") OrElse nameKO.StartsWith("ПАО ") Then
                                        envelopData.ToName = StringUtils.GetTextToPadezh(nameKO, Padezh.Dative)
                                    Else
                                        envelopData.ToName = ExclusionWordsName.GetFIOToPadezh(nameKO, Padezh.Dative, IsMan)
                                    End If
                                Else
                                    ' Other recipients are first checked against the exception
                                    ' list: an exact or prefix match swaps the nominative part for
                                    ' its stored dative and stops. Only without a match is general
                                    ' dative inflection used.
                                    For Each item In ExclusionWordsName.ExclusionKONames()
                                        If nameKO.Equals(item.Nominative()) OrElse nameKO.StartsWith(item.Nominative()) Then
                                            envelopData.ToName = nameKO.Replace(item.Nominative, item.Dative)

                                            IsSuccess = True
                                            Exit For
                                        End If
                                    Next
                                    If Not IsSuccess Then
                                        envelopData.ToName = StringUtils.GetTextToPadezh(nameKO, Padezh.Dative)
                                    End If
                                End If
                            End If

                        Else
                            envelopData.ToName = String.Empty
                        End If

                        If recipientsItem.ContainsKey("address") AndAlso Not String.IsNullOrEmpty(recipientsItem("address")) Then
                            envelopData.ToAddr = recipientsItem("address")
                            ' When the address check says so, the address is sent to the external
                            ' address service. Its inverted envelope form is used only if a full
                            ' address came back; otherwise the raw text stays.
                            If Interop.Probili.ProbiliClient.ProbiliAddressRequest.CheckNeedRequest(recipientsItem("address"), Settings.Instance.ANewPostAddressForm) Then
                                Dim probili As New Interop.Probili.ProbiliClient.ProbiliAddressRequest(Settings.Instance.ALinkAnalytics, LicenseService.License.license_id, Nothing)
                                Dim probilyAddress = probili.RequestAddressModel(recipientsItem("address"))
                                If Not String.IsNullOrEmpty(probilyAddress.FullAddress) Then
                                    envelopData.ToAddr = probili.GetInverseAddressForEnvelope(probilyAddress)
                                End If
                            End If

                        Else
                            envelopData.ToAddr = String.Empty
                        End If

                        If recipientsItem.ContainsKey("index") Then
                            envelopData.ToIndex = recipientsItem("index")
                        Else
                            envelopData.ToIndex = String.Empty
                        End If
                        ' The debtor's sex is passed on only for a physical person; organisations
                        ' get False.
                        If DeptorBO.IsPhysical(deptor) Then
                            EnvelopeBuilder.FillEnvelopeAddress(envelopData, Me.manager_id, procedure_id, mailType, deptorFullName, deptor.sex)
                        Else
                            EnvelopeBuilder.FillEnvelopeAddress(envelopData, Me.manager_id, procedure_id, mailType, deptorFullName, False)
                        End If
                        envelopDatas(countDebtor) = envelopData
                        countDebtor += 1
                    Next

                    GALRIRIX.PrintEnvelopeAPI.PrintEnvelope.ShowPrintPreview(Me, envelopDatas)
                End If
                Me.Cursor = Cursors.Default
            Catch ex As Exception
                Me.Cursor = Cursors.Default
                Throw New Exception("Ошибка при печати конвертов")
            End Try
        End Sub

#End Region

        Public Function Ajax(url As String) As String Implements IExternalPacketRequest.Ajax
            Return AjaxRequest(url)
        End Function

        Public Sub OpenTemplateInfoPage(url As String) Implements IExternalPacketRequest.OpenTemplateInfoPage
            If (Not String.IsNullOrEmpty(url)) Then
                Dim target As Uri = Nothing
                If Uri.TryCreate(url, UriKind.Absolute, target) AndAlso (target.Scheme = Uri.UriSchemeHttp OrElse target.Scheme = Uri.UriSchemeHttps) Then
                    Process.Start(target.AbsoluteUri)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Writes manager fields sent by the page into the database and answers {"success":true} or
        ''' {"success":false,"message":...}. JavaScriptSerializer turns JSON objects into
        ''' dictionaries, and this code reads them late-bound with ContainsKey and indexers. Plain
        ''' fields change only when their value is non-empty, so the page cannot clear them.
        ''' ManagerBO.Update is the last step, so an exception on the way saves nothing.
        ''' </summary>
        Public Function UpdateManagerParametrs(jsonText As String) As String Implements IExternalPacketRequest.UpdateManagerParametrs
            Dim strJSON As String
            Dim js As JavaScriptSerializer = Me.jss
            Dim error_ As String = String.Empty

            Dim args As Object = New Object()
            Try

                args = js.Deserialize(Of Object)(jsonText)
                Dim managerData = ManagerBO.GetById(Me.manager_id)
                Dim manager_row = managerData.Manager(0)
                If (args.ContainsKey("паспортВыдан") AndAlso Not args("паспортВыдан").Equals(String.Empty)) Then
                    manager_row.passport_given = args("паспортВыдан")
                End If
                If (args.ContainsKey("паспортНомер") AndAlso Not args("паспортНомер").Equals(String.Empty)) Then
                    manager_row.passport_number = args("паспортНомер")
                End If
                If (args.ContainsKey("паспортСерия") AndAlso Not args("паспортСерия").Equals(String.Empty)) Then
                    manager_row.passport_series = args("паспортСерия")
                End If
                If (args.ContainsKey("инн") AndAlso Not args("инн").Equals(String.Empty)) Then
                    manager_row.inn = args("инн")
                End If
                If (args.ContainsKey("снилс") AndAlso Not args("снилс").Equals(String.Empty)) Then
                    manager_row.snils = args("снилс")
                End If
                If (args.ContainsKey("телефон") AndAlso Not args("телефон").Equals(String.Empty)) Then
                    manager_row.phone = args("телефон")
                End If
                If (args.ContainsKey("элПочта") AndAlso Not args("элПочта").Equals(String.Empty)) Then
                    manager_row.email = args("элПочта")
                End If
                ' The home address goes both into the flat h_* columns and into an AddressModel
                ' stored as JSON. Parts are joined with ", ": Улица "ул. Ленина", Дом "5", Корпус
                ' "2", Квартира "10" gives "ул. Ленина, 5, 2, 10". Without an "Улица" key, the
                ' parts are appended to the address already stored.
                If args.ContainsKey("домашнийАдресЧасти") Then
                    Dim h_adressJson = args("домашнийАдресЧасти")
                    Dim h_adress_model As New AddressModel()
                    If h_adressJson.ContainsKey("Регион") Then
                        manager_row.h_region = h_adressJson("Регион")
                        h_adress_model.субъект.text = h_adressJson("Регион")
                    End If
                    If h_adressJson.ContainsKey("Город") Then
                        manager_row.h_city = h_adressJson("Город")
                        h_adress_model.город.text = h_adressJson("Город")
                    End If
                    If h_adressJson.ContainsKey("Индекс") Then
                        manager_row.h_index = h_adressJson("Индекс")
                        h_adress_model.индекс = h_adressJson("Индекс")
                    End If
                    If h_adressJson.ContainsKey("Улица") Then
                        manager_row.h_address = ""
                        If Not String.IsNullOrEmpty(h_adressJson("Улица")) Then
                            manager_row.h_address = h_adressJson("Улица")
                        End If
                        h_adress_model.улица.text = h_adressJson("Улица")
                    End If
                    If h_adressJson.ContainsKey("Дом") Then
                        If (Not String.IsNullOrEmpty(h_adressJson("Дом"))) And (Not String.IsNullOrEmpty(manager_row.h_address)) Then
                            manager_row.h_address += ", " + h_adressJson("Дом")
                        Else
                            manager_row.h_address = h_adressJson("Дом")
                        End If
                        h_adress_model.дом += h_adressJson("Дом")
                    End If
                    ' Строение is added only to the flat address; the JSON model has no field set
                    ' for it.
                    If h_adressJson.ContainsKey("Строение") AndAlso Not String.IsNullOrEmpty(h_adressJson("Строение")) Then
                        manager_row.h_address += ", " + h_adressJson("Строение")
                    End If
                    If h_adressJson.ContainsKey("Корпус") Then
                        If (Not String.IsNullOrEmpty(h_adressJson("Корпус"))) Then
                            manager_row.h_address += ", " + h_adressJson("Корпус")
                        End If
                        h_adress_model.корпус += h_adressJson("Корпус")
                    End If
                    If h_adressJson.ContainsKey("Квартира") Then
                        If (Not String.IsNullOrEmpty(h_adressJson("Квартира"))) Then
                            manager_row.h_address += ", " + h_adressJson("Квартира")
                        End If
                        h_adress_model.квартира += h_adressJson("Квартира")
                    End If
                    If h_adressJson.ContainsKey("полныйАдрес") Then
                        h_adress_model.полныйАдрес = h_adressJson("полныйАдрес")
                    End If
                    manager_row.h_address_json = js.Serialize(h_adress_model)
                End If

                ' The mailing address fills only the JSON model; the flat c_address column is set
                ' from полныйАдрес alone.
                If args.ContainsKey("почтовыйАдресЧасти") Then
                    Dim c_adressJson = args("почтовыйАдресЧасти")
                    Dim c_adress_model As New AddressModel()
                    If c_adressJson.ContainsKey("Регион") Then
                        c_adress_model.субъект.text = c_adressJson("Регион")
                    End If
                    If c_adressJson.ContainsKey("Город") Then
                        c_adress_model.город.text = c_adressJson("Город")
                    End If
                    If c_adressJson.ContainsKey("Индекс") Then
                        c_adress_model.индекс = c_adressJson("Индекс")
                    End If
                    If c_adressJson.ContainsKey("Улица") Then
                        c_adress_model.улица.text = c_adressJson("Улица")
                    End If
                    If c_adressJson.ContainsKey("Дом") Then
                        c_adress_model.дом += c_adressJson("Дом")
                    End If
                    If c_adressJson.ContainsKey("Корпус") Then
                        c_adress_model.корпус += c_adressJson("Корпус")
                    End If
                    If c_adressJson.ContainsKey("Квартира") Then
                        c_adress_model.квартира += c_adressJson("Квартира")
                    End If
                    If c_adressJson.ContainsKey("полныйАдрес") Then
                        c_adress_model.полныйАдрес = c_adressJson("полныйАдрес")
                        manager_row.c_address = c_adressJson("полныйАдрес")
                    End If
                    manager_row.corresp_address_json = js.Serialize(c_adress_model)
                End If

                ' Here the region, city and street arrive as objects with a "text" member, while
                ' the index, house, building and flat arrive as plain strings. No JSON copy is
                ' stored for this address.
                If args.ContainsKey("юрАдрес") Then
                    Dim a_adressJson = args("юрАдрес")
                    If a_adressJson.ContainsKey("субъект") Then
                        Dim subj As Object = a_adressJson("субъект")
                        manager_row.a_region = subj("text")
                    End If
                    If a_adressJson.ContainsKey("город") Then
                        Dim subj As Object = a_adressJson("город")
                        manager_row.a_city = subj("text")
                    End If
                    If a_adressJson.ContainsKey("индекс") Then
                        manager_row.a_index = a_adressJson("индекс")
                    End If
                    If a_adressJson.ContainsKey("улица") Then
                        manager_row.a_address = ""
                        Dim subj As Object = a_adressJson("улица")
                        If Not String.IsNullOrEmpty(subj("text")) Then
                            manager_row.a_address = subj("text")
                        End If

                    End If
                    If a_adressJson.ContainsKey("дом") Then
                        If (Not String.IsNullOrEmpty(a_adressJson("дом"))) And (Not String.IsNullOrEmpty(manager_row.a_address)) Then
                            manager_row.a_address += ", " + a_adressJson("дом")
                        Else
                            manager_row.a_address = a_adressJson("дом")
                        End If
                    End If
                    If a_adressJson.ContainsKey("корпус") AndAlso (Not String.IsNullOrEmpty(a_adressJson("корпус"))) Then
                        manager_row.a_address += ", " + a_adressJson("корпус")
                    End If
                    If a_adressJson.ContainsKey("квартира") AndAlso (Not String.IsNullOrEmpty(a_adressJson("квартира"))) Then
                        manager_row.a_address += ", " + a_adressJson("квартира")
                    End If
                End If

                ' The SRO details come nested under "сро"."подробно". Its address parts are put
                ' together into a full address with StringUtils.GetFullAddress and stored both as
                ' JSON and as text.
                If args.ContainsKey("сро") Then
                    Dim sroJson = args("сро")
                    If sroJson.ContainsKey("подробно") Then
                        Dim detailsJson = sroJson("подробно")
                        If detailsJson.ContainsKey("title") Then
                            manager_row.memberof = detailsJson("title")
                        End If
                        If detailsJson.ContainsKey("stitle") Then
                            manager_row.shortsro = detailsJson("stitle")
                        End If
                        If detailsJson.ContainsKey("inn") Then
                            manager_row.sro_inn = detailsJson("inn")
                        End If
                        If detailsJson.ContainsKey("ogrn") Then
                            manager_row.sro_ogrn = detailsJson("ogrn")
                        End If
                        If detailsJson.ContainsKey("reg_num") Then
                            manager_row.member_no = detailsJson("reg_num")
                        End If
                        If detailsJson.ContainsKey("address") Then
                            Dim adress_model As New AddressModel()
                            Dim sroAddress = detailsJson("address")
                            adress_model.индекс = sroAddress("index")
                            adress_model.субъект.text = sroAddress("subject")
                            adress_model.город.text = sroAddress("locality")
                            adress_model.улица.text = sroAddress("address")
                            adress_model.полныйАдрес = StringUtils.GetFullAddress(adress_model.индекс, adress_model.субъект.text, adress_model.город.text, adress_model.улица.text)
                            manager_row.sro_address_json = jss.Serialize(adress_model)

                            manager_row.sro_address = adress_model.полныйАдрес
                        End If
                    End If
                End If
                ManagerBO.Update(managerData)
            Catch ex As Exception
                error_ = ex.Message
            End Try
            If String.IsNullOrEmpty(error_) Then

                strJSON = js.Serialize(New With {.success = True})
            Else
                strJSON = js.Serialize(New With {.success = False, .message = error_})
            End If

            Return strJSON
        End Function

        ''' <summary>
        ''' Returns the SRO list from the contact API with both spellings of the long
        ''' non-profit-partnership prefix shortened to "НП" in stitle. Example: "Некоммерческое
        ''' партнерство «X»" becomes "НП «X»". Each item must be an IDictionary(Of String, Object),
        ''' or the cast throws.
        ''' </summary>
        Public Function GetSroJson() As String Implements IExternalPacketRequest.GetSroJson
            Dim sroListAPI As IList(Of Object) = ContactAPI.Instance.GetSROList
            Dim sroList As IList(Of Object) = sroListAPI
            For Each sro In sroList
                Dim item As IDictionary(Of String, Object) = sro
                item("stitle") = Replace(Replace(CType(item("stitle"), String), "Некоммерческое партнерство", "НП"), "Некоммерческое Партнёрство", "НП")
            Next
            Return jss.Serialize(sroList)
        End Function

        'склонение наименование СРО в зависимости от наличия кавычках или только наименование без кавычек
        Public Function GetSroNameToPadezh(sroName As String) As String Implements IExternalPacketRequest.GetSroNameToPadezh

            ' The case used is Nominative. Only names starting with "Ассоциация" or "Союз" are
            ' changed; any other name comes back unchanged. When a quote is present, only the text
            ' before the first straight quote, or else before the first «, is inflected, and the
            ' quoted tail is added back as it was.
            Dim typePadezh As Padezh = Padezh.Nominative
            Dim result As String = String.Empty
            'проверяем есть ли совпадения. Если совпадает, то обрезаем строку
            If sroName.StartsWith("Ассоциация") OrElse sroName.StartsWith("Союз") Then
                'проверяем наличие обычных кавычек
                If (sroName.IndexOf(""""c) > -1) OrElse (sroName.IndexOf("«") > -1) OrElse (sroName.IndexOf("»") > -1) Then
                    'в этом случае дополняем строку названием сро в правильном падеже
                    If sroName.IndexOf(""""c) > -1 Then
                        result = StringUtils.GetTextToPadezh(sroName.Substring(0, sroName.IndexOf(""""c)), typePadezh)
                        result = result & sroName.Substring(sroName.IndexOf(""""c))
                    ElseIf sroName.IndexOf("«") > -1 Then
                        result = StringUtils.GetTextToPadezh(sroName.Substring(0, sroName.IndexOf("«")), typePadezh)
                        result = result & sroName.Substring(sroName.IndexOf("«"))
                    End If
                    'проверяем наличие и позицию кавычек ёлочки «» и обрезаем текст до кавычек и склоняем в нужный падеж
                Else
                    result = StringUtils.GetTextToPadezh(sroName, typePadezh)
                End If
            Else
                result = sroName
            End If
            Return result
        End Function

#Region "regulation contact"

        ''' <summary>
        ''' Guid.Empty is passed as the filter argument of ContactBO.GetNotPhysical.
        ''' </summary>
        Public Function LoadContacts() As String Implements IRegulationContactExternal.LoadContacts
            Return CreditorContactMapper.SerializeContacts(ContactBO.GetNotPhysical(Guid.Empty))
        End Function

        Public Function SearchContacts(actions As String, Optional gridSearch As Boolean = False) As String Implements IRegulationContactExternal.SearchContacts
            Return CreditorContactMapper.SearchContactsJson(actions, gridSearch)
        End Function

        ''' <summary>
        ''' Writes debtor fields from the page, rebuilds fullname and name from the three name
        ''' parts, and saves. If the folder-name form of the name changed, it then renames the
        ''' procedure folder of every manager procedure of this debtor. The old name is read before
        ''' any change, and the new one is "Last First Middle" trimmed. The database update comes
        ''' before the renames, so a rename failure still reports failure after the data is saved.
        ''' On success the reply carries fresh debtor info.
        ''' </summary>
        Public Function UpdateDebtorParameters(jsonText As String) As String Implements IRegulationContactExternal.UpdateDebtorParameters
            Dim strJSON As String
            Dim js As JavaScriptSerializer = Me.jss
            Dim error_ As String = String.Empty

            Dim deptor = DeptorBO.GetById(Me.deptor_id)
            Dim deptor_row = deptor.Deptor(0)
            Dim fullFileNameOldDebtor As String = deptor_row.name
            Dim fullFileNameNewDebtor As String = String.Empty
            Dim procedure_folder_name As String = String.Empty

            Dim args As Object = New Object()
            Try

                args = js.Deserialize(Of Object)(jsonText)

                If (args.ContainsKey("lastName") AndAlso Not args("lastName").Equals(String.Empty)) Then
                    deptor_row.last_name = args("lastName")
                End If
                If (args.ContainsKey("firstName") AndAlso Not args("firstName").Equals(String.Empty)) Then
                    deptor_row.first_name = args("firstName")
                End If
                If (args.ContainsKey("middleName") AndAlso Not args("middleName").Equals(String.Empty)) Then
                    deptor_row.middle_name = args("middleName")
                End If
                deptor_row.fullname = StringUtils.FullName(deptor_row.first_name, deptor_row.middle_name, deptor_row.last_name)
                deptor_row.name = deptor_row.fullname
                fullFileNameNewDebtor = $"{deptor_row.last_name.Trim} {deptor_row.first_name.Trim} {deptor_row.middle_name.Trim}"
                fullFileNameNewDebtor = fullFileNameNewDebtor.Trim
                If (args.ContainsKey("sex") AndAlso Not args("sex").Equals(String.Empty)) Then
                    deptor_row.sex = args("sex")
                End If
                If (args.ContainsKey("dateBirth") AndAlso Not args("dateBirth").Equals(String.Empty)) Then
                    deptor_row.date_birth = args("dateBirth")
                End If
                If (args.ContainsKey("placeBirth") AndAlso Not args("placeBirth").Equals(String.Empty)) Then
                    deptor_row.place_birth = args("placeBirth")
                End If
                If (args.ContainsKey("inn") AndAlso Not args("inn").Equals(String.Empty)) Then
                    deptor_row.inn = args("inn")
                End If
                If (args.ContainsKey("snils") AndAlso Not args("snils").Equals(String.Empty)) Then
                    deptor_row.snils = args("snils")
                End If
                If (args.ContainsKey("ogrnip") AndAlso Not args("ogrnip").Equals(String.Empty)) Then
                    deptor_row.ogrn = args("ogrnip")
                End If
                If (args.ContainsKey("passport")) Then
                    Dim passportJson = args("passport")
                    If (passportJson.ContainsKey("id") AndAlso Not passportJson("id").Equals(String.Empty)) Then
                        deptor_row.passport_number = passportJson("id")
                    End If
                    If (passportJson.ContainsKey("series") AndAlso Not passportJson("series").Equals(String.Empty)) Then
                        deptor_row.passport_series = passportJson("series")
                    End If
                    If (passportJson.ContainsKey("issued") AndAlso Not passportJson("issued").Equals(String.Empty)) Then
                        deptor_row.passport_given = passportJson("issued")
                    End If
                    If (passportJson.ContainsKey("date") AndAlso Not passportJson("date").Equals(String.Empty)) Then
                        deptor_row.passport_date = passportJson("date")
                    End If
                    If (passportJson.ContainsKey("code")) Then
                        deptor_row.passport_code = passportJson("code")
                    End If
                End If

                If (args.ContainsKey("address")) Then
                    Dim adressJson = args("address")
                    ' An empty Регион clears region1 instead of keeping the old value.
                    If adressJson.ContainsKey("Регион") Then
                        Dim regionString = String.Empty
                        If adressJson("Регион") IsNot Nothing Then
                            regionString = adressJson("Регион").ToString
                        End If
                        If Not String.IsNullOrEmpty(regionString) Then
                            deptor_row.region1 = regionString
                        Else
                            deptor_row.Setregion1Null()
                        End If
                    End If
                    ' КодРегиона is handled after Регион and wins. A code that RegionByCode
                    ' resolves sets both id_region and region1; a non-number or unknown code
                    ' clears both.
                    If adressJson.ContainsKey("КодРегиона") Then
                        Dim regionString = String.Empty
                        If adressJson("КодРегиона") IsNot Nothing Then
                            regionString = adressJson("КодРегиона").ToString
                        End If
                        Dim regionCode As Integer = 0
                        If Integer.TryParse(regionString, regionCode) Then
                            Dim regionName As String = RegionAddressHelper.RegionByCode(regionCode)
                            If Not String.IsNullOrEmpty(regionName) Then
                                deptor_row.id_region = regionCode
                                deptor_row.region1 = regionName
                            Else
                                deptor_row.Setid_regionNull()
                                deptor_row.Setregion1Null()
                            End If
                        Else
                            deptor_row.Setid_regionNull()
                            deptor_row.Setregion1Null()
                        End If
                    End If

                    If adressJson.ContainsKey("Город") Then
                        deptor_row.city = adressJson("Город")
                    End If
                    If adressJson.ContainsKey("Индекс") Then
                        deptor_row.post_index = adressJson("Индекс")
                    End If
                    ' An empty Улица keeps the stored a_address, and the later parts are appended
                    ' to it.
                    If adressJson.ContainsKey("Улица") AndAlso Not String.IsNullOrEmpty(adressJson("Улица")) Then
                        deptor_row.a_address = adressJson("Улица")
                    End If
                    If adressJson.ContainsKey("Дом") Then
                        If (Not String.IsNullOrEmpty(adressJson("Дом"))) AndAlso Not String.IsNullOrEmpty(deptor_row.a_address) Then
                            deptor_row.a_address += ", " + adressJson("Дом")
                        ElseIf String.IsNullOrEmpty(deptor_row.a_address) AndAlso Not String.IsNullOrEmpty(adressJson("Дом")) Then
                            deptor_row.a_address = adressJson("Дом")
                        End If
                    End If
                    If adressJson.ContainsKey("Корпус") AndAlso Not String.IsNullOrEmpty(adressJson("Корпус")) Then
                        deptor_row.a_address += ", " + adressJson("Корпус")
                    End If
                    If adressJson.ContainsKey("Квартира") AndAlso Not String.IsNullOrEmpty(adressJson("Квартира")) Then
                        deptor_row.a_address += ", " + adressJson("Квартира")
                    End If
                End If
                DeptorBO.Update(deptor)

                If (Util.NormalizeFileName(fullFileNameOldDebtor) <> Util.NormalizeFileName(fullFileNameNewDebtor)) Then
                    Dim debtorMangProcs = ManagerProcedureBO.GetByDeptorId(deptor_row.deptor_id, CType(Nothing, IDbTransaction))

                    For Each mp_row In debtorMangProcs.ManagerProcedure

                        Dim oldDebi As String = CommonFM.GetProcFolderPathByNameDeptor(mp_row.manager_id, fullFileNameOldDebtor, mp_row.procedure_id)
                        Dim newDebi As String = CommonFM.GetProcFolderPathByNameDeptor(mp_row.manager_id, fullFileNameNewDebtor, mp_row.procedure_id)
                        FileStorageBO.RenameProcedureFolder(oldDebi, newDebi)
                    Next
                End If
            Catch ex As Exception
                error_ = ex.Message
            End Try

            If String.IsNullOrEmpty(error_) Then
                strJSON = js.Serialize(New With {.success = True, .data = GetDebtorInfo()})
            Else
                strJSON = js.Serialize(New With {.success = False, .message = error_})

            End If
            Return strJSON
        End Function

#End Region

        ''' <summary>
        ''' Asks the batch generator for the default output folder; the folder dialog also starts
        ''' there when the page's path does not exist.
        ''' </summary>
        Public Function GetOutcomesFolder() As String Implements IExternalPacketRequest.GetOutcomesFolder
            Return _batchGenerator.CreateOutputFolder()
        End Function

        ''' <summary>
        ''' Runs the folder dialog through a worker so that the script call which started it can
        ''' return at once with its callback id.
        ''' </summary>
        Private Sub OpenFolderDialog(bfrmArgs As BwFormArgs)
            bw_folderDialog = New BackgroundWorker()
            AddHandler bw_folderDialog.DoWork, AddressOf bw_GetOutcomeFolder_DoWork
            AddHandler bw_folderDialog.RunWorkerCompleted, AddressOf bw_GetOutcomeFolder_RunWorkerCompleted
            bw_folderDialog.RunWorkerAsync(bfrmArgs)
        End Sub

        ''' <summary>
        ''' The worker thread only waits: Invoke shows the dialog on the UI thread, centred on this
        ''' form. The result is the chosen path, the initial path if OK was pressed with an empty
        ''' selection, an empty string on cancel, or "error" if anything throws.
        ''' </summary>
        Private Sub bw_GetOutcomeFolder_DoWork(sender As Object, e As DoWorkEventArgs)
            Dim bfrmArgs As BwFormArgs = CType(e.Argument, BwFormArgs)
            Dim outcomeFolder = New BwFormArgs(bfrmArgs.CallbackId, bfrmArgs.FormName, bfrmArgs.FormOperation, String.Empty)
            Dim data As String = String.Empty
            Try
                Invoke(Sub()
                           ' Open dialog will be showing at current form center
                           Select Case bfrmArgs.FormName
                               Case "OpenFolderDialog"
                                   Dim dialog As New FolderBrowserDialogEx
                                   dialog.ShowEditbox = True
                                   dialog.Title = "Выбор папки"
                                   dialog.RootFolder = Environment.SpecialFolder.MyComputer
                                   If Directory.Exists(bfrmArgs.Data) Then
                                       dialog.SelectedPath = bfrmArgs.Data
                                   Else
                                       dialog.SelectedPath = GetOutcomesFolder()
                                   End If
                                   dialog.StartPosition = FormStartPosition.CenterParent
                                   If dialog.ShowDialog(Me) = DialogResult.OK Then
                                       If Not String.IsNullOrEmpty(dialog.SelectedPath) Then
                                           data = dialog.SelectedPath
                                       Else
                                           data = bfrmArgs.Data
                                       End If
                                   End If
                           End Select
                           outcomeFolder.Data = data
                           e.Result = outcomeFolder
                       End Sub)

            Catch ex As Exception
                outcomeFolder.Data = "error"
                e.Result = outcomeFolder
            End Try
        End Sub

        ''' <summary>
        ''' Hands the result to the page by calling window.externalObj.success(callbackId, data),
        ''' but only while the browser still has a window handle. The handlers are then detached and
        ''' the field cleared so the worker can be collected.
        ''' </summary>
        Private Sub bw_GetOutcomeFolder_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs)
            Try
                Dim outcomeFolder As BwFormArgs = CType(e.Result, BwFormArgs)
                If (WebBrowser.IsHandleCreated) Then
                    BrowserExtension.InvokeScript(WebBrowser, "window.externalObj.success", outcomeFolder.CallbackId, outcomeFolder.Data)
                End If
            Catch ex As Exception
                logger.ErrorFormat("Во время завершения фоновой операции произошла ошибка: {0}", ex)
            End Try
            RemoveHandler bw_folderDialog.DoWork, AddressOf bw_GetOutcomeFolder_DoWork
            RemoveHandler bw_folderDialog.RunWorkerCompleted, AddressOf bw_GetOutcomeFolder_RunWorkerCompleted
            bw_folderDialog = Nothing
        End Sub

        ''' <summary>
        ''' Returns the new GUID at once; the page waits for the success callback carrying the same
        ''' id to receive the path. actions is the initial folder path.
        ''' </summary>
        Public Function OpenFolderDialog(actions As String) As String Implements IExternalPacketRequest.OpenFolderDialog
            Dim callbackId As Guid = Guid.NewGuid()
            Dim bfrmArgs = New BwFormArgs(callbackId, "OpenFolderDialog", String.Empty, actions)
            OpenFolderDialog(bfrmArgs)
            Return callbackId.ToString()
        End Function

        Public Sub OpenFolder(folderPath As String) Implements IExternalPacketRequest.OpenFolder
            _batchGenerator.OpenFile(folderPath)
        End Sub

#Region "Support"
#Region "view data"
        ''' <summary>The request kinds the page offers when the caller names none: every kind of the catalogue but "Другое".</summary>
        Private Shared Function GetDefaultRequestTypes() As DBCommon.RequestTypeEnum()
            ' The catalogue keys are cast directly to RequestTypeEnum, so the two must share
            ' numeric values; key 0 is left out.
            Return App.Mail.LetterCatalog.RequestLabels.Where(Function(label) label.Key <> 0).Select(Function(label) CType(label.Key, DBCommon.RequestTypeEnum)).ToArray()
        End Function

        ''' <summary>
        ''' Builds the object GetViewContent serialises. A null or blank outgoing-number mask
        ''' becomes "", a null declaration date becomes "", and mailNumber is always "1". Both date
        ''' strings come from the same DateTime.Now, so they agree. requestTypes falls back to the
        ''' default catalogue list when none was given.
        ''' </summary>
        Private Function GetViewState() As Object
            Dim mpRow As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureBO.GetByManProcId(manproc_id).ManagerProcedure(0)
            Dim mailOutMask As String = String.Empty
            If Not mpRow.Ismask_mail_outNull() AndAlso Not String.IsNullOrEmpty(mpRow.mask_mail_out.Trim()) Then
                mailOutMask = mpRow.mask_mail_out
            End If
            Dim currentDate As DateTime = DateTime.Now
            Dim requestTypes As DBCommon.RequestTypeEnum() = m_requestTypes
            If requestTypes Is Nothing Then
                requestTypes = GetDefaultRequestTypes()
            End If
            Return New With {
                .debtor = GetDebtorInfo(),
                .manager = GetManagerInfo(),
                .procedure = GetManagerProcedureInfo(),
                .declarationDate = IIf(IsDBNull(mpRow("declaration_date")), String.Empty, DBCommon.StringDBValue(mpRow, "declaration_date", DBCommon.DBTypeEnum.DateTime)),
                .mailNumber = "1",
                .isSpouse = mType = PartyRole.Spouse,
                .isSubsidiary = mType = PartyRole.Subsidiary,
                .mailOutMask = mailOutMask,
                .currentDate = currentDate.ToString("dd.MM.yyyy"),
                .currentDateTime = currentDate.ToString("dd.MM.yyyy HH:mm"),
                .controlPersons = GetControlPersons(),
                .managerSign = GetManagerSignBase64(),
                .requestTypes = requestTypes}
        End Function

        Private Function GetDebtorInfo() As Object
            Return DeptorBO.GetDebtorInfo(deptor_id)
        End Function

        Private Function GetManagerInfo() As Object
            Return ManagerBO.GetManagerInfo(manager_id)
        End Function

        Private Function GetManagerProcedureInfo() As Object
            Return ManagerProcedureBO.GetManagerProcedureInfo(manproc_id)
        End Function

        ''' <summary>
        ''' Control persons are loaded only for the subsidiary role; other roles get an empty list,
        ''' so the page gets [] rather than null.
        ''' </summary>
        Private Function GetControlPersons() As ArrayList
            Dim persons As ArrayList
            If mType = PartyRole.Subsidiary Then
                persons = CType(ControlPersonBO.GetControlPersonInfo(manproc_id), ArrayList)
            Else
                persons = New ArrayList()
            End If
            Return persons
        End Function

        ''' <summary>
        ''' Gives the sign as Base64 so the page can show it inline. A null image or any error gives
        ''' "", which the page receives as no sign.
        ''' </summary>
        Private Function GetManagerSignBase64() As String
            Dim result As String
            Try
                Dim managerRow As ManagerDS.ManagerRow = ManagerBO.GetById(manager_id).Manager(0)
                If managerRow.Issign_imageNull() Then
                    result = String.Empty
                Else
                    result = Convert.ToBase64String(New MemoryStream(managerRow.sign_image).ToArray())
                End If
            Catch ex As Exception
                result = String.Empty
            End Try
            Return result
        End Function

        ''' <summary>
        ''' установка выбранных строк в гриде по номеру исходящего
        ''' </summary>
        Private Sub SetSelectedForMailNo(actions As Object())
            Dim gridControl As GridControl = CurrentState.ContentView.ContentViewState.GridControl.Grid
            gridControl.SelectedRows.Clear()
            For Each mailNo As String In actions
                Dim rowToSelect = gridControl.DataRows.Cast(Of Xceed.Grid.DataRow)().FirstOrDefault(Function(row) row.Cells("_mail_no").Value.ToString() = mailNo)
                If rowToSelect IsNot Nothing Then
                    gridControl.SelectedRows.Add(rowToSelect)
                End If
            Next
        End Sub

#End Region

#Region "template data"
        ''' <summary>
        ''' JSON shape posted by the page to OpenRequestWordArgs; JsonProperty maps the camelCase
        ''' keys onto these properties.
        ''' </summary>
        Private Class PacketRequestBody
            <JsonProperty("documentList")>
            Public Property DocumentList As IEnumerable(Of String)
            <JsonProperty("content")>
            Public Property Content As String
            <JsonProperty("spouseName")>
            Public Property SpouseName As String
            <JsonProperty("controlPersonName")>
            Public Property ControlPersonName As String
        End Class

#End Region
#End Region

        ''' <summary>
        ''' Список КО
        ''' </summary>
        Public Function GetRegulationContactsByDebtor() As String Implements IRegulationContactExternal.GetRegulationContactsByDebtor
            Return regulationContactBO.GetContactListByDebtor(Me.deptor_id)
        End Function

        ''' <summary>
        ''' Список КО по типу
        ''' </summary>
        Public Function GetRegulationContactsByDebtorByType(contactType As String) As String Implements IRegulationContactExternal.GetRegulationContactsByDebtorByType
            Return regulationContactBO.GetContactListByDebtorByType(Me.deptor_id, contactType)
        End Function

        ''' <summary>
        ''' Создание КО
        ''' </summary>
        Public Function CreateRegulationContact(contactType As String, postIndex As String) As String Implements IRegulationContactExternal.CreateRegulationContact
            ' The new contact is tied to the current debtor and manager.
            Return regulationContactBO.CreateRegulationContact(contactType, postIndex, deptor_id, manager_id)
        End Function

        ''' <summary>
        ''' Список КО по типу
        ''' </summary>
        Public Function GetRegulationContactsByType(contactType As String) As String Implements IRegulationContactExternal.GetRegulationContactsByType
            Return regulationContactBO.GetContactListByDebtorByType(Me.deptor_id, contactType)
        End Function

        ''' <summary>
        ''' Returns search settings as JSON. If the license id cannot be read, the token stays empty
        ''' and SearchAvailable is False. Support counts as active while MaxSupportDate is today or
        ''' later. Any other failure returns all-off settings, still with the product version.
        ''' </summary>
        Public Function GetSearchOptions() As String Implements IGoogleAnalyticsExternal.GetSearchOptions
            Dim res As String
            Try
                Dim identificator = String.Empty
                Dim token As Boolean = True
                Try
                    identificator = LicenseService.License.license_id

                Catch ex As Exception
                    token = False
                End Try
                Dim searchUrl As String = $"{Settings.Instance.ALinkAnalytics}"

                Dim supportActivated As Boolean = GartaroState.MaxSupportDate >= DateTime.Now

                res = JsonConvert.SerializeObject(New SearchSettings With {.Token = identificator, .SearchUrl = searchUrl, .SupportIsActive = supportActivated, .SearchAvailable = token, .Version = Settings.Instance.PRODUCT_VERSION_FULL})
            Catch ex As Exception
                res = JsonConvert.SerializeObject(New SearchSettings With {.Token = String.Empty, .SearchUrl = String.Empty, .SupportIsActive = False, .SearchAvailable = False, .Version = Settings.Instance.PRODUCT_VERSION_FULL})
            End Try

            Return res
        End Function

        Public Overrides Function GetToken() As String Implements IGoogleAnalyticsExternal.GetToken
            Return LicenseService.License.license_id
        End Function

        ''' <summary>
        ''' Outside enterprise mode every operation is allowed; in enterprise mode the current user
        ''' and project group are checked.
        ''' </summary>
        Public Function IsOperationAvailable(operation As String) As Boolean Implements IUserPermissionChecker.IsOperationAvailable
            If Not GALRIRIX.GARTARO.Common.Common.g_IsEnterprise Then
                Return True
            Else
                Return PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, CurrentState.ProjectGroup, operation)
            End If
        End Function

        ''' <summary>
        ''' Errors from the tracker are logged and not passed to the page.
        ''' </summary>
        Public Sub SendAction(category As String, action As String, label As String) Implements IGoogleAnalyticsExternal.SendAction
            Try
                GoogleAnalytics.Instance.SendAction(category, action, label)
            Catch ex As Exception
                logger.ErrorFormat("Ошибка при отправки статистики: {0}", ex)
            End Try
        End Sub

        Public Sub OnAttachSign() Implements IExternalPacketRequest.OnAttachSign
            CType(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(DMStatisticSections.p_ManagerSign)
        End Sub

        Public Sub OnAddCopyOfMarriageCertificate() Implements IExternalPacketRequest.OnAddCopyOfMarriageCertificate
            CType(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(DMStatisticSections.VK_CreditorsMarriageCertificate)
        End Sub

        ''' <summary>
        ''' Opens the instruction page through the shell; if that throws, it logs the error and
        ''' starts iexplore.exe with the same URL.
        ''' </summary>
        Public Sub OpenRegulationContactInstruction() Implements IExternalPacketRequest.OpenRegulationContactInstruction
            Dim urlSite As String = InstructionUrlHelper.GetUrl(14)
            Try
                WinAPIWrapper.ShellExecute(urlSite)
            Catch ex As Exception
                logger.ErrorFormat("Ошибка при открытии сайта vendor.example. URL: {0}, Сообщение об ошибке: {1}", urlSite, ex.Message)
                Process.Start("iexplore.exe", urlSite)
            End Try
        End Sub

        Public Sub AlertInfo(args As String) Implements IExternalPacketRequest.AlertInfo
            Alert.Info(Me, args)
        End Sub

        ''' <summary>
        ''' Shows the passport editor for the JSON model and returns the form's PassportInfo as JSON
        ''' whether or not OK was pressed; the statistic is sent only on OK.
        ''' </summary>
        Public Function EditPassport(args As String) As String Implements IExternalPacketRequest.EditPassport

            Dim passportInfoModel = JsonConvert.DeserializeObject(Of PassportInfo)(args)
            Dim passportForm = New PassportDocumentForm(passportInfoModel, LicenseService.License.license_id, GartaroState.MaxSupportDate >= DateTime.Now, False)
            Using passportForm
                If passportForm.ShowDialog(Me) = DialogResult.OK Then
                    CType(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(DMStatisticSections.p_PassportDataEdit)
                End If
            End Using
            Return JsonConvert.SerializeObject(passportForm.PassportInfo)
        End Function

        Public Function GetKO(contactCode As String) As String Implements IRegulationContactExternal.GetKO
            Return regulationContactBO.GetRegulationContactFromProbili(contactCode)
        End Function

        Public Function GetKOByType(postIndex As String, contactType As String) As String Implements IRegulationContactExternal.GetKOByType
            Return regulationContactBO.GetRegulationContactByTypeFromProbili(postIndex, contactType)
        End Function

        ''' <summary>
        ''' Returns the genitive form of the spouse's name, with personal-name rules when the
        ''' morpher recognises a full name (gender taken as male when РодЧисло is not 0) and general
        ''' text rules otherwise. An unanalysable name comes back unchanged.
        ''' </summary>
        Public Function MorphSpouseName(spouseName As String) As String

            Dim fio As String
            Dim nameMorpher = (New Склонятель).Проанализировать(spouseName)
            If Not nameMorpher Is Nothing Then
                Dim isHuman As Boolean = nameMorpher.ЯвляетсяФИО
                Dim IsMan As Boolean = (nameMorpher.РодЧисло <> 0)

                Dim instrumental As String = CStr(IIf(isHuman, ExclusionWordsName.GetFIOToPadezh(spouseName, Padezh.Instrumental, IsMan), StringUtils.GetTextToPadezh(spouseName, Padezh.Instrumental)))
                Dim genitive As String = CStr(IIf(isHuman, ExclusionWordsName.GetFIOToPadezh(spouseName, Padezh.Genitive, IsMan), StringUtils.GetTextToPadezh(spouseName, Padezh.Genitive)))
                Dim dative As String = CStr(IIf(isHuman, ExclusionWordsName.GetFIOToPadezh(spouseName, Padezh.Dative, IsMan), StringUtils.GetTextToPadezh(spouseName, Padezh.Dative)))
                Dim nominative As String = CStr(IIf(isHuman, ExclusionWordsName.GetFIOToPadezh(spouseName, Padezh.Nominative, IsMan), StringUtils.GetTextToPadezh(spouseName, Padezh.Nominative)))
                Dim prepositional As String = CStr(IIf(isHuman, ExclusionWordsName.GetFIOToPadezh(spouseName, Padezh.Prepositional, IsMan), StringUtils.GetTextToPadezh(spouseName, Padezh.Prepositional)))
                Dim accusative As String = CStr(IIf(isHuman, ExclusionWordsName.GetFIOToPadezh(spouseName, Padezh.Accusative, IsMan), StringUtils.GetTextToPadezh(spouseName, Padezh.Accusative)))
                fio = CStr(IIf(isHuman, ExclusionWordsName.GetFIOToPadezh(spouseName, Padezh.Genitive, IsMan), StringUtils.GetTextToPadezh(spouseName, Padezh.Genitive)))

            Else
                fio = spouseName
            End If
            Return fio
        End Function

#Region "Utils"

        ''' <summary>
        ''' Only the first selected contact is used; further selections are ignored.
        ''' </summary>
        Private Function GetCommonAddresseeModel(contacts As IEnumerable(Of ContactDS.ContactRow)) As String

            Dim commonAddresseeModel = GetCommonAddresseesFromContact(contacts.ElementAtOrDefault(0))
            Return jss.Serialize(commonAddresseeModel)
        End Function

        ''' <summary>
        ''' Builds the addressee with the address model the page expects. The full address joins
        ''' index, region, city and street with ", ", dropping the separator only while nothing has
        ''' been written yet: "101000", "Region", "City", "Street" give "101000, Region, City,
        ''' Street". The id fields, district, house, building and flat are sent empty.
        ''' </summary>
        Private Function GetCommonAddresseesFromContact(contact As ContactDS.ContactRow) As Object
            Dim strPostInd As String = ActionOnFieldFormConact(contact, "post_index")
            Dim strRegion As String = ActionOnFieldFormConact(contact, "region1")
            Dim strCity As String = ActionOnFieldFormConact(contact, "city")
            Dim street As String = ActionOnFieldFormConact(contact, "a_address")

            Dim sbAddress As New StringBuilder
            sbAddress.Append(strPostInd)
            sbAddress.Append(IIf(String.IsNullOrEmpty(sbAddress.ToString), strRegion, ", " & strRegion))
            sbAddress.Append(IIf(String.IsNullOrEmpty(sbAddress.ToString), strCity, ", " & strCity))
            sbAddress.Append(IIf(String.IsNullOrEmpty(sbAddress.ToString), street, ", " & street))

            Return New With {.name = contact.ContactFullName, .address = New With {.индекс = strPostInd, .субъект = New With {.id = "", .text = strRegion}, .район = New With {.id = "", .text = ""}, .город = New With {.id = "", .text = strCity}, .улица = New With {.id = "", .text = street}, .дом = String.Empty, .корпус = String.Empty, .квартира = String.Empty, .полныйАдрес = sbAddress.ToString()}}
        End Function

        ''' <summary>
        ''' Turns a DBNull column value into "" so the address parts can be joined without null
        ''' checks.
        ''' </summary>
        Private Shared Function ActionOnFieldFormConact(row As ContactDS.ContactRow, fieldName As String) As String

            Return CStr(IIf(IsDBNull(row(fieldName)), String.Empty, row(fieldName)))
        End Function

#End Region

    End Class

End Namespace
