Imports Xceed.Grid
Imports System.Drawing
Imports GALRIRIX.Common.UI.Helpers
Imports System.Windows.Forms
Imports Xceed.UI
Imports Xceed.Utils.Drawing
Imports Xceed.Utils.Collections

''' <summary>
''' Column header cell that draws its text with a sort icon beside it, and a light underline instead
''' of the theme background.
''' </summary>
Public Class MyColumnManagerCell
    Inherits ColumnManagerCell

#Region "Const"

    ''' <summary>
    ''' Extra left offset for the first visible column when the grid has groups; _leftPadding
    ''' applies otherwise. _padding is the gap between text and sort icon.
    ''' </summary>
    Private Const _centerPadding As Integer = 20

    Private Const _leftPadding As Integer = 3

    Private Const _padding As Integer = 2

#End Region

#Region "Constructors"

    Public Sub New(ByVal parentColumn As Column)

        MyBase.New(parentColumn)

    End Sub ' New

    Public Sub New(ByVal template As MyColumnManagerCell)

        MyBase.New(template)

    End Sub ' New

#End Region

#Region "Поля"

    Protected _img_asc As Image

    Protected _img_desc As Image

#End Region

#Region "Свойства"

    ''' <summary>
    ''' Проверка на то, что событие группировки.
    ''' </summary>
    Protected ReadOnly Property IsGrouping As Boolean
        Get

            ' Any group in the parent grid counts, not only a group on this column.
            Return Me.ParentGrid.Groups.Count > 0

        End Get
    End Property

    Protected ReadOnly Property IsFirst As Boolean
        Get
            ' Uses VisibleIndex, so hidden columns before this one do not matter.
            Return ParentColumn.VisibleIndex = 0
        End Get
    End Property

    Protected ReadOnly Property ImgAsc As Image
        Get

            If _img_asc Is Nothing Then

                ' Loaded once per cell instance on first use and then kept.
                _img_asc = IconList.GetImage("SortingAsc.png")

            End If

            Return _img_asc

        End Get
    End Property

    Protected ReadOnly Property ImgDesc As Image
        Get

            If _img_desc Is Nothing Then

                _img_desc = IconList.GetImage("SortingDesc.png")

            End If

            Return _img_desc

        End Get
    End Property


#End Region

#Region "Отрисовка фона"


    ''' <summary>
    '''   Paints the background of the cell.
    ''' </summary>
    '''  
    ''' <remarks>
    ''' You must paint every pixel of the cell's bounds, or else the cell will not look
    '''   great because of screen artifacts. The default implementation of this method uses 
    ''' the current theme to paint the background. If you want to use that behavior, just 
    ''' call the <B>MyBase.PaintBackground</B> method in your implementation of this 
    ''' method. <p> In your implementation of the <B>PaintBackground</B> method, you have
    '''   to compute the rectangle in which you can paint. The rectangle available in the 
    ''' <B>DisplayRectangle</B> property of the <I>e</I> parameter includes the margins of
    '''   the cell. If you want the background to be painted in the margins (i.e. hopefully
    '''   always), just use this rectangle. Otherwise, compute a rectangle out of the 
    ''' <B>DisplayRectangle</B> property and use it. </p>
    ''' </remarks>
    Protected Overrides Sub PaintBackground(ByVal e As GridPaintEventArgs)

        ' MouseState Up is treated like Down, so the pressed look is allowed in both.
        Dim downButton As Boolean = MouseState = ColumnManagerCellMouseState.Down OrElse MouseState = ColumnManagerCellMouseState.Up

        Dim [state] As ColumnHeaderUIState = GetColumnHeaderUIState(e.Printing, RectangleToScreen(e.ClientRectangle), ParentColumn, [Alignment], HotTracking, downButton)


        Dim rectangle As Rectangle = e.DisplayRectangle

        Dim rectText As Rectangle
        Dim rectImg As Rectangle
        Me.Theme.CalculateColumnHeaderRectangles(rectangle, [state], GridControl.RightToLeft = System.Windows.Forms.RightToLeft.Yes, 8, rectText, rectImg)

        ' MyBase.PaintBackground is not called, so the theme background is never drawn; only the
        ' underline is.
        PaintLineBackground(e.Graphics, rectangle)


    End Sub 'PaintBackground

#End Region

#Region "PaintForeground"

    ''' <summary>
    ''' Paints the foreground of the cell.
    ''' </summary>
    ''' <remarks>
    ''' In your implementation of the <B>PaintCellForeground</B>, you have to compute the 
    ''' rectangle in which you can paint. The rectangle available in the <B>DisplayRectangle</B> 
    ''' property of the <I>e</I> parameter includes the margins of the cell. If you want 
    ''' the background to be painted allong the margins (i.e. hopefully always), just use 
    ''' this rectangle. Otherwise, compute a rectangle out of the <B>DisplayRectangle</B>
    ''' property and use it.
    ''' </remarks>
    Protected Overrides Sub PaintForeground(ByVal e As Xceed.Grid.GridPaintEventArgs)

        ' Do not paint the foreground, if the CurrentEditor is active, inplace. 
        Dim currentEditor As ICellEditor = Me.CurrentEditor

        If ((Not (currentEditor) Is Nothing) AndAlso currentEditor.InPlace) Then
            Return
        End If

        ' Let the CellViewerControl a chance to paint the foreground of the cell, if it wants 
        ' to. 
        Dim view As ICellViewer = Me.CellViewer

        If ((Not (view) Is Nothing) AndAlso view.PaintCellValue(e, Me)) Then
            Return
        End If

        ' Draw the text. 
        Dim textToPaint As String = Me.GetTextToPaint()

        ' An empty header draws nothing, not even the sort icon of a sorted column.
        If (textToPaint.Length <> 0) Then


            Dim downButton As Boolean = MouseState = ColumnManagerCellMouseState.Down OrElse MouseState = ColumnManagerCellMouseState.Up

            Dim [state] As ColumnHeaderUIState = GetColumnHeaderUIState(e.Printing, RectangleToScreen(e.ClientRectangle), ParentColumn, [Alignment], HotTracking, downButton)


            Dim rectText As Rectangle
            Dim rectImg As Rectangle
            Theme.CalculateColumnHeaderRectangles(e.DisplayRectangle, [state], GridControl.RightToLeft = System.Windows.Forms.RightToLeft.Yes, 8, rectText, rectImg)

            If IsFirst Then

                ' Example: with groups the text starts 20 pixels further right, otherwise 3.
                rectText.X += CInt(IIf(IsGrouping, _centerPadding, _leftPadding))

            End If

            If Alignment <> ContentAlignment.TopLeft AndAlso Alignment <> ContentAlignment.MiddleLeft AndAlso Alignment <> ContentAlignment.BottomLeft Then

                ' For centre and right alignment the text moves left by the icon width plus 2, to
                ' leave room for the icon on its right. A 16-pixel icon moves it 18 pixels.
                rectText.X -= (ImgAsc.Width + _padding)

            End If

            PaintText(e, rectText)

            ' The icon position is taken from the already shifted text rectangle.
            Dim point As Point = GetImgPoint(e, rectText, rectImg)

            PaintImgSort(e.Graphics, [state], point)


        End If

    End Sub 'PaintForeground

    Protected Function GetImgPoint(ByVal e As GridPaintEventArgs, ByVal rect_text As Rectangle, ByVal rect As Rectangle) As Point
        Dim x As Integer

        Dim textSize As SizeF = e.Graphics.MeasureString(GetTextToPaint(), Font)

        ' The measured width is capped at the image rectangle's X minus the icon width.
        Dim textWidth As Integer = CInt(Math.Min(textSize.Width, rect.X - ImgAsc.Width))

        ' The icon bottom sits 8 pixels above the bottom of the text rectangle. Example: Y 0,
        ' height 30 and a 16-pixel icon give y 6.
        Dim y As Integer = rect_text.Y + rect_text.Height - ImgAsc.Height - 8

        Select Case Alignment

            Case ContentAlignment.BottomLeft, ContentAlignment.MiddleLeft, ContentAlignment.TopLeft

                x = rect_text.X + textWidth + _padding

            Case ContentAlignment.BottomRight, ContentAlignment.MiddleRight, ContentAlignment.TopRight

                x = rect_text.X + rect_text.Width + _padding

            Case ContentAlignment.BottomCenter, ContentAlignment.MiddleCenter, ContentAlignment.TopCenter

                ' The icon follows the right end of the centred text. Example: X 0, width 100 and
                ' text 40 wide give 70 + 2 = 72.
                x = CInt(rect_text.X + (rect_text.Width + textWidth) / 2 + _padding)

        End Select

        Return New Point(x, y)
    End Function

    Protected Sub PaintLineBackground(ByVal graphics As System.Drawing.Graphics, _
                                      ByVal rectangle As System.Drawing.Rectangle)

        Dim penColor As Color = Color.FromArgb(229, 229, 229)

        ' The line runs along the last pixel row, from the left edge to the last pixel column.
        Dim x1 As New Point(rectangle.X, (rectangle.Y + (rectangle.Height - 1)))

        Dim x2 As Point
        x2 = New Point(((rectangle.X + rectangle.Width) - 1), ((rectangle.Y + rectangle.Height) - 1))

        If IsFirst Then

            ' For the first column the line starts 4 pixels past the text offset: 24 with groups,
            ' 7 otherwise.
            x1.X += CInt(IIf(IsGrouping, _centerPadding, _leftPadding)) + 4

        End If

        Using pen As New Pen(penColor)

            graphics.DrawLine(pen, x1, x2)

        End Using

    End Sub 'PaintLineBackground

    ''' <summary>
    '''   Paint the sort indicator on the Column header. </summary>
    ''' <param name="uiState">
    '''   A ColumnHeaderUIState that is used to get column status information like it's
    '''   sorted status.</param>
    ''' <param name="graphics">
    '''   The Graphics object to use when painting.</param>
    ''' <param name="point">
    '''   The point at which to draw.</param>
    Protected Sub PaintImgSort(ByVal graphics As System.Drawing.Graphics, ByVal uiState As Xceed.UI.ColumnHeaderUIState, ByVal point As Point)

        ' GetColumnHeaderUIState sets at most one sort flag, so only one icon is drawn.
        If uiState.IsSortDescending Then

            ' The descending icon is drawn 1 pixel lower than the ascending one.
            graphics.DrawImage(ImgDesc, _
                               New Rectangle(point.X, _
                                             point.Y + 1, _
                                             ImgDesc.Width, _
                                             ImgDesc.Height))

        End If

        If uiState.IsSortAscending Then

            graphics.DrawImage(ImgAsc, _
                               New Rectangle(point.X, _
                                             point.Y, _
                                             ImgAsc.Width, _
                                             ImgAsc.Height))

        End If

    End Sub 'PaintImgSort

    Protected Sub PaintText(ByVal e As GridPaintEventArgs, ByVal r_text As Rectangle)

        Dim text As String = GetTextToPaint()

        Dim foreColor As Color = Me.GetForeColorToPaint()

        ' Brush and format are disposed after each call.
        Using textBrush As Brush = New SolidBrush(foreColor)

            Using format As StringFormat = Me.GetStringFormatToPaint()

                e.Graphics.DrawString(text, Font, textBrush, r_text, format)

            End Using

        End Using

    End Sub 'PaintText

#End Region

#Region "Статические функции для замены ColumnHeaderUIState"

    ''' <summary>
    '''   Obtains the UI state of a column header item based on the specified parameters. 
    ''' </summary>
    ''' <param name="printing">
    '''   Indicates whether printing is involved.</param>
    ''' <param name="bounds">
    '''   The screen coordinates rectangle that contains the column header.</param>
    ''' <param name="parentColumn">
    '''   The column associated to the column header. If null, returns a ColumnHeaderUIState
    '''   with no state (None).</param>
    ''' <param name="hotTracking">
    '''   Indicates whether the current theme supports hot tracking or not.</param>
    ''' <param name="canBeDown">
    '''   Indicates whether the element can be in Down pressed state or not.</param>
    ''' <returns>
    '''   The current UI state of a column header item.</returns>
    Friend Shared Function GetColumnHeaderUIState(ByVal printing As Boolean, _
                                                  ByVal bounds As Rectangle, _
                                                  ByVal parentColumn As Xceed.Grid.Column, _
                                                  ByVal alignment As ContentAlignment, _
                                                  ByVal hotTracking As Boolean, _
                                                  ByVal canBeDown As Boolean) As Xceed.UI.ColumnHeaderUIState

        ' The state is built as a bit set of ColumnHeaderUIState flags.
        Dim state As Integer = 0

        If parentColumn IsNot Nothing Then

            ' Index, not VisibleIndex, plus one is compared with Columns.Count, and that count
            ' includes hidden columns.
            Dim columnHeaderIndex As Integer = parentColumn.Index + 1

            Dim grid As Xceed.Grid.DetailGrid = parentColumn.ParentGrid


            If columnHeaderIndex = 1 Then


                ' A single column is Alone rather than First.
                If grid.Columns.Count = 1 Then

                    state = state Or Xceed.UI.ColumnHeaderUIState.Alone

                Else

                    state = state Or Xceed.UI.ColumnHeaderUIState.First

                End If


            ElseIf columnHeaderIndex = grid.Columns.Count Then

                state = state Or Xceed.UI.ColumnHeaderUIState.Last


            ElseIf (parentColumn.Index + 1) >= grid.Columns.Count Then

                state = state Or Xceed.UI.ColumnHeaderUIState.Alone

            End If


            Select Case parentColumn.SortDirection

                Case Xceed.Grid.SortDirection.Ascending

                    state = state Or Xceed.UI.ColumnHeaderUIState.SortAscending

                Case Xceed.Grid.SortDirection.Descending

                    state = state Or Xceed.UI.ColumnHeaderUIState.SortDescending

            End Select


            ' Text side flags are set only when the column is sorted. Right alignments give
            ' TextRight, all others TextLeft.
            If parentColumn.SortDirection <> Xceed.Grid.SortDirection.None Then


                If alignment = ContentAlignment.BottomRight OrElse alignment = ContentAlignment.MiddleRight OrElse alignment = ContentAlignment.TopRight Then

                    state = state Or Xceed.UI.ColumnHeaderUIState.TextRight

                Else

                    state = state Or Xceed.UI.ColumnHeaderUIState.TextLeft

                End If

            End If


        End If


        ' When printing, no Down or Hot flag is added.
        If Not printing Then

            If (Control.MouseButtons = MouseButtons.Left) AndAlso canBeDown Then

                ' The Down state must override the Hot state.
                state = state Or Xceed.UI.ColumnHeaderUIState.Down


            ElseIf (hotTracking AndAlso (Control.MouseButtons = MouseButtons.None) AndAlso bounds.Contains(Cursor.Position)) Then

                ' Hot needs hot tracking, no mouse button held, and the cursor inside the header.
                ' bounds must be in screen coordinates, like Cursor.Position. Down wins over Hot.
                state = state Or Xceed.UI.ColumnHeaderUIState.Hot

            End If

        End If

        ' With parentColumn Nothing, only Down or Hot can be set.
        Return New Xceed.UI.ColumnHeaderUIState(state)
    End Function

#End Region

End Class
