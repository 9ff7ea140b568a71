' Builds the register of claims for the transfer of dwellings of one procedure as at a date, with
' one BuildingRegistryData per building. RegistryBuildingsFacade loads three tables once: creditor
' lines, their claims and the claims' payments, each limited to the procedure, to rows that are
' not archived, and to the date. Every building receives these tables and picks out its own rows
' with DataTable.Select. Each building fills its creditor, claim and history rows in
' creditor-number order and adds up its totals at the same time, so everything is ready when
' construction ends. The row classes hold text ready for display, with dates as dd.MM.yyyy and
' sums formatted by Util.FormatCurrency.
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data.BO

Namespace GALRIRIX.GARTARO.Data

    ''' <summary>A creditor's line in a building's part of the register of claims for dwellings (a CreditorRegistry line).</summary>
    Public Class BuildingCreditorRow
        ''' <summary>
        ''' The same contact can have several lines in one building; CreditorCount counts that
        ''' contact only once.
        ''' </summary>
        Public Property ContactId As Guid
        ''' <summary>
        ''' Taken from number_line; 0 when it is NULL.
        ''' </summary>
        Public Property LineNumber As Long
        ''' <summary>The creditor's number within the building, printed after the building's number.</summary>
        Public Property Number As String
        Public Property DateIn As String
        Public Property Name As String
        Public Property Requisites As String
        Public Property RegAddress As String
        Public Property PostAddress As String
        Public Property BankAccount As String
        Public Property ChangeGrounds As String
        ''' <summary>False for the lines of other creditors in an extract.</summary>
        Public Property Show As Boolean

        Public ReadOnly Property LineNumberStr As String
            Get
                Return LineNumber.ToString()
            End Get
        End Property

        Public ReadOnly Property NumberStr As String
            Get
                Return Number
            End Get
        End Property
    End Class

    ''' <summary>A claim for the transfer of a dwelling (a CreditorClaim of the building).</summary>
    Public Class BuildingClaimRow
        Public Property LineNumber As Long
        Public Property DateIn As String
        ''' <summary>
        ''' Both values carry the building prefix; for example, building 3, creditor 2 and claim 5
        ''' give "3.2" and "3.5".
        ''' </summary>
        Public Property CreditorNumberStr As String
        Public Property NumberStr As String
        Public Property Grounds As String
        Public Property BuildingInfo As String
        ''' <summary>
        ''' SumPaid comes from building_sum and SumRest from building_rest; each is 0 when NULL.
        ''' </summary>
        Public Property SumPaid As Decimal
        Public Property SumRest As Decimal
        Public Property Reason As String
        Public Property ChangeGrounds As String
        ''' <summary>
        ''' False hides the line in an extract for another creditor; the row is still kept and
        ''' counted.
        ''' </summary>
        Public Property Show As Boolean

        Public ReadOnly Property SumPaidStr As String
            Get
                Return Util.FormatCurrency(SumPaid)
            End Get
        End Property

        Public ReadOnly Property SumRestStr As String
            Get
                Return Util.FormatCurrency(SumRest)
            End Get
        End Property
    End Class

    ''' <summary>A payment on a claim of the building (a CreditorClaimHistory line), or the claim's exclusion (IsExclude).</summary>
    Public Class ClaimHistoryBuildingRow
        Public Property LineNumber As Long
        ''' <summary>
        ''' Bare numbers, without the building prefix that the claim rows carry.
        ''' </summary>
        Public Property CreditorNumber As Long
        Public Property ClaimNumber As Long
        ''' <summary>
        ''' True marks a row that records the claim's exclusion instead of a payment; such a row
        ''' leaves LineNumber and the retainment fields unset.
        ''' </summary>
        Public Property IsExclude As Boolean
        Public Property DateIn As String
        Public Property RetainmentDate As String
        Public Property RetainmentGrounds As String
        ''' <summary>dd.MM.yyyy; empty when the claim is not excluded.</summary>
        Public Property ExcludeDate As String = String.Empty
        Public Property ExcludeGrounds As String
        Public Property ChangeGrounds As String
        Public Property Show As Boolean
    End Class

    ''' <summary>The totals of a building's part of the register.</summary>
    Public Class BuildingRegistrySummary
        Public Property CreditorCount As Integer
        ''' <summary>
        ''' Counts every claim of the building, the excluded ones included.
        ''' </summary>
        Public Property ClaimCount As Integer
        ''' <summary>
        ''' SumPaid, SumRest and PaidOffClaimCount take in only claims that are not excluded by the
        ''' register date.
        ''' </summary>
        Public Property SumPaid As Decimal
        Public Property SumRest As Decimal
        Public Property ExcludedClaimCount As Integer
        Public Property PaidOffClaimCount As Integer

        Public ReadOnly Property SumPaidStr As String
            Get
                Return Util.FormatCurrency(SumPaid)
            End Get
        End Property

        Public ReadOnly Property SumRestStr As String
            Get
                Return Util.FormatCurrency(SumRest)
            End Get
        End Property
    End Class

    ''' <summary>One building's part of the register of claims for dwellings: its creditors, claims, payments and totals.</summary>
    Public Class BuildingRegistryData
        ''' <summary>
        ''' The constructor fills these once, and the getters return the same instances, so any
        ''' change a caller makes shows in this object.
        ''' </summary>
        Private ReadOnly _creditors As New List(Of BuildingCreditorRow)
        Private ReadOnly _claims As New List(Of BuildingClaimRow)
        Private ReadOnly _history As New List(Of ClaimHistoryBuildingRow)
        Private ReadOnly _summary As New BuildingRegistrySummary()

        Public Property BuildingRow As BuildingDS.BuildingRow

        ''' <summary>
        ''' Friend restricts construction to this assembly. The tables arrive already limited to the
        ''' procedure and date; apart from them, the only reads are the ContactBO lookups for each
        ''' creditor line.
        ''' </summary>
        Friend Sub New(ByVal building As BuildingDS.BuildingRow, ByVal lines As DataTable, ByVal claims As DataTable, ByVal payments As DataTable,
                       ByVal [date] As DateTime, ByVal creditorId As Guid)
            BuildingRow = building
            ' For example, building number 3 gives "3.", so creditor_no 2 prints as "3.2".
            Dim prefix = building.number & "."
            ' Maps each loaded creditor line's registry_id to its creditor_no. Claims use this map
            ' both to drop claims whose line was not loaded and to number their rows.
            Dim creditorNumbers As New Dictionary(Of Guid, Long)
            ' The filter compares building_id as a quoted string. Sorting by creditor_no and then
            ' number_line fixes the order of the creditor rows.
            For Each line As DataRow In lines.Select("building_id = '" & building.building_id.ToString() & "'", "creditor_no, number_line")
                Dim contactId = CType(line("contact_id"), Guid)
                ' A NULL creditor_no becomes 0.
                creditorNumbers(CType(line("registry_id"), Guid)) = CLng(DBCommon.IntDBValue(line, "creditor_no", 0))
                ' Requisites stored on the line win; otherwise the INN/OGRN text built by the
                ' facade's query as _requisites is used.
                _creditors.Add(New BuildingCreditorRow With {
                    .ContactId = contactId, .LineNumber = DBCommon.IntDBValue(line, "number_line", 0), .Number = prefix & DBCommon.StringDBValue(line, "creditor_no"),
                    .DateIn = DateText(line("date_in")), .Name = DBCommon.StringDBValue(line, "_name"),
                    .Requisites = If(DBCommon.StringDBValue(line, "requisites") <> "", DBCommon.StringDBValue(line, "requisites"), DBCommon.StringDBValue(line, "_requisites")),
                    .RegAddress = ContactBO.GetContactAddress(contactId), .PostAddress = ContactBO.GetContactPostAddress(contactId),
                    .BankAccount = ContactBO.GetContactBankProps(contactId), .ChangeGrounds = DBCommon.StringDBValue(line, "move_note"),
                    .Show = creditorId = Guid.Empty OrElse contactId = creditorId})
            Next
            ' Distinct contacts, so a creditor with two lines in the building counts once.
            _summary.CreditorCount = _creditors.Select(Function(c) c.ContactId).Distinct().Count()

            For Each claim As DataRow In claims.Select("building_id = '" & building.building_id.ToString() & "'", "creditor_no, claim_no")
                Dim registryId = CType(claim("registry_id"), Guid)
                ' A claim whose creditor line was filtered out is skipped and counts nowhere; this
                ' covers a line that is archived, dated after the register date, or in another
                ' building.
                If Not creditorNumbers.ContainsKey(registryId) Then Continue For
                ' _contact_id comes from the join with CreditorRegistry, so a claim is shown only
                ' to the creditor that owns its line.
                Dim show = creditorId = Guid.Empty OrElse CType(claim("_contact_id"), Guid) = creditorId
                ' A claim is excluded only when its exclude_date is on or before the register
                ' date. With no date chosen, [date] is MaxValue, so any exclude_date set excludes
                ' the claim; an exclusion dated after the register date leaves the claim active.
                Dim excluded = Not IsDBNull(claim("exclude_date")) AndAlso CDate(claim("exclude_date")) <= [date]
                Dim claimNo = CLng(DBCommon.IntDBValue(claim, "claim_no", 0))
                Dim row As New BuildingClaimRow With {
                    .LineNumber = DBCommon.IntDBValue(claim, "number_line", 0), .DateIn = DateText(claim("date_in")),
                    .CreditorNumberStr = prefix & creditorNumbers(registryId), .NumberStr = prefix & claimNo,
                    .Grounds = DBCommon.StringDBValue(claim, "claim"), .BuildingInfo = DBCommon.StringDBValue(claim, "building_info"),
                    .SumPaid = DecimalValue(claim("building_sum")), .SumRest = DecimalValue(claim("building_rest")),
                    .Reason = DBCommon.StringDBValue(claim, "reason"), .ChangeGrounds = DBCommon.StringDBValue(claim, "note"), .Show = show}
                _claims.Add(row)
                _summary.ClaimCount += 1
                ' Payments are matched by claim_id and sorted by date_paid. Each payment becomes a
                ' history row that repeats the claim's DateIn and Show.
                For Each payment As DataRow In payments.Select("claim_id = '" & claim("claim_id").ToString() & "'", "date_paid")
                    _history.Add(New ClaimHistoryBuildingRow With {
                        .LineNumber = DBCommon.IntDBValue(payment, "number_line", 0), .CreditorNumber = creditorNumbers(registryId), .ClaimNumber = claimNo,
                        .DateIn = row.DateIn, .RetainmentDate = DateText(payment("date_paid")), .RetainmentGrounds = DBCommon.StringDBValue(payment, "comment"),
                        .ChangeGrounds = DBCommon.StringDBValue(payment, "note"), .Show = show})
                Next
                ' An excluded claim adds one closing history row after its payments and stays out
                ' of the sums. For example, rests of 0, 500 and 300, with the 300 claim excluded,
                ' give SumRest 500, PaidOffClaimCount 1 and ExcludedClaimCount 1.
                If excluded Then
                    _summary.ExcludedClaimCount += 1
                    _history.Add(New ClaimHistoryBuildingRow With {
                        .CreditorNumber = creditorNumbers(registryId), .ClaimNumber = claimNo, .IsExclude = True, .DateIn = row.DateIn,
                        .ExcludeDate = DateText(claim("exclude_date")), .ExcludeGrounds = DBCommon.StringDBValue(claim, "exclude_reason"),
                        .ChangeGrounds = row.ChangeGrounds, .Show = show})
                Else
                    _summary.SumPaid += row.SumPaid
                    _summary.SumRest += row.SumRest
                    ' A rest of zero or below counts as paid off, so an overpaid claim counts as
                    ' well.
                    If row.SumRest <= 0 Then _summary.PaidOffClaimCount += 1
                End If
            Next
        End Sub

        Public Function GetCreditorRows() As List(Of BuildingCreditorRow)
            Return _creditors
        End Function

        Public Function GetClaimRows() As List(Of BuildingClaimRow)
            Return _claims
        End Function

        Public Function GetHistoryRows() As List(Of ClaimHistoryBuildingRow)
            Return _history
        End Function

        Public Function GetSummary() As BuildingRegistrySummary
            Return _summary
        End Function

        Private Shared Function DateText(ByVal value As Object) As String
            ' Any value that is not a DateTime, DBNull included, gives an empty string.
            Return If(TypeOf value Is DateTime, CDate(value).ToString("dd.MM.yyyy"), String.Empty)
        End Function

        Private Shared Function DecimalValue(ByVal value As Object) As Decimal
            ' DBNull counts as 0, so a missing sum neither throws nor changes the totals.
            Return If(IsDBNull(value), 0D, CDec(value))
        End Function
    End Class

    ''' <summary>
    ''' The register of claims for the transfer of dwellings of a procedure at a date, one part per
    ''' building (by its number); with a creditor, an extract: only that creditor's buildings, the
    ''' other creditors' lines kept but not shown.
    ''' </summary>
    Public Class RegistryBuildingsFacade

        ''' <summary>
        ''' Filled by the constructor in the order in which BuildingBO.GetByManProc returns the
        ''' buildings.
        ''' </summary>
        Public ReadOnly Property BuildingsRegistryData As New List(Of BuildingRegistryData)

        Public Sub New(ByVal manProcId As Guid, ByVal registryDate As DateTime, ByVal creditorId As Guid)
            ' DateTime.MinValue means no date was chosen; MaxValue then lets every dated row pass
            ' the <= @p1 filters below.
            Dim [date] = If(registryDate = DateTime.MinValue, DateTime.MaxValue, registryDate)
            ' COALESCE(date, @p1) <= @p1 also keeps rows with no date, because for them the date
            ' is compared with itself.
            Dim lines = DataAccess.Fill(New DataTable(), "SELECT cr.*, " & CreditorClaimBO.ContactNameSql & " AS _name, " &
                                        "CONCAT_WS(', ', 'ИНН ' || NULLIF(c.inn, ''), 'ОГРН ' || NULLIF(c.ogrn, '')) AS _requisites " &
                                        "FROM CreditorRegistry cr LEFT JOIN Contact c ON c.contact_id = cr.contact_id " &
                                        "WHERE cr.manproc_id = @p0 AND cr.building_id IS NOT NULL AND NOT COALESCE(cr.is_archive, FALSE) " &
                                        "AND COALESCE(cr.date_in, @p1) <= @p1", Nothing, manProcId, [date])
            ' Claims are filtered on their own date and archive flag only. Their creditor line's
            ' flags are enforced later, when BuildingRegistryData skips claims whose registry_id
            ' it did not load.
            Dim claims = DataAccess.Fill(New DataTable(), "SELECT cc.*, cr.contact_id AS _contact_id, cr.creditor_no FROM CreditorClaim cc " &
                                         "JOIN CreditorRegistry cr ON cr.registry_id = cc.registry_id WHERE cc.manproc_id = @p0 AND cc.building_id IS NOT NULL " &
                                         "AND NOT COALESCE(cc.is_archive, FALSE) AND COALESCE(cc.date_in, @p1) <= @p1", Nothing, manProcId, [date])
            ' A payment's date is date_paid, or date_in when that is NULL. Payments are not
            ' filtered by building here; each claim picks out its own later.
            Dim payments = DataAccess.Fill(New DataTable(), "SELECT * FROM CreditorClaimHistory WHERE manproc_id = @p0 AND NOT COALESCE(is_archive, FALSE) " &
                                           "AND COALESCE(date_paid, date_in, @p1) <= @p1", Nothing, manProcId, [date])
            For Each building In BuildingBO.GetByManProc(manProcId).Building
                ' For an extract, a building is skipped unless the creditor has a loaded line in
                ' it. With Guid.Empty, every building of the procedure is kept, including one with
                ' no lines.
                If creditorId <> Guid.Empty AndAlso lines.Select("building_id = '" & building.building_id.ToString() & "' AND contact_id = '" & creditorId.ToString() & "'").Length = 0 Then Continue For
                ' The same three tables go to every building; creditorId sets the Show flags.
                BuildingsRegistryData.Add(New BuildingRegistryData(building, lines, claims, payments, [date], creditorId))
            Next
        End Sub

    End Class

End Namespace
