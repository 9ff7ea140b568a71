Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>
    ''' The claims of the creditors' registry (CreditorRegistryDS.CreditorClaim). Pattern:
    ''' ManagerBO.vb. A claim hangs on a registry line (creditor, queue, part); its payments are
    ''' its history (CreditorClaimHistoryBO). Reads leave out archived versions unless asked.
    ''' </summary>
    Public NotInheritable Class CreditorClaimBO

        ''' <summary>The name of contact c as the registry shows it.</summary>
        Friend Const ContactNameSql As String =
            "COALESCE(NULLIF(TRIM(c.shortname), ''), TRIM(CONCAT_WS(' ', c.lastname, c.firstname, c.middlename)))"

        ' The claim with its creditor (from the registry line) and what was paid on it.
        Private Const SelectSql As String =
            "SELECT cc.*, " & ContactNameSql & " AS _name, cr.contact_id AS _contact_id, cr.creditor_no AS _creditor_no, " &
            "cr.queue AS _queue, cr.part AS _part, lpad(cr.queue::text, 3, '0') || '.' || cr.part AS _queueString, " &
            "COALESCE(h.paid, 0) AS _sum_paid, COALESCE(cc.claim_sum, 0) - COALESCE(h.paid, 0) AS _sum_rest, " &
            "CASE WHEN COALESCE(cc.claim_sum, 0) = 0 THEN 0 ELSE round(COALESCE(h.paid, 0) * 100 / cc.claim_sum, 2) END AS _paid_percent, " &
            "CASE WHEN COALESCE(cc.claim_sum, 0) = 0 THEN 0 ELSE 100 - round(COALESCE(h.paid, 0) * 100 / cc.claim_sum, 2) END AS _rest_percent, " &
            "h.last_paid AS _last_payment_date, cc.claim_group_id IS NOT NULL AS _have_group_id, cc.exclude_date IS NOT NULL AS __exclude, " &
            "COALESCE(cm.non_voting, FALSE) AS _non_voting " &
            "FROM CreditorClaim cc JOIN CreditorRegistry cr ON cr.registry_id = cc.registry_id LEFT JOIN Contact c ON c.contact_id = cr.contact_id " &
            "LEFT JOIN (SELECT claim_id, SUM(sum_paid) AS paid, MAX(date_paid) AS last_paid FROM CreditorClaimHistory " &
            "WHERE NOT COALESCE(is_archive, FALSE) GROUP BY claim_id) h ON h.claim_id = cc.claim_id " &
            "LEFT JOIN (SELECT commitment_name, bool_or(non_voting) AS non_voting FROM Commitment GROUP BY commitment_name) cm ON cm.commitment_name = cc.commitment "

        Private Const Current As String = " AND NOT COALESCE(cc.is_archive, FALSE)"
        ' A claim counts in the registry at a date when it was included by then and not yet excluded.
        Private Const IncludedAt As String = " AND cc.include AND cc.date_in <= @p1 AND (cc.exclude_date IS NULL OR cc.exclude_date > @p1)"

        Private Sub New()
        End Sub

        Private Shared Function Load(ByVal ds As CreditorRegistryDS, ByVal where As String, ByVal trans As IDbTransaction, ByVal ParamArray args() As Object) As CreditorRegistryDS
            Try
                If ds Is Nothing Then ds = New CreditorRegistryDS()
                DataAccess.Fill(ds.CreditorClaim, SelectSql & where & " ORDER BY cr.queue, cr.part, cc.number_line, cc.claim_no", trans, args)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении требований кредиторов", ex)
            End Try
        End Function

        Private Shared Function Sum(ByVal sql As String, ByVal trans As IDbTransaction, ByVal ParamArray args() As Object) As Decimal
            Dim value = DataAccess.ExecuteScalar(sql, trans, args)
            Return If(value Is Nothing OrElse IsDBNull(value), 0D, CDec(value))
        End Function

        ''' <summary>A new claim with its own id, the first of its versions, not included yet; not added to the table.</summary>
        Public Shared Function NewCreditorClaimRow(ByVal ds As CreditorRegistryDS) As CreditorRegistryDS.CreditorClaimRow
            Dim row = ds.CreditorClaim.NewCreditorClaimRow()
            row.claim_id = Guid.NewGuid()
            row.root_id = row.claim_id
            row.is_archive = False
            row.include = False
            row.canvote = True
            row.claim_is_note_vote = False
            row.status = 0
            row.claim_sum = 0
            row.datetime_added = DateTime.Now
            Return row
        End Function

        ''' <summary>The claim and its registry line.</summary>
        Public Shared Function GetById(ByVal claimId As Guid, Optional ByVal ds As CreditorRegistryDS = Nothing, Optional ByVal trans As IDbTransaction = Nothing) As CreditorRegistryDS
            ds = Load(ds, "WHERE cc.claim_id = @p0", trans, claimId)
            Dim claim = ds.CreditorClaim.FindByclaim_id(claimId)
            If claim IsNot Nothing Then CreditorRegistryBO.GetById(claim.registry_id, ds, trans)
            Return ds
        End Function

        Public Shared Function GetAllByManProcId(ByVal manProcId As Guid, Optional ByVal withArchive As Boolean = False) As CreditorRegistryDS
            Return Load(Nothing, "WHERE cc.manproc_id = @p0 AND (@p1 OR NOT COALESCE(cc.is_archive, FALSE))", Nothing, manProcId, withArchive)
        End Function

        Friend Shared Function GetAllByRegistryId(ByVal registryId As Guid, ByVal trans As IDbTransaction) As CreditorRegistryDS
            Return Load(Nothing, "WHERE cc.registry_id = @p0" & Current, trans, registryId)
        End Function

        ''' <summary>The claims of the queue and part (queue 0: every queue).</summary>
        Public Shared Function GetList(ByVal manProcId As Guid, ByVal queue As Byte, ByVal part As Byte, Optional ByVal ds As CreditorRegistryDS = Nothing,
                                       Optional ByVal withArchive As Boolean = False, Optional ByVal trans As IDbTransaction = Nothing) As CreditorRegistryDS
            Return Load(ds, "WHERE cc.manproc_id = @p0 AND (@p1 = 0 OR cr.queue = @p1) AND (@p1 = 0 OR cr.part = @p2) AND (@p3 OR NOT COALESCE(cc.is_archive, FALSE))",
                        trans, manProcId, CShort(queue), CShort(part), withArchive)
        End Function

        ''' <summary>The claims of the queue and part that stand in the registry at the date.</summary>
        Public Shared Function GetListByQueue(ByVal manProcId As Guid, ByVal queue As Byte, ByVal part As Byte, ByVal [date] As DateTime,
                                              Optional ByVal ds As CreditorRegistryDS = Nothing) As CreditorRegistryDS
            Return Load(ds, "WHERE cc.manproc_id = @p0" & Current & IncludedAt & " AND cr.queue = @p2 AND cr.part = @p3", Nothing, manProcId, [date], CShort(queue), CShort(part))
        End Function

        ''' <summary>
        ''' The claims of the queue that stand in the registry at the date: only those of
        ''' includePart when it is not 0, and without those of excludePart when it is not 0.
        ''' </summary>
        Public Shared Function GetListByDate(ByVal manProcId As Guid, ByVal queue As Byte, ByVal [date] As DateTime, ByVal excludePart As Byte, ByVal includePart As Byte,
                                             Optional ByVal ds As CreditorRegistryDS = Nothing) As CreditorRegistryDS
            Return Load(ds, "WHERE cc.manproc_id = @p0" & Current & IncludedAt & " AND cr.queue = @p2 AND (@p3 = 0 OR cr.part <> @p3) AND (@p4 = 0 OR cr.part = @p4)",
                        Nothing, manProcId, [date], CShort(queue), CShort(excludePart), CShort(includePart))
        End Function

        ''' <summary>The claims held together by several creditors (the same claim_group_id).</summary>
        Public Shared Function GetByClaimGroupId(ByVal groupId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As CreditorRegistryDS
            Return Load(Nothing, "WHERE cc.claim_group_id = @p0" & Current, trans, groupId)
        End Function

        Public Shared Function GetByTransactionId(ByVal transactionId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As CreditorRegistryDS
            Return Load(Nothing, "WHERE cc.transaction_id = @p0" & Current, trans, transactionId)
        End Function

        Public Shared Function GetByManProcTeamId(ByVal teamId As Guid) As CreditorRegistryDS
            Return Load(Nothing, "WHERE cc.man_proc_team_id = @p0" & Current, Nothing, teamId)
        End Function

        ''' <summary>The next claim number of the procedure (in the building's list when one is given; queue 4 apart).</summary>
        Public Shared Function GetNextNumber(ByVal manProcId As Guid, ByVal buildingId As Guid, ByVal queue As Byte, Optional ByVal trans As IDbTransaction = Nothing) As Long
            Return CLng(Sum("SELECT COALESCE(MAX(cc.claim_no), 0) + 1 FROM CreditorClaim cc JOIN CreditorRegistry cr ON cr.registry_id = cc.registry_id " &
                            "WHERE cc.manproc_id = @p0 AND (@p1 = '00000000-0000-0000-0000-000000000000'::uuid OR cc.building_id = @p1) " &
                            "AND ((@p2 = 4) = (cr.queue = 4))", trans, manProcId, buildingId, CShort(queue)))
        End Function

        ''' <summary>The next line number of the claims in the queue and part (in the building's list when one is given).</summary>
        Public Shared Function GetNextNumberLine(ByVal manProcId As Guid, ByVal queue As Byte, ByVal part As Byte, ByVal buildingId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As Long
            Return CLng(Sum("SELECT COALESCE(MAX(cc.number_line), 0) + 1 FROM CreditorClaim cc JOIN CreditorRegistry cr ON cr.registry_id = cc.registry_id " &
                            "WHERE cc.manproc_id = @p0 AND cr.queue = @p1 AND cr.part = @p2 AND (@p3 = '00000000-0000-0000-0000-000000000000'::uuid OR cc.building_id = @p3)" & Current,
                            trans, manProcId, CShort(queue), CShort(part), buildingId))
        End Function

        ''' <summary>The part of the queue as stored: the two parts of queue 4 are 11 and 21, the others as given.</summary>
        Public Shared Function ConvertClaimPart(ByVal queue As Byte, ByVal part As Byte) As Byte
            If queue = 4 Then Return CByte(part * 10 + 1)
            Return part
        End Function

        ''' <summary>The claims in registry order: queue, part, line number, claim number.</summary>
        Public Shared Function SortClaims(ByVal claims() As CreditorRegistryDS.CreditorClaimRow) As CreditorRegistryDS.CreditorClaimRow()
            Return claims.OrderBy(Function(c) If(c.Is_queueNull(), 0, c._queue)).ThenBy(Function(c) If(c.Is_partNull(), 0, c._part)) _
                         .ThenBy(Function(c) If(c.Isnumber_lineNull(), 0, c.number_line)).ThenBy(Function(c) If(c.Isclaim_noNull(), 0, c.claim_no)).ToArray()
        End Function

        ''' <summary>The sum of the claims standing in the registry at the date.</summary>
        Public Shared Function GetTotalClaimSum(ByVal manProcId As Guid, ByVal [date] As DateTime) As Decimal
            Return Sum("SELECT SUM(cc.claim_sum) FROM CreditorClaim cc WHERE cc.manproc_id = @p0" & Current & IncludedAt, Nothing, manProcId, [date])
        End Function

        Public Shared Function GetTotalClaimSumInQueue(ByVal manProcId As Guid, ByVal queue As Byte, ByVal [date] As DateTime) As Decimal
            Return Sum("SELECT SUM(cc.claim_sum) FROM CreditorClaim cc JOIN CreditorRegistry cr ON cr.registry_id = cc.registry_id " &
                       "WHERE cc.manproc_id = @p0" & Current & IncludedAt & " AND cr.queue = @p2", Nothing, manProcId, [date], CShort(queue))
        End Function

        Public Shared Function GetTotalIncludeClaimCountByDate(ByVal manProcId As Guid, ByVal [date] As DateTime) As Integer
            Return CInt(Sum("SELECT COUNT(*) FROM CreditorClaim cc WHERE cc.manproc_id = @p0" & Current & IncludedAt, Nothing, manProcId, [date]))
        End Function

        Public Shared Function GetTotalCountClaimInRegistry(ByVal manProcId As Guid, ByVal queue As Byte, ByVal [date] As DateTime) As Integer
            Return CInt(Sum("SELECT COUNT(*) FROM CreditorClaim cc JOIN CreditorRegistry cr ON cr.registry_id = cc.registry_id " &
                            "WHERE cc.manproc_id = @p0" & Current & IncludedAt & " AND cr.queue = @p2", Nothing, manProcId, [date], CShort(queue)))
        End Function

        ''' <summary>Writes the new registry lines of the data set.</summary>
        Public Shared Sub CreateCreditorRegistry(ByVal ds As CreditorRegistryDS, Optional ByVal trans As IDbTransaction = Nothing)
            Try
                DataAccess.Update(ds.CreditorRegistry, trans)
            Catch ex As Exception
                Throw New BOException("Ошибка при добавлении кредитора в реестр", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Writes the data set's new registry lines, claims, history and pledges, in that order.
        ''' The callers pass an empty note.
        ''' </summary>
        Public Shared Sub Create(ByVal ds As CreditorRegistryDS, ByVal note As String, Optional ByVal trans As IDbTransaction = Nothing)
            Try
                DataAccess.Update(ds.CreditorRegistry, trans)
                DataAccess.Update(ds.CreditorClaim, trans)
                DataAccess.Update(ds.CreditorClaimHistory, trans)
                DataAccess.Update(ds.CreditorClaimPawn, trans)
            Catch ex As Exception
                Throw New BOException("Ошибка при добавлении требования кредитора", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Saves the edited claim. With createArchive the stored version (original) is kept as an
        ''' archived copy before it: the copy gets a new id, the claim keeps its id and points to the
        ''' copy with prev_id. With saveRegistry the registry lines of the data set are saved too.
        ''' </summary>
        Public Shared Sub Update(ByVal claim As CreditorRegistryDS.CreditorClaimRow, ByVal original As CreditorRegistryDS.CreditorClaimRow, ByVal createArchive As Boolean,
                                 ByVal ds As CreditorRegistryDS, Optional ByVal trans As IDbTransaction = Nothing, Optional ByVal saveRegistry As Boolean = False)
            Try
                If createArchive Then
                    Dim archive As New CreditorRegistryDS()
                    Dim copy = archive.CreditorClaim.NewCreditorClaimRow()
                    copy.ItemArray = original.ItemArray
                    copy.claim_id = Guid.NewGuid()
                    copy.is_archive = True
                    copy.next_id = claim.claim_id
                    copy.save_changed_date = DateTime.Now
                    archive.CreditorClaim.AddCreditorClaimRow(copy)
                    DataAccess.Update(archive.CreditorClaim, trans)
                    claim.prev_id = copy.claim_id
                End If
                If saveRegistry Then DataAccess.Update(ds.CreditorRegistry, trans)
                DataAccess.Update(ds.CreditorClaim, trans)
            Catch ex As Exception
                Throw New BOException("Ошибка при сохранении требования кредитора", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Deletes the claims (rows of CreditorClaim) with all their versions, history and pledges.
        ''' A claim that was paid on is deleted only with force.
        ''' </summary>
        Public Shared Function Delete(ByVal claims As IList, ByVal force As Boolean) As Boolean
            Try
                Dim rows = claims.Cast(Of CreditorRegistryDS.CreditorClaimRow)().ToList()
                If Not force AndAlso rows.Any(Function(c) CreditorClaimHistoryBO.GetSumPaid(c.claim_id, DateTime.MaxValue, Guid.Empty, False) <> 0) Then Return False
                DeleteClaims(rows.Select(Function(c) If(c.Isroot_idNull(), c.claim_id, c.root_id)), Nothing)
                DeleteClaims(rows.Select(Function(c) c.claim_id), Nothing)
                Return True
            Catch ex As Exception
                Throw New BOException("Ошибка при удалении требования кредитора", ex)
            End Try
        End Function

        ''' <summary>Deletes the claims with the ids, or whose versions start at them, with their history and pledges.</summary>
        Friend Shared Sub DeleteClaims(ByVal claimIds As IEnumerable(Of Guid), ByVal trans As IDbTransaction)
            For Each id In claimIds.ToList()
                Const claimsOf As String = "(SELECT claim_id FROM CreditorClaim WHERE claim_id = @p0 OR root_id = @p0)"
                DataAccess.Execute("DELETE FROM CreditorClaimHistory WHERE claim_id IN " & claimsOf, trans, id)
                DataAccess.Execute("DELETE FROM CreditorClaimPawn WHERE claim_id IN " & claimsOf, trans, id)
                DataAccess.Execute("DELETE FROM CreditorClaim WHERE claim_id = @p0 OR root_id = @p0", trans, id)
            Next
        End Sub

        ''' <summary>Deletes the claims that the account transactions created.</summary>
        Public Shared Sub DeleteByTransactionId(ByVal transactionIds As IEnumerable(Of Guid), Optional ByVal trans As IDbTransaction = Nothing)
            Try
                For Each transactionId In transactionIds
                    DeleteClaims(GetByTransactionId(transactionId, trans).CreditorClaim.Select(Function(c) c.claim_id), trans)
                Next
            Catch ex As Exception
                Throw New BOException("Ошибка при удалении требований по операции", ex)
            End Try
        End Sub

    End Class

End Namespace
