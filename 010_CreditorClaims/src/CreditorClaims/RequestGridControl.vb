' Customises the grid for request lists, while subclasses supply the default columns and groups.
' Each added row whose status code maps to Processing is shown in bold. After the base builds the
' interface, the status, type and image_status columns get their custom cell viewers. Before data
' loads, both date columns switch to chronological comparison.
Imports Xceed.Grid
Imports GALRIRIX.GARTARO.UIBase

Namespace CreditorClaims
Public MustInherit Class RequestGridControl
    Inherits GridSectionControl

    Public Sub New()
        MyBase.New()

        AddHandler Me.ContentViewGrid.Grid.AddingDataRow, AddressOf Me.m_grid_AddingDataRow
    End Sub

    Protected Overrides Sub InitView()
        MyBase.InitView()

    End Sub

    Public Overrides Property Controller() As IController
        Get
            Return AnalyticsController.AnalyticsControllerInstance
        End Get
        Set(ByVal value As IController)
            MyBase.Controller = value
        End Set
    End Property

    Protected MustOverride Function GetDefaultGroups() As System.Collections.IList
    Protected MustOverride Function GetDefaultColumns() As System.Collections.IList

    Public Overrides ReadOnly Property DefaultGroups As System.Collections.IList
        Get
            Return GetDefaultGroups()
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultColumns() As System.Collections.IList
        Get
            Return GetDefaultColumns()
        End Get
    End Property


    Public Overrides Sub LoadInterface(isLoad As Boolean)
        MyBase.LoadInterface(isLoad)

        Dim _col As Xceed.Grid.Column

        ' Columns are looked up by key and skipped when absent, so a subclass may omit any of the
        ' three.
        _col = Me.ContentViewGrid.Grid.Columns("status")

        If Not _col Is Nothing Then
            _col.CellViewer = New StatusCellViewer
        End If

        _col = Me.ContentViewGrid.Grid.Columns("type")

        If Not _col Is Nothing Then
            _col.CellViewer = New TypeCellViewer
        End If

        _col = Me.ContentViewGrid.Grid.Columns("image_status")

        If Not _col Is Nothing Then
            _col.CellViewer = New ImageStatusCellViewer
        End If

    End Sub

    Protected Overrides Sub OnBeforeDataLoad()
        ' Unlike LoadInterface, there is no null check here, so both date columns must exist in
        ' the subclass's column set.
        Me.ContentViewGrid.Grid.Columns("date_complete").DataComparer = New StrictDateStringComparer
        Me.ContentViewGrid.Grid.Columns("date_start").DataComparer = New StrictDateStringComparer
    End Sub

    Private Sub m_grid_AddingDataRow(ByVal sender As Object, ByVal e As Xceed.Grid.AddingDataRowEventArgs)
        Dim _grid As Xceed.Grid.GridControl = sender

        ' The status cell holds a code that is translated to a StatusRequest value before
        ' comparison; on a match, every cell in the row, not just the status cell, gets a bold
        ' copy of the grid font.
        If GALRIRIX.Common.DataMap.CodeAndDescriptionAttribute.GetValueByCode(GetType(GALRIRIX.GARTARO.Data.StatusRequest), _
                                                                                 e.DataRow.Cells("status").Value.ToString()) = GALRIRIX.GARTARO.Data.StatusRequest.Processing Then
            For Each cell As Xceed.Grid.Cell In e.DataRow.Cells
                cell.Font = New Font(_grid.Font, FontStyle.Bold)
            Next

        End If
    End Sub
End Class
End Namespace
