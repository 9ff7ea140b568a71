' Remembers a group header by the keys of its group and all enclosing groups, outermost first.
' FindRow follows those keys down through a grid's groups and returns the first header row of the
' matched group.
Imports Xceed.Grid
Imports System.Linq
Public Class GridGroupHelper
    Inherits GridObjectHelper
    Private _groupKeys As List(Of Object)

    Public Shared Function Create(row As GroupManagerRow) As GridGroupHelper
        If row Is Nothing OrElse row.ParentGroup Is Nothing Then
            Return Nothing
        End If
        If Not (TypeOf row.ParentGroup Is Xceed.Grid.Group) Then
            Return Nothing
        End If

        Return New GridGroupHelper(row)

    End Function

    Public Sub New(row As GroupManagerRow)
        MyBase.New()
        _groupKeys = New List(Of Object)()
        FillListParents(DirectCast(row.ParentGroup, Xceed.Grid.Group), _groupKeys)
        _groupKeys.Reverse()

    End Sub

    Public Overrides Function FindRow(grid As Xceed.Grid.GridControl) As Row
        Dim groups As IList(Of Group) = grid.Groups.Cast(Of Xceed.Grid.Group)().ToList()
        Dim g As Xceed.Grid.Group = Nothing
        For Each key As Object In _groupKeys

            g = FindGroup(groups, key)
            ' A missing key at any level ends the walk with g as Nothing, so the result is Nothing
            ' rather than a header from a shallower group.
            If (g Is Nothing) Then
                Exit For
            End If
            groups = g.Groups.Cast(Of Xceed.Grid.Group)().ToList()

        Next

        If (g IsNot Nothing) AndAlso (g.HeaderRows.Count > 0) Then
            Return g.HeaderRows(0)
        End If
        Return Nothing
    End Function

End Class
