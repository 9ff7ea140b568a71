Imports GALRIRIX.GARTARO.Data.BO

Namespace CreditorClaims
''' <summary>
''' The financial analysis section's commands: an analysis's properties (FinanalizDialog) and the
''' report of the procedure's financial analysis (FinancialAnalysisReporter). Only the most recently
''' made controller is reached through FinancialAnalysisHostInstance.
''' </summary>
Public Class FinancialAnalysisHost
    Inherits ControllerBase2

    Private Const PropsCommand As String = "FinanalizProps"
    Private Const ReportCommand As String = "FinanalizReport"
    Private Shared ReadOnly PropsAction As New GALRIRIX.Common.UI.Base.Action(PropsCommand, "Свойства", "TOpenInfo.png")
    Private Shared ReadOnly ReportAction As New GALRIRIX.Common.UI.Base.Action(ReportCommand, "Отчет о финансовом анализе", "")

    Public Sub New(ByVal view As IView)
        MyBase.New(view)
        FinancialAnalysisHostInstance = Me
    End Sub

    Public Shared Property FinancialAnalysisHostInstance As FinancialAnalysisHost

    Public Shared Sub CreateInstance(ByVal view As IView)
        FinancialAnalysisHostInstance = New FinancialAnalysisHost(view)
    End Sub

    Public Overrides ReadOnly Property ToolbarActions As GALRIRIX.Common.UI.Base.Action()
        Get
            Return {PropsAction, ReportAction}
        End Get
    End Property

    Public Overrides Sub DoCommand(ByVal command As String)
        Select Case command
            Case PropsCommand, "DClick", "BEnter"
                Dim state = TryCast(GARTAROState.ContentView?.ContentViewState, FinanalizState)
                If state Is Nothing OrElse state.CurrentIndex = Guid.Empty Then Return
                Using dialog As New MailIn.FinanalizDialog(state.CurrentIndex, GARTAROState.ManProcId, GartaroState.CurrentUser2.Id)
                    If dialog.ShowDialog(GARTAROState.MainForm) = DialogResult.OK Then GARTAROState.ContentView.RefreshView()
                End Using
            Case ReportCommand
                Dim procedure = ManagerProcedureBO.GetByManProcId(GARTAROState.ManProcId).ManagerProcedure(0)
                Call New FinancialAnalysisReporter(procedure.manproc_id, procedure.manager_id, procedure.deptor_id, True, String.Empty).StartGeneration()
            Case Else
                MyBase.DoCommand(command)
        End Select
    End Sub
End Class
End Namespace
