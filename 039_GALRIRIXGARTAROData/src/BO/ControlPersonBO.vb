Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>The controlling persons of a procedure. Pattern: ManagerBO.vb.</summary>
    Public NotInheritable Class ControlPersonBO

        Private Sub New()
        End Sub

        Public Shared Function GetAllByManprocId(ByVal manprocId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As ControlPersonDS
            Try
                Dim ds As New ControlPersonDS()
                DataAccess.Fill(ds.ControlPerson, "SELECT * FROM ControlPerson WHERE manproc_id = @p0 ORDER BY control_person_id", trans, manprocId)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении контролирующих лиц", ex)
            End Try
        End Function

        ''' <summary>The largest id in use, 0 when there is none (new rows number on from it).</summary>
        Public Shared Function GetLastId(Optional ByVal trans As IDbTransaction = Nothing) As Integer
            Return CInt(DataAccess.ExecuteScalar("SELECT COALESCE(MAX(control_person_id), 0) FROM ControlPerson", trans))
        End Function

        Public Shared Sub AddControlPerson(ByVal ds As ControlPersonDS, Optional ByVal trans As IDbTransaction = Nothing)
            DataAccess.Update(ds.ControlPerson, trans)
        End Sub

        ''' <summary>The procedure's controlling persons as the request forms send them to the page: per person its columns by name.</summary>
        Public Shared Function GetControlPersonInfo(ByVal manprocId As Guid) As ArrayList
            Dim persons As New ArrayList()
            For Each row In GetAllByManprocId(manprocId).ControlPerson
                persons.Add(row.Table.Columns.Cast(Of DataColumn)().ToDictionary(Function(c) c.ColumnName, Function(c) If(row.IsNull(c), Nothing, row(c))))
            Next
            Return persons
        End Function

    End Class

End Namespace
