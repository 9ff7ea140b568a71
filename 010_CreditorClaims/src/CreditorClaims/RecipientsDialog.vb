' The constructor builds the candidate list once from the JSON of RecipientsBuilder, usual
' addressee types first and then creditors, and OnLoad shows it. A caller therefore sets m_recList
' after construction and before ShowDialog to pre-tick entries. A candidate is ticked when a given
' recipient shares both its Contact_id and its SenderName. OnOk replaces m_recList with the ticked
' candidates in list order.
Imports GALRIRIX.GARTARO.RecipientsSerialization

Namespace CreditorClaims
''' <summary>
''' Picks the recipients of a document among the procedure's usual addressees and its creditors
''' (RecipientsBuilder). m_recList holds the chosen ones: those given are ticked, and OK writes the
''' ticked ones back.
''' </summary>
Public Class RecipientsDialog
    Inherits Form

    Public m_recList As RecipientsModel()
    Private ReadOnly lstRecipients As New CheckedListBox() With {.Dock = DockStyle.Fill, .CheckOnClick = True}
    Private ReadOnly _candidates As New List(Of RecipientsModel)

    Public Sub New(manProcId As Guid)
        Dim content = Newtonsoft.Json.JsonConvert.DeserializeObject(Of RecipientsContentModel)(New RecipientsBuilder(manProcId).GetRecipientsJson())
        For Each item In content.AllTypesResponse.Concat(content.AllCreditorResponse)
            ' An item whose RecipientType is "category" gets the title Кредитор, and any other
            ' takes its Value as title. In both cases the item's Title becomes SenderName.
            _candidates.Add(New RecipientsModel() With {.Contact_id = item.ContactId, .Address = item.Address, .SenderName = item.Title,
                                                        .Title = If(item.RecipientType = "category", "Кредитор", item.Value)})
        Next
        Dim btnOk As New Button() With {.Text = "OK"}
        AddHandler btnOk.Click, AddressOf OnOk
        DialogLayout.AddButtons(Me, btnOk, lstRecipients)
        Text = "Получатели"
        ClientSize = New Size(520, 360)
        StartPosition = FormStartPosition.CenterParent
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        For Each candidate In _candidates
            Dim chosen = m_recList IsNot Nothing AndAlso m_recList.Any(Function(r) r.Contact_id = candidate.Contact_id AndAlso r.SenderName = candidate.SenderName)
            lstRecipients.Items.Add(String.Format("{0}: {1} ({2})", candidate.Title, candidate.SenderName, candidate.Address), chosen)
        Next
    End Sub

    Private Sub OnOk(sender As Object, e As EventArgs)
        ' CheckedIndices match positions in _candidates because OnLoad adds exactly one list item
        ' per candidate, in the same order.
        m_recList = lstRecipients.CheckedIndices.Cast(Of Integer)().Select(Function(i) _candidates(i)).ToArray()
        DialogResult = DialogResult.OK
    End Sub
End Class
End Namespace
