Option Explicit On
Option Strict On

Imports System.Data.OleDb

Public Class RegionCatalog

    ''' <summary>
    ''' Returns a Directory whose Regions table starts with one blank row, followed by the
    ''' regions sorted by FullName.
    ''' </summary>
    Public Shared Function LoadRegions() As Directory
        Dim da As LocationCommands
        Try
            da = New LocationCommands(Program._dbConnection)
            Dim ds = New Directory()
            ' The blank row is added before Fill, so it is always the first entry in the list.
            ds.Regions.AddRegionsRow(ds.Regions.NewRegionsRow())

            da.oleDBDA.SelectCommand = da.RegionsCommand
            da.oleDBDA.Fill(ds.Regions)

            Return ds
        Catch ex As Exception
            Throw New AppException("Ошибка при получении списка регионов", ex)
        End Try
    End Function

    Public Shared Function LoadSubRegions(ByVal RegionID As Byte) As Directory
        Dim da As LocationCommands
        Try
            da = New LocationCommands(Program._dbConnection)
            Dim ds = New Directory()
            ds.SubRegions.AddSubRegionsRow(ds.SubRegions.NewSubRegionsRow())

            da.oleDBDA.SelectCommand = da.SubRegionsCommand
            ' OleDb binds parameters by position, so only the order matters, not the
            ' @region_id name. Each call builds a new LocationCommands, so parameters never
            ' pile up on the command.
            da.oleDBDA.SelectCommand.Parameters.Add("@region_id", OleDbType.TinyInt).Value = RegionID
            da.oleDBDA.Fill(ds.SubRegions)

            Return ds
        Catch ex As Exception
            Throw New AppException("Ошибка при получении списка областей", ex)
        End Try
    End Function

End Class


Public Class LocationCommands
    Inherits TableAdapterBase

    Public RegionsCommand As OleDbCommand = New OleDbCommand()
    Public SubRegionsCommand As OleDbCommand = New OleDbCommand()

    Public Sub New(ByRef connection As OleDbConnection)
        MyBase.New(connection)
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()

        'Настраиваем команду "получение" таблицы городов
        Me.selectCommand.CommandText = "SELECT * FROM Settlements WHERE ID = @id"

        With Me.selectAllCommand
            .Connection = Me.conn
            .CommandText = "SELECT TOP 1000 S.*, R.FullName AS RegionFullName, SR.FullName AS SubRegionFullName FROM (Settlements AS S INNER JOIN Regions AS R ON S.region_id = R.ID) LEFT JOIN SubRegions AS SR ON (S.subregion_id = SR.SubRegionID) AND (S.region_id = SR.RegionID) WHERE (R.FullName LIKE @region) AND (SR.FullName IS NULL AND @subregion = '%' OR SR.FullName LIKE @subregion) AND (S.name LIKE @name) AND (S.post_index IS NULL AND @index = '%' OR S.post_index LIKE @index)"
        End With


        'Настраиваем команду на добавление
        With Me.insertCommand
            .CommandText = "INSERT INTO Settlements (name, abbreviation, region_id, subregion_id, post_index, phone_code, SettlementFullName) VALUES (?,?,?,?,?,?,?)"

            .Parameters.Add(New System.Data.OleDb.OleDbParameter("name", System.Data.OleDb.OleDbType.VarWChar, 40, "name"))
            .Parameters.Add(New System.Data.OleDb.OleDbParameter("abbreviation", System.Data.OleDb.OleDbType.VarWChar, 50, "abbreviation"))
            .Parameters.Add(New System.Data.OleDb.OleDbParameter("region_id", System.Data.OleDb.OleDbType.TinyInt, 0, "region_id"))
            .Parameters.Add(New System.Data.OleDb.OleDbParameter("subregion_id", System.Data.OleDb.OleDbType.TinyInt, 0, "subregion_id"))
            .Parameters.Add(New System.Data.OleDb.OleDbParameter("post_index", System.Data.OleDb.OleDbType.VarWChar, 6, "post_index"))
            .Parameters.Add(New System.Data.OleDb.OleDbParameter("phone_code", System.Data.OleDb.OleDbType.VarWChar, 7, "phone_code"))
            .Parameters.Add(New System.Data.OleDb.OleDbParameter("SettlementFullName", System.Data.OleDb.OleDbType.VarWChar, 60, "SettlementFullName"))
        End With

        'Настраиваем команду изменения
        With Me.updateCommand
            .CommandText = "UPDATE Settlements SET name=?, abbreviation=?, region_id=?, subregion_id=?, post_index=?, phone_code=?, SettlementFullName=? WHERE (ID = ?)"

            .Parameters.Add(New System.Data.OleDb.OleDbParameter("name", System.Data.OleDb.OleDbType.VarWChar, 40, "name"))
            .Parameters.Add(New System.Data.OleDb.OleDbParameter("abbreviation", System.Data.OleDb.OleDbType.VarWChar, 50, "abbreviation"))
            .Parameters.Add(New System.Data.OleDb.OleDbParameter("region_id", System.Data.OleDb.OleDbType.TinyInt, 0, "region_id"))
            .Parameters.Add(New System.Data.OleDb.OleDbParameter("subregion_id", System.Data.OleDb.OleDbType.TinyInt, 0, "subregion_id"))
            .Parameters.Add(New System.Data.OleDb.OleDbParameter("post_index", System.Data.OleDb.OleDbType.VarWChar, 6, "post_index"))
            .Parameters.Add(New System.Data.OleDb.OleDbParameter("phone_code", System.Data.OleDb.OleDbType.VarWChar, 7, "phone_code"))
            .Parameters.Add(New System.Data.OleDb.OleDbParameter("SettlementFullName", System.Data.OleDb.OleDbType.VarWChar, 60, "SettlementFullName"))

            'для определения строки
            .Parameters.Add(New System.Data.OleDb.OleDbParameter("ID", System.Data.OleDb.OleDbType.BigInt, 0, System.Data.ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "ID", System.Data.DataRowVersion.Original, Nothing))
        End With

        With Me.deleteCommand
            .CommandText = "DELETE FROM Settlements WHERE ID = ?"

            .Parameters.Add(New System.Data.OleDb.OleDbParameter("ID", System.Data.OleDb.OleDbType.BigInt, 0, System.Data.ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), "ID", System.Data.DataRowVersion.Original, Nothing))
        End With

        With Me.RegionsCommand
            .Connection = Me.conn
            .CommandText = "SELECT * FROM Regions ORDER BY FullName"
        End With

        With Me.SubRegionsCommand
            .Connection = Me.conn
            .CommandText = "SELECT * FROM SubRegions WHERE RegionID = @region_id ORDER BY FullName"
        End With

    End Sub

End Class
