' Runs the commands of the debtor's property grid. A new record or a selected one goes through
' DeptorsPropertyDialog and is saved only on OK; selected records are deleted after a
' confirmation. Each command reads the grid's current or selected rows from the content view's
' DebtorsPropertyState. Each save or delete writes the dataset through DeptorsPropertyBO and then
' refreshes the content view. Constructing a controller stores it in the shared
' DebtorsPropertyControllerInstance, replacing any earlier one.
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO

Namespace CreditorClaims
''' <summary>
''' The commands of the debtor's property grid (DebtorsPropertyCommands): a new record and a
''' record's properties in DeptorsPropertyDialog, deleting the selected records. Only the most
''' recently made controller is reached through DebtorsPropertyControllerInstance.
''' </summary>
Public Class MassaDeptorsPropertyController
    Inherits SectionController

    ''' <summary>
    ''' The three actions are shared objects, and the toolbar and the popup menu return the same
    ''' instances.
    ''' </summary>
    Private Shared ReadOnly NewAction As GALRIRIX.Common.UI.Base.Action = New GALRIRIX.GARTARO.UIBase.ActionToolbar(DebtorsPropertyCommands.NewDebtorsProperty, "Добавить имущество", "TAddButton.png") With {.IsVisibleText = True}
    Private Shared ReadOnly PropsAction As GALRIRIX.Common.UI.Base.Action = New GALRIRIX.GARTARO.UIBase.ActionToolbar(DebtorsPropertyCommands.ShowDebtorsPropertyProps, "Свойства", "TOpenInfo.png") With {.IsVisibleText = True}
    Private Shared ReadOnly DeleteAction As GALRIRIX.Common.UI.Base.Action = New GALRIRIX.GARTARO.UIBase.ActionToolbar(DebtorsPropertyCommands.DeleteDebtorsProperty, "Удалить", "") With {.IsVisibleText = True}

    Public Sub New(ByVal view As IView)
        MyBase.New(view)
        ' Every construction replaces the shared instance, including the one made in
        ' CreateInstance.
        DebtorsPropertyControllerInstance = Me
    End Sub

    Public Shared Property DebtorsPropertyControllerInstance As MassaDeptorsPropertyController

    Public Shared Sub CreateInstance(ByVal view As IView)
        DebtorsPropertyControllerInstance = New MassaDeptorsPropertyController(view)
    End Sub

    Public Overrides ReadOnly Property ToolbarActions As GALRIRIX.Common.UI.Base.Action()
        Get
            Return {NewAction, PropsAction, DeleteAction}
        End Get
    End Property

    Public Overrides ReadOnly Property PopupActions As GALRIRIX.Common.UI.Base.Action()
        Get
            Return {NewAction, PropsAction, DeleteAction}
        End Get
    End Property

    Private ReadOnly Property GridState As DebtorsPropertyState
        Get
            ' This is Nothing when there is no content view or when its state is not a
            ' DebtorsPropertyState, and each command then does nothing.
            Return TryCast(GARTAROState.ContentView?.ContentViewState, DebtorsPropertyState)
        End Get
    End Property

    Public Overrides Sub DoCommand(ByVal command As String)
        Select Case command
            ' The key and mouse command names ("BInsert", "DClick", "BEnter", "BDelete") lead to
            ' the same branches as the toolbar commands.
            Case DebtorsPropertyCommands.NewDebtorsProperty, "BInsert"
                ' The new row goes into a fresh dataset, so a cancelled dialog leaves nothing to
                ' save.
                Dim ds As New DeptorsPropertyDS()
                Dim row = DeptorsPropertyBO.NewDeptorsPropertyRow(ds, GARTAROState.ManProcId)
                ds.DeptorsProperty.AddDeptorsPropertyRow(row)
                EditRecord(ds, row)
            Case DebtorsPropertyCommands.ShowDebtorsPropertyProps, "DClick", "BEnter"
                Dim current = If(GridState Is Nothing, Guid.Empty, GridState.CurrentIndex)
                ' This returns when there is no grid state or no current row (Guid.Empty).
                If current = Guid.Empty Then Return
                ' The record is reloaded by its ID, and if it no longer exists the dataset is
                ' empty and no dialog opens.
                Dim ds = DeptorsPropertyBO.GetByFilter(GARTAROState.ManProcId, "ID = @p1", New ArrayList From {current})
                If ds.DeptorsProperty.Count > 0 Then EditRecord(ds, ds.DeptorsProperty(0))
            Case DebtorsPropertyCommands.DeleteDebtorsProperty, "BDelete"
                DeleteSelected()
            Case Else
                MyBase.DoCommand(command)
        End Select
    End Sub

    Private Sub EditRecord(ByVal ds As DeptorsPropertyDS, ByVal row As DeptorsPropertyDS.DeptorsPropertyRow)
        Using dialog As New DeptorsPropertyDialog(row)
            ' Returning inside Using still disposes the dialog, and anything but OK skips the save
            ' and the refresh.
            If dialog.ShowDialog(GARTAROState.MainForm) <> DialogResult.OK Then Return
        End Using
        DeptorsPropertyBO.Update(ds)
        GARTAROState.ContentView.RefreshView()
    End Sub

    Private Sub DeleteSelected()
        If GridState Is Nothing Then Return
        ' Only selected items that are DataRows with an ID column count. A Nothing selection gives
        ' an empty list.
        Dim ids = If(GridState.SelectedRows, New ArrayList()).OfType(Of DataRow)().Where(Function(r) r.Table.Columns.Contains("ID")).Select(Function(r) CType(r("ID"), Guid)).ToList()
        ' The question is singular for one record and plural for several. An empty selection or a
        ' "No" answer ends here.
        If ids.Count = 0 OrElse Not Alert.YesNo(GARTAROState.MainForm, If(ids.Count = 1, "Удалить запись об имуществе?", "Удалить выбранные записи об имуществе?")) Then Return
        ' The empty filter loads every record of the procedure, and only those whose ID was
        ' selected are deleted below.
        Dim ds = DeptorsPropertyBO.GetByFilter(GARTAROState.ManProcId, String.Empty, New ArrayList())
        ' ToList takes a snapshot before the loop, so the rows are not changed while the query
        ' over them is still running.
        For Each row In ds.DeptorsProperty.Where(Function(r) ids.Contains(r.ID)).ToList()
            row.Delete()
        Next
        DeptorsPropertyBO.Update(ds)
        GARTAROState.ContentView.RefreshView()
    End Sub
End Class
End Namespace
