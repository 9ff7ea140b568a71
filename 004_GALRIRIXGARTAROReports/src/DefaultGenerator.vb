''' <summary>
''' The root of the document generators: BaseGenerator and every generator beneath it derive
''' from it. It holds nothing of its own that they call.
''' </summary>
Public MustInherit Class DefaultGenerator
End Class
