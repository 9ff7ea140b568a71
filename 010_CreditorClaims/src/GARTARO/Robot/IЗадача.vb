Namespace GARTARO.Robot
''' <summary>A task of the manager's list: what is to be done (its type) for which procedure.</summary>
Public Interface IЗадача
    ReadOnly Property ЗадачаID As Guid
    ReadOnly Property Тип As ТипЗадачи
End Interface
End Namespace
