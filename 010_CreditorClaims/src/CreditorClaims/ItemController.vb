' Turns the item list's toolbar, popup and grid key commands into actions: creating or editing an
' item in ItemEditForm, deleting the current row after confirmation, exporting for bidding, and
' editing an item's custom group. Row commands read the current row from the content view's state,
' and only when that state is an ItemListState with a current row. Every saving path ends with a
' Refresh command, which falls through to the base controller along with any other unmatched
' command.
Imports GALRIRIX.GARTARO.Common

Namespace CreditorClaims
''' <summary>
''' The commands of the estate's items (the bankruptcy estate section): a new item and an item's
''' properties in ItemEditForm. Only the most recently made controller is reached through
''' MassaAllControllerInstance.
''' </summary>
Public Class ItemController
    Inherits SectionController

    Private Const NewItemCommand As String = "NewItem"
    Private Const ItemPropsCommand As String = "ItemProps"
    Private Shared ReadOnly NewAction As GALRIRIX.Common.UI.Base.Action = New GALRIRIX.GARTARO.UIBase.ActionToolbar(NewItemCommand, "Добавить объект", "TAddButton.png") With {.IsVisibleText = True}
    Private Shared ReadOnly PropsAction As GALRIRIX.Common.UI.Base.Action = New GALRIRIX.GARTARO.UIBase.ActionToolbar(ItemPropsCommand, "Свойства", "TOpenInfo.png") With {.IsVisibleText = True}
    Private Const BiddingCommand As String = "PrepareForBidding"
    Private Shared ReadOnly BiddingAction As GALRIRIX.Common.UI.Base.Action = New GALRIRIX.GARTARO.UIBase.ActionToolbar(BiddingCommand, "Подготовка к торгам", "TExport.png") With {.IsVisibleText = True}

    Public Sub New(ByVal view As IView)
        MyBase.New(view)
        ' Each construction overwrites the shared instance, whether made by CreateInstance or
        ' directly, so the property holds the newest controller.
        MassaAllControllerInstance = Me
    End Sub

    Public Shared Property MassaAllControllerInstance As ItemController

    Public Shared Sub CreateInstance(ByVal view As IView)
        MassaAllControllerInstance = New ItemController(view)
    End Sub

    Public Overrides ReadOnly Property ToolbarActions As GALRIRIX.Common.UI.Base.Action()
        Get
            Return {NewAction, PropsAction, BiddingAction}
        End Get
    End Property

    Public Overrides ReadOnly Property PopupActions As GALRIRIX.Common.UI.Base.Action()
        Get
            ' The popup menu offers the same commands as the toolbar except the bidding export.
            Return {NewAction, PropsAction}
        End Get
    End Property

    Public Overrides Sub DoCommand(ByVal command As String)
        Select Case command
            ' Both the toolbar command and the insert key pass Guid.Empty for item and group.
            Case NewItemCommand, "BInsert"
                EditItem(Guid.Empty, Guid.Empty)
            Case ItemPropsCommand, "DClick", "BEnter"
                Dim state = TryCast(GARTAROState.ContentView?.ContentViewState, ItemListState)
                If state Is Nothing OrElse state.CurrentRow Is Nothing Then Return
                ' A DBNull group_id is passed as Guid.Empty, while item_id is cast directly and so
                ' must hold a Guid.
                EditItem(CType(state.CurrentRow("item_id"), Guid), If(IsDBNull(state.CurrentRow("group_id")), Guid.Empty, CType(state.CurrentRow("group_id"), Guid)))
            Case "BDelete"
                Dim state = TryCast(GARTAROState.ContentView?.ContentViewState, ItemListState)
                If state Is Nothing OrElse state.CurrentRow Is Nothing Then Return
                ' Declining the confirmation returns before anything is deleted or refreshed.
                If Not Alert.YesNo(GARTAROState.MainForm, String.Format("Удалить объект «{0}»?", state.CurrentRow("name"))) Then Return
                GALRIRIX.GARTARO.Data.BO.ItemListBO.Delete(CType(state.CurrentRow("item_id"), Guid))
                DoCommand("Refresh")
            Case BiddingCommand
                Call New BiddingDatamartExporter().ExportSelectedObjects(GARTAROState)
            Case Else
                MyBase.DoCommand(command)
        End Select
    End Sub

    ''' <summary>The custom group of the item (the group's properties dialog): its name, parent group and asset type.</summary>
    Public Sub EditCustomGroupManager(ByVal row As GALRIRIX.GARTARO.Data.ItemListDS.ItemListRow)
        ' An item with no group, or a group id that finds no row, does nothing.
        If row.Isgroup_idNull() Then Return
        Dim groups = GALRIRIX.GARTARO.Data.BO.ItemGroupBO.GetById(row.group_id)
        If groups.ItemGroup.Count = 0 Then Return
        Using dialog As New ItemGroupPropertiesForm(GARTAROState.ManProcId)
            dialog.LoadGroup(groups.ItemGroup(0))
            ' A cancelled dialog returns here, so nothing is copied, saved or refreshed.
            If dialog.ShowDialog(GARTAROState.MainForm) <> DialogResult.OK Then Return
            groups.ItemGroup(0).name = dialog.GroupName
            groups.ItemGroup(0).parent_group_id = dialog.ParentGroup.group_id
            ' The group type is taken from the chosen parent group, not entered separately.
            groups.ItemGroup(0).group_type = dialog.ParentGroup.group_type
            groups.ItemGroup(0).kind = CInt(dialog.Kind)
        End Using
        ' The update runs after the dialog is disposed, using the values already copied into the
        ' row.
        GALRIRIX.GARTARO.Data.BO.ItemGroupBO.Update(groups)
        DoCommand("Refresh")
    End Sub

    Private Sub EditItem(ByVal itemId As Guid, ByVal groupId As Guid)
        Using dialog As New ItemEditForm(itemId, groupId, GARTAROState.ManProcId)
            If dialog.ShowDialog(GARTAROState.MainForm) <> DialogResult.OK Then Return
        End Using
        ' Reached only when the form returned OK; a cancelled form skips the reload.
        DoCommand("Refresh")
    End Sub
End Class
End Namespace
