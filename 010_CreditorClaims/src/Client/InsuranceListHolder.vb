Namespace Client
''' <summary>Wraps the insurance data (a list or one contract) that the procedure page receives as JSON.</summary>
Public Class InsuranceListHolder(Of T)
    <Newtonsoft.Json.JsonProperty("insurance")>
    Public Property Insurance As T

    Public Sub New(insurance As T)
        Me.Insurance = insurance
    End Sub
End Class
End Namespace
