' Hosts a web page in the form's browser control that composes notices to creditors about the
' procedure, and answers that page's calls through the external-packet interface. The page pulls
' its data as JSON: the content model, contact search and lookup results, outgoing-mail counters
' and folder choices. It then hands back the finished HTML to be printed, opened as a .doc, saved
' as one or many PDFs, printed on envelopes or registered as mail-outs. The output methods write
' the HTML to a temporary file via CreateOneReportFile and convert it on a BackgroundWorker while
' the calling thread keeps pumping messages. The ids set in the constructor and the lazily loaded
' procedure row, which also fixes _reportFileName, are shared by every operation. OpenFolderDialog
' alone answers asynchronously: it returns a callback id at once, and WorkerCompleted later passes
' the result to window.externalObj.success.
Imports System.ComponentModel
Imports System.IO
Imports System.Text.RegularExpressions
Imports GARTARO.Data.CS
Imports GARTARO.Data.CS.Documents.HtmlToDocument
Imports GARTARO.Data.CS.Documents.HtmlToDocument.Base
Imports Interop.Datamart
Imports Newtonsoft.Json
Imports GALRIRIX.GARTARO.Common.CS
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Data.ManagerProcedureDS
Imports GALRIRIX.GARTARO.Domain.Search
Imports GALRIRIX.GARTARO.PacketRequestModels
Imports GALRIRIX.GARTARO.Reports.BO
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.UIBase.Lookup
Imports GALRIRIX.GARTARO.WebForms
Imports GALRIRIX.GARTARO.WebForms.Browsers
Imports GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Assembly
Imports GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Procedures
Imports GALRIRIX.GARTARO.WebForms.Model
Imports Slepov.Russian.Morpher
Imports Common = GALRIRIX.GARTARO.Common

Namespace CreditorClaims
    Public Class CreditorsNotificationForm
        Implements IExternalPacketCreditorsNotification, IUserPermissionChecker

        ''' <summary>
        ''' Application state reached through the global controller; DirectCast throws
        ''' InvalidCastException if that controller is not a MainMenuController.
        ''' </summary>
        Private ReadOnly Property AppState As GartaroState
            Get
                Return DirectCast(GARTAROBaseController.Instance, MainMenuController).GARTAROState
            End Get
        End Property

        ''' <summary>
        ''' Sizes the form to the working area of the screen it is on, with a minimum of 860x900.
        ''' Small screens get the full width and nearly the full height. Larger screens get a fixed
        ''' fraction, reduced by the DPI scale.
        ''' </summary>
        Public Sub ConfigureScreenSize()
            SuspendLayout()
            AutoScaleDimensions = New SizeF(6.0!, 13.0!)
            AutoScaleMode = AutoScaleMode.Font
            MinimumSize = New Size(860, 900)

            ' Screens 1024 pixels wide or narrower use the whole working width.
            If Screen.FromControl(Me).WorkingArea.Width <= 1024 Then
                Width = Screen.FromControl(Me).WorkingArea.Width
            End If

            ' Keeps 20 pixels spare: a working height of 728 gives a form height of 708.
            If Screen.FromControl(Me).WorkingArea.Height <= 768 Then

                Dim newHeight = Screen.FromControl(Me).WorkingArea.Height - 20
                Height = newHeight
            End If

            ' Example: a 1920x1040 working area gives 780 by 1600 before DPI scaling; at 144 DPI
            ' the factor is 1.5, so the ClientSize becomes 1067x520.
            If (Screen.FromControl(Me).WorkingArea.Width > 1024) Then
                Dim newHeight As Integer = CInt(Screen.FromControl(Me).WorkingArea.Height * 0.75)
                Dim newWeidth As Integer = CInt(Screen.FromControl(Me).WorkingArea.Width * 0.8333333333333334)
                Using g As Graphics = CreateGraphics()
                    Dim displayDPI As Integer = CInt(g.DpiX)
                    Dim sizeFactor As Double = 1
                    ' Only DPI above the 96 baseline shrinks the size, so the later scaling by
                    ' font does not enlarge the form past the intended fraction.
                    If displayDPI > 96 Then
                        sizeFactor = displayDPI / 96
                    End If
                    newHeight = CInt(newHeight / sizeFactor)
                    newWeidth = CInt(newWeidth / sizeFactor)
                End Using

                ClientSize = New Size(newWeidth, newHeight)
            End If

            MinimizeBox = False
            StartPosition = FormStartPosition.CenterScreen
            ResumeLayout(False)
        End Sub

        ''' <summary>
        ''' Loads the notification page into the browser control; from then on the page drives the
        ''' form through the interface methods below.
        ''' </summary>
        Public Sub OnFormLoad(sender As Object, e As EventArgs) Handles MyBase.Load
            WebBrowser.Navigate(GALRIRIX.GARTARO.WebForms.Helpers.PathHelper.CreditorsNotificationForm)
            SetContextMenuItemForInputElement()
        End Sub

        Public Sub OnFormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
            ' The confirmation runs only while _Closing is True (CloseWithoutMessage clears it)
            ' and the user has not ticked the box that turns it off.
            If _Closing AndAlso Not Common.Settings.Instance.DoNotShowCreditorsNotificationListWillNotSaved Then
                Dim mes As New CustomMessageBox.FormMessageWithCheckBox("Обращаем внимание, при закрытии окна список выбранных кредиторов не сохранится." + vbCrLf + vbCrLf + "Вы уверены, что хотите закрыть окно?", Nothing, MessageBoxIcon.Information, MessageBoxButtons.YesNo, 450)
                ' Any answer other than Yes cancels closing; the check box state is saved either
                ' way, so ticking it and pressing No still stops later prompts.
                e.Cancel = Not (mes.ShowDialog(Me) = DialogResult.Yes)
                Common.Settings.Instance.DoNotShowCreditorsNotificationListWillNotSaved = mes.DontShowAgain
            End If
        End Sub

#Region "Экземпляр"

        ''' <summary>
        ''' Designer initialisation plus sizing; only the public constructors call it, so every
        ''' instance also gets its ids.
        ''' </summary>
        Private Sub New()

            InitializeComponent()
            ConfigureScreenSize()
        End Sub

        Private Const ImageHeightS = 110
        Private Const ImageWidthS = 110
        Private Const MAX_FILE_SIZE As Integer = 4194304

        Private _reportFileName As String = "Уведомление_кредиторов_о_введении_"
        Private _ManagerProcedureId As Guid
        Private _ManagerId As Guid
        Private _DebtorId As Guid
        Private _ProcedureId As Guid
        Private _deptor As DeptorDS.DeptorRow
        Private _debtorshortname As String
        Private _manProc As ManagerProcedureRow
        ''' <summary>
        ''' True means a close must be confirmed by the user; CloseWithoutMessage sets it False
        ''' before closing.
        ''' </summary>
        Private _Closing As Boolean = True
        ''' <summary>
        ''' Worker for the current output operation; each output method replaces it with a new one.
        ''' </summary>
        Private _bw As BackgroundWorker
        Private ReadOnly _creatorTask As MailOutGenerator
        Private ReadOnly _logger As log4net.ILog = log4net.LogManager.GetLogger(GetType(CreditorsNotificationForm))
        ''' <summary>
        ''' Images that CreateOneReportFile passes to the document writer when images are requested;
        ''' the ImageDictionary getter fills it lazily.
        ''' </summary>
        Private _imageDictionary As Dictionary(Of String, ImageWithSizeInfo) = New Dictionary(Of String, ImageWithSizeInfo)

        ''' <summary>
        ''' Stores the four ids, creates the mail-out generator bound to this form and procedure,
        ''' and loads the debtor row at once. Deptor(0) throws if no debtor has the given id.
        ''' </summary>
        Public Sub New(manprocid As Guid,
                       managerid As Guid,
                       deptorid As Guid,
                       procid As Guid)
            Me.New()
            _ManagerProcedureId = manprocid
            _DebtorId = deptorid
            _ManagerId = managerid
            _ProcedureId = procid

            ' Mail-out creation in AddToMailOut goes through this generator, which is tied to this
            ' manager-procedure id.
            _creatorTask = New MailOutGenerator(Me, manprocid)

            Text = "Уведомление кредиторов о введении процедуры"
            _deptor = DeptorBO.GetById(_DebtorId).Deptor(0)
            ' Physical debtors are shortened from their name parts; any other debtor is shortened
            ' from its organisation name.
            _debtorshortname = If(DeptorBO.IsPhysical(_deptor), Common.StringUtils.ShortName(_deptor.first_name, _deptor.middle_name, _deptor.last_name), Common.StringUtils.GetOrganizationShortName(_deptor.name))
        End Sub

        ''' <summary>
        ''' Takes an already loaded procedure row, so ManProcRowCache needs no database read.
        ''' </summary>
        Public Sub New(manProcRow As ManagerProcedureRow)
            Me.New(manProcRow.manproc_id, manProcRow.manager_id, manProcRow.deptor_id, manProcRow.procedure_id)
            ' Assigning through the property also sets _reportFileName from the row's short name.
            ManProcRowCache = manProcRow
        End Sub

#End Region

#Region "Свойства"

        ''' <summary>
        ''' On first use, fills the dictionary with the manager's signature under the key
        ''' "manager_sign.png", scaled to fit 110x110. When the manager has no signature the
        ''' dictionary stays empty, so each later read queries the manager again.
        ''' </summary>
        Public Property ImageDictionary As Dictionary(Of String, ImageWithSizeInfo)
            Get
                If _imageDictionary.Count = 0 Then
                    Dim mustToBeOneManager = ManagerBO.GetById(_ManagerId).Manager(0)

                    If Not mustToBeOneManager.Issign_imageNull() Then
                        Dim uriSource = Image.FromStream(New MemoryStream(mustToBeOneManager.sign_image))
                        ' Keeps the aspect ratio within ImageHeightS by ImageWidthS; the original
                        ' image is stored together with the computed size.
                        Dim newSize = GALRIRIX.GARTARO.Reports.GeneratorUtil.ProportionalScaleImage(uriSource, ImageHeightS, ImageWidthS, 0)
                        _imageDictionary.Add("manager_sign.png", New ImageWithSizeInfo() With {.Image = uriSource, .ProportionalSize = newSize})
                    End If
                End If

                Return _imageDictionary
            End Get
            Set(value As Dictionary(Of String, ImageWithSizeInfo))
                _imageDictionary = value
            End Set
        End Property

        ''' <summary>
        ''' Loads the procedure row on first access and throws if it is missing. Loading or
        ''' assigning the row also appends the procedure short name to _reportFileName. Methods that
        ''' use _reportFileName for folder names depend on this having happened first.
        ''' </summary>
        Public Property ManProcRowCache As ManagerProcedureRow
            Get
                If _manProc Is Nothing Then
                    _manProc = ManagerProcedureBO.GetByManProcId(_ManagerProcedureId).ManagerProcedure.FirstOrDefault
                    If _manProc Is Nothing Then
                        Throw New Exception("Процедура не найдена!")
                    End If

                    ' _reportFileName names both the temporary directory in CreateOneReportFile
                    ' and the subfolder under the outcomes path.
                    _reportFileName = "Уведомление_кредиторов_о_введении_" & _manProc.p_shortname
                End If

                Return _manProc
            End Get
            Set(value As ManagerProcedureRow)
                _manProc = value
                _reportFileName = "Уведомление_кредиторов_о_введении_" & _manProc.p_shortname
            End Set
        End Property

#End Region

#Region "CodeFromJs"

#Region "вспомогательные классы для передачи json"
        ''' <summary>
        ''' Shape of the JSON that GetViewContent sends to the page; the JsonProperty names are the
        ''' keys the page reads.
        ''' </summary>
        Private Class CreditorsNotificationContentModel
            <JsonProperty("должник")>
            Public DebtorInfo As Object
            <JsonProperty("управляющий")>
            Public ManagerInfo As Object
            <JsonProperty("процедура")>
            Public ProcedureInfo As Object
            <JsonProperty("датаПриемаЗаявления")>
            Public AcceptApplicationDate As String
            <JsonProperty("публикация")>
            Public PublishInfo As PublishInfo
            <JsonProperty("mailOutMask")>
            Public MailOutMask As String
            <JsonProperty("подписьАУ")>
            Public ManagerSign As String
        End Class

        Private Class PublishInfo
            <JsonProperty("номер")>
            Public Number As String
            <JsonProperty("дата")>
            Public [Date] As String
        End Class

        ''' <summary>
        ''' One element of the array sent to SaveAsManyPDF: a creditor and the HTML of that
        ''' creditor's notice.
        ''' </summary>
        Private Class CreditorContentPairPdf
            <JsonProperty("creditor")>
            Public CreditorInfo As ContactSearchResult
            <JsonProperty("content")>
            Public Content As String
        End Class
#End Region

#Region "JS operations"

        ''' <summary>
        ''' The page sends the recipients and the report type as JSON; the generator records them as
        ''' mail-outs with the CreditorsNotification role.
        ''' </summary>
        Public Sub AddToMailOut(mailOutJson As String) Implements IExternalPacketCreditorsNotification.AddToMailOut
            Dim temp = JsonConvert.DeserializeObject(Of PacketRequestMailOutModel)(mailOutJson)
            _creatorTask.CreateMailOuts(temp.Recipients, True, False, String.Empty, PartyRole.CreditorsNotification, temp.MeasureReportType, Nothing, Nothing)
        End Sub

        ''' <summary>
        ''' Prints the page's HTML. The work runs on a background worker: the form is disabled, the
        ''' HTML is written to a temporary file and printed, and the temporary directory is deleted.
        ''' A failure is shown to the user and logged, and the form is re-enabled in every case.
        ''' </summary>
        Public Sub PrintRequest(html As String, withImages As Boolean) Implements IExternalPacketCreditorsNotification.PrintRequest
            _bw = New BackgroundWorker()
            _bw.WorkerSupportsCancellation = True
            AddHandler _bw.DoWork, Sub()
                                       Try
                                           ' Form properties may change only on the UI thread, so
                                           ' the worker marshals each change through Invoke.
                                           Invoke(New MethodInvoker(Sub() Cursor = Cursors.WaitCursor))
                                           Invoke(New MethodInvoker(Sub() Enabled = False))

                                           ' GetFileName reads ManProcRowCache, which sets
                                           ' _reportFileName before CreateOneReportFile uses it as
                                           ' the temporary directory name.
                                           Dim fN = GetFileName()
                                           Dim rf = CreateOneReportFile(html, withImages, fN)

                                           ComBO.PrintHtmlWordDocument(rf, Me, True)

                                           ' Deletes the whole directory holding the generated
                                           ' file, which also removes the images written next to
                                           ' it.
                                           Directory.Delete(Path.GetDirectoryName(rf), True)
                                       Catch exc As Exception
                                           Invoke(New MethodInvoker(Sub() Common.Alert.ErrorMessage(Me, exc)))
                                           _logger.Error("Возникла ошибка при попытке напечатать уведомления", exc)
                                       Finally
                                           Invoke(New MethodInvoker(Sub() Cursor = Cursors.Default))
                                           Invoke(New MethodInvoker(Sub() Enabled = True))
                                       End Try
                                   End Sub

            ' Runs on the UI thread after DoWork, successful or not: closes the progress window
            ' and sends the usage statistic for printing.
            AddHandler _bw.RunWorkerCompleted, Sub()
                                                   Progress.CloseP()
                                                   DirectCast(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(DMStatisticSections.PacketCreditorsNotificationPrint)
                                               End Sub

            If Not _bw.IsBusy Then
                Progress.Start(Me, "Уведомление кредиторов о введении процедуры", "Формируем название файла", True)
                _bw.RunWorkerAsync()
            End If
            ' Blocks the caller until the worker finishes while still processing window messages,
            ' so the page's call returns only after the output is done.
            While _bw.IsBusy
                Application.DoEvents()
            End While
        End Sub

        ''' <summary>
        ''' Converts the HTML into a .doc document, stores it in the procedure's outgoing-mail
        ''' folder under a name that is not yet taken, and opens it. If the target path would exceed
        ''' 254 characters, the temporary file is opened from where it is instead.
        ''' </summary>
        Public Sub OpenRequestWord(html As String, withImages As Boolean, contactsJson As String) Implements IExternalPacketCreditorsNotification.OpenRequestWord
            _bw = New BackgroundWorker()
            _bw.WorkerSupportsCancellation = True
            AddHandler _bw.DoWork, Sub()
                                       Try
                                           Invoke(New MethodInvoker(Sub() Cursor = Cursors.WaitCursor))
                                           Invoke(New MethodInvoker(Sub() Enabled = False))
                                           Dim contacts As ContactSearchResult() = JsonConvert.DeserializeObject(Of ContactSearchResult())(contactsJson)
                                           Dim fN = GetFileName()

                                           ' With exactly one creditor, the creditor's short title
                                           ' (or the full title when the short one is empty) goes
                                           ' into the file name; otherwise the generic procedure
                                           ' name is used.
                                           If contacts.Length = 1 Then
                                               Dim creditorName As String = contacts(0).ShortTitle
                                               If String.IsNullOrEmpty(creditorName) Then creditorName = contacts(0).Title
                                               fN = GetFileNameWithNameCreditor(creditorName)
                                           End If

                                           ' The HTML file is converted first; rf is the converted
                                           ' document, which lives in the temporary directory.
                                           Dim rf = ComBO.HtmlToWord(CreateOneReportFile(html, withImages, fN), True)

                                           ' Outgoing-mail folder of this procedure plus the
                                           ' _reportFileName subfolder; CreateDirectory does
                                           ' nothing if it already exists.
                                           Dim outcomesFolder = Path.Combine(Correspondence.MailFolderLocator.GetMailFolderPath(ManProcRowCache.manproc_id, DBCommon.MailTypeEnum.Outcome), _reportFileName)

                                           Directory.CreateDirectory(outcomesFolder)

                                           fN = Path.ChangeExtension(fN, ".doc")
                                           Dim doc = Path.Combine(outcomesFolder, fN)

                                           ' Adds or bumps a numeric suffix until no file with
                                           ' that path exists, so an earlier notice is not
                                           ' overwritten.
                                           doc = GetUniqueFileName(doc)

                                           ' Only in this branch is the file copied and the
                                           ' temporary directory removed; in the long-path branch
                                           ' the temporary copy is left in place because it is the
                                           ' one being opened.
                                           If doc.Length <= 254 Then
                                               File.Copy(rf, doc, True)
                                               Directory.Delete(Path.GetDirectoryName(rf), True)
                                               ComBO.OpenWordDocument(doc, True, False, False, False, False, "")
                                           Else
                                               ComBO.OpenWordDocument(rf, True, False, False, False, False, "")
                                           End If
                                       Catch exc As Exception
                                           Invoke(New MethodInvoker(Sub() Common.Alert.ErrorMessage(Me, exc)))
                                           _logger.Error("Возникла ошибка при формировании уведомлений в формате .doc", exc)
                                       Finally
                                           Invoke(New MethodInvoker(Sub() Cursor = Cursors.Default))
                                           Invoke(New MethodInvoker(Sub() Enabled = True))
                                       End Try
                                   End Sub

            AddHandler _bw.RunWorkerCompleted, Sub()
                                                   Progress.CloseP()
                                                   DirectCast(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(DMStatisticSections.PacketCreditorsNotificationPrintWord)
                                               End Sub


            If Not _bw.IsBusy Then
                Progress.Start(Me, "Уведомление кредиторов о введении процедуры", "Формируем название файла", True)
                _bw.RunWorkerAsync(html)
            End If
            While _bw.IsBusy
                Application.DoEvents()
            End While
        End Sub

        ''' <summary>
        ''' Builds one envelope for each recipient in the JSON list and shows a print preview. The
        ''' recipient's name is put into the dative case and the address may be normalised. The
        ''' sender side is filled from the manager, the procedure and the debtor. Each recipient
        ''' dictionary may contain the keys "name", "address" and "index"; a missing key gives an
        ''' empty field.
        ''' </summary>
        Public Sub PrintEnvelopes(recipientsJson As String, Optional addressKind As Integer = -1) Implements IExternalPacketCreditorsNotification.PrintEnvelopes
            Try
                ' The default of -1 is cast as it is and passed on to EnvelopeBuilder.
                Dim kind As AddressKind = CType(addressKind, AddressKind)
                Cursor = Cursors.WaitCursor
                ' The sender name is the debtor's short name when the setting asks for a short
                ' form, otherwise the full debtor name.
                Dim debtorName As String = IIf(Common.Settings.Instance.EnvelopeFrom = Common.Settings.EnvelopeFromEnum.DebtorShortName OrElse Common.Settings.Instance.EnvelopeFrom = Common.Settings.EnvelopeFromEnum.ManagerDebtorShortName, AppState.DebtorShortName, AppState.DebtorName).ToString()
                Dim debtor As DeptorDS.DeptorRow = DeptorBO.GetById(_DebtorId).Deptor(0)
                Dim recipients = JsonConvert.DeserializeObject(Of List(Of Dictionary(Of String, String)))(recipientsJson)
                If recipients.Count > 0 Then
                    ' Sized to the recipient count; each loop pass fills the next slot, so the
                    ' preview gets the envelopes in input order.
                    Dim envelopes(recipients.Count - 1) As GALRIRIX.PrintEnvelope.Data
                    Dim index As Integer = 0
                    For Each recipient As Dictionary(Of String, String) In recipients
                        Dim envelope As New GALRIRIX.PrintEnvelope.Data()
                        If recipient.ContainsKey("name") Then
                            Dim name As String = recipient("name")
                            envelope.ToName = name
                            ' If the analysis returns Nothing, ToName keeps the name exactly as
                            ' given.
                            Dim analysis As IСклоняемое = New Склонятель().Проанализировать(name)
                            If analysis IsNot Nothing Then
                                Dim isFullName = analysis.ЯвляетсяФИО
                                Dim found As Boolean = False
                                Dim genderFlag As Boolean = CBool(analysis.РодЧисло)
                                ' A recipient equal to the debtor gets a gender flag derived from
                                ' the debtor's sex field instead of the analysed one.
                                If AppState.DebtorName = name Then
                                    genderFlag = Not CBool(debtor.sex)
                                    ' Names starting with these organisation prefixes are declined
                                    ' as plain text rather than as a person's name.
                                    If name.StartsWith("ИП ") OrElse name.StartsWith("ООО ") OrElse name.StartsWith("ПАО ") Then
                                        envelope.ToName = Common.StringUtils.GetTextToPadezh(name, Common.Padezh.Dative)
                                    Else
                                        envelope.ToName = Common.ExclusionWordsName.GetFIOToPadezh(name, Common.Padezh.Dative, genderFlag)
                                    End If
                                Else
                                    ' An exclusion entry matches when the name equals or starts
                                    ' with its nominative form; only the first match is used, and
                                    ' its dative replaces the nominative within the name.
                                    For Each exclusion As Object In Common.ExclusionWordsName.ExclusionKONames()
                                        If name.Equals(exclusion.Nominative) OrElse name.StartsWith(CStr(exclusion.Nominative)) Then
                                            envelope.ToName = CStr(name.Replace(exclusion.Nominative, exclusion.Dative))
                                            found = True
                                            Exit For
                                        End If
                                    Next
                                    ' Without an exclusion match the whole name goes to the
                                    ' general dative declension.
                                    If Not found Then
                                        envelope.ToName = Common.StringUtils.GetTextToPadezh(name, Common.Padezh.Dative)
                                    End If
                                End If
                            End If
                        Else
                            envelope.ToName = String.Empty
                        End If

                        If recipient.ContainsKey("address") AndAlso Not String.IsNullOrEmpty(recipient("address")) Then
                            envelope.ToAddr = recipient("address")
                            ' An external address request runs only when the checker says this
                            ' address needs one under the current address-form setting; an empty
                            ' FullAddress in the reply keeps the original text.
                            If Interop.Probili.ProbiliClient.ProbiliAddressRequest.CheckNeedRequest(recipient("address"), Common.Settings.Instance.ANewPostAddressForm) Then
                                Dim addressRequest As New Interop.Probili.ProbiliClient.ProbiliAddressRequest(Common.Settings.Instance.ALinkAnalytics, LicenseService.License.license_id, Nothing)
                                Dim address As Interop.Probili.ProbiliClient.Model.ProbiliAddress = addressRequest.RequestAddressModel(recipient("address"))
                                If Not String.IsNullOrEmpty(address.FullAddress) Then
                                    envelope.ToAddr = addressRequest.GetInverseAddressForEnvelope(address)
                                End If
                            End If
                        Else
                            envelope.ToAddr = String.Empty
                        End If

                        If recipient.ContainsKey("index") Then
                            envelope.ToIndex = recipient("index")
                        Else
                            envelope.ToIndex = String.Empty
                        End If

                        ' Only physical debtors pass their sex to the sender block; organisations
                        ' always pass False.
                        If DeptorBO.IsPhysical(debtor) Then
                            EnvelopeBuilder.FillEnvelopeAddress(envelope, _ManagerId, _ProcedureId, kind, debtorName, debtor.sex)
                        Else
                            EnvelopeBuilder.FillEnvelopeAddress(envelope, _ManagerId, _ProcedureId, kind, debtorName, False)
                        End If
                        envelopes(index) = envelope
                        index += 1
                    Next
                    ' Nothing is shown for an empty recipient list; the cursor is reset either
                    ' way.
                    GALRIRIX.PrintEnvelopeAPI.PrintEnvelope.ShowPrintPreview(Me, envelopes)
                End If
                Cursor = Cursors.Default
            Catch exc As Exception
                Cursor = Cursors.Default
                Throw New Exception("Ошибка при печати конвертов")
            End Try
        End Sub

        ''' <summary>
        ''' Writes all the notices as a single PDF in outputFolder, using the same file naming as
        ''' OpenRequestWord, and opens the folder if asked. The temporary directory is removed, and
        ''' the folder opened, only when the conversion reports success.
        ''' </summary>
        Public Sub SaveAsOnePDF(html As String, outputFolder As String, openAfter As Boolean, withImages As Boolean, contactsJson As String) Implements IExternalPacketCreditorsNotification.SaveAsOnePDF
            _bw = New BackgroundWorker()
            _bw.WorkerSupportsCancellation = True
            AddHandler _bw.DoWork, Sub()
                                       Try
                                           Invoke(New MethodInvoker(Sub() Cursor = Cursors.WaitCursor))
                                           Invoke(New MethodInvoker(Sub() Enabled = False))
                                           Dim contacts As ContactSearchResult() = JsonConvert.DeserializeObject(Of ContactSearchResult())(contactsJson)
                                           Dim fN = GetFileName()

                                           ' One creditor gives a file named after that creditor;
                                           ' two or more give the procedure-wide name.
                                           If contacts.Length = 1 Then
                                               Dim creditorName As String = contacts(0).ShortTitle
                                               If String.IsNullOrEmpty(creditorName) Then creditorName = contacts(0).Title
                                               fN = GetFileNameWithNameCreditor(creditorName)
                                           End If

                                           Dim rf = CreateOneReportFile(html, withImages, fN)

                                           Dim pdffile As String = Path.Combine(outputFolder, fN)
                                           pdffile = Path.ChangeExtension(pdffile, ".pdf")

                                           ' Checks only files already in outputFolder: when
                                           ' "X.pdf" exists, the result is "X_1.pdf".
                                           pdffile = GetUniqueFileName(pdffile)

                                           If ComBO.TryConvertDocToPdf(rf, pdffile) Then
                                               Directory.Delete(Path.GetDirectoryName(rf), True)
                                               If openAfter Then
                                                   Process.Start(outputFolder)
                                               End If
                                           End If
                                       Catch exc As Exception
                                           Invoke(New MethodInvoker(Sub() Common.Alert.ErrorMessage(Me, exc)))
                                           _logger.Error("Возникла ошибка при формировании уведомлений в PDF одним файлом", exc)
                                       Finally
                                           Invoke(New MethodInvoker(Sub() Cursor = Cursors.Default))
                                           Invoke(New MethodInvoker(Sub() Enabled = True))
                                       End Try
                                   End Sub

            AddHandler _bw.RunWorkerCompleted, Sub()
                                                   Progress.CloseP()
                                                   DirectCast(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(DMStatisticSections.PacketCreditorsNotificationToPdfOneFile)
                                               End Sub


            If Not _bw.IsBusy Then
                Progress.Start(Me, "Уведомление кредиторов о введении процедуры", "Формируем название файла", True)
                _bw.RunWorkerAsync()
            End If
            While _bw.IsBusy
                Application.DoEvents()
            End While
        End Sub

        ''' <summary>
        ''' Builds a notice file name from the procedure short name and the creditor name. Spaces
        ''' become underscores, dots are removed and characters that Windows file names forbid are
        ''' dropped. Example: "Bank Co. Ltd" becomes "Bank_Co_Ltd". The result has no extension.
        ''' </summary>
        Private Function GetFileNameWithNameCreditor(creditorName As String) As String
            creditorName = creditorName.Replace(" ", "_")
            creditorName = creditorName.Replace(".", String.Empty)
            Dim invalidChars = New Char() {"*"c, "?"c, """"c, "<"c, ">"c, "|"c, "/"c, "\"c, ":"c}
            ' Splitting on the forbidden characters and joining with an empty string removes each
            ' of them wherever it occurs.
            creditorName = String.Join(String.Empty, creditorName.Split(invalidChars))

            Dim rV = $"Уведомление_кредитора_о_{ManProcRowCache.p_shortname}_{creditorName}"

            Return rV
        End Function

        ''' <summary>
        ''' Returns the name, numbered with a suffix when it is already in the given set, and adds
        ''' the result to the set.
        ''' </summary>
        Private Shared Function NameUnusedInBatch(fileName As String, used As HashSet(Of String)) As String
            ' Example: three creditors named "A" give "A", "A_1" and "A_2"; the set compares
            ' without case, so "a" also counts as taken.
            Dim candidate = fileName
            Dim counter = 0
            While Not used.Add(candidate)
                counter += 1
                candidate = $"{fileName}_{counter}"
            End While
            Return candidate
        End Function

        ''' <summary>
        ''' Saves one PDF per creditor into outputFolder. Each pair's HTML becomes a temporary file,
        ''' and each temporary path is mapped to its target PDF path. All the files are then
        ''' converted in one call, and the folder is opened if asked.
        ''' </summary>
        Public Sub SaveAsManyPDF(pairsJson As String, outputFolder As String, openAfter As Boolean, withImages As Boolean) Implements IExternalPacketCreditorsNotification.SaveAsManyPDF
            _bw = New BackgroundWorker()
            _bw.WorkerSupportsCancellation = True
            AddHandler _bw.DoWork, Sub()
                                       Try
                                           Invoke(New MethodInvoker(Sub() Cursor = Cursors.WaitCursor))
                                           Invoke(New MethodInvoker(Sub() Enabled = False))
                                           Dim pairs As CreditorContentPairPdf() = JsonConvert.DeserializeObject(Of CreditorContentPairPdf())(pairsJson)
                                           ' Each selector runs once per pair in order, so both
                                           ' sets number repeated names the same way.
                                           Dim tempNames As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                                           Dim pdfNames As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                                           ' The keys are temporary file paths. Without the batch
                                           ' numbering, two creditors with the same name would
                                           ' give the same key and ToDictionary would throw, and
                                           ' the second temporary file would overwrite the first.
                                           Dim data = pairs.ToDictionary(Function(pair)
                                                                             Dim creditorName As String = pair.CreditorInfo.ShortTitle
                                                                             If String.IsNullOrEmpty(creditorName) Then creditorName = pair.CreditorInfo.Title
                                                                             ' The name is numbered before CreateOneReportFile
                                                                             ' runs, and GetFileNameWithNameCreditor reads
                                                                             ' ManProcRowCache first, so _reportFileName is set
                                                                             ' before the temporary directory is named.
                                                                             Return CreateOneReportFile(pair.Content, withImages, NameUnusedInBatch(GetFileNameWithNameCreditor(creditorName), tempNames))
                                                                         End Function, Function(pair)
                                                                                           Dim creditorName As String = pair.CreditorInfo.ShortTitle
                                                                                           If String.IsNullOrEmpty(creditorName) Then creditorName = pair.CreditorInfo.Title
                                                                                           Dim mem = NameUnusedInBatch(GetFileNameWithNameCreditor(creditorName), pdfNames)
                                                                                           Dim newPath = Path.ChangeExtension(Path.Combine(outputFolder, mem), ".pdf")
                                                                                           ' GetUniqueFileName sees only files already on disk;
                                                                                           ' names repeated in one batch were numbered above.
                                                                                           Return GetUniqueFileName(newPath)
                                                                                       End Function)

                                           Progress.ShowMessage("Сохраняем в PDF отдельными файлами..")

                                           ' Converts every temporary file in the dictionary to
                                           ' its mapped PDF path; this path leaves the temporary
                                           ' directory in place.
                                           ComBO.TryConvertManyDocToPdf(data)

                                           If openAfter Then
                                               Process.Start(outputFolder)
                                           End If
                                       Catch exc As Exception
                                           Invoke(New MethodInvoker(Sub() Common.Alert.ErrorMessage(Me, exc)))
                                           _logger.Error("Возникла ошибка при формировании уведомлений в PDF несколькими файлами", exc)
                                       Finally
                                           Invoke(New MethodInvoker(Sub() Cursor = Cursors.Default))
                                           Invoke(New MethodInvoker(Sub() Enabled = True))
                                       End Try
                                   End Sub

            AddHandler _bw.RunWorkerCompleted, Sub()
                                                   Progress.CloseP()
                                                   DirectCast(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(DMStatisticSections.PacketCreditorsNotificationToPdfManyFile)
                                               End Sub


            If Not _bw.IsBusy Then
                Progress.Start(Me, "Уведомление кредиторов о введении процедуры", "Формируем название файла", True)
                _bw.RunWorkerAsync()
            End If
            While _bw.IsBusy
                Application.DoEvents()
            End While
        End Sub
#End Region

#End Region

#Region "JS Callbacks"

        ''' <summary>
        ''' Lets the page write to this form's log, prefixed with the window title.
        ''' </summary>
        Public Sub LogDebug(message As String) Implements IExternalPacketCreditorsNotification.LogDebug
            _logger.DebugFormat("Форма «{0}»: {1}", Text, message)
        End Sub

        Public Sub LogError(message As String) Implements IExternalPacketCreditorsNotification.LogError
            _logger.ErrorFormat("Форма «{0}»: {1}", Text, message)
        End Sub

        ''' <summary>
        ''' Serialises the debtor, manager, procedure, dates, publication, mail-out mask and
        ''' signature for the page to fill its template.
        ''' </summary>
        Public Function GetViewContent() As String Implements IExternalPacketCreditorsNotification.GetViewContent
            Return JsonConvert.SerializeObject(GetContentModel())
        End Function

        ''' <summary>
        ''' Returns a JSON array of three numbers: the last outgoing number, the total mail count
        ''' and the count for the current year. Any failure reaches the page as one exception with a
        ''' fixed message.
        ''' </summary>
        Public Function GetLastMailOutNumber() As String Implements IExternalPacketCreditorsNotification.GetLastMailOutNumber
            Try
                Dim timep As GALRIRIX.Common.ITimeProvider = New GALRIRIX.Common.SimpleTimeProvider
                ' The next number minus one: if the next outgoing number is 15, the page gets 14.
                Dim notifnumber As Long = MailOutBO.GetNextMailNumberSimply(_ManagerProcedureId) - 1L
                Dim notifamount As Long = MailOutBO.GetCountMail(_ManagerProcedureId)
                Dim notifamountYear As Long = MailOutBO.GetCountMailInYear(_ManagerProcedureId, timep)
                Return JsonConvert.SerializeObject(New Long() {notifnumber, notifamount, notifamountYear})
            Catch exc As Exception
                Throw New Exception("Ошибка при получении последнего номера исходящего")
            End Try
        End Function

        ''' <summary>
        ''' Opens the standard contact lookup filtered to creditor and contact categories, and
        ''' returns the selected rows as a JSON array of search results.
        ''' </summary>
        Public Function GetDataFromLookup() As String Implements IExternalPacketCreditorsNotification.GetDataFromLookup
            Dim lookupSet As New LookupSettings("Выбор кредитора", {LFilters.Contacts, LFilters.Creditors, LFilters.ContactsPerson, LFilters.ContactsJudg, LFilters.ContactsCompany, LFilters.ContactsPress, LFilters.ContactsOther, LFilters.ContactsBank, LFilters.ContactsTax, LFilters.ContactsCommissioner, LFilters.ContactsSelfControl}, TypeLookup.Standart)
            Dim lk = New GALRIRIX.GARTARO.UIBase.Lookup.StandartLookup.FormLookup(lookupSet)
            If lk.ShowDialog() = DialogResult.OK Then
                Return JsonConvert.SerializeObject((From row As ContactDS.ContactRow In lk.MyState.SelectRows(True)
                                                    Select ConvertRowToSearchContactItem(row)).ToArray())
            Else
                ' A cancelled lookup returns an empty string rather than an empty JSON array, so
                ' the page must test for it.
                Return ""
            End If
        End Function

        ''' <summary>
        ''' The procedure's outcomes path plus the _reportFileName subfolder; this is also the
        ''' default start folder in OpenFolderDialog.
        ''' </summary>
        Public Function GetOutcomesFolder() As String Implements IExternalPacketCreditorsNotification.GetOutcomesFolder
            Return Path.Combine(FileStorageBO.GetOutcomesPath(ManProcRowCache.manproc_id), _reportFileName)
        End Function

        Public Sub OnAttachSign()
            DirectCast(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(DMStatisticSections.PacketCreditorsNotificationAttachSign)
        End Sub

#Region "search Contacts"
        ''' <summary>
        ''' Searches contacts by text with the flag set to False. When that gives fewer than 10
        ''' rows, it searches again with the flag set to True and appends those rows. Example: 3
        ''' hits trigger the second search; 10 or more do not.
        ''' </summary>
        Public Function SearchContacts(searchText As String) As String Implements IExternalPacketCreditorsNotification.SearchContacts
            Dim searchresult As New List(Of ContactSearchResult)

            Dim contactds = ContactBO.FindContactByString(searchText, False)
            searchresult.AddRange(contactds.Contact.Select(Function(row) ConvertRowToSearchContactItem(row)))
            If contactds.Contact.Count < 10 Then
                Dim contactds1 = ContactBO.FindContactByString(searchText, True)
                searchresult.AddRange(contactds1.Contact.Select(Function(row) ConvertRowToSearchContactItem(row)))
            End If

            Return JsonConvert.SerializeObject(searchresult)
        End Function

        Public Function GetSearchOptions() As String Implements IExternalPacketCreditorsNotification.GetSearchOptions
            Return JsonConvert.SerializeObject(CreditorContactMapper.CreateSearchSettings())
        End Function

#End Region

#End Region

#Region "IUserPermissionChecker"

        ''' <summary>
        ''' Outside the enterprise mode every operation is allowed; in enterprise mode the current
        ''' user's rights for the project group decide.
        ''' </summary>
        Public Function IsOperationAvailable(operation As String) As Boolean Implements IUserPermissionChecker.IsOperationAvailable
            If Not Common.Common.g_IsEnterprise Then
                Return True
            Else
                Return GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, AppState.ProjectGroup, operation)
            End If
        End Function

#End Region

#Region "JS Callbacks That Return Data"

        ''' <summary>
        ''' Returns a new callback id at once and shows the folder dialog from a background worker.
        ''' When the worker completes, WorkerCompleted passes the id and the chosen path to the
        ''' page's window.externalObj.success.
        ''' </summary>
        Public Function OpenFolderDialog(initialPath As String) As String Implements IExternalPacketCreditorsNotification.OpenFolderDialog
            Dim worker As New BackgroundWorker()
            Dim id = Guid.NewGuid()
            Dim rArgs = New BwFormArgs(id, "OpenFolderDialog", String.Empty, initialPath)
            AddHandler worker.DoWork, Sub(sender, e)
                                       Dim rArgs2 = New BwFormArgs(rArgs.CallbackId, rArgs.FormName, rArgs.FormOperation, String.Empty)

                                       Dim selectedFolder As String = String.Empty

                                       Try
                                           Dim dialog As New Common.CS.UI.Dialogs.FolderBrowserDialogEx
                                           dialog.ShowEditbox = True
                                           dialog.Title = "Выбор папки"
                                           dialog.RootFolder = Environment.SpecialFolder.MyComputer
                                           ' An initial path that does not exist is replaced by
                                           ' the procedure's outcomes folder.
                                           If Directory.Exists(rArgs.Data) Then
                                               dialog.SelectedPath = rArgs.Data
                                           Else
                                               dialog.SelectedPath = GetOutcomesFolder()
                                           End If
                                           dialog.StartPosition = FormStartPosition.CenterParent
                                           ' Data ends up as the chosen folder; as initialPath if
                                           ' OK was pressed with an empty selection; as an empty
                                           ' string if the dialog was cancelled.
                                           If dialog.ShowDialog(Me) = DialogResult.OK Then
                                               If Not String.IsNullOrEmpty(dialog.SelectedPath) Then
                                                   selectedFolder = dialog.SelectedPath
                                               Else
                                                   selectedFolder = rArgs.Data
                                               End If
                                           End If
                                           rArgs2.Data = selectedFolder
                                           e.Result = rArgs2
                                       Catch ex As Exception
                                           ' The page receives the literal string "error" in place
                                           ' of a path.
                                           rArgs2.Data = "error"
                                           e.Result = rArgs2
                                       End Try
                                   End Sub

            AddHandler worker.RunWorkerCompleted, AddressOf WorkerCompleted

            worker.RunWorkerAsync(rArgs)

            Return id.ToString()
        End Function

        Public Function ValidatePath(folderPath As String) As Boolean Implements IExternalPacketCreditorsNotification.ValidatePath
            Return Directory.Exists(folderPath)
        End Function

        ''' <summary>
        ''' Opens the folder only if it exists; the empty string return just gives the page a value
        ''' to await.
        ''' </summary>
        Public Function OpenFolder(folderPath As String) As String Implements IExternalPacketCreditorsNotification.OpenFolder
            If Directory.Exists(folderPath) Then
                Process.Start(folderPath)
            End If
            Return String.Empty
        End Function

        ''' <summary>
        ''' Asks the user before creating the folder and returns "True" or "False" as text. "True"
        ''' means the folder exists after the attempt; a refusal or a failed creation gives "False",
        ''' and a failure is also shown and logged.
        ''' </summary>
        Public Function AskAndCreateDirectory(folderPath As String) As String Implements IExternalPacketCreditorsNotification.AskAndCreateDirectory
            ' The message shows the parent directory of folderPath, not the full path.
            If Common.Alert.OkCancel(Me, $"Папки с названием {Path.GetDirectoryName(folderPath)} не существует. Создать и продолжить?") Then
                Try
                    Directory.CreateDirectory(folderPath)
                Catch ex As Exception
                    Dim errorText = $"Не удалось создать путь {folderPath}"
                    Common.Alert.ErrorMessage(Me, ex)
                    _logger.Error(errorText, ex)
                End Try
                ' Checking existence again means a failed creation in the Catch yields "False".
                Return CStr(Directory.Exists(folderPath))
            Else
                Return CStr(False)
            End If
        End Function

#End Region

#Region "Вспомогательный функции, выполняющие основные операции"

        ''' <summary>
        ''' Collects what the page's template needs; it also reads ManProcRowCache, so it throws if
        ''' the procedure is missing.
        ''' </summary>
        Private Function GetContentModel() As CreditorsNotificationContentModel
            Dim mailOutMask = String.Empty
            ' A null mask or one made only of blanks sends an empty mask.
            If Not ManProcRowCache.Ismask_mail_outNull AndAlso Not String.IsNullOrEmpty(ManProcRowCache.mask_mail_out.Trim) Then mailOutMask = ManProcRowCache.mask_mail_out
            ' Null declaration or publication dates and a null newspaper number become empty
            ' strings, so the page always gets string fields.
            Return New CreditorsNotificationContentModel() _
               With {.DebtorInfo = DeptorBO.GetDebtorInfo(_DebtorId),
                     .ManagerInfo = ManagerBO.GetManagerInfo(_ManagerId),
                     .ProcedureInfo = ManagerProcedureBO.GetManagerProcedureInfo(_ManagerProcedureId),
                     .AcceptApplicationDate = If(IsDBNull(ManProcRowCache("declaration_date")), String.Empty, DBCommon.StringDBValue(ManProcRowCache, "declaration_date", DBCommon.DBTypeEnum.[Date])),
                     .PublishInfo = New PublishInfo() With {.Number = If(ManProcRowCache.Isnewspaper_noNull, String.Empty, ManProcRowCache.newspaper_no),
                                                            .[Date] = If(IsDBNull(ManProcRowCache("publication_date")), String.Empty, DBCommon.StringDBValue(ManProcRowCache, "publication_date", DBCommon.DBTypeEnum.[Date]))},
                     .ManagerSign = GetManagerSignature(),
                     .MailOutMask = mailOutMask
                    }
        End Function

        ''' <summary>
        ''' Maps a contact row to a search result the page can use. People get full and short names
        ''' built from their name parts; other contacts take the last-name column as title and the
        ''' short-name column as short title.
        ''' </summary>
        Private Function ConvertRowToSearchContactItem(contactRow As ContactDS.ContactRow) As ContactSearchResult
            Dim it As Boolean = (contactRow.type_id = DBCommon.GetGuid(DBCommon.ContactType.Person))
            Dim item As ContactSearchResult = DirectCast(CreditorContactMapper.BuildContactSearchResult(contactRow, False), ContactSearchResult)
            ' A contact without a correspondence address falls back to AddressF, so the page
            ' always has an address to place.
            If String.IsNullOrEmpty(item.СorrespondenceAddress) Then item.СorrespondenceAddress = item.AddressF
            item.Title = If(it, Common.StringUtils.FullName(contactRow.firstname, contactRow.middlename, contactRow.lastname), contactRow.lastname)
            item.ShortTitle = If(it, Common.StringUtils.ShortName(contactRow.firstname, contactRow.middlename, contactRow.lastname), contactRow.shortname)
            ' An empty short title falls back to the title, so file naming and envelopes always
            ' have a name.
            If String.IsNullOrEmpty(item.ShortTitle) Then item.ShortTitle = item.Title
            Return item
        End Function

        ''' <summary>
        ''' Returns the manager's signature image as Base64 for embedding in the page; a missing
        ''' signature or any error gives an empty string.
        ''' </summary>
        Private Function GetManagerSignature() As String
            Try
                Dim mustToBeOneManager = ManagerBO.GetById(_ManagerId).Manager(0)
                If Not mustToBeOneManager.Issign_imageNull() Then
                    Return Convert.ToBase64String(New IO.MemoryStream(mustToBeOneManager.sign_image).ToArray())
                Else
                    Return String.Empty
                End If
            Catch ex As Exception
            End Try

            Return String.Empty
        End Function

        ''' <summary>
        ''' Writes the HTML and, when requested, the signature images into a temporary directory
        ''' named after _reportFileName, and returns the path the document writer produces.
        ''' </summary>
        Private Function CreateOneReportFile(html As String, withImages As Boolean, fileName As String) As String
            Dim tempDir = Path.Combine(Path.GetTempPath(), _reportFileName)
            ' Names built here have no dot, so they get ".html"; a name that already has an
            ' extension keeps it.
            If Not Path.HasExtension(fileName) Then
                fileName = Path.ChangeExtension(fileName, ".html")
            End If

            Return (New PrintHtmlDocument()).WriteDocument(html, tempDir, fileName, If(withImages, ImageDictionary, Nothing))
        End Function

        ''' <summary>
        ''' Procedure-wide notice name without extension; reading ManProcRowCache also sets
        ''' _reportFileName.
        ''' </summary>
        Private Function GetFileName() As String
            Return $"Уведомление_кредиторов_о_введении_{ManProcRowCache.p_shortname}"
        End Function

        ''' <summary>
        ''' Returns a path that does not exist yet by numbering it: "note.pdf" becomes "note_1.pdf",
        ''' then "note_2.pdf". Because the pattern replaces an existing trailing "_number", an
        ''' original name of "report_7.pdf" that already exists is first tried as "report_1.pdf".
        ''' </summary>
        Private Function GetUniqueFileName(fileName As String) As String
            Dim counter = 0
            Dim candidate = fileName
            Dim extension As String = Path.GetExtension(fileName)
            ' Matches an underscore with digits placed just before the final extension.
            Dim reg As New Regex("_\d+(?=.\w+$)")
            While IO.File.Exists(candidate)
                counter += 1
                If reg.IsMatch(candidate) Then
                    candidate = reg.Replace(candidate, $"_{counter}")
                Else
                    ' The first time, the suffix goes in front of the extension.
                    candidate = candidate.Replace(extension, $"_{counter}{extension}")
                End If
            End While
            Return candidate
        End Function

        ''' <summary>
        ''' Opens the court document that approved the manager for this procedure. The file is found
        ''' by document id when the procedure has one, and otherwise by the assignment date. The
        ''' user is warned when no file is found on disk.
        ''' </summary>
        Public Sub OpenProcedureDocCopy() Implements IExternalPacketCreditorsNotification.OpenProcedureDocCopy
            ' Reads the row again rather than using ManProcRowCache, so current values are used; a
            ' missing procedure is logged and thrown.
            Dim managerProcedureDS = ManagerProcedureBO.GetByManProcId(Me._ManagerProcedureId)
            Dim manProc As ManagerProcedureRow = managerProcedureDS.ManagerProcedure.FirstOrDefault

            If IsNothing(manProc) Then
                _logger.ErrorFormat("Процедура с идентификатором: {0} не найдена", _ManagerProcedureId.ToString)
                Throw New Exception("Процедура не найдена")
            End If

            ' Without a procedure start nothing happens.
            If Not manProc.Isprocedure_startNull Then
                Dim date_start_copy = manProc.assigned_manager_date
                Dim manproc_id_copy = manProc.manproc_id

                Dim courtDocInfo As GARTARO.Domain.CourtDocInfo = Nothing

                If Not manProc.Isopen_proc_court_doc_idNull Then
                    courtDocInfo = CourtDocumentsBO.GetCourtDocumentsInfoById(manProc.open_proc_court_doc_id)
                End If

                ' The date-based lookup is used both when no document id is stored and when the id
                ' lookup returns Nothing.
                If IsNothing(courtDocInfo) Then
                    courtDocInfo = CourtDocumentsBO.GetCourtDocByDateAndManProcId(date_start_copy, manproc_id_copy)
                End If

                Dim docFilePath As String = Nothing
                If courtDocInfo IsNot Nothing Then
                    ' Leading backslashes are removed because Path.Combine returns a rooted second
                    ' part as it is and would drop the storage root: "\docs\a.pdf" becomes
                    ' "docs\a.pdf".
                    While Path.GetPathRoot(courtDocInfo.FilePath) = "\"
                        courtDocInfo.FilePath = courtDocInfo.FilePath.Substring(1)
                    End While

                    docFilePath = Path.Combine(Common.Settings.Instance.AConnectedFMRoot, courtDocInfo.FilePath)
                End If

                ' Covers both a missing document record and a recorded file that is absent from
                ' disk.
                If docFilePath Is Nothing OrElse Not File.Exists(docFilePath) Then
                    Common.Alert.Warning(Me, "Файл определения суда об утверждении управляющего на дату " & date_start_copy.ToShortDateString & " не найден на диске.")
                    Exit Sub
                End If

                Process.Start(docFilePath)
            End If
        End Sub

#End Region

#Region "Приватные методы, вызываемые из json-а"

        ''' <summary>
        ''' Completion handler for OpenFolderDialog: passes the callback id and the result to the
        ''' page's success function. Errors, including a missing result, are only logged.
        ''' </summary>
        Private Sub WorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs)
            Try
                Dim args As BwFormArgs = CType(e.Result, BwFormArgs)
                ' The script is called only while the browser still has a handle, which is not the
                ' case once the form has been closed.
                If WebBrowser.IsHandleCreated Then
                    BrowserExtension.InvokeScript(WebBrowser, "window.externalObj.success", New Object() {args.CallbackId, args.Data})
                End If
            Catch ex As Exception
                _logger.Error("Во время завершения фоновой операции произошла ошибка: ", ex)
            End Try
        End Sub

#End Region

#Region "закрытие формы"

        ''' <summary>
        ''' Clearing _Closing stops OnFormClosing from asking for confirmation on this close.
        ''' </summary>
        Public Sub CloseWithoutMessage() Implements IExternalPacketCreditorsNotification.CloseWithoutMessage
            _Closing = False
            Close()
        End Sub

#End Region
    End Class
End Namespace
