Imports GALRIRIX.GARTARO.Data

Namespace CreditorClaims
''' <summary>
''' What DebtorCardsForm shows: the debtor and procedure, the current card (CurrentCardID keeps its
''' id, to select it again after a reload) and the selected card rows.
''' </summary>
Public Class CardState
    Inherits GALRIRIX.Common.UI.Base.BaseState

    Private _currentCard As DebtorBankCardDS.DebtorBankCardRow

    Public Sub New(ByVal view As IView)
        MyBase.New(view)
    End Sub

    Public Property DebtorID As Guid
    Public Property ProcedureID As Guid
    Public Property ManProcID As Guid
    Public Property CurrentCardID As Guid
    Public Property SelectedRows As IList = New ArrayList()

    Public Property CurrentCard As DebtorBankCardDS.DebtorBankCardRow
        Get
            Return _currentCard
        End Get
        Set(ByVal value As DebtorBankCardDS.DebtorBankCardRow)
            _currentCard = value
            If value IsNot Nothing Then CurrentCardID = value.bank_card_id
        End Set
    End Property
End Class
End Namespace
