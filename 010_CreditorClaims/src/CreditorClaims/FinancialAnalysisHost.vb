' Routes the financial analysis section's toolbar and grid commands to dialogs and report
' generation. DoCommand takes the selected analysis id from the content view's FinanalizState, or
' Guid.Empty when another state is shown, and each branch decides whether an empty id is allowed.
' A dialog closed with OK runs a nested Refresh command so the grid reloads. Interpolate and
' GenerateCompanyAnalysis are shared, so they run without a controller instance.
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO

Namespace CreditorClaims
''' <summary>
''' The financial analysis section's commands: a new analysis and an analysis's properties
''' (FinanalizDialog), a date of its figures averaged from its neighbours (InterpolateDatesForm),
''' and the report: the company's analysis (FAGeneratorNG, with its charts), a citizen's report
''' (FinancialAnalysisReporter) for a citizen debtor. Only the most recently made controller is
''' reached through FinancialAnalysisHostInstance.
''' </summary>
Public Class FinancialAnalysisHost
    Inherits SectionController

    ''' <summary>
    ''' Each name is both the first argument of its toolbar action below and a case matched in
    ''' DoCommand.
    ''' </summary>
    Private Const NewCommand As String = "FinanalizNew"
    Private Const PropsCommand As String = "FinanalizProps"
    Private Const InterpolateCommand As String = "FinanalizInterpolate"
    Private Const ReportCommand As String = "FinanalizReport"
    ''' <summary>
    ''' The actions are shared, so every controller instance returns the same four objects from
    ''' ToolbarActions.
    ''' </summary>
    Private Shared ReadOnly NewAction As GALRIRIX.Common.UI.Base.Action = New GALRIRIX.GARTARO.UIBase.ActionToolbar(NewCommand, "Новый анализ", "TAddButton.png") With {.IsVisibleText = True}
    Private Shared ReadOnly PropsAction As GALRIRIX.Common.UI.Base.Action = New GALRIRIX.GARTARO.UIBase.ActionToolbar(PropsCommand, "Свойства", "TOpenInfo.png") With {.IsVisibleText = True}
    Private Shared ReadOnly InterpolateAction As GALRIRIX.Common.UI.Base.Action = New GALRIRIX.GARTARO.UIBase.ActionToolbar(InterpolateCommand, "Интерполяция данных", "") With {.IsVisibleText = True}
    Private Shared ReadOnly ReportAction As GALRIRIX.Common.UI.Base.Action = New GALRIRIX.GARTARO.UIBase.ActionToolbar(ReportCommand, "Отчет о финансовом анализе", "") With {.IsVisibleText = True}

    Public Sub New(ByVal view As IView)
        MyBase.New(view)
        ' CreateInstance sets the shared property twice: once here inside the constructor and
        ' again with the same object when New returns.
        FinancialAnalysisHostInstance = Me
    End Sub

    Public Shared Property FinancialAnalysisHostInstance As FinancialAnalysisHost

    Public Shared Sub CreateInstance(ByVal view As IView)
        FinancialAnalysisHostInstance = New FinancialAnalysisHost(view)
    End Sub

    Public Overrides ReadOnly Property ToolbarActions As GALRIRIX.Common.UI.Base.Action()
        Get
            Return {NewAction, PropsAction, InterpolateAction, ReportAction}
        End Get
    End Property

    Public Overrides Sub DoCommand(ByVal command As String)
        Dim state = TryCast(GARTAROState.ContentView?.ContentViewState, FinanalizState)
        ' Guid.Empty here means no row is selected, or the current content view's state is not a
        ' FinanalizState.
        Dim current = If(state Is Nothing, Guid.Empty, state.CurrentIndex)
        Select Case command
            ' The extra command strings reach the same new and properties handlers as the toolbar
            ' buttons.
            Case NewCommand, "BInsert"
                ' Guid.Empty as the first argument opens the dialog for a new analysis, while the
                ' properties branch passes the selected id.
                Using dialog As New MailIn.FinanalizDialog(Guid.Empty, GARTAROState.ManProcId, GartaroState.CurrentUser.Id)
                    ' Refresh is not matched here, so it falls to the Case Else branch and the
                    ' base controller handles the reload.
                    If dialog.ShowDialog(GARTAROState.MainForm) = DialogResult.OK Then DoCommand("Refresh")
                End Using
            Case PropsCommand, "DClick", "BEnter"
                If current = Guid.Empty Then Return
                Using dialog As New MailIn.FinanalizDialog(current, GARTAROState.ManProcId, GartaroState.CurrentUser.Id)
                    If dialog.ShowDialog(GARTAROState.MainForm) = DialogResult.OK Then DoCommand("Refresh")
                End Using
            Case InterpolateCommand
                If current <> Guid.Empty Then Interpolate(GARTAROState.MainForm, current)
            Case ReportCommand
                ' ManagerProcedure(0) throws if the procedure has no row. The report takes its ids
                ' from that row rather than from the state.
                Dim procedure = ManagerProcedureBO.GetByManProcId(GARTAROState.ManProcId).ManagerProcedure(0)
                If GARTAROState.IsPhysicalDeptor Then
                    ' The citizen report does not use the selected analysis; it is built from the
                    ' procedure, manager and debtor ids.
                    Call New FinancialAnalysisReporter(procedure.manproc_id, procedure.manager_id, procedure.deptor_id, True, String.Empty).StartGeneration()
                Else
                    ' With no selection, current stays Guid.Empty and is passed on unchanged to
                    ' GenerateCompanyAnalysis.
                    Dim archiveId = GenerateCompanyAnalysis(procedure.manproc_id, current, GartaroState.CurrentUser.Id)
                    If archiveId <> Guid.Empty Then GALRIRIX.GARTARO.Reports.BO.GenerationBO.OpenDocument(archiveId, StartupModule.PendingConfig.IsTrial, False, False, "")
                End If
            Case Else
                MyBase.DoCommand(command)
        End Select
    End Sub

    ''' <summary>Averages a date of the analysis' figures from the dates beside it (InterpolateDatesForm) and stores them.</summary>
    Public Shared Sub Interpolate(ByVal owner As IWin32Window, ByVal finanalizId As Guid)
        Dim figures As New FInanalizDataNbDS()
        ' The rows come back in date_pick order, so the form gets the dates in time order. @p0 is
        ' bound to finanalizId.
        DataAccess.Fill(figures.FinanalizDataNb, "SELECT * FROM Finanaliz_data WHERE finanaliz_id = @p0 ORDER BY date_pick", Nothing, finanalizId)
        ' With fewer than three dates, the form is not opened and nothing is written.
        If figures.FinanalizDataNb.Count < 3 Then
            GALRIRIX.GARTARO.Common.Alert.Info(owner, "Для интерполяции нужны данные не менее чем на три даты.")
            Return
        End If
        Using dialog As New InterpolateDatesForm(figures)
            ' The form works on the rows of this table. Only OK writes its changes back; any other
            ' result leaves them unsaved.
            If dialog.ShowDialog(owner) = DialogResult.OK Then DataAccess.Update(figures.FinanalizDataNb)
        End Using
    End Sub

    ''' <summary>
    ''' The company's financial analysis (document Settings.FINANALIZ_CODE_2) of the analysis given
    ''' (Guid.Empty: the procedure's latest), with its charts, kept in the procedure's archive.
    ''' </summary>
    Public Shared Function GenerateCompanyAnalysis(ByVal manProcId As Guid, ByVal finanalizId As Guid, ByVal authorId As Guid) As Guid
        ' ManagerProcedure(0) throws when the procedure id has no row.
        Dim procedure = ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure(0)
        Dim documentId = GALRIRIX.GARTARO.Common.Settings.FINANALIZ_CODE_2
        Dim generator As New GALRIRIX.GARTARO.Reports.FAGeneratorNG(manProcId, procedure.manager_id, procedure.procedure_id, procedure.deptor_id, finanalizId) With {
            .ImageLevel = GALRIRIX.GARTARO.Reports.BaseGenerator.ImageGenerationLevel.All}
        ' PrepareParameters must run before Params is read, because the merge below copies
        ' whatever the generator holds at that point.
        generator.PrepareParameters(documentId)
        ' Params is merged into a fresh InternalDS so that its Props table can be passed to
        ' GenerateDocument.
        Dim parameters As New InternalDS()
        parameters.Merge(generator.Params)
        ' The returned id is what DoCommand checks against Guid.Empty before opening the document.
        Return GALRIRIX.GARTARO.Reports.BO.GenerationBO.GenerateDocument(Guid.Empty, documentId, generator, Date.Today, parameters.Props, False, authorId, "", False, "")
    End Function
End Class
End Namespace
