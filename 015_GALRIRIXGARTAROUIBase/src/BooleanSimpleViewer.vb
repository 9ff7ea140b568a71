' Draws a true Boolean cell value as one check image centred in the cell and leaves false values
' blank. The image is loaded on first use and reused, and its size is reported as the cell's
' fitted height and width.
Imports Xceed.Grid
Public Class BooleanSimpleViewer
    Implements ICellViewer

    Private _Image As Image = Nothing
    Private ReadOnly Property Image() As Image
        Get
            If _Image Is Nothing Then _Image = IconList.GetImage("check.png")
            Return _Image
        End Get
    End Property

    Public Function GetFittedHeight(ByVal cell As Cell, ByVal mode As Xceed.Grid.AutoHeightMode) As Integer Implements ICellViewer.GetFittedHeight
        Return Me.Image.Height
    End Function

    Public Function GetFittedWidth(ByVal cell As Cell) As Integer Implements ICellViewer.GetFittedWidth
        Return Me.Image.Width
    End Function

    Public Function PaintCellValue(ByVal e As GridPaintEventArgs, ByVal cell As Cell) As Boolean Implements ICellViewer.PaintCellValue
        If (TypeOf (cell.Value) Is Boolean) Then
            If CBool(cell.Value) Then
                ' Integer division centres the image: a 16 px image in a 40 px wide cell is drawn
                ' at x = 12.
                e.Graphics.DrawImage(Me.Image, (e.ClientRectangle.Width - Me.Image.Width) \ 2, (e.ClientRectangle.Height - Me.Image.Height) \ 2)
            End If
            Return True
        End If
        ' A value that is not Boolean draws nothing and returns False.
        Return False
    End Function
End Class
