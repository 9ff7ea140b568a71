Imports GALRIRIX.Common.UI.Base
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.Reports

Namespace CreditorClaims
''' <summary>
''' The controller of the template list form: its toolbar (filters, refresh, editing a template in
''' MS Word, the grouping combo), the grouping of the grid and the filter the templates are read by.
''' </summary>
Public Class TemplateController
    Inherits BaseController

    Private _groupBy As String = Commands.GroupByCategory.Command

    Public Class Commands
        Public Shared GroupByCategory As Action = New Action("GroupByCategory", "категориям")
        Public Shared GroupByAction As Action = New Action("GroupByAction", "мероприятиям")
        Public Shared GroupByMenu As Action = New Action("GroupBy", "Группировать по", "", ActionTypes.ComboBox, New Action() {GroupByCategory, GroupByAction})
    End Class

    Public maxGroup() As Action = New Action() {New ProcedureFilters.FilterActions()._rootAction, TemplateActions.ActionDefinitions.RefreshAction,
        TemplateActions.ActionDefinitions.EditTemplateAction, Commands.GroupByMenu}

    Public Sub New(ByVal view As IView)
        MyBase.New(view)
    End Sub

    Private ReadOnly Property Form As TemplateListForm
        Get
            Return DirectCast(View, TemplateListForm)
        End Get
    End Property

    Private ReadOnly Property State As ArbitrMenuState
        Get
            Return DirectCast(View.State, ArbitrMenuState)
        End Get
    End Property

    Public Overrides Function CheckedCommand(ByVal command As String) As Boolean
        Return command = _groupBy OrElse command = State.CurrentFilter
    End Function

    Public Overrides Function EnabledCommand(ByVal command As String) As Boolean
        If command = TemplateActions.ActionNames.EditTemplate Then Return State.CurrentTemplate IsNot Nothing
        Return True
    End Function

    Public Overrides Sub DoCommand(ByVal command As String)
        Try
            Select Case command
                Case "Resize"
                    BaseXceedListControl.SetXceedColumnWidth(Form.BaseXceedListControl1.Grid, 4)
                Case "CheckStatus"
                    Form.UpdateAllRowStatuses()
                Case Commands.GroupByCategory.Command, Commands.GroupByAction.Command
                    _groupBy = command
                    GALRIRIX.Common.UI.Helpers.GridHelper.SetGroupsGridInfo(Form.GridSettings, New String() {If(command = Commands.GroupByAction.Command, "actionname", "groupname")})
                    Form.PopulateGrid()
                Case "ComboBoxChanged"
                    If Form.GroupByBox.SelectedItem IsNot Nothing AndAlso Form.GroupByBox.SelectedItem.Key <> _groupBy Then DoCommand(Form.GroupByBox.SelectedItem.Key)
                Case TemplateActions.ActionNames.Refresh
                    Form.PopulateGrid()
                Case TemplateActions.ActionNames.EditTemplate
                    If State.CurrentTemplate IsNot Nothing Then GALRIRIX.ReportLib.MSWordEditor.EditTemplate(TemplatesFM.FullTemplateFileName(State.CurrentTemplate.template, State.CurrentTemplate.customdoc))
                Case "AllFilter", "SystemDocumentFilter", "UserDocumentFilter", "UnlinkedDocumentFilter"
                    State.CurrentFilter = command
                    Form.PopulateGrid()
                Case Else
                    If command.StartsWith(ProcedureFilters.ProcedurePrefix) Then
                        State.CurrentFilter = command
                        Form.PopulateGrid()
                    End If
            End Select
        Catch ex As Exception
            GALRIRIX.GARTARO.Common.Alert.ShowErrorBox(ex)
        End Try
    End Sub
End Class
End Namespace
