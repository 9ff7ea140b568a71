' Builds the report elements of the register of current claims. ERegistryCurrentRow renders one
' claim: its queue, number, name with the contact address appended, inclusion date and sums. It
' adds one EClaimHistory child per payment in the claim's history. ERegistryCurrentQueue totals
' one queue from the context's data: it sums the claims marked include and the payments loaded for
' each of them, passing DateFinish. RegistryCurrentContext is the object the queue element's _Eval
' expects as its context.
Imports System.Runtime.InteropServices.Marshal
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.ReportLib


''' <summary>
''' In this file only Data and DateFinish are read, both by the queue totals; the other fields are
''' carried for other elements.
''' </summary>
Public Class RegistryCurrentContext
    Public DateStart As DateTime
    Public DateFinish As DateTime
    Public Data As CreditorRegistryDS
    Public IsPhysicalProcedure As Boolean
    Public DeptorName As String
    Public ManagerTitle As String
    Public ManagerShortname As String
    Public DateAssignedManager As DateTime
    Public DateProcedureEnd As DateTime
    Public ProcedureId As Guid
    Public GroupAward As Boolean
    Public PrintClaimDate As Boolean
    Public PrintClaimProcedure As Boolean
    Public OnlyNotPayedClaims As Boolean
End Class

Public Class EClaimHistory
    Inherits Element

    Protected _hist_row As CreditorRegistryDS.CreditorClaimHistoryRow
    Protected _index As Integer
    <ElementAttribute("index")> _
    Protected index As Attribute
    <ElementAttribute("payment")> _
    Protected payment As Attribute
    <ElementAttribute("payment_docs")> _
    Protected payment_docs As Attribute
    <ElementAttribute("payments_sum")> _
    Protected payments_sum As Attribute

    Protected Overrides Sub _Eval(ByVal context As Object)
        index.Value = _index
        payment.Value = _hist_row.sum_paid
        payment_docs.Value = _hist_row.date_paid.ToShortDateString
        ' Shows what remains after this payment: for example, sum_rest 1000 and sum_paid 300 give
        ' 700.
        payments_sum.Value = Decimal.Subtract(_hist_row.sum_rest, _hist_row.sum_paid)
        If Not String.IsNullOrEmpty(_hist_row.comment) Then
            ' The payment document line is the payment date, followed by ", comment" only when a
            ' comment exists.
            payment_docs.Value += ", " & _hist_row.comment
        End If
    End Sub

    Public Sub New(ByVal hist As CreditorRegistryDS.CreditorClaimHistoryRow, ByVal index As Integer)
        MyBase.New("claim_history")
        _hist_row = hist
        _index = index
    End Sub

End Class

Public Class ERegistryCurrentRow
    Inherits Element

    Public _claim_row As CreditorRegistryDS.CreditorClaimRow
    Protected _history As CreditorRegistryDS
    Protected _historyArray As CreditorRegistryDS.CreditorClaimHistoryRow()
    <ElementAttribute("queue")> _
    Protected queue As Attribute
    <ElementAttribute("number")> _
    Protected number As Attribute
    <ElementAttribute("name_address")> _
    Protected name_address As Attribute
    <ElementAttribute("date_incl")> _
    Protected date_incl As Attribute
    <ElementAttribute("debt_char")> _
    Protected debt_char As Attribute
    <ElementAttribute("incl_found")> _
    Protected incl_found As Attribute
    <ElementAttribute("curr_debt")> _
    Protected curr_debt As Attribute
    <ElementAttribute("commitment")> _
    Protected commitment As Attribute

    Protected Overrides Sub _Eval(ByVal context As Object)
        queue.Value = _claim_row._queue
        ' A null line number is shown as an empty string rather than left unset.
        If Not _claim_row.Isnumber_lineNull Then
            number.Value = _claim_row.number_line
        Else : number.Value = ""
        End If

        name_address.Value = _claim_row._name
        Dim contactAddress As String = ContactBO.GetContactAddress(_claim_row._contact_id)
        ' The address is appended after a comma only when the lookup returns text; otherwise only
        ' the claim's name shows.
        If Not String.IsNullOrEmpty(contactAddress) Then
            name_address.Value += ", " & contactAddress
        End If

        ' With no inclusion date, date_incl is not assigned at all.
        If Not _claim_row.Isdate_inNull Then
            date_incl.Value = _claim_row.date_in.ToShortDateString
        End If
        commitment.Value = _claim_row.commitment
        debt_char.Value = _claim_row.claim
        incl_found.Value = _claim_row.reason
        curr_debt.Value = _claim_row.claim_sum
        Dim index As Integer = 0
        ' Each constructor fills only one of _history and _historyArray. The dataset wins when
        ' present; the array constructor leaves it Nothing, so the array branch runs. Children are
        ' indexed from 0 in history order.
        If Not _history Is Nothing Then
            For Each hist_row As CreditorRegistryDS.CreditorClaimHistoryRow In _history.CreditorClaimHistory
                AppendChild(New EClaimHistory(hist_row, index))
                index += 1
            Next
        Else
            For Each hist_row As CreditorRegistryDS.CreditorClaimHistoryRow In _historyArray
                AppendChild(New EClaimHistory(hist_row, index))
                index += 1
            Next
        End If
    End Sub

    Public Sub New(ByVal row As CreditorRegistryDS.CreditorClaimRow, ByVal history As CreditorRegistryDS)
        MyBase.New("registry_current_row")
        _claim_row = row
        _history = history
    End Sub

    Public Sub New(ByVal row As CreditorRegistryDS.CreditorClaimRow, ByVal history As CreditorRegistryDS.CreditorClaimHistoryRow())
        MyBase.New("registry_current_row")
        _claim_row = row
        _historyArray = history
    End Sub

End Class

Public Class ERegistryCurrentQueue
    Inherits Element

    Private _queue As Integer

    <ElementAttribute("queue")> _
    Protected queue As Attribute
    <ElementAttribute("curr_debt_total")> _
    Protected curr_debt_total As Attribute
    <ElementAttribute("payment_total")> _
    Protected payment_total As Attribute
    <ElementAttribute("payment_rest")> _
    Protected payment_rest As Attribute

    Protected Overrides Sub _Eval(ByVal context As Object)
        ' The context is converted to RegistryCurrentContext, so any other context object fails
        ' here at run time.
        Dim _context As RegistryCurrentContext = context
        queue.Eval(_queue)

        Dim curr_debt As Decimal = 0
        Dim payment As Decimal = 0
        For Each row As CreditorRegistryDS.CreditorClaimRow In _context.Data.CreditorClaim
            ' Only claims marked include and belonging to this element's queue are counted. The
            ' And evaluates both sides, which has no side effects here.
            If row.include And row._queue = _queue Then
                curr_debt = Decimal.Add(curr_debt, row.claim_sum)
                Dim _ds As New CreditorRegistryDS
                ' Each counted claim's history is loaded into a new dataset, passing the period's
                ' DateFinish. Its payments are summed across all claims of the queue.
                CreditorClaimHistoryBO.GetListByClaimID(row.claim_id, _context.DateFinish, _ds, Nothing)
                For Each hist_row As CreditorRegistryDS.CreditorClaimHistoryRow In _ds.CreditorClaimHistory
                    payment = Decimal.Add(payment, hist_row.sum_paid)
                Next
            End If
        Next

        ' Remaining debt of the queue: for example, claims totalling 5000 with 1200 paid give
        ' 3800.
        payment_rest.Value = Decimal.Subtract(curr_debt, payment)
        curr_debt_total.Value = curr_debt
        payment_total.Value = payment
    End Sub

    Public Sub New(ByVal queue As Integer)
        MyBase.New("registry_current_queue")
        _queue = queue
    End Sub

End Class
