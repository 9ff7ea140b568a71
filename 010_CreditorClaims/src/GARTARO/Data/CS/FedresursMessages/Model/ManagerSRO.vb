Namespace GARTARO.Data.CS.FedresursMessages.Model
    ''' <summary>The manager's self-regulating organisation in a bankruptcy-register message.</summary>
    Public Class ManagerSRO
        Public Property Title As String
        Public Property Inn As String
        Public Property Ogrn As String
        Public Property Address As String
    End Class
End Namespace
