Namespace GARTARO.Data.CS.FedresursMessages.Model
    ''' <summary>The stage "appointment of the manager": as at the start or separately, its dates.</summary>
    Public Class AssignFoundation
        Public Property AsBeginFoundation As Boolean
        Public Property DocDate As String
        Public Property ResoluteDate As String
    End Class
End Namespace
