Namespace GARTARO.Robot
''' <summary>The type of a task: its kind (Основной) and the message or act it asks for (Второстепенный, e.g. "О_собрании_кредиторов").</summary>
Public Class ТипЗадачи
    Public Property Основной As String
    Public Property Второстепенный As String
End Class
End Namespace
