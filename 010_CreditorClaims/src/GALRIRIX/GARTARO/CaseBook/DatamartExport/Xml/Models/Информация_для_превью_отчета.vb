Namespace GALRIRIX.GARTARO.CaseBook.DatamartExport.Xml.Models
''' <summary>
''' The procedure's data for the preview of the manager's report (ReportInfoXmlBuilder.CollectData):
''' the procedure, the debtor and the manager, as text (dates dd.MM.yyyy, empty when not set).
''' </summary>
Public Class Информация_для_превью_отчета
    Public Property Дата_отчета As String
    Public Property Тип_процедуры As String
    Public Property Номер_дела As String
    Public Property Суд As String
    Public Property Судья As String
    Public Property Дата_введения_процедуры As String
    Public Property Дата_следующего_заседания As String
    Public Property Должник As String
    Public Property ИНН_должника As String
    Public Property ОГРН_должника As String
    Public Property СНИЛС_должника As String
    Public Property Арбитражный_управляющий As String
    Public Property ИНН_управляющего As String
End Class
End Namespace
