Namespace GARTARO.Data.CS.FedresursMessages.Model
    ''' <summary>The manager's and his organisation's data that the message form takes back from PropsBridge.OpenManagerProps (JSON).</summary>
    Public Class ManagerInfo(Of TManager, TManagerSRO)
        Public Sub New(ByVal manager As TManager, ByVal managerSRO As TManagerSRO)
            Me.Manager = manager
            Me.ManagerSRO = managerSRO
        End Sub

        Public Property Manager As TManager
        Public Property ManagerSRO As TManagerSRO
    End Class
End Namespace
