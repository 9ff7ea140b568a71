' Keeps the local list of analytics requests in step with the analytics service and refreshes the
' window as it goes. Each scheduler run starts the worker. The worker reads the current email,
' syncs requests into AnalyticsQuery through TakeRequests, then calls MessageBO.CheckQuery with
' OnQueryProgress as its callback. Each callback reports progress, which raises ProgressChanged
' and refreshes either the request history view or just the toolbar.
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

        ' Needed for ReportProgress in OnQueryProgress; without it, BackgroundWorker throws
        ' InvalidOperationException.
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
        ' The percentage is always 0, because the event serves only as a signal to refresh the
        ' view.
        Worker.ReportProgress(0)
    End Sub

    ''' <summary>
    ''' Выполнение работ в отдельном потоке
    ''' </summary>
    Private Sub DoWorkCheckQuery(sender As Object, e As DoWorkEventArgs) Handles Worker.DoWork
        ' A cancel requested before the worker began skips the whole run.
        If CancellationPending Then
            Exit Sub
        End If
        _taskLog.Debug("Начало выполнения CheckQueries.")
        Try
            Dim email As String = AnalyticsAPI.Instance.GetCurrentEmail()

            If Not String.IsNullOrEmpty(email) Then
                Using conn As IDbConnection = DB.GetConnectionByConfig()
                    DB.OpenDbConnection(conn)

                    TakeRequests(email, conn)
                    MessageBO.CheckQuery(email, AddressOf OnQueryProgress, Me, GartaroState.CurrentUser.Id, conn)

                    conn.Close()
                End Using
            End If
        Catch ex As Exception
            ' Failures are logged at debug level only and end the run; the next interval tries
            ' again.
            _logger.Debug(ex)
        Finally
            _taskLog.Debug("Окончание выполнения CheckQueries.")
        End Try
    End Sub


    ''' <summary>
    ''' Takes the user's requests from the analytics service into AnalyticsQuery: all of them the
    ''' first time, then the codes with their states, each new or changed request read by its code.
    ''' A request done (StatusRequest.CompletedSuccessfully) gets its completion date.
    ''' </summary>
    Friend Shared Sub TakeRequests(ByVal email As String, ByVal conn As IDbConnection)
        ' Maps each stored code for this email, with the email compared case-insensitively, to its
        ' status. A null status is stored as -1.
        Dim known As New Dictionary(Of String, Integer)
        For Each row As DataRow In DataAccess.Fill(conn, New DataTable(), "SELECT code, status FROM AnalyticsQuery WHERE lower(user_email) = lower(@p0) AND code IS NOT NULL", email).Rows
            known(row("code").ToString()) = If(IsDBNull(row("status")), -1, CInt(row("status")))
        Next
        ' An email with no stored codes counts as first time, so the full request list is fetched
        ' once instead of codes with states.
        Dim firstTime = known.Count = 0
        Dim listed = If(firstTime, AnalyticsAPI.Instance.GetAllRequestByEmail(email, RequestAccessType.All), AnalyticsAPI.Instance.GetCodesByEmail(email, RequestAccessType.All))
        If listed Is Nothing OrElse listed.requests Is Nothing Then Return
        For Each listedRequest In listed.requests
            Dim status = ToInteger(listedRequest.status)
            ' Unchanged pairs are skipped. With stored {"A": 2}, a listed A with status "2" does
            ' nothing, while status "3" goes on to a fetch by code.
            If known.ContainsKey(listedRequest.code) AndAlso known(listedRequest.code) = status Then Continue For
            Dim request = listedRequest
            If Not firstTime Then
                Dim one = AnalyticsAPI.Instance.GetRequestByCode(email, listedRequest.code)
                ' If the fetch by code returns nothing, the request is skipped. Nothing is written
                ' for it, so a later run compares and fetches it again.
                If one Is Nothing OrElse one.requests Is Nothing OrElse one.requests.Count = 0 Then Continue For
                request = one.requests(0)
                status = ToInteger(request.status)
            End If
            ' Only a successful completion gets the current time; any other status writes DBNull.
            Dim completed As Object = If(status = StatusRequest.CompletedSuccessfully, CObj(Date.Now), DBNull.Value)
            If known.ContainsKey(request.code) Then
                ' COALESCE keeps an existing completion date. A request completed earlier keeps
                ' its first date, and a DBNull here leaves that date in place.
                DataAccess.Execute(conn, "UPDATE AnalyticsQuery SET status = @p2, date_complete = COALESCE(date_complete, @p3) WHERE lower(user_email) = lower(@p0) AND code = @p1",
                                   email, request.code, status, completed)
            Else
                Dim started As Date
                ' New rows get a fresh GUID. A date_start that fails invariant-culture parsing is
                ' stored as DBNull.
                DataAccess.Execute(conn, "INSERT INTO AnalyticsQuery (analytics_query_id, user_email, access, type, name, inn, ogrn, status, date_start, date_complete, code) " &
                                   "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10)",
                                   Guid.NewGuid(), email, ToInteger(request.access), request.type, request.name, request.inn, request.ogrn, status,
                                   If(Date.TryParse(request.date_start, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, started), CObj(started), DBNull.Value),
                                   completed, request.code)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Unparseable or missing text becomes 0: "3" gives 3, while "abc" or Nothing gives 0.
    ''' </summary>
    Private Shared Function ToInteger(ByVal text As String) As Integer
        Dim value As Integer
        Return If(Integer.TryParse(text, value), value, 0)
    End Function

    ''' <summary>
    ''' Производим обновления запросов
    ''' </summary>
    Private Sub UpdateCurrentQueries()
        ' Without the main window's controller there is no view to refresh.
        Dim main = TryCast(GARTAROBaseController.Instance, MainMenuController)
        Dim ams As GartaroState = If(main Is Nothing, Nothing, main.GARTAROState)
        If Not ams Is Nothing Then
            Select Case ams.CurrentSection
                Case "AnalyticsRequestHistory"
                    ' The request history section gets a full form refresh; any other section
                    ' refreshes only the toolbar.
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
        ' BackgroundWorker raises ProgressChanged through the synchronization context of the
        ' thread that started it. UI updates therefore happen on that thread when it has one.
        UpdateCurrentQueries()
    End Sub

#End Region
End Class
End Namespace
