' Draws an attachment icon, centered, in grid cells whose value is True. The icon is loaded once
' on first use, and its size is reported as the cell's fitted width and height.
Namespace CreditorClaims
	Public Class LinkedImageCellViewer
		Implements Xceed.Grid.ICellViewer

		''' <summary>
		''' Stays Nothing until ImgLinked first runs; the loaded icon is then reused.
		''' </summary>
		Private _imgLinked As Image = Nothing
		Public ReadOnly Property ImgLinked() As Image
			Get
				If _imgLinked Is Nothing Then
					_imgLinked = GALRIRIX.GARTARO.UIBase.IconList.GetImage("attached.png")
				End If
				Return _imgLinked
			End Get
		End Property

		Public Function GetFittedHeight(cell As Xceed.Grid.Cell, autoHeightMode As Xceed.Grid.AutoHeightMode) As Integer Implements Xceed.Grid.ICellViewer.GetFittedHeight
			Return ImgLinked.Height
		End Function

		Public Function GetFittedWidth(cell As Xceed.Grid.Cell) As Integer Implements Xceed.Grid.ICellViewer.GetFittedWidth
			Return ImgLinked.Width
		End Function

		Public Function PaintCellValue(paintEventArgs As Xceed.Grid.GridPaintEventArgs, cell As Xceed.Grid.Cell) As Boolean Implements Xceed.Grid.ICellViewer.PaintCellValue
			Dim result As Boolean
			If (TypeOf cell.Value Is Boolean) Then
				If CType(cell.Value, Boolean) Then
					' Integer division centers the icon; a 40-wide area and a 16-wide icon give x
					' = (40 - 16) \ 2 = 12.
					paintEventArgs.Graphics.DrawImage(ImgLinked, (paintEventArgs.ClientRectangle.Width - ImgLinked.Width) \ 2, (paintEventArgs.ClientRectangle.Height - ImgLinked.Height) \ 2)
				End If
				' A Boolean value counts as handled even when it is False and nothing is drawn.
				result = True
			Else
				result = False
			End If
			Return result
		End Function
	End Class
End Namespace
