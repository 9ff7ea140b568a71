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
            "cr.queue AS _queue, cr.part AS _part, " &
            "COALESCE(h.paid, 0) AS _sum_paid, COALESCE(cc.claim_sum, 0) - COALESCE(h.paid, 0) AS _sum_rest, " &
            "CASE WHEN COALESCE(cc.claim_sum, 0) = 0 THEN 0 ELSE round(COALESCE(h.paid, 0) * 100 / cc.claim_sum, 2) END AS _paid_percent, " &
            "CASE WHEN COALESCE(cc.claim_sum, 0) = 0 THEN 0 ELSE 100 - round(COALESCE(h.paid, 0) * 100 / cc.claim_sum, 2) END AS _rest_percent, " &
            "h.last_paid AS _last_payment_date, cc.claim_group_id IS NOT NULL AS _have_group_id, cc.exclude_date IS NOT NULL AS __exclude, " &
            "COALESCE(cm.non_voting, FALSE) AS _non_voting, COALESCE(cc.exclude_reason, '') AS _exclude_reason " &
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
                NameQueues(ds.CreditorClaim, trans)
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

        ''' <summary>
        ''' Writes the new registry lines of the data set, its claims, and the history and pledges of
        ''' those claims. The procedure's import hands every history and pledge row to each of its two
        ''' sets (the registry's and the current claims'), so the others are left for the set of their claim.
        ''' </summary>
        Public Shared Sub CreateCreditorRegistry(ByVal ds As CreditorRegistryDS, Optional ByVal trans As IDbTransaction = Nothing)
            Try
                DataAccess.Update(ds.CreditorRegistry, trans)
                DataAccess.Update(ds.CreditorClaim, trans)
                Dim claimIds = ds.CreditorClaim.Select(Function(c) c.claim_id).ToList()
                For Each row As DataRow In ds.CreditorClaimHistory.Where(Function(h) Not claimIds.Contains(h.claim_id)).Cast(Of DataRow)() _
                        .Concat(ds.CreditorClaimPawn.Where(Function(p) Not claimIds.Contains(p.claim_id))).ToList()
                    row.AcceptChanges()
                Next
                DataAccess.Update(ds.CreditorClaimHistory, trans)
                DataAccess.Update(ds.CreditorClaimPawn, trans)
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
                ' An added claim belongs to the procedure and building of its registry line (the claim card and the imports set them there only).
                For Each claim In ds.CreditorClaim.Where(Function(c) c.RowState = DataRowState.Added AndAlso (c.Ismanproc_idNull() OrElse c.Isbuilding_idNull())).ToList()
                    Dim line = If(ds.CreditorRegistry.FindByregistry_id(claim.registry_id), CreditorRegistryBO.GetById(claim.registry_id, Nothing, trans).CreditorRegistry.FirstOrDefault())
                    If line Is Nothing Then Continue For
                    If claim.Ismanproc_idNull() Then claim("manproc_id") = line("manproc_id")
                    If claim.Isbuilding_idNull() Then claim("building_id") = line("building_id")
                Next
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

        ''' <summary>Update for a claim of a co-owners' group: the archived copy keeps the group of the stored version.</summary>
        Public Shared Sub UpdateForCoOwners(ByVal claim As CreditorRegistryDS.CreditorClaimRow, ByVal original As CreditorRegistryDS.CreditorClaimRow, ByVal createArchive As Boolean,
                                            ByVal ds As CreditorRegistryDS, Optional ByVal trans As IDbTransaction = Nothing, Optional ByVal saveRegistry As Boolean = False)
            Update(claim, original, createArchive, ds, trans, saveRegistry)
        End Sub

        ''' <summary>Adds to ds the procedure's current claims that stand in the registry at the date.</summary>
        Public Shared Sub GetListIncludedByManProcId(ByVal ds As CreditorRegistryDS, ByVal [date] As DateTime, ByVal manProcId As Guid)
            Load(ds, "WHERE cc.manproc_id = @p0" & Current & IncludedAt, Nothing, manProcId, [date])
        End Sub

        ''' <summary>The claims that were made from the group (their prev_group_id).</summary>
        Public Shared Function GetByPrevGroupId(ByVal manProcId As Guid, ByVal prevGroupId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As CreditorRegistryDS
            Return Load(Nothing, "WHERE cc.manproc_id = @p0 AND cc.prev_group_id = @p1" & Current, trans, manProcId, prevGroupId)
        End Function

        ''' <summary>The claims (percent claims) that refer to the claim or group with claim_ref_id.</summary>
        Public Shared Function GetListByClaimRefID(ByVal refId As Guid, Optional ByVal ds As CreditorRegistryDS = Nothing, Optional ByVal trans As IDbTransaction = Nothing) As CreditorRegistryDS
            Return Load(ds, "WHERE cc.claim_ref_id = @p0" & Current, trans, refId)
        End Function

        ''' <summary>Moves the percent claim onto another registry line.</summary>
        Public Shared Sub SetNewRegistryIdForPercentCoOwner(ByVal queue As Byte, ByVal claimId As Guid, ByVal registryId As Guid)
            DataAccess.Execute("UPDATE CreditorClaim SET registry_id = @p1 WHERE claim_id = @p0", Nothing, claimId, registryId)
        End Sub

        ''' <summary>Points the percent claim at the new group of the claims it is charged on.</summary>
        Public Shared Sub SetNewGroupIdForPercent(ByVal queue As Byte, ByVal claimId As Guid, ByVal groupId As Guid)
            DataAccess.Execute("UPDATE CreditorClaim SET claim_ref_id = @p1 WHERE claim_id = @p0", Nothing, claimId, groupId)
        End Sub

        ''' <summary>
        ''' Whether another current claim of the queue and part (of the building's list when one is
        ''' given) already has the line number.
        ''' </summary>
        Public Shared Function IsNumberLineExist(ByVal manProcId As Guid, ByVal buildingId As Guid, ByVal queue As Byte, ByVal part As Byte,
                                                 ByVal claimId As Guid, ByVal numberLine As String) As Boolean
            Dim line As Long
            If Not Long.TryParse(numberLine, line) Then Return False
            Return CLng(Sum("SELECT COUNT(*) FROM CreditorClaim cc JOIN CreditorRegistry cr ON cr.registry_id = cc.registry_id " &
                            "WHERE cc.manproc_id = @p0 AND cr.queue = @p1 AND cr.part = @p2 AND cc.number_line = @p3 AND cc.claim_id <> @p4 " &
                            "AND COALESCE(cc.root_id, cc.claim_id) <> @p4 AND (@p5 = '00000000-0000-0000-0000-000000000000'::uuid OR cc.building_id = @p5)" & Current,
                            Nothing, manProcId, CShort(queue), CShort(part), line, claimId, buildingId)) > 0
        End Function

        ''' <summary>
        ''' The entry date of the claim's previous version: with createArchive the stored version
        ''' becomes the previous one. Date.MinValue when there is none.
        ''' </summary>
        Public Shared Function GetPrevDate(ByVal claim As CreditorRegistryDS.CreditorClaimRow, ByVal createArchive As Boolean) As DateTime
            Dim prevId = If(createArchive, claim.claim_id, If(claim.Isprev_idNull(), Guid.Empty, claim.prev_id))
            Dim value = DataAccess.ExecuteScalar("SELECT date_in FROM CreditorClaim WHERE claim_id = @p0", Nothing, prevId)
            Return If(TypeOf value Is DateTime, CDate(value), DateTime.MinValue)
        End Function

        ''' <summary>The entry date of the claim's next version; Date.MaxValue when there is none.</summary>
        Public Shared Function GetNextDate(ByVal claim As CreditorRegistryDS.CreditorClaimRow) As DateTime
            If claim.Isnext_idNull() Then Return DateTime.MaxValue
            Dim value = DataAccess.ExecuteScalar("SELECT date_in FROM CreditorClaim WHERE claim_id = @p0", Nothing, claim.next_id)
            Return If(TypeOf value Is DateTime, CDate(value), DateTime.MaxValue)
        End Function

        ''' <summary>
        ''' The sum of the creditor's current claims of the status that stand in the registry at
        ''' the date, of the queue and part (0: any).
        ''' </summary>
        Public Shared Function GetTotalClaimSumByCreditor(ByVal manProcId As Guid, ByVal contactId As Guid, ByVal queue As Byte, ByVal [date] As DateTime,
                                                          ByVal status As Integer, ByVal part As Byte) As Decimal
            Return Sum("SELECT SUM(cc.claim_sum) FROM CreditorClaim cc JOIN CreditorRegistry cr ON cr.registry_id = cc.registry_id " &
                       "WHERE cc.manproc_id = @p0" & Current & IncludedAt & " AND cr.contact_id = @p2 AND (@p3 = 0 OR cr.queue = @p3) " &
                       "AND COALESCE(cc.status, 0) = @p4 AND (@p5 = 0 OR cr.part = @p5)",
                       Nothing, manProcId, [date], contactId, CShort(queue), status, CShort(part))
        End Function

        ''' <summary>
        ''' Marks (_is_hist) the claims of the building registry that were paid off by the date:
        ''' their payments in ds (CreditorClaimHistory) reach the building sum (else the claim sum).
        ''' </summary>
        Public Shared Sub CalculateIsHistoryForBuilding(ByVal claims As IEnumerable(Of CreditorRegistryDS.CreditorClaimRow), ByVal [date] As DateTime,
                                                        ByVal manProcId As Guid, ByVal ds As CreditorRegistryDS)
            For Each claim In claims
                Dim owed = If(claim.Isbuilding_sumNull(), If(claim.Isclaim_sumNull(), 0D, claim.claim_sum), claim.building_sum)
                Dim paid = ds.CreditorClaimHistory.Where(Function(h) Not h.Isclaim_idNull() AndAlso h.claim_id = claim.claim_id AndAlso Not h.Isdate_paidNull() AndAlso
                                                             h.date_paid <= [date] AndAlso (h.Isis_archiveNull() OrElse Not h.is_archive)) _
                                                  .Sum(Function(h) If(h.Issum_paidNull(), 0D, h.sum_paid))
                claim._is_hist = owed > 0 AndAlso paid >= owed
            Next
        End Sub

        ' A claim of current payments ("текущие платежи") stands on a registry line of queue 11 to 15
        ' (the first to fifth queue of current payments); the registry's own queues are the others.
        Friend Const CurrentQueue As String = " AND cr.queue BETWEEN 11 AND 15"
        Friend Const RegistryQueue As String = " AND cr.queue NOT BETWEEN 11 AND 15"
        ' The claims held "за реестром" stand on the lines of queues 41 to 44.
        Private Const OutRegistryQueue As String = " AND cr.queue BETWEEN 41 AND 44"

        ''' <summary>
        ''' Fills the table with the rows of the query (its own parameters @p0...) that pass the
        ''' grid's filter: an object with FilterWhere (" WHERE ..." over the columns of the rows, as
        ''' Registry.column) and FilterParams (its IDbDataParameters). Nothing: no filter.
        ''' </summary>
        Friend Shared Sub FillFiltered(ByVal table As DataTable, ByVal sql As String, ByVal orderBy As String, ByVal filter As Object, ByVal ParamArray args() As Object)
            Dim where As String = If(filter Is Nothing, Nothing, CStr(filter.FilterWhere))
            Using command = DataAccess.CreateCommand("SELECT * FROM (" & sql & ") Registry " & where & " ORDER BY " & orderBy, Nothing, args)
                If filter IsNot Nothing AndAlso filter.FilterParams IsNot Nothing Then
                    For Each source As IDataParameter In filter.FilterParams
                        Dim parameter = command.CreateParameter()
                        parameter.ParameterName = source.ParameterName
                        parameter.Value = If(source.Value, DBNull.Value)
                        command.Parameters.Add(parameter)
                    Next
                End If
                Dim adapter = DbProviderFactories.GetFactory(command.Connection).CreateDataAdapter()
                adapter.SelectCommand = command
                adapter.Fill(table)
            End Using
            If table.Columns.Contains("_queueString") Then NameQueues(table, Nothing)
        End Sub

        ''' <summary>
        ''' Gives each row its queue's name (_queueString) as the registry's column and groups show
        ''' it: RegistryQueueName of its queue and part, for the builder debtor of its procedure
        ''' with the third queue as the fourth. A row unchanged before stays unchanged.
        ''' </summary>
        Friend Shared Sub NameQueues(ByVal table As DataTable, ByVal trans As IDbTransaction)
            Dim builders As New Dictionary(Of Guid, Boolean)
            For Each row As DataRow In table.Rows
                If row.RowState = DataRowState.Deleted OrElse row.IsNull("_queue") OrElse row.IsNull("_part") OrElse row.IsNull("manproc_id") Then Continue For
                Dim manprocId = CType(row("manproc_id"), Guid)
                If Not builders.ContainsKey(manprocId) Then
                    builders(manprocId) = CBool(DataAccess.ExecuteScalar("SELECT EXISTS (SELECT 1 FROM ManagerProcedure MP JOIN Deptor D ON D.deptor_id = MP.deptor_id " &
                        "WHERE MP.manproc_id = @p0 AND lower(trim(D.category)) = @p1)", trans, manprocId, DeptorBO.BuilderCategory))
                End If
                Dim unchanged = row.RowState = DataRowState.Unchanged
                row("_queueString") = Common.StringUtils.RegistryQueueName(CByte(row("_queue")), CByte(row("_part")), builders(manprocId))
                If unchanged Then row.AcceptChanges()
            Next
        End Sub

        ''' <summary>
        ''' The claims of current payments of the queue (0: all five; 1 to 5 or 11 to 15: that
        ''' one); noArchive leaves out archived versions, withPaid False leaves out paid-off claims.
        ''' </summary>
        Public Shared Function GetListCurrent(ByVal manProcId As Guid, ByVal ds As CreditorRegistryDS, ByVal queue As Byte, ByVal noArchive As Boolean,
                                              Optional ByVal withPaid As Boolean = True) As CreditorRegistryDS
            If queue > 0 AndAlso queue <= 5 Then queue = CByte(queue + 10)
            Return Load(ds, "WHERE cc.manproc_id = @p0" & CurrentQueue & " AND (@p1 = 0 OR cr.queue = @p1) AND NOT (@p2 AND COALESCE(cc.is_archive, FALSE)) " &
                        "AND (@p3 OR COALESCE(cc.claim_sum, 0) - COALESCE(h.paid, 0) > 0)", Nothing, manProcId, CShort(queue), noArchive, withPaid)
        End Function

        ''' <summary>
        ''' The claims list of the registry page: the queue and part (0: any) and the grid's filter;
        ''' withCurrent adds the claims of current payments, noArchive leaves out archived versions.
        ''' The paid sums are always read (withPaid only says whether the grid shows them).
        ''' </summary>
        Public Shared Function GetFilteredList(ByVal manProcId As Guid, ByVal ds As CreditorRegistryDS, ByVal queue As Byte, ByVal part As Byte, ByVal withPaid As Boolean,
                                        ByVal withCurrent As Boolean, ByVal noArchive As Boolean, ByVal filter As Object) As CreditorRegistryDS
            Try
                If ds Is Nothing Then ds = New CreditorRegistryDS()
                FillFiltered(ds.CreditorClaim, SelectSql & "WHERE cc.manproc_id = @p0 AND (@p1 = 0 OR cr.queue = @p1) AND (@p2 = 0 OR cr.part = @p2) " &
                             "AND (@p3 OR cr.queue NOT BETWEEN 11 AND 15) AND cr.queue <> 100 AND NOT (@p4 AND COALESCE(cc.is_archive, FALSE))",
                             "_queue, _part, number_line, claim_no", filter, manProcId, CShort(queue), CShort(part), withCurrent, noArchive)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении требований кредиторов", ex)
            End Try
        End Function

        ''' <summary>The creditor's registry claims of the part and status (queue 0: any) that stand in the registry at the date.</summary>
        Public Shared Function GetListByCreditorID(ByVal manProcId As Guid, ByVal contactId As Guid, ByVal part As Integer, ByVal [date] As DateTime,
                                                   ByVal status As Integer, ByVal queue As Byte, ByVal ds As CreditorRegistryDS) As CreditorRegistryDS
            Return Load(ds, "WHERE cc.manproc_id = @p0" & Current & IncludedAt & RegistryQueue & " AND cr.contact_id = @p2 AND cr.part = @p3 " &
                        "AND COALESCE(cc.status, 0) = @p4 AND (@p5 = 0 OR cr.queue = @p5)", Nothing, manProcId, [date], contactId, CShort(part), status, CShort(queue))
        End Function

        ' The creditor's registry claims that were entered but not included.
        Private Const NotIncluded As String = " AND cr.contact_id = @p1 AND NOT COALESCE(cc.include, FALSE)" & Current & RegistryQueue

        Public Shared Function GetNotIncludedListByCreditorID(ByVal manProcId As Guid, ByVal contactId As Guid, ByVal ds As CreditorRegistryDS) As CreditorRegistryDS
            Return Load(ds, "WHERE cc.manproc_id = @p0" & NotIncluded, Nothing, manProcId, contactId)
        End Function

        Public Shared Function GetTotalClaimSumByNotIncludedCreditor(ByVal manProcId As Guid, ByVal contactId As Guid) As Decimal
            Return Sum("SELECT SUM(cc.claim_sum) FROM CreditorClaim cc JOIN CreditorRegistry cr ON cr.registry_id = cc.registry_id WHERE cc.manproc_id = @p0" & NotIncluded,
                       Nothing, manProcId, contactId)
        End Function

        ''' <summary>The sum of the claims held "за реестром" (queues 41 to 44) that stand at the date.</summary>
        Public Shared Function GetClaimSumOutRegistry(ByVal manProcId As Guid, ByVal [date] As DateTime) As Decimal
            Return Sum("SELECT SUM(cc.claim_sum) FROM CreditorClaim cc JOIN CreditorRegistry cr ON cr.registry_id = cc.registry_id " &
                       "WHERE cc.manproc_id = @p0" & Current & IncludedAt & OutRegistryQueue, Nothing, manProcId, [date])
        End Function

        ''' <summary>Every current claim of every procedure, for the search index.</summary>
        Public Shared Function GetAllForSearch() As CreditorRegistryDS
            Return Load(Nothing, "WHERE NOT COALESCE(cc.is_archive, FALSE)", Nothing)
        End Function

        ''' <summary>The current claims of the building's list.</summary>
        Public Shared Function GetByBuilding(ByVal buildingId As Guid, ByVal ds As CreditorRegistryDS, ByVal trans As IDbTransaction) As CreditorRegistryDS
            Return Load(ds, "WHERE cc.building_id = @p0" & Current, trans, buildingId)
        End Function

        ''' <summary>The current claims of the building's list that stand in it at the date.</summary>
        Public Shared Function GetByBuildingIncluded(ByVal buildingId As Guid, ByVal [date] As DateTime, ByVal ds As CreditorRegistryDS, ByVal trans As IDbTransaction) As CreditorRegistryDS
            Return Load(ds, "WHERE cc.building_id = @p0" & Current & IncludedAt, trans, buildingId, [date])
        End Function

        ' What a copy of a claim takes over: its content, not its identity, place or versions.
        Private Shared ReadOnly ClaimContentColumns As String() = {"commitment", "claim", "reason", "note", "comment", "claim_sum", "claim_date", "date_in",
            "receipt_date", "include", "exclude_date", "exclude_reason", "status", "claim_ref_id", "canvote", "claim_is_note_vote", "perc_rate", "perc_period"}
        Private Shared ReadOnly BuildingColumns As String() = {"building_id", "building_info", "building_sum", "building_rest"}

        ''' <summary>Copies the content of the claim (what the creditor claims, sums, dates, inclusion) onto the other claim.</summary>
        Public Shared Sub CloneFieldValue(ByVal source As CreditorRegistryDS.CreditorClaimRow, ByVal target As CreditorRegistryDS.CreditorClaimRow)
            For Each column In ClaimContentColumns
                target(column) = source(column)
            Next
        End Sub

        ''' <summary>Copies the claim's content and its place in a building's list onto the other claim.</summary>
        Public Shared Sub CloneBuildingClaimFieldValue(ByVal source As CreditorRegistryDS.CreditorClaimRow, ByVal target As CreditorRegistryDS.CreditorClaimRow)
            CloneFieldValue(source, target)
            For Each column In BuildingColumns
                target(column) = source(column)
            Next
        End Sub

        ''' <summary>The name of the creditor of the claim.</summary>
        Public Shared Function GetCreditorNameByClaimId(ByVal claimId As Guid, ByVal trans As IDbTransaction) As String
            Dim value = DataAccess.ExecuteScalar("SELECT " & ContactNameSql & " FROM CreditorClaim cc JOIN CreditorRegistry cr ON cr.registry_id = cc.registry_id " &
                                                 "JOIN Contact c ON c.contact_id = cr.contact_id WHERE cc.claim_id = @p0", trans, claimId)
            Return If(TypeOf value Is String, CStr(value), String.Empty)
        End Function

        ''' <summary>The text of the notice that the manager received the creditor's claim.</summary>
        Public Shared Function GetMessageDemand(ByVal procedure As ManagerProcedureDS.ManagerProcedureRow, ByVal claim As CreditorRegistryDS.CreditorClaimRow,
                                                ByVal creditor As ContactDS.ContactRow) As String
            Dim text As New StringBuilder("Получено требование кредитора")
            If Not creditor.IsshortnameNull() Then text.Append(" ").Append(creditor.shortname)
            If Not creditor.IsinnNull() Then text.Append(" (ИНН ").Append(creditor.inn).Append(")")
            If Not claim.Isreceipt_dateNull() Then text.Append(" от ").Append(claim.receipt_date.ToString("dd.MM.yyyy"))
            If Not claim.Isclaim_sumNull() Then text.Append(" в размере ").Append(claim.claim_sum.ToString("N2")).Append(" руб.")
            If Not claim.IsclaimNull() Then text.Append(" Требование: ").Append(claim.claim).Append(".")
            If Not claim.IsreasonNull() Then text.Append(" Основание: ").Append(claim.reason).Append(".")
            Return text.ToString()
        End Function

        ''' <summary>
        ''' Writes the registry lines and claims of an imported creditor in one transaction. With
        ''' toExistingLine (the additional claims of the third queue) the claims go onto the
        ''' creditor's existing line of the queue and part instead of the imported one, if it has one.
        ''' </summary>
        Public Shared Sub CreateImportData(ByVal ds As CreditorRegistryDS, ByVal toExistingLine As Boolean)
            Using trans = DBCommon.GetConnection().BeginTransaction()
                If toExistingLine Then
                    For Each line In ds.CreditorRegistry.Where(Function(r) r.RowState = DataRowState.Added).ToList()
                        Dim existing = CreditorRegistryBO.GetByCreditor(line.manproc_id, line.queue, line.part, line.contact_id, Nothing, False, trans).CreditorRegistry
                        If existing.Count = 0 Then Continue For
                        For Each claim In ds.CreditorClaim.Where(Function(c) c.registry_id = line.registry_id)
                            claim.registry_id = existing(0).registry_id
                        Next
                        line.AcceptChanges()
                    Next
                End If
                Create(ds, "", trans)
                trans.Commit()
            End Using
        End Sub

        ''' <summary>
        ''' Moves the claim of current payments (the claim and its line in ds) to another queue of
        ''' current payments: onto the creditor's line of that queue, which is made when missing.
        ''' </summary>
        Public Shared Sub MoveCurrentClaimToOtherQueue(ByVal ds As CreditorRegistryDS, ByVal queue As Byte, ByVal manProcId As Guid)
            Dim claim = ds.CreditorClaim(0)
            Dim line = ds.CreditorRegistry.FindByregistry_id(claim.registry_id)
            Dim target = CreditorRegistryBO.GetByCreditor(manProcId, queue, 0, line.contact_id)
            Dim registryId As Guid
            If target.CreditorRegistry.Count > 0 Then
                registryId = target.CreditorRegistry(0).registry_id
            Else
                Dim newLine = CreditorRegistryBO.NewCreditorRegistryRow(target)
                newLine.manproc_id = manProcId
                newLine.contact_id = line.contact_id
                newLine.queue = queue
                newLine.creditor_no = CreditorRegistryBO.GetNextCreditorNumber(manProcId, line.contact_id, Nothing)
                newLine.number_line = CreditorRegistryBO.GetNextNumberLine(manProcId, queue, 0)
                newLine.date_in = If(line.Isdate_inNull(), DateTime.Now, line.date_in)
                target.CreditorRegistry.AddCreditorRegistryRow(newLine)
                CreateCreditorRegistry(target)
                registryId = newLine.registry_id
            End If
            DataAccess.Execute("UPDATE CreditorClaim SET registry_id = @p1, number_line = @p2 WHERE claim_id = @p0", Nothing,
                               claim.claim_id, registryId, GetNextNumberLine(manProcId, queue, 0, Guid.Empty))
        End Sub

        ''' <summary>The claim of current payments made from an expense takes over the expense's date, sum and category.</summary>
        Public Shared Sub UpdateCurrentClaimByTransaction(ByVal claimId As Guid, ByVal [date] As DateTime, ByVal sum As Double, ByVal category As String, ByVal trans As IDbTransaction)
            DataAccess.Execute("UPDATE CreditorClaim SET date_in = @p1, claim_date = @p1, claim_sum = @p2, commitment = @p3 WHERE claim_id = @p0", trans,
                               claimId, [date], CDec(sum), category)
        End Sub

        Public Shared Sub UpdateCurrentClaimCommitmentByTransaction(ByVal claimId As Guid, ByVal category As String, ByVal trans As IDbTransaction)
            DataAccess.Execute("UPDATE CreditorClaim SET commitment = @p1 WHERE claim_id = @p0", trans, claimId, category)
        End Sub

        ''' <summary>The claims of ds (current versions) as the distribution of a sum sees them; totalSum gets what is left to pay on them.</summary>
        Public Shared Function CalculateForDistributeClaim(ByVal ds As CreditorRegistryDS, ByRef totalSum As Decimal) As List(Of ClaimInfo)
            Dim result As New List(Of ClaimInfo)
            For Each claim In SortClaims(ds.CreditorClaim.Where(Function(c) c.Isis_archiveNull() OrElse Not c.is_archive).ToArray())
                result.Add(New ClaimInfo With {
                    .ClaimID = claim.claim_id,
                    .Name = If(claim.Is_nameNull(), "", claim._name),
                    .CreditorName = If(claim.Is_nameNull(), "", claim._name),
                    .Status = If(claim.IsstatusNull(), 0, claim.status),
                    .DateIn = If(claim.Isdate_inNull(), DateTime.MinValue, claim.date_in),
                    .ClaimSum = If(claim.Isclaim_sumNull(), 0D, claim.claim_sum),
                    .PaidSum = If(claim.Is_sum_paidNull(), 0D, claim._sum_paid)})
            Next
            totalSum = result.Sum(Function(c) c.RestSum)
            Return result
        End Function

        ''' <summary>Shares the sum among the claims in proportion to what is left to pay on each, never more than that.</summary>
        Public Shared Sub CalculatePaidSumForDemands(ByVal claims As List(Of ClaimInfo), ByVal sum As Decimal)
            Dim totalRest = claims.Sum(Function(c) c.RestSum)
            For Each claim In claims
                claim.SumToPaid = If(totalRest <= 0, 0D, Math.Min(claim.RestSum, Decimal.Round(sum * claim.RestSum / totalRest, 2)))
            Next
        End Sub

        ''' <summary>
        ''' The payments of the distribution as new (unsaved) history lines, one per claim with a
        ''' sum to pay; with calculate the sum is shared among the claims first.
        ''' </summary>
        Public Shared Function DistributeClaimCurrent(ByVal calculate As Boolean, ByVal claims As List(Of ClaimInfo), ByVal sum As Double, ByVal datePaid As DateTime,
                                                      ByVal comment As String) As CreditorRegistryDS
            If calculate Then CalculatePaidSumForDemands(claims, CDec(sum))
            Dim ds As New CreditorRegistryDS()
            For Each claim In claims.Where(Function(c) c.SumToPaid <> 0D)
                Dim row = CreditorClaimHistoryBO.NewCreditorClaimHistoryRow(ds)
                row.claim_id = claim.ClaimID
                row.date_in = DateTime.Now
                row.date_paid = datePaid
                row.sum_paid = claim.SumToPaid
                row.sum_rest = claim.RestSum - claim.SumToPaid
                row.comment = comment
                row.number_line = CreditorClaimHistoryBO.GetNextNumberLineAndExclude(datePaid, claim.ClaimID)
                ds.CreditorClaimHistory.AddCreditorClaimHistoryRow(row)
            Next
            Return ds
        End Function

    End Class

End Namespace
