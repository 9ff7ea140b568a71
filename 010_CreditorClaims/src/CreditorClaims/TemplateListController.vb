' Routes toolbar and grid commands for the template list view. DoCommand first checks each command
' with EnabledCommand and shows a wait cursor while it runs. Filter and grouping choices are
' written into the shared TemplateListState, and then the view is told to reload its documents;
' unknown commands go to the base controller. CheckedCommand compares the stored filter with the
' procedure filter sub-actions to tick the active filter. The view picks AddActions or OpenActions
' to build its toolbar, depending on its mode.
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.Common.UI.Base
Imports GALRIRIX.GARTARO.UIBase.GARTAROBaseController

Namespace CreditorClaims
Public Class TemplateListController
    Inherits GARTAROBaseController

    Public ReadOnly Property ParentControl() As TemplateListView
        Get
            Return DirectCast(Me.View, TemplateListView)
        End Get
    End Property

    Public ReadOnly Property MyState() As TemplateListState
        Get
            Return DirectCast(Me.View.State, TemplateListState)
        End Get
    End Property

    ''' <summary>
    ''' Toolbar layout for DocumentAdd mode: the procedure filter menu, then TemplateActions'
    ''' EmptyAction, then the group-by combo box. LoadDocuments passes this array to
    ''' ToolBarHelper.SetUpToolBar.
    ''' </summary>
    Public AddActions() As Action = New Action() {New ProcedureFilters.FilterActions()._rootAction, TemplateActions.ActionDefinitions.EmptyAction, ToolBarActions.GroupByMenuAction}
    ''' <summary>
    ''' Every other mode gets only the group-by combo, so no filter menu appears outside add mode.
    ''' </summary>
    Public OpenActions() As Action = New Action() {ToolBarActions.GroupByMenuAction}

    ''' <summary>
    ''' DoCommand matches these strings, and the state stores the group-by ones. The view compares
    ''' the state against the literals "GroupByCategory" and "GroupByAction", so any rename must
    ''' change those literals too.
    ''' </summary>
    Public Class CommandNames
        Public Const ResizeCommand As String = "Resize"
        Public Const SearchNameChangedCommand As String = "SearchNameTextBoxChanged"
        Public Const GroupByCommand As String = "GroupBy"
        Public Const GroupByCategoryCommand As String = "GroupByCategory"
        Public Const GroupByActionCommand As String = "GroupByAction"
        Public Const TemplateSelectCommand As String = "TemplateSelect"

    End Class

    Public Class ToolBarActions
        Public Shared SearchAction As Action = New Action(CommandNames.SearchNameChangedCommand, "Найти документ")

        Public Shared CategoryGroupAction As Action = New Action(CommandNames.GroupByCategoryCommand, "категориям")
        Public Shared ActionGroupAction As Action = New Action(CommandNames.GroupByActionCommand, "мероприятиям")
        ''' <summary>
        ''' The view finds this combo under the key "GroupBy" and clicks the item keyed by the
        ''' state's GroupBy string. Both action arrays include it, so the lookup works in every
        ''' mode.
        ''' </summary>
        Public Shared GroupByMenuAction As Action = New Action(CommandNames.GroupByCommand, "Группировать по", "", ActionTypes.ComboBox, New Action() {CategoryGroupAction, ActionGroupAction})
    End Class

    Public Sub New(ByVal view As IView)
        MyBase.New(view)
    End Sub

    ''' <summary>
    ''' A disabled command is dropped silently by DoCommand, so "Filters" does nothing unless the
    ''' state is in DocumentAdd mode.
    ''' </summary>
    Public Overrides Function EnabledCommand(ByVal command As String) As Boolean
        Select Case command
            Case Is = "Filters"
                Return MyState.Mode = TemplateListView.DocumentListMode.DocumentAdd
            Case Else
                Return MyBase.EnabledCommand(command)
        End Select
    End Function

    Public Overrides Function CheckedCommand(ByVal command As String) As Boolean
        ' Builds a fresh FilterActions on each call and searches only its sub-actions. A matching
        ' command is checked exactly when it equals the stored filter; any other command,
        ' including the group-by ones, reports unchecked.
        For Each subAct As Action In New ProcedureFilters.FilterActions()._rootAction.SubActions
            If subAct.Command = command Then Return subAct.Command = MyState.Filter
        Next
        Return False
    End Function

    Public Overrides Sub DoCommand(ByVal command As String)

        ' Returns before the cursor is changed, so nothing needs restoring.
        If Not Me.EnabledCommand(command) Then Return
        ParentControl.Cursor = Cursors.WaitCursor
        Try
            ' Select Case True lets a prefix test come first: any command starting with
            ' "Procedure." becomes the filter as a whole string, e.g. "Procedure.X" is stored
            ' unchanged.
            Select Case True
                Case command.IndexOf("Procedure.") = 0
                    MyState.Filter = command
                    ParentControl.RefreshDocuments()
                Case Else
                    Select Case command
                        Case "Resize", "ResizeCtrl"
                            BaseXceedListControl.SetXceedColumnWidth(ParentControl.gridDocuments.Grid, 4)
                        ' GroupBy is stored before RefreshDocuments because FillGroupByList and
                        ' ApplyGroupBy both read it.
                        Case CommandNames.GroupByCategoryCommand : MyState.GroupBy = CommandNames.GroupByCategoryCommand : ParentControl.RefreshDocuments()
                        Case CommandNames.GroupByActionCommand : MyState.GroupBy = CommandNames.GroupByActionCommand : ParentControl.RefreshDocuments()
                        Case "Refresh" : ParentControl.RefreshDocuments()
                        ' The Filter setter notifies the toolbar before the refresh fetches data
                        ' for the new filter.
                        Case "AllFilter", "SystemDocumentFilter", "UserDocumentFilter", "UnlinkedDocumentFilter"
                            MyState.Filter = command : ParentControl.RefreshDocuments()
                        Case "DClick" : ParentControl.RaiseDocumentSelect()
                        ' Matched with an empty body so these commands are swallowed here instead
                        ' of reaching the base controller.
                        Case "RClick", "BDelete", "BInsert"
                        Case Else
                            MyBase.DoCommand(command)
                    End Select
            End Select
        Catch ex As Exception
            ' Any exception during handling is shown in an error box instead of propagating, and
            ' the Finally restores the cursor in both cases.
            GALRIRIX.GARTARO.Common.Alert.ShowErrorBox(ex)
        Finally
            ParentControl.Cursor = Cursors.Default
        End Try
    End Sub


End Class
End Namespace
