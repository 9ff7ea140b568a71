Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>
    ''' The kinds of meeting (Assembly.type). The files name each kind in several ways; the
    ''' names of one kind share its value. 0 is the creditors' meeting and 2 the committee of
    ''' creditors (013's update steps); None (no kind) stands apart from them.
    ''' </summary>
    Public Enum AssemblyType
        None = -1
        CreditorAssembly = 0
        Creditors = 0
        Assembly = 0
        Bankrupt = 0
        KREDIT = 0
        OnMainAssembly = 0
        Неэлектронное = 0
        PublicDeveloper = 0
        CommitteeCreditor = 2
        Comittee = 2
        Committee = 2
        WorkerAssembly = 3
        Worker = 3
        EmployeeWorking = 3
        BuilderAssembly = 4
        BuilderDeveloper = 4
        Builder = 4
        Restruct = 4
        Victims = 4
        SRO = 4
        DevelopersAssembly = 5
        Developers = 5
    End Enum

    ''' <summary>
    ''' The meetings of a procedure (AssemblyDS). Pattern: ManagerBO.vb. The current meeting of a
    ''' kind is the one the procedure points to (ManagerProcedure.assembly_id and the like), else
    ''' its latest one.
    ''' </summary>
    Public NotInheritable Class AssemblyBO

        ''' <summary>A question of a meeting's agenda as the documents and bulletins use it.</summary>
        Public Class AgendaItem
            Public Property Id As Guid
            Public Property Number As String
            Public Property Title As String
            Public Property Message As String
            Public Property Result As String
            Public Property InAgenda As Boolean
            Public Property BulletinType As DBCommon.BulletinTypes
            Public Property IdBulletinUser As Guid
            Public Property IsWithSecuredCreditorVotes As Boolean
            Public Property IsPresentCalcPercent As Boolean
            ' The answer variants of a bulletin with solution options, one a line.
            Public Property Variants As String
        End Class

        Private Const CurrentFirst As String =
            " ORDER BY (a.assembly_id IN (SELECT unnest(ARRAY[mp.assembly_id, mp.builder_assembly_id, mp.comm_assembly_id, mp.worker_assembly_id]) " &
            "FROM ManagerProcedure mp WHERE mp.manproc_id = a.manproc_id)) DESC, a.assembly_date DESC NULLS LAST"

        Private Sub New()
        End Sub

        Private Shared Function Load(ByVal where As String, ByVal ParamArray args() As Object) As AssemblyDS
            Try
                Dim ds As New AssemblyDS()
                DataAccess.Fill(ds.Assembly, "SELECT a.* FROM Assembly a " & where, Nothing, args)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении собраний", ex)
            End Try
        End Function

        ''' <summary>A new meeting with its own id and an empty json; not yet added to the table.</summary>
        Public Shared Function NewAssemblyDatesRow(ByVal ds As AssemblyDS) As AssemblyDS.AssemblyRow
            Dim row = ds.Assembly.NewAssemblyRow()
            row.assembly_id = Guid.NewGuid()
            row.json = "{}"
            Return row
        End Function

        Public Shared Function GetAll() As AssemblyDS
            Return Load("ORDER BY a.assembly_date")
        End Function

        ''' <summary>The meeting with the id, or the meetings of the procedure with the id (the callers pass either).</summary>
        Public Shared Function GetByID(ByVal id As Guid) As AssemblyDS
            Dim ds = Load("WHERE a.assembly_id = @p0 OR a.manproc_id = @p0 ORDER BY a.assembly_date", id)
            ' No meeting chosen yet (a section with none): one blank meeting, as AssemblyAdapter's own constructor makes it,
            ' taken as read, so that saving it stores no second row beside the meeting that CreateNewAssembly stores.
            If id = Guid.Empty AndAlso ds.Assembly.Count = 0 Then
                Dim row = NewAssemblyDatesRow(ds)
                row.done = False
                row.incomplete = True
                row.inspection_address = False
                ds.Assembly.AddAssemblyRow(row)
                ds.AcceptChanges()
            End If
            Return ds
        End Function

        Public Shared Function GetByID(ByVal manProcId As Guid, ByVal type As AssemblyType) As AssemblyDS
            Return GetByManProcIDByType(manProcId, type)
        End Function

        Public Shared Function GetByManProcIDByType(ByVal manProcId As Guid, ByVal type As AssemblyType) As AssemblyDS
            Return Load("WHERE a.manproc_id = @p0 AND a.type = @p1 ORDER BY a.assembly_date", manProcId, CInt(type))
        End Function

        Public Shared Function GetAssembliesByManProcID(ByVal manProcId As Guid) As AssemblyDS
            Return Load("WHERE a.manproc_id = @p0 ORDER BY a.assembly_date", manProcId)
        End Function

        ''' <summary>The meetings of the procedure, the latest first.</summary>
        Public Shared Function GetByManProcIDByOrder(ByVal manProcId As Guid) As AssemblyDS
            Return Load("WHERE a.manproc_id = @p0 ORDER BY a.assembly_date DESC NULLS LAST", manProcId)
        End Function

        ''' <summary>The meetings of the kind, the latest first.</summary>
        Public Shared Function GetAssembliesByTypeAndManProcID(ByVal manProcId As Guid, ByVal type As AssemblyType) As DataTable
            Return Load("WHERE a.manproc_id = @p0 AND a.type = @p1 ORDER BY a.assembly_date DESC NULLS LAST", manProcId, CInt(type)).Assembly
        End Function

        Public Shared Function GetAssembliesForManProcId(ByVal manProcId As Guid) As DataTable
            Return Load("WHERE a.manproc_id = @p0 AND a.assembly_date IS NOT NULL ORDER BY a.assembly_date", manProcId).Assembly
        End Function

        ''' <summary>The meetings of the kind held before the date, the latest first.</summary>
        Public Shared Function GetLastAssembliesByCurrentDate(ByVal [date] As DateTime, ByVal manProcId As Guid, ByVal type As AssemblyType) As DataTable
            Return Load("WHERE a.manproc_id = @p0 AND a.type = @p1 AND a.assembly_date < @p2 ORDER BY a.assembly_date DESC", manProcId, CInt(type), [date]).Assembly
        End Function

        ''' <summary>The meetings held by the date, the latest first.</summary>
        Public Shared Function GetAssembliesByDate(ByVal [date] As DateTime, ByVal manProcId As Guid) As AssemblyDS
            Return Load("WHERE a.manproc_id = @p0 AND a.assembly_date <= @p1 ORDER BY a.assembly_date DESC", manProcId, [date])
        End Function

        Public Shared Function GetDone(ByVal manProcId As Guid) As AssemblyDS
            Return Load("WHERE a.manproc_id = @p0 AND a.done ORDER BY a.assembly_date", manProcId)
        End Function

        Public Shared Function GetFirstDoneAssembly(ByVal manProcId As Guid, ByVal type As AssemblyType) As AssemblyDS
            Return Load("WHERE a.manproc_id = @p0 AND a.type = @p1 AND a.done ORDER BY a.assembly_date LIMIT 1", manProcId, CInt(type))
        End Function

        ''' <summary>The current meeting of the kind, or Nothing.</summary>
        Public Shared Function GetCurrentAssembly(ByVal manProcId As Guid, ByVal type As AssemblyType) As AssemblyDS.AssemblyRow
            Dim ds = Load("WHERE a.manproc_id = @p0 AND a.type = @p1" & CurrentFirst & " LIMIT 1", manProcId, CInt(type))
            Return ds.Assembly.FirstOrDefault()
        End Function

        ''' <summary>The meeting of the procedure held on the date's day (empty when there is none).</summary>
        Public Shared Function GetCurrentAssembly(ByVal manProcId As Guid, ByVal [date] As DateTime) As AssemblyDS
            Return Load("WHERE a.manproc_id = @p0 AND a.assembly_date >= @p1 AND a.assembly_date < @p2" & CurrentFirst & " LIMIT 1", manProcId, [date].Date, [date].Date.AddDays(1))
        End Function

        Public Shared Function GetCurrentAssemblyWithoutType(ByVal manProcId As Guid) As AssemblyDS.AssemblyRow
            Return Load("WHERE a.manproc_id = @p0" & CurrentFirst & " LIMIT 1", manProcId).Assembly.FirstOrDefault()
        End Function

        Public Shared Function GetCurrentAssemblyID(ByVal manProcId As Guid, ByVal type As AssemblyType) As Guid
            Dim row = GetCurrentAssembly(manProcId, type)
            Return If(row Is Nothing, Guid.Empty, row.assembly_id)
        End Function

        ''' <summary>The kind of the procedure's current meeting (a creditors' meeting when it has none).</summary>
        Public Shared Function GetAssemblyType(ByVal manProcId As Guid) As AssemblyType
            Dim row = GetCurrentAssemblyWithoutType(manProcId)
            Return If(row Is Nothing OrElse row.IstypeNull(), AssemblyType.CreditorAssembly, CType(row.type, AssemblyType))
        End Function

        ''' <summary>The sum of the creditor's claims that stand in the registry at the date of the meeting.</summary>
        Public Shared Function GetReprSumma(ByVal manProcId As Guid, ByVal assemblyId As Guid, ByVal contactId As Guid) As Decimal
            Dim value = DataAccess.ExecuteScalar(
                "SELECT SUM(cc.claim_sum - COALESCE((SELECT SUM(h.sum_paid) FROM CreditorClaimHistory h WHERE h.claim_id = cc.claim_id " &
                "AND NOT COALESCE(h.is_archive, FALSE) AND h.date_paid <= a.assembly_date), 0)) " &
                "FROM CreditorClaim cc JOIN CreditorRegistry cr ON cr.registry_id = cc.registry_id JOIN Assembly a ON a.assembly_id = @p1 " &
                "WHERE cc.manproc_id = @p0 AND cr.contact_id = @p2 AND cc.include AND NOT COALESCE(cc.is_archive, FALSE) " &
                "AND cc.date_in <= a.assembly_date AND (cc.exclude_date IS NULL OR cc.exclude_date > a.assembly_date)", Nothing, manProcId, assemblyId, contactId)
            Return If(IsDBNull(value) OrElse value Is Nothing, 0D, CDec(value))
        End Function

        Public Shared Sub Create(ByVal ds As AssemblyDS)
            Update(ds)
        End Sub

        Public Shared Sub Update(ByVal ds As AssemblyDS)
            Try
                ' The page's JSON moves the cached meeting's key to the meeting it holds (AssemblyAdapter.Json): what it changed is written to that meeting.
                For Each row In ds.Assembly.Where(Function(r) r.RowState = DataRowState.Modified AndAlso Not r("assembly_id", DataRowVersion.Original).Equals(r.assembly_id)).ToList()
                    Dim changed = ds.Assembly.Columns.Cast(Of DataColumn)().Where(Function(c) c.ExtendedProperties.ContainsKey(DataAccess.DbColumnProperty) AndAlso
                                                                                    Not Equals(row(c, DataRowVersion.Original), row(c))).ToList()
                    DataAccess.Execute("UPDATE Assembly SET " & String.Join(", ", changed.Select(Function(c, i) c.ColumnName & " = @p" & i)) & " WHERE assembly_id = @p" & changed.Count,
                                       Nothing, changed.Select(Function(c) row(c)).Concat({row.assembly_id}).ToArray())
                    row.AcceptChanges()
                Next
                DataAccess.Update(ds.Assembly)
            Catch ex As Exception
                Throw New BOException("Ошибка при сохранении собрания", ex)
            End Try
        End Sub

        ''' <summary>Deletes the meeting; withLinks also forgets the procedure's pointers to it.</summary>
        Public Shared Function Delete(ByVal row As AssemblyDS.AssemblyRow, ByVal withLinks As Boolean) As Boolean
            Try
                Dim id = row.assembly_id
                If withLinks Then
                    DataAccess.Execute("UPDATE ManagerProcedure SET assembly_id = NULLIF(assembly_id, @p0), builder_assembly_id = NULLIF(builder_assembly_id, @p0), " &
                                       "comm_assembly_id = NULLIF(comm_assembly_id, @p0), worker_assembly_id = NULLIF(worker_assembly_id, @p0) WHERE manproc_id = @p1", Nothing, id, row.manproc_id)
                End If
                Return DataAccess.Execute("DELETE FROM Assembly WHERE assembly_id = @p0", Nothing, id) > 0
            Catch ex As Exception
                Throw New BOException("Ошибка при удалении собрания", ex)
            End Try
        End Function

        ''' <summary>The answer variants of the question as the bulletin's table shows them: numbered, one a line.</summary>
        Public Shared Function GetAgendaVariants(ByVal agenda As AgendaItem) As String
            If String.IsNullOrEmpty(agenda.Variants) Then Return ""
            Dim lines = agenda.Variants.Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
            Return String.Join(vbCrLf, lines.Select(Function(line, i) (i + 1) & ". " & line.Trim()))
        End Function


    End Class

End Namespace
