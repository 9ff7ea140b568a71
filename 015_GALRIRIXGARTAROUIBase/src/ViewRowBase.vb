Imports Xceed.Grid

''' <summary>
''' Base text painter for grid cells; derived viewers override Paint to add images or margins.
''' </summary>
Public Class ViewRowBase
    Implements ICellViewer

    ''' <summary>
    ''' Checks display position, not the column's place in the collection.
    ''' </summary>
    Protected Function IsFirst(ByVal cell As Cell) As Boolean
        Return (cell.ParentColumn.VisibleIndex = 0)
    End Function

    ''' <summary>
    ''' Reports a 1 px fitted size so this viewer never makes auto sizing grow the cell.
    ''' </summary>
    Public Function GetFittedHeight(ByVal cell As Xceed.Grid.Cell, ByVal mode As Xceed.Grid.AutoHeightMode) As Integer Implements Xceed.Grid.ICellViewer.GetFittedHeight
        Return (1)
    End Function

    Public Function GetFittedWidth(ByVal cell As Xceed.Grid.Cell) As Integer Implements Xceed.Grid.ICellViewer.GetFittedWidth
        Return (1)
    End Function

    ''' <summary>
    ''' Always reports the cell as painted, so the grid draws no default value over it.
    ''' </summary>
    Public Overridable Function PaintCellValue(ByVal e As Xceed.Grid.GridPaintEventArgs, ByVal cell As Xceed.Grid.Cell) As Boolean Implements Xceed.Grid.ICellViewer.PaintCellValue
        Paint(e, cell)
        Return True
    End Function

    Protected Overridable Sub Paint(ByVal e As Xceed.Grid.GridPaintEventArgs, ByVal cell As Xceed.Grid.Cell)
        ' Only the first visible column gets a 3 px indent.
        Dim Margin As Integer = CInt(IIf(IsFirst(cell), 3, 0))
        PaintString(e, cell, Margin)
    End Sub

    ''' <summary>
    ''' Paints the given text in place of the cell's value, indented as Paint indents.
    ''' </summary>
    Protected Sub Paint(ByVal e As Xceed.Grid.GridPaintEventArgs, ByVal cell As Xceed.Grid.Cell, ByVal text As String)
        PaintString(e, cell, CInt(IIf(IsFirst(cell), 3, 0)), HorizontalAlignment.Left, 0, False, text)
    End Sub

    ''' <summary>
    ''' right_margin narrows the text box from the right, bold draws the text in bold and a non-empty
    ''' text is painted in place of the cell's value.
    ''' </summary>
    Protected Sub PaintString(ByVal e As GridPaintEventArgs, ByVal cell As Cell, ByVal left_margin As Integer, Optional ByVal alignment As Xceed.Grid.HorizontalAlignment = HorizontalAlignment.Left, Optional ByVal right_margin As Integer = 0, Optional ByVal bold As Boolean = False, Optional ByVal text As String = "")
        ' A null value paints nothing, unless a text is given.
        If (cell.Value Is Nothing AndAlso text = "") Then Exit Sub
        Dim sText As String = Convert.ToString(cell.Value)
        If (TypeOf (cell.Value) Is DateTime) Then sText = CDate(cell.Value).ToString(cell.FormatSpecifier)

        If (TypeOf (cell.Value) Is DateTime) Then sText = CDate(cell.Value).ToString(cell.FormatSpecifier)
        ' Dates and decimals use the cell's format specifier; every other type uses ToString.
        If (TypeOf (cell.Value) Is Decimal) Then sText = CDec(cell.Value).ToString(cell.FormatSpecifier)
        If text <> "" Then sText = text
        Dim font As Font = If(bold, New Font(cell.Font, FontStyle.Bold), cell.Font)

        Dim sz = e.Graphics.MeasureString(sText, font)
        ' The text box is centred vertically: text 14 px high in a 20 px cell starts at y = 3. Its
        ' width shrinks by the left and right margins.
        Dim rect As New Rectangle(left_margin, CInt((e.ClientRectangle.Height - CLng(sz.Height)) \ 2), e.ClientRectangle.Width - left_margin - right_margin, CInt(sz.Height))
        Dim row = cell.ParentRow

        Using brush As Brush = New SolidBrush(cell.ForeColor)
            Using sf As StringFormat = row.GetStringFormatToPaint()

                If Not IsNothing(alignment) Then
                    ' Left alignment keeps the row's own string format.
                    Select Case alignment
                        Case HorizontalAlignment.Center
                            sf.Alignment = StringAlignment.Center
                        Case HorizontalAlignment.Right
                            sf.Alignment = StringAlignment.Far
                    End Select
                End If

                e.Graphics.DrawString(sText, font, brush, rect, sf)
            End Using
        End Using
    End Sub

End Class
