Namespace GALRIRIX.GARTARO.Domain.Workers.PacketRequest
''' <summary>The documents the workers' packet page makes (WorkerPacketRequestForm): notices of dismissal, dismissal orders, dismissal acts.</summary>
Public Enum TypeWorkerPacketRequest
    Notification = 0
    DismissalOrder = 1
    DismissalAct = 2
End Enum
End Namespace
