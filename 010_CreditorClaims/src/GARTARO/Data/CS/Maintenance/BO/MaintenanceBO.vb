Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data.BO

Namespace GARTARO.Data.CS.Maintenance.BO

''' <summary>
''' The schedule of the database maintenance: it falls due a month after the last one (the backup
''' date the database keeps, DATEBACKUP); a database never maintained is due at once.
''' </summary>
Public Class MaintenanceBO

    Private ReadOnly _connection As IDbConnection

    Public Sub New(ByVal connection As IDbConnection)
        _connection = connection
    End Sub

    ''' <summary>Writes the date the next maintenance falls due to Settings.NextMaintenanceRunDate.</summary>
    Public Sub RecalculateNextMaintenanceDate()
        Dim lastRun As DateTime
        If DateTime.TryParse(SystemBO.GetSystemTableValue("DATEBACKUP", _connection), Globalization.CultureInfo.CreateSpecificCulture("ru-RU"), Globalization.DateTimeStyles.None, lastRun) Then
            Settings.Instance.NextMaintenanceRunDate = lastRun.Date.AddMonths(1)
        Else
            Settings.Instance.NextMaintenanceRunDate = Date.Now.Date
        End If
    End Sub

End Class

End Namespace
