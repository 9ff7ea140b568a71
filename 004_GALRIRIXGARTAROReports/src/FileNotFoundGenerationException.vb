''' <summary>
''' Exception carrying only a caller-supplied message, with no inner exception.
''' </summary>
Public Class FileNotFoundGenerationException
   Inherits Exception

   Public Sub New(ByVal message As String)
      MyBase.New(message)
   End Sub

End Class
