Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>The debts owed to the debtor (DeptorsDebt). DebtStatus: 0 new, 1 exacted, 2 written off. Pattern: ManagerBO.vb.</summary>
    Public NotInheritable Class DeptorDebtsBO

        Private Sub New()
        End Sub

        Private Shared Function Load(ByVal where As String, ByVal trans As IDbTransaction, ByVal ParamArray args() As Object) As DeptorsDebtDS
            Try
                Dim ds As New DeptorsDebtDS()
                DataAccess.Fill(ds.DeptorsDebt, "SELECT D.*, D.DebtStatus = 1 AS IsExact, D.DebtStatus = 2 AS IsWriteOff FROM DeptorsDebt D " & where & " ORDER BY D.DebtNumber", trans, args)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении дебиторской задолженности", ex)
            End Try
        End Function

        Public Shared Function GetAll() As DeptorsDebtDS
            Return Load("", Nothing)
        End Function

        Public Shared Function GetByID(ByVal id As Guid, Optional ByVal trans As IDbTransaction = Nothing) As DeptorsDebtDS
            Return Load("WHERE D.ID = @p0", trans, id)
        End Function

        ''' <summary>The procedure's debts; a filter (a DataTable filter expression) keeps only those it matches.</summary>
        Public Shared Function GetByManProcId(ByVal manprocId As Guid, Optional ByVal filter As String = Nothing, Optional ByVal trans As IDbTransaction = Nothing) As DeptorsDebtDS
            Dim ds = Load("WHERE D.manproc_id = @p0", trans, manprocId)
            If Not String.IsNullOrEmpty(filter) Then
                Dim keep = ds.DeptorsDebt.Select(filter)
                For Each row In ds.DeptorsDebt.Except(keep.Cast(Of DeptorsDebtDS.DeptorsDebtRow)()).ToList()
                    ds.DeptorsDebt.Rows.Remove(row)
                Next
            End If
            Return ds
        End Function

        Public Shared Function GetDeptors(ByVal manprocId As Guid) As DeptorsDebtDS
            Return GetByManProcId(manprocId)
        End Function

        Public Shared Function GetFiltered(ByVal manprocId As Guid, ByVal filter As String) As DeptorsDebtDS
            Return GetByManProcId(manprocId, filter)
        End Function

        ''' <summary>The procedure's debts neither sold nor written off.</summary>
        Public Shared Function GetOutstandingDebt(ByVal manprocId As Guid) As DeptorsDebtDS
            Return Load("WHERE D.manproc_id = @p0 AND COALESCE(D.DebtStatus, 0) <> 2 AND NOT COALESCE(D.item_sold, false)", Nothing, manprocId)
        End Function

        Public Shared Function GetByDeptorDebtName(ByVal name As String, ByVal manprocId As Guid) As DeptorsDebtDS
            Return Load("WHERE D.manproc_id = @p1 AND D.DebitorName = @p0", Nothing, name, manprocId)
        End Function

        ''' <summary>The debtor's name of the debt, "" when there is no such debt.</summary>
        Public Shared Function GetDeptorDebtName(ByVal id As Guid) As String
            Dim ds = GetByID(id)
            Return If(ds.DeptorsDebt.Count = 0 OrElse ds.DeptorsDebt(0).IsDebitorNameNull(), String.Empty, ds.DeptorsDebt(0).DebitorName)
        End Function

        ''' <summary>What is still owed: the sum less what was written off, exacted and repaid to the debtor.</summary>
        Public Shared Function GetCurrentSumm(ByVal row As DeptorsDebtDS.DeptorsDebtRow) As Double
            Dim value = Function(name As String) If(row.IsNull(name), 0D, CDbl(row(name)))
            Return value("Summ") - value("sum_debited") - value("sum_exacted") - value("sum_repaid_debtor")
        End Function

        ''' <summary>The debts of the procedure exacted (ExactSumm) up to the date.</summary>
        Public Shared Function GetDebtsCollection(ByVal manprocId As Guid, ByVal [date] As DateTime) As DeptorsDebtDS
            Return Load("WHERE D.manproc_id = @p0 AND D.ExactSumm IS NOT NULL AND (D.ExactDate IS NULL OR D.ExactDate <= @p1)", Nothing, manprocId, [date])
        End Function

        ''' <summary>
        ''' The debt as an "item" element of a report, one child per column (the name without its
        ''' leading "_") and current_summ, what is still owed; Nothing when nothing is owed.
        ''' </summary>
        Public Shared Function PrepareItemNode(ByVal row As DeptorsDebtDS.DeptorsDebtRow, ByVal xmldom As System.Xml.XmlDocument) As System.Xml.XmlNode
            Dim current = GetCurrentSumm(row)
            If current <= 0 Then Return Nothing
            Dim node = xmldom.CreateElement("item")
            For Each column As DataColumn In row.Table.Columns
                Dim child = xmldom.CreateElement(column.ColumnName.TrimStart("_"c))
                If Not row.IsNull(column) Then
                    child.InnerText = If(column.DataType Is GetType(Double), CDbl(row(column)).ToString("N2"),
                                         If(column.DataType Is GetType(DateTime), CDate(row(column)).ToShortDateString(), row(column).ToString()))
                End If
                node.AppendChild(child)
            Next
            node.AppendChild(xmldom.CreateElement("current_summ")).InnerText = current.ToString("N2")
            Return node
        End Function

        ''' <summary>
        ''' Counts the repayment of the transaction (its debtor_debt_id) in the debt's
        ''' sum_repaid_debtor: the difference to previousAmount, what the transaction held before it
        ''' was edited (0 for a new one).
        ''' </summary>
        Public Shared Sub UpdateDebtorDebtByAccountTransactionRow(ByVal row As AccountDS.AccountTransactionRow, ByVal previousAmount As Decimal,
                                                                  Optional ByVal trans As IDbTransaction = Nothing)
            Try
                DataAccess.Execute("UPDATE DeptorsDebt SET sum_repaid_debtor = COALESCE(sum_repaid_debtor, 0) + @p0 WHERE ID = @p1", trans,
                                   CDbl(row.amount - previousAmount), row.debtor_debt_id)
            Catch ex As Exception
                Throw New BOException("Ошибка при изменении дебиторской задолженности", ex)
            End Try
        End Sub

        ''' <summary>The largest debt number of the procedure, 0 when it has none.</summary>
        Public Shared Function GetLastNumber(ByVal manprocId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As Long
            Return CLng(DataAccess.ExecuteScalar("SELECT COALESCE(MAX(DebtNumber), 0) FROM DeptorsDebt WHERE manproc_id = @p0", trans, manprocId))
        End Function

        ''' <summary>A new debt with its own id, not yet added to the table.</summary>
        Public Shared Function NewDeptorsDebtRow(ByVal ds As DeptorsDebtDS) As DeptorsDebtDS.DeptorsDebtRow
            Dim row = ds.DeptorsDebt.NewDeptorsDebtRow()
            row.ID = Guid.NewGuid()
            row.DebtStatus = 0
            row.item_sold = False
            row.item_exclude = False
            Return row
        End Function

        Public Shared Sub Create(ByVal ds As DeptorsDebtDS, Optional ByVal trans As IDbTransaction = Nothing)
            Update(ds, trans)
        End Sub

        Public Shared Sub Update(ByVal ds As DeptorsDebtDS, Optional ByVal trans As IDbTransaction = Nothing)
            Try
                DataAccess.Update(ds.DeptorsDebt, trans)
            Catch ex As Exception
                Throw New BOException("Ошибка при сохранении дебиторской задолженности", ex)
            End Try
        End Sub

        Public Shared Sub Delete(ByVal id As Guid, Optional ByVal trans As IDbTransaction = Nothing)
            DataAccess.Execute("DELETE FROM DeptorsDebt WHERE ID = @p0", trans, id)
        End Sub

        ''' <summary>Whom the procedure's debts are shown to for bidding.</summary>
        Public Shared Function GetRecepientsInfoByManprocId(ByVal manprocId As Guid) As ItemsForBiddingDS.DebtorsDebtRecepientsDataTable
            Dim ds As New ItemsForBiddingDS()
            Return DataAccess.Fill(ds.DebtorsDebtRecepients, "SELECT ID, recepients_to_all, recepients_to_pro, recepient_pro_json FROM DeptorsDebt WHERE manproc_id = @p0", Nothing, manprocId)
        End Function

        Public Shared Sub UpdateRecepientsInfo(ByVal debts As ItemsForBiddingDS.DebtorsDebtRecepientsDataTable)
            DataAccess.Update(debts)
        End Sub

    End Class

End Namespace
