Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>
    ''' The history of the claims (CreditorRegistryDS.CreditorClaimHistory): each payment or
    ''' repayment of a claim, with its date and sum. Pattern: ManagerBO.vb.
    ''' </summary>
    Public NotInheritable Class CreditorClaimHistoryBO

        Private Const SelectSql As String =
            "SELECT h.*, cc.claim_no AS _claim_no, cr.contact_id AS _contact_id, cr.creditor_no AS _creditor_no, " &
            "cc.exclude_date AS _exclude_date, cc.exclude_reason AS _exclude_reason " &
            "FROM CreditorClaimHistory h JOIN CreditorClaim cc ON cc.claim_id = h.claim_id JOIN CreditorRegistry cr ON cr.registry_id = cc.registry_id "

        Private Const Current As String = " AND NOT COALESCE(h.is_archive, FALSE)"

        Private Sub New()
        End Sub

        Private Shared Function Load(ByVal ds As CreditorRegistryDS, ByVal where As String, ByVal trans As IDbTransaction, ByVal ParamArray args() As Object) As CreditorRegistryDS
            Try
                If ds Is Nothing Then ds = New CreditorRegistryDS()
                DataAccess.Fill(ds.CreditorClaimHistory, SelectSql & where & " ORDER BY h.date_paid, h.number_line", trans, args)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении истории требований", ex)
            End Try
        End Function

        Private Shared Function Sum(ByVal sql As String, ByVal ParamArray args() As Object) As Decimal
            Dim value = DataAccess.ExecuteScalar(sql, Nothing, args)
            Return If(value Is Nothing OrElse IsDBNull(value), 0D, CDec(value))
        End Function

        ''' <summary>A new history line with its own id, the first of its versions; not yet added to the table.</summary>
        Public Shared Function NewCreditorClaimHistoryRow(ByVal ds As CreditorRegistryDS) As CreditorRegistryDS.CreditorClaimHistoryRow
            Dim row = ds.CreditorClaimHistory.NewCreditorClaimHistoryRow()
            row.hist_id = Guid.NewGuid()
            row.root_id = row.hist_id
            row.is_archive = False
            row.sum_paid = 0
            Return row
        End Function

        ''' <summary>The history of the claim up to the date.</summary>
        Public Shared Function GetListByClaimID(ByVal claimId As Guid, ByVal [date] As DateTime, Optional ByVal ds As CreditorRegistryDS = Nothing,
                                                Optional ByVal trans As IDbTransaction = Nothing) As CreditorRegistryDS
            Return Load(ds, "WHERE h.claim_id = @p0 AND (h.date_paid IS NULL OR h.date_paid <= @p1)" & Current, trans, claimId, [date])
        End Function

        Public Shared Function GetAllByManProcId(ByVal manProcId As Guid) As CreditorRegistryDS
            Return Load(Nothing, "WHERE cc.manproc_id = @p0", Nothing, manProcId)
        End Function

        Public Shared Sub GetListByManprocId(ByVal ds As CreditorRegistryDS, ByVal manProcId As Guid)
            Load(ds, "WHERE cc.manproc_id = @p0" & Current, Nothing, manProcId)
        End Sub

        ''' <summary>What was paid on the claim up to the date, leaving out the history line excludeHistId (onlyIncluded: only while the claim stands in the registry).</summary>
        Public Shared Function GetSumPaid(ByVal claimId As Guid, ByVal [date] As DateTime, ByVal excludeHistId As Guid, ByVal onlyIncluded As Boolean) As Decimal
            Return Sum("SELECT SUM(h.sum_paid) FROM CreditorClaimHistory h JOIN CreditorClaim cc ON cc.claim_id = h.claim_id " &
                       "WHERE h.claim_id = @p0 AND (h.date_paid IS NULL OR h.date_paid <= @p1) AND h.hist_id <> @p2" & Current &
                       " AND (NOT @p3 OR (cc.include AND (cc.exclude_date IS NULL OR h.date_paid < cc.exclude_date)))", claimId, [date], excludeHistId, onlyIncluded)
        End Function

        ''' <summary>What was paid up to the date on the claims of the queue that stand in the registry.</summary>
        Public Shared Function GetTotalSumPaidByDateAndPartIncluded(ByVal manProcId As Guid, ByVal queue As Byte, ByVal [date] As DateTime) As Decimal
            Return Sum("SELECT SUM(h.sum_paid) FROM CreditorClaimHistory h JOIN CreditorClaim cc ON cc.claim_id = h.claim_id " &
                       "JOIN CreditorRegistry cr ON cr.registry_id = cc.registry_id WHERE cc.manproc_id = @p0 AND cr.queue = @p1 AND h.date_paid <= @p2" & Current &
                       " AND NOT COALESCE(cc.is_archive, FALSE) AND cc.include AND cc.date_in <= @p2 AND (cc.exclude_date IS NULL OR cc.exclude_date > @p2)",
                       manProcId, CShort(queue), [date])
        End Function

        ''' <summary>The next line number of the claim's history (the lines of the date's day count).</summary>
        Public Shared Function GetNextNumberLineAndExclude(ByVal [date] As DateTime, ByVal claimId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As Long
            Return CLng(DataAccess.ExecuteScalar("SELECT COALESCE(MAX(number_line), 0) + 1 FROM CreditorClaimHistory WHERE claim_id = @p0 AND (date_paid IS NULL OR date_paid < @p1)",
                                                 trans, claimId, [date].Date.AddDays(1)))
        End Function

        Public Shared Sub Create(ByVal ds As CreditorRegistryDS)
            Update(ds)
        End Sub

        Public Shared Sub Update(ByVal ds As CreditorRegistryDS)
            Try
                DataAccess.Update(ds.CreditorClaimHistory)
            Catch ex As Exception
                Throw New BOException("Ошибка при сохранении истории требования", ex)
            End Try
        End Sub

        Public Shared Sub Delete(ByVal histId As Guid)
            Try
                DataAccess.Execute("DELETE FROM CreditorClaimHistory WHERE hist_id = @p0 OR root_id = @p0", Nothing, histId)
            Catch ex As Exception
                Throw New BOException("Ошибка при удалении записи истории требования", ex)
            End Try
        End Sub

        Public Shared Sub DeleteByClaimID(ByVal claimId As Guid, Optional ByVal trans As IDbTransaction = Nothing)
            Try
                DataAccess.Execute("DELETE FROM CreditorClaimHistory WHERE claim_id = @p0", trans, claimId)
            Catch ex As Exception
                Throw New BOException("Ошибка при удалении истории требования", ex)
            End Try
        End Sub

        ''' <summary>
        ''' What was paid by the date on the creditor's current claims of the status that stand in
        ''' the registry at the date, of the queue and part (0: any); as CreditorClaimBO.GetTotalClaimSumByCreditor.
        ''' </summary>
        Public Shared Function GetTotalPaidSumByCreditorID(ByVal manProcId As Guid, ByVal contactId As Guid, ByVal queue As Byte, ByVal [date] As DateTime,
                                                           ByVal status As Integer, ByVal part As Byte) As Decimal
            Dim value = DataAccess.ExecuteScalar("SELECT SUM(h.sum_paid) FROM CreditorClaimHistory h JOIN CreditorClaim cc ON cc.claim_id = h.claim_id " &
                                                 "JOIN CreditorRegistry cr ON cr.registry_id = cc.registry_id WHERE cc.manproc_id = @p0 AND NOT COALESCE(h.is_archive, FALSE) " &
                                                 "AND h.date_paid <= @p1 AND NOT COALESCE(cc.is_archive, FALSE) AND cc.include AND cc.date_in <= @p1 " &
                                                 "AND (cc.exclude_date IS NULL OR cc.exclude_date > @p1) AND cr.contact_id = @p2 AND (@p3 = 0 OR cr.queue = @p3) " &
                                                 "AND COALESCE(cc.status, 0) = @p4 AND (@p5 = 0 OR cr.part = @p5)",
                                                 Nothing, manProcId, [date], contactId, CShort(queue), status, CShort(part))
            Return If(value Is Nothing OrElse IsDBNull(value), 0D, CDec(value))
        End Function

        ''' <summary>Adds the claim's current history lines to ds.</summary>
        Public Shared Function GetListByQueue(ByVal claimId As Guid, ByVal ds As CreditorRegistryDS, ByVal trans As IDbTransaction) As CreditorRegistryDS
            Return Load(ds, "WHERE h.claim_id = @p0" & Current, trans, claimId)
        End Function

        ''' <summary>Whether a claim of the queue and part (0: any) of the procedure was paid on after the date.</summary>
        Public Shared Function HasHistoryAfterDateByQueue(ByVal manProcId As Guid, ByVal queue As Byte, ByVal part As Byte, ByVal [date] As DateTime) As Boolean
            Return Sum("SELECT COUNT(*) FROM CreditorClaimHistory h JOIN CreditorClaim cc ON cc.claim_id = h.claim_id JOIN CreditorRegistry cr ON cr.registry_id = cc.registry_id " &
                       "WHERE cc.manproc_id = @p0 AND cr.queue = @p1 AND (@p2 = 0 OR cr.part = @p2) AND h.date_paid > @p3 AND NOT COALESCE(cc.is_archive, FALSE)" & Current,
                       manProcId, CShort(queue), CShort(part), [date]) > 0
        End Function

        ''' <summary>A claim of a building's list (the transfer of a dwelling) takes one repayment only; any other claim takes more.</summary>
        Public Shared Function IsValidCreateHistory(ByVal claimId As Guid, ByVal trans As IDbTransaction) As Boolean
            Return CLng(DataAccess.ExecuteScalar("SELECT COUNT(*) FROM CreditorClaimHistory h JOIN CreditorClaim cc ON cc.claim_id = h.claim_id " &
                                                 "WHERE cc.claim_id = @p0 AND cc.building_id IS NOT NULL" & Current, trans, claimId)) = 0
        End Function

        ''' <summary>Links the history line to the expense (account transaction) that paid it.</summary>
        Public Shared Sub UpdateOutcomeIdByHistId(ByVal outcomeId As Guid, ByVal histId As Guid)
            DataAccess.Execute("UPDATE CreditorClaimHistory SET outcome_id = @p0 WHERE hist_id = @p1", Nothing, outcomeId, histId)
        End Sub

        ''' <summary>Writes the expenses that the history lines of ds were linked to after they were saved.</summary>
        Public Shared Sub UpdateOutcomeIdInHistoryDS(ByVal ds As CreditorRegistryDS)
            For Each row In ds.CreditorClaimHistory.Where(Function(h) h.RowState <> DataRowState.Deleted AndAlso Not h.Isoutcome_idNull())
                UpdateOutcomeIdByHistId(row.outcome_id, row.hist_id)
            Next
        End Sub

        ''' <summary>What was paid up to the date on the claims held "за реестром" (queues 41 to 44) that stand at the date.</summary>
        Public Shared Function GetSumPaidIncludedOutRegistry(ByVal manProcId As Guid, ByVal [date] As DateTime) As Decimal
            Return Sum("SELECT SUM(h.sum_paid) FROM CreditorClaimHistory h JOIN CreditorClaim cc ON cc.claim_id = h.claim_id JOIN CreditorRegistry cr ON cr.registry_id = cc.registry_id " &
                       "WHERE cc.manproc_id = @p0 AND cr.queue BETWEEN 41 AND 44 AND h.date_paid <= @p1 AND cc.include AND cc.date_in <= @p1 " &
                       "AND (cc.exclude_date IS NULL OR cc.exclude_date > @p1) AND NOT COALESCE(cc.is_archive, FALSE)" & Current, manProcId, [date])
        End Function

    End Class

End Namespace
