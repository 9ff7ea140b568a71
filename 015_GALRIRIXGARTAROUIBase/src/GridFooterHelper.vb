' Remembers a group footer row by position, not by reference: the keys of its enclosing groups,
' outermost first, and its index among its group's footer rows. FindRow uses these to locate the
' matching footer among a grid's current groups.
Imports Xceed.Grid
Imports System.Linq
Public Class GridFooterHelper
    Inherits GridObjectHelper
    Private _groupKeys As List(Of Object)
    Private _footerIndex As Integer

    Public Shared Function Create(row As ValueRow) As GridFooterHelper
        If (Not TypeOf row.ParentGroup Is Xceed.Grid.Group) Then
            Return Nothing
        End If

        Return New GridFooterHelper(row)
    End Function

    Public Sub New(row As ValueRow)
        _groupKeys = New List(Of Object)()
        Dim gr As Xceed.Grid.Group = DirectCast(row.ParentGroup, Xceed.Grid.Group)
        _footerIndex = gr.FooterRows.IndexOf(row)
        FillListParents(gr, _groupKeys)
        ' Keys are collected innermost first, so reversing puts the outermost group first, which
        ' is the order FindRow descends in.
        _groupKeys.Reverse()

    End Sub

    Public Overrides Function FindRow(grid As GridControl) As Row
        Dim groups As IList(Of Group) = grid.Groups.Cast(Of Xceed.Grid.Group)().ToList()
        Dim g As Xceed.Grid.Group = Nothing
        For Each key As Object In _groupKeys

            g = FindGroup(groups, key)
            If (g Is Nothing) Then
                Exit For
            End If
            groups = g.Groups.Cast(Of Xceed.Grid.Group)().ToList()

        Next

        ' For example, index 2 needs at least three footer rows.
        If (g IsNot Nothing) AndAlso (g.FooterRows.Count > _footerIndex) Then
            Return g.FooterRows(_footerIndex)
        End If
        Return Nothing
    End Function

End Class
