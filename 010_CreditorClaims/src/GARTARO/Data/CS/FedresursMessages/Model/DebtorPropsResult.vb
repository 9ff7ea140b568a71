Namespace GARTARO.Data.CS.FedresursMessages.Model
    ''' <summary>The debtor's data that the message form takes back from PropsBridge.OpenDebtorProps (JSON).</summary>
    Public Class DebtorPropsResult(Of TDebtor)
        Public Sub New(ByVal debtor As TDebtor)
            Me.Debtor = debtor
        End Sub

        Public Property Debtor As TDebtor
    End Class
End Namespace
