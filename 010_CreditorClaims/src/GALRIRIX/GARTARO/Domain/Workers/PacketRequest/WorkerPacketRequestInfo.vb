Namespace GALRIRIX.GARTARO.Domain.Workers.PacketRequest
''' <summary>What the workers' packet page opens with: the workers, the debtor, the manager, the procedure and the kind of document.</summary>
Public Class WorkerPacketRequestInfo
    Public Property Workers As List(Of WorkerInfo)
    Public Property DebtorInfo As Object
    Public Property ManagerInfo As Object
    Public Property ProcedureInfo As Object
    Public Property RequestType As TypeWorkerPacketRequest
    Public Property DeclarationDate As String
End Class
End Namespace
