Namespace GARTARO.Domain

    ''' <summary>The column the log of the users' changes is sorted by (the log screen's column headers).</summary>
    Public Enum UserActionLogSortBy
        Нет
        ДатаИзменения
        НазваниеПроцедуры
        Оператор
        Событие
        Описание
        НазваниеРаздела
    End Enum

    ''' <summary>
    ''' What the log screen asks of the log (LogsBO.GetLogsByPage, GetLogRowsCount): the period,
    ''' the kind of event, the user's login, the procedure ("debtor procedure"), the section, and
    ''' the order. An empty text or Nothing leaves that condition out.
    ''' </summary>
    Public Class UserActionLogFilter
        Public Property DateBegin As Date?
        Public Property DateFinish As Date?
        Public Property ActEvent As String = String.Empty
        Public Property AuthorUsername As String = String.Empty
        Public Property ProcedureName As String = String.Empty
        Public Property NameSection As String = String.Empty
        Public Property SortBy As UserActionLogSortBy = UserActionLogSortBy.Нет
        Public Property IsSortAscending As Boolean
    End Class

End Namespace
