' An ApplicationException with only a message constructor and a message-and-cause constructor; it
' adds no members, so a handler tells it apart by its type.
Namespace GALRIRIX.GARTARO.Common

    ''' <summary>A database that can't be opened or read.</summary>
    <Serializable>
    Public Class DatabaseOperationException
        Inherits ApplicationException

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(ByVal message As String, ByVal innerException As Exception)
            MyBase.New(message, innerException)
        End Sub

    End Class

End Namespace
