Namespace CourtRecords2
''' <summary>The argument of a background document build: the page's content and its workers (read late-bound as .content and .workers).</summary>
Public Class WorkerAssignment(Of TContent, TWorkers)
    Public ReadOnly Property content As TContent
    Public ReadOnly Property workers As TWorkers

    Public Sub New(ByVal content As TContent, ByVal workers As TWorkers)
        Me.content = content
        Me.workers = workers
    End Sub
End Class
End Namespace
