Namespace CreditorClaims
''' <summary>
''' One row of the action log as ActionLogForm shows it; the property names are the grid's DataPropertyNames.
''' </summary>
Public Class ActionLogInfo
    Public Property ДатаИзменения As Date?
    Public Property НазваниеПроцедуры As String
    Public Property НазваниеРаздела As String
    Public Property Событие As String
    Public Property Оператор As String
    Public Property Описание As String
    Public Property idЗаписи As String
    Public Property НазваниеТаблицы As String
    Public Property idПроцедуры As String
End Class
End Namespace
