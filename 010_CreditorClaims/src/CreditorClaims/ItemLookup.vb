Namespace CreditorClaims
''' <summary>An item of a parsed JSON list together with its fields (a dictionary), as the readers of such lists pair them.</summary>
Public Class ItemLookup(Of TItem, TDictionary)
    Public ReadOnly item As TItem
    Public ReadOnly itemDictionary As TDictionary

    Public Sub New(ByVal item As TItem, ByVal itemDictionary As TDictionary)
        Me.item = item
        Me.itemDictionary = itemDictionary
    End Sub
End Class
End Namespace
