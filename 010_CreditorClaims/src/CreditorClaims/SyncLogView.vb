Imports GALRIRIX.SyncData

Namespace CreditorClaims
''' <summary>The log step of the synchronisation wizard: the replica log panel bound to the merge.</summary>
Public Class SyncLogView
    Inherits ReplicaLogBinder

    Public Sub BindReplica(worker As BackgroundWorkerSync, logger As Logger)
        InitialzeBackgroundWorker(worker, logger)
    End Sub

    Public Sub AppendInLog(text As String)
        UpdateLog(text)
    End Sub
End Class
End Namespace
