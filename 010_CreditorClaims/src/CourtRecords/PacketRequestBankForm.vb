' Hosts the bank-request web page in a browser form and, through IExternalPacketRequestBank and
' ComVisible, exposes the calls the page's script makes back into the program. The constructor
' keeps the ids and the operation number that every later call uses, and it puts off navigation
' until Load. The page gets its starting data from GetViewContent as one JSON object and picks
' banks through the contacts lookup. It sends HTML back to be printed or opened in Word, always
' through a temporary file made by SaveHtml, and sends recipients to record as outgoing mail or to
' print on envelopes.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Web.Script.Serialization
Imports Newtonsoft.Json
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.PacketRequestModels
Imports GALRIRIX.GARTARO.Reports.BO
Imports GALRIRIX.GARTARO.UIBase.Lookup
Imports GALRIRIX.GARTARO.UIBase.Lookup.StandartLookup
Imports GALRIRIX.GARTARO.WebForms
Imports GALRIRIX.GARTARO.WebForms.Forms.SRequestBank
Imports GALRIRIX.GARTARO.WebForms.Helpers
Imports CreditorClaims

Namespace CourtRecords
    ''' <summary>
    ''' The page of requests to banks about the debtor's accounts (the account tab of
    ''' DebtorPropertiesForm opens it with the AccountsOperation number).
    ''' </summary>
    <ComVisible(True)>
    Public Class PacketRequestBankForm
        Inherits WebBrowserFormBase
        Implements IExternalPacketRequestBank

        ''' <summary>
        ''' Allows JSON of up to 4 * 1024 * 1024 = 4,194,304 characters, both when serializing view
        ''' content and lookup results and when deserializing envelope data.
        ''' </summary>
        Private ReadOnly jss As New JavaScriptSerializer With {.MaxJsonLength = 4 * 1024 * 1024}
        Private ReadOnly manproc_id As Guid
        Private ReadOnly manager_id As Guid
        Private ReadOnly deptor_id As Guid
        Private ReadOnly procedure_id As Guid
        Private ReadOnly operation As Integer
        Private ReadOnly _MailOutHelper As MailOutGenerator

        Public Sub New(ByVal manprocId As Guid, ByVal managerId As Guid, ByVal deptorId As Guid, ByVal procedureId As Guid, ByVal operation As Integer)
            manproc_id = manprocId
            manager_id = managerId
            deptor_id = deptorId
            procedure_id = procedureId
            Me.operation = operation
            ' The generator is bound to this form and procedure; AddToMailOut is its only caller
            ' here.
            _MailOutHelper = New MailOutGenerator(Me, manprocId)
            Text = "Запросы в банки"
            MinimumSize = New Drawing.Size(860, 700)
            MinimizeBox = False
            StartPosition = FormStartPosition.CenterScreen
            ' Navigation is put off until the Load event instead of happening in the constructor.
            AddHandler Load, Sub() WebBrowser.Navigate(Path.Combine(PathHelper.FormsPath, "srequestbank/srequestbankView.html"))
        End Sub

        Public Overrides Function GetFormName() As String
            Return "srequestbank"
        End Function

        Public Overrides Sub CloseForm()
            Close()
        End Sub

        Public Function GetViewName() As String Implements IExternalPacketRequestBank.GetViewName
            Return "SRequestBank"
        End Function

        Public Function GetViewContent() As String Implements IExternalPacketRequestBank.GetViewContent
            ' One object carries everything the page starts from. The date is today's local date
            ' as dd.MM.yyyy, so day 5 of month 3 gives 05.03 followed by the year.
            Return jss.Serialize(New With {
                .debtor = DeptorBO.GetDebtorInfo(deptor_id),
                .manager = ManagerBO.GetManagerInfo(manager_id),
                .procedure = ManagerProcedureBO.GetManagerProcedureInfo(manproc_id),
                .accounts = DeptorAccountBO.GetDebtorAccountsInfo(deptor_id),
                .operation = operation,
                .mailOutMask = GetMaskMailOut(),
                .currentDate = DateTime.Now.ToString("dd.MM.yyyy")})
        End Function

        Public Function LoadPacketRequestBankForm() As String Implements IExternalPacketRequestBank.LoadPacketRequestBankForm
            Return File.ReadAllText(Path.Combine(PathHelper.FormsPath, "srequestbank/srequestbankView.html"))
        End Function

        Public Function GetMaskMailOut() As String Implements IExternalPacketRequestBank.GetMaskMailOut
            ' Reads the first procedure row. A null or whitespace-only mask gives an empty string;
            ' any other mask is returned untrimmed.
            Dim mpRow As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureBO.GetByManProcId(manproc_id).ManagerProcedure(0)
            If mpRow.Ismask_mail_outNull() OrElse String.IsNullOrEmpty(mpRow.mask_mail_out.Trim()) Then
                Return String.Empty
            End If
            Return mpRow.mask_mail_out
        End Function

        Public Function GetLastMailOutNumber() As String Implements IExternalPacketRequestBank.GetLastMailOutNumber
            ' The last number is one less than the next free one: a next number of 15 gives "14",
            ' and a next number of 1 gives "0".
            Return (MailOutBO.GetNextMailNumberSimply(manproc_id) - 1).ToString()
        End Function

        Public Sub PrintBank(content As String) Implements IExternalPacketRequestBank.PrintBank
            ' SaveHtml writes the HTML to a temporary file, and the path of that file is what gets
            ' printed.
            ComBO.PrintHtmlWordDocument(SaveHtml(content), Me, True)
        End Sub

        Public Sub AddToMailOut(mailInfo As String) Implements IExternalPacketRequestBank.AddToMailOut
            Dim model As PacketRequestMailOutModel = JsonConvert.DeserializeObject(Of PacketRequestMailOutModel)(mailInfo)
            ' The page's recipients and report type become outgoing letters with the debtor as the
            ' party role; the other arguments are fixed values.
            _MailOutHelper.CreateMailOuts(model.Recipients, True, False, String.Empty, PartyRole.Debtor, model.MeasureReportType)
        End Sub

        Public Sub OpenRequrestWord(content As String) Implements IExternalPacketRequestBank.OpenRequrestWord
            ComBO.OpenWordDocument(ComBO.HtmlToWord(SaveHtml(content), True))
        End Sub

        ''' <summary>The bank (or other organization) chosen in the contacts lookup; "{}" when cancelled.</summary>
        Public Function GetDataFromLookup(organizationType As String) As String Implements IExternalPacketRequestBank.GetDataFromLookup
            ' A single-select lookup over bank contacts and contacts; organizationType plays no
            ' part in choosing the filters.
            Dim settingsLookup As New LookupSettings("Выбор банка", {LFilters.ContactsBank, LFilters.Contacts}, TypeLookup.SingleSelect)
            Dim lookupForm = New FormLookup(settingsLookup)
            If lookupForm.ShowDialog(Me) <> DialogResult.OK Then Return "{}"
            Dim contact = lookupForm.MyState.SelectRows(True).Cast(Of ContactDS.ContactRow)().First()
            Dim value = Function(column As String) DBCommon.StringDBValue(contact, column)
            ' Empty parts are dropped before joining, so a contact with no region gives index,
            ' city and street with no empty segment between commas.
            Return jss.Serialize(New With {.name = contact.ContactFullName, .index = value("post_index"),
                .address = String.Join(", ", {value("post_index"), value("region1"), value("city"), value("a_address")}.Where(Function(part) part <> String.Empty))})
        End Function

        ''' <summary>Envelopes for the recipients the page sends ([{name, address, index}]).</summary>
        Public Sub PrintEnvelopes(envelopeData As String) Implements IExternalPacketRequestBank.PrintEnvelopes
            Dim recipients = jss.Deserialize(Of List(Of Dictionary(Of String, String)))(envelopeData)
            ' An empty list returns before the debtor name is read or any preview is shown.
            If recipients.Count = 0 Then Return
            Dim deptorName As String = DeptorBO.GetDeptorName(deptor_id, Nothing, Nothing)
            Dim envelopDatas As New List(Of GALRIRIX.PrintEnvelope.Data)
            For Each recipientsItem In recipients
                Dim envelopData As New GALRIRIX.PrintEnvelope.Data
                ' A missing key leaves that field empty instead of throwing.
                envelopData.ToName = If(recipientsItem.ContainsKey("name"), recipientsItem("name"), String.Empty)
                envelopData.ToAddr = If(recipientsItem.ContainsKey("address"), recipientsItem("address"), String.Empty)
                envelopData.ToIndex = If(recipientsItem.ContainsKey("index"), recipientsItem("index"), String.Empty)
                ' The rest of each envelope is filled from the manager, the procedure and the
                ' debtor name read once above.
                EnvelopeBuilder.FillEnvelopeAddress(envelopData, manager_id, procedure_id, AddressKind.DefaultAddress, deptorName, False)
                envelopDatas.Add(envelopData)
            Next
            GALRIRIX.PrintEnvelopeAPI.PrintEnvelope.ShowPrintPreview(Me, envelopDatas.ToArray())
        End Sub

        Public Function Ajax(url As String) As String Implements IExternalPacketRequestBank.Ajax
            Return AjaxRequest(url)
        End Function

        Private Function SaveHtml(content As String) As String
            ' UTC ticks make each file name distinct from one call to the next; WriteAllText with
            ' Encoding.UTF8 writes a byte-order mark first.
            Dim fileName As String = Path.Combine(Path.GetTempPath(), "Запросы_в_банки_" & DateTime.UtcNow.Ticks.ToString() & ".html")
            File.WriteAllText(fileName, content, Encoding.UTF8)
            Return fileName
        End Function
    End Class
End Namespace
