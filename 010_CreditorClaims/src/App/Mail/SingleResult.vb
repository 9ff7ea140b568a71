Namespace App.Mail
''' <summary>The answer of a script bridge call that only reports its result (serialised to JSON for the page).</summary>
Public Class SingleResult(Of T)
    Public Property Result As T

    Public Sub New(ByVal result As T)
        Me.Result = result
    End Sub
End Class
End Namespace
