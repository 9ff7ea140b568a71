Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>Who a participant of a meeting is (AssemblyRepresentative.status).</summary>
    Public Enum StatusRepr As Byte
        Member = 0
        Representative = 1
        Owner = 2
        Cred_defended = 3
        Deptor_defended = 4
        FinancialOrganization = 5
    End Enum

    ''' <summary>The participants and representatives registered at the meetings of a procedure (AssemblyRepresentativeDS). Pattern: ManagerBO.vb.</summary>
    Public NotInheritable Class AssemblyRepresentativeBO

        Private Sub New()
        End Sub

        Private Shared Function Load(ByVal where As String, ByVal ParamArray args() As Object) As AssemblyRepresentativeDS
            Try
                Dim ds As New AssemblyRepresentativeDS()
                DataAccess.Fill(ds.AssemblyRepresentative, "SELECT * FROM AssemblyRepresentative " & where & " ORDER BY name", Nothing, args)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении представителей", ex)
            End Try
        End Function

        ''' <summary>A new participant with its own id; not yet added to the table.</summary>
        Public Shared Function NewAssemblyRepresentativeRow(ByVal ds As AssemblyRepresentativeDS) As AssemblyRepresentativeDS.AssemblyRepresentativeRow
            Dim row = ds.AssemblyRepresentative.NewAssemblyRepresentativeRow()
            row.repr_id = Guid.NewGuid()
            Return row
        End Function

        Public Shared Function GetByID(ByVal reprId As Guid) As AssemblyRepresentativeDS
            Return Load("WHERE repr_id = @p0", reprId)
        End Function

        Public Shared Function GetForProcedure(ByVal manProcId As Guid) As AssemblyRepresentativeDS
            Return Load("WHERE manproc_id = @p0", manProcId)
        End Function

        ''' <summary>The column (by name) of the procedure's first participant with the status; "" when there is none.</summary>
        Public Shared Function GetForProcedureByStatusRow(ByVal procedure As ManagerProcedureDS.ManagerProcedureRow, ByVal status As StatusRepr, ByVal column As String) As Object
            Dim row = Load("WHERE manproc_id = @p0 AND status = @p1", procedure.manproc_id, CShort(status)).AssemblyRepresentative.FirstOrDefault()
            If row Is Nothing OrElse row.IsNull(column) Then Return String.Empty
            Return row(column)
        End Function

        ''' <summary>Writes the new participants; one already stored (the same id) is updated instead.</summary>
        Public Shared Sub Create(ByVal ds As AssemblyRepresentativeDS)
            Try
                For Each row In ds.AssemblyRepresentative.Where(Function(r) r.RowState = DataRowState.Added).ToList()
                    If Load("WHERE repr_id = @p0", row.repr_id).AssemblyRepresentative.Count > 0 Then
                        row.AcceptChanges()
                        row.SetModified()
                    End If
                Next
                DataAccess.Update(ds.AssemblyRepresentative)
            Catch ex As Exception
                Throw New BOException("Ошибка при добавлении представителя", ex)
            End Try
        End Sub

        Public Shared Sub Update(ByVal ds As AssemblyRepresentativeDS)
            Try
                DataAccess.Update(ds.AssemblyRepresentative)
            Catch ex As Exception
                Throw New BOException("Ошибка при сохранении представителя", ex)
            End Try
        End Sub

    End Class

End Namespace
