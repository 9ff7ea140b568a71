Namespace gartaro.datamart
''' <summary>What the exposure tab of an estate object shows: its bidding category and stage, its register classes and who may see it.</summary>
Public Class Данные_вкладки_экспозиция_объекта_КМ
    Public Property Категория As String
    Public Property Стадия As String
    Public Property КлассификацияЕФРСБ As New List(Of Efrsb_property_class)
    Public Property Круг_лиц_с_доступом As New ExposureRecipients
End Class
End Namespace
