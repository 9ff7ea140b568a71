Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>
    ''' The creditors of a procedure's registry (CreditorRegistryDS.CreditorRegistry): one line per
    ''' creditor, queue and part. Pattern: ManagerBO.vb. Reads leave out archived versions.
    ''' </summary>
    Public NotInheritable Class CreditorRegistryBO

        ' The registry line with the creditor's name and the totals of its current claims.
        Friend Const SelectSql As String =
            "SELECT cr.*, " & CreditorClaimBO.ContactNameSql & " AS _name, " & CreditorClaimBO.ContactNameSql & " AS name_grid, " &
            "cr.contact_id AS _contact_id, cr.creditor_no AS _creditor_no, cr.queue AS _queue, cr.part AS _part, " &
            "lpad(cr.queue::text, 3, '0') || '.' || cr.part AS _queueString, " &
            "CASE WHEN cr.is_moved THEN 4 WHEN cr.is_archive THEN 3 ELSE 0 END AS _registry_state, " &
            "COALESCE(t.claim_sum, 0) AS _claim_sum, COALESCE(t.paid, 0) AS _paid_sum, " &
            "COALESCE(t.claim_sum, 0) - COALESCE(t.paid, 0) AS _sum_rest, " &
            "CASE WHEN COALESCE(t.claim_sum, 0) = 0 THEN 0 ELSE round(COALESCE(t.paid, 0) * 100 / t.claim_sum, 2) END AS _paid_percent, " &
            "CASE WHEN COALESCE(t.claim_sum, 0) = 0 THEN 0 ELSE 100 - round(COALESCE(t.paid, 0) * 100 / t.claim_sum, 2) END AS _rest_percent " &
            "FROM CreditorRegistry cr LEFT JOIN Contact c ON c.contact_id = cr.contact_id " &
            "LEFT JOIN (SELECT cc.registry_id, SUM(cc.claim_sum) AS claim_sum, SUM(COALESCE(h.paid, 0)) AS paid FROM CreditorClaim cc " &
            "LEFT JOIN (SELECT claim_id, SUM(sum_paid) AS paid FROM CreditorClaimHistory WHERE NOT COALESCE(is_archive, FALSE) GROUP BY claim_id) h ON h.claim_id = cc.claim_id " &
            "WHERE NOT COALESCE(cc.is_archive, FALSE) AND cc.include GROUP BY cc.registry_id) t ON t.registry_id = cr.registry_id "

        Private Sub New()
        End Sub

        Private Shared Function Load(ByVal ds As CreditorRegistryDS, ByVal where As String, ByVal trans As IDbTransaction, ByVal ParamArray args() As Object) As CreditorRegistryDS
            Try
                If ds Is Nothing Then ds = New CreditorRegistryDS()
                DataAccess.Fill(ds.CreditorRegistry, SelectSql & where & " ORDER BY cr.queue, cr.part, cr.number_line", trans, args)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении списка кредиторов", ex)
            End Try
        End Function

        ''' <summary>A new registry line with its own id, the first of its versions; not yet added to the table.</summary>
        Public Shared Function NewCreditorRegistryRow(ByVal ds As CreditorRegistryDS) As CreditorRegistryDS.CreditorRegistryRow
            Dim row = ds.CreditorRegistry.NewCreditorRegistryRow()
            row.registry_id = Guid.NewGuid()
            row.root_id = row.registry_id
            row.is_archive = False
            row.is_moved = False
            row.part = 0
            Return row
        End Function

        Public Shared Function GetById(ByVal registryId As Guid, Optional ByVal ds As CreditorRegistryDS = Nothing, Optional ByVal trans As IDbTransaction = Nothing) As CreditorRegistryDS
            Return Load(ds, "WHERE cr.registry_id = @p0", trans, registryId)
        End Function

        ''' <summary>The creditor's current line in the queue and part of the procedure's registry.</summary>
        Public Shared Function GetByCreditor(ByVal manProcId As Guid, ByVal queue As Byte, ByVal part As Byte, ByVal contactId As Guid,
                                             Optional ByVal ds As CreditorRegistryDS = Nothing, Optional ByVal withArchive As Boolean = False,
                                             Optional ByVal trans As IDbTransaction = Nothing) As CreditorRegistryDS
            Return Load(ds, "WHERE cr.manproc_id = @p0 AND cr.queue = @p1 AND cr.part = @p2 AND cr.contact_id = @p3 AND (@p4 OR NOT COALESCE(cr.is_archive, FALSE))",
                        trans, manProcId, CShort(queue), CShort(part), contactId, withArchive)
        End Function

        Public Shared Function GetAllByManProcId(ByVal manProcId As Guid, Optional ByVal ds As CreditorRegistryDS = Nothing) As CreditorRegistryDS
            Return Load(ds, "WHERE cr.manproc_id = @p0 AND NOT COALESCE(cr.is_archive, FALSE)", Nothing, manProcId)
        End Function

        ''' <summary>The creditors of the queue and part (queue 0: every queue).</summary>
        Public Shared Function GetList(ByVal manProcId As Guid, ByVal queue As Byte, ByVal part As Byte, Optional ByVal ds As CreditorRegistryDS = Nothing,
                                       Optional ByVal withArchive As Boolean = False, Optional ByVal filter As Object = Nothing,
                                       Optional ByVal trans As IDbTransaction = Nothing) As CreditorRegistryDS
            Return Load(ds, "WHERE cr.manproc_id = @p0 AND (@p1 = 0 OR cr.queue = @p1) AND (@p1 = 0 OR cr.part = @p2) AND (@p3 OR NOT COALESCE(cr.is_archive, FALSE))",
                        trans, manProcId, CShort(queue), CShort(part), withArchive)
        End Function

        ''' <summary>The next free line number in the queue and part (in the building's list when one is given).</summary>
        Public Shared Function GetNextNumberLine(ByVal manProcId As Guid, ByVal queue As Byte, ByVal part As Byte,
                                                 Optional ByVal buildingId As Guid = Nothing, Optional ByVal trans As IDbTransaction = Nothing) As Long
            Return CLng(DataAccess.ExecuteScalar("SELECT COALESCE(MAX(number_line), 0) + 1 FROM CreditorRegistry WHERE manproc_id = @p0 AND queue = @p1 AND part = @p2 " &
                                                 "AND (@p3 = '00000000-0000-0000-0000-000000000000'::uuid OR building_id = @p3) AND NOT COALESCE(is_archive, FALSE)",
                                                 trans, manProcId, CShort(queue), CShort(part), buildingId))
        End Function

        ''' <summary>The creditor's number in the registry: the one it already has, else the next free one.</summary>
        Public Shared Function GetNextCreditorNumber(ByVal manProcId As Guid, ByVal contactId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As Long
            Dim existing = DataAccess.ExecuteScalar("SELECT MIN(creditor_no) FROM CreditorRegistry WHERE manproc_id = @p0 AND contact_id = @p1", trans, manProcId, contactId)
            If existing IsNot Nothing AndAlso Not IsDBNull(existing) Then Return CLng(existing)
            Return GetNextCreditorNumber(manProcId, trans)
        End Function

        Public Shared Function GetNextCreditorNumber(ByVal manProcId As Guid, ByVal trans As IDbTransaction) As Long
            Return CLng(DataAccess.ExecuteScalar("SELECT COALESCE(MAX(creditor_no), 0) + 1 FROM CreditorRegistry WHERE manproc_id = @p0", trans, manProcId))
        End Function

        Public Shared Function GetNextNumber(ByVal manProcId As Guid, ByVal buildingId As Guid) As Long
            Return CLng(DataAccess.ExecuteScalar("SELECT COALESCE(MAX(creditor_no), 0) + 1 FROM CreditorRegistry WHERE manproc_id = @p0 " &
                                                 "AND (@p1 = '00000000-0000-0000-0000-000000000000'::uuid OR building_id = @p1)", Nothing, manProcId, buildingId))
        End Function

        ''' <summary>
        ''' The registry lines with claims included by the date, of the queue and part; the claim
        ''' totals (_claim_sum, _paid_sum, ...) count only those claims.
        ''' </summary>
        Public Shared Function GetIncludedByQueuePartAndDate(ByVal manProcId As Guid, ByVal [date] As DateTime, ByVal queue As Byte, ByVal part As Byte) As CreditorRegistryDS.CreditorRegistryDataTable
            Return Load(Nothing, "WHERE cr.manproc_id = @p0 AND cr.queue = @p2 AND cr.part = @p3 AND EXISTS (SELECT 1 FROM CreditorClaim x WHERE x.registry_id = cr.registry_id " &
                        "AND x.include AND NOT COALESCE(x.is_archive, FALSE) AND x.date_in <= @p1 AND (x.exclude_date IS NULL OR x.exclude_date > @p1))",
                        Nothing, manProcId, [date], CShort(queue), CShort(part)).CreditorRegistry
        End Function

        ''' <summary>How many creditors have a claim included in the registry by the date.</summary>
        Public Shared Function GetIncludedCreditorCountByDate(ByVal manProcId As Guid, ByVal [date] As DateTime) As Integer
            Return CInt(DataAccess.ExecuteScalar("SELECT COUNT(DISTINCT cr.contact_id) FROM CreditorRegistry cr JOIN CreditorClaim x ON x.registry_id = cr.registry_id " &
                                                 "WHERE cr.manproc_id = @p0 AND x.include AND NOT COALESCE(x.is_archive, FALSE) AND x.date_in <= @p1 " &
                                                 "AND (x.exclude_date IS NULL OR x.exclude_date > @p1)", Nothing, manProcId, [date]))
        End Function

        ''' <summary>
        ''' Saves the registry line. With createArchive the stored version is kept as an archive and
        ''' the line is written as a new version (prev_id: the old one).
        ''' </summary>
        Public Shared Sub Update(ByVal row As CreditorRegistryDS.CreditorRegistryRow, ByVal original As CreditorRegistryDS.CreditorRegistryRow,
                                 ByVal createArchive As Boolean, ByVal ds As CreditorRegistryDS, Optional ByVal trans As IDbTransaction = Nothing)
            Try
                If createArchive Then
                    DataAccess.Execute("UPDATE CreditorRegistry SET is_archive = TRUE, next_id = @p1 WHERE registry_id = @p0", trans, original.registry_id, row.registry_id)
                End If
                DataAccess.Update(ds.CreditorRegistry, trans)
            Catch ex As Exception
                Throw New BOException("Ошибка при сохранении кредитора", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Deletes the selected registry lines with their claims, their history and pledges. A line
        ''' whose claims were paid is deleted only when alreadyPaid is True; the sums of the deleted
        ''' claims come back in totalSum (claimed) and claimTotal (still due).
        ''' </summary>
        Public Shared Function Delete(ByVal rows As IList, ByVal alreadyPaid As Boolean, ByVal trans As IDbTransaction, ByVal inProcess As Boolean,
                                      Optional ByRef totalSum As Decimal = 0, Optional ByRef claimTotal As Decimal = 0) As Boolean
            Try
                totalSum = 0 : claimTotal = 0
                For Each row As CreditorRegistryDS.CreditorRegistryRow In rows
                    Dim claims = CreditorClaimBO.GetAllByRegistryId(row.registry_id, trans)
                    Dim paid = claims.CreditorClaim.Sum(Function(c) c._sum_paid)
                    If paid <> 0 AndAlso Not alreadyPaid Then Return False
                    totalSum += claims.CreditorClaim.Sum(Function(c) c.claim_sum)
                    claimTotal += claims.CreditorClaim.Sum(Function(c) c._sum_rest)
                    CreditorClaimBO.DeleteClaims(claims.CreditorClaim.Select(Function(c) c.claim_id), trans)
                    DataAccess.Execute("DELETE FROM CreditorRegistry WHERE root_id = @p0 OR registry_id = @p1", trans,
                                       If(row.Isroot_idNull(), row.registry_id, row.root_id), row.registry_id)
                Next
                Return True
            Catch ex As Exception
                Throw New BOException("Ошибка при удалении кредиторов", ex)
            End Try
        End Function

    End Class

End Namespace
