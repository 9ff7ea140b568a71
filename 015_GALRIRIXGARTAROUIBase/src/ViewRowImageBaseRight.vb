Imports Xceed.Grid

''' <summary>
''' Draws the text from the left and an optional image at the right edge, the text stopping short
''' of it.
''' </summary>
Public Class ViewRowImageBaseRight
    Inherits ViewRowImageBase

    Protected Overrides Sub Paint(ByVal e As Xceed.Grid.GridPaintEventArgs, ByVal cell As Xceed.Grid.Cell)
        If (Not (TypeOf (cell.ParentRow) Is DataRow)) Then
            Return
        End If
        Dim img As Image = LoadImage(cell)
        Dim right_margin As Integer = 0
        If Not img Is Nothing Then
            e.Graphics.DrawImage(img, e.ClientRectangle.Width - img.Width - 2, (e.ClientRectangle.Height - img.Height) \ 2 - 1)
            right_margin = img.Width + 4
        End If
        PaintString(e, cell, CInt(IIf(IsFirst(cell), 3, 0)), HorizontalAlignment.Left, right_margin)
    End Sub
End Class
