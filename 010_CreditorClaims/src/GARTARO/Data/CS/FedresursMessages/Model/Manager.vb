Namespace GARTARO.Data.CS.FedresursMessages.Model
    ''' <summary>The arbitration manager as a bankruptcy-register message names him (PropsBridge.GetModelManager).</summary>
    Public Class Manager
        Public Property FullName As String
        Public Property Inn As String
        Public Property Snils As String
        Public Property Role As String
        Public Property PostAddress As String
    End Class
End Namespace
