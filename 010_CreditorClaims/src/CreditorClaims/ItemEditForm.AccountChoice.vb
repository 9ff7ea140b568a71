' The nested AccountChoice wraps a debtor account row as a list entry. Built with newitem True, it
' is instead a prompt entry for registering a new account. MatchesSelectedBank compares an entry
' against the bank id held in ItemListRow. The Decoration handlers route Enter and Click on both
' date masked text boxes to OnDateMaskChanged.
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Data.ContactDS
Imports GALRIRIX.GARTARO.Data.DeptorAccountDS

Namespace CreditorClaims
    Partial Public Class ItemEditForm
        Inherits System.Windows.Forms.Form

#Region "Class - ItemAccount"

        Private Class AccountChoice

            ''' <summary>
            ''' Account
            ''' </summary>
            Public Property DebtorAccount() As DeptorAccountRow

            ''' <summary>
            ''' Is account create. Not get from db
            ''' </summary>
            Public Property IsCreate() As Boolean

            Public Sub New(ByVal model As DeptorAccountRow, Optional ByVal newitem As Boolean = False)

                Me.DebtorAccount = model
                Me.IsCreate = newitem

                ' A row that arrives without a bank name gets one looked up by account_contact_id,
                ' taken from the first contact row returned. The name is written back into the row
                ' itself, so ToString and any later user of the same row see it.
                If Not Me.DebtorAccount Is Nothing AndAlso _
                   String.IsNullOrEmpty(Me.DebtorAccount.bank_fullname) Then

                    Dim bank As ContactRow = ContactBO.GetById(Me.DebtorAccount.account_contact_id, Nothing).Contact(0)
                    Me.DebtorAccount.bank_fullname = bank.ContactFullName

                End If

            End Sub

            Public Overrides Function ToString() As String

                ' The create entry shows a fixed prompt and never reads DebtorAccount, so it can
                ' be built with Nothing.
                If Me.IsCreate Then
                    Return String.Format("Зарегистрировать новый счёт...")
                Else
                    Return String.Format("{0} - {1}", Me.DebtorAccount.account, Me.DebtorAccount.bank_fullname)
                End If

            End Function

        End Class

#End Region

#Region "Decoration"

        Private Sub OnDateRegEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles mtbDateReg.Enter
            Me.OnDateMaskChanged(CType(sender, MaskedTextBox), e)
        End Sub

        Private Sub OnDateRegClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles mtbDateReg.Click
            Me.OnDateMaskChanged(CType(sender, MaskedTextBox), e)
        End Sub

        Private Sub OnDateRegTerminationRightEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles mtbDateRegTerminationRight.Enter
            Me.OnDateMaskChanged(CType(sender, MaskedTextBox), e)
        End Sub

        Private Sub OnDateRegTerminationRightClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles mtbDateRegTerminationRight.Click
            Me.OnDateMaskChanged(CType(sender, MaskedTextBox), e)
        End Sub

        Private Function MatchesSelectedBank(ByVal choice As AccountChoice) As Boolean
            ' Requires a choice whose DebtorAccount is set. A prompt entry built with Nothing
            ' cannot be passed here.
            Return choice.DebtorAccount.deptor_account_id = ItemListRow.bank
        End Function

#End Region

    End Class

End Namespace
