' Edits or adds one pledge of a creditor's claim. The constructor loads all of the claim's
' pledges, picks the requested one or adds a new row, and fills the fields. The OK handler checks
' the agreement and the sum, writes them into that row, saves the whole dataset and closes with
' OK.
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO

Namespace CreditorClaims
''' <summary>A pledge that secures a creditor's claim: the pledge agreement, its sum and a note.</summary>
Public Class PawnForm
    Inherits Form

    Private ReadOnly _data As New CreditorRegistryDS()
    Private ReadOnly _row As CreditorRegistryDS.CreditorClaimPawnRow
    Private ReadOnly _contract As New TextBox With {.Width = 300}
    Private ReadOnly _pawnSum As New TextBox With {.Width = 120}
    Private ReadOnly _note As New TextBox With {.Multiline = True, .Width = 300, .Height = 60}
    Private ReadOnly _tip As New ToolTip()

    ''' <param name="pawnId">The pledge to edit; Guid.Empty adds one to claimId.</param>
    Public Sub New(ByVal pawnId As Guid, ByVal claimId As Guid)
        ' A pawnId of Guid.Empty, or one not among the claim's pledges, finds no row and leads to
        ' a new pledge.
        CreditorClaimPawnBO.GetListByClaimID(claimId, _data, Nothing)
        _row = _data.CreditorClaimPawn.FindBypawn_id(pawnId)
        If _row Is Nothing Then
            ' The claim must exist, because the new pledge copies manproc_id from its first
            ' returned row.
            Dim claims = CreditorClaimBO.GetById(claimId, Nothing, Nothing)
            _row = CreditorClaimPawnBO.NewCreditorClaimPawnRow(_data)
            _row.claim_id = claimId
            _row.manproc_id = claims.CreditorClaim(0).manproc_id
            _row.date_in = Date.Today
            _data.CreditorClaimPawn.AddCreditorClaimPawnRow(_row)
        End If
        _contract.Text = If(_row.IscontractNull(), "", _row.contract)
        ' The stored sum is shown with two decimals in the current culture.
        _pawnSum.Text = If(_row.Ispawn_sumNull(), "", _row.pawn_sum.ToString("0.00"))
        _note.Text = If(_row.IsnoteNull(), "", _row.note)

        Text = "Залог"
        Dim layout As New TableLayoutPanel With {.ColumnCount = 2, .AutoSize = True, .Dock = DockStyle.Fill, .Padding = New Padding(8)}
        layout.Controls.Add(New Label With {.Text = "Реквизиты договора залога:", .AutoSize = True}) : layout.Controls.Add(_contract)
        layout.Controls.Add(New Label With {.Text = "Размер залога, руб.:", .AutoSize = True}) : layout.Controls.Add(_pawnSum)
        layout.Controls.Add(New Label With {.Text = "Примечание:", .AutoSize = True}) : layout.Controls.Add(_note)
        ' The button has no DialogResult, so the form closes only when OnOkClick sets one after a
        ' successful save.
        Dim ok As New Button With {.Text = "OK"}
        AddHandler ok.Click, AddressOf OnOkClick
        DialogLayout.Arrange(Me, layout, ok)
    End Sub

    ''' <summary>Stores the pledge; the dialog stays open without an agreement or with a wrong sum.</summary>
    Private Sub OnOkClick(sender As Object, e As EventArgs)
        Dim pawnSum As Decimal
        If String.IsNullOrWhiteSpace(_contract.Text) Then
            _tip.Show("Введите реквизиты договора залога", _contract, 2000)
            Return
        End If
        ' Spaces are removed and a dot becomes the culture's decimal separator. Under a comma
        ' culture, "1 234.50" becomes "1234,50", which parses as 1234.5. Zero is accepted and
        ' negatives are rejected.
        If Not Decimal.TryParse(_pawnSum.Text.Replace(" ", "").Replace(".", Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator), pawnSum) OrElse pawnSum < 0 Then
            _tip.Show("Введите размер залога", _pawnSum, 2000)
            Return
        End If
        Try
            ' The agreement is stored trimmed and the note as typed.
            _row.contract = _contract.Text.Trim()
            _row.pawn_sum = pawnSum
            _row.note = _note.Text
            ' If saving fails, the error is shown and the dialog stays open with the new values
            ' already in the row.
            CreditorClaimPawnBO.Update(_data)
            DialogResult = DialogResult.OK
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
        End Try
    End Sub
End Class
End Namespace
