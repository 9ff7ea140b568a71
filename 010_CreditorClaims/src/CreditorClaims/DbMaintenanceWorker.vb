' Carries out the maintenance worker contract against the application's single shared connection
' in DB.g_Connection. CloseAllConnections shuts down in a fixed order: automatic data exchange is
' stopped and awaited, then scheduled tasks are cancelled and awaited, and only then is the shared
' connection closed, so neither is still using it. OpenDbConnection builds a connection from
' configuration and publishes it as the shared one.
Imports GARTARO.Data.CS.Maintenance
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO

Namespace CreditorClaims
Public Class DbMaintenanceWorker
    Implements IMaintenanceDbConnectionWorker

    Public ReadOnly Property Connection() As IDbConnection Implements GARTARO.Data.CS.Maintenance.IMaintenanceDbConnectionWorker.Connection
        Get
            Return DB.g_Connection
        End Get
    End Property

    Public Sub CloseAllConnections() Implements GARTARO.Data.CS.Maintenance.IMaintenanceDbConnectionWorker.CloseAllConnections
        StopDataTransfer()
        StopBackgroundThreads()
        CloseDbConnection()
    End Sub

    Public Sub StopDataTransfer() Implements GARTARO.Data.CS.Maintenance.IMaintenanceDbConnectionWorker.StopDataTransfer
        ' Disabling first keeps a new automatic exchange from starting once the current one is
        ' cancelled.
        AutoDataTransferManager.Instance.DisableAutomaticExchange()

        AutoDataTransferManager.Instance.CancelDataTransfer()
        ' A non-STA thread just polls every 100 ms; an STA thread, such as the UI thread, pumps
        ' messages with DoEvents while it waits so its windows stay responsive.
        If System.Threading.Thread.CurrentThread.GetApartmentState() <> System.Threading.ApartmentState.STA Then
            Do While AutoDataTransferManager.Instance.IsDataExchangeProcessing
                System.Threading.Thread.Sleep(100)
            Loop
        Else
            Do While AutoDataTransferManager.Instance.IsDataExchangeProcessing
                System.Windows.Forms.Application.DoEvents()
            Loop
        End If
    End Sub

    Public Sub StopBackgroundThreads() Implements GARTARO.Data.CS.Maintenance.IMaintenanceDbConnectionWorker.StopBackgroundThreads
        TaskScheduler.Instance.CancelAll()
        TaskScheduler.Instance.WaitWhileBusy()
    End Sub

    Public Sub StartBackgroundThreads() Implements GARTARO.Data.CS.Maintenance.IMaintenanceDbConnectionWorker.StartBackgroundThreads
        TaskScheduler.Instance.ActivateAll()
    End Sub

    Public Sub CloseDbConnection() Implements GARTARO.Data.CS.Maintenance.IMaintenanceDbConnectionWorker.CloseDbConnection
        DB.CloseDatabaseConnection(DB.g_Connection)
    End Sub

    Public Sub OpenDbConnection() Implements GARTARO.Data.CS.Maintenance.IMaintenanceDbConnectionWorker.OpenDbConnection
        Dim connection = DB.GetConnectionByConfig()
        ' The connection is opened before it is stored, so if Open throws, DB.g_Connection keeps
        ' its previous value.
        connection.Open()
        DB.g_Connection = connection
    End Sub


    Public Function GetActiveConnectionsCount() As Integer Implements GARTARO.Data.CS.Maintenance.IMaintenanceDbConnectionWorker.GetActiveConnectionsCount
        Return LegacyBO.GetActiveUserCount
    End Function
End Class
End Namespace
