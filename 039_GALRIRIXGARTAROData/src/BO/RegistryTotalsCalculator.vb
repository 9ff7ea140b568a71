Namespace GALRIRIX.GARTARO.Data

    ''' <summary>
    ''' The totals of a procedure's registry at a date by queue and part (the registry summaries of
    ''' the reports, the debt figures of the analysis), and the shares of the pledges of a claim.
    ''' Queues and parts are those of the registry lines (CreditorRegistry.queue, part).
    ''' </summary>
    Public Class RegistryTotalsCalculator

        Private ReadOnly _args As RegistryTotalsArgs

        Public Sub New(ByVal args As RegistryTotalsArgs)
            _args = args
        End Sub

        ' The current claims of queue @p1 entered by the date @p2; unless every entered claim counts
        ' (allEntered or the args' RegistryOff), only those included and not excluded by then;
        ' without part @p3 when it is not 0, only of part @p4 when it is not 0.
        Private Function ClaimFrom(ByVal allEntered As Boolean) As String
            Return "FROM CreditorClaim cc JOIN CreditorRegistry cr ON cr.registry_id = cc.registry_id " &
                   "WHERE cc.manproc_id = @p0 AND cr.queue = @p1 AND NOT COALESCE(cc.is_archive, FALSE) AND cc.date_in <= @p2" &
                   If(allEntered OrElse _args.RegistryOff, "", " AND cc.include AND (cc.exclude_date IS NULL OR cc.exclude_date > @p2)") &
                   " AND (@p3 = 0 OR cr.part <> @p3) AND (@p4 = 0 OR cr.part = @p4)"
        End Function

        Private Function Scalar(ByVal sql As String, ByVal queue As Byte, ByVal [date] As DateTime, ByVal excludePart As Byte, ByVal onlyPart As Byte) As Decimal
            Dim value = DataAccess.ExecuteScalar(sql, Nothing, _args.ManProcId, CShort(queue), [date], CShort(excludePart), CShort(onlyPart))
            Return If(value Is Nothing OrElse IsDBNull(value), 0D, CDec(value))
        End Function

        Private Function SumClaim(ByVal queue As Byte, ByVal [date] As DateTime, ByVal allEntered As Boolean, ByVal excludePart As Byte, ByVal onlyPart As Byte) As Decimal
            Return Scalar("SELECT SUM(cc.claim_sum) " & ClaimFrom(allEntered), queue, [date], excludePart, onlyPart)
        End Function

        ' What was paid by the date on those claims.
        Private Function SumPaid(ByVal queue As Byte, ByVal [date] As DateTime, ByVal allEntered As Boolean, ByVal excludePart As Byte, ByVal onlyPart As Byte) As Double
            Return CDbl(Scalar("SELECT SUM(h.sum_paid) FROM CreditorClaimHistory h WHERE NOT COALESCE(h.is_archive, FALSE) AND h.date_paid <= @p2 " &
                               "AND h.claim_id IN (SELECT cc.claim_id " & ClaimFrom(allEntered) & ")", queue, [date], excludePart, onlyPart))
        End Function

        ''' <summary>The sum of the queue's claims at the date (allEntered: also those not or no longer in the registry), without excludePart, or only of onlyPart.</summary>
        Public Function TotalSumClaimQueue(ByVal queue As Byte, ByVal [date] As DateTime, Optional ByVal allEntered As Boolean = False,
                                           Optional ByVal excludePart As Byte = 0, Optional ByVal onlyPart As Byte = 0) As Decimal
            Return SumClaim(queue, [date], allEntered, excludePart, onlyPart)
        End Function

        ''' <summary>What was paid by the date on the queue's claims: with onlyIncluded on those in the registry at the date, else on every entered one.</summary>
        Public Function TotalSumPaidQueue(ByVal queue As Byte, ByVal [date] As DateTime, Optional ByVal excludePart As Byte = 0,
                                          Optional ByVal onlyPart As Byte = 0, Optional ByVal onlyIncluded As Boolean = True) As Double
            Return SumPaid(queue, [date], Not onlyIncluded, excludePart, onlyPart)
        End Function

        Public Function TotalSumClaim(ByVal queue As Byte, ByVal part As Byte, ByVal [date] As DateTime, ByVal allEntered As Boolean) As Decimal
            Return SumClaim(queue, [date], allEntered, 0, part)
        End Function

        Public Function TotalSumPaid(ByVal queue As Byte, ByVal part As Byte, ByVal [date] As DateTime, ByVal allEntered As Boolean) As Double
            Return SumPaid(queue, [date], allEntered, 0, part)
        End Function

        ''' <summary>How many creditors have a claim of the queue and part at the date.</summary>
        Public Function CountCreditors(ByVal queue As Byte, ByVal part As Byte, ByVal [date] As DateTime, ByVal allEntered As Boolean) As Integer
            Return CInt(Scalar("SELECT COUNT(DISTINCT cr.contact_id) " & ClaimFrom(allEntered), queue, [date], 0, part))
        End Function

        ''' <summary>How many claims of the queue and part stand in the registry at the date.</summary>
        Public Function CountInClaims(ByVal queue As Byte, ByVal part As Byte, ByVal [date] As DateTime, ByVal allEntered As Boolean) As Integer
            Return CInt(Scalar("SELECT COUNT(*) " & ClaimFrom(allEntered), queue, [date], 0, part))
        End Function

        ''' <summary>How many claims of the queue and part were excluded from the registry by the date.</summary>
        Public Function CountExClaims(ByVal queue As Byte, ByVal part As Byte, ByVal [date] As DateTime) As Integer
            Return CInt(Scalar("SELECT COUNT(*) " & ClaimFrom(True) & " AND cc.exclude_date <= @p2", queue, [date], 0, part))
        End Function

        ''' <summary>The pledge's share (a fraction) in the sum of the claim it secures; Null when the claim has no sum.</summary>
        Public Shared Sub CalcPawnPercent(ByVal pawn As CreditorRegistryDS.CreditorClaimPawnRow, ByVal claimId As Guid,
                                          ByVal claims As IEnumerable(Of CreditorRegistryDS.CreditorClaimRow))
            SetPawnPercent(pawn, claims.Where(Function(c) c.claim_id = claimId))
        End Sub

        ''' <summary>The pledge's share in the sum of the claims of the co-creditors (one claim_group_id).</summary>
        Public Shared Sub CalcPawnPercentForCoCreditors(ByVal pawn As CreditorRegistryDS.CreditorClaimPawnRow, ByVal claimGroupId As Guid,
                                                        ByVal claims As IEnumerable(Of CreditorRegistryDS.CreditorClaimRow))
            SetPawnPercent(pawn, claims.Where(Function(c) Not c.Isclaim_group_idNull() AndAlso c.claim_group_id = claimGroupId))
        End Sub

        Private Shared Sub SetPawnPercent(ByVal pawn As CreditorRegistryDS.CreditorClaimPawnRow, ByVal claims As IEnumerable(Of CreditorRegistryDS.CreditorClaimRow))
            Dim total = claims.Sum(Function(c) If(c.Isclaim_sumNull(), 0D, c.claim_sum))
            If total = 0 OrElse pawn.Ispawn_sumNull() Then
                pawn.Set_percentNull()
            Else
                pawn._percent = Decimal.Round(pawn.pawn_sum / total, 4)
            End If
        End Sub

    End Class

End Namespace
