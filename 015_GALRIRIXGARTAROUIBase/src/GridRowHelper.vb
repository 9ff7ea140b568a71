Imports Xceed.Grid
Imports System.Data
Imports GALRIRIX.GARTARO.Data
''' <summary>
''' Remembers a data row by the Guid in its id column.
''' </summary>
Public Class GridRowHelper
    Inherits GridObjectHelper

    Private _id As Guid
    Private _id_column_name As String

    Public Shared Function Create(row As Xceed.Grid.DataRow, id_column_name As String) As GridRowHelper
        Return New GridRowHelper(row, id_column_name)
    End Function

    Public Sub New(row As Xceed.Grid.DataRow, id_column_name As String)
        _id_column_name = id_column_name
        _id = GetId(row)

    End Sub

    Private Function GetId(row As Xceed.Grid.DataRow) As Guid
        Return GridRowHelper.GetId(row, _id_column_name)
    End Function

    Public Overrides Function FindRow(grid As GridControl) As Row
        Return FindRowById(grid, _id, _id_column_name)
    End Function
    ''' <summary>
    ''' The grid's DataSource must be a DataTable. The table row is taken from the grid row's
    ''' source object, so sorting and grouping do not matter. Any value that is not a Guid, DBNull
    ''' included, gives Guid.Empty.
    ''' </summary>
    Public Shared Function GetId(row As Xceed.Grid.DataRow, _id_column_name As String) As Guid
        Dim src As Object = row.SourceObject
        Dim dt_row As System.Data.DataRow = If(TypeOf src Is System.Data.DataRowView, DirectCast(src, System.Data.DataRowView).Row, DirectCast(src, System.Data.DataRow))
        Dim id As Object = dt_row(_id_column_name)
        If TypeOf id Is Guid Then
            Return DirectCast(dt_row(_id_column_name), Guid)
        Else
            Return Guid.Empty
        End If
    End Function
    ''' <summary>
    ''' Scans every data row and returns the first match. A remembered Guid.Empty matches the
    ''' first row that has no Guid id.
    ''' </summary>
    Public Shared Function FindRowById(grid As Xceed.Grid.GridControl, id As Guid, _id_column_name As String) As Xceed.Grid.Row
        For Each row As Xceed.Grid.DataRow In grid.DataRows
            Dim _id As Guid = GetId(row, _id_column_name)
            If _id = id Then
                Return row
            End If
        Next

        Return Nothing
    End Function

End Class
