Namespace GARTARO.Data.CS.FedresursMessages.Model
    ''' <summary>The next court session: date, hours and minutes (two digits).</summary>
    Public Class NextSession
        Public Property [Date] As String
        Public Property Hours As String
        Public Property Min As String
    End Class
End Namespace
