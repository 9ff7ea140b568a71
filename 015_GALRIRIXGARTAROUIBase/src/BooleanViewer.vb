' Paints a Boolean cell as a checked or unchecked box image centred in the cell, and paints
' nothing for other value types. Both images are loaded once in the constructor. The fitted height
' and width come from the checked image alone, whatever the value.
Imports Xceed.Grid
Public Class BooleanViewer
    Implements ICellViewer

    Private _ImgChecked As Image = Nothing, _ImgUnchecked As Image = Nothing

    Public Sub New()
        _ImgChecked = IconList.GetImage("checkbox_checked.png")
        _ImgUnchecked = IconList.GetImage("checkbox_unchecked.png")
    End Sub

    Public Function GetFittedHeight(ByVal cell As Cell, ByVal mode As Xceed.Grid.AutoHeightMode) As Integer Implements ICellViewer.GetFittedHeight
        Return _ImgChecked.Height
    End Function

    Public Function GetFittedWidth(ByVal cell As Cell) As Integer Implements ICellViewer.GetFittedWidth
        Return _ImgChecked.Width
    End Function

    Public Function PaintCellValue(ByVal e As GridPaintEventArgs, ByVal cell As Cell) As Boolean Implements ICellViewer.PaintCellValue
        If (TypeOf (cell.Value) Is Boolean) Then
            If CBool(cell.Value) Then
                e.Graphics.DrawImage(_ImgChecked, (e.ClientRectangle.Width - _ImgChecked.Width) \ 2, (e.ClientRectangle.Height - _ImgChecked.Height) \ 2)
            Else
                ' The unchecked image is centred by its own size, so it stays centred even if its
                ' size differs from the checked image.
                e.Graphics.DrawImage(_ImgUnchecked, (e.ClientRectangle.Width - _ImgUnchecked.Width) \ 2, (e.ClientRectangle.Height - _ImgUnchecked.Height) \ 2)
            End If
            Return True
        End If
        ' Returning False reports that this viewer drew nothing for a non-Boolean value.
        Return False
    End Function
End Class
