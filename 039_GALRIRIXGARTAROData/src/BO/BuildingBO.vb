' Reads and writes the buildings of a procedure through DataAccess. Every read goes through Load,
' which appends the caller's SQL fragment to one SELECT over Building, sorts by number and wraps
' any failure in a BOException. Create and Update push the table's pending rows in one call,
' GetNextBuildingNumber supplies the number for a new building, and Delete removes a building only
' when no registry line refers to it.
Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>The buildings of a builder debtor (BuildingDS). Pattern: ManagerBO.vb.</summary>
    Public NotInheritable Class BuildingBO

        Private Sub New()
        End Sub

        Private Shared Function Load(ByVal where As String, ByVal ParamArray args() As Object) As BuildingDS
            Try
                Dim ds As New BuildingDS()
                ' The fragment is pasted right after "FROM Building b", so it may start with a
                ' JOIN as well as a WHERE; the values in args bind to @p0, @p1 and so on in order.
                DataAccess.Fill(ds.Building, "SELECT b.* FROM Building b " & where & " ORDER BY b.number", Nothing, args)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении объектов строительства", ex)
            End Try
        End Function

        Public Shared Function GetById(ByVal buildingId As Guid) As BuildingDS
            Return Load("WHERE b.building_id = @p0", buildingId)
        End Function

        Public Shared Function GetByManProc(ByVal manProcId As Guid) As BuildingDS
            Return Load("WHERE b.manproc_id = @p0", manProcId)
        End Function

        ''' <summary>The building of the registry line, or Nothing.</summary>
        Public Shared Function GetByRegistry(ByVal registryId As Guid) As BuildingDS.BuildingRow
            ' FirstOrDefault gives Nothing when the line has no building or the id matches no
            ' line.
            Return Load("JOIN CreditorRegistry cr ON cr.building_id = b.building_id WHERE cr.registry_id = @p0", registryId).Building.FirstOrDefault()
        End Function

        Public Shared Function GetNextBuildingNumber(ByVal manProcId As Guid) As Integer
            ' COALESCE makes a procedure with no buildings start at 1; with numbers 1, 2 and 5 the
            ' next is 6, so gaps are not reused.
            Return CInt(DataAccess.ExecuteScalar("SELECT COALESCE(MAX(number), 0) + 1 FROM Building WHERE manproc_id = @p0", Nothing, manProcId))
        End Function

        Public Shared Sub Create(ByVal ds As BuildingDS)
            ' Create has no separate path: it passes the whole table to the same DataAccess.Update
            ' call.
            Update(ds)
        End Sub

        Public Shared Sub Update(ByVal ds As BuildingDS)
            Try
                DataAccess.Update(ds.Building)
            Catch ex As Exception
                Throw New BOException("Ошибка при сохранении объекта строительства", ex)
            End Try
        End Sub

        ''' <summary>Deletes the object unless a line of the registry stands on it; False when one does.</summary>
        Public Shared Function Delete(ByVal buildingId As Guid) As Boolean
            ' The check and the delete are one statement; zero affected rows means a registry line
            ' uses the building or the id does not exist.
            Return DataAccess.Execute("DELETE FROM Building WHERE building_id = @p0 AND NOT EXISTS (SELECT 1 FROM CreditorRegistry WHERE building_id = @p0)", Nothing, buildingId) > 0
        End Function

    End Class

End Namespace
