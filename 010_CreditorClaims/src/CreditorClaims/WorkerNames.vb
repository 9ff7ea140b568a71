' Holds shared string keys as constants in one class that cannot be inherited, so every caller
' uses the same spelling.
Namespace CreditorClaims
Public NotInheritable Class WorkerNames
    Public Const NewWorkerKey As String = "NewWorker"
    Public Const GridFiredKey As String = "GridFired"

    Public Const WorkerPropertiesKey As String = "WorkerProperties"
    Public Const DeleteWorkerKey As String = "DeleteWorker"
    Public Const ResizeKey As String = "Resize"
    ''' <summary>
    ''' Ends with a dot, so it is a prefix joined to another name rather than a complete key.
    ''' </summary>
    Public Const ProcedurePrefix As String = "Procedure."
    Public Const FiredWorkersKey As String = "FiredWorkers"
    Public Const ImportFromBufferKey As String = "ImportFromBuffer"
    Public Const ShowFiredNotificationFormKey As String = "ShowWorkerFiredNotificationForm"
    Public Const ShowDismissalOrderFormKey As String = "ShowWorkerDismaissalOrderForm"
End Class
End Namespace
