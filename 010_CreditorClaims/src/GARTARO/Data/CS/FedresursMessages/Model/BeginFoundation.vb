Namespace GARTARO.Data.CS.FedresursMessages.Model
    ''' <summary>The stage "start of the proceedings": by definition or decision, its dates.</summary>
    Public Class BeginFoundation
        Public Property IsDefinition As Boolean
        Public Property DocDate As String
        Public Property ResoluteDate As String
    End Class
End Namespace
