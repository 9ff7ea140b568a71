Namespace GARTARO.Data.CS.FedresursMessages.Model
    ''' <summary>A bankruptcy-register message with its procedure, case and stages, as sent to the message form.</summary>
    Public Class MessageData
        Public Property Message As Message
        Public Property Procedure As Procedure
        Public Property CourtCaseNumber As String
        Public Property Court As Court
        Public Property BeginFoundation As BeginFoundation
        Public Property AssignFoundation As AssignFoundation
        Public Property RegistryClose As RegistryClose
        Public Property NextSession As NextSession
    End Class
End Namespace
