Namespace GARTARO.Data.CS.FedresursMessages.Model
    ''' <summary>The closing date of the creditors' register.</summary>
    Public Class RegistryClose
        Public Property [Date] As String
    End Class
End Namespace
