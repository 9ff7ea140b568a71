' Base for helpers that capture enough about a grid row to find the equivalent row again in a
' grid. Init picks the helper by the row's runtime type (data row, group manager row or value row)
' and returns Nothing for other input. The protected members let subclasses record a path of group
' keys and follow it.
Imports Xceed.Grid
Imports System.Linq

Public MustInherit Class GridObjectHelper
    Protected Sub New()

    End Sub
    Public Overridable Function FindRow(grid As Xceed.Grid.GridControl) As Row
        Return Nothing

    End Function

    Public Shared Function Init(row As Xceed.Grid.Row, id_column_name As String) As GridObjectHelper
        If row Is Nothing OrElse String.IsNullOrEmpty(id_column_name) Then
            Return Nothing
        End If
        If TypeOf row Is Xceed.Grid.DataRow Then
            Return New GridRowHelper(DirectCast(row, Xceed.Grid.DataRow), id_column_name)
        End If
        If TypeOf row Is Xceed.Grid.GroupManagerRow Then
            Return GridGroupHelper.Create(DirectCast(row, Xceed.Grid.GroupManagerRow))
        End If
        If TypeOf row Is Xceed.Grid.ValueRow Then
            Return GridFooterHelper.Create(DirectCast(row, Xceed.Grid.ValueRow))
        End If
        Return Nothing

    End Function

    ''' <summary>
    ''' Recurses outward, so a row in group B nested in group A yields [B, A].
    ''' </summary>
    Protected Sub FillListParents(group As Xceed.Grid.Group, list As List(Of Object))
        list.Add(group.Key)
        Dim parent = GetParent(group)
        If (parent IsNot Nothing) Then
            FillListParents(parent, list)
        End If
    End Sub

    Protected Function GetParent(group As Xceed.Grid.Group) As Xceed.Grid.Group
        If (TypeOf group.ParentGroup Is Xceed.Grid.Group) Then
            Return DirectCast(group.ParentGroup, Xceed.Grid.Group)
        End If
        Return Nothing
    End Function

    Protected Function FindGroup(groups As IList(Of Group), key As Object) As Xceed.Grid.Group
        ' Matches by Equals on the stored key and returns the first match, or Nothing.
        Return groups.FirstOrDefault(Function(gr) key.Equals(gr.Key))
    End Function

End Class
