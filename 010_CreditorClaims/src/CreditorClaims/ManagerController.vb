' Handles the manager list's toolbar commands. Commands holds shared Action objects, and
' ToolbarActions exposes new, edit and the grouping combo. DoCommand first asks EnabledCommand, so
' editing is ignored while the view's state holds no manager ID. Grouping rewrites the grid's
' group settings and then refreshes the list. Editing opens a modal form, records the saved
' manager's ID in the state and reloads the list.
Imports GALRIRIX.Common.UI.Base
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.UIBase

Namespace CreditorClaims
''' <summary>
''' The controller of the manager list: its toolbar (ToolbarActions: new, edit, the grouping combo), opening a
''' manager's properties and the grouping of the grid.
''' </summary>
Public Class ManagerController
    Inherits GARTAROBaseController

    Public Class Commands
        Public Shared NewManager As Action = New Action("NewManager", "Новый", IconList.NewItem)
        Public Shared EditManager As Action = New Action("EditManager", "Свойства", IconList.Edit)
        Public Shared GroupByNone As Action = New Action("GroupByNone", "нет")
        Public Shared GroupBySRO As Action = New Action("GroupBySRO", "СРО")
        Public Shared GroupByMenu As Action = New Action("GroupBy", "Группировать по", "", ActionTypes.ComboBox, New Action() {GroupByNone, GroupBySRO})
    End Class

    Public ToolbarActions() As Action = New Action() {Commands.NewManager, Commands.EditManager, Commands.GroupByMenu}

    Public Sub New(ByVal view As IView)
        MyBase.New(view)
    End Sub

    Public ReadOnly Property ParentControl() As ManagerListForm
        Get
            Return DirectCast(View, ManagerListForm)
        End Get
    End Property

    Private ReadOnly Property MyState() As ManagerState
        Get
            Return DirectCast(View.State, ManagerState)
        End Get
    End Property

    Public Overrides Function EnabledCommand(ByVal command As String) As Boolean
        If command = Commands.EditManager.Command Then Return MyState.ManagerID <> Guid.Empty
        Return MyBase.EnabledCommand(command)
    End Function

    Public Overrides Function CheckedCommand(ByVal command As String) As Boolean
        ' No command ever shows as checked, including the two grouping items.
        Return False
    End Function

    Public Overrides Sub DoCommand(ByVal command As String)
        If Not EnabledCommand(command) Then Return
        Try
            Select Case command
                Case Commands.NewManager.Command
                    EditManager(Guid.Empty)
                ' Double-click and Enter are not gated by EnabledCommand, so the ID is checked
                ' again here before editing.
                Case Commands.EditManager.Command, "DClick", "BEnter"
                    If MyState.ManagerID <> Guid.Empty Then EditManager(MyState.ManagerID)
                Case Commands.GroupByNone.Command, Commands.GroupBySRO.Command
                    ' Grouping by SRO groups on the "memberof" column. "None" passes an empty
                    ' array, which clears grouping. The settings are written before the list is
                    ' reloaded and redrawn.
                    GALRIRIX.Common.UI.Helpers.GridHelper.SetGroupsGridInfo(ParentControl._managerGridSettings, If(command = Commands.GroupBySRO.Command, New String() {"memberof"}, New String() {}))
                    ParentControl.RefreshManagers()
                    ParentControl.ManagerList.RefreshView()
                ' These commands are consumed here so they never reach the base controller.
                Case "RClick", "BDelete", "BInsert", "ResizeCtrl", Commands.GroupByMenu.Command
                Case Else
                    MyBase.DoCommand(command)
            End Select
        Catch ex As Exception
            ' Any exception from a command is shown to the user instead of propagating.
            Alert.ShowErrorBox(ex)
        End Try
    End Sub

    ''' <summary>Opens the manager's properties (a new manager for Guid.Empty); a saved manager is selected in the reloaded list.</summary>
    Private Sub EditManager(ByVal managerId As Guid)
        ' Guid.Empty opens the form for a new manager. False keeps customer mode off.
        Using form As New ManagerEditForm(managerId, False)
            If form.ShowDialog(ParentControl) <> DialogResult.OK Then Return
            ' The ID is read before the form is disposed. Cancelling returns early and skips the
            ' refresh.
            MyState.LastSavedManagerId = form.ManagerGuid
        End Using
        ParentControl.RefreshManagers()
    End Sub
End Class
End Namespace
