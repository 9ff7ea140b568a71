Imports GALRIRIX.GARTARO.Data.BO

Namespace GALRIRIX.GARTARO.Data

    ''' <summary>A claim as the distribution of a sum among the claims of a queue sees it (DistributeSumForm).</summary>
    Public Class ClaimInfo
        Public Property ClaimID As Guid
        Public Property Name As String
        Public Property CreditorName As String
        Public Property Status As Integer
        Public Property DateIn As DateTime
        Public Property ClaimSum As Decimal
        Public Property PaidSum As Decimal
        ''' <summary>What this distribution pays on the claim.</summary>
        Public Property SumToPaid As Decimal

        Public ReadOnly Property RestSum As Decimal
            Get
                Return ClaimSum - PaidSum
            End Get
        End Property

        ''' <summary>The part of what is left on the claim that this distribution pays, as "25%".</summary>
        Public Function GetPaidPercentString() As String
            Return GALRIRIX.GARTARO.Common.StringUtils.GetPercentString(If(RestSum = 0, 0D, Decimal.Round(SumToPaid * 100 / RestSum, 2)))
        End Function
    End Class

    ''' <summary>The totals of a part of a queue: claimed (Sum), paid (Cancel) and the paid percent.</summary>
    Public Class PartItem
        Public Property Number As Byte
        Public Property Name As String
        Public Property Sum As Decimal
        Public Property Cancel As Decimal

        Public ReadOnly Property Percent As Decimal
            Get
                Return If(Sum = 0, 0D, Decimal.Round(Cancel * 100 / Sum, 2))
            End Get
        End Property

        Public ReadOnly Property Rest As Decimal
            Get
                Return Sum - Cancel
            End Get
        End Property

        Public ReadOnly Property RestPercent As Decimal
            Get
                Return If(Sum = 0, 0D, 100 - Percent)
            End Get
        End Property
    End Class

    ''' <summary>A claim in the table of queues of a report: the creditor, what is claimed and paid, the dates of its pledges.</summary>
    Public Class ClaimItem
        Inherits PartItem
        Public Property Status As Integer
        Public Property Date_pawn As New List(Of Date)
    End Class

    ''' <summary>
    ''' A line of the table of queues: a queue (Include 0) with its parts, a part of a queue as a
    ''' line of its own (Include = the part) or the total (Number 0, "Всего:").
    ''' </summary>
    Public Class QueueItem
        Inherits PartItem
        Public Property Include As Integer
        Public Property Parts As New List(Of PartItem)
        Public Property Claims As New List(Of ClaimItem)
    End Class

    ''' <summary>Which procedure's registry the totals are of, and how they are counted.</summary>
    Public Class RegistryTotalsArgs
        Public Property ManProcId As Guid
        ''' <summary>True: every entered claim counts; False: only the claims that stand in the registry at the date.</summary>
        Public Property RegistryOff As Boolean
        ' Whether an empty queue still gets its line in the table of queues.
        Public Property AdvancedQueue1 As Boolean
        Public Property AdvancedQueue2 As Boolean
        Public Property AdvancedQueue3 As Boolean
        Public Property AdvancedQueue10 As Boolean

        Public Sub New(ByVal manProcId As Guid, Optional ByVal trans As IDbTransaction = Nothing)
            Me.ManProcId = manProcId
        End Sub

        Public Sub New(ByVal managerId As Guid, ByVal procedureId As Guid, ByVal deptorId As Guid)
            Dim procedure = ManagerProcedureBO.GetById(managerId, procedureId, deptorId).ManagerProcedure
            If procedure.Count > 0 Then ManProcId = procedure(0).manproc_id
        End Sub

        Public Sub InitAdvancedQueue(ByVal queue1 As Boolean, ByVal queue2 As Boolean, ByVal queue3 As Boolean, ByVal queue10 As Boolean)
            AdvancedQueue1 = queue1
            AdvancedQueue2 = queue2
            AdvancedQueue3 = queue3
            AdvancedQueue10 = queue10
        End Sub
    End Class

    ''' <summary>The registry as the reports and the registry pages read it: by queue and part, at a date.</summary>
    Public NotInheritable Class RegistryFacade

        Private Sub New()
        End Sub

        ' The queues of the table and the parts each has from the start; the claims "за реестром"
        ' (queues 41 to 44) are parts of queue 4: 41 part 11, 42 part 21, 43 parts 31.., 44 parts 41...
        Private Shared ReadOnly QueueParts As New Dictionary(Of Byte, Byte()) From {
            {1, {0}}, {2, {0}}, {3, {1, 2, 3, 4}}, {4, {11, 21, 31, 32, 33, 34, 41, 42, 43, 44}}, {10, {1, 2, 3, 4}}, {50, {1, 2}}}

        ''' <summary>The queue and part of the table that a registry queue and part fall in.</summary>
        Public Shared Function TableQueueAndPart(ByVal queue As Byte, ByVal part As Byte) As Tuple(Of Byte, Byte)
            Select Case queue
                Case 41 : Return Tuple.Create(CByte(4), CByte(11))
                Case 42 : Return Tuple.Create(CByte(4), CByte(21))
                Case 43 : Return Tuple.Create(CByte(4), CByte(30 + part))
                Case 44 : Return Tuple.Create(CByte(4), CByte(40 + part))
                Case Else : Return Tuple.Create(queue, part)
            End Select
        End Function

        ''' <summary>
        ''' The table of queues at the date: per queue its claimed and paid sums and its parts, then
        ''' the total "Всего:". withClaims fills each queue's claims; asReport also gives each part
        ''' of queues 3 and 10 a line of its own and counts in thousands of roubles.
        ''' </summary>
        Public Shared Function GetQueueTable(ByVal args As RegistryTotalsArgs, ByVal [date] As DateTime, ByVal withClaims As Boolean, ByVal deptorId As Guid,
                                             ByVal asReport As Boolean) As List(Of QueueItem)
            Dim ds = GetClaims(args, [date])
            Dim pawns = CreditorClaimPawnBO.GetList(args.ManProcId).CreditorClaimPawn
            Dim unit = If(asReport, 1000D, 1D)
            Dim isBuilder = DeptorBO.IsBuilder(deptorId, Nothing)
            Dim queues As New List(Of QueueItem)
            For Each entry In QueueParts
                Dim item As New QueueItem With {.Number = entry.Key, .Name = GALRIRIX.GARTARO.Common.StringUtils.RegistryQueueName(entry.Key, 0, isBuilder)}
                item.Parts.AddRange(entry.Value.Select(Function(p) New PartItem With {.Number = p}))
                queues.Add(item)
            Next
            For Each claim In ds.CreditorClaim
                Dim place = TableQueueAndPart(claim._queue, claim._part)
                Dim queue = queues.FirstOrDefault(Function(q) q.Number = place.Item1)
                If queue Is Nothing Then Continue For
                Dim part = queue.Parts.FirstOrDefault(Function(p) p.Number = place.Item2)
                If part Is Nothing Then
                    part = New PartItem With {.Number = place.Item2}
                    queue.Parts.Add(part)
                End If
                Dim sum = If(claim.Isclaim_sumNull(), 0D, claim.claim_sum) / unit
                Dim paid = If(claim.Is_sum_paidNull(), 0D, claim._sum_paid) / unit
                part.Sum += sum : part.Cancel += paid
                queue.Sum += sum : queue.Cancel += paid
                If withClaims Then
                    queue.Claims.Add(New ClaimItem With {.Name = claim._name, .Sum = sum, .Cancel = paid, .Status = If(claim.IsstatusNull(), 0, claim.status),
                                     .Date_pawn = pawns.Where(Function(p) Not p.Isclaim_idNull() AndAlso p.claim_id = claim.claim_id AndAlso Not p.Isdate_inNull()).Select(Function(p) p.date_in).ToList()})
                End If
            Next
            Dim result As New List(Of QueueItem)
            For Each queue In queues
                result.Add(queue)
                If asReport AndAlso (queue.Number = 3 OrElse queue.Number = 10) Then
                    For Each part In queue.Parts.Where(Function(p) p.Sum <> 0)
                        result.Add(New QueueItem With {.Number = queue.Number, .Include = part.Number, .Sum = part.Sum, .Cancel = part.Cancel,
                                   .Name = GALRIRIX.GARTARO.Common.StringUtils.RegistryQueueName(queue.Number, part.Number, isBuilder)})
                    Next
                End If
            Next
            result.Add(New QueueItem With {.Number = 0, .Name = "Всего:", .Sum = queues.Sum(Function(q) q.Sum), .Cancel = queues.Sum(Function(q) q.Cancel)})
            Return result
        End Function

        ''' <summary>The registry claims (not current payments, not a building's list) that count at the date, with what was paid on them by then.</summary>
        Private Shared Function GetClaims(ByVal args As RegistryTotalsArgs, ByVal [date] As DateTime) As CreditorRegistryDS
            Dim ds As New CreditorRegistryDS()
            For Each claim In CreditorClaimBO.GetList(args.ManProcId, 0, 0, Nothing, False).CreditorClaim
                If claim._queue = 100 OrElse (claim._queue >= 11 AndAlso claim._queue <= 15) Then Continue For
                Dim dateIn = If(claim.Isdate_inNull(), DateTime.MinValue, claim.date_in)
                If dateIn > [date] Then Continue For
                If Not args.RegistryOff AndAlso Not (Not claim.IsincludeNull() AndAlso claim.include AndAlso (claim.Isexclude_dateNull() OrElse claim.exclude_date > [date])) Then Continue For
                claim._sum_paid = CreditorClaimHistoryBO.GetSumPaid(claim.claim_id, [date], Guid.Empty, False)
                ds.CreditorClaim.ImportRow(claim)
            Next
            Return ds
        End Function

        Public Shared Function GetCreditorClaimListByQueue(ByVal args As RegistryTotalsArgs, ByVal queue As Byte, ByVal part As Byte, ByVal [date] As DateTime) As IList(Of CreditorRegistryDS.CreditorClaimRow)
            Return GetClaims(args, [date]).CreditorClaim.Where(Function(c) c._queue = queue AndAlso (part = 0 OrElse c._part = part)).ToList()
        End Function

        Public Shared Function GetCreditorRegistryListByQueue(ByVal args As RegistryTotalsArgs, ByVal queue As Byte, ByVal part As Byte, ByVal [date] As DateTime) As IList(Of CreditorRegistryDS.CreditorRegistryRow)
            Dim ds As New CreditorRegistryDS()
            For Each registryId In GetCreditorClaimListByQueue(args, queue, part, [date]).Select(Function(c) c.registry_id).Distinct()
                CreditorRegistryBO.GetById(registryId, ds)
            Next
            Return ds.CreditorRegistry.ToList()
        End Function

        ''' <summary>The payments up to the date on the claims of the queue and part that count at the date.</summary>
        Public Shared Function GetCreditorClaimHistoryListByQueue(ByVal args As RegistryTotalsArgs, ByVal queue As Byte, ByVal part As Byte, ByVal withCreditorRef As Boolean,
                                                                  ByVal [date] As DateTime, ByVal onlyPaid As Boolean) As List(Of CreditorRegistryDS.CreditorClaimHistoryRow)
            Dim ds As New CreditorRegistryDS()
            For Each claim In GetCreditorClaimListByQueue(args, queue, part, [date])
                CreditorClaimHistoryBO.GetListByClaimID(claim.claim_id, [date], ds)
            Next
            Return ds.CreditorClaimHistory.Where(Function(h) Not onlyPaid OrElse (Not h.Issum_paidNull() AndAlso h.sum_paid <> 0)).ToList()
        End Function

        ''' <summary>The pledges of the claims of the queue's first part (secured by pledge) that count at the date.</summary>
        Public Shared Function GetCreditorClaimPawnListByQueue(ByVal args As RegistryTotalsArgs, ByVal [date] As DateTime, ByVal queue As Byte) As IEnumerable(Of CreditorRegistryDS.CreditorClaimPawnRow)
            Dim ds As New CreditorRegistryDS()
            For Each claim In GetCreditorClaimListByQueue(args, queue, 1, [date])
                CreditorClaimPawnBO.GetListByClaimID(claim.claim_id, ds)
            Next
            Return ds.CreditorClaimPawn.ToList()
        End Function

    End Class

End Namespace
