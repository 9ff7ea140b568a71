Namespace gartaro.datamart
''' <summary>A professional bidding organiser of the data service that exposed objects can be shown to.</summary>
Public Class ExposureRecipientPro
    Public Property id As String
    Public Property name As String
    Public Property inn As String
    Public Property url As String

    Public Overrides Function ToString() As String
        Return name
    End Function
End Class
End Namespace
