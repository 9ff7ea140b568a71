Namespace GARTARO.Data.CS.ManagerProcedure.Report
''' <summary>How the manager's report is printed: the procedure type, the form and the sections shown.</summary>
Public Class Параметры_генерации_отчета_АУ
    Public Property Тип_процедуры As String
    Public Property Расширенная_форма As Boolean
    Public Property Должник_ИП As Boolean
    Public Property Показать_раздел_иждивенцы As Boolean
    Public Property Показать_раздел_выплаты_ПМ As Boolean
    Public Property Дата_печати_отчета As String
End Class
End Namespace
