Imports GALRIRIX.GARTARO.Common

Namespace CreditorClaims
''' <summary>
''' Задача планового обмена данных: раз в час, пока пользователь работает с сетевой базой и
''' обмен не идет, заново планирует фоновый обмен по его настройкам (AutoDataTransferManager).
''' </summary>
Public Class ScheduledSyncTask
    Inherits BackgroundTask

    Public Sub New()
        Me._intervalSeconds = 3600
    End Sub

    Protected Overrides Sub DoWork()
        If GartaroState.CurrentUser Is Nothing OrElse Settings.Instance.IsLocalDB Then Return
        Dim manager = AutoDataTransferManager.Instance
        If manager.IsExchangeAllowed() AndAlso Not manager.IsDataExchangeProcessing Then manager.ReloadSettings()
    End Sub
End Class
End Namespace
