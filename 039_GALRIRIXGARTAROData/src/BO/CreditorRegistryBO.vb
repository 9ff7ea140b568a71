Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>
    ''' The creditors of a procedure's registry (CreditorRegistryDS.CreditorRegistry): one line per
    ''' creditor, queue and part. Pattern: ManagerBO.vb. Reads leave out archived versions.
    ''' </summary>
    Public NotInheritable Class CreditorRegistryBO

        ' The state of a registry line: 4 moved, 3 archived, 0 current.
        Private Const RegistryStateSql As String = "CASE WHEN cr.is_moved THEN 4 WHEN cr.is_archive THEN 3 ELSE 0 END"

        ' The registry line with the creditor's name and the totals of its current claims.
        Friend Const SelectSql As String =
            "SELECT cr.*, " & CreditorClaimBO.ContactNameSql & " AS _name, " & CreditorClaimBO.ContactNameSql & " AS name_grid, " &
            "cr.contact_id AS _contact_id, cr.creditor_no AS _creditor_no, cr.queue AS _queue, cr.part AS _part, " &
            RegistryStateSql & " AS _registry_state, " &
            "(cr.part = 3 OR EXISTS (SELECT 1 FROM CreditorClaim p WHERE p.registry_id = cr.registry_id AND p.perc_rate IS NOT NULL)) AS _isPercent, " &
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
                CreditorClaimBO.NameQueues(ds.CreditorRegistry, trans)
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
        Public Shared Function GetNextCreditorNumber(ByVal manProcId As Guid, ByVal contactId As Guid, ByVal trans As IDbTransaction) As Long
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

        ' A claim of the line counts in the registry at @p1: included by then and not yet excluded.
        Private Const IncludedClaimAt As String = "EXISTS (SELECT 1 FROM CreditorClaim x WHERE x.registry_id = cr.registry_id " &
            "AND x.include AND NOT COALESCE(x.is_archive, FALSE) AND x.date_in <= @p1 AND (x.exclude_date IS NULL OR x.exclude_date > @p1))"

        ''' <summary>The creditors (contacts) of the registry lines that match the condition on cr.</summary>
        Private Shared Function LoadContacts(ByVal where As String, ByVal ParamArray args() As Object) As ContactDS.ContactDataTable
            Try
                Dim ds As New ContactDS()
                DataAccess.Fill(ds.Contact, "SELECT c.* FROM Contact c WHERE c.contact_id IN (SELECT cr.contact_id FROM CreditorRegistry cr " & where & ") " &
                                "ORDER BY c.lastname, c.firstname, c.middlename", Nothing, args)
                ContactBO.FillContactFullName(ds)
                Return ds.Contact
            Catch ex As Exception
                Throw New BOException("Ошибка при получении списка кредиторов", ex)
            End Try
        End Function

        ''' <summary>The creditors with a claim included by the date in the part of the queue (the callers pass the part first).</summary>
        Public Shared Function GetIncludedByQueuePartAndDate(ByVal manProcId As Guid, ByVal [date] As DateTime, ByVal part As Byte, ByVal queue As Byte) As ContactDS.ContactDataTable
            Return LoadContacts("WHERE cr.manproc_id = @p0 AND cr.queue = @p2 AND cr.part = @p3 AND NOT COALESCE(cr.is_archive, FALSE) AND " & IncludedClaimAt,
                                manProcId, [date], CShort(queue), CShort(part))
        End Function

        ''' <summary>The creditors with a claim of a building's list (queue 100, part 0) included by the date.</summary>
        Public Shared Function GetIncludedBuildingByDate(ByVal manProcId As Guid, ByVal [date] As DateTime) As ContactDS.ContactDataTable
            Return LoadContacts("WHERE cr.manproc_id = @p0 AND cr.queue = 100 AND cr.part = 0 AND NOT COALESCE(cr.is_archive, FALSE) AND " & IncludedClaimAt,
                                manProcId, [date])
        End Function

        ''' <summary>The creditors with a claim on a registry line of the object of construction included by the date.</summary>
        Public Shared Function GetIncludedByBuildingAndDate(ByVal manProcId As Guid, ByVal buildingId As Guid, ByVal [date] As DateTime) As ContactDS.ContactDataTable
            Return LoadContacts("WHERE cr.manproc_id = @p0 AND cr.building_id = @p2 AND NOT COALESCE(cr.is_archive, FALSE) AND " & IncludedClaimAt,
                                manProcId, [date], buildingId)
        End Function

        ''' <summary>
        ''' The co-creditors (claims held together, claim_group_id) with such a claim included by the date, in the
        ''' queue, or on the object of construction when buildingId is given.
        ''' </summary>
        Public Shared Function GetIncludedGroupClaimCreditors(ByVal manProcId As Guid, ByVal [date] As DateTime, ByVal queue As Byte, Optional ByVal buildingId As Guid? = Nothing) As ContactDS.ContactDataTable
            Dim included As String = IncludedClaimAt.Replace(" AND x.include", " AND x.claim_group_id IS NOT NULL AND x.include")
            If buildingId.HasValue Then
                Return LoadContacts("WHERE cr.manproc_id = @p0 AND cr.building_id = @p2 AND NOT COALESCE(cr.is_archive, FALSE) AND " & included, manProcId, [date], buildingId.Value)
            End If
            Return LoadContacts("WHERE cr.manproc_id = @p0 AND cr.queue = @p2 AND NOT COALESCE(cr.is_archive, FALSE) AND " & included, manProcId, [date], CShort(queue))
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

        ''' <summary>Adds to ds the lines of the queue's parts 1 and 2 (pledged and not), without archived ones when asked.</summary>
        Public Shared Sub GetAllFirstSecondParts(ByVal manProcId As Guid, ByVal queue As Byte, ByVal ds As CreditorRegistryDS, ByVal withoutArchive As Boolean,
                                                 Optional ByVal trans As IDbTransaction = Nothing)
            Load(ds, "WHERE cr.manproc_id = @p0 AND cr.queue = @p1 AND cr.part IN (1, 2) AND (NOT @p2 OR NOT COALESCE(cr.is_archive, FALSE))",
                 trans, manProcId, CShort(queue), withoutArchive)
        End Sub

        ''' <summary>
        ''' Adds to ds the lines a builders' meeting counts: the third queue and the builders' queue
        ''' (3 and 10, parts 1 and 2) and the buildings' lists (queue 100, part 0).
        ''' </summary>
        Public Shared Sub GetAllForBuildingAssembly(ByVal manProcId As Guid, ByVal ds As CreditorRegistryDS, ByVal withoutArchive As Boolean,
                                                    Optional ByVal trans As IDbTransaction = Nothing)
            Load(ds, "WHERE cr.manproc_id = @p0 AND ((cr.queue IN (3, 10) AND cr.part IN (1, 2)) OR (cr.queue = 100 AND cr.part = 0)) " &
                 "AND (NOT @p1 OR NOT COALESCE(cr.is_archive, FALSE))", trans, manProcId, withoutArchive)
        End Sub

        ''' <summary>The creditor's lines in the building's list.</summary>
        Public Shared Function GetByCreditorForBuildings(ByVal manProcId As Guid, ByVal contactId As Guid, ByVal buildingId As Guid, Optional ByVal ds As CreditorRegistryDS = Nothing,
                                                         Optional ByVal withArchive As Boolean = False, Optional ByVal trans As IDbTransaction = Nothing) As CreditorRegistryDS
            Return Load(ds, "WHERE cr.manproc_id = @p0 AND cr.contact_id = @p1 AND cr.building_id = @p2 AND (@p3 OR NOT COALESCE(cr.is_archive, FALSE))",
                        trans, manProcId, contactId, buildingId, withArchive)
        End Function

        ''' <summary>The creditor's lines of the queue and part in the building's list.</summary>
        Public Shared Function GetRegistryByBuildingAndContactId(ByVal manProcId As Guid, ByVal buildingId As Guid, ByVal contactId As Guid, ByVal queue As Byte, ByVal part As Byte) As CreditorRegistryDS
            Return Load(Nothing, "WHERE cr.manproc_id = @p0 AND cr.building_id = @p1 AND cr.contact_id = @p2 AND cr.queue = @p3 AND cr.part = @p4 AND NOT COALESCE(cr.is_archive, FALSE)",
                        Nothing, manProcId, buildingId, contactId, CShort(queue), CShort(part))
        End Function

        ''' <summary>The creditor's number in the building's list, or -1 when it has none there.</summary>
        Public Shared Function GetCreditorNumberForBuilding(ByVal manProcId As Guid, ByVal contactId As Guid, ByVal buildingId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As Long
            Dim existing = DataAccess.ExecuteScalar("SELECT MIN(creditor_no) FROM CreditorRegistry WHERE manproc_id = @p0 AND contact_id = @p1 AND building_id = @p2",
                                                    trans, manProcId, contactId, buildingId)
            Return If(existing Is Nothing OrElse IsDBNull(existing), -1L, CLng(existing))
        End Function

        ''' <summary>The creditor's number in the building's list: the one it already has, else the next free one there.</summary>
        Public Shared Function GetNextCreditorNumberForBuilding(ByVal manProcId As Guid, ByVal contactId As Guid, ByVal buildingId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As Long
            Dim existing = GetCreditorNumberForBuilding(manProcId, contactId, buildingId, trans)
            Return If(existing >= 0, existing, GetNextAvailableCreditorNumberForBuilding(manProcId, buildingId, trans))
        End Function

        Public Shared Function GetNextAvailableCreditorNumberForBuilding(ByVal manProcId As Guid, ByVal buildingId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As Long
            Return CLng(DataAccess.ExecuteScalar("SELECT COALESCE(MAX(creditor_no), 0) + 1 FROM CreditorRegistry WHERE manproc_id = @p0 AND building_id = @p1",
                                                 trans, manProcId, buildingId))
        End Function

        ''' <summary>The number the creditor already has in the queue's list, or -1 when it has none there.</summary>
        Public Shared Function GetCreditorNumberByQueue(ByVal manProcId As Guid, ByVal contactId As Guid, ByVal queue As Byte, Optional ByVal trans As IDbTransaction = Nothing) As Long
            Dim existing = DataAccess.ExecuteScalar("SELECT MIN(creditor_no) FROM CreditorRegistry WHERE manproc_id = @p0 AND contact_id = @p1 AND queue = @p2",
                                                    trans, manProcId, contactId, CShort(queue))
            Return If(existing Is Nothing OrElse IsDBNull(existing), -1L, CLng(existing))
        End Function

        ''' <summary>The next creditor number in the queue.</summary>
        Public Shared Function GetNextCreditorNumberByQueue(ByVal manProcId As Guid, ByVal queue As Byte, Optional ByVal trans As IDbTransaction = Nothing) As Long
            Return CLng(DataAccess.ExecuteScalar("SELECT COALESCE(MAX(creditor_no), 0) + 1 FROM CreditorRegistry WHERE manproc_id = @p0 AND queue = @p1",
                                                 trans, manProcId, CShort(queue)))
        End Function

        Public Shared Sub SetCreditorStatusMoved(ByVal registryId As Guid, ByVal isMoved As Boolean, Optional ByVal trans As IDbTransaction = Nothing)
            DataAccess.Execute("UPDATE CreditorRegistry SET is_moved = @p1 WHERE registry_id = @p0", trans, registryId, isMoved)
        End Sub

        ''' <summary>The sum of the claims standing in the registry at the date, without the penalties (part 4).</summary>
        Public Shared Function GetClaimSummByDateForReport(ByVal manProcId As Guid, ByVal [date] As DateTime) As Decimal
            Return ClaimSumAt(manProcId, [date], False)
        End Function

        ''' <summary>The sum of the claims standing in the registry at the date with the penalties (the reports N and RD).</summary>
        Public Shared Function GetClaimSummByDateForReportNandRD(ByVal manProcId As Guid, ByVal [date] As DateTime) As Decimal
            Return ClaimSumAt(manProcId, [date], True)
        End Function

        Private Shared Function ClaimSumAt(ByVal manProcId As Guid, ByVal [date] As DateTime, ByVal withPenalties As Boolean) As Decimal
            Dim value = DataAccess.ExecuteScalar("SELECT SUM(x.claim_sum) FROM CreditorClaim x JOIN CreditorRegistry cr ON cr.registry_id = x.registry_id " &
                                                 "WHERE x.manproc_id = @p0 AND x.include AND NOT COALESCE(x.is_archive, FALSE) AND x.date_in <= @p1 " &
                                                 "AND (x.exclude_date IS NULL OR x.exclude_date > @p1) AND (@p2 OR cr.part <> 4)", Nothing, manProcId, [date], withPenalties)
            Return If(value Is Nothing OrElse IsDBNull(value), 0D, CDec(value))
        End Function

        ''' <summary>
        ''' The creditors of current payments of the queue (0: all five; 1 to 5 or 11 to 15: that
        ''' one); noArchive leaves out archived lines, withPaid False the lines paid off.
        ''' </summary>
        Public Shared Function GetListCurrent(ByVal manProcId As Guid, ByVal ds As CreditorRegistryDS, ByVal trans As IDbTransaction, ByVal queue As Byte,
                                              ByVal noArchive As Boolean, ByVal withPaid As Boolean) As CreditorRegistryDS
            If queue > 0 AndAlso queue <= 5 Then queue = CByte(queue + 10)
            Return Load(ds, "WHERE cr.manproc_id = @p0" & CreditorClaimBO.CurrentQueue & " AND (@p1 = 0 OR cr.queue = @p1) AND NOT (@p2 AND COALESCE(cr.is_archive, FALSE)) " &
                        "AND (@p3 OR COALESCE(t.claim_sum, 0) - COALESCE(t.paid, 0) > 0)", trans, manProcId, CShort(queue), noArchive, withPaid)
        End Function

        ''' <summary>
        ''' The creditors list of the registry page: the queue and part (0: any), the state of the
        ''' lines (_registry_state; Nothing or a negative value: any) and the grid's filter;
        ''' noArchive leaves out archived lines, registryOnly those of current payments; the lines of
        ''' the building participants (queue 100) never show.
        ''' The paid sums are always read (withPaid only says whether the grid shows them).
        ''' </summary>
        Public Shared Function GetFilteredList(ByVal manProcId As Guid, ByVal ds As CreditorRegistryDS, ByVal queue As Byte, ByVal part As Byte, ByVal withPaid As Boolean,
                                        ByVal registryState As Object, ByVal trans As IDbTransaction, ByVal noArchive As Boolean, ByVal filter As Object,
                                        ByVal registryOnly As Boolean) As CreditorRegistryDS
            Try
                If ds Is Nothing Then ds = New CreditorRegistryDS()
                Dim state = If(registryState Is Nothing OrElse Not IsNumeric(registryState), -1, CInt(registryState))
                CreditorClaimBO.FillFiltered(ds.CreditorRegistry, SelectSql & "WHERE cr.manproc_id = @p0 AND (@p1 = 0 OR cr.queue = @p1) AND (@p2 = 0 OR cr.part = @p2) " &
                                             "AND NOT (@p3 AND cr.queue BETWEEN 11 AND 15) AND cr.queue <> 100 AND NOT (@p4 AND COALESCE(cr.is_archive, FALSE)) AND (@p5 < 0 OR " & RegistryStateSql & " = @p5)",
                                             "_queue, _part, number_line", filter, manProcId, CShort(queue), CShort(part), registryOnly, noArchive, state)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении списка кредиторов", ex)
            End Try
        End Function

        ''' <summary>The current registry lines of the procedure but those of current payments.</summary>
        Public Shared Function GetAllByManProcIdWithoutCurrent(ByVal manProcId As Guid, ByVal ds As CreditorRegistryDS) As CreditorRegistryDS
            Return Load(ds, "WHERE cr.manproc_id = @p0 AND NOT COALESCE(cr.is_archive, FALSE)" & CreditorClaimBO.RegistryQueue, Nothing, manProcId)
        End Function

        ''' <summary>The note of the creditor's line in the registry report: its note, and why it was moved when it was.</summary>
        Public Shared Function GetNote(ByVal line As CreditorRegistryDS.CreditorRegistryRow, ByVal ds As CreditorRegistryDS, ByVal verdictDefId As String,
                                       ByVal managerName As String, ByVal queue As Byte, ByVal part As Byte) As String
            Dim notes As New List(Of String)
            If Not line.IsnoteNull() AndAlso line.note <> "" Then notes.Add(line.note)
            If Not line.Isis_movedNull() AndAlso line.is_moved AndAlso Not line.Ismove_noteNull() AndAlso line.move_note <> "" Then notes.Add(line.move_note)
            Return String.Join(Environment.NewLine, notes)
        End Function

    End Class

End Namespace
