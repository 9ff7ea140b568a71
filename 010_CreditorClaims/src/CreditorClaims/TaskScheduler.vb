' A single shared scheduler that owns the registered background tasks and drives them from a
' timer. Each tick calls TryRun on every registered task in registration order, then drops
' one-shot tasks that ran. Tasks built by type are cached one per type, so queuing the same kind
' twice reuses one instance. CancelAll, ActivateAll and WaitWhileBusy act on the whole registered
' list.
Imports GALRIRIX.GARTARO.Data.BO
Imports log4net
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.Common

Namespace CreditorClaims
''' <summary>
''' Класс хранит список запланированных задач
''' </summary>
Public Class TaskScheduler
#Region "Fields"

    ''' <summary>
    ''' Объект логгера
    ''' </summary>
    Private _log As ILog = LogManager.GetLogger("Scheduler")

    ''' <summary>
    ''' Holds one cached instance per task type, created on first request; entries are only ever
    ''' added.
    ''' </summary>
    Private _tasks As Dictionary(Of Type, BackgroundTask) = New Dictionary(Of Type, BackgroundTask)()

    ''' <summary>
    ''' Lists the tasks that TryRun is called on each tick, in registration order.
    ''' </summary>
    Private _listTasks As List(Of BackgroundTask) = New List(Of BackgroundTask)()

    ''' <summary>
    ''' Список задач, которые необходимо удалить
    ''' </summary>
    Private _listTasksDelete As List(Of BackgroundTask) = New List(Of BackgroundTask)()

#End Region


#Region "Properties"


    Private Shared _instance As TaskScheduler

    Public Shared ReadOnly Property Instance() As TaskScheduler
        Get
            If _instance Is Nothing Then
                _instance = New TaskScheduler()
            End If
            Return _instance
        End Get
    End Property

    Public ReadOnly Property IsBusy() As Boolean
        Get
            Return _listTasks.LongCount(Function(e) e.IsBusy) > 0
        End Get
    End Property

    Public ReadOnly Property TaskExistsDB() As DatabaseConnectionTask
        Get
            Return CType(GetTaskByType(GetType(DatabaseConnectionTask)), DatabaseConnectionTask)
        End Get
    End Property

    Public ReadOnly Property TaskCheckQueries() As QueryCheckTask
        Get
            Return CType(GetTaskByType(GetType(QueryCheckTask)), QueryCheckTask)
        End Get
    End Property

#End Region


#Region "Constructors"

    ''' <summary>
    ''' Registers eight tasks in a fixed order. Each task starts with a last run a year back, so it
    ''' runs on the first tick unless its interval exceeds a year.
    ''' </summary>
    Public Sub New()
        RegisterTask(GetTaskByType(GetType(OpenFormsTrackerTask)))
        RegisterTask(GetTaskByType(GetType(DatabaseConnectionTask)))
        RegisterTask(GetTaskByType(GetType(StartupDateCheckTask)))
        RegisterTask(GetTaskByType(GetType(WorkCalendarUpdater)))
        RegisterTask(GetTaskByType(GetType(MessageCheckTask)))
        RegisterTask(GetTaskByType(GetType(QueryCheckTask)))
        RegisterTask(GetTaskByType(GetType(ScheduledSyncTask)))
        RegisterTask(GetTaskByType(GetType(PauProfileUpdater)))
    End Sub

    ''' <summary>
    ''' Добавить задачу отправки диагностики
    ''' </summary>
    Public Sub AddDiagnosticsTask(itemChanged As String)
        ' Creates a new instance on each call instead of using the cache, so several sends can be
        ' queued. Its constructor takes an argument, which GetTaskByType could not supply.
        RegisterTask(New DiagnosticsSendTask(itemChanged))
    End Sub

#End Region

    ''' <summary>
    ''' Добавить задачу обновления главной формы
    ''' </summary>
    Public Sub QueueMainFormRefresh()
        ' On a Firebird server connection, the refresh is skipped while a MainForm2 owns other
        ' forms and some other form is active.
        If DB.GConnectionType = DB.DBConnectionType.FirebirdServer Then
            For Each frm As Form In Application.OpenForms
                If frm.GetType().Equals(GetType(MainForm2)) AndAlso frm.OwnedForms IsNot Nothing AndAlso frm.OwnedForms.Any() AndAlso Form.ActiveForm IsNot Nothing AndAlso Not Form.ActiveForm.Equals(frm) Then
                    Return
                End If
            Next
        End If
        ' Reuses the cached instance. While it is still registered, Contains blocks a duplicate;
        ' after removal, its -1 interval makes TryRun fire on the very next tick.
        RegisterTask(GetTaskByType(GetType(MainFormRefreshTask)))
    End Sub


#Region "Methods"

    Public Sub CancelAll()
        For Each t As BackgroundTask In _listTasks

            ' Deactivating keeps TryRun from starting anything until ActivateAll. Cancel only
            ' requests cancellation from running workers.
            t.Cancel()
            t.IsActive = False
        Next
    End Sub

    Public Sub ActivateAll()

        For Each t As BackgroundTask In _listTasks
            t.IsActive = True
        Next
    End Sub


    Public Sub WaitWhileBusy()

        ' On an STA thread, DoEvents keeps pumping messages, so worker completion and progress
        ' events posted to this thread can still be handled while waiting.
        If System.Threading.Thread.CurrentThread.GetApartmentState() = System.Threading.ApartmentState.STA Then
            'let the waiting thread handle paint messages (or, better, disable the
            'things that would trigger a repaint query in the first place)
            While IsBusy
                System.Windows.Forms.Application.DoEvents()
            End While
            Return
        End If


        While IsBusy
            System.Threading.Thread.Sleep(100)
        End While
    End Sub


    ''' <summary>
    ''' Добавить задачу на выполнение
    ''' </summary>
    Public Sub RegisterTask(task As BackgroundTask)
        ' Contains keeps one entry per instance, so re-queuing a cached task adds nothing.
        If Not _listTasks.Contains(task) Then
            _listTasks.Add(task)
        End If
    End Sub


    ''' <summary>
    ''' Обработчик таймера: запускает задачи
    ''' </summary>
    Public Sub OnTimerTick(sender As Object, e As EventArgs)
        RemoveCompletedTasks()
    End Sub


    ''' <summary>
    ''' Запускает задачи, у которых истек интервал, и удаляет выполненные одноразовые задачи
    ''' </summary>
    Public Sub RemoveCompletedTasks()

        Try
            For Each t As BackgroundTask In _listTasks
                ' True means DoWork was called, not that a worker finished. DiagnosticsSendTask is
                ' removed right after starting its worker.
                If t.TryRun() Then
                    If Not t.IsRepeat Then
                        _listTasksDelete.Add(t)
                    End If
                End If

            Next

            ' Removal is deferred to a second list because changing _listTasks inside the For Each
            ' would throw.
            For Each item As BackgroundTask In _listTasksDelete
                _listTasks.Remove(item)
            Next

            _listTasksDelete.Clear()
        Catch exception As Exception
            ' An exception ends the tick early. Tasks already collected for removal stay in the
            ' delete list and are removed on a later tick.
            _log.Error(exception)
        End Try

    End Sub

    ''' <summary>
    ''' Получить задачу по типу
    ''' </summary>
    Private Function GetTaskByType(type As Type) As BackgroundTask
        If Not (_tasks.ContainsKey(type)) Then
            ' Activator needs a public parameterless constructor, so only such task types can come
            ' through here.
            Dim asyncTask As BackgroundTask = DirectCast(Activator.CreateInstance(type), BackgroundTask)
            _tasks.Add(type, asyncTask)
        End If
        Return _tasks(type)
    End Function

#End Region
End Class

End Namespace
