' Sorts ListView items by the text of one column, compared without regard to case. Set SortColumn
' and Order before sorting. With Order set to None, every pair compares as equal, so the sort
' imposes no order.
Namespace CreditorClaims
Public Class ListViewColumnSorter
    Implements IComparer

    Private columnToSort As Integer = 0
    Private orderOfSort As SortOrder = SortOrder.None
    Private objectCompare As New CaseInsensitiveComparer

    ''' <summary>
    ''' Column 0 is the item's own text. Ascending returns the comparer's result and Descending
    ''' negates it, so "apple" against "Banana" is negative ascending and positive descending. A
    ''' column index beyond an item's sub-items throws.
    ''' </summary>
    Private Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare

        Dim info1 As ListViewItem = DirectCast(x, ListViewItem)
        Dim info2 As ListViewItem = DirectCast(y, ListViewItem)
        Dim compareResult As Integer = objectCompare.Compare(info1.SubItems.Item(columnToSort).Text, info2.SubItems.Item(columnToSort).Text)

        If orderOfSort = SortOrder.Ascending Then
            Return compareResult
        ElseIf orderOfSort = SortOrder.Descending Then
            Return -compareResult
        Else
            Return 0
        End If
    End Function

    Public Property SortColumn() As Integer
        Set(ByVal Value As Integer)
            columnToSort = Value
        End Set
        Get
            Return columnToSort
        End Get
    End Property

    Public Property Order() As SortOrder
        Set(ByVal Value As SortOrder)
            orderOfSort = Value
        End Set
        Get
            Return orderOfSort
        End Get
    End Property

End Class
End Namespace
