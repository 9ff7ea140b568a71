Namespace CreditorClaims
''' <summary>A task that runs in the background and can be asked to stop.</summary>
Public Interface ICancelable
    Sub Cancel()
    ReadOnly Property CancellationPending() As Boolean
    ReadOnly Property IsBusy() As Boolean
End Interface
End Namespace
