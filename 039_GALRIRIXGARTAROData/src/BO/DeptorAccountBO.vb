Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>The debtor's bank accounts, each with its bank's name and address from the bank's contact. Pattern: ManagerBO.vb.</summary>
    Public NotInheritable Class DeptorAccountBO

        Private Sub New()
        End Sub

        Private Const SelectAccounts As String =
            "SELECT DA.*, C.lastname AS bank_fullname, C.post_index AS bank_post_index, C.region1 AS bank_region1, C.city AS bank_city, C.a_address AS bank_a_address, " &
            "COALESCE(DA.account_type, 0) AS index_type, COALESCE(DA.is_close, FALSE) AS remote, COALESCE(DA.is_close, FALSE) AS deleted " &
            "FROM DeptorAccount DA LEFT JOIN Contact C ON C.contact_id = DA.account_contact_id "

        Private Const OfProcedure As String = "DA.deptor_id = (SELECT MP.deptor_id FROM ManagerProcedure MP WHERE MP.manproc_id = @p0)"

        Private Shared Function Load(ByVal where As String, ByVal trans As IDbTransaction, ByVal ParamArray args() As Object) As DeptorAccountDS
            Try
                Dim ds As New DeptorAccountDS()
                DataAccess.Fill(ds.DeptorAccount, SelectAccounts & where & " ORDER BY DA.open_date, DA.account", trans, args)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении счетов предприятия", ex)
            End Try
        End Function

        Public Shared Function GetAll() As DeptorAccountDS
            Return Load("", Nothing)
        End Function

        Public Shared Function GetById(ByVal deptorAccountId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As DeptorAccountDS
            Return Load("WHERE DA.deptor_account_id = @p0", trans, deptorAccountId)
        End Function

        Public Shared Function GetByDeptorId(ByVal deptorId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As DeptorAccountDS
            Return Load("WHERE DA.deptor_id = @p0", trans, deptorId)
        End Function

        ''' <summary>The debtor's open accounts for a page: the number, the bank's name and its address, one object each.</summary>
        Public Shared Function GetDebtorAccountsInfo(ByVal deptorId As Guid) As List(Of Object)
            Return GetByDeptorIdOpen(deptorId).DeptorAccount.Select(Function(r) CObj(New With {
                .номерСчета = DBCommon.StringDBValue(r, "account"), .банк = DBCommon.StringDBValue(r, "bank_fullname"),
                .адресБанка = String.Join(", ", {"bank_post_index", "bank_region1", "bank_city", "bank_a_address"}.Select(Function(c) DBCommon.StringDBValue(r, c)).Where(Function(v) v <> ""))})).ToList()
        End Function

        ''' <summary>The debtor's accounts that are not closed.</summary>
        Public Shared Function GetByDeptorIdOpen(ByVal deptorId As Guid) As DeptorAccountDS
            Return Load("WHERE DA.deptor_id = @p0 AND NOT COALESCE(DA.is_close, false)", Nothing, deptorId)
        End Function

        ''' <summary>The debtor's accounts in the bank.</summary>
        Public Shared Function GetByDeptorIdAndAccountContactId(ByVal deptorId As Guid, ByVal accountContactId As Guid) As DeptorAccountDS
            Return Load("WHERE DA.deptor_id = @p0 AND DA.account_contact_id = @p1", Nothing, deptorId, accountContactId)
        End Function

        Public Shared Function GetByDeptorIdAndAccountType(ByVal deptorId As Guid, ByVal accountType As Integer) As DeptorAccountDS
            Return Load("WHERE DA.deptor_id = @p0 AND DA.account_type = @p1", Nothing, deptorId, accountType)
        End Function

        ''' <summary>The debtor's account of the number (any debtor's when deptorId is empty).</summary>
        Public Shared Function GetByAccount(ByVal accountNumber As String, ByVal deptorId As Guid) As DeptorAccountDS
            Return Load("WHERE DA.account = @p0 AND (@p1 = @p2 OR DA.deptor_id = @p1)", Nothing, accountNumber, deptorId, Guid.Empty)
        End Function

        ''' <summary>The accounts of the procedure's debtor.</summary>
        Public Shared Function GetByManprocId(ByVal manprocId As Guid) As DeptorAccountDS
            Return Load("WHERE " & OfProcedure, Nothing, manprocId)
        End Function

        Public Shared Function GetByManprocIdWithContactInfo(ByVal manprocId As Guid) As DeptorAccountDS
            Return GetByManprocId(manprocId)
        End Function

        ''' <summary>The procedure's debtor's accounts that are open and in use (active).</summary>
        Public Shared Function GetNotClosedWithAppointByAccountGroupAndManprocId(ByVal manprocId As Guid) As DeptorAccountDS
            Return Load("WHERE " & OfProcedure & " AND NOT COALESCE(DA.is_close, false) AND COALESCE(DA.is_active, false)", Nothing, manprocId)
        End Function

        ''' <summary>True when the procedure's debtor has an open main (active) account.</summary>
        Public Shared Function HasMainDeptorAccount(ByVal manprocId As Guid) As Boolean
            Return GetNotClosedWithAppointByAccountGroupAndManprocId(manprocId).DeptorAccount.Count > 0
        End Function

        ''' <summary>A new account with its own id, not yet added to the table.</summary>
        Public Shared Function NewDeptorAccountRow(ByVal ds As DeptorAccountDS) As DeptorAccountDS.DeptorAccountRow
            Dim row = ds.DeptorAccount.NewDeptorAccountRow()
            row.deptor_account_id = Guid.NewGuid()
            row.is_close = False
            Return row
        End Function

        ''' <summary>Saves the new accounts of the set and returns the id of the first.</summary>
        Public Shared Function Create(ByVal ds As DeptorAccountDS, Optional ByVal trans As IDbTransaction = Nothing) As Guid
            Update(ds, trans)
            Return If(ds.DeptorAccount.Count > 0, ds.DeptorAccount(0).deptor_account_id, Guid.Empty)
        End Function

        Public Shared Sub Update(ByVal ds As DeptorAccountDS, Optional ByVal trans As IDbTransaction = Nothing)
            Try
                DataAccess.Update(ds.DeptorAccount, trans)
            Catch ex As Exception
                Throw New BOException("Ошибка при сохранении счёта предприятия", ex)
            End Try
        End Sub

        ''' <summary>Writes every added, changed and deleted account of the set.</summary>
        Public Shared Sub UpdateAll(ByVal ds As DeptorAccountDS, Optional ByVal trans As IDbTransaction = Nothing)
            Update(ds, trans)
        End Sub

    End Class

End Namespace
