Namespace Interop.Datamart
''' <summary>
''' Sends the program's usage statistics to the statistics service (RamsUrl) under the licence's
''' contract number and token; the start screens hand it these from the licence.
''' </summary>
Public Class DMStatisticSender

    Private Shared ReadOnly _instance As New DMStatisticSender()

    Public Shared ReadOnly Property Instance As DMStatisticSender
        Get
            Return _instance
        End Get
    End Property

    Public Property ContractNumber As String
    Public Property Token As String
    Public Property RamsUrl As String

    Private Sub New()
    End Sub

End Class
End Namespace
