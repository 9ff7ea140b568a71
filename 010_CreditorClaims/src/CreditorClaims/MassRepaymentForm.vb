' Backs the mass claim repayment page, which is shown in the form's WebBrowser, through the
' COM-visible IMassPaymentExternal members. Those members return JSON or plain strings and record
' analytics events. Data access goes through one MassPaymentBO, created for the given arbitration
' manager on the shared connection. Loading the form navigates to the local HTML page. The page
' then pulls the balance and claims, and finally posts the chosen payments to SaveClaimPayments.
' Fetch errors alert the user, close the form and return Nothing. Saving first checks the required
' account groups and the debtor account, writes the payments, then closes the form and refreshes
' the main view.
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports GARTARO.Data
Imports GARTARO.Data.CS
Imports GARTARO.Data.CS.MassPayment.Model
Imports GARTARO.Domain
Imports GALRIRIX.GARTARO.Analytics
Imports GALRIRIX.GARTARO.CaseBook.LivingWage
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.CS
Imports GALRIRIX.GARTARO.Reports.CS.ReportLib
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.WebForms
Imports GALRIRIX.GARTARO.WebForms.Helpers
Imports GALRIRIX.GARTARO.WebForms.Interfaces

Namespace CreditorClaims
    <ComVisible(True)>
    Public Class MassRepaymentForm
        Implements IMassPaymentExternal

#Region "Члены-данные"

        ''' <summary>
        ''' Used both to build the MassPaymentBO and as the argument of every BO query and check.
        ''' </summary>
        Private ReadOnly _AMArbitrManagerID As Guid
        Private ReadOnly _manProcId As Guid

        Private ReadOnly _massPaymentBO As MassPaymentBO
        Public Shared Logger As log4net.ILog = log4net.LogManager.GetLogger(GetType(MassRepaymentForm))

#End Region

#Region "Конструкторы"

        Public Sub New(arbitrManagerID As Guid, manProcId As Guid)
            InitializeComponent()
            _AMArbitrManagerID = arbitrManagerID
            _manProcId = manProcId
            _massPaymentBO = New MassPaymentBO(DB.g_Connection, _AMArbitrManagerID)
            ' Navigation is deferred to Load so that the page starts calling back only once the
            ' form exists.
            AddHandler Load, AddressOf FormMassRepayment_Load
        End Sub

#End Region

#Region "IMassPaymentExternal"

        Private Sub FormMassRepayment_Load(sender As Object, e As EventArgs)
            WebBrowser.Navigate(PathHelper.MassRepaymentHtmlPath)
            SetContextMenuItemForInputElement()
            SendScreenToGoogleAnalitycs(Text)
        End Sub

        ''' <summary>
        ''' A failure is reported as a missing debtor "main" account group, whatever the actual
        ''' exception was, and the form is closed.
        ''' </summary>
        Public Function GetDebtorBalance() As String Implements IMassPaymentExternal.GetDebtorBalance
            Dim result As String
            Try
                result = _massPaymentBO.GetDebtorBalance().ToString()
            Catch ex As Exception
                Alert.Warning(Me, "Для создания погашений требований необходимо наличие учётной группы средств должника под названием ""Основной"". Обратитесь в тех. поддержку, чтобы её добавить.")
                Close()
                result = Nothing
            End Try

            Return result
        End Function

        Public Function GetClaims() As String Implements IMassPaymentExternal.GetClaims

            Dim json As String
            Try
                ' Claims are grouped by creditor and serialised as one JSON string for the page.
                Dim claims = _massPaymentBO.GetClaimsByCreditors(_AMArbitrManagerID)
                json = New System.Web.Script.Serialization.JavaScriptSerializer().Serialize(claims)
            Catch ex As Exception
                Alert.Error("Ошибка при получении требований реестра", ex)
                Close()
                json = Nothing
            End Try

            Return json
        End Function

        Private Sub OpenUrlWithIE(url As String)
            Try
                WinAPIWrapper.ShellExecute(url)
            Catch ex As Exception
                Logger.ErrorFormat("Ошибка при открытии сайта URL: {0}, Сообщение об ошибке: {1}", url, ex.Message)
                Process.Start("iexplore.exe", url)
            End Try
        End Sub

        Public Sub OpenInstruction() Implements IMassPaymentExternal.OpenInstruction
            Dim url = Interop.Instruction.InstructionUrlHelper.GetUrl(Interop.Instruction.InstructionUrlIds.MassRepayment)
            OpenUrlWithIE(url)
            CType(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(Interop.Datamart.DMStatisticSections.MassRepaymentInstructionOpen)
        End Sub

        ''' <summary>
        ''' Passes the same JSON both to fill the workbook and to open it.
        ''' </summary>
        Public Sub OpenExcel(json As String) Implements IMassPaymentExternal.OpenExcel
            Dim excelMassRepayment As MSExcelMassRepayment = New MSExcelMassRepayment()
            excelMassRepayment.SetDataInExcel(json)
            excelMassRepayment.OpenExcel(json)
            SendGoogleAnalitics("Открыть список в Excel")
        End Sub

        Public Sub CalculateClaimRepayment() Implements IMassPaymentExternal.CalculateClaimRepayment
            SendGoogleAnalitics("Рассчитать")
        End Sub

        Private Sub SendGoogleAnalitics([type] As String)
            GoogleAnalytics.Instance().SendAction("Массовое погашение требований", [type], [type])
        End Sub

        Public Sub SaveClaimPayments(json As String) Implements IMassPaymentExternal.SaveClaimPayments
            Dim jss = New System.Web.Script.Serialization.JavaScriptSerializer()
            ' Deserialised with Newtonsoft, so the page's JSON must match MassRepaymentInfo,
            ' including a parseable RepaymentDate.
            Dim massRepaymentInfo = Newtonsoft.Json.JsonConvert.DeserializeObject(Of MassRepaymentInfo)(json)

            ' The three checks run in order: manager account group, then debtor account group,
            ' then debtor account. The first one that is missing shows its warning and stops the
            ' save before anything is written.
            If Not _massPaymentBO.CheckIfManagerAccountGroupExists(_AMArbitrManagerID) Then
                Alert.Warning(Me, "Для создания погашений требований необходимо наличие учётной группы средств АУ под названием ""Собственные средства АУ"". Обратитесь в тех. поддержку, чтобы её добавить.")
                Return
            End If
            If Not _massPaymentBO.CheckIfDebtorAccountGroupExists(_AMArbitrManagerID) Then
                Alert.Warning(Me, "Для создания погашений требований необходимо наличие учётной группы средств должника под названием ""Основной"". Обратитесь в тех. поддержку, чтобы её добавить.")
                Return
            End If
            If Not _massPaymentBO.HasDeptorAccount(_AMArbitrManagerID) Then
                Alert.Warning(Me, "Для массового погашения требований необходимо создать основной счёт должника. Это можно сделать на форме свойств должника, на вкладке ""счета"".")
                Return
            End If
            Try
                _massPaymentBO.AddClaimPayments(massRepaymentInfo, _AMArbitrManagerID)

                Dim appController = CType(GARTAROBaseController.Instance, MainMenuController)
                appController.SendDatamartStatistic(Interop.Datamart.DMStatisticSections.AddDecisionOnRepayment)
                ' A repayment dated on any day other than today sends one extra statistics event.
                If massRepaymentInfo.RepaymentDate.Date <> DateTime.Now.Date Then
                    appController.SendDatamartStatistic(Interop.Datamart.DMStatisticSections.AddDecisionOnRepaymentOtherDate)
                End If

                SendGoogleAnalitics("Принять решение о погашении")

                ' The form is closed before the refresh so that the main view reloads with the new
                ' payments.
                Close()
                GARTAROBaseController.Instance.DoCommand("Refresh")
            Catch ex As InvalidOperationException
                Alert.Warning(Me, ex.Message)
            Catch ex As Exception
                Alert.Error(ex.Message, ex)
            End Try
        End Sub

        ''' <summary>
        ''' Maps each listed procedure type to a short code string. Procedure types not listed here
        ''' give an empty string.
        ''' </summary>
        Public Function GetProcedureTypeString() As String Implements IMassPaymentExternal.GetProcedureTypeString
            Dim procedureType = DBCommon.GetProcedureType(_manProcId)
            Dim result = String.Empty

            Select Case procedureType
                Case DBCommon.ManagerProcedureType.AutomaticSimplifiedBankruptcy,
                     DBCommon.ManagerProcedureType.ApartmentBuildingSimplifiedBankruptcy
                    result = "КП"

                Case DBCommon.ManagerProcedureType.ApartmentBuilding,
                     DBCommon.ManagerProcedureType.GaragesSimplifiedBankruptcy
                    result = "Н"

                Case DBCommon.ManagerProcedureType.SimplifiedBankruptcy,
                     DBCommon.ManagerProcedureType.ShareBuilding
                    result = "ОД"

                Case DBCommon.ManagerProcedureType.Garages,
                     DBCommon.ManagerProcedureType.BuildingSimplifiedBankruptcy
                    result = "ВУ"

                Case DBCommon.ManagerProcedureType.RecoveryProcedure
                    result = "РД"

                Case DBCommon.ManagerProcedureType.RealizationProcedure
                    result = "РИ"
            End Select

            Return result
        End Function

        Public Function IsBuilder() As Boolean Implements IMassPaymentExternal.IsBuilder
            Return _massPaymentBO.IsBuilder(_AMArbitrManagerID)
        End Function

#End Region

    End Class
End Namespace
