' Contract for a 1C server import that yields items one at a time, optionally as of a date.
Imports GALRIRIX.Interop.Application1C.Interfaces
Public Interface IKmImportFrom1C

    Function GetNextKmItem() As IKmItem


    Property Interrupt() As Boolean

    Sub DoQuery(ByVal ItogiOnDate As Date, ByVal Server1C As IServer1C)

    Sub DoQuery(ByVal Server1C As IServer1C)

End Interface
