Namespace GALRIRIX.GARTARO.Data

    ''' <summary>One entry of a pick list: the id it stands for (Value) and the text shown for it (Description).</summary>
    Public Class ItemList

        Public Property Value As Guid

        Public Property Description As String

        Public Sub New(ByVal value As Guid, ByVal description As String)
            Me.Value = value
            Me.Description = description
        End Sub

    End Class

End Namespace
