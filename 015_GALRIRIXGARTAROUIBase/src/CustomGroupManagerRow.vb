' Paints a custom group header row: an expand or collapse icon, the group title, a subtitle, a
' coloured note and, while the mouse is over the group, optional info and done icons with
' captions. Hover is worked out at paint and click time by comparing the current mouse position,
' mapped to row coordinates, against stored layout rectangles. Mouse movement refreshes the grid's
' rectangles so those checks are repainted. A click raises ClickInfo or ClickDone when it lands on
' those areas and otherwise toggles the group's collapsed state.
Imports Xceed.Grid
Imports System.Drawing.Drawing2D
Imports GALRIRIX.GARTARO.Data
Partial Public Class CustomGroupManagerRow
    Inherits GroupManagerRow
    Public Event ClickInfo(ByVal header As CustomGroupManagerRow)
    Public Event ClickDone(ByVal header As CustomGroupManagerRow)

    ''' <summary>
    ''' Layout rectangles in row client coordinates; the same rectangles serve for drawing and for
    ''' mouse hit-testing.
    ''' </summary>
    Private rectIcon As Rectangle, rectTitle As Rectangle, rectSubtitle As Rectangle, rectIconInfo As Rectangle, rectTitleInfo As Rectangle, rectIconDone As Rectangle, rectTitleDone As Rectangle
    Private _ImgInfo As Image, _ImgInfoHover As Image, _ImgCollapse As Image, _ImgExpand As Image, _ImgDone As Image, _ImgDoneHover As Image
    Public Property Subtitle As String
    ''' <summary>A note after the subtitle, drawn in TitleNoteForeColor.</summary>
    Public Property TitleNote As String
    Public Property TitleNoteForeColor As Color = Color.Gray
    Private rectTitleNote As Rectangle
    Public Property TextInfo As String
    Public Property TextDone As String
    Public Property IsInfoVisible As Boolean
    Public Property IsDoneVisible As Boolean
    ''' <summary>
    ''' When False, no expand or collapse icon is painted and clicks outside the info and done areas
    ''' do nothing.
    ''' </summary>
    Public Property IsEnableGroupsCollapsed As Boolean = True

    Private ReadOnly Property ImgInfo() As Image
        Get
            If _ImgInfo Is Nothing Then _ImgInfo = IconList.GetImage("Info2.png")
            Return _ImgInfo
        End Get
    End Property
    Private ReadOnly Property ImgInfoHover() As Image
        Get
            If _ImgInfoHover Is Nothing Then _ImgInfoHover = IconList.GetImage("InfoHover2.png")
            Return _ImgInfoHover
        End Get
    End Property

    Private ReadOnly Property ImgCollapse() As Image
        Get
            If _ImgCollapse Is Nothing Then _ImgCollapse = IconList.GetImage("group_collapse.png")
            Return _ImgCollapse
        End Get
    End Property
    Private ReadOnly Property ImgExpand() As Image
        Get
            If _ImgExpand Is Nothing Then _ImgExpand = IconList.GetImage("group_expand.png")
            Return _ImgExpand
        End Get
    End Property

    Private ReadOnly Property ImgDone() As Image
        Get
            If _ImgDone Is Nothing Then _ImgDone = IconList.GetImage("Done.png")
            Return _ImgDone
        End Get
    End Property
    Private ReadOnly Property ImgDoneHover() As Image
        Get
            If _ImgDoneHover Is Nothing Then _ImgDoneHover = IconList.GetImage("DoneHover.png")
            Return _ImgDoneHover
        End Get
    End Property

    ''' <summary>
    ''' Selects the grid's data rows that belong to this header's group, but none while that group
    ''' is collapsed.
    ''' </summary>
    Private Function GetRows() As List(Of DataRow)
        Return Me.ParentGrid.DataRows.Cast(Of DataRow).Where(Function(row) ((Me.ParentGroup.Equals(row.ParentGroup)) AndAlso (Not row.ParentGroup.Collapsed) AndAlso row.Visible)).ToList ' a Visible az collapse miatt
    End Function

    ''' <summary>
    ''' Height of the header plus its group's visible data rows plus its footer rows. Example:
    ''' header 24, three rows of 20 and one 18 px footer give 102; once collapsed, only 24 + 18 =
    ''' 42.
    ''' </summary>
    Private Function GetHeightCollapsed() As Integer
        Dim RowHeight As Integer = 0
        For Each row In GetRows()
            RowHeight += row.Height
        Next
        Dim FooterHeigth As Integer = 0
        For Each row As Xceed.Grid.Row In Me.ParentGroup.FooterRows
            FooterHeigth += row.Height
        Next
        Return Me.Height + RowHeight + FooterHeigth
    End Function

#Region "Hover szamitas"

    ''' <summary>
    ''' True while the mouse is anywhere from the top of this header down to the end of its group,
    ''' not just over the header itself.
    ''' </summary>
    Private ReadOnly Property IsHover() As Boolean
        Get
            Dim rect As Rectangle = Me.ClientRectangle
            rect.Height = GetHeightCollapsed()
            Return rect.Contains(Me.PointToClient(Control.MousePosition))
        End Get
    End Property

    Private ReadOnly Property IsInfoHover() As Boolean
        Get
            Return rectIconInfo.Contains(Me.PointToClient(Control.MousePosition))
        End Get
    End Property
    Private ReadOnly Property IsDoneHover() As Boolean
        Get
            Return rectIconDone.Contains(Me.PointToClient(Control.MousePosition))
        End Get
    End Property
    Private ReadOnly Property IsTitleInfoHover() As Boolean
        Get
            Return rectTitleInfo.Contains(Me.PointToClient(Control.MousePosition))
        End Get
    End Property
    Private ReadOnly Property IsTitleDoneHover() As Boolean
        Get
            Return rectTitleDone.Contains(Me.PointToClient(Control.MousePosition))
        End Get
    End Property

    Public Sub New()
        MyBase.new()
    End Sub

    Public Sub New(ByVal template As CustomGroupManagerRow)
        MyBase.New(template)
    End Sub

    Protected Overrides Function CreateInstance() As Xceed.Grid.Row
        Return New CustomGroupManagerRow(Me)
    End Function

    ''' <summary>
    ''' Runs on every mouse move and leave, since the hover-dependent icons and captions read the
    ''' mouse position only while painting.
    ''' </summary>
    Public Sub Update() Handles MyBase.MouseMove, MyBase.MouseLeave
        If Me.ParentGrid IsNot Nothing Then Me.ParentGrid.UpdateRectangles()
    End Sub

    ''' <summary>
    ''' Drawing order matters: the base foreground goes first, so the icons and texts are drawn on
    ''' top of it, and the info and done items come last.
    ''' </summary>
    Protected Overrides Sub PaintForeground(ByVal e As Xceed.Grid.GridPaintEventArgs)
        Me.PaintForeground(e.Graphics, e.ClientRectangle)
        If IsEnableGroupsCollapsed Then Me.PaintForegroundIcon(e, rectIcon)
        Me.PaintForegroundTitle(e, rectTitle, Me.ParentGroup.Title)
        Me.PaintForegroundTitle(e, rectSubtitle, Me.Subtitle)
        Using brush As Brush = New SolidBrush(TitleNoteForeColor)
            Me.PaintForegroundTitle(e, rectTitleNote, Me.TitleNote, brush, Me.Font)
        End Using
        If IsInfoVisible Then Me.PaintForegroundIconInfo(e)
        If IsDoneVisible Then Me.PaintForegroundIconDone(e)
    End Sub

    ''' <summary>
    ''' Measured width plus 5 px of padding; null or empty text measures 0.
    ''' </summary>
    Private Function GetTextWidth(ByVal gr As Graphics, ByVal str As String) As Integer
        Dim textWidth As Integer = 0
        If Not String.IsNullOrEmpty(str) Then
            textWidth = CInt(gr.MeasureString(str, Me.Font).Width + 5)
        End If
        Return textWidth
    End Function

    Private Overloads Sub PaintForegroundTitle(ByVal e As Xceed.Grid.GridPaintEventArgs, ByVal rect As Rectangle, ByVal text As String)
        Using brush As Brush = New SolidBrush(Me.ForeColor)
            Me.PaintForegroundTitle(e, rect, text, brush, Me.Font)
        End Using
    End Sub
    ''' <summary>
    ''' Null or empty text draws nothing, so unset Subtitle, TitleNote, TextInfo or TextDone leave
    ''' their areas blank.
    ''' </summary>
    Private Overloads Sub PaintForegroundTitle(ByVal e As Xceed.Grid.GridPaintEventArgs, ByVal rect As Rectangle, ByVal text As String, ByVal color As Brush, ByVal font As Font)
        If Not String.IsNullOrEmpty(text) Then
            Using sf As StringFormat = Me.GetStringFormatToPaint()
                e.Graphics.DrawString(text, font, color, rect, sf)
            End Using
        End If
    End Sub

    Private Overloads Sub PaintForegroundIcon(ByVal e As Xceed.Grid.GridPaintEventArgs, ByVal rect As Rectangle)
        ' IIf evaluates both arguments, so the first paint loads both the collapse and the expand
        ' image.
        Dim img As Image = CType(IIf(Me.ParentGroup.Collapsed, ImgCollapse, ImgExpand), Image)
        e.Graphics.DrawImage(img, rect)
    End Sub

    Private Overloads Sub PaintForegroundIconInfo(ByVal e As Xceed.Grid.GridPaintEventArgs)
        ' The info icon and caption appear only while the mouse is over the group, and turn to the
        ' hover image and black text when over the icon or its caption.
        If IsHover Then

            Dim img As Image = CType(IIf(IsInfoHover OrElse IsTitleInfoHover, ImgInfoHover, ImgInfo), Image)
            Dim brush As Brush = CType(IIf(IsInfoHover OrElse IsTitleInfoHover, Brushes.Black, Brushes.Gray), Brush)

            e.Graphics.DrawImage(img, rectIconInfo)
            Using titleFont As New Font(Me.Font, FontStyle.Regular)
                Me.PaintForegroundTitle(e, rectTitleInfo, Me.TextInfo, brush, titleFont)
            End Using
        End If
    End Sub
    ''' <summary>
    ''' Same hover rules as the info item, applied to the done icon, caption and images.
    ''' </summary>
    Private Overloads Sub PaintForegroundIconDone(ByVal e As Xceed.Grid.GridPaintEventArgs)
        If IsHover Then
            Dim img As Image = CType(IIf(IsDoneHover OrElse IsTitleDoneHover, ImgDoneHover, ImgDone), Image)
            Dim brush As Brush = CType(IIf(IsDoneHover OrElse IsTitleDoneHover, Brushes.Black, Brushes.Gray), Brush)

            e.Graphics.DrawImage(img, rectIconDone)
            Using titleFont As New Font(Me.Font, FontStyle.Regular)
                Me.PaintForegroundTitle(e, rectTitleDone, Me.TextDone, brush, titleFont)
            End Using
        End If
    End Sub
#End Region

    ''' <summary>
    ''' The info area is checked before the done area, so where the two overlap a click raises only
    ''' ClickInfo.
    ''' </summary>
    Protected Overrides Sub OnClick(ByVal e As System.EventArgs)
        If IsInfoHover OrElse IsTitleInfoHover Then
            RaiseEvent ClickInfo(Me)
        ElseIf IsDoneHover OrElse IsTitleDoneHover Then
            RaiseEvent ClickDone(Me)
        Else
            ' A click anywhere else on the row toggles the group, but only when collapsing is
            ' enabled.
            If IsEnableGroupsCollapsed Then Me.ParentGroup.Collapsed = Not Me.ParentGroup.Collapsed
        End If
    End Sub

End Class
