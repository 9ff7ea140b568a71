Namespace GARTARO.Robot
''' <summary>One task of the manager's list as the task pages get it (serialised to JSON).</summary>
Public Class Задача
    Implements IЗадача

    Public Property ЗадачаID As Guid Implements IЗадача.ЗадачаID
    Public Property Тип As ТипЗадачи Implements IЗадача.Тип
    Public Property КраткаяФормулировка As String
    Public Property ПроцедураID As Guid
    Public Property Должник As String
    ''' <summary>The date the task is tied to (the meeting's), empty when it has none.</summary>
    Public Property Срок As String
End Class
End Namespace
