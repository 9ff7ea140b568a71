Imports GALRIRIX.GARTARO.Data

Namespace CreditorClaims
    Partial Public Class ItemEditForm

        ''' <summary>
        ''' Finds the account the account dialog wrote (by its id) among the rows, and then that row's
        ''' entry among the list entries (EditSelectedAccount).
        ''' </summary>
        Private Class BankAccountMatcher
            Public Property Account As Global.GARTARO.Domain.Debtor.BankAccount.DebtorBankAccount
            Public Property SelectedAccount As DeptorAccountDS.DeptorAccountRow

            Public Function MatchesBankAccountId(ByVal row As DeptorAccountDS.DeptorAccountRow) As Boolean
                Return Account IsNot Nothing AndAlso row.RowState <> DataRowState.Deleted AndAlso row.deptor_account_id.ToString() = Account.DebtorBankAccountId
            End Function

            Public Function MatchesSelectedAccount(ByVal choice As AccountChoice) As Boolean
                Return SelectedAccount IsNot Nothing AndAlso choice.DebtorAccount Is SelectedAccount
            End Function
        End Class

    End Class
End Namespace
