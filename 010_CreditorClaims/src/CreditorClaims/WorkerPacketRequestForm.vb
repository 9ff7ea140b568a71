' Hosts a browser page for generating batch dismissal documents for a debtor's workers
' (notifications, orders or acts) and acts as the page's backend through the external interface,
' exchanging JSON strings. The constructor loads the debtor row and the manager-procedure row once
' and derives the procedure and manager ids from them; later methods read these fields instead of
' querying again. GetViewContent sends workers, debtor, manager and procedure data to the page,
' and the page returns edited HTML. That HTML is turned into a saved document, which is then
' opened for editing or printed. Editing and printing each run a BackgroundWorker and pump
' messages until it finishes, so the page's call blocks while the window keeps repainting. Other
' entry points register outgoing mail records, print envelopes, find the first working day of a
' date and set workers' order dates.
Imports System.Text
Imports System.IO
Imports System.Text.RegularExpressions

Imports log4net
Imports Newtonsoft.Json

Imports Slepov.Russian.Morpher

Imports Xceed.Grid

Imports GALRIRIX.GARTARO.Analytics
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Common.CS
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Domain.Workers.PacketRequest
Imports GALRIRIX.GARTARO.Domain
Imports GALRIRIX.GARTARO.Reports
Imports GALRIRIX.GARTARO.Reports.BO
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.WebForms
Imports GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.WorkersPacketRequest
Imports GALRIRIX.GARTARO.SharpUtils.Actions
Imports System.Runtime.InteropServices
Imports GALRIRIX.PrintEnvelope
Imports GALRIRIX.PrintEnvelopeAPI

Namespace CreditorClaims
<ComVisible(True)>
Partial Public Class WorkerPacketRequestForm
    Inherits WebBrowserFormBase
    Implements IWorkersPacketRequestExternal

    ''' <summary>
    ''' Used only by AddToMailOut, to record letters whose data or database write failed without
    ''' stopping the loop.
    ''' </summary>
    Private Shared Logger As ILog = LogManager.GetLogger(GetType(WorkerPacketRequestForm))

    ''' <summary>
    ''' Set from the constructor argument; used for the worker list, debtor info and the procedure
    ''' switch in AddToMailOut.
    ''' </summary>
    Private _debtorId As Guid
    ''' <summary>
    ''' Keys the procedure row, the mail-out records, the log entries and the document folders for
    ''' notifications and orders.
    ''' </summary>
    Private _manProcId As Guid
    ''' <summary>
    ''' Read from the loaded procedure row; Guid.Empty when no row was found for _manProcId.
    ''' </summary>
    Private _managerId As Guid
    Private _procedureId As Guid
    ''' <summary>
    ''' Chooses between notification and order behaviour in file naming, target folder, worker
    ''' filtering and analytics labels.
    ''' </summary>
    Private _requestType As TypeWorkerPacketRequest

    Private ReadOnly Property GARTAROState As GartaroState
        Get
            ' Casts the global controller on every read, so it needs the controller instance to be
            ' a MainMenuController.
            Return CType(GARTAROBaseController.Instance, MainMenuController).GARTAROState
        End Get
    End Property

    ''' <summary>
    ''' Nothing when the debtor lookup returns no rows; the name checks in the build and print paths
    ''' guard against that.
    ''' </summary>
    Private _debtorRow As DeptorDS.DeptorRow
    Private _managerProcedure As ManagerProcedureDS.ManagerProcedureRow
    ''' <summary>
    ''' Kept in a field, unlike the editing worker, and replaced by each PrintRequest call.
    ''' </summary>
    Private _printWorker As System.ComponentModel.BackgroundWorker

    Public Sub New(ByVal debtorId As Guid, ByVal manProcId As Guid, ByVal requestType As TypeWorkerPacketRequest)
        MyBase.New()

        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me._debtorId = debtorId
        Me._manProcId = manProcId

        ' Order matters: the ids must be stored before the two row lookups, and the procedure row
        ' must be loaded before GetProcedureId and GetManagerId, which read it.
        Me._debtorRow = GetDebtorRow()
        Me._managerProcedure = GetManagerProcedureRow()
        Me._procedureId = GetProcedureId()
        Me._managerId = GetManagerId()

        Me._requestType = requestType
        ' Both dismissal types share the order title; a notification keeps the title set in
        ' InitializeComponent.
        If _requestType = TypeWorkerPacketRequest.DismissalAct OrElse _requestType = TypeWorkerPacketRequest.DismissalOrder Then
            Me.Text = "Приказ о расторжении трудового договора"
        End If

        ' Navigation and analytics wait for Load instead of running inside the constructor.
        AddHandler Me.Load, AddressOf OnFormLoad
    End Sub

    Public Sub OnFormLoad(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.WebBrowser.Navigate(GALRIRIX.GARTARO.WebForms.Helpers.PathHelper.WorkersNotificationPath)
        Me.SetContextMenuItemForInputElement()

        ' Reports Me.Text, so the title chosen in the constructor is the screen name that gets
        ' sent.
        Me.SendScreenToGoogleAnalitycs(Me.Text)
    End Sub

    Public Overrides Function GetFormName() As String
        Return "workersPacketRequest"
    End Function

    Public Overrides Sub CloseForm()
        Me.Close()
    End Sub

    Public Function GetViewContent() As String Implements IWorkersPacketRequestExternal.GetViewContent
        ' Reads the procedure row again rather than using _managerProcedure, and indexes row 0, so
        ' at least one row must exist.
        Dim managerProcedure = ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0)

        Dim data As New WorkerPacketRequestInfo With {
            .Workers = GetWorkers(),
            .DebtorInfo = GetDebtorInfo(),
            .ManagerInfo = GetManagerInfo(),
            .ProcedureInfo = GetProcedureInfo(),
            .RequestType = Me._requestType,
            .DeclarationDate = CStr(IIf(IsDBNull(managerProcedure.Item("declaration_date")), String.Empty, DBCommon.StringDBValue(managerProcedure, "declaration_date", DBCommon.DBTypeEnum.dbDate)))
            }

        ' The page reads the payload by these property names, so renaming a property changes what
        ' the page receives.
        Return JsonConvert.SerializeObject(data)
    End Function

    Public Sub OpenRequestWordArgs(ByVal actionsJson As String, ByVal content As String) Implements IWorkersPacketRequestExternal.OpenRequestWordArgs
        Try
            ' The page sends a JSON array of action names, used here only for analytics.
            Dim actions = JsonConvert.DeserializeObject(Of String())(actionsJson)
            If actions IsNot Nothing And actions.Length > 0 Then
                ' The names are joined with a trailing underscore, so ["a","b"] is sent as "a_b_".
                Dim tAction = New StringBuilder()
                For Each item In actions
                    tAction.AppendFormat("{0}_", item)
                Next
                GoogleAnalytics.Instance.SendAction("Пакетная генерация документов по работникам", "Редактирование", tAction.ToString())
            End If
        Catch outEx As Exception
            Dim expInnerException = outEx
            Dim argInnerException As String = CStr(1)
        Finally
            ' Runs in Finally, so the document opens even when parsing or analytics fails; it
            ' passes "[]", so no workers arrive and the package-style file name is always used.
            OpenRequestWord(content, "[]")
        End Try

    End Sub

    Public Sub OpenRequestWord(ByVal content As String, ByVal workers As String) Implements IWorkersPacketRequestExternal.OpenRequestWord
        ' A new worker is created on each call, so the busy check below passes on a fresh
        ' instance.
        Dim bw = New ComponentModel.BackgroundWorker
        bw.WorkerSupportsCancellation = True
        AddHandler bw.DoWork, AddressOf BuildRequestDocument
        AddHandler bw.RunWorkerCompleted, AddressOf OnDocumentBuildCompleted

        If bw.IsBusy <> True Then
            ' The form stays disabled until OnDocumentBuildCompleted turns it back on.
            Me.Enabled = False
            Progress.Start(Me, "Редактирование шаблона", "Формируем название файла", True)
            ' Content and workers travel as one WorkerAssignment; BuildRequestDocument reads them
            ' late-bound as .content and .workers.
            bw.RunWorkerAsync(New CourtRecords2.WorkerAssignment(Of String, String)(content, workers))
        End If

        ' Pumping messages lets progress updates and the completion handler run on the UI thread,
        ' while the page's call returns only after the worker has finished.
        While bw.IsBusy
            Application.DoEvents()
        End While
    End Sub

    Public Sub OnDocumentBuildCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        Progress.CloseP()
        ' e.Error holds only exceptions that BuildRequestDocument does not catch itself; access
        ' and path-length errors are already shown there.
        If e.Error IsNot Nothing Then
            Alert.Warning(Me, e.Error.Message)
        End If
        ' Statistics and analytics are sent whether or not the build failed; any type other than
        ' Notification is labelled as an order.
        CType(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(Interop.Datamart.DMStatisticSections.dmEdittingPacketWorkerRequest)
        GoogleAnalytics.Instance.SendAction("Пакетная генерация запросов", "Редактирование", String.Format("Редактирование {0} об увольнении сотрудников", If(Me._requestType = TypeWorkerPacketRequest.Notification, "Уведомления", "Приказа")))
        Me.Enabled = True
    End Sub

    ''' <summary>
    ''' Runs on the worker thread. It names the document, writes the HTML with its images to a temp
    ''' folder, converts it, and then copies the result to the procedure's folder. It also keeps a
    ''' hidden read-only ".orig" copy beside it and opens the saved file.
    ''' </summary>
    Public Sub BuildRequestDocument(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Try
            Dim source As String = e.Argument.content.ToString()

            ' array of workers
            Dim workers = JsonConvert.DeserializeObject(Of GALRIRIX.GARTARO.Domain.Workers.PacketRequest.WorkerInfo())(CStr(e.Argument.workers))

            Dim deptor_name As String = String.Empty
            ' A missing row, a null name or an empty name all leave the debtor name empty before
            ' shortening.
            If (Me._debtorRow IsNot Nothing) AndAlso (Not Me._debtorRow.IsnameNull) AndAlso (Not String.IsNullOrEmpty(Me._debtorRow.name)) Then
                deptor_name = Me._debtorRow.name
            End If
            deptor_name = StringUtils.GetOrganizationShortName(deptor_name)

            Me.Cursor = Cursors.WaitCursor

            ' Invalid path characters and spaces become underscores, so "A B" turns into "A_B".
            Dim safeDeptorName = FolderPathHelper.ReplaceInvalidChars(deptor_name, "_"c).Replace(" "c, "_"c)
            Dim sampleArgs = String.Empty

            Dim docNameTemplate = String.Empty
            Dim docName = String.Empty

            ' Only a single order or act is named after the worker. Notifications and multi-worker
            ' packages use the package name.
            If workers.Length = 1 AndAlso Not Me._requestType = TypeWorkerPacketRequest.Notification Then
                docNameTemplate = "Приказ_об_увольнении_{0}"
                ' Surname plus initials: "Lastname Firstname Middlename" gives "Lastname_FM", so
                ' the name becomes "Приказ_об_увольнении_Lastname_FM" before safeFiledoc adds its
                ' stamp or suffix.
                Dim fullNameParts = workers(0).FullNameGenetive.Split(" "c)
                Dim templateName = fullNameParts(0)
                If fullNameParts.Length > 1 Then
                    templateName &= "_" & fullNameParts(1).Substring(0, 1)
                End If
                If fullNameParts.Length > 2 Then
                    templateName &= fullNameParts(2).Substring(0, 1)
                End If
                docName = safeFiledoc(String.Format(docNameTemplate, templateName))
            Else
                docNameTemplate = "Пакет_{0}_об_увольнении_работников_{1}"
                ' Only the plural document word differs: notifications versus orders, followed by
                ' the shortened debtor name.
                sampleArgs = If(Me._requestType = TypeWorkerPacketRequest.Notification, "уведомлений", "приказов")
                docName = safeFiledoc(String.Format(docNameTemplate, sampleArgs, safeDeptorName))
            End If

            ' The HTML and its "_files" folder sit side by side in the temp directory, because the
            ' image and file-list links below use the relative path docName_files\.
            Dim htmlFile As String = Path.Combine(Path.GetTempPath, String.Format("{0}.html", docName))
            Dim fileFolder As String = Path.Combine(Path.GetTempPath, String.Format("{0}_files", docName))

            If Not Directory.Exists(fileFolder) Then
                Directory.CreateDirectory(fileFolder)
            End If

            ' make images with logo for MSO 
            Progress.ShowMessage("Подготавливаем изображения для шаблона..")
            ' Collects the image names for the logo and manifest writers. Each name is added here
            ' and again inside GetMsoImg, so the list holds two entries per image.
            Dim images As New ArrayList
            Try

                Dim strs = New List(Of String)
                strs.Add("egrul_barcode_1.png")
                strs.Add("egrul_barcode_2.png")
                strs.Add("egrul_barcode_2-2.png")
                strs.Add("egrul_barcode_3.png")
                strs.Add("egrul_barcode_4.png")
                strs.Add("egrul_barcode_5.png")
                strs.Add("egrul_barcode_6.png")
                strs.Add("egrul_barcode_7.png")

                ' Set before the loop so img always refers to a loaded image; each Case then
                ' reloads the image matching the current name.
                Dim img = IconList.GetImage("egrul_barcode_1.png")

                For Each s In strs
                    Select Case s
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
                    Dim file = Path.Combine(fileFolder, s)
                    ' Each image is saved as PNG into the "_files" folder under its own name,
                    ' which is the name the markup refers to.
                    img.Save(file, Drawing.Imaging.ImageFormat.Png)
                    images.Add(s)

                    ' The shape id comes from the list count: the first image is added once before
                    ' this call, so its id is "0001"; the second gets "0003".
                    Dim imageMarkup = GetMsoImg(s, 115, 48, images, docName & "_files")
                    ' Replaces the page's placeholder tag for this image with the VML-plus-img
                    ' markup; the lazy pattern stops at the first "'/>" after src.
                    source = Regex.Replace(source, "<img data-src='" & s & "' src='.*?'/>", imageMarkup)
                Next

            Catch ex As Exception

            End Try

            Progress.ShowMessage("..Подготовили изображения для шаблона")

            ' Adds the VML and Office namespace declarations to every "<html" occurrence; the v:
            ' and o: prefixes in GetMsoImg's markup depend on them.
            source = Regex.Replace(source, "<html", "<html xmlns:v=""urn:schemas-microsoft-com:vml"" xmlns:o=""urn:schemas-microsoft-com:office:office""")


            ' Only a template without its own file-list reference and with a plain "<style>" tag
            ' gets links to filelist.xml and editdata.mso in the "_files" folder, plus the VML
            ' behaviour style for non-Office renderers.
            If Not source.Contains("filelist.xml") Then
                If source.Contains("<style>") Then
                    Dim styleTemplate As String = "<link rel=""File-List"" href=""" & docName & "_files\filelist.xml"">"
                    styleTemplate &= "<link rel=""Edit-Time-Data"" href=""" & docName & "_files\editdata.mso"">"
                    styleTemplate &= "<!--[if !mso]><style>v\:* {behavior:url(#default#VML);}</style><![endif]-->"
                    source = Regex.Replace(source, "<style>", styleTemplate & "<style>")
                End If
            End If

            Progress.ShowMessage("Формируем HTML файл..")
            ' Overwrites any earlier temp file of the same name; Encoding.UTF8 writes a byte-order
            ' mark.
            Using sw As New System.IO.StreamWriter(htmlFile, False, System.Text.Encoding.UTF8)
                sw.Write(source)
            End Using
            Progress.ShowMessage("..Сформировали HTML файл.")

            ' The path returned by the conversion is the file that is later copied to the final
            ' folder.
            Dim wordFile = ComBO.HtmlToWord(htmlFile, True)
            Dim wordFileContent = Encoding.Default.GetBytes(source)
            ' The logo and image manifest are written into the same "_files" folder, using the
            ' names collected above.
            GeneratorUtil.WriteLogo(Me._managerId, fileFolder, images)
            GeneratorUtil.WriteImageManifest(images, Util.ConvertLongToGuid(166), fileFolder, fileFolder)

            ' GetRequestFolderPath creates the folder before the length check. With a
            ' 240-character folder and a 10-character name, 240 + 1 + 10 + 4 = 255 characters,
            ' which is over the limit and raises the exception below.
            Dim renamedFile = Path.Combine(Me.GetRequestFolderPath(docName), docName & ".doc")

            If (renamedFile.Length > 254) Then
                Throw New PathTooLongException(String.Format("Вы пытаетесь сохранить документ по пути. {0}:{1}{1}Длина пути не должна превышать 254 символа. Сократите, пожалуйста путь сохранения файлов.{1}{1}", renamedFile, vbNewLine))
            Else
                If Not Directory.Exists(Path.GetDirectoryName(renamedFile)) Then
                    Directory.CreateDirectory(Path.GetDirectoryName(renamedFile))
                End If

                ' Overwrites an existing file with the same name; safeFiledoc normally picks a
                ' free name first.
                File.Copy(wordFile, renamedFile, True)
                ' The ".orig" snapshot is taken right after saving, so it matches the generated
                ' content before any user edits.
                LockRequestFile(renamedFile)

                ComBO.OpenWordDocument(renamedFile, True)
            End If


        Catch ue As UnauthorizedAccessException
            ' Any other exception leaves DoWork and reaches OnDocumentBuildCompleted through
            ' e.Error.
            Alert.Warning(Me, ue.Message)
        Catch pee As PathTooLongException
            Alert.Warning(Me, pee.Message)
        Finally
            ' Restores the cursor on success and on every handled or unhandled failure.
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' On select type T8-work-template
    ''' </summary>
    ''' <param name="templateType"></param>
    ''' <remarks></remarks>
    Public Sub OnSelectT8TemplateType(ByVal templateType As Integer) Implements IWorkersPacketRequestExternal.OnSelectT8TemplateType
        Dim mainForm = CType(GARTAROBaseController.Instance, MainMenuController)
        ' Integers that match no enum value are ignored; among the defined types, only act and
        ' order send statistics, and a notification sends nothing.
        If [Enum].IsDefined(GetType(TypeWorkerPacketRequest), templateType) Then
            Select Case CType(templateType, TypeWorkerPacketRequest)
                Case TypeWorkerPacketRequest.DismissalAct
                    mainForm.SendDatamartStatistic(Interop.Datamart.DMStatisticSections.dmEdittingPacketWorkerAct)
                Case TypeWorkerPacketRequest.DismissalOrder
                    mainForm.SendDatamartStatistic(Interop.Datamart.DMStatisticSections.dmEdittingPacketWorkerOrder)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Same blocking worker pattern as OpenRequestWord. Here DoWork disables the form itself, and
    ''' the completion handler enables it again.
    ''' </summary>
    Public Sub PrintRequest(ByVal content As String, ByVal workers As String) Implements IWorkersPacketRequestExternal.PrintRequest
        _printWorker = New ComponentModel.BackgroundWorker
        _printWorker.WorkerSupportsCancellation = True
        AddHandler _printWorker.DoWork, AddressOf PrintRequest_DoWork
        AddHandler _printWorker.RunWorkerCompleted, AddressOf PrintRequest_RunWorkerCompleted

        If _printWorker.IsBusy <> True Then
            Progress.Start(Me, "Печать запросов", "Формируем название файла", True)
            _printWorker.RunWorkerAsync(New CourtRecords2.WorkerAssignment(Of String, String)(content, workers))
        End If

        While _printWorker.IsBusy
            Application.DoEvents()
        End While
    End Sub

    Private Sub PrintRequest_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        ' e.Error is not checked because PrintRequest_DoWork catches every exception and reports
        ' it through Progress.ShowError; printing statistics are sent in every case.
        Progress.CloseP()
        CType(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(Interop.Datamart.DMStatisticSections.dmPrinting)
        GoogleAnalytics.Instance.SendAction("Пакетная генерация запросов", "Печать", String.Format("Печать {0} об увольнении сотрудников", If(Me._requestType = TypeWorkerPacketRequest.Notification, "Уведомления", "Приказа")))
        Me.Enabled = True
    End Sub

    Private Sub PrintRequest_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        ' UI changes are marshalled with Invoke. This does not deadlock because the UI thread is
        ' pumping messages in PrintRequest's loop.
        Me.Invoke(New MethodInvoker(Sub() Me.Cursor = Cursors.WaitCursor))
        Try
            Me.Invoke(New MethodInvoker(Sub() Me.Enabled = False))

            Dim deptor_name As String = String.Empty
            If (Me._debtorRow IsNot Nothing) AndAlso (Not Me._debtorRow.IsnameNull) AndAlso (Not String.IsNullOrEmpty(Me._debtorRow.name)) Then
                deptor_name = Me._debtorRow.name
            End If
            deptor_name = StringUtils.GetOrganizationShortName(deptor_name)

            ' From here to the HTML write, the steps match BuildRequestDocument, so naming, image
            ' and header changes need to be made in both.
            Dim content As String = e.Argument.content.ToString()
            Dim workers = JsonConvert.DeserializeObject(Of GALRIRIX.GARTARO.Domain.Workers.PacketRequest.WorkerInfo())(CStr(e.Argument.workers))

            Dim safeDeptorName = FolderPathHelper.ReplaceInvalidChars(deptor_name, "_"c).Replace(" ", "_")

            Dim sampleArgs = String.Empty
            Dim docNameTemplate = String.Empty
            Dim docName = String.Empty

            If workers.Length = 1 AndAlso Not Me._requestType = TypeWorkerPacketRequest.Notification Then
                docNameTemplate = "Приказ_об_увольнении_{0}"
                Dim fullNameParts = workers(0).FullNameGenetive.Split(" "c)
                Dim templateName = fullNameParts(0)
                If fullNameParts.Length > 1 Then
                    templateName &= "_" & fullNameParts(1).Substring(0, 1)
                End If
                If fullNameParts.Length > 2 Then
                    templateName &= fullNameParts(2).Substring(0, 1)
                End If
                docName = safeFiledoc(String.Format(docNameTemplate, templateName))
            Else
                docNameTemplate = "Пакет_{0}_об_увольнении_работников_{1}"
                sampleArgs = If(Me._requestType = TypeWorkerPacketRequest.Notification, "уведомлений", "приказов")
                docName = safeFiledoc(String.Format(docNameTemplate, sampleArgs, safeDeptorName))
            End If

            Dim htmlFile As String = Path.Combine(Path.GetTempPath, String.Format("{0}.html", docName))
            Dim fileFolder As String = Path.Combine(Path.GetTempPath, String.Format("{0}_files", docName))

            If Not Directory.Exists(fileFolder) Then
                Directory.CreateDirectory(fileFolder)
            End If

            Progress.ShowMessage("Подготавливаем изображения для шаблона..")
            Dim images As New ArrayList
            Try

                Dim strs = New List(Of String)
                strs.Add("egrul_barcode_1.png")
                strs.Add("egrul_barcode_2.png")
                strs.Add("egrul_barcode_2-2.png")
                strs.Add("egrul_barcode_3.png")
                strs.Add("egrul_barcode_4.png")
                strs.Add("egrul_barcode_5.png")
                strs.Add("egrul_barcode_6.png")
                strs.Add("egrul_barcode_7.png")

                Dim img = IconList.GetImage("egrul_barcode_1.png")

                For Each s In strs
                    Select Case s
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
                    Dim file = Path.Combine(fileFolder, s)
                    img.Save(file, Drawing.Imaging.ImageFormat.Png)
                    images.Add(s)

                    Dim imageMarkup = GetMsoImg(s, 115, 48, images, docName & "_files")
                    content = Regex.Replace(content, "<img data-src='" & s & "' src='.*?'/>", imageMarkup)
                Next
            Catch
            End Try

            Progress.ShowMessage("..Подготовили изображения для шаблона")

            content = Regex.Replace(content, "<html", "<html xmlns:v=""urn:schemas-microsoft-com:vml"" xmlns:o=""urn:schemas-microsoft-com:office:office""")

            If Not content.Contains("filelist.xml") Then
                If content.Contains("<style>") Then
                    Dim styleTemplate As String = "<link rel=""File-List"" href=""" & docName & "_files\filelist.xml"">"
                    styleTemplate &= "<link rel=""Edit-Time-Data"" href=""" & docName & "_files\editdata.mso"">"
                    styleTemplate &= "<!--[if !mso]><style>v\:* {behavior:url(#default#VML);}</style><![endif]-->"
                    content = Regex.Replace(content, "<style>", styleTemplate & "<style>")

                End If
            End If
            ' Unlike the edit path, the temp HTML path is shown in the progress window.
            Progress.ShowMessage(String.Format("В файле" & vbNewLine & """{0}""", htmlFile))
            Progress.ShowMessage("Формируем HTML файл..")
            Using sw As New System.IO.StreamWriter(htmlFile, False, System.Text.Encoding.UTF8)
                sw.Write(content)
            End Using
            Progress.ShowMessage("..Сформировали HTML файл.")
            Dim wordFile = ComBO.HtmlToWord(htmlFile, True)
            Dim wordFileContent = Encoding.Default.GetBytes(content)
            GeneratorUtil.WriteLogo(Me._managerId, fileFolder, images)
            GeneratorUtil.WriteImageManifest(images, Util.ConvertLongToGuid(166), fileFolder, fileFolder)

            Dim renamedFile = Path.Combine(Me.GetRequestFolderPath(docName), docName & ".doc")

            ' If the path is too long, the copy and its ".orig" snapshot are skipped without a
            ' message, but printing still happens.
            If (renamedFile.Length <= 254) Then
                If Not Directory.Exists(Path.GetDirectoryName(renamedFile)) Then
                    Directory.CreateDirectory(Path.GetDirectoryName(renamedFile))
                End If

                File.Copy(wordFile, renamedFile, True)
                LockRequestFile(renamedFile)
            End If

            ' Prints from the temp HTML file, not from the copied document, so a failed or skipped
            ' copy does not block printing.
            ComBO.PrintHtmlWordDocument(htmlFile, Me, True)
        Catch ex As Exception
            Progress.ShowError(Me, ex.Message, ex)
        Finally
            Me.Invoke(New MethodInvoker(Sub() Me.Cursor = Cursors.Default))
        End Try
    End Sub

    Public Function GetLastMailOutNumber() As String Implements IWorkersPacketRequestExternal.GetLastMailOutNumber
        Dim res As String
        Try
            ' The manager-procedure id is what the mail-out queries below are keyed by.
            Dim deptor_id As Guid = _manProcId

            Dim time As ITimeProvider = New SimpleTimeProvider()

            ' The last used number is the next free number minus one; if the next number is 15,
            ' the value reported is 14.
            Dim lastMailNumber As Long = MailOutBO.GetNextMailNumberSimply(deptor_id) - 1
            Dim countMail As Long = MailOutBO.GetCountMail(deptor_id)
            Dim countMailInYear As Long = MailOutBO.GetCountMailInYear(deptor_id, time)

            ' The page receives a three-element array: last number, total count, and count for the
            ' current year, for example [14,20,5].
            res = JsonConvert.SerializeObject(New Long() {lastMailNumber, countMail, countMailInYear})
        Catch ex As Exception
            ' Any failure reaches the page as an exception with this fixed message.
            Throw New Exception("Ошибка при получении последнего номера исходящего")
        End Try
        Return res
    End Function

    Public Sub PrintEnvelopes(ByVal envelopesJson As String) Implements IWorkersPacketRequestExternal.PrintEnvelopes
        Try
            Me.Cursor = Cursors.WaitCursor

            ' Each envelope is a dictionary with optional "name" and "index" keys; a missing key
            ' gives an empty field.
            Dim envelopes = JsonConvert.DeserializeObject(Of List(Of Dictionary(Of String, String)))(envelopesJson)

            If envelopes.Count > 0 Then
                ' VB array bounds are inclusive, so three envelopes give New Data(2), which has
                ' slots 0 to 2.
                Dim listEnvelope As GALRIRIX.PrintEnvelope.Data() = New GALRIRIX.PrintEnvelope.Data(envelopes.Count - 1) {}
                Dim index As Integer = 0
                For Each envelope In envelopes
                    Dim variable = New GALRIRIX.PrintEnvelope.Data
                    If (envelope.ContainsKey("name")) Then
                        Dim name = envelope("name")
                        variable.ToName = name
                        ' Declension runs only when the setting is on and the name has no straight
                        ' quote or guillemet; otherwise the name keeps its given form.
                        If (GALRIRIX.GARTARO.Common.Settings.Instance.AUseMorpher AndAlso name.IndexOf(""""c) = -1 AndAlso name.IndexOf("«"c) = -1 AndAlso name.IndexOf("»"c) = -1) Then
                            Dim declinedName = (New Склонятель()).Проанализировать(name)
                            If (Not (declinedName Is Nothing)) Then
                                Dim isFIO = (declinedName.ЯвляетсяФИО)
                                ' A nonzero gender-number value from the analyser is passed on as
                                ' the sex flag.
                                Dim sex = CInt(declinedName.РодЧисло) <> 0
                                ' Names starting with these legal-form prefixes are declined as
                                ' plain text even when the analyser reports a personal name.
                                If (name.StartsWith("ИП ") OrElse name.StartsWith("ООО ") OrElse name.StartsWith("ПАО ")) Then
                                    isFIO = False
                                End If
                                ' The recipient name becomes dative: the personal-name path uses
                                ' the sex flag, while the text path declines word by word.
                                variable.ToName = CStr(IIf(isFIO, ExclusionWordsName.GetFIOToPadezh(name, Padezh.Дательный, sex), StringUtils.GetTextToPadezh(name, Padezh.Дательный)))
                            End If
                        End If
                    Else
                        variable.ToName = String.Empty
                    End If
                    ' The address stays empty here and is filled by EnvelopeBuilder together with
                    ' the sender details.
                    variable.ToAddr = String.Empty
                    If (envelope.ContainsKey("index")) Then
                        variable.ToIndex = envelope("index")
                    Else
                        variable.ToIndex = String.Empty
                    End If

                    ' The short debtor name is used for the Provider and DebtorFPName settings,
                    ' and the full debtor name for any other setting.
                    Dim fromName = IIf(GALRIRIX.GARTARO.Common.Settings.Instance.EnvelopeFrom = GALRIRIX.GARTARO.Common.Settings.EnvelopeFromEnum.Provider _
                        OrElse GALRIRIX.GARTARO.Common.Settings.Instance.EnvelopeFrom = GALRIRIX.GARTARO.Common.Settings.EnvelopeFromEnum.DebtorFPName, GARTAROState.DebtorShortName, GARTAROState.DebtorName).ToString()

                    ' Only a physical debtor passes its own sex flag to the address builder;
                    ' otherwise False is passed.
                    If DeptorBO.IsPhysical(Me._debtorRow) Then
                        EnvelopeBuilder.FillEnvelopeAddress(variable, Me._managerId, Me._procedureId, AddressKind.DefaultAddress, CStr(fromName), Me._debtorRow.sex)
                    Else
                        EnvelopeBuilder.FillEnvelopeAddress(variable, Me._managerId, Me._procedureId, AddressKind.DefaultAddress, CStr(fromName), False)
                    End If
                    listEnvelope(index) = variable
                    index += 1

                Next
                ' An empty list skips the preview altogether.
                GALRIRIX.PrintEnvelopeAPI.PrintEnvelope.ShowPrintPreview(Me, listEnvelope)
            End If
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            ' The cursor is reset before the fixed-message exception is thrown to the caller.
            Throw New Exception("Ошибка при печати конвертов")
        End Try
    End Sub

    Public Function GetFirstWorkDateForPeriod(ByVal dateJson As String) As String Implements IWorkersPacketRequestExternal.GetFirstWorkDateForPeriod
        ' The page sends a JSON date, and the result is either a JSON date or an empty string.
        Dim targetDate As DateTime = JsonConvert.DeserializeObject(Of DateTime)(dateJson)
        Dim manager As New WorkCalendarManager(GALRIRIX.GARTARO.Common.Settings.Instance.AConnectedFMRoot)

        ' -1 means the work calendar has no data for that year, so no answer can be given.
        Dim calendarIndex = manager.GetCalendarIndexByYear(targetDate.Year)
        If (calendarIndex = -1) Then
            Return ""
        End If
        Dim lastMonth = targetDate.Month
        Dim monthDays = manager.Years(calendarIndex).GetDaysForMonth(targetDate.Month)
        ' monthDays is indexed from zero, hence Day - 1. The loop moves forward one day at a time
        ' until it reaches a day marked True: if the 1st and 2nd are False and the 3rd is True, a
        ' date on the 1st returns the 3rd.
        While (Not monthDays(targetDate.Day - 1))
            targetDate = targetDate.AddDays(1)

            ' On a month change, the month's flags are reloaded, and the calendar index is
            ' reloaded only when the year changed too; a year with no data ends the search with
            ' "".
            If (lastMonth <> targetDate.Month) Then
                lastMonth = targetDate.Month
                If (calendarIndex <> manager.GetCalendarIndexByYear(targetDate.Year)) Then
                    calendarIndex = manager.GetCalendarIndexByYear(targetDate.Year)
                    If (calendarIndex = -1) Then
                        Return ""
                    End If
                End If
                monthDays = manager.Years(calendarIndex).GetDaysForMonth(targetDate.Month)
            End If
        End While
        Return JsonConvert.SerializeObject(targetDate)
    End Function

    Public Sub AddToMailOut(ByVal lettersJson As String) Implements IWorkersPacketRequestExternal.AddToMailOut
        Try
            Dim manProcId As Guid = Me._manProcId
            Me.Cursor = Cursors.WaitCursor

            Dim letters = JsonConvert.DeserializeObject(Of List(Of Dictionary(Of String, String)))(lettersJson)

            ' Grows by one per letter, and is used afterwards to select the new rows in the
            ' mail-out grid.
            Dim savedNumbers As String() = {}

            For Each letter In letters
                Dim senderName As String = String.Empty
                Dim senderAddress As String = String.Empty
                Dim mailOutNumber As String = String.Empty
                Dim docName As String = String.Empty

                Try
                    senderName = letter.Item("senderName")
                    ' The short name is used only when the full name is over 145 characters and
                    ' the short one fits: a 150-character name with an 80-character short name
                    ' uses the short one. A missing "shortSenderName" key then counts as a failed
                    ' letter.
                    If senderName.Length > 145 AndAlso letter.Item("shortSenderName").Length <= 145 Then
                        senderName = letter.Item("shortSenderName")
                    End If

                    senderAddress = letter.Item("address")
                    mailOutNumber = letter.Item("mailOutNumber")
                    docName = letter.Item("title")

                    ' ReDim to the old length raises the upper bound by one: an array of n items
                    ' becomes n + 1, and the new last slot gets the number.
                    ReDim Preserve savedNumbers(savedNumbers.Length)
                    ' The number is stored before AddMailRecord runs, so a letter that fails in
                    ' the database is still searched for during selection.
                    savedNumbers(savedNumbers.Length - 1) = letter.Item("mailOutNumber")

                    AddMailRecord(senderName, senderAddress, docName, Date.Now, mailOutNumber, manProcId)
                Catch edbo As BOException
                    Logger.Error(String.Format("Ошибка во время записи данных о запросе по работнику {0} в БД", JsonConvert.SerializeObject(letter)), edbo)
                Catch ex As Exception
                    Logger.Error(String.Format("Ошибка при получении данных о запросе по работнику: {0}", JsonConvert.SerializeObject(letter)), ex)
                End Try
            Next

            Me.Cursor = Cursors.Default
            ' The form closes before the main window changes section, but the method keeps running
            ' to finish the navigation.
            Me.Close()

            Me.Cursor = Cursors.WaitCursor

            Dim currentManProcId = CType(GARTAROBaseController.Instance, MainMenuController).GARTAROState.ManProcId

            ' Switches the main window to this form's procedure when it differs, so the refreshed
            ' list shows the procedure the records were saved for.
            If (manProcId <> currentManProcId) Then
                CType(GARTAROBaseController.Instance, MainMenuController).SwitchManagerProcedure(Me._managerId, Me._debtorId, Me._procedureId)
            End If

            ' Opens the mail section and then its outgoing subsection, marks it current, and
            ' refreshes, so the new rows are in the grid before selection.
            GARTAROBaseController.Instance.DoCommand("MailSection")
            GARTAROBaseController.Instance.DoCommand("MailOutSection")

            GARTAROState.CurrentSection = "MailOutSection"
            GARTAROBaseController.Instance.DoCommand("Refresh")

            Me.SelectRowsByMailNumbers(savedNumbers)

            Me.DialogResult = DialogResult.OK
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            ' Failures in the navigation steps are rethrown with the original exception kept as
            ' the inner exception.
            Throw New Exception("Ошибка при добавлении записей об исходящих при пакетной генерации запросов", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds and saves one outgoing-mail row, then writes a log entry describing it.
    ''' </summary>
    Private Sub AddMailRecord(senderName As String, senderAddress As String,
                              docName As String, sendDate As Date, mailOutNumber As String, manProcId As Guid)
        Dim sender As String = String.Empty
        Dim address As String = String.Empty
        Dim mail_number As String = String.Empty

        ' TypeOf Nothing Is Object is False, so null arguments leave the matching fields as empty
        ' strings.
        If (TypeOf senderName Is Object) Then
            sender = senderName.ToString()
        End If
        If (TypeOf senderAddress Is Object) Then
            address = senderAddress.ToString()
        End If
        If (TypeOf mailOutNumber Is Object) Then
            mail_number = mailOutNumber.ToString()
        End If

        Dim mailOutDS = New MailOutDS
        Dim itemRow = MailOutBO.NewMailOutRow(mailOutDS)

        ' set default value
        DBCommon.SetDbValue(itemRow, "manproc_id", Util.FormatGuid(manProcId))
        ' Every record from this form is marked as a non-list item and stores only the date part
        ' of the send date.
        DBCommon.SetDbValue(itemRow, "is_list", Boolean.FalseString, DBCommon.DBTypeEnum.dbBoolean)
        DBCommon.SetDbValue(itemRow, "send_date", Util.GetDate(sendDate.Date, Util.DateFormat.Full))

        ' set value
        DBCommon.SetDbValue(itemRow, "mail_number", mail_number, DBCommon.DBTypeEnum.dbString)
        DBCommon.SetDbValue(itemRow, "receipt_date", String.Empty, DBCommon.DBTypeEnum.dbString)
        DBCommon.SetDbValue(itemRow, "sender", sender, DBCommon.DBTypeEnum.dbString)
        DBCommon.SetDbValue(itemRow, "sender_address", address, DBCommon.DBTypeEnum.dbString)
        ' Rows are always saved as initial requests with the report flag set, and with an empty
        ' receipt date.
        DBCommon.SetDbValue(itemRow, "type_request", CStr(MailOutBO.TypeRequestEnum.InitialRequest), DBCommon.DBTypeEnum.dbInteger)
        DBCommon.SetDbValue(itemRow, "include_report", Boolean.TrueString, DBCommon.DBTypeEnum.dbBoolean)
        DBCommon.SetDbValue(itemRow, "document_name", docName, DBCommon.DBTypeEnum.dbString)

        Dim mail_type_envelope = GALRIRIX.GARTARO.Common.Settings.Instance.AMailRegistryTypeEnvelope
        ' The envelope type is written only when the setting is non-empty; otherwise the row keeps
        ' its default.
        If (Not String.IsNullOrEmpty(mail_type_envelope)) Then
            DBCommon.SetDbValue(itemRow, "type_envelope", mail_type_envelope, DBCommon.DBTypeEnum.dbString)
        End If

        ' save
        mailOutDS.MailOut.AddMailOutRow(itemRow)

        ' The database create runs before logging, so the log only describes rows that were saved.
        MailOutBO.Create(mailOutDS)
        LogCreateEvent(mailOutDS, itemRow)
    End Sub

    Private Sub SelectRowsByMailNumbers(mailNumbers As String())
        Dim grid = GARTAROState.ContentView.ContentViewState.GridControl.Grid

        With grid.SelectedRows
            ' Replaces the current selection. Numbers with no matching "_mail_no" cell are
            ' skipped, and the first matching row is taken for each number.
            .Clear()
            For Each mailNumber In mailNumbers
                Dim mailOutRow = grid.DataRows.Cast(Of Xceed.Grid.DataRow).FirstOrDefault(Function(row) (row.Cells("_mail_no").Value.ToString() = mailNumber))
                If (mailOutRow IsNot Nothing) Then
                    .Add(mailOutRow)
                End If
            Next
        End With
    End Sub

    Private Sub LogCreateEvent(ByVal mailOutDS As MailOutDS, ByVal row As MailOutDS.MailOutRow)
        Dim logsCtrl As New LogsController()

        ' Each created row gets one log entry tied to the current user and this form's procedure,
        ' saved at once.
        logsCtrl.AddLogsToRow(row, "Создана запись ", MailOutRowToString(row), GartaroState.CurrentUser.Id, Me._manProcId)
        logsCtrl.SaveLogsToDB(Nothing)
    End Sub

    Private Function MailOutRowToString(ByVal row As MailOutDS.MailOutRow) As String
        Dim result As String = String.Format("Номер исх. {0}, {1}, получатель {2}, дата отправки {3}", row.mail_number, row.document_name, row.sender, row.send_date.ToShortDateString())

        ' AddMailRecord always sets include_report, so rows created by this form always get the
        ' report-wording suffix.
        If (row.include_report = True) Then
            result &= String.Format(", установлен признак отображения в отчёте, формулировка для отчёта: ""{0}""", row.report_string)
        End If

        Return result
    End Function

    Public Sub SetWorkersOrderDate(ByVal workerIdsJson As String, ByVal orderDate As String) Implements IWorkersPacketRequestExternal.SetWorkersOrderDate
        ' If the user declines, nothing changes and the form stays open.
        If Alert.YesNo(Me, "Указать дату приказа об увольнении для всех выбранных работников в форме ""Свойства работника""?") Then

            Dim workersIds = JsonConvert.DeserializeObject(Of Guid())(workerIdsJson)

            Dim dateOrder As Date

            ' The date is parsed with the current culture; an unparseable value raises an
            ' exception and no worker is changed.
            If Date.TryParse(orderDate, dateOrder) Then
                WorkerBO.DismissWorkersByDate(workersIds, dateOrder)

                ' The form closes only after the workers have been updated.
                Me.Close()
            Else
                Throw New InvalidCastException("Невалидная дата увольнения")
            End If
        End If
    End Sub

    Private Function GetWorkers() As List(Of WorkerInfo)
        Dim workers As New List(Of WorkerInfo)
        Dim wds = WorkerBO.GetByDeptorId(Me._debtorId)
        If wds IsNot Nothing Then
            For Each tt In wds.Worker
                ' Only workers without an order date are listed. For notifications, workers who
                ' already have a notification date are also skipped.
                If tt.Isorder_dateNull Then
                    If Me._requestType = TypeWorkerPacketRequest.Notification Then
                        If Not tt.Isdate_notificationNull Then
                            Continue For
                        End If
                    End If

                    Dim sb = New StringBuilder

                    ' Non-empty name parts are joined with single spaces: a surname and a middle
                    ' name alone give "Surname Middle".
                    If Not tt.IslastnameNull AndAlso Not String.IsNullOrEmpty(tt.lastname) Then
                        sb.Append(tt.lastname)
                    End If
                    If Not tt.IsfirstnameNull AndAlso Not String.IsNullOrEmpty(tt.firstname) Then
                        If sb.Length > 0 Then sb.Append(" ")
                        sb.Append(tt.firstname)
                    End If
                    If Not tt.IsmiddlenameNull AndAlso Not String.IsNullOrEmpty(tt.middlename) Then
                        If sb.Length > 0 Then sb.Append(" ")
                        sb.Append(tt.middlename)
                    End If

                    ' Null address parts are replaced by empty strings on the data row itself,
                    ' before GetFullAddress combines them.
                    If tt.Ispost_indexNull Then
                        tt.post_index = String.Empty
                    End If
                    If tt.Isregion1Null Then
                        tt.region1 = String.Empty
                    End If
                    If tt.IscityNull Then
                        tt.city = String.Empty
                    End If
                    If tt.Isa_addressNull Then
                        tt.a_address = String.Empty
                    End If

                    Dim fullAddress = StringUtils.GetFullAddress(tt.post_index, tt.region1, tt.city, tt.a_address)

                    Dim wi As New WorkerInfo With {
                            .Id = tt.worker_id,
                            .LastName = If(tt.IslastnameNull, String.Empty, tt.lastname),
                            .FirstName = If(tt.IsfirstnameNull, String.Empty, tt.firstname),
                            .MiddleName = If(tt.IsmiddlenameNull, String.Empty, tt.middlename),
                            .Position = tt.position,
                            .PositionGenetive = StringUtils.GetTextToPadezh(tt.position, Padezh.Родительный),
                            .FullNameGenetive = ExclusionWordsName.GetFIOToPadezh(sb.ToString, Padezh.Родительный, Not tt.sex),
                            .FullNameDative = ExclusionWordsName.GetFIOToPadezh(sb.ToString, Padezh.Дательный, Not tt.sex),
                            .Address = fullAddress
                    }
                    workers.Add(wi)
                End If
            Next
        End If
        Return workers
    End Function


    Private Function GetDebtorInfo() As Object
        ' These info objects are returned untyped and are only serialised into the page payload.
        Return DeptorBO.GetDebtorInfo(Me._debtorId)
    End Function

    Private Function GetManagerInfo() As Object
        Return ManagerBO.GetManagerInfo(Me._managerId)
    End Function

    Private Function GetProcedureInfo() As Object
        Return ManagerProcedureBO.GetManagerProcedureInfo(Me._manProcId)
    End Function

    Private Function GetManagerId() As Guid
        ' Guid.Empty when no procedure row was loaded.
        Return If(Not (Me._managerProcedure Is Nothing), Me._managerProcedure.manager_id, Guid.Empty)
    End Function

    Private Function GetDebtorRow() As DeptorDS.DeptorRow
        Dim dataDeptor As DeptorDS = DeptorBO.GetById(Me._debtorId)
        ' The first matching debtor row, or Nothing when there is none.
        Return If(dataDeptor.Deptor.Count > 0, dataDeptor.Deptor(0), Nothing)
    End Function

    Private Function GetManagerProcedureRow() As ManagerProcedureDS.ManagerProcedureRow
        Dim mp As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(Me._manProcId)
        Return If(mp.ManagerProcedure.Count > 0, mp.ManagerProcedure(0), Nothing)
    End Function

    Private Function GetProcedureId() As Guid
        ' Guid.Empty when no procedure row was loaded.
        Return If(Not (Me._managerProcedure Is Nothing), Me._managerProcedure.procedure_id, Guid.Empty)
    End Function

    ''' <summary>
    ''' Returns conditional markup: a VML shape for VML-capable renderers and a plain img otherwise,
    ''' both pointing at imgPath\img. The shape id is the list count padded to four digits, for
    ''' example "0003". It also appends img to the list.
    ''' </summary>
    Private Function GetMsoImg(ByVal img As String, ByVal w As Integer, ByVal h As Integer, ByVal images As ArrayList, ByVal imgPath As String) As String
        Dim l_id As String = String.Format("{0:0000}", images.Count)
        Dim sb_img As New StringBuilder
        sb_img.Append("<!--[if gte vml 1]>")
        sb_img.Append("<v:shape id=""_x0000_i" & l_id & """")
        sb_img.Append(" type=""#_x0000_t75""")
        sb_img.Append(" style='width:" & w & "px; height:" & h & "px; color: ffffff;'")
        sb_img.Append(" o:allowoverlap=""f"">")
        sb_img.Append("<v:imagedata src=""" & imgPath & "\" & img & """ o:title=""img" & l_id & """ />")
        sb_img.Append("</v:shape>")
        sb_img.Append("<![endif]-->")
        sb_img.Append("<![if !vml]>")
        sb_img.Append("<img src=""" & imgPath & "\" & img & """ v:shapes=""_x0000_i" & l_id & """>")
        sb_img.Append("<![endif]>")
        images.Add(img)
        Return sb_img.ToString
    End Function


    Private Sub LockRequestFile(ByVal fileName As String)
        ' Inserts "orig." before the last dot-separated part. Because the whole path is split and
        ' joined again, dots in folder names survive: "D:\a.b\x.doc" becomes "D:\a.b\x.orig.doc".
        Dim fileItems = fileName.Split("."c)
        fileItems(fileItems.Count - 1) = "orig." & fileItems(fileItems.Count - 1)
        Dim origName = String.Join(".", fileItems)
        ' An earlier snapshot is read-only and hidden, so its attributes are cleared first to let
        ' the overwriting copy succeed.
        If File.Exists(origName) Then
            File.SetAttributes(origName, FileAttributes.Normal)
        End If

        File.Copy(fileName, origName, True)
        File.SetAttributes(origName, File.GetAttributes(origName) Or FileAttributes.ReadOnly Or FileAttributes.Hidden)
    End Sub

    ''' <summary>
    ''' This returns a base name that is free in the document folder and creates the folder if
    ''' needed. Orders get a ddMMyyHHmm stamp, for example "_0503241530". The check looks for
    ''' directories, which matches the per-notification subfolders made by GetRequestFolderPath,
    ''' and for stored order files with the ".doc" extension. On
    ''' a clash the suffix "_1", "_2"… is added to fileName, so for orders it replaces the stamp.
    ''' </summary>
    Private Function safeFiledoc(ByVal fileName As String) As String
        Dim index As Integer = 0
        Dim pref = fileName
        Dim documentFolder As String

        ' Uses the same folder choice as GetRequestFolderPath, so the free-name check matches the
        ' folder the document is later saved to.
        If Me._requestType = TypeWorkerPacketRequest.Notification Then
            documentFolder = Correspondence.MailFolderLocator.GetMailFolderPath(Me._manProcId, GALRIRIX.GARTARO.Data.DBCommon.MailTypeEnum.mailDocWorkerNotification)
        Else
            documentFolder = FileStorageBO.GetWorkerOrdersPath(_manProcId)
            pref &= "_" & Date.Now.ToString("ddMMyyHHmm")
        End If
        If Not Directory.Exists(documentFolder) Then
            Directory.CreateDirectory(documentFolder)
        End If
        Dim filedoc = Path.Combine(documentFolder, pref)
        While Directory.Exists(filedoc) OrElse File.Exists(filedoc & ".doc")
            index += 1
            pref = fileName & "_" & index.ToString
            filedoc = Path.Combine(documentFolder, pref)
        End While
        Return pref
    End Function


    ''' <summary>
    ''' Notifications get a subfolder named after the document inside the mail folder, while orders
    ''' go directly into the orders folder; the folder is created if it is missing.
    ''' </summary>
    Private Function GetRequestFolderPath(ByVal fileName As String) As String
        Dim folder As String = String.Empty
        If Me._requestType = TypeWorkerPacketRequest.Notification Then
            folder = Correspondence.MailFolderLocator.GetMailFolderPath(Me._manProcId, GALRIRIX.GARTARO.Data.DBCommon.MailTypeEnum.mailDocWorkerNotification)
            folder = Path.Combine(folder, fileName)
        Else
            folder = FileStorageBO.GetWorkerOrdersPath(Me._manProcId)
        End If

        If Not Directory.Exists(folder) Then
            Directory.CreateDirectory(folder)
        End If

        Return folder
    End Function

End Class
End Namespace
