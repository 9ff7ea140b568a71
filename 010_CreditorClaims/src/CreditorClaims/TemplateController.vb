' The form sends command strings that DoCommand routes, and the toolbar asks CheckedCommand and
' EnabledCommand for each action's state. The grouping is kept in _groupBy and the filter in the
' view's ArbitrMenuState. Each change to either is followed by Form.PopulateGrid so the grid is
' rebuilt with it. Clone, properties and delete check EnabledCommand again before acting, so the
' rules also hold when DoCommand is called directly. Any exception from a command is shown in an
' error box instead of being passed on.
Imports GALRIRIX.Common.UI.Base
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.Reports

Namespace CreditorClaims
''' <summary>
''' The controller of the template list form: its toolbar (filters, refresh, editing a template in
''' MS Word, the user's own templates made, renamed, cloned and deleted, the grouping combo), the
''' grouping of the grid and the filter the templates are read by.
''' </summary>
Public Class TemplateController
    Inherits BaseController

    ''' <summary>
    ''' Holds the Command of one of the two grouping actions and starts with category grouping.
    ''' CheckedCommand and ComboBoxChanged compare command strings against it.
    ''' </summary>
    Private _groupBy As String = Commands.GroupByCategory.Command

    Public Class Commands
        Public Shared GroupByCategory As Action = New Action("GroupByCategory", "категориям")
        Public Shared GroupByAction As Action = New Action("GroupByAction", "мероприятиям")
        ''' <summary>
        ''' The combo's items are the two grouping actions; a change of selection comes back to
        ''' DoCommand as "ComboBoxChanged".
        ''' </summary>
        Public Shared GroupByMenu As Action = New Action("GroupBy", "Группировать по", "", ActionTypes.ComboBox, New Action() {GroupByCategory, GroupByAction})
    End Class

    Public maxGroup() As Action = New Action() {New ProcedureFilters.FilterActions()._rootAction, TemplateActions.ActionDefinitions.RefreshAction,
        TemplateActions.ActionDefinitions.EditTemplateAction, TemplateActions.ActionDefinitions.NewTemplateAction, TemplateActions.ActionDefinitions.TemplatePropertiesAction,
        TemplateActions.ActionDefinitions.CloneTemplateAction, TemplateActions.ActionDefinitions.DeleteTemplateAction, Commands.GroupByMenu}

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
        ' One grouping and one filter are checked at a time. For example, with _groupBy
        ' "GroupByCategory" and filter "AllFilter", only those two return True.
        Return command = _groupBy OrElse command = State.CurrentFilter
    End Function

    Public Overrides Function EnabledCommand(ByVal command As String) As Boolean
        Dim current = State.CurrentTemplate
        Select Case command
            Case TemplateActions.ActionNames.EditTemplate : Return current IsNot Nothing
            ' The grid's "Клонируемый" column.
            Case TemplateActions.ActionNames.CloneTemplate : Return current IsNot Nothing AndAlso Not current.IseditableNull AndAlso current.editable
            ' Properties and delete apply only to the user's own templates (customdoc); a null
            ' flag counts as not set, as it does for editable above.
            Case TemplateActions.ActionNames.TemplateProperties, TemplateActions.ActionNames.DeleteTemplate
                Return current IsNot Nothing AndAlso Not current.IscustomdocNull AndAlso current.customdoc
        End Select
        ' Every command not listed, filters and grouping included, stays enabled.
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
                    ' The grid is grouped by "actionname" for the action grouping and by
                    ' "groupname" otherwise. The settings are set before PopulateGrid so that the
                    ' rebuilt grid uses them.
                    GALRIRIX.Common.UI.Helpers.GridHelper.SetGroupsGridInfo(Form.GridSettings, New String() {If(command = Commands.GroupByAction.Command, "actionname", "groupname")})
                    Form.PopulateGrid()
                Case "ComboBoxChanged"
                    ' Regroups only when the combo's key differs from _groupBy, by calling
                    ' DoCommand again with that key. Selecting the current grouping therefore does
                    ' nothing.
                    If Form.GroupByBox.SelectedItem IsNot Nothing AndAlso Form.GroupByBox.SelectedItem.Key <> _groupBy Then DoCommand(Form.GroupByBox.SelectedItem.Key)
                Case TemplateActions.ActionNames.Refresh
                    Form.PopulateGrid()
                Case TemplateActions.ActionNames.EditTemplate
                    If State.CurrentTemplate IsNot Nothing Then GALRIRIX.ReportLib.MSWordEditor.EditTemplate(TemplatesFM.FullTemplateFileName(State.CurrentTemplate.template, State.CurrentTemplate.customdoc))
                Case TemplateActions.ActionNames.NewTemplate
                    ' A new template has no base, so TemplateDocumentForm puts it into no category
                    ' and offers an empty name.
                    ShowTemplateForm(New TemplateDocumentForm.Parameters(Nothing, TemplateDocumentForm.OpenMode.NewTemplate, ""))
                Case TemplateActions.ActionNames.CloneTemplate
                    If EnabledCommand(command) Then ShowTemplateForm(New TemplateDocumentForm.Parameters(State.CurrentTemplate, TemplateDocumentForm.OpenMode.CloneTemplate, State.CurrentTemplate.documentname))
                Case TemplateActions.ActionNames.TemplateProperties
                    If EnabledCommand(command) Then ShowTemplateForm(New TemplateDocumentForm.Parameters(State.CurrentTemplate, TemplateDocumentForm.OpenMode.TemplateProperties, State.CurrentTemplate.documentname))
                Case TemplateActions.ActionNames.DeleteTemplate
                    If EnabledCommand(command) AndAlso GALRIRIX.GARTARO.Common.Alert.YesNo(Form, "Удалить шаблон «" & State.CurrentTemplate.documentname & "»?") Then
                        Dim template = State.CurrentTemplate
                        ' The document record is deleted first; the template file is removed only
                        ' if it exists.
                        GALRIRIX.GARTARO.Data.BO.DocumentBO.DeleteCustom(template.document_id)
                        If IO.File.Exists(TemplatesFM.FullTemplateFileName(template.template)) Then TemplatesFM.RemoveTemplate(template.template)
                        ' Cleared so that EnabledCommand disables the row actions until another
                        ' row is selected. Other lists are notified through RaiseDocumentsChanged.
                        State.CurrentTemplate = Nothing
                        DocumentChanges.RaiseDocumentsChanged()
                        Form.PopulateGrid()
                    End If
                Case "AllFilter", "SystemDocumentFilter", "UserDocumentFilter", "UnlinkedDocumentFilter"
                    State.CurrentFilter = command
                    Form.PopulateGrid()
                Case Else
                    ' Procedure filters arrive as commands that start with ProcedurePrefix and are
                    ' stored whole as CurrentFilter. Any other unmatched command is ignored.
                    If command.StartsWith(ProcedureFilters.ProcedurePrefix) Then
                        State.CurrentFilter = command
                        Form.PopulateGrid()
                    End If
            End Select
        Catch ex As Exception
            GALRIRIX.GARTARO.Common.Alert.ShowErrorBox(ex)
        End Try
    End Sub

    ''' <summary>The template's dialog; on OK the list is read again and a new template opened in Word when asked.</summary>
    Private Sub ShowTemplateForm(ByVal parameters As TemplateDocumentForm.Parameters)
        Using dialog As New TemplateDocumentForm(parameters)
            ' If the dialog is not closed with OK, the grid is not re-read.
            If dialog.ShowDialog(Form) <> DialogResult.OK Then Return
            Form.PopulateGrid()
            If dialog.IsOpenDocument Then
                ' The new template's row is looked up by DocumentID to open it in Word; if no row
                ' is found, nothing opens.
                Dim row = GALRIRIX.GARTARO.Data.BO.DocumentGroupValuesBO.GetRowByDocumentId(dialog.DocumentID)
                If row IsNot Nothing Then ActionController.EditTemplate(row)
            End If
        End Using
    End Sub
End Class
End Namespace
