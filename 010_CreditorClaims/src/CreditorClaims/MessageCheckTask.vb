' Periodically checks for new notifications for the logged-in user on a background thread. Each
' scheduler run calls DoWork, which starts the worker. The worker opens its own connection from
' configuration, reads the manager's procedures and debtors once and passes them to a chain of
' MessageBO checks. It then deletes old messages and queues a main form refresh.
' CancellationPending is tested before each step, so a cancel stops the chain before the next
' step.
Imports System.ComponentModel
Imports log4net
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Data.DBCommon
Imports GALRIRIX.GARTARO.UIBase

Namespace CreditorClaims
''' <summary>
''' Проверка наличия новых уведомлений
''' </summary>
Public Class MessageCheckTask
   Inherits BackgroundTask

   ''' <summary>
   ''' Holds the day on which maintenance messages were last checked. Starting at the minimum date
   ''' lets the first run on any day pass the check.
   ''' </summary>
   Private _dateMaintenanceMessages As Date

    Public Sub New()
        ' The interval comes from settings and is read once, when the task is created.
        _intervalSeconds = Settings.Instance.MessagesUpdateTime
        _dateMaintenanceMessages = Date.MinValue.Date
    End Sub

   ''' <summary>
   ''' Выполняет работу задачи
   ''' </summary>
   Protected Overrides Sub DoWork()
      ' The worker reads CurrentUser.Id throughout, so it is not started without a logged-in
      ' user.
      If GartaroState.CurrentUser IsNot Nothing Then
         StartWorker()
      End If

   End Sub

   ''' <summary>
   ''' Проверка уведомлений
   ''' </summary>
   Private Sub CheckNewMessages()
      _taskLog.Debug("Начало выполнения CheckNewMessages.")
      Dim managers As ManagerProcedureDS = Nothing
      Try

         ' A separate connection from configuration is opened and disposed here, rather than using
         ' DB.g_Connection.
         Using conn As IDbConnection = DB.GetConnectionByConfig()
            DB.OpenDbConnection(conn)

            Dim debtors As DeptorDS = Nothing
            'Чтение данных
            managers = ManagerProcedureBO.GetByManagerId(GartaroState.Manager_ID, False, conn)
            ' Both sets are read once on the same connection and passed to every check below that
            ' takes them.
            debtors = DeptorBO.GetByManagerId(GartaroState.Manager_ID, False, conn)

            'Проверка наличия уведомлений
            If Not CancellationPending Then
                MessageBO.CheckNewAssembly(managers, debtors, GartaroState.CurrentUser.Id, Settings.Instance.AMessageDays, Settings.Instance.ACheckMsgPerDay, conn, DateTime.MinValue)
            End If
            If Not CancellationPending Then
                MessageBO.CheckNewReportFinManager(managers, debtors, GartaroState.CurrentUser.Id, conn, DateTime.MinValue)
            End If
            If Not CancellationPending Then
                MessageBO.CheckNewReportKP(managers, debtors, GartaroState.CurrentUser.Id, conn, DateTime.MinValue)
            End If

            ' Action checks run only when enabled in settings; the other checks have no such
            ' switch.
            If Settings.Instance.ACheckMessageAction Then
                If Not CancellationPending Then
                    MessageBO.CheckNewAction(managers, GartaroState.CurrentUser.Id, Settings.Instance.AMessageDays, Settings.Instance.ACheckMsgPerDay, conn)
                End If
            End If

            If Not CancellationPending Then
                MessageBO.CheckNewProcedureImplementationFedresurse(managers, debtors, GartaroState.CurrentUser.Id, conn, DateTime.MinValue)
            End If

            If Not CancellationPending Then
                MessageBO.CheckNewAssignedManager(managers, debtors, GartaroState.CurrentUser.Id, MessageObjectType.Deptor, conn, DateTime.MinValue)
            End If

            If Not CancellationPending Then
                MessageBO.CheckNewFinishProcedure(managers, debtors, GartaroState.CurrentUser.Id, Settings.Instance.AMessageDays, conn, DateTime.MinValue)
            End If

            If Not CancellationPending Then
                MessageBO.CheckNewMessageInvalidDeal(managers, debtors, GartaroState.CurrentUser.Id, conn, DateTime.MinValue)
            End If
            
            If Not CancellationPending Then
                MessageBO.CheckNewMessageStatementToTaxation(managers, debtors, GartaroState.CurrentUser.Id, conn, DateTime.MinValue)
            End If


            If Not CancellationPending Then
                If IsSpamMessagesAllowed() Then
                    ' Limits maintenance messages to one check per calendar day. After a run
                    ' today, the stored date equals today and the test fails until the date
                    ' changes.
                    If Date.Now.Date > _dateMaintenanceMessages Then
                        MessageBO.CheckMaintenanceMessages(GartaroState.CurrentUser.Id, conn)
                        ' The date is set only after CheckMaintenanceMessages returns, so a
                        ' failing call leaves it unchanged and the next run tries again.
                        _dateMaintenanceMessages = Date.Now.Date
                    End If
                End If
            End If


            'Удаление старых уведомлений
            If Not CancellationPending Then
                MessageBO.DeleteOldMessages(GartaroState.CurrentUser.Id, conn)
            End If


            ' The connection is closed before the refresh is queued; the Using block disposes it
            ' on every path, exceptions included.
            conn.Close()

            If Not CancellationPending Then
                ' Registers the shared MainFormRefreshTask, which runs on a later scheduler tick.
                ' A cancelled run skips it.
                TaskScheduler.Instance.QueueMainFormRefresh()
            End If
        End Using
    Catch ex As Exception
         ' Any failure ends the whole chain for this run, and the next interval starts over from
         ' the first check.
         _taskLog.Error("Ошибка при обновлении уведомлений", ex)
      Finally
         _taskLog.Debug("Окончание выполнения CheckNewMessages.")
      End Try
   End Sub

   ''' <summary>
   ''' Проверка, можно ли отправлять сервисные уведомления (отчетности, необходимость сдавать отчеты и т.п.)
   ''' </summary>
   Private Function IsSpamMessagesAllowed() As Boolean
      ' All four conditions must hold: a pending config exists, and it is neither support-expired,
      ' trial nor expired.
      Return StartupModule.PendingConfig IsNot Nothing AndAlso Not StartupModule.PendingConfig.IsSupportExpired AndAlso Not StartupModule.PendingConfig.IsTrial AndAlso Not StartupModule.PendingConfig.IsExpired
   End Function


#Region "Worker"

   ''' <summary>
   ''' Выполнение работ в отдельном потоке
   ''' </summary>
   Private Sub OnWorkerDoWork(sender As Object, e As DoWorkEventArgs) Handles Worker.DoWork
      ' Runs on the worker thread. Exceptions from the checks are caught inside CheckNewMessages.
      CheckNewMessages()
   End Sub

#End Region
End Class


End Namespace
