' Assigns cell viewers for the lookup grid so that the analytics image column draws a small green
' dot on every row whose id cell holds a non-empty value. Every other non-Boolean column gets the
' plain row viewer.
Imports System.Windows.Forms
Imports Xceed.Grid.Editors
Imports Xceed.Grid
Imports GALRIRIX.Common.USettings
Imports GALRIRIX.Common.UI.Base
Imports GALRIRIX.GARTARO.UIBase.Lookup.LookupAnalyticsAPI

Namespace Lookup

	Public Class LookupXceedControl : Inherits BaseXceedListControl

		Protected Overrides Sub SetCellViewers()
			For Each gridColumn As Column In Me.Grid.Columns
				' Boolean columns are skipped here. The image-column check runs next, so it
				' replaces the ViewRowBase just assigned to that column.
				If gridColumn.DataType IsNot GetType(Boolean) Then gridColumn.CellViewer = New ViewRowBase
				If gridColumn.FieldName = LookupAnalyticsColumnInfo.analytics_image Then
					gridColumn.CellViewer = New ImageColumnViewer
				End If
			Next
			MyBase.SetCellViewers()
		End Sub

	End Class

	''' <summary>
	''' Отрисовка изображения
	''' </summary>
	Public Class ImageColumnViewer : Inherits ViewRowBase
		''' <summary>
		''' Отрисовка ячейки
		''' </summary>
		Public Overrides Function PaintCellValue(ByVal e As GridPaintEventArgs, ByVal cell As Cell) As Boolean
			If cell.AccessibleName = LookupAnalyticsColumnInfo.analytics_image Then
				If Not IsDBNull(cell.ParentRow.Cells(LookupAnalyticsColumnInfo.id).Value) AndAlso Not String.IsNullOrEmpty(cell.ParentRow.Cells(LookupAnalyticsColumnInfo.id).Value) Then
					e.Graphics.PixelOffsetMode = Drawing.Drawing2D.PixelOffsetMode.HighQuality
					' The 5x5 dot sits at two thirds of the column width and two fifths of the row
					' height. For a 60-pixel column and a 20-pixel row, it is drawn at (40, 8).
					e.Graphics.FillEllipse(Drawing.Brushes.LimeGreen, CInt(cell.ParentColumn.Width / 1.5), CInt(cell.ParentRow.Height / 2.5), 5, 5)
				End If
			End If
			Return True
		End Function

	End Class

End Namespace
