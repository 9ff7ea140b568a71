Namespace GARTARO.Data.CS.FedresursMessages.Model
    ''' <summary>The court's data that the message form takes back from PropsBridge.OpenCourtContactProps (JSON).</summary>
    Public Class CourtInfo(Of TCourt)
        Public Sub New(ByVal court As TCourt)
            Me.Court = court
        End Sub

        Public Property Court As TCourt
    End Class
End Namespace
