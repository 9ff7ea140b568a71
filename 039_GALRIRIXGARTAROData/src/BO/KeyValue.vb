Namespace GALRIRIX.GARTARO.Data.BO
    ''' <summary>A category as a pick list shows it: its id (Key) and its name (Value).</summary>
    Public Class KeyValue
        Public Property Key As Guid
        Public Property Value As String

        Public Sub New(ByVal key As Guid, ByVal value As String)
            Me.Key = key
            Me.Value = value
        End Sub
    End Class
End Namespace
