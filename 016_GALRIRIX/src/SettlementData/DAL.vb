' Reads settlements from the program's PostgreSQL database through Npgsql. Each SettlementLookup
' call creates a DatabaseSession, which builds fresh commands on one connection shared by all
' sessions, binds one parameter and returns a count or a filled SettlementDS. The first session
' opens the connection. A failed open is logged and rethrown as a DatabaseOperationException.
Imports Npgsql
Imports GALRIRIX.GARTARO
Imports GALRIRIX.GARTARO.Settlements
Namespace SettlementData
Friend Class SettlementLookup
    ''' <summary>
    ''' Возвращает количество населенных пунктов, соответствующих фильтру
    ''' </summary>
    ''' <param name="Filter">Строка, по которой ведется поиск. Если последний символ не %, то добавляется %</param>
    ''' <returns>Количество найденных населенных пунктов.</returns>
    Friend Shared Function CountByName(ByVal Filter As String) As Long
        Dim Adapter As New DatabaseSession()
        ' Makes the filter a prefix match: "Ab" becomes "Ab%", and "Ab%" is left unchanged. An
        ' empty filter becomes "%" and matches every name.
        If Microsoft.VisualBasic.Right(Filter, 1) <> "%" Then Filter &= "%"
        ' The command is new for each session, so the parameter is added only once.
        Adapter._countCommand.Parameters.AddWithValue("@SettName", Filter)
        Dim result As Object = Adapter._countCommand.ExecuteScalar
        If IsDBNull(result) Then Return 0
        Return CLng(result)
    End Function

    Friend Shared Function FindByName(ByVal Filter As String) As SettlementDS
        Dim DS As New SettlementDS
        Dim Adapter As New DatabaseSession()
        If Microsoft.VisualBasic.Right(Filter, 1) <> "%" Then Filter &= "%"
        Adapter._searchCommand.Parameters.AddWithValue("@SettName", Filter)
        ' The session's single adapter is pointed at whichever command this call needs before
        ' Fill.
        Adapter._adapter.SelectCommand = Adapter._searchCommand
        Adapter._adapter.Fill(DS.Settlements)
        Return DS
    End Function

    Friend Shared Function GetById(ByVal SettID As Long) As SettlementDS
        Dim DS As New SettlementDS
        Dim Adapter As New DatabaseSession()
        Adapter._byIdCommand.Parameters.AddWithValue("@SettID", SettID)
        Adapter._adapter.SelectCommand = Adapter._byIdCommand
        Adapter._adapter.Fill(DS.Settlements)
        Return DS
    End Function
End Class

Friend Class DatabaseSession
    Friend _adapter As NpgsqlDataAdapter
    Friend _byIdCommand As NpgsqlCommand
    Friend _searchCommand As NpgsqlCommand
    Friend _countCommand As NpgsqlCommand

    Private Shared log As log4net.ILog = _
    log4net.LogManager.GetLogger(GetType(DatabaseSession))

    Friend Shared _connection As NpgsqlConnection = Nothing

    Friend Sub New()
        _adapter = New NpgsqlDataAdapter
        _byIdCommand = New NpgsqlCommand
        _searchCommand = New NpgsqlCommand
        _countCommand = New NpgsqlCommand
        Me.EnsureConnection()
        With _byIdCommand
            .Connection = _connection
            ' The inner join drops settlements without a matching region. The left join keeps
            ' those without a subregion, with a null SubRegionFullName.
            .CommandText = "SELECT S.*, R.FullName AS RegionFullName, SR.FullName AS SubRegionFullName " & _
                "FROM (Settlements AS S INNER JOIN Regions AS R ON S.region_id = R.ID) " & _
                "LEFT JOIN SubRegions AS SR ON (S.subregion_id = SR.SubRegionID) AND (S.region_id = SR.RegionID) " & _
                "WHERE S.ID = @SettID"
        End With
        With _searchCommand
            .Connection = _connection
            .CommandText = "SELECT s.*, r.fullname as RegionFullName, sr.fullname as SubRegionFullName " & _
                "FROM (Settlements AS s INNER JOIN Regions AS r ON s.region_id=r.id) " & _
                "LEFT JOIN SubRegions AS sr ON (s.subregion_id=sr.subregionid) AND (s.region_id=sr.regionid) " & _
                "WHERE s.name Like @SettName"
        End With
        With _countCommand
            .Connection = _connection
            .CommandText = "SELECT COUNT(*) FROM Settlements WHERE name Like @SettName"
        End With
    End Sub

    Private Sub EnsureConnection()
        If _connection Is Nothing Then
            _connection = New NpgsqlConnection
            Try
                _connection.ConnectionString = BuildConnectionString()
                _connection.Open()
            Catch thr As System.Exception
                log.Error("Failed to open database " & Settlement.DatabasePath, thr)
                ' Cleared on failure, so the next session tries to open it again.
                _connection = Nothing
                Throw New Common.DatabaseOperationException("Ошибка при открытии базы данных:" & _
                    vbCrLf & Settlement.DatabasePath, thr)
            End Try
        End If
    End Sub

    Private Function BuildConnectionString() As String
        ' The settlements tables live in the program's PostgreSQL database (009's sql/settlements.sql).
        Return GALRIRIX.GARTARO.Data.DBCommon.GetConnectionString()
    End Function
End Class
End Namespace
