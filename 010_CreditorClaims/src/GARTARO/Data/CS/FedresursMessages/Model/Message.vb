Namespace GARTARO.Data.CS.FedresursMessages.Model
    ''' <summary>The common data of a bankruptcy-register message: number, text, publication.</summary>
    Public Class Message
        Public Property MessageNumber As String
        Public Property EditedText As String
        Public Property IsPublished As Boolean
        Public Property MessageType As String
        Public Property PublishDate As String
    End Class
End Namespace
