' Reads a debtor's bank cards through one shared SELECT in Load, which adds a card_id alias and a
' state label built from card_status. Results are ordered by bank name and card number.
' NewDebtorBankCardRow prepares a row that the caller fills and adds to the table. Create and
' Update both save through DataAccess.Update.
Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>The debtor's bank cards (DebtorBankCardDS), each on an account of the debtor. Pattern: ManagerBO.vb.</summary>
    Public NotInheritable Class DebtorBankCardBO

        Private Sub New()
        End Sub

        Private Shared Function Load(ByVal where As String, ByVal ParamArray args() As Object) As DebtorBankCardDS
            Try
                Dim ds As New DebtorBankCardDS()
                ' Only the codes '0', '1' and '2' get a label. Any other card_status, NULL
                ' included, gets an empty label.
                DataAccess.Fill(ds.DebtorBankCard, "SELECT *, bank_card_id AS card_id, " &
                                "CASE card_status WHEN '0' THEN 'Активна' WHEN '1' THEN 'Приостановлена' WHEN '2' THEN 'Заблокирована' ELSE '' END AS _card_state " &
                                "FROM DebtorBankCard " & where & " ORDER BY bank_name, card_num", Nothing, args)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении банковских карт должника", ex)
            End Try
        End Function

        ''' <summary>A new card with its own id, not virtual; not yet added to the table.</summary>
        Public Shared Function NewDebtorBankCardRow(ByVal ds As DebtorBankCardDS) As DebtorBankCardDS.DebtorBankCardRow
            ' The row is not in the table yet. The caller must add it before Create, or nothing is
            ' saved.
            Dim row = ds.DebtorBankCard.NewDebtorBankCardRow()
            row.bank_card_id = Guid.NewGuid()
            row.is_virtual = False
            Return row
        End Function

        Public Shared Function GetById(ByVal bankCardId As Guid) As DebtorBankCardDS
            Return Load("WHERE bank_card_id = @p0", bankCardId)
        End Function

        Public Shared Function GetByDebtorId(ByVal debtorId As Guid) As DebtorBankCardDS
            Return Load("WHERE debtor_id = @p0", debtorId)
        End Function

        ''' <summary>The debtor's cards on the account.</summary>
        Public Shared Function GetByAccountNumber(ByVal accountNumber As String, ByVal debtorId As Guid) As DebtorBankCardDS
            ' A Nothing account number is sent as an empty string. Both sides are trimmed, so
            ' padding does not matter. A card with a NULL account_num never matches.
            Return Load("WHERE debtor_id = @p1 AND TRIM(account_num) = TRIM(@p0)", If(accountNumber, ""), debtorId)
        End Function

        ''' <summary>The numbers of the debtor's cards.</summary>
        Public Shared Function GetCardNums(ByVal debtorId As Guid) As List(Of String)
            ' Cards without a number are skipped. Duplicate numbers are kept, in Load's order.
            Return GetByDebtorId(debtorId).DebtorBankCard.Where(Function(c) Not c.Iscard_numNull()).Select(Function(c) c.card_num).ToList()
        End Function

        ''' <summary>The states of cards entered so far (offered as the choices of the card's state).</summary>
        Public Shared Function GetMeasures() As List(Of String)
            ' Returns the raw status codes, each only once, not the labels Load builds. Blank and
            ' NULL statuses are left out.
            Dim table = DataAccess.Fill(New DataTable(), "SELECT DISTINCT card_status FROM DebtorBankCard WHERE COALESCE(TRIM(card_status), '') <> '' ORDER BY card_status", Nothing)
            Return table.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r(0))).ToList()
        End Function

        Public Shared Sub Create(ByVal ds As DebtorBankCardDS)
            ' The same as Update, so the new rows must already be in the table as Added rows.
            Update(ds)
        End Sub

        Public Shared Sub Update(ByVal ds As DebtorBankCardDS)
            Try
                DataAccess.Update(ds.DebtorBankCard)
            Catch ex As Exception
                Throw New BOException("Ошибка при сохранении банковской карты должника", ex)
            End Try
        End Sub

    End Class

End Namespace
