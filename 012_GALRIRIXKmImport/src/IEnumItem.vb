''' <summary>
''' Contract requiring implementers to expose three read-only string values.
''' </summary>
Public Interface IEnumItem
    ReadOnly Property Identifier() As String
    ReadOnly Property Present() As String
    ReadOnly Property Description() As String
End Interface
