' Reads debtor rows from the Deptor table into a DeptorDS and writes them back, with failures
' mostly wrapped in BOException. Most reads go through the shared Load, which appends a WHERE
' fragment and orders by name, while GetByManagerId builds its own query over a connection.
' SetCategory changes a debtor's category and shifts its procedures' creditor-registry queues
' inside one transaction. The remaining members turn a row into short names, addresses and head
' names. GetDebtorInfo and GetShortDebtorInfo assemble the domain objects that documents use, and
' GetDebtorInfo reads the same debtor again through the address and head-name helpers.
Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>The debtors (Deptor) the managers run procedures for. Pattern: ManagerBO.vb.</summary>
    Partial Public NotInheritable Class DeptorBO

        ''' <summary>
        ''' Every member is Shared, so the class is never instantiated.
        ''' </summary>
        Private Sub New()
        End Sub

        Private Shared Function Load(ByVal where As String, ByVal trans As IDbTransaction, ByVal ParamArray args() As Object) As DeptorDS
            Try
                Dim ds As New DeptorDS()
                DataAccess.Fill(ds.Deptor, "SELECT * FROM Deptor D " & where & " ORDER BY D.name", trans, args)
                Return ds
            Catch ex As Exception
                ' The original exception is kept as the inner exception, so the database error
                ' stays available to the caller.
                Throw New BOException("Ошибка при получении предприятий", ex)
            End Try
        End Function

        Public Shared Function GetById(ByVal deptorId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As DeptorDS
            Return Load("WHERE D.deptor_id = @p0", trans, deptorId)
        End Function

        ''' <summary>All debtors; without showClosed only the open ones.</summary>
        Public Shared Function GetAll(ByVal showClosed As Boolean, Optional ByVal trans As IDbTransaction = Nothing) As DeptorDS
            ' COALESCE makes a debtor whose closed flag is null count as open.
            Return Load(If(showClosed, "", "WHERE NOT COALESCE(D.closed, false)"), trans)
        End Function

        Public Shared Function GetOpened() As DeptorDS
            Return GetAll(False)
        End Function

        ''' <summary>The manager's debtors: those linked in ManagerDeptor or by one of the manager's procedures.</summary>
        Public Shared Function GetByManagerId(ByVal managerId As Guid, ByVal showClosed As Boolean, Optional ByVal conn As IDbConnection = Nothing) As DeptorDS
            Dim ds As New DeptorDS()
            ' This query does not go through Load, so a failure here surfaces unwrapped. The one
            ' argument fills @p0 in all three places. EXISTS keeps each debtor once even when it
            ' is linked to the manager in several ways.
            DataAccess.Fill(conn, ds.Deptor, "SELECT * FROM Deptor D WHERE (D.manager_id = @p0 OR " &
                "EXISTS (SELECT 1 FROM ManagerDeptor MD WHERE MD.deptor_id = D.deptor_id AND MD.manager_id = @p0) OR " &
                "EXISTS (SELECT 1 FROM ManagerProcedure MP WHERE MP.deptor_id = D.deptor_id AND MP.manager_id = @p0))" &
                If(showClosed, "", " AND NOT COALESCE(D.closed, false)") & " ORDER BY D.name", managerId)
            Return ds
        End Function

        Public Shared Function GetByManprocId(ByVal manprocId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As DeptorDS
            ' If no procedure has the given id, the subquery yields null and the set comes back
            ' empty.
            Return Load("WHERE D.deptor_id = (SELECT MP.deptor_id FROM ManagerProcedure MP WHERE MP.manproc_id = @p0)", trans, manprocId)
        End Function

        ''' <summary>A new debtor row with its own id, not yet added to the table.</summary>
        Public Shared Function NewDeptorRow(ByVal ds As DeptorDS) As DeptorDS.DeptorRow
            ' The row is not added to the table, so the caller must add it before Update or
            ' nothing is saved.
            Dim row = ds.Deptor.NewDeptorRow()
            row.deptor_id = Guid.NewGuid()
            ' Setting closed to False explicitly lets the open-only filters pick the new debtor
            ' up.
            row.closed = False
            Return row
        End Function

        ''' <summary>Saves the new debtor of the set (an id is given where it has none) and returns its id.</summary>
        Public Shared Function Create(ByVal ds As DeptorDS, Optional ByVal trans As IDbTransaction = Nothing) As Guid
            ' Only the first row is created, and an empty table makes this access throw before
            ' anything is written.
            Dim row = ds.Deptor(0)
            ' The id is set before Update, so the returned value is the one that was saved.
            If row.Isdeptor_idNull() OrElse row.deptor_id = Guid.Empty Then row.deptor_id = Guid.NewGuid()
            Update(ds, trans)
            Return row.deptor_id
        End Function

        Public Shared Sub Update(ByVal ds As DeptorDS, Optional ByVal trans As IDbTransaction = Nothing)
            Try
                DataAccess.Update(ds.Deptor, trans)
            Catch ex As Exception
                Throw New BOException("Ошибка при сохранении предприятия", ex)
            End Try
        End Sub

        Public Shared Sub Delete(ByVal deptorId As Guid, Optional ByVal trans As IDbTransaction = Nothing)
            Try
                DataAccess.Execute("DELETE FROM Deptor WHERE deptor_id = @p0", trans, deptorId)
            Catch ex As Exception
                Throw New BOException("Ошибка при удалении предприятия", ex)
            End Try
        End Sub

        Public Shared Sub Close(ByVal deptorId As Guid, ByVal closed As Boolean)
            ' Unlike Delete, a failure here is not wrapped in BOException.
            DataAccess.Execute("UPDATE Deptor SET closed = @p1 WHERE deptor_id = @p0", Nothing, deptorId, closed)
        End Sub

        ''' <summary>True for a citizen: a debtor with a procedure of debt restructuring, property realization or out-of-court bankruptcy (or under one).</summary>
        Public Shared Function IsPhysical(ByVal row As DeptorDS.DeptorRow) As Boolean
            ' These are the three procedure types that mark a citizen.
            Dim types = {DBCommon.GetGuid(DBCommon.ManagerProcedureType.RD), DBCommon.GetGuid(DBCommon.ManagerProcedureType.RI),
                         DBCommon.GetGuid(DBCommon.ManagerProcedureType.Extrajudicial)}
            ' The LEFT JOIN keeps procedures that have no ProcedureList entry, so a direct type
            ' match still counts. For example, a single procedure whose parent_id is the RD type
            ' gives a count of 1, so the result is True.
            Return CInt(DataAccess.ExecuteScalar("SELECT COUNT(*) FROM ManagerProcedure MP LEFT JOIN ProcedureList P ON P.procedure_id = MP.procedure_id " &
                "WHERE MP.deptor_id = @p0 AND (MP.procedure_id IN (@p1, @p2, @p3) OR P.parent_id IN (@p1, @p2, @p3))", Nothing,
                row.deptor_id, types(0), types(1), types(2))) > 0
        End Function

        ''' <summary>The debtor's name, "" when there is no such debtor.</summary>
        Public Shared Function GetDeptorName(ByVal deptorId As Guid, Optional ByVal trans As IDbTransaction = Nothing, Optional ByVal defaultName As String = Nothing) As String
            Dim ds = GetById(deptorId, trans)
            ' This fallback also covers a debtor whose name is null. Without a defaultName the
            ' result is "".
            If ds.Deptor.Count = 0 OrElse ds.Deptor(0).IsnameNull() Then Return If(defaultName, String.Empty)
            Return ds.Deptor(0).name
        End Function

        ''' <summary>The category that marks a builder (developer) debtor, whose claims have the builders' queue.</summary>
        Public Const BuilderCategory As String = "застройщик"

        Private Const DeptorProcedures As String = "SELECT MP.manproc_id FROM ManagerProcedure MP WHERE MP.deptor_id = @p0"

        Public Shared Function IsBuilder(ByVal row As DeptorDS.DeptorRow) As Boolean
            ' The category is trimmed and lowered before comparing, so " Застройщик " also
            ' matches.
            Return Not row.IscategoryNull() AndAlso row.category.Trim().ToLower() = BuilderCategory
        End Function

        Public Shared Function IsBuilder(ByVal deptorId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As Boolean
            Dim ds = GetById(deptorId, trans)
            ' A missing debtor gives False.
            Return ds.Deptor.Count > 0 AndAlso IsBuilder(ds.Deptor(0))
        End Function

        ''' <summary>True when no procedure of the debtor has building objects or claims in the builders' queue (10).</summary>
        Public Shared Function IsBuilderEmpty(ByVal deptorId As Guid) As Boolean
            ' The two counts are added, so one building or one queue-10 claim in any of the
            ' debtor's procedures is enough to give False.
            Return CInt(DataAccess.ExecuteScalar("SELECT (SELECT COUNT(*) FROM Building B WHERE B.manproc_id IN (" & DeptorProcedures & ")) + " &
                "(SELECT COUNT(*) FROM CreditorRegistry R WHERE R.queue = 10 AND R.manproc_id IN (" & DeptorProcedures & "))", Nothing, deptorId)) = 0
        End Function

        ''' <summary>Makes the debtor a builder: the third queue of its procedures' registries becomes the fourth.</summary>
        Public Shared Sub SetCategoryBuilder(ByVal deptorId As Guid)
            SetCategory(deptorId, BuilderCategory, 3, 4)
        End Sub

        ''' <summary>Takes the builder category off: the fourth queue of its procedures' registries becomes the third.</summary>
        Public Shared Sub SetCategoryEmpty(ByVal deptorId As Guid)
            SetCategory(deptorId, Nothing, 4, 3)
        End Sub

        Private Shared Sub SetCategory(ByVal deptorId As Guid, ByVal category As String, ByVal fromQueue As Integer, ByVal toQueue As Integer)
            ' The category change and the queue shift are committed together or rolled back
            ' together.
            Dim trans = DBCommon.GetConnection().BeginTransaction()
            Try
                DataAccess.Execute("UPDATE Deptor SET category = @p1 WHERE deptor_id = @p0", trans, deptorId, category)
                ' @p0 is the debtor id used by DeptorProcedures, and @p1 and @p2 are the from and
                ' to queues. Rows already sitting in the target queue are left alone, so a later
                ' reverse shift moves them together with the shifted ones.
                DataAccess.Execute("UPDATE CreditorRegistry SET queue = @p2 WHERE queue = @p1 AND manproc_id IN (" & DeptorProcedures & ")", trans, deptorId, fromQueue, toQueue)
                trans.Commit()
            Catch ex As Exception
                ' The rollback runs before rethrowing, so neither update persists on failure.
                trans.Rollback()
                Throw New BOException("Ошибка при смене категории должника", ex)
            End Try
        End Sub

        ''' <summary>The categories a debtor can be given: all; or, asked for a builder, its own category, else the others.</summary>
        Public Shared Function GetCategories() As String()
            ' The result is the seven non-builder entries followed by the builder category, eight
            ' strings in all.
            Return GetCategories(False).Concat({BuilderCategory}).ToArray()
        End Function

        Public Shared Function GetCategories(ByVal builder As Boolean) As String()
            ' A builder debtor is offered only its own category.
            If builder Then Return {BuilderCategory}
            ' The first entry is the empty string, which gives the caller a choice of no category.
            Return {"", "градообразующая организация", "сельскохозяйственная организация", "стратегическое предприятие",
                    "кредитная организация", "страховая организация", "субъект естественной монополии"}
        End Function

        ''' <summary>The debtors of the manager with this name and INN (case and spaces ignored), the excluded one left out.</summary>
        Public Shared Function GetByNameByInn(ByVal managerId As Guid, ByVal name As String, ByVal inn As String, ByVal excludeId As Guid) As DeptorDS
            ' A null name or INN is sent as "" so TRIM gets a string. COALESCE lets a debtor
            ' without an INN match an empty INN. Passing the edited debtor's id as excludeId keeps
            ' it out of its own duplicate check. Closed debtors are searched too.
            Return Load("WHERE LOWER(TRIM(D.name)) = LOWER(TRIM(@p1)) AND COALESCE(TRIM(D.inn), '') = TRIM(@p2) AND D.deptor_id <> @p3 AND " &
                "(D.manager_id = @p0 OR EXISTS (SELECT 1 FROM ManagerDeptor MD WHERE MD.deptor_id = D.deptor_id AND MD.manager_id = @p0) OR " &
                "EXISTS (SELECT 1 FROM ManagerProcedure MP WHERE MP.deptor_id = D.deptor_id AND MP.manager_id = @p0))",
                Nothing, managerId, If(name, ""), If(inn, ""), excludeId)
        End Function

        ''' <summary>The warning that debtors like the one entered exist already.</summary>
        Public Shared Function PrepareMessage(ByVal found As DeptorDS, ByVal name As String) As String
            Dim sb As New StringBuilder()
            ' The header shows the name as the user entered it, not as it was found.
            sb.AppendFormat("Найдены должники с наименованием ""{0}"":", name).AppendLine()
            For Each row In found.Deptor
                sb.Append(" - ").Append(DBCommon.StringDBValue(row, "name"))
                ' The INN is added only when it is present and not blank.
                If Not row.IsinnNull() AndAlso row.inn.Trim() <> "" Then sb.Append(", ИНН ").Append(row.inn.Trim())
                sb.AppendLine()
            Next
            Return sb.ToString()
        End Function

        ''' <summary>The debtor's short name: a citizen's last name and initials, else the name.</summary>
        Public Shared Function GetShortDebtorName(ByVal row As DeptorDS.DeptorRow) As String
            ' A row with a non-blank last_name is treated as a person, otherwise the organization
            ' name is used.
            If Not row.Islast_nameNull() AndAlso row.last_name.Trim() <> "" Then
                Return ShortPersonName(row.last_name, DBCommon.StringDBValue(row, "first_name"), DBCommon.StringDBValue(row, "middle_name"))
            End If
            Return DBCommon.StringDBValue(row, "name")
        End Function

        Friend Shared Function ShortPersonName(ByVal lastName As String, ByVal firstName As String, ByVal middleName As String) As String
            ' For example, "Ivanov", "Petr", "Sergeevich" gives "Ivanov P.S.". Initials are added
            ' only for parts that are not blank.
            Dim result = If(lastName, "").Trim()
            If Not String.IsNullOrWhiteSpace(firstName) Then result &= " " & firstName.Trim().Substring(0, 1) & "."
            If Not String.IsNullOrWhiteSpace(middleName) Then result &= middleName.Trim().Substring(0, 1) & "."
            Return result
        End Function

        ''' <summary>The debtor's address: the actual (second) one when asked and filled, else the legal one.</summary>
        Public Shared Function GetDeptorAddress(ByVal deptorId As Guid, ByVal trans As IDbTransaction, ByVal factAddress As Boolean) As String
            Dim ds = GetById(deptorId, trans)
            If ds.Deptor.Count = 0 Then Return String.Empty
            Dim row = ds.Deptor(0)
            ' The actual address lives in the columns with the suffix 2.
            Dim fact = JoinAddress(row, "post_index2", "region2", "city2", "a_address2")
            ' If every actual-address part is empty, the legal address is returned even when the
            ' actual one was asked for.
            If factAddress AndAlso fact <> "" Then Return fact
            Return JoinAddress(row, "post_index", "region1", "city", "a_address")
        End Function

        Friend Shared Function JoinAddress(ByVal row As DataRow, ByVal ParamArray columns() As String) As String
            ' Empty parts are dropped before joining. For example, "123456", "", "City", "Main 1"
            ' gives "123456, City, Main 1".
            Return String.Join(", ", columns.Select(Function(c) DBCommon.StringDBValue(row, c)).Where(Function(v) v <> ""))
        End Function

        ''' <summary>The full name of the debtor's head (manager_lastname, _firstname, _middlename).</summary>
        Public Shared Function GetDebtorManagerFullName(ByVal row As DeptorDS.DeptorRow) As String
            ' Blank parts are dropped, so a missing middle name leaves no double space.
            Return String.Join(" ", {"manager_lastname", "manager_firstname", "manager_middlename"}.
                               Select(Function(c) DBCommon.StringDBValue(row, c)).Where(Function(v) v <> ""))
        End Function

        ''' <summary>The name of the debtor's head: full, or last name and initials.</summary>
        Public Shared Function GetDeptorManagerName(ByVal deptorId As Guid, ByVal trans As IDbTransaction, ByVal fullName As Boolean) As String
            Dim ds = GetById(deptorId, trans)
            If ds.Deptor.Count = 0 Then Return String.Empty
            Dim row = ds.Deptor(0)
            If fullName Then Return GetDebtorManagerFullName(row)
            ' The short form uses the same initials logic as the debtor's own short name.
            Return ShortPersonName(DBCommon.StringDBValue(row, "manager_lastname"), DBCommon.StringDBValue(row, "manager_firstname"), DBCommon.StringDBValue(row, "manager_middlename"))
        End Function

        ''' <summary>What the documents and messages say of the debtor (Nothing when there is no such debtor).</summary>
        Public Shared Function GetDebtorInfo(ByVal deptorId As Guid) As GALRIRIX.GARTARO.Domain.Debtor.DebtorData.DebtorFullInfo
            Dim ds = GetById(deptorId)
            If ds.Deptor.Count = 0 Then Return Nothing
            Dim row = ds.Deptor(0)
            Dim name = DBCommon.StringDBValue(row, "name")
            ' The full name falls back to name when fullname is empty, and the row's fullname is
            ' read only when it is present. FullNameGenetive is built from name, while
            ' полноеИмяРодПадеж is built from that full name. почтовыйАдрес takes the actual
            ' address when it is filled, else the legal one. гражданин runs the procedure-type
            ' query.
            Return New GALRIRIX.GARTARO.Domain.Debtor.DebtorData.DebtorFullInfo() With {
                .полноеИмя = If(DBCommon.StringDBValue(row, "fullname") = "", name, row.fullname), .сокрИмя = GetShortDebtorName(row),
                .FullNameGenetive = GALRIRIX.GARTARO.Common.StringUtils.GetTextToPadezh(name, GALRIRIX.GARTARO.Common.Padezh.Родительный),
                .полноеИмяРодПадеж = GALRIRIX.GARTARO.Common.StringUtils.GetTextToPadezh(If(DBCommon.StringDBValue(row, "fullname") = "", name, row.fullname), GALRIRIX.GARTARO.Common.Padezh.Родительный),
                .инн = DBCommon.StringDBValue(row, "inn"), .кпп = DBCommon.StringDBValue(row, "kpp"),
                .огрн = DBCommon.StringDBValue(row, "ogrn"), .снилс = DBCommon.StringDBValue(row, "snils"),
                .адрес = GetDeptorAddress(deptorId, Nothing, False), .почтовыйАдрес = GetDeptorAddress(deptorId, Nothing, True),
                .рукПолноеИмя = GetDebtorManagerFullName(row), .рукСокрИмя = GetDeptorManagerName(deptorId, Nothing, False),
                .категория = DBCommon.StringDBValue(row, "category"), .гражданин = IsPhysical(row)}
        End Function

        Public Shared Function GetShortDebtorInfo(ByVal deptorId As Guid) As GALRIRIX.GARTARO.Domain.Debtor.DebtorInfo
            ' The result is Nothing when there is no such debtor, the same as GetDebtorInfo.
            Dim ds = GetById(deptorId)
            If ds.Deptor.Count = 0 Then Return Nothing
            Dim row = ds.Deptor(0)
            Return New GALRIRIX.GARTARO.Domain.Debtor.DebtorInfo() With {
                .ShortName = GetShortDebtorName(row), .INN = DBCommon.StringDBValue(row, "inn"),
                .OGRN = DBCommon.StringDBValue(row, "ogrn"), .SNILS = DBCommon.StringDBValue(row, "snils")}
        End Function

    End Class

End Namespace
