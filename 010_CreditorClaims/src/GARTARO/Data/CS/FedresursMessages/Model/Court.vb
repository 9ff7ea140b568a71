Namespace GARTARO.Data.CS.FedresursMessages.Model
    ''' <summary>The court that took the decision.</summary>
    Public Class Court
        Public Property Title As String
        Public Property TitleRodPadezh As String
        Public Property AddressWithoutIndex As String
    End Class
End Namespace
