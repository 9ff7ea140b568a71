Imports GALRIRIX.Common.DataMap

Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>
    ''' Who a participant of a meeting is (AssemblyRepresentative.status); the descriptions are
    ''' the statuses of the participants as the meeting's data names them. Integer-based, as
    ''' CodeAndDescriptionAttribute.GetValueByDescription reads the values as Integer.
    ''' </summary>
    Public Enum StatusRepr
        <CodeAndDescription("к.к.", "Конкурсный кредитор")> Member = 0
        <CodeAndDescription("п.уч.д.", "Представитель учредителей (участников) должника")> Representative = 1
        <CodeAndDescription("п.с.д.", "Представитель собственника имущества должника – унитарного предприятия")> Owner = 2
        <CodeAndDescription("п.с.к.", "Представитель собрания кредиторов")> Cred_defended = 3
        <CodeAndDescription("п.р.д.", "Представитель работников должника")> Deptor_defended = 4
        <CodeAndDescription("Участник строительства", "Участник строительства")> FinancialOrganization = 5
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
        Public Shared Function GetForProcedureByStatusRow(ByVal procedure As ManagerProcedureDS.ManagerProcedureRow, ByVal status As StatusRepr, ByVal column As String,
                                                          Optional ByVal defaultValue As String = "") As Object
            Dim row = Load("WHERE manproc_id = @p0 AND status = @p1", procedure.manproc_id, CShort(status)).AssemblyRepresentative.FirstOrDefault()
            If row Is Nothing OrElse row.IsNull(column) Then Return defaultValue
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

        ''' <summary>The status as the documents write it: the participant's own wording when there is one.</summary>
        Public Shared Function GetTextStatus(ByVal status As StatusRepr, ByVal customStatus As String) As String
            If Not String.IsNullOrEmpty(customStatus) Then Return customStatus
            Return CodeAndDescriptionAttribute.GetDescription(status)
        End Function

        ''' <summary>The procedure's representatives of the debtor's participants, of its owner and of its workers.</summary>
        Public Shared Function GetForProcedureByStatusPartyOwnerWorker(ByVal manProcId As Guid) As AssemblyRepresentativeDS
            Return Load("WHERE manproc_id = @p0 AND status IN (@p1, @p2, @p3)", manProcId, CShort(StatusRepr.Representative), CShort(StatusRepr.Owner),
                        CShort(StatusRepr.Deptor_defended))
        End Function

        ' The claims that vote at a meeting held at @p1: third-queue claims (queue 10 for a builder's
        ' debtor) but the penalties (part 4), that may vote and stand in the registry at the date.
        Private Const VotingClaimsSql As String =
            "SELECT SUM(cc.claim_sum) FROM CreditorClaim cc JOIN CreditorRegistry cr ON cr.registry_id = cc.registry_id " &
            "LEFT JOIN Commitment cm ON cm.commitment_name = cc.commitment " &
            "WHERE cc.manproc_id = @p0 AND cr.queue IN (3, 10) AND cr.part <> 4 AND COALESCE(cc.canvote, TRUE) AND NOT COALESCE(cm.non_voting, FALSE) " &
            "AND cc.include AND cc.date_in <= @p1 AND (cc.exclude_date IS NULL OR cc.exclude_date > @p1) AND NOT COALESCE(cc.is_archive, FALSE)"

        ''' <summary>The creditor's share (0 to 1) of the votes at the meeting: its voting claims against all voting claims at the meeting's date.</summary>
        Public Shared Function GetReprPercent(ByVal args As RegistryTotalsArgs, ByVal assemblyId As Guid, ByVal contactId As Guid) As Double
            Dim [date] = DataAccess.ExecuteScalar("SELECT assembly_date FROM Assembly WHERE assembly_id = @p0", Nothing, assemblyId)
            If Not TypeOf [date] Is DateTime Then [date] = DateTime.Now
            Dim total = DataAccess.ExecuteScalar(VotingClaimsSql, Nothing, args.ManProcId, [date])
            Dim own = DataAccess.ExecuteScalar(VotingClaimsSql & " AND cr.contact_id = @p2", Nothing, args.ManProcId, [date], contactId)
            If IsDBNull(total) OrElse CDec(total) = 0 OrElse IsDBNull(own) Then Return 0
            Return CDbl(CDec(own) / CDec(total))
        End Function

        ''' <summary>
        ''' The creditors a representative can be chosen for: the contacts with a current line in
        ''' the procedure's registry, of the queue creditorType (0: any); with onlyIncluded only
        ''' those with a claim standing in the registry now.
        ''' </summary>
        Public Shared Function GetCreditorsForRepresentatives(ByVal onlyIncluded As Boolean, ByVal manProcId As Guid, ByVal creditorType As Byte) As ContactDS
            Try
                Dim ds As New ContactDS()
                DataAccess.Fill(ds.Contact, "SELECT c.* FROM Contact c WHERE c.contact_id IN (SELECT cr.contact_id FROM CreditorRegistry cr " &
                                "WHERE cr.manproc_id = @p0 AND NOT COALESCE(cr.is_archive, FALSE) AND (@p1 = 0 OR cr.queue = @p1) AND (NOT @p2 OR EXISTS " &
                                "(SELECT 1 FROM CreditorClaim cc WHERE cc.registry_id = cr.registry_id AND cc.include AND cc.exclude_date IS NULL AND NOT COALESCE(cc.is_archive, FALSE)))) " &
                                "ORDER BY c.shortname, c.lastname, c.firstname", Nothing, manProcId, CShort(creditorType), onlyIncluded)
                ContactBO.FillContactFullName(ds)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении списка кредиторов", ex)
            End Try
        End Function

    End Class

End Namespace
