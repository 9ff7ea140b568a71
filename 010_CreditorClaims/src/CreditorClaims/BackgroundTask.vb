Imports log4net
Imports System.ComponentModel
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.Data

Namespace CreditorClaims
''' <summary>
''' Задача, которая выполняется в отдельном потоке
''' </summary>
Public MustInherit Class BackgroundTask
    Implements ICancelable

#Region "Fields"

    ''' <summary>
    ''' GetType returns the runtime type, so each subclass logs under its own name.
    ''' </summary>
    Protected _taskLog As ILog = LogManager.GetLogger([GetType]())

    ''' <summary>
    ''' Используется для контроля состояния отладки
    ''' Если true - выводить отладочные сообщения в лог; false - не выводить
    ''' </summary>
    Protected _verboseLogging As Boolean = False

    ''' <summary>
    ''' Время последнего запуска обработчика
    ''' </summary>
    Protected _lastRunTime As DateTime = DateTime.Now.AddYears(-1)

    ''' <summary>
    ''' Интервал в секундах.
    ''' Если интервал истек - задачу можно запустить еще раз.
    ''' Значение -1 делает задачу одноразовой
    ''' </summary>
    Protected _intervalSeconds As Long = 0

#End Region

#Region "Properties"

    ''' <summary>
    ''' Worker
    ''' </summary>
    Protected WithEvents Worker As BackgroundWorker = New BackgroundWorker()

    ''' <summary>
    ''' True only while RunNow is running, so that one TryRun ignores the interval.
    ''' </summary>
    Private _IsIgnoreTimeout As Boolean = False
    Dim _isActive As Boolean = True

#End Region

    Public Sub New()
        Worker.WorkerSupportsCancellation = True
    End Sub

    ''' <summary>
    ''' Отменить выполнение асинхронной процедуры
    ''' </summary>
    Public Sub Cancel() Implements ICancelable.Cancel
        Worker.CancelAsync()
    End Sub

    ''' <summary>
    ''' Проверяет, запрошена ли отмена выполнения процедуры backgroundWorker
    ''' </summary>
    Public ReadOnly Property CancellationPending() As Boolean Implements ICancelable.CancellationPending
        Get
            Return Worker.CancellationPending
        End Get
    End Property

    ''' <summary>
    ''' Выполняется ли задача
    ''' </summary>
    Public ReadOnly Property IsBusy() As Boolean Implements ICancelable.IsBusy
        Get
            Return Worker.IsBusy
        End Get
    End Property


    ''' <summary>
    ''' Показывает, должна ли быть активной задача
    ''' </summary>
    Public Property IsActive() As Boolean
        Get
            Return _isActive
        End Get
        Set(value As Boolean)
            _isActive = value
        End Set
    End Property


    ''' <summary>
    '''  Повторяемость
    ''' </summary>
    Public ReadOnly Property IsRepeat As Boolean
        Get
            ' Zero counts as repeating, and such a task runs on every tick. Only a negative value
            ' makes a task one-shot.
            Return _intervalSeconds >= 0
        End Get
    End Property

    ''' <summary>
    ''' Сделать задачу одноразовой
    ''' </summary>
    Protected Sub DisableRepeat()
        _intervalSeconds = -1
    End Sub

    ''' <summary>
    ''' Выполняет задачу, если интервал прошел. Возвращает True, если задача была выполнена
    ''' </summary>
    Public Function TryRun() As Boolean
        If IsActive Then
            ' _lastRunTime starts one year back, so the first check passes. Example: interval 20
            ' and last run at 10:00:00 means the next run is at the first tick at or after
            ' 10:00:20.
            If _IsIgnoreTimeout OrElse DateTime.Now >= _lastRunTime.AddSeconds(_intervalSeconds) Then

                If _verboseLogging Then
                    _taskLog.Debug("Запуск")
                End If

                Dim timeStart As DateTime = DateTime.Now
                ' DoWork runs on the calling thread. Subclasses that only start the worker return
                ' at once, so the time logged covers only the start.
                DoWork()

                If _verboseLogging Then
                    _taskLog.DebugFormat("Работа выполнена: {0}", DateTime.Now - timeStart)
                End If

                ' The time is stamped after DoWork returns, so the interval counts from the end of
                ' the call. It is stamped even when the worker is still running.
                _lastRunTime = DateTime.Now
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Выполняет работу задачи, игнорируя интервал
    ''' </summary>
    Public Sub RunNow()
        _IsIgnoreTimeout = True
        ' An inactive task is skipped even here.
        TryRun()
        _IsIgnoreTimeout = False
    End Sub


    ''' <summary>
    ''' Запустить task
    ''' </summary>
    Protected Sub StartWorker()
        ' If the previous run is still busy, nothing starts. The caller still counts the run and
        ' stamps the time.
        If Not Worker.IsBusy Then
            Worker.RunWorkerAsync()
        End If
    End Sub

#Region "Methods"

    Protected MustOverride Sub DoWork()

    ''' <summary>
    ''' Записывает в лог ошибку, возникшую при выполнении задачи
    ''' </summary>
    Protected Sub OnWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles Worker.RunWorkerCompleted
        ' Exceptions thrown in a worker's DoWork handler arrive here and are logged. They are not
        ' raised on the timer thread.
        If Not e.Error Is Nothing Then
            _taskLog.Error(e.Error)
        End If
    End Sub

#End Region
End Class

End Namespace
