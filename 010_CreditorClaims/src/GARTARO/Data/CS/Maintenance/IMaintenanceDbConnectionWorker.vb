Namespace GARTARO.Data.CS.Maintenance
    ''' <summary>
    ''' What the database maintenance needs of the running program: its connection, stopping and
    ''' restarting the data exchange and background tasks, closing and reopening the connection,
    ''' and the count of users connected.
    ''' </summary>
    Public Interface IMaintenanceDbConnectionWorker
        ReadOnly Property Connection As IDbConnection
        Sub CloseAllConnections()
        Sub StopDataTransfer()
        Sub StopBackgroundThreads()
        Sub StartBackgroundThreads()
        Sub CloseDbConnection()
        Sub OpenDbConnection()
        Function GetActiveConnectionsCount() As Integer
    End Interface
End Namespace
