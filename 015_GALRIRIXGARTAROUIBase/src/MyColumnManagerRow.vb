' Column header row whose cells are created as MyColumnManagerCell and whose background painting
' is suppressed by an empty override.
Imports Xceed.Grid

Public Class MyColumnManagerRow
    Inherits ColumnManagerRow

    Protected Overrides Function CreateCell(ByVal parentColumn As Xceed.Grid.Column) As Xceed.Grid.Cell
        Return New MyColumnManagerCell(parentColumn)
    End Function

    Protected Overrides Sub PaintBackground(ByVal e As Xceed.Grid.GridPaintEventArgs)
    End Sub

End Class
