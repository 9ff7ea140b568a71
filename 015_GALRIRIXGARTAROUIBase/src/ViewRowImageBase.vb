' Cell viewer that draws an image from the overridable LoadImage at the cell's left edge, then the
' cell text indented 18 px past it.
Imports Xceed.Grid

Public Class ViewRowImageBase
    Inherits ViewRowBase

    Protected Overridable Function LoadImage(ByVal cell As Cell) As Image
        Return (Nothing)
    End Function

    Protected Overrides Sub Paint(ByVal e As Xceed.Grid.GridPaintEventArgs, ByVal cell As Xceed.Grid.Cell)
        ' Rows other than data rows get neither image nor text.
        If (Not (TypeOf (cell.ParentRow) Is DataRow)) Then
            Return
        End If
        Dim img As Image = LoadImage(cell)
        If Not img Is Nothing Then
            e.Graphics.DrawImage(img, 0, (e.ClientRectangle.Height - img.Height) \ 2 - 1)
        End If
        PaintString(e, cell, 18)
    End Sub
End Class
