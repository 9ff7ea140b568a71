Namespace CreditorClaims
''' <summary>
''' What a background load of the procedure selection page carries: the page's callback id and the
''' request (the filter) or the answer (JSON) as text.
''' </summary>
Public Class BwArgs
    Public Property CallbackId As Guid
    Public Property Data As String

    Public Sub New(ByVal callbackId As Guid, ByVal data As String)
        Me.CallbackId = callbackId
        Me.Data = data
    End Sub
End Class
End Namespace
