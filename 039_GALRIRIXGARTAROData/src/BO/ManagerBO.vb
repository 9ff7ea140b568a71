' The business objects follow one pattern, and this file is its model: a NotInheritable class
' XxxBO in GALRIRIX.GARTARO.Data.BO with Shared members only; each read fills a new typed
' DataSet through DataAccess.Fill with parameterized SQL (@p0, @p1, ... in the order of the
' arguments) and each write hands the typed table to DataAccess.Update; every member takes an
' optional transaction last (Nothing: g_Connection) and wraps a failure in a BOException that
' names the step.
Namespace GALRIRIX.GARTARO.Data.BO

    Public NotInheritable Class ManagerBO

        Private Sub New()
        End Sub

        Public Shared Function GetAll(Optional ByVal trans As IDbTransaction = Nothing) As ManagerDS
            Try
                Dim ds As New ManagerDS()
                DataAccess.Fill(ds.Manager, "SELECT * FROM Manager ORDER BY lastname, firstname, middlename", trans)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении списка арбитражных управляющих", ex)
            End Try
        End Function

        Public Shared Function GetById(ByVal managerId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As ManagerDS
            Try
                Dim ds As New ManagerDS()
                DataAccess.Fill(ds.Manager, "SELECT * FROM Manager WHERE manager_id = @p0", trans, managerId)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении арбитражного управляющего", ex)
            End Try
        End Function

        ''' <summary>A new manager row with its own id, not yet added to the table.</summary>
        Public Shared Function NewManagerRow(ByVal ds As ManagerDS) As ManagerDS.ManagerRow
            Dim row = ds.Manager.NewManagerRow()
            row.manager_id = Guid.NewGuid()
            Return row
        End Function

        Public Shared Sub Update(ByVal ds As ManagerDS, Optional ByVal trans As IDbTransaction = Nothing)
            Try
                DataAccess.Update(ds.Manager, trans)
            Catch ex As Exception
                Throw New BOException("Ошибка при сохранении арбитражного управляющего", ex)
            End Try
        End Sub

    End Class

End Namespace
