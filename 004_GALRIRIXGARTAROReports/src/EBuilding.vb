' Turns one building's registry data into a "building" report element with one child element per
' creditor, claim and claim-history row, followed by a single summary child. EBuilding is the
' root: its _Eval fills its own attributes from the BuildingRow, then creates the child elements
' in a fixed order: creditors, claims, history, summary. Each child class keeps the row it was
' built from and copies that row's fields into its attributes only when its own _Eval runs. The
' history child also receives the parent BuildingRow, so the building number is prefixed to its
' creditor and claim numbers.
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.ReportLib

Public Class EBuilding
    Inherits Element

    ''' <summary>
    ''' Source of every value and child row. It is read only inside _Eval, so it must stay non-null
    ''' until the element is evaluated.
    ''' </summary>
    Dim _building As BuildingRegistryData
    ''' <summary>
    ''' Position given by the caller. It is passed unchanged to the index attribute.
    ''' </summary>
    Dim _index As Integer
    Dim _date As DateTime
    <ElementAttribute("name")> _
    Protected buildingname As Attribute
    <ElementAttribute("address")> _
    Protected address As Attribute
    <ElementAttribute("number")> _
    Protected number As Attribute
    <ElementAttribute("nameaddress")> _
    Protected nameaddress As Attribute
    <ElementAttribute("index")> _
    Protected index As Attribute

    Public Sub New(ByVal building As BuildingRegistryData, ByVal index As Integer)
        MyBase.New("building")
        _building = building
        _index = index
    End Sub

    ''' <summary>
    ''' Fills this element's attributes first, then appends the children. Running it twice would
    ''' append a second set of children.
    ''' </summary>
    Protected Overrides Sub _Eval(ByVal context As Object)
        buildingname.Value = _building.BuildingRow.name
        address.Value = _building.BuildingRow.fulladdress
        number.Eval(_building.BuildingRow.number)
        nameaddress.Value = _building.BuildingRow.name
        index.Eval(_index)
        ' The extra part depends on whether address is empty, but fulladdress is what gets
        ' appended. For example, name "Block A" with a non-empty address gives "Block A, "
        ' followed by fulladdress, while an empty address leaves just "Block A".
        If Not String.IsNullOrEmpty(_building.BuildingRow.address) Then
            nameaddress.Value &= ", " & _building.BuildingRow.fulladdress
        End If
        ' ''Creditors
        Dim credirow As BuildingCreditorRow

        ' Children come out in the order GetCreditorRows yields them. No sorting is done here.
        For Each credirow In _building.GetCreditorRows
            AppendChild(New ECreditorBuildings(credirow))
        Next

        ' ''claims
        Dim claimRow As BuildingClaimRow
        For Each claimRow In _building.GetClaimRows
            AppendChild(New EClaimBuildings(claimRow))
        Next

        ' ''history
        Dim historyRow As ClaimHistoryBuildingRow
        For Each historyRow In _building.GetHistoryRows
            ' The BuildingRow is handed to each history child because it builds its composite
            ' numbers from the building's number.
            AppendChild(New EClaimHistoryBuildings(historyRow, _building.BuildingRow))
        Next

        ' ''summary
        AppendChild(New EBuildingSummary(_building.GetSummary))
    End Sub
End Class

''' <summary>
''' Report element for one creditor entry of a building. Each attribute gets the value of the row
''' field with the matching meaning.
''' </summary>
Public Class ECreditorBuildings
    Inherits Element
    Dim _creditor As BuildingCreditorRow
    <ElementAttribute("num_line")> _
    Protected num_line As Attribute
    <ElementAttribute("date")> _
    Protected reg_date As Attribute
    <ElementAttribute("number")> _
    Protected number As Attribute
    <ElementAttribute("name")> _
    Protected creditor_name As Attribute
    <ElementAttribute("requisites")> _
    Protected requisites As Attribute
    <ElementAttribute("reg_address")> _
    Protected regaddress As Attribute
    <ElementAttribute("post_address")> _
    Protected postaddress As Attribute
    <ElementAttribute("bankaccount")> _
    Protected bankaccount As Attribute
    <ElementAttribute("change_grounds")> _
    Protected changegrounds As Attribute
    <ElementAttribute("show")> _
    Protected show As Attribute

    Public Sub New(ByVal creditor As BuildingCreditorRow)
        MyBase.New("buildingcreditor")
        _creditor = creditor
    End Sub

    ''' <summary>
    ''' Values go through Eval unchanged. Any string formatting, such as LineNumberStr or NumberStr,
    ''' is done by the row.
    ''' </summary>
    Protected Overrides Sub _Eval(ByVal context As Object)
        num_line.Eval(_creditor.LineNumberStr)
        reg_date.Eval(_creditor.DateIn)
        number.Eval(_creditor.NumberStr)
        creditor_name.Eval(_creditor.Name)
        requisites.Eval(_creditor.Requisites)
        regaddress.Eval(_creditor.RegAddress)
        postaddress.Eval(_creditor.PostAddress)
        bankaccount.Eval(_creditor.BankAccount)
        changegrounds.Eval(_creditor.ChangeGrounds)
        show.Eval(_creditor.Show)
    End Sub

End Class

''' <summary>
''' Report element for one claim against a building. Paid and remaining sums arrive as preformatted
''' strings (SumPaidStr, SumRestStr).
''' </summary>
Public Class EClaimBuildings
    Inherits Element
    Dim _claim As BuildingClaimRow
    <ElementAttribute("num_line")> _
    Protected num_line As Attribute
    <ElementAttribute("date")> _
    Protected reg_date As Attribute
    <ElementAttribute("creditor_number")> _
    Protected creditor_number As Attribute
    <ElementAttribute("number")> _
    Protected number As Attribute
    <ElementAttribute("grounds")> _
    Protected grounds As Attribute
    <ElementAttribute("building_info")> _
    Protected building_info As Attribute
    <ElementAttribute("building_sum_paid")> _
    Protected building_sum_paid As Attribute
    <ElementAttribute("building_sum_rest")> _
    Protected building_sum_rest As Attribute
    <ElementAttribute("reason")> _
    Protected reason As Attribute
    <ElementAttribute("change_grounds")> _
    Protected changegrounds As Attribute
    <ElementAttribute("show")> _
    Protected show As Attribute

    Public Sub New(ByVal claim As BuildingClaimRow)
        MyBase.New("buildingclaim")
        _claim = claim
    End Sub

    Protected Overrides Sub _Eval(ByVal context As Object)
        num_line.Eval(_claim.LineNumber)
        reg_date.Eval(_claim.DateIn)
        creditor_number.Eval(_claim.CreditorNumberStr)
        number.Eval(_claim.NumberStr)
        grounds.Eval(_claim.Grounds)
        building_info.Eval(_claim.BuildingInfo)
        building_sum_paid.Eval(_claim.SumPaidStr)
        building_sum_rest.Eval(_claim.SumRestStr)
        reason.Eval(_claim.Reason)
        changegrounds.Eval(_claim.ChangeGrounds)
        show.Eval(_claim.Show)
    End Sub

End Class

''' <summary>
''' Report element for one change in a claim's history. Some of its attributes are filled only in
''' certain cases, depending on whether the entry is an exclusion.
''' </summary>
Public Class EClaimHistoryBuildings
    Inherits Element
    Dim _history As ClaimHistoryBuildingRow
    Dim _building As BuildingDS.BuildingRow
    <ElementAttribute("num_line")> _
    Protected num_line As Attribute
    <ElementAttribute("creditor_number")> _
    Protected creditor_number As Attribute
    <ElementAttribute("claim_number")> _
    Protected claim_number As Attribute
    <ElementAttribute("date_in")> _
    Protected date_in As Attribute
    <ElementAttribute("ret_date")> _
    Protected ret_date As Attribute
    <ElementAttribute("ret_grounds")> _
    Protected ret_grounds As Attribute
    <ElementAttribute("exclude_date")> _
    Protected exclude_date As Attribute
    <ElementAttribute("exclude_grounds")> _
    Protected exclude_grounds As Attribute
    <ElementAttribute("change_grounds")> _
    Protected change_grounds As Attribute
    <ElementAttribute("show")> _
    Protected show As Attribute

    Public Sub New(ByVal row As ClaimHistoryBuildingRow, ByVal building As BuildingDS.BuildingRow)
        MyBase.New("buildingclaimhistory")
        _history = row
        _building = building
    End Sub

    Protected Overrides Sub _Eval(ByVal context As Object)
        ' A line number of zero or less leaves num_line unevaluated.
        If _history.LineNumber > 0 Then
            num_line.Eval(_history.LineNumber)
        End If
        ' Composite numbers are built as building number, then a dot, then the history value. For
        ' example, building 3 with creditor 2 gives "3.2".
        creditor_number.Eval(String.Format("{0}.{1}", _building.number, _history.CreditorNumber))
        claim_number.Eval(String.Format("{0}.{1}", _building.number, _history.ClaimNumber))
        ' Entries marked as exclusions skip the intake and retainment fields. Only the exclusion
        ' fields and the fields below are filled for them.
        If Not _history.IsExclude Then
            date_in.Eval(_history.DateIn)
            ret_date.Eval(_history.RetainmentDate)
            ret_grounds.Eval(_history.RetainmentGrounds)
        End If
        ' In VB, comparing a DateTime with Nothing compares it with the default DateTime value.
        ' The date is therefore emitted only when it has been set to something else.
        If _history.ExcludeDate <> Nothing Then
            exclude_date.Eval(_history.ExcludeDate)
        End If
        ' Null or empty grounds are left out.
        If Not String.IsNullOrEmpty(_history.ExcludeGrounds) Then
            exclude_grounds.Eval(_history.ExcludeGrounds)
        End If
        change_grounds.Eval(_history.ChangeGrounds)
        show.Eval(_history.Show)
    End Sub

End Class

''' <summary>
''' Report element for a building's totals: counts of creditors, claims, excluded and paid-off
''' claims, plus the paid and remaining sums as preformatted strings.
''' </summary>
Public Class EBuildingSummary
    Inherits Element
    Dim _summary As BuildingRegistrySummary
    <ElementAttribute("creditor_count")> _
    Protected creditor_count As Attribute
    <ElementAttribute("claim_count")> _
    Protected claim_count As Attribute
    <ElementAttribute("sum_paid")> _
    Protected sum_paid As Attribute
    <ElementAttribute("sum_rest")> _
    Protected sum_rest As Attribute
    <ElementAttribute("excluded_count")> _
    Protected excluded_count As Attribute
    <ElementAttribute("paidoff_count")> _
    Protected paidoff_count As Attribute

    Public Sub New(ByVal summary As BuildingRegistrySummary)
        MyBase.New("buildingsummary")
        _summary = summary
    End Sub

    Protected Overrides Sub _Eval(ByVal context As Object)
        creditor_count.Eval(_summary.CreditorCount)
        claim_count.Eval(_summary.ClaimCount)
        sum_paid.Eval(_summary.SumPaidStr)
        sum_rest.Eval(_summary.SumRestStr)
        excluded_count.Eval(_summary.ExcludedClaimCount)
        paidoff_count.Eval(_summary.PaidOffClaimCount)
    End Sub

End Class
