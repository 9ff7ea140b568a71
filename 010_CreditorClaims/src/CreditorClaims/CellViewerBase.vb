' Base for grid cell viewers: subclasses supply only the painting. Fitted height and width are
' delegated to the cell's own measurement, so auto-sizing behaves as it does for an undecorated
' cell.
Imports Xceed.Grid

Namespace CreditorClaims
Public MustInherit Class CellViewerBase
    Implements ICellViewer

#Region "Методы"
    Public MustOverride Function PaintCellValue(ByVal e As GridPaintEventArgs, ByVal cell As Cell) As Boolean Implements ICellViewer.PaintCellValue

    Public Function GetFittedHeight(ByVal cell As Cell, ByVal mode As AutoHeightMode) As Integer Implements ICellViewer.GetFittedHeight
        Return cell.GetFittedHeight(mode)
    End Function

    Public Function GetFittedWidth(ByVal cell As Cell) As Integer Implements ICellViewer.GetFittedWidth
        Return cell.GetFittedWidth()
    End Function
#End Region

End Class
End Namespace
