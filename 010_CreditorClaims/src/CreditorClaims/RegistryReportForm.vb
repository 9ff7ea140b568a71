' Hosts an HTML page in a web browser form that builds the creditor claims registry report for one
' procedure, and exchanges JSON with that page. The constructor stores the procedure ID, the saved
' report JSON and the procedure type, then hooks Load to navigate to the page and Shown to send a
' usage statistic. GetContent merges the saved JSON with figures read from the claim, registry,
' assembly and action status business objects and returns the result as JSON. OkButton takes the
' page's JSON back, stores it for the procedure and closes with OK, while CloseButton and
' CloseForm close with Cancel.
Namespace CreditorClaims

    ''' <summary>
    ''' Форма для Формирования реестра требований кредиторов
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True)>
    Public Class RegistryReportForm

        Inherits GALRIRIX.GARTARO.WebForms.WebBrowserFormBase
        Implements GALRIRIX.GARTARO.WebForms.Interfaces.IRegistryReportData

        Private Shared log As log4net.ILog = log4net.LogManager.GetLogger(GetType(RegistryReportForm))
        Private _procedureID As Guid = Guid.Empty
        ''' <summary>
        ''' Holds the saved report JSON passed in, and after OkButton the JSON just written to
        ''' storage; an empty value makes GetContent fill in defaults.
        ''' </summary>
        Public RegistryReportJson As String = String.Empty
        ''' <summary>
        ''' Selects which figures GetContent fills; the page also receives it as ProcedureType.
        ''' </summary>
        Private _procedureType As String = String.Empty
        Private _courtDecisionID As Guid = Guid.Empty
        Private _ManagerProcedureRowNew As GALRIRIX.GARTARO.Data.ManagerProcedureDS.ManagerProcedureRow
        ''' <summary>
        ''' Action ID whose status text seeds the notification text for the РИ procedure type;
        ''' ASSEMBLYGUID does the same for РД and DECISIONGUID for Н.
        ''' </summary>
        Private NOTIFICATIONGUID As New Guid("{0000048A-0000-0000-0000-000000000000}")
        Private ASSEMBLYGUID As New Guid("{0000047A-0000-0000-0000-000000000000}")
        Private DECISIONGUID As New Guid("{000003F3-0000-0000-0000-000000000000}")

        ''' <summary>
        ''' Builds the layout first, then keeps the arguments for GetContent and OkButton; the page
        ''' itself loads only when the Load event fires, and the statistic is sent on Shown.
        ''' </summary>
        Public Sub New(ByVal procedureID As Guid, ByVal registryReportData As String, ByVal procedureType As String, ByVal managerProcedureRow As GALRIRIX.GARTARO.Data.ManagerProcedureDS.ManagerProcedureRow)
            InitializeLayout()

            _procedureID = procedureID
            RegistryReportJson = registryReportData
            _procedureType = procedureType
            _ManagerProcedureRowNew = managerProcedureRow


            Text = "Формирование реестра требований кредиторов"

            AddHandler Load, AddressOf OnFormLoadNavigate
            AddHandler Shown, AddressOf OnShownOpenSection
        End Sub


        Public Sub InitializeLayout()

            SuspendLayout()

            'FormationRegisterOfCreditorsClaims
            ClientSize = New Size(660, 438)
            ' On a screen whose working area is under 720 pixels high, the form takes the full
            ' working height and grows 20 pixels wider; for example, a 700-pixel working area
            ' gives Height 700.
            If Screen.FromControl(Me).WorkingArea.Height < 720 Then
                Height = Screen.FromControl(Me).WorkingArea.Height
                Width = Width + 20
            End If
            AutoScaleMode = AutoScaleMode.Dpi
            AutoScaleDimensions = New SizeF(96, 96)
            FormBorderStyle = FormBorderStyle.FixedDialog
            Location = New Point(0, 0)
            MaximizeBox = False
            MinimizeBox = False
            Name = "FormFormationRegisterOfCreditorsClaims"
            Text = "Формирование реестра требований кредиторов"

            ResumeLayout(False)

        End Sub

        Public Sub OnFormLoadNavigate(ByVal sender As Object, ByVal e As EventArgs)
            Me.WebBrowser.Navigate(GALRIRIX.GARTARO.WebForms.Helpers.PathHelper.FormationRegisterCreditorsClaimsHtmlPath)
        End Sub

        Public Sub OnShownOpenSection(ByVal sender As Object, ByVal e As EventArgs)
            ' DirectCast throws if the shared controller instance is not a MainMenuController.
            DirectCast(GALRIRIX.GARTARO.UIBase.GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(Interop.Datamart.DMStatisticSections.FormationRegisterCreditorsClaims)
        End Sub

        ''' <summary>
        ''' Для того чтобы форма закрылась с переходом на кнопку ОК при создании новой регистрации
        ''' </summary>
        Public Sub AcceptAndClose()
            DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End Sub

        Public Sub OkButton(ByVal content As String) Implements GALRIRIX.GARTARO.WebForms.Interfaces.IRegistryReportData.OkButton
            ' Parses the page's JSON with JavaScriptSerializer into the storage type, then writes
            ' it again with Json.NET, so the stored text follows that type's Json.NET mapping. The
            ' result is kept in RegistryReportJson before saving, so the caller can read it after
            ' the dialog closes.
            Dim item As GALRIRIX.GARTARO.Domain.Procedures.RegistryReportDataForBD = New System.Web.Script.Serialization.JavaScriptSerializer().Deserialize(Of GALRIRIX.GARTARO.Domain.Procedures.RegistryReportDataForBD)(content)
            RegistryReportJson = Newtonsoft.Json.JsonConvert.SerializeObject(item)
            GALRIRIX.GARTARO.Data.BO.ManagerProcedureBO.UpdateRegistryReportInfo(_procedureID, RegistryReportJson, Nothing)
            DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End Sub


        Public Sub CloseButton() Implements GALRIRIX.GARTARO.WebForms.Interfaces.IRegistryReportData.CloseButton
            DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        End Sub

        Public Overrides Function GetFormName() As String
            Return "formationRegisterCreditorsClaims"
        End Function

        ''' <summary>
        ''' Routes the base form's close path to CloseButton, so such a close reports Cancel.
        ''' </summary>
        Public Overrides Sub CloseForm()
            CloseButton()
        End Sub

        Public Function GetContent() As String Implements GALRIRIX.GARTARO.WebForms.Interfaces.IRegistryReportData.GetContent
            ' Starts from an empty report, which is replaced by the saved JSON when there is any.
            Dim data As GALRIRIX.GARTARO.ManagerProcedureSerialization.RegistryReportData = New GALRIRIX.GARTARO.ManagerProcedureSerialization.RegistryReportData()

            If Not String.IsNullOrEmpty(RegistryReportJson) Then
                data = New System.Web.Script.Serialization.JavaScriptSerializer().Deserialize(Of GALRIRIX.GARTARO.ManagerProcedureSerialization.RegistryReportData)(RegistryReportJson)
            End If

            ' Overwritten on every call, so the page always sees the form's procedure type rather
            ' than a saved one.
            data.ProcedureType = _procedureType

            ' Text defaults are filled only when no saved JSON exists at all; once a report has
            ' been saved, a blank field stays blank.
            If (String.IsNullOrEmpty(data.TotalReviewedClaim) AndAlso String.IsNullOrEmpty(RegistryReportJson)) Then
                data.TotalReviewedClaim = CStr(GALRIRIX.GARTARO.Data.BO.CreditorClaimBO.GetTotalIncludeClaimCountByDate(_procedureID, Date.Now))
            End If

            Select Case _procedureType
                Case "РИ"

                    If String.IsNullOrEmpty(data.NotificationCreditorsText) AndAlso String.IsNullOrEmpty(RegistryReportJson) Then
                        data.NotificationCreditorsText = GetActionStatusText(NOTIFICATIONGUID)
                    End If

                    ' Counts, unlike the text defaults, are recomputed on every call and replace
                    ' saved values; here the count is taken as of now.
                    data.CountCreditorsInclude = CStr(GALRIRIX.GARTARO.Data.BO.CreditorRegistryBO.GetIncludedCreditorCountByDate(_procedureID, Date.Now))
                Case "РД"

                    If String.IsNullOrEmpty(data.NotificationCreditorsText) AndAlso String.IsNullOrEmpty(RegistryReportJson) Then
                        data.NotificationCreditorsText = GetActionStatusText(ASSEMBLYGUID)
                    End If

                    ' For РД and Н the figures are taken as of the date of the first done main
                    ' assembly; with no such assembly, both the count and the sum stay 0 and are
                    ' sent as "0".
                    Dim docs As GALRIRIX.GARTARO.Data.AssemblyDS = GALRIRIX.GARTARO.Data.BO.AssemblyBO.GetFirstDoneAssembly(_procedureID, GALRIRIX.GARTARO.Data.BO.AssemblyType.OnMainAssembly)
                    Dim countCrditorsInclude As Long = 0
                    Dim totalSum As Double = 0
                    Dim first As GALRIRIX.GARTARO.Data.AssemblyDS.AssemblyRow
                    If (docs.Assembly.Count > 0) Then
                        first = docs.Assembly(0)
                        countCrditorsInclude = GALRIRIX.GARTARO.Data.BO.CreditorRegistryBO.GetIncludedCreditorCountByDate(_procedureID, first.assembly_date)
                        totalSum = CDbl(GALRIRIX.GARTARO.Data.BO.CreditorRegistryBO.GetClaimSummByDateForReportNandRD(_procedureID, first.assembly_date))
                    End If
                    data.CountCreditorsInclude = countCrditorsInclude.ToString()
                    data.TotalSum = CStr(totalSum)

                Case "Н"


                    ' Read on every call, though it is used only when no saved JSON exists.
                    Dim notificationText As String = GetActionStatusText(DECISIONGUID)
                    Dim docs As GALRIRIX.GARTARO.Data.AssemblyDS = GALRIRIX.GARTARO.Data.BO.AssemblyBO.GetFirstDoneAssembly(_procedureID, GALRIRIX.GARTARO.Data.BO.AssemblyType.OnMainAssembly)
                    Dim countCrditorsInclude As Long = 0
                    Dim totalSum As Double = 0
                    If (docs.Assembly.Count > 0) Then
                        Dim first As GALRIRIX.GARTARO.Data.AssemblyDS.AssemblyRow = docs.Assembly(0)
                        countCrditorsInclude = GALRIRIX.GARTARO.Data.BO.CreditorRegistryBO.GetIncludedCreditorCountByDate(_procedureID, first.assembly_date)
                        totalSum = CDbl(GALRIRIX.GARTARO.Data.BO.CreditorRegistryBO.GetClaimSummByDateForReportNandRD(_procedureID, first.assembly_date))
                    End If
                    ' When the action status yields neither a date nor a body, the fallback text
                    ' puts the included creditor count into one of three word forms chosen by
                    ' GetNumEnding.
                    If (notificationText Is String.Empty) Then notificationText = String.Format(GALRIRIX.GARTARO.Common.StringUtils.GetNumEnding(CDec(countCrditorsInclude), "Уведомлен {0} кредитор", "Уведомлены {0} кредитора", "Уведомлены {0} кредиторов"), countCrditorsInclude)
                    If String.IsNullOrEmpty(data.NotificationCreditorsText) AndAlso String.IsNullOrEmpty(RegistryReportJson) Then
                        data.NotificationCreditorsText = notificationText
                    End If

                    data.CountCreditorsInclude = countCrditorsInclude.ToString()
                    data.TotalSum = CStr(totalSum)
                ' КП and ОД get only the current included creditor count; ВУ also gets the current
                ' claim sum, and any other type gets neither.
                Case "КП"
                    data.CountCreditorsInclude = CStr(GALRIRIX.GARTARO.Data.BO.CreditorRegistryBO.GetIncludedCreditorCountByDate(_procedureID, Date.Now))
                Case "ОД"
                    data.CountCreditorsInclude = CStr(GALRIRIX.GARTARO.Data.BO.CreditorRegistryBO.GetIncludedCreditorCountByDate(_procedureID, Date.Now))
                Case "ВУ"
                    data.CountCreditorsInclude = CStr(GALRIRIX.GARTARO.Data.BO.CreditorRegistryBO.GetIncludedCreditorCountByDate(_procedureID, Date.Now))
                    data.TotalSum = CStr(GALRIRIX.GARTARO.Data.BO.CreditorRegistryBO.GetClaimSummByDateForReportNandRD(_procedureID, Date.Now))
            End Select


            ' Json.NET writes the JsonProperty names, so the page receives camelCase keys.
            Return Newtonsoft.Json.JsonConvert.SerializeObject(data)
        End Function

        ''' <summary>
        ''' Builds the status text from the short completion date and the document body, joined by
        ''' one space, and drops whichever part is missing. For example, a done date with body
        ''' "text" gives the date followed by " text", a body alone gives "text", and neither gives
        ''' an empty string.
        ''' </summary>
        Public Function GetActionStatusText(ByVal actionID As Guid) As String
            Dim result As String = String.Empty
            Dim statuses = GALRIRIX.GARTARO.Data.BO.ActionStatusBO.GetByID(_procedureID, actionID)
            ' Only the first returned row is used; an empty result table makes this index throw.
            Dim row As GALRIRIX.GARTARO.Data.ActionStatusDS.ActionStatusRow = statuses.ActionStatus(0)
            If Not row.Isdone_dateNull Then
                result = row.done_date.ToShortDateString
            End If

            If Not String.IsNullOrEmpty(row.document_body) Then

                If Not String.IsNullOrEmpty(result) Then
                    result = result + " "
                End If
                result = result + row.document_body
            End If
            Return result
        End Function
    End Class
End Namespace
