' MessageObject subclass whose implicit constructor runs the protected parameterless one, leaving
' every field at its default.
Namespace GALRIRIX.GARTARO.UI
    Public Class EmptyMessageObject
        Inherits MessageObject
    End Class
End Namespace
