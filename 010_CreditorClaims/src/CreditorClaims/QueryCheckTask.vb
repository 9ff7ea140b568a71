Imports System.ComponentModel
Imports log4net
Imports GALRIRIX.GARTARO.Analytics.API
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Data

Namespace CreditorClaims
''' <summary>
''' Задача проверяющая обновления списка запросов
''' Используется в AnalyticsRequestHistory
''' </summary>
Public Class QueryCheckTask
    Inherits BackgroundTask

    'Используется для отладки
    Private ReadOnly _logger As ILog = LogManager.GetLogger([GetType]())

    Public Sub New()
        _intervalSeconds = Settings.Instance.MessagesUpdateTime

        ' Progress reports are the only way this task passes results back to the UI thread.
        Worker.WorkerReportsProgress = True
    End Sub

    ''' <summary>
    ''' Выполняет работу задачи
    ''' </summary>
    Protected Overrides Sub DoWork()
        StartWorker()
    End Sub

#Region "Worker"
    ''' <summary>
    ''' Сообщает о ходе выполнения из асинхронного потока
    ''' </summary>
    Private Sub OnQueryProgress(sender As Object, e As EventArgs)
        ' The value 0 is not used. The report only makes ProgressChanged fire on the thread that
        ' started the worker, where the main form is updated.
        Worker.ReportProgress(0)
    End Sub

    ''' <summary>
    ''' Выполнение работ в отдельном потоке
    ''' </summary>
    Private Sub DoWorkCheckQuery(sender As Object, e As DoWorkEventArgs) Handles Worker.DoWork
        ' A cancel requested before the worker started skips the whole run.
        If CancellationPending Then
            Exit Sub
        End If
        _taskLog.Debug("Начало выполнения CheckQueries.")
        Try
            Dim email As String = AnalyticsAPI.Instance.GetCurrentEmail()

            ' With no analytics email, no query is made and no connection is opened.
            If Not String.IsNullOrEmpty(email) Then
                Using conn As IDbConnection = DB.GetConnectionByConfig()
                    DB.OpenDbConnection(conn)

                    MessageBO.CheckQuery(email, AddressOf OnQueryProgress, Me, GartaroState.CurrentUser2.Id, conn)

                    conn.Close()
                End Using
            End If
        Catch ex As Exception
            ' Errors are logged at debug level only, so they do not appear when only error output
            ' is enabled.
            _logger.Debug(ex)
        Finally
            _taskLog.Debug("Окончание выполнения CheckQueries.")
        End Try
    End Sub


    ''' <summary>
    ''' Производим обновления запросов
    ''' </summary>
    Private Sub UpdateCurrentQueries()
        Dim ams As GartaroState = CType(GARTAROBaseController.Instance, MainMenuController).GARTAROState
        If Not ams Is Nothing Then
            ' The request history section is refreshed in full. Any other section only updates its
            ' toolbar.
            Select Case ams.CurrentSection
                Case "AnalyticsRequestHistory"
                    ams.MainForm.Refresh()
                Case Else
                    ams.MainForm.RefreshToolbar()
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Изменение хода выполнения в асинхронном потоке
    ''' </summary>
    Private Sub OnWorkerProgressChanged(sender As Object, e As ProgressChangedEventArgs) Handles Worker.ProgressChanged
        UpdateCurrentQueries()
    End Sub

#End Region
End Class
End Namespace
