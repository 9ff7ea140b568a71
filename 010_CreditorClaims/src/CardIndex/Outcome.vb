Namespace CardIndex
''' <summary>The answer of a script bridge call with its result and the error text (serialised to JSON for the page).</summary>
Public Class Outcome(Of TResult, TError)
    Public Property Result As TResult
    Public Property [Error] As TError

    Public Sub New(ByVal result As TResult, ByVal [error] As TError)
        Me.Result = result
        Me.Error = [error]
    End Sub
End Class
End Namespace
