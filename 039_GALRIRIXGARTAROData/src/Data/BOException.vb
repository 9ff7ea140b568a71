Namespace GALRIRIX.GARTARO.Data

    ''' <summary>A failure of a business object, with the step that failed in its message.</summary>
    <Serializable>
    Public Class BOException
        Inherits ApplicationException

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(ByVal message As String, ByVal innerException As Exception)
            MyBase.New(message, innerException)
        End Sub

    End Class

End Namespace
