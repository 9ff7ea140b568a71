Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO

Namespace CreditorClaims
''' <summary>
''' The commands of DebtorCardsForm (CardActions): a new card and a card's properties in
''' DebtorBankCardForm, blocking and deleting the selected cards (the grid's double click, Enter,
''' Insert and Delete keys among them), printing the act of the cards' handover; the list is
''' reloaded after each change.
''' </summary>
Public Class CardController
    Inherits GALRIRIX.Common.UI.Base.BaseController

    Public Sub New(ByVal view As IView)
        MyBase.New(view)
    End Sub

    Private ReadOnly Property Form As DebtorCardsForm
        Get
            Return DirectCast(View, DebtorCardsForm)
        End Get
    End Property

    Private ReadOnly Property State As CardState
        Get
            Return DirectCast(View.State, CardState)
        End Get
    End Property

    Public Overrides Sub DoCommand(ByVal command As String)
        Select Case command
            Case CardActions.NewCardCommand, "BInsert"
                ShowCard(Guid.Empty, True)
            Case CardActions.CardPropertiesCommand, "DClick", "BEnter"
                If State.CurrentCard IsNot Nothing Then ShowCard(State.CurrentCard.bank_card_id, False)
            Case CardActions.BlockCardCommand, CardActions.BlockCardsCommand
                BlockSelectedCards()
            Case CardActions.DeleteCardCommand, CardActions.DeleteCardsCommand, "BDelete"
                DeleteSelectedCards()
            Case CardActions.ResizeCommand, "ResizeCtrl", "RClick"
                ' The grid keeps the column widths of its settings and offers no menu; nothing to do here.
            Case CardActions.PrintTransferCertificateCommand
                GALRIRIX.GARTARO.Reports.BO.ReportBO.PrintBankCardTransferAct(State.ManProcID, State.DebtorID)
            Case Else
                MyBase.DoCommand(command)
        End Select
    End Sub

    Private Sub ShowCard(ByVal bankCardId As Guid, ByVal isCreating As Boolean)
        Using frm As New DebtorBankCardForm(State.DebtorID, bankCardId, isCreating, True)
            If frm.ShowDialog(Form) = DialogResult.OK Then Form.LoadCardGrid()
        End Using
    End Sub

    ''' <summary>Active selected cards become blocked, dated today.</summary>
    Private Sub BlockSelectedCards()
        Dim rows = State.SelectedRows.Cast(Of DebtorBankCardDS.DebtorBankCardRow)().Where(Function(r) Not r.Iscard_statusNull() AndAlso r.card_status = CInt(CardStatus.ACTIVE).ToString()).ToList()
        If rows.Count = 0 OrElse Not Alert.YesNo(Form, If(rows.Count = 1, "Заблокировать карту?", "Заблокировать выбранные карты?")) Then Return
        For Each row In rows
            row.card_status = CInt(CardStatus.SUSPENDED_TEMPORARILY_WITH_BLOKING).ToString()
            row.status_changed_date = Date.Today
        Next
        DebtorBankCardBO.Update(DirectCast(rows(0).Table.DataSet, DebtorBankCardDS))
        Form.LoadCardGrid()
    End Sub

    Private Sub DeleteSelectedCards()
        Dim rows = State.SelectedRows.Cast(Of DebtorBankCardDS.DebtorBankCardRow)().ToList()
        If rows.Count = 0 OrElse Not Alert.YesNo(Form, If(rows.Count = 1, "Удалить карту?", "Удалить выбранные карты?")) Then Return
        Dim ds = DirectCast(rows(0).Table.DataSet, DebtorBankCardDS)
        For Each row In rows
            row.Delete()
        Next
        DebtorBankCardBO.Update(ds)
        Form.LoadCardGrid()
    End Sub
End Class
End Namespace
