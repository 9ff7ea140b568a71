' Tests SettlementRepository and RegionCatalog against the database through the connection in
' Program._dbConnection. The constructor opens that connection only if no earlier test has opened
' it. Each test saves settlements under its instance's random name, searches for them, and Dispose
' deletes every row with that name. Searches pick out this test's rows by the name, so rows
' already in the database do not disturb them.
Imports App.Errors

''' <summary>
''' Сохранение и поиск населенных пунктов через SettlementRepository, как это делают
''' SettlementForm и MainForm, на базе, которую готовит scripts/db.sh (регион 18 и его район 1
''' есть в начальных данных).
''' </summary>
Public Class SettlementRepositoryTests
    Implements IDisposable

    ''' <summary>
    ''' Eight hex characters from a new Guid make the name unique per test instance, which lets
    ''' Dispose delete only this test's rows.
    ''' </summary>
    Private ReadOnly _name As String = "Тестовка" & Guid.NewGuid().ToString("N").Substring(0, 8)

    Public Sub New()
        ' Как Program.Main: настройки дают строку соединения, соединение открыто на все время работы.
        If Program._dbConnection Is Nothing Then
            AppSettings.Instance.LoadWindowState()
            Program._dbConnection = New Npgsql.NpgsqlConnection(AppSettings.Instance.ConnectionString)
            Program._dbConnection.Open()
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Runs on the shared connection, so it depends on the constructor having opened it.
        Using cmd As New Npgsql.NpgsqlCommand("DELETE FROM Settlements WHERE name = @name", Program._dbConnection)
            cmd.Parameters.AddWithValue("name", _name)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Builds an unsaved dataset holding one new row. Region 18 exists in the database; a
    ''' subRegionId of 0 stands for no district, as the first test's null SubRegionFullName shows.
    ''' </summary>
    Private Function NewSettlement(ByVal regionId As Byte, ByVal subRegionId As Byte) As Directory
        Dim ds As New Directory()
        Dim dr As Directory.SettlementRow = ds.Settlements.NewSettlementsRow()
        dr("name") = _name
        dr("abbreviation") = "деревня"
        dr.region_id = regionId
        dr.subregion_id = subRegionId
        dr("post_index") = "427099"
        dr("SettlementFullName") = "деревня " & _name
        ds.Settlements.AddSettlementsRow(dr)
        Return ds
    End Function

    <Fact>
    Public Sub SavedSettlementIsFoundBySearchByRegion()
        Dim id As Long = SettlementRepository.InsertSettlement(NewSettlement(18, 0))

        ' Searches by the region's full name alone.
        Dim found As Directory = SettlementRepository.SearchSettlements("Удмуртская Республика")

        ' Single fails if the name matched no row or more than one, so this also checks that the
        ' insert happened exactly once.
        Dim row As DataRow = found.Settlements.Rows.Cast(Of DataRow)().Single(Function(r) r("name").Equals(_name))
        Assert.Equal(id, CLng(row("ID")))
        Assert.Equal("Удмуртская Республика", row("RegionFullName"))
        Assert.True(row.IsNull("SubRegionFullName"))
    End Sub

    <Fact>
    Public Sub EditedSettlementIsSavedUnderItsId()
        Dim id As Long = SettlementRepository.InsertSettlement(NewSettlement(18, 0))
        ' The row is loaded by id, and its index and district are changed, so UpdateSettlement
        ' must write them back to that same id.
        Dim ds As Directory = SettlementRepository.LoadSettlement(id)
        ds.Settlements(0)("post_index") = "427098"
        ds.Settlements(0).subregion_id = 1

        SettlementRepository.UpdateSettlement(ds)

        ' An empty region argument leaves that filter out. Finding exactly one row by district,
        ' name and the new index shows both changes were saved.
        Dim found As Directory = SettlementRepository.SearchSettlements("", "Завьяловский", _name, "427098")
        Assert.Equal(1, found.Settlements.Count)
        Assert.Equal("Завьяловский район", found.Settlements(0)("SubRegionFullName"))
    End Sub

    <Fact>
    Public Sub SearchMatchesPrefixesInAnyCase()
        SettlementRepository.InsertSettlement(NewSettlement(18, 0))

        ' A lowercase region prefix and the first six letters of the name in uppercase must still
        ' match.
        Dim found As Directory = SettlementRepository.SearchSettlements("удмуртская", "", _name.ToUpper().Substring(0, 6))

        Assert.Contains(found.Settlements.Rows.Cast(Of DataRow)(), Function(r) r("name").Equals(_name))
    End Sub

    <Fact>
    Public Sub DistrictFilterLeavesOutSettlementsWithoutDistrict()
        SettlementRepository.InsertSettlement(NewSettlement(18, 0))

        Dim found As Directory = SettlementRepository.SearchSettlements("Удмуртская", "Завьяловский")

        ' Checking for other rows first makes sure the missing row is not explained by an empty
        ' result.
        Assert.NotEmpty(found.Settlements.Rows)
        Assert.DoesNotContain(found.Settlements.Rows.Cast(Of DataRow)(), Function(r) r("name").Equals(_name))
    End Sub

    <Fact>
    Public Sub RefusedInsertLeavesNothingBehind()
        ' Региона 99 нет в Regions: база отказывает, транзакция откатывается.
        Dim ex As AppException = Assert.Throws(Of AppException)(Function() SettlementRepository.InsertSettlement(NewSettlement(99, 0)))

        ' The search by name finding nothing shows the failed insert was rolled back and left no
        ' row.
        Assert.Equal("Ошибка при создании записи", ex.Message)
        Assert.Empty(SettlementRepository.SearchSettlements("", "", _name).Settlements.Rows)
    End Sub

    <Fact>
    Public Sub RegionListsStartWithBlankRow()
        Dim regions As Directory = RegionCatalog.LoadRegions()
        Dim subRegions As Directory = RegionCatalog.LoadSubRegions(18)

        ' Both lists begin with a row whose FullName is null, which serves as an empty choice.
        Assert.True(regions.Regions.Rows(0).IsNull("FullName"))
        Assert.Contains(regions.Regions.Rows.Cast(Of DataRow)(), Function(r) r("FullName").Equals("Удмуртская Республика"))
        Assert.True(subRegions.SubRegions.Rows(0).IsNull("FullName"))
        Assert.Contains(subRegions.SubRegions.Rows.Cast(Of DataRow)(), Function(r) r("FullName").Equals("Завьяловский район"))
    End Sub

End Class
