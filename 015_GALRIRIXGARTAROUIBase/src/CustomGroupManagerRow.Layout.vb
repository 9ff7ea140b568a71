Partial Public Class CustomGroupManagerRow

    ''' <summary>
    ''' Lays out the header from left to right: the collapse icon, the group title, Subtitle and TitleNote, then
    ''' the info and done actions (icon and text) when shown, each rectangle kept for painting and
    ''' hit-testing; a light line closes the header at the bottom.
    ''' </summary>
    Private Overloads Sub PaintForeground(ByVal gr As Graphics, ByVal rect As Rectangle)
        Const IconSize As Integer = 16
        Dim iconTop As Integer = rect.Y + (rect.Height - IconSize) \ 2
        Dim x As Integer = rect.X + 5
        rectIcon = Rectangle.Empty
        If IsEnableGroupsCollapsed Then
            rectIcon = New Rectangle(x, iconTop, IconSize, IconSize)
            x = rectIcon.Right + 5
        End If
        rectTitle = New Rectangle(x, rect.Y, GetTextWidth(gr, Me.ParentGroup.Title), rect.Height)
        rectSubtitle = New Rectangle(rectTitle.Right, rect.Y, GetTextWidth(gr, Me.Subtitle), rect.Height)
        rectTitleNote = New Rectangle(rectSubtitle.Right, rect.Y, GetTextWidth(gr, Me.TitleNote), rect.Height)
        x = rectTitleNote.Right + 10
        LayoutAction(gr, IsInfoVisible, Me.TextInfo, x, iconTop, rect, rectIconInfo, rectTitleInfo)
        LayoutAction(gr, IsDoneVisible, Me.TextDone, x, iconTop, rect, rectIconDone, rectTitleDone)
        gr.DrawLine(Pens.LightGray, rect.Left, rect.Bottom - 1, rect.Right, rect.Bottom - 1)
    End Sub

    ''' <summary>
    ''' An action not shown gets empty rectangles, so the mouse never hovers or clicks it.
    ''' </summary>
    Private Sub LayoutAction(ByVal gr As Graphics, ByVal visible As Boolean, ByVal text As String, ByRef x As Integer, ByVal iconTop As Integer, ByVal rect As Rectangle, ByRef rectIconAction As Rectangle, ByRef rectTitleAction As Rectangle)
        rectIconAction = Rectangle.Empty
        rectTitleAction = Rectangle.Empty
        If Not visible Then Return
        rectIconAction = New Rectangle(x, iconTop, 16, 16)
        rectTitleAction = New Rectangle(rectIconAction.Right + 3, rect.Y, GetTextWidth(gr, text), rect.Height)
        x = rectTitleAction.Right + 10
    End Sub

End Class
