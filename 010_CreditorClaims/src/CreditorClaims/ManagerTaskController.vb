Imports System.Web.Script.Serialization
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GARTARO.Robot

''' <summary>
''' The main form's keeper of the manager's task list (the task panels ask it for the tasks and
''' hand it their answers). The tasks are the messages the open procedures still owe to the
''' Fedresurs register: the procedure's introduction while it has no message number, each meeting
''' whose message has no number yet, and the results of each meeting once its date has passed.
''' A task stays in ManagerTask until the manager resolves or skips it.
''' </summary>
Public Class ManagerTaskController

    Private Const Publication As String = "Публикация_в_ЕФРСБ"
    Private Const Introduction As String = "О_введении_процедуры"
    Private Const Meeting As String = "О_собрании_кредиторов"
    Private Const MeetingResults As String = "О_результатах_собрания_кредиторов"

    Private Enum TaskState
        Open = 0
        Resolved = 1
        Ignored = 2
    End Enum

    ''' <summary>The open tasks of the open procedures as JSON (a list of Задача), new ones added first.</summary>
    Public Function GetManagerTasks() As String
        AddNewTasks()
        Return New JavaScriptSerializer().Serialize(LoadTasks("t.state = @p0", CInt(TaskState.Open)))
    End Function

    ''' <summary>The open procedures as JSON: their ids and their debtors' names, for the list's filter.</summary>
    Public Function GetProceduresList() As String
        Dim procedures = DataAccess.Fill(New DataTable, "SELECT mp.manproc_id, d.name FROM ManagerProcedure mp LEFT JOIN Deptor d ON d.deptor_id = mp.deptor_id " &
                                         "WHERE NOT COALESCE(mp.closed, FALSE) ORDER BY d.name", Nothing)
        Return New JavaScriptSerializer().Serialize(procedures.Rows.Cast(Of DataRow)().Select(Function(r) New With {.ПроцедураID = r("manproc_id"), .Должник = r("name").ToString()}).ToList())
    End Function

    ''' <summary>The task of the id that the page sends (a GUID as text).</summary>
    Public Function GetManagerTask(ByVal taskId As Object) As IЗадача
        Return GetTaskByID(New Guid(CStr(taskId)))
    End Function

    Public Function GetTaskByID(ByVal taskId As Guid) As IЗадача
        Return LoadTasks("t.task_id = @p0", taskId).FirstOrDefault()
    End Function

    ''' <summary>Marks the task done by the user, keeping the numbers the page had selected.</summary>
    Public Sub ResolveAs(ByVal taskId As Guid, ByVal selectedNumbersJson As String, ByVal userId As Guid)
        SetState(taskId, TaskState.Resolved, selectedNumbersJson, userId)
    End Sub

    ''' <summary>Marks the task skipped by the user: it leaves the list without being done.</summary>
    Public Sub ForcedIgnore(ByVal taskId As Guid, ByVal selectedNumbersJson As String, ByVal userId As Guid)
        SetState(taskId, TaskState.Ignored, selectedNumbersJson, userId)
    End Sub

    ''' <summary>Warns and returns True when the background data exchange can't start here.</summary>
    Public Function ShowWarningIfDataTransferCannotStart() As Boolean
        If CreditorClaims.AutoDataTransferManager.Instance.IsExchangeAllowed() Then Return False
        Alert.Warning(Nothing, "Передача данных не может быть запущена: фоновое обновление данных недоступно для локальной базы, пробной версии и при истекшей технической поддержке.")
        Return True
    End Function

    ''' <summary>
    ''' The Fedresurs message already recorded for the task's object (the procedure's or the
    ''' meeting's number and date, a meeting's results' from its JSON) as JSON, or an empty string when there is none yet.
    ''' </summary>
    Public Function CheckEfirMessage(ByVal taskId As Guid, ByVal manprocId As Guid, ByVal deptorRow As DeptorDS.DeptorRow) As String
        Dim task = GetTaskByID(taskId)
        If task Is Nothing Then Return String.Empty
        Dim message As DataTable
        If task.Тип.Второстепенный = Introduction Then
            message = DataAccess.Fill(New DataTable, "SELECT fedresurs_number AS number, fedresurs_date AS date FROM ManagerProcedure WHERE manproc_id = @p0", Nothing, manprocId)
        ElseIf task.Тип.Второстепенный = MeetingResults Then
            message = DataAccess.Fill(New DataTable, "SELECT a.json::jsonb ->> 'номерСообщенияОРезультатахЕФРСБ' AS number, NULLIF(a.json::jsonb ->> 'датаПубликацииРезультатовЕФРСБ', '') AS date FROM ManagerTask t JOIN Assembly a ON a.assembly_id = t.object_id WHERE t.task_id = @p0", Nothing, taskId)
        Else
            message = DataAccess.Fill(New DataTable, "SELECT a.msgInFedresursNumber AS number, a.msgInFedresursDate AS date FROM ManagerTask t JOIN Assembly a ON a.assembly_id = t.object_id WHERE t.task_id = @p0", Nothing, taskId)
        End If
        If message.Rows.Count = 0 OrElse String.IsNullOrEmpty(message.Rows(0)("number").ToString()) Then Return String.Empty
        Dim row = message.Rows(0)
        Return New JavaScriptSerializer().Serialize(New With {.Должник = deptorRow.name, .Номер = row("number").ToString(), .Дата = If(IsDBNull(row("date")), String.Empty, CDate(row("date")).ToString("dd.MM.yyyy"))})
    End Function

    Private Shared Sub AddNewTasks()
        Const insert As String = "INSERT INTO ManagerTask (task_id, manproc_id, task_type, object_id, state) "
        Const openProcedure As String = "NOT COALESCE(mp.closed, FALSE)"
        DataAccess.Execute(insert & "SELECT gen_random_uuid(), mp.manproc_id, @p0, mp.manproc_id, @p1 FROM ManagerProcedure mp " &
                           "WHERE " & openProcedure & " AND COALESCE(mp.fedresurs_number, '') = '' ON CONFLICT DO NOTHING", Nothing, Introduction, CInt(TaskState.Open))
        DataAccess.Execute(insert & "SELECT gen_random_uuid(), a.manproc_id, @p0, a.assembly_id, @p1 FROM Assembly a JOIN ManagerProcedure mp ON mp.manproc_id = a.manproc_id " &
                           "WHERE " & openProcedure & " AND a.assembly_date > @p2 AND COALESCE(a.msgInFedresursNumber, '') = '' ON CONFLICT DO NOTHING", Nothing, Meeting, CInt(TaskState.Open), DateTime.Now)
        DataAccess.Execute(insert & "SELECT gen_random_uuid(), a.manproc_id, @p0, a.assembly_id, @p1 FROM Assembly a JOIN ManagerProcedure mp ON mp.manproc_id = a.manproc_id " &
                           "WHERE " & openProcedure & " AND a.assembly_date <= @p2 ON CONFLICT DO NOTHING", Nothing, MeetingResults, CInt(TaskState.Open), DateTime.Now)
    End Sub

    Private Shared Function LoadTasks(ByVal condition As String, ByVal ParamArray args() As Object) As List(Of Задача)
        Dim table = DataAccess.Fill(New DataTable, "SELECT t.task_id, t.manproc_id, t.task_type, d.name, a.assembly_date FROM ManagerTask t " &
                                    "JOIN ManagerProcedure mp ON mp.manproc_id = t.manproc_id LEFT JOIN Deptor d ON d.deptor_id = mp.deptor_id " &
                                    "LEFT JOIN Assembly a ON a.assembly_id = t.object_id WHERE NOT COALESCE(mp.closed, FALSE) AND " & condition &
                                    " ORDER BY d.name, a.assembly_date", Nothing, args)
        Return table.Rows.Cast(Of DataRow)().Select(Function(r) New Задача With {
            .ЗадачаID = CType(r("task_id"), Guid),
            .ПроцедураID = CType(r("manproc_id"), Guid),
            .Тип = New ТипЗадачи With {.Основной = Publication, .Второстепенный = r("task_type").ToString()},
            .КраткаяФормулировка = BriefFormulation(r("task_type").ToString()),
            .Должник = r("name").ToString(),
            .Срок = If(IsDBNull(r("assembly_date")), String.Empty, CDate(r("assembly_date")).ToString("dd.MM.yyyy HH:mm"))}).ToList()
    End Function

    Private Shared Function BriefFormulation(ByVal taskType As String) As String
        Select Case taskType
            Case Introduction
                Return "Опубликовать сообщение о введении процедуры"
            Case Meeting
                Return "Провести СК"
            Case Else
                Return "Опубликовать результаты СК"
        End Select
    End Function

    Private Shared Sub SetState(ByVal taskId As Guid, ByVal state As TaskState, ByVal selectedNumbersJson As String, ByVal userId As Guid)
        DataAccess.Execute("UPDATE ManagerTask SET state = @p1, user_id = @p2, state_date = @p3, selected_numbers = @p4 WHERE task_id = @p0", Nothing,
                           taskId, CInt(state), userId, DateTime.Now, selectedNumbersJson)
    End Sub
End Class
