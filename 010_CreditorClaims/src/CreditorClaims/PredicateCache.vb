Imports GALRIRIX.GARTARO.Data

Namespace CreditorClaims
''' <summary>The row tests the documents filter their lists with, in one shared instance.</summary>
Public NotInheritable Class PredicateCache
    Public Shared ReadOnly Instance As New PredicateCache()

    Private Sub New()
    End Sub

    ''' <summary>An item the inventory still lists: neither excluded from the estate nor cancelled.</summary>
    Public Function IsAvailableItem(ByVal item As ItemListDS.ItemListRow) As Boolean
        Return Not DBCommon.BoolDBValue(item, "item_exclude", False) AndAlso Not DBCommon.BoolDBValue(item, "is_canceled", False)
    End Function
End Class
End Namespace
