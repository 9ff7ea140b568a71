Namespace GALRIRIX.GARTARO.Domain.Workers.PacketRequest
''' <summary>A worker as the workers' packet page fills its documents: name and position, also declined, and address.</summary>
Public Class WorkerInfo
    Public Property Id As Guid
    Public Property LastName As String
    Public Property FirstName As String
    Public Property MiddleName As String
    Public Property Position As String
    Public Property PositionGenetive As String
    Public Property FullNameGenetive As String
    Public Property FullNameDative As String
    Public Property Address As String
End Class
End Namespace
