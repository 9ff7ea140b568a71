Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>The debtor's property as the financial analysis lists it (DeptorsProperty). Pattern: ManagerBO.vb.</summary>
    Public NotInheritable Class DeptorsPropertyBO

        Private Sub New()
        End Sub

        ''' <summary>The procedure's property; a filter adds a condition whose values are the parameters @p1, @p2, ...</summary>
        Public Shared Function GetByFilter(ByVal manprocId As Guid, ByVal filter As String, ByVal parameters As ArrayList) As DeptorsPropertyDS
            Dim ds As New DeptorsPropertyDS()
            Dim args As New List(Of Object) From {manprocId}
            args.AddRange(parameters.Cast(Of Object)())
            DataAccess.Fill(ds.DeptorsProperty, "SELECT * FROM DeptorsProperty WHERE manproc_id = @p0" &
                            If(String.IsNullOrEmpty(filter), "", " AND (" & filter & ")") & " ORDER BY PropNumber", Nothing, args.ToArray())
            Return ds
        End Function

        ''' <summary>A new property record of the procedure, numbered after its last one; not yet added to the table.</summary>
        Public Shared Function NewDeptorsPropertyRow(ByVal ds As DeptorsPropertyDS, ByVal manprocId As Guid) As DeptorsPropertyDS.DeptorsPropertyRow
            Dim row = ds.DeptorsProperty.NewDeptorsPropertyRow()
            row.ID = Guid.NewGuid()
            row.manproc_id = manprocId
            row.PropNumber = CInt(DataAccess.ExecuteScalar("SELECT COALESCE(MAX(PropNumber), 0) FROM DeptorsProperty WHERE manproc_id = @p0", Nothing, manprocId)) + 1
            Return row
        End Function

        ''' <summary>Writes the added, changed and deleted records of the set.</summary>
        Public Shared Sub Update(ByVal ds As DeptorsPropertyDS)
            DataAccess.Update(ds.DeptorsProperty)
        End Sub

    End Class

End Namespace
