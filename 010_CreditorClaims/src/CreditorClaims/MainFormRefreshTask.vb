Imports System.ComponentModel
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.UIBase

Namespace CreditorClaims
''' <summary>
''' Одноразовая задача обновления главной формы
''' </summary>
Public Class MainFormRefreshTask
    Inherits BackgroundTask

    Public Sub New()
        ' One-shot, so the scheduler removes it after its first run.
        DisableRepeat()
    End Sub

    ''' <summary>
    ''' Выполняет работу задачи
    ''' </summary>
    Protected Overrides Sub DoWork()
        ' With no open shared connection, nothing is started. The run still counts, and the task
        ' is removed anyway.
        If DB.g_Connection IsNot Nothing AndAlso DB.g_Connection.State = ConnectionState.Open Then
            StartWorker()
        End If
    End Sub

    ''' <summary>
    ''' Выполнение работ в отдельном потоке
    ''' </summary>
    Private Sub OnWorkerDoWork(sender As Object, e As DoWorkEventArgs) Handles Worker.DoWork
        CType(GARTAROBaseController.Instance, MainMenuController).GARTAROState.MainForm.RefreshToolbar()
    End Sub

End Class
End Namespace
