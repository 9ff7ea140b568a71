' Builds the current-claims registry report element for a period. It emits the period dates, five
' queue children (11 to 15) and one row per claim, and computes overall debt, paid and remaining
' totals. _Eval works on a copy of the context's CreditorClaim table. For queue 11, claims for
' each of the three remuneration commitments named in the filters are grouped per contact, and
' PlaceRows collapses each group into a single row. Every other included claim in queues 11 to 15
' gets its own row carrying its full payment history up to DateFinish. All rows are then appended
' sorted by claim date_in.
Imports GALRIRIX.ReportLib
Imports GALRIRIX.GARTARO.Reports.BO
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO


Public Class ERegistryCurrent
    Inherits Element


    ''' <summary>
    ''' Both dates default to a blank form placeholder. They are replaced in _Eval by the context's
    ''' dates.
    ''' </summary>
    <ElementAttribute("start_date", "«__» _____ 20__ г.")> _
    Protected periodstart As Attribute

    <ElementAttribute("fin_date", "«__» _____ 20__ г.")> _
    Protected periodfinish As Attribute

    <ElementAttribute("curr_debt_total", "")> _
    Protected curr_debt_total As Attribute

    <ElementAttribute("payment_total", "")> _
    Protected payment_total As Attribute

    <ElementAttribute("payment_rest", "")> _
    Protected payment_rest As Attribute


    <ElementAttribute("is_physical_procedure", "")> _
    Protected is_physical_procedure As Attribute


    ''' <summary>
    ''' Default constructor, which fixes the element name, a Physical kind and a display
    ''' description.
    ''' </summary>
    Public Sub New()
        MyBase.New("registry_current", ElementKind.Physical, "Реестр текущих требований")
        Value = "registry_current"
    End Sub

    Public Sub New(ByVal name As String, ByVal kind As ElementKind, ByVal desc As String)
        MyBase.New(name, kind, desc)
    End Sub


    ''' <summary>
    ''' Evaluates every attribute of the given element through CheckHelper, but only when the
    ''' context is a BaseGenerator. For any other context it does nothing.
    ''' </summary>
    Friend Shared Sub BeforeEval(ByVal e As GARTAROElement, ByVal context As Object)
        If TypeOf context Is BaseGenerator Then
            Dim ctx As BaseGenerator = DirectCast(context, BaseGenerator)
            For Each att As Attribute In e.GetAttributes()
                Call CheckHelper.Eval(att, ctx)
            Next
        End If
    End Sub


    '''<summary>
    ''' Evaluates the body of the Element.
    ''' Children produce p, attributes - arguments for p.
    '''</summary>
    Protected Overrides Sub _Eval(ByVal context As Object)
        ' DirectCast throws if the context is not a RegistryCurrentContext. Dates are formatted
        ' with the current culture's short date pattern.
        Dim registry_context As RegistryCurrentContext = DirectCast(context, RegistryCurrentContext)
        periodstart.Eval(registry_context.DateStart.ToShortDateString())
        periodfinish.Eval(registry_context.DateFinish.ToShortDateString())

        ' The queue children are appended before any claim row, so they always precede the rows in
        ' the output.
        AppendChild(New ERegistryCurrentQueue(11))
        AppendChild(New ERegistryCurrentQueue(12))
        AppendChild(New ERegistryCurrentQueue(13))
        AppendChild(New ERegistryCurrentQueue(14))
        AppendChild(New ERegistryCurrentQueue(15))

        Dim rows As New List(Of ERegistryCurrentRow)
        Dim curr_debt_total As Decimal = 0, payment_total As Decimal = 0

        ' PlaceRows overwrites claim_sum and history sums. Working on a DataTable copy keeps those
        ' changes out of the context's own table.
        Dim cc_table As CreditorRegistryDS.CreditorClaimDataTable = DirectCast(registry_context.Data.CreditorClaim.Copy, CreditorRegistryDS.CreditorClaimDataTable)
        ' Each GroupBy group is non-empty, so PlaceRows can safely take the group's last element.
        For Each owner_group As IList(Of CreditorRegistryDS.CreditorClaimRow) _
        In cc_table.Where(Function(row) row.include AndAlso row._queue = 11 AndAlso row.commitment = "Вознаграждение временного управляющего") _
        .GroupBy(Function(row) row._contact_id).ToList()
            Me.PlaceRows(registry_context, owner_group, curr_debt_total, payment_total, rows)
        Next
        For Each owner_group As IList(Of CreditorRegistryDS.CreditorClaimRow) _
        In cc_table.Where(Function(row) row.include AndAlso row._queue = 11 AndAlso row.commitment = "Вознаграждение конкурсного управляющего") _
        .GroupBy(Function(row) row._contact_id).ToList()
            Me.PlaceRows(registry_context, owner_group, curr_debt_total, payment_total, rows)
        Next
        For Each owner_group As IList(Of CreditorRegistryDS.CreditorClaimRow) _
        In cc_table.Where(Function(row) row.include AndAlso row._queue = 11 AndAlso row.commitment = "Вознаграждение финансового управляющего") _
        .GroupBy(Function(row) row._contact_id).ToList()
            Me.PlaceRows(registry_context, owner_group, curr_debt_total, payment_total, rows)
        Next
        ' Remaining included queue-11 claims are listed one row each, with no grouping.
        For Each claim_row As CreditorRegistryDS.CreditorClaimRow In _
        From c As CreditorRegistryDS.CreditorClaimRow In cc_table _
        Where c.include AndAlso c._queue = 11 _
        AndAlso c.commitment <> "Вознаграждение временного управляющего" _
        AndAlso c.commitment <> "Вознаграждение конкурсного управляющего" _
        AndAlso c.commitment <> "Вознаграждение финансового управляющего"
            curr_debt_total += claim_row.claim_sum

            Dim claimHistory As CreditorRegistryDS = New CreditorRegistryDS
            ' Loads into a fresh dataset all history rows for this claim up to DateFinish. Each
            ' row's sum_paid is counted into payment_total.
            CreditorClaimHistoryBO.GetListByClaimID(claim_row.claim_id, registry_context.DateFinish, claimHistory, Nothing)
            rows.Add(New ERegistryCurrentRow(claim_row, claimHistory.CreditorClaimHistory.ToArray))

            For Each claim_history_row As CreditorRegistryDS.CreditorClaimHistoryRow In claimHistory.CreditorClaimHistory
                payment_total += claim_history_row.sum_paid
            Next
        Next

        ' Queues 12 to 15 are treated the same way as the ungrouped queue-11 claims.
        For Each c_row As CreditorRegistryDS.CreditorClaimRow In _
        From c As CreditorRegistryDS.CreditorClaimRow In cc_table _
        Where c.include AndAlso c._queue >= 12 AndAlso c._queue <= 15
            curr_debt_total += c_row.claim_sum

            Dim claimHistory As CreditorRegistryDS = New CreditorRegistryDS
            CreditorClaimHistoryBO.GetListByClaimID(c_row.claim_id, registry_context.DateFinish, claimHistory, Nothing)
            rows.Add(New ERegistryCurrentRow(c_row, claimHistory.CreditorClaimHistory.ToArray))

            For Each h_row As CreditorRegistryDS.CreditorClaimHistoryRow In claimHistory.CreditorClaimHistory
                payment_total += h_row.sum_paid
            Next
        Next

        ' Grouped and ungrouped rows are merged chronologically. A grouped row sorts by the
        ' date_in of its group's latest claim.
        For Each row As ERegistryCurrentRow In From r In rows Order By r._claim_row.date_in
            AppendChild(row)
        Next

        ' Remaining is total debt minus payments, for example 1000 − 300 = 700.
        Me.payment_rest.Value = curr_debt_total - payment_total
        Me.curr_debt_total.Eval(curr_debt_total)
        Me.payment_total.Eval(payment_total)
        Me.is_physical_procedure.Value = registry_context.IsPhysicalProcedure
    End Sub

    ''' <summary>
    ''' Collapses one contact's claims into a single row. The last claim's claim_sum becomes the
    ''' group total, and the last history row visited carries the cumulative paid sum. Both totals
    ''' are also added to the caller's ByRef accumulators.
    ''' </summary>
    Private Sub PlaceRows(ByVal registry_context As RegistryCurrentContext, _
        ByVal group As IList(Of CreditorRegistryDS.CreditorClaimRow), ByRef currDebtTotal As Decimal, ByRef paymentTotal As Decimal, ByVal listForSorting As IList(Of ERegistryCurrentRow))
        ' Sorting by date_in makes the final claim the latest one.
        group = (From row In group Order By row.date_in).ToList()

        Dim claim_history_row As CreditorRegistryDS.CreditorClaimHistoryRow = Nothing
        ' subtotal is not reset between claims, so it accumulates across the whole group.
        Dim subtotal As Decimal
        For Each c_row As CreditorRegistryDS.CreditorClaimRow In group
            Dim claimHistory As CreditorRegistryDS = New CreditorRegistryDS
            CreditorClaimHistoryBO.GetListByClaimID(c_row.claim_id, registry_context.DateFinish, claimHistory, Nothing)
            For Each hrow As CreditorRegistryDS.CreditorClaimHistoryRow In (From hr In claimHistory.CreditorClaimHistory Order By hr.date_paid)
                claim_history_row = hrow
                subtotal += hrow.sum_paid
                paymentTotal += hrow.sum_paid
                ' Each visited history row's sum_paid is overwritten with the running total. Only
                ' the last one is used. For example, payments of 50 then 30 leave it at 80.
                claim_history_row.sum_paid = subtotal
            Next
        Next

        ' For example, claims of 100 and 200 become one row: the later claim, with claim_sum set
        ' to 300.
        Dim claim_row As CreditorRegistryDS.CreditorClaimRow = group(group.Count - 1)
        claim_row.claim_sum = group.Sum(Function(row) row.claim_sum)
        currDebtTotal += claim_row.claim_sum

        ' If no claim in the group has any history, the row is added with an empty history array.
        ' Otherwise the single history row gets sum_rest set to the group's claim total.
        If claim_history_row IsNot Nothing Then
            claim_history_row.sum_rest = claim_row.claim_sum
            listForSorting.Add(New ERegistryCurrentRow(claim_row, {claim_history_row}))
        Else
            listForSorting.Add(New ERegistryCurrentRow(claim_row, New CreditorRegistryDS.CreditorClaimHistoryRow() {}))
        End If

    End Sub

End Class
