' Reads, writes and closes the procedures a manager runs for a debtor, and builds from them the
' Russian texts of court acts and notices. Nearly every read goes through Load, which puts a where
' fragment between SelectSql and OrderSql, so each row also carries the debtor, procedure-type and
' manager names. The IDbConnection overloads fill on the caller's connection instead and do not
' wrap errors. Writes are either single UPDATE, INSERT or DELETE statements keyed by the manager,
' type and debtor triple or by manproc_id, or a DataAccess.Update of the typed table. The text
' builders nest: GetFoundation, ManagerPart, DebtorNumbers and CourtOf feed GetLongFoundation and
' GetProcedureMessage, and the EFIR and trade messages wrap those, each step querying its rows
' again by id.
Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>The procedures a manager runs for a debtor (ManagerProcedure). Pattern: ManagerBO.vb.</summary>
    Partial Public NotInheritable Class ManagerProcedureBO

        ' The procedure with the names the screens show beside it: debtor, procedure type, manager.
        Private Const SelectSql As String =
            "SELECT MP.*, COALESCE(D.name, '') AS d_name, P.name AS p_name, COALESCE(P.shortname, '') AS p_shortname, P.parent_id AS p_parent_id, " &
            "P.readablename AS p_readablename, M.firstname AS m_firstname, M.lastname AS m_lastname, M.middlename AS m_middlename, " &
            "TRIM(COALESCE(M.lastname, '') || ' ' || COALESCE(LEFT(M.firstname, 1) || '.', '') || COALESCE(LEFT(M.middlename, 1) || '.', '')) AS m_shortname " &
            "FROM ManagerProcedure MP LEFT JOIN Deptor D ON D.deptor_id = MP.deptor_id " &
            "LEFT JOIN ProcedureList P ON P.procedure_id = MP.procedure_id LEFT JOIN Manager M ON M.manager_id = MP.manager_id "
        ''' <summary>
        ''' Appended after every where fragment, so a fragment must be empty or begin with WHERE and
        ''' must not add its own ORDER BY. The leading space keeps it apart from the fragment.
        ''' D.name and P.shortname come from LEFT JOINs, so rows with no matching debtor or type
        ''' sort by NULL.
        ''' </summary>
        Private Const OrderSql As String = " ORDER BY D.name, P.shortname"

        ''' <summary>
        ''' The class has only Shared members, so the private constructor keeps it from being
        ''' instantiated.
        ''' </summary>
        Private Sub New()
        End Sub

        Private Shared Function Load(ByVal where As String, ByVal trans As IDbTransaction, ByVal ParamArray args() As Object) As ManagerProcedureDS
            Try
                Dim ds As New ManagerProcedureDS()
                DataAccess.Fill(ds.ManagerProcedure, SelectSql & where & OrderSql, trans, args)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении процедур", ex)
            End Try
        End Function

        Public Shared Function GetAll(Optional ByVal showClosed As Boolean = True, Optional ByVal trans As IDbTransaction = Nothing) As ManagerProcedureDS
            ' With showClosed False, COALESCE makes a procedure whose closed is NULL count as
            ' open, so it is still listed.
            Return Load(If(showClosed, "", "WHERE NOT COALESCE(MP.closed, false)"), trans)
        End Function

        ''' <summary>
        ''' This overload fills on the caller's connection with no transaction and no BOException
        ''' wrapping, and it never filters out closed procedures.
        ''' </summary>
        Public Shared Function GetAll(ByVal conn As IDbConnection) As ManagerProcedureDS
            Dim ds As New ManagerProcedureDS()
            DataAccess.Fill(conn, ds.ManagerProcedure, SelectSql & OrderSql)
            Return ds
        End Function

        ''' <summary>
        ''' Returns an empty set when the id is unknown; callers check Count before reading row 0.
        ''' </summary>
        Public Shared Function GetByManProcId(ByVal manprocId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As ManagerProcedureDS
            Return Load("WHERE MP.manproc_id = @p0", trans, manprocId)
        End Function

        ''' <summary>
        ''' Callers read only row 0, so if the triple matched more than one procedure, the first one
        ''' in debtor-name, type-shortname order wins.
        ''' </summary>
        Public Shared Function GetById(ByVal managerId As Guid, ByVal procedureId As Guid, ByVal deptorId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As ManagerProcedureDS
            Return Load("WHERE MP.manager_id = @p0 AND MP.procedure_id = @p1 AND MP.deptor_id = @p2", trans, managerId, procedureId, deptorId)
        End Function

        ''' <summary>
        ''' GetByManagerId(id) and GetByManagerId(id, trans) resolve to this overload; passing a
        ''' Boolean second selects one of the overloads below.
        ''' </summary>
        Public Shared Function GetByManagerId(ByVal managerId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As ManagerProcedureDS
            Return Load("WHERE MP.manager_id = @p0", trans, managerId)
        End Function

        ''' <summary>
        ''' Same filter as the transaction overload below, but it fills on the given connection and
        ''' lets any exception through unwrapped.
        ''' </summary>
        Public Shared Function GetByManagerId(ByVal managerId As Guid, ByVal showClosed As Boolean, ByVal conn As IDbConnection) As ManagerProcedureDS
            Dim ds As New ManagerProcedureDS()
            DataAccess.Fill(conn, ds.ManagerProcedure, SelectSql & "WHERE MP.manager_id = @p0" & If(showClosed, "", " AND NOT COALESCE(MP.closed, false)") & OrderSql, managerId)
            Return ds
        End Function

        Public Shared Function GetByManagerId(ByVal managerId As Guid, ByVal showClosed As Boolean, Optional ByVal trans As IDbTransaction = Nothing) As ManagerProcedureDS
            Return Load("WHERE MP.manager_id = @p0" & If(showClosed, "", " AND NOT COALESCE(MP.closed, false)"), trans, managerId)
        End Function

        Public Shared Function GetByDeptorId(ByVal deptorId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As ManagerProcedureDS
            Return Load("WHERE MP.deptor_id = @p0", trans, deptorId)
        End Function

        ''' <summary>
        ''' Always runs on the shared connection, outside any transaction.
        ''' </summary>
        Public Shared Function GetByDeptorId(ByVal deptorId As Guid, ByVal showClosed As Boolean) As ManagerProcedureDS
            Return Load("WHERE MP.deptor_id = @p0" & If(showClosed, "", " AND NOT COALESCE(MP.closed, false)"), Nothing, deptorId)
        End Function

        Public Shared Function GetByDeptorProcId(ByVal deptorId As Guid, ByVal procedureId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As ManagerProcedureDS
            Return Load("WHERE MP.deptor_id = @p0 AND MP.procedure_id = @p1", trans, deptorId, procedureId)
        End Function

        ''' <summary>The debtor's procedures of the given type or of a type under it.</summary>
        Public Shared Function GetByDepProcParID(ByVal deptorId As Guid, ByVal parentId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As ManagerProcedureDS
            ' Both @p1 references bind to the same parentId. The match goes only one level down: a
            ' procedure of type X, or of a type whose parent is X, is returned, but one whose
            ' type's parent is itself a child of X is not.
            Return Load("WHERE MP.deptor_id = @p0 AND (MP.procedure_id = @p1 OR P.parent_id = @p1)", trans, deptorId, parentId)
        End Function

        ''' <summary>The procedure types this one can be moved into: the others that the manager has no procedure of for the debtor.</summary>
        Public Shared Function GetProceduresForMove(ByVal managerId As Guid, ByVal deptorId As Guid, ByVal procedureId As Guid) As List(Of ItemList)
            ' The placeholders are numbered by argument position, not by the order they appear in:
            ' @p2 is procedureId, the third argument. The query excludes the current type and
            ' every type the manager already runs for this debtor, and sorts the rest by name.
            Dim table = DataAccess.Fill(New DataTable(), "SELECT P.procedure_id, P.name FROM ProcedureList P WHERE P.procedure_id <> @p2 AND NOT EXISTS " &
                                        "(SELECT 1 FROM ManagerProcedure MP WHERE MP.manager_id = @p0 AND MP.deptor_id = @p1 AND MP.procedure_id = P.procedure_id) ORDER BY P.name",
                                        Nothing, managerId, deptorId, procedureId)
            Return table.Rows.Cast(Of DataRow)().Select(Function(r) New ItemList(CType(r("procedure_id"), Guid), CStr(r("name")))).ToList()
        End Function

        ''' <summary>The manproc_id of the procedure, Guid.Empty when there is none.</summary>
        Public Shared Function GetManProcID(ByVal managerId As Guid, ByVal procedureId As Guid, ByVal deptorId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As Guid
            ' Guid.Empty is the "not found" sentinel; CascadeDelete returns early on it.
            Dim ds = GetById(managerId, procedureId, deptorId, trans)
            Return If(ds.ManagerProcedure.Count > 0, ds.ManagerProcedure(0).manproc_id, Guid.Empty)
        End Function

        ''' <summary>A new procedure row with its own id, not yet added to the table.</summary>
        Public Shared Function NewManagerProcedureRow(ByVal ds As ManagerProcedureDS) As ManagerProcedureDS.ManagerProcedureRow
            Dim row = ds.ManagerProcedure.NewManagerProcedureRow()
            ' The id is set at creation, so the row can be referenced before it is saved.
            row.manproc_id = Guid.NewGuid()
            ' Set explicitly, so a new procedure passes the NOT COALESCE(closed, false) filters of
            ' the showClosed overloads as open.
            row.closed = False
            Return row
        End Function

        ''' <summary>Saves the new procedure of the set (an id is given where it has none) and returns its id.</summary>
        Public Shared Function Create(ByVal ds As ManagerProcedureDS, Optional ByVal trans As IDbTransaction = Nothing) As Guid
            ' Takes row 0 whatever its state, so the set is expected to hold only the procedure
            ' being created. Update below still writes every changed row in the table.
            Dim row = ds.ManagerProcedure(0)
            ' Both a NULL id and Guid.Empty get a fresh Guid. A row made by NewManagerProcedureRow
            ' keeps the id it already has.
            If row.Ismanproc_idNull() OrElse row.manproc_id = Guid.Empty Then row.manproc_id = Guid.NewGuid()
            Update(ds, trans)
            Return row.manproc_id
        End Function

        ''' <summary>Writes the new procedure and binds the user who made it to it (UserProcedure).</summary>
        Public Shared Function Create(ByVal ds As ManagerProcedureDS, ByVal user As Object, ByVal trans As IDbTransaction) As Guid
            ' user is late bound: any object whose Id converts to Guid works. ON CONFLICT keeps a
            ' repeated binding of the same user from failing the insert.
            Dim manprocId = Create(ds, trans)
            DataAccess.Execute("INSERT INTO UserProcedure (user_id, manproc_id) VALUES (@p0, @p1) ON CONFLICT DO NOTHING", trans, CType(user.Id, Guid), manprocId)
            Return manprocId
        End Function

        Public Shared Sub Update(ByVal ds As ManagerProcedureDS, Optional ByVal trans As IDbTransaction = Nothing)
            Try
                ' DataAccess.Update applies each row's state (added, modified, deleted) to
                ' ManagerProcedure.
                DataAccess.Update(ds.ManagerProcedure, trans)
            Catch ex As Exception
                Throw New BOException("Ошибка при сохранении процедуры", ex)
            End Try
        End Sub

        Public Shared Sub Delete(ByVal managerId As Guid, ByVal procedureId As Guid, ByVal deptorId As Guid, Optional ByVal trans As IDbTransaction = Nothing)
            Try
                ' Removes only the ManagerProcedure row. Rows in other tables that carry its
                ' manproc_id stay; CascadeDelete removes those as well.
                DataAccess.Execute("DELETE FROM ManagerProcedure WHERE manager_id = @p0 AND procedure_id = @p1 AND deptor_id = @p2", trans, managerId, procedureId, deptorId)
            Catch ex As Exception
                Throw New BOException("Ошибка при удалении процедуры", ex)
            End Try
        End Sub

        ''' <summary>The column's value, or the default when the row holds NULL there.</summary>
        Public Shared Function CheckDBNull(ByVal row As DataRow, ByVal columnName As String, ByVal defaultValue As Object) As Object
            ' DataRow.IsNull throws ArgumentException when the row's table has no column of that
            ' name, so the name must exist in the row's table even though its value may be NULL.
            If row.IsNull(columnName) Then Return defaultValue
            Return row(columnName)
        End Function

        ''' <summary>The parent type of the procedure type, Guid.Empty when it has none.</summary>
        Public Shared Function DefineParentId(ByVal procedureId As Guid) As Guid
            Dim ds = ProcedureBO.GetById(procedureId, Nothing)
            ' An unknown type and a type with no parent both give Guid.Empty, so callers cannot
            ' tell the two apart.
            If ds.Procedure.Count = 0 OrElse ds.Procedure(0).Isparent_idNull() Then Return Guid.Empty
            Return ds.Procedure(0).parent_id
        End Function

        Public Shared Function GetCountClosed() As Integer
            ' A NULL closed is not true, so such rows are not counted here, while the showClosed
            ' filters above treat them as open.
            Return CInt(DataAccess.ExecuteScalar("SELECT COUNT(*) FROM ManagerProcedure WHERE closed", Nothing))
        End Function

        ''' <summary>True when every procedure of the debtor is closed.</summary>
        Public Shared Function CheckDeptorClosed(ByVal deptorId As Guid) As Boolean
            ' A debtor with no procedures at all also gives a count of 0, so it reads as closed.
            Return CInt(DataAccess.ExecuteScalar("SELECT COUNT(*) FROM ManagerProcedure WHERE deptor_id = @p0 AND NOT COALESCE(closed, false)", Nothing, deptorId)) = 0
        End Function

        Public Shared Sub CloseProcedure(ByVal managerId As Guid, ByVal procedureId As Guid, ByVal deptorId As Guid, ByVal closed As Boolean)
            ' Placeholders follow argument position: @p3 is the closed flag, the fourth argument.
            ' Every row matching the triple is updated.
            DataAccess.Execute("UPDATE ManagerProcedure SET closed = @p3 WHERE manager_id = @p0 AND procedure_id = @p1 AND deptor_id = @p2", Nothing, managerId, procedureId, deptorId, closed)
        End Sub

        ''' <summary>The court (contact_id) of the procedure, Nothing when it has none.</summary>
        Public Shared Function GetCourt(ByVal manprocId As Guid) As ContactDS.ContactRow
            Dim mp = GetByManProcId(manprocId)
            ' A procedure that is not found, has no contact_id, or whose contact row is missing
            ' all give Nothing (the last case at the Return below).
            If mp.ManagerProcedure.Count = 0 OrElse mp.ManagerProcedure(0).Iscontact_idNull() Then Return Nothing
            Dim ds = ContactBO.GetById(mp.ManagerProcedure(0).contact_id, Nothing)
            Return If(ds.Contact.Count > 0, ds.Contact(0), Nothing)
        End Function

        Public Shared Function GetJudgeName(ByVal managerId As Guid, ByVal procedureId As Guid, ByVal deptorId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As String
            Dim ds = GetById(managerId, procedureId, deptorId, trans)
            ' A missing procedure and a NULL judge_name both give an empty string, so the typed
            ' getter is never reached on NULL.
            If ds.ManagerProcedure.Count = 0 OrElse ds.ManagerProcedure(0).Isjudge_nameNull() Then Return String.Empty
            Return ds.ManagerProcedure(0).judge_name
        End Function

        ''' <summary>The date the register of claims closed, DateTime.MinValue when not set.</summary>
        Public Shared Function GetRegistryDateClosed(ByVal row As ManagerProcedureDS.ManagerProcedureRow) As Date
            ' Checking for NULL first avoids the typed getter's exception on a NULL column;
            ' callers compare the result with DateTime.MinValue.
            Return If(row.Isregistryclose_dateNull(), DateTime.MinValue, row.registryclose_date)
        End Function

        Public Shared Function GetAppealsJsonByManprocId(ByVal manprocId As Guid) As String
            Dim value = DataAccess.ExecuteScalar("SELECT appeals FROM ManagerProcedure WHERE manproc_id = @p0", Nothing, manprocId)
            ' ExecuteScalar gives Nothing when no row matches and DBNull when the column is NULL.
            ' Both become "[]", an empty JSON array, so callers can always parse the result.
            Return If(value Is Nothing OrElse IsDBNull(value), "[]", CStr(value))
        End Function

        Public Shared Sub UpdateRegistryReportInfo(ByVal manprocId As Guid, ByVal json As String, Optional ByVal trans As IDbTransaction = Nothing)
            DataAccess.Execute("UPDATE ManagerProcedure SET registry_report_data = @p1 WHERE manproc_id = @p0", trans, manprocId, json)
        End Sub

        Public Shared Sub UpdateSubsidiaryByManProcId(ByVal subsidiary As String, ByVal manprocId As Guid, Optional ByVal trans As IDbTransaction = Nothing)
            ' The arguments are in the reverse order of the neighbouring updates: @p0 is the text
            ' and @p1 the id.
            DataAccess.Execute("UPDATE ManagerProcedure SET subsidiary = @p0 WHERE manproc_id = @p1", trans, subsidiary, manprocId)
        End Sub

        Public Shared Sub UpdateGARTAROProcedureCloseDate(ByVal manprocId As Guid, ByVal closeDate As Date?)
            ' Nothing writes NULL and clears the date. CObj boxes the date so that both branches
            ' of If have the type Object.
            DataAccess.Execute("UPDATE ManagerProcedure SET close_date = @p1 WHERE manproc_id = @p0", Nothing, manprocId, If(closeDate.HasValue, CObj(closeDate.Value), DBNull.Value))
        End Sub

        Public Shared Sub UpdateGARTAROProcedureSwitchDate(ByVal manprocId As Guid, ByVal switchDate As Date)
            DataAccess.Execute("UPDATE ManagerProcedure SET switch_date = @p1 WHERE manproc_id = @p0", Nothing, manprocId, switchDate)
        End Sub

        ''' <summary>Sets the date of the current meeting: of the creditors, or of the builders' creditors.</summary>
        Public Shared Sub SetCurrentAssemblyDate(ByVal managerId As Guid, ByVal procedureId As Guid, ByVal deptorId As Guid, ByVal assemblyDate As Date, ByVal isBuilder As Boolean)
            ' The column name comes from the Boolean, not from caller text, so only one of these
            ' two names can be spliced into the SQL.
            DataAccess.Execute("UPDATE ManagerProcedure SET " & If(isBuilder, "assembly_builder_date", "assembly_date") &
                               " = @p3 WHERE manager_id = @p0 AND procedure_id = @p1 AND deptor_id = @p2", Nothing, managerId, procedureId, deptorId, assemblyDate)
        End Sub

        ''' <summary>Points the procedure at its current meeting of the kind (the column of the kind's meeting).</summary>
        Public Shared Sub SetCurrentAssemblyIdByType(ByVal managerId As Guid, ByVal procedureId As Guid, ByVal deptorId As Guid, ByVal assemblyId As Guid, ByVal type As AssemblyType)
            Dim column As String
            ' Any AssemblyType value not listed, the creditors' meeting included, falls through to
            ' assembly_id.
            Select Case type
                Case AssemblyType.CommitteeCreditor : column = "comm_assembly_id"
                Case AssemblyType.WorkerAssembly : column = "worker_assembly_id"
                Case AssemblyType.DevelopersAssembly : column = "builder_assembly_id"
                Case Else : column = "assembly_id"
            End Select
            DataAccess.Execute("UPDATE ManagerProcedure SET " & column & " = @p3 WHERE manager_id = @p0 AND procedure_id = @p1 AND deptor_id = @p2",
                               Nothing, managerId, procedureId, deptorId, DBCommon.DBValue(assemblyId))
        End Sub

        ''' <summary>The type (DBCommon.ManagerProcedureType) of the procedure type or of the one it was made from.</summary>
        Public Shared Function GetTypeByParentId(ByVal parentId As Guid) As Integer
            ' Only converts DBCommon.GetProcedureType's result to Integer; the lookup itself is
            ' done there.
            Return CInt(DBCommon.GetProcedureType(parentId))
        End Function

        ''' <summary>When the procedure ends: its closing date once closed, else the date it was extended to, else its planned end.</summary>
        Public Shared Function GetEndingDate(ByVal row As ManagerProcedureDS.ManagerProcedureRow) As Date
            ' A closed procedure with no close_date falls through to the extension date. An open
            ' procedure with both an extension and a planned end returns the extension. One with
            ' none of these dates gives today, so the result is never empty.
            If Not row.IsclosedNull() AndAlso row.closed AndAlso Not row.Isclose_dateNull() Then Return row.close_date
            If Not row.Isprocedure_continueNull() Then Return row.procedure_continue
            If Not row.Isprocedure_finishNull() Then Return row.procedure_finish
            Return Date.Today
        End Function

        ''' <summary>The name of the procedure's court (the contact's name), "" when it has none.</summary>
        Public Shared Function GetCourtTitle(ByVal managerId As Guid, ByVal procedureId As Guid, ByVal deptorId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As String
            Dim ds = GetById(managerId, procedureId, deptorId, trans)
            ' A missing procedure or a NULL contact_id gives an empty title before the contact
            ' lookup.
            If ds.ManagerProcedure.Count = 0 OrElse ds.ManagerProcedure(0).Iscontact_idNull() Then Return String.Empty
            Dim court = ContactBO.GetById(ds.ManagerProcedure(0).contact_id, trans)
            Return If(court.Contact.Count > 0, court.Contact(0).ContactFullName, String.Empty)
        End Function

        ''' <summary>A recipient of the procedure's letters as the recipient lists read it (late bound).</summary>
        Public Class RecipientInfo
            ''' <summary>
            ''' The members are read late bound by name, so renaming a property breaks those readers
            ''' without a compile error.
            ''' </summary>
            Public Property contact_id As Guid
            Public Property shortname As String
            Public Property address As String
        End Class

        Private Shared Function GetRecipientInfo(ByVal contactId As Object) As RecipientInfo
            ' ExecuteScalar yields Nothing when no row matched and DBNull when the id column is
            ' NULL; both mean there is no recipient.
            If contactId Is Nothing OrElse IsDBNull(contactId) Then Return Nothing
            Dim ds = ContactBO.GetById(CType(contactId, Guid))
            If ds.Contact.Count = 0 Then Return Nothing
            Dim row = ds.Contact(0)
            ' When the contact's shortname is empty, the full name takes its place, so the
            ' recipient list always has a name to show.
            Return New RecipientInfo() With {.contact_id = row.contact_id, .address = ContactBO.GetContactPostAddressFromRow(row),
                                             .shortname = If(DBCommon.StringDBValue(row, "shortname") = "", row.ContactFullName, row.shortname)}
        End Function

        ''' <summary>The tax office of the procedure's debtor (Deptor.ifns_id), Nothing when none is set.</summary>
        Public Shared Function GetIFNSInfo(ByVal manprocId As Guid) As Object
            ' The JOIN means a procedure whose debtor row is missing also gives Nothing.
            Return GetRecipientInfo(DataAccess.ExecuteScalar("SELECT D.ifns_id FROM ManagerProcedure MP JOIN Deptor D ON D.deptor_id = MP.deptor_id WHERE MP.manproc_id = @p0", Nothing, manprocId))
        End Function

        ''' <summary>The registration office of the procedure (rosreestr_id), Nothing when none is set.</summary>
        Public Shared Function GetRosreestInfo(ByVal manprocId As Guid) As Object
            Return GetRecipientInfo(DataAccess.ExecuteScalar("SELECT rosreestr_id FROM ManagerProcedure WHERE manproc_id = @p0", Nothing, manprocId))
        End Function

        ''' <summary>The court's name as it follows "Решение"/"Определение": the usual arbitration court's name in the genitive.</summary>
        Private Shared Function CourtOf(ByVal row As ManagerProcedureDS.ManagerProcedureRow) As String
            If row.Iscontact_idNull() Then Return String.Empty
            Dim ds = ContactBO.GetById(row.contact_id)
            If ds.Contact.Count = 0 Then Return String.Empty
            Dim name = ds.Contact(0).ContactFullName
            ' Substring(16) drops exactly the 16 characters of "Арбитражный суд " (the two words
            ' and both spaces). Example: "Арбитражный суд города Москвы" becomes "Арбитражного
            ' суда города Москвы". A name that starts any other way is returned unchanged.
            If name.StartsWith("Арбитражный суд ", StringComparison.OrdinalIgnoreCase) Then name = "Арбитражного суда " & name.Substring(16)
            Return name
        End Function

        Private Shared Function DateText(ByVal row As DataRow, ByVal column As String) As String
            ' A NULL date becomes a blank "__.__.____" to fill in by hand, so the text still reads
            ' as a sentence.
            Return If(row.IsNull(column), "__.__.____", GALRIRIX.GARTARO.Common.Util.GetDate(CDate(row(column)), GALRIRIX.GARTARO.Common.Util.DateFormat.FULL_DIGIT))
        End Function

        ''' <summary>
        ''' Appends the court act the procedure rests on: the act that began it (beginFoundation:
        ''' a ruling, else a decision), or the act that appointed the manager, which is that same act
        ''' when appointFoundation is set.
        ''' </summary>
        Public Shared Sub GetFoundation(ByVal row As ManagerProcedureDS.ManagerProcedureRow, ByVal foundation As StringBuilder, Optional ByVal isByBeginFoundation As Boolean = True)
            Dim court = CourtOf(row)
            ' Example: isByBeginFoundation False with appointFoundation unset gives byBegin False,
            ' so the appointment act is used.
            Dim byBegin = isByBeginFoundation OrElse CBool(CheckDBNull(row, "appointFoundation", False))
            ' When byBegin is False the act is always "Определение". When it is True,
            ' beginFoundation picks "Определение" and its absence picks "Решение".
            Dim kind = If(Not byBegin OrElse CBool(CheckDBNull(row, "beginFoundation", False)), "Определение", "Решение")
            foundation.Append(kind)
            ' With no court known, the act name is followed directly by " от ".
            If court <> "" Then foundation.Append(" ").Append(court)
            ' The act that began the procedure is dated by procedure_start; the appointing act is
            ' dated by assigned_manager_date.
            foundation.Append(" от ").Append(DateText(row, If(byBegin, "procedure_start", "assigned_manager_date")))
            foundation.Append(" по делу № ").Append(DBCommon.StringDBValue(row, "verdict_id"))
        End Sub

        ''' <summary>
        ''' The opening of a notice: the manager of the debtor (its numbers and address), the
        ''' manager's numbers and self-regulating organization, and the act the manager acts on.
        ''' </summary>
        Public Shared Function GetLongFoundation(ByVal manprocId As Guid, ByVal deptorId As Guid, ByVal managerId As Guid, ByVal isByBeginFoundation As Boolean) As String
            Dim mp = GetByManProcId(manprocId)
            Dim deptor = DeptorBO.GetById(deptorId)
            Dim manager = ManagerBO.GetById(managerId)
            ' If the procedure, the debtor or the manager is missing, the result is an empty
            ' string rather than partial text.
            If mp.ManagerProcedure.Count = 0 OrElse deptor.Deptor.Count = 0 OrElse manager.Manager.Count = 0 Then Return String.Empty
            Dim sb As New StringBuilder()
            sb.Append(ManagerPart(mp.ManagerProcedure(0), deptor.Deptor(0), manager.Manager(0)))
            sb.Append(", действующий на основании: ")
            GetFoundation(mp.ManagerProcedure(0), sb, isByBeginFoundation)
            ' Ends with a period; GetTradeMessageForEfir trims it off to keep appending.
            Return sb.Append(".").ToString()
        End Function

        ' "Конкурсный управляющий ООО «Ромашка» (ИНН ..., ОГРН ..., адрес: ...) Петров Иван Сергеевич (ИНН ..., СНИЛС ...), член «СРО» (адрес: ...)"
        Private Shared Function ManagerPart(ByVal mp As ManagerProcedureDS.ManagerProcedureRow, ByVal deptor As DeptorDS.DeptorRow, ByVal manager As ManagerDS.ManagerRow) As String
            Dim sb As New StringBuilder()
            Dim procedure = ProcedureBO.GetById(mp.procedure_id, Nothing)
            ' The type's manager title comes first; when the type row is missing, the text starts
            ' at the debtor's name.
            If procedure.Procedure.Count > 0 Then sb.Append(DBCommon.StringDBValue(procedure.Procedure(0), "managertitle")).Append(" ")
            sb.Append(DBCommon.StringDBValue(deptor, "name")).Append(DebtorNumbers(deptor, True)).Append(" ")
            ' Only non-empty name parts are joined, so a missing middle name leaves no double
            ' space.
            sb.Append(String.Join(" ", {"lastname", "firstname", "middlename"}.Select(Function(c) DBCommon.StringDBValue(manager, c)).Where(Function(v) v <> "")))
            sb.Append(" (ИНН ").Append(DBCommon.StringDBValue(manager, "inn")).Append(", СНИЛС ").Append(DBCommon.StringDBValue(manager, "snils")).Append(")")
            sb.Append(", член «").Append(DBCommon.StringDBValue(manager, "memberof")).Append("»")
            ' StringDBValue checks for a non-empty value first, so the typed sro_address getter,
            ' which would throw on NULL, is only reached when there is a value.
            If DBCommon.StringDBValue(manager, "sro_address") <> "" Then sb.Append(" (адрес: ").Append(manager.sro_address).Append(")")
            Return sb.ToString()
        End Function

        Private Shared Function DebtorNumbers(ByVal deptor As DeptorDS.DeptorRow, ByVal withAddress As Boolean) As String
            Dim items As New List(Of String)
            For Each pair In {({"ИНН", "inn"}), ({"ОГРН", "ogrn"}), ({"СНИЛС", "snils"})}
                ' Only filled numbers are listed. Example: INN and OGRN set, SNILS empty and no
                ' address gives " (ИНН …, ОГРН …)".
                If DBCommon.StringDBValue(deptor, pair(1)) <> "" Then items.Add(pair(0) & " " & DBCommon.StringDBValue(deptor, pair(1)))
            Next
            If withAddress Then
                Dim address = DeptorBO.JoinAddress(deptor, "post_index", "region1", "city", "a_address")
                If address <> "" Then items.Add("адрес: " & address)
            End If
            ' With nothing to list, no parentheses are added at all.
            Return If(items.Count = 0, "", " (" & String.Join(", ", items) & ")")
        End Function

        ''' <summary>
        ''' The message that the procedure began: what the court ruled (or decided) on the debtor,
        ''' for how long, and who manages; with the manager's address for letters when asked.
        ''' </summary>
        Public Shared Function GetProcedureMessage(ByVal row As ManagerProcedureDS.ManagerProcedureRow, ByVal withManagerAddress As Boolean) As String
            Dim deptor = DeptorBO.GetById(row.deptor_id)
            Dim manager = ManagerBO.GetById(row.manager_id)
            If deptor.Deptor.Count = 0 OrElse manager.Manager.Count = 0 Then Return String.Empty
            ' beginFoundation picks the wording of the act: a ruling that introduces a procedure,
            ' or a decision that declares the debtor bankrupt and opens one.
            Dim byDefinition = CBool(CheckDBNull(row, "beginFoundation", False))
            Dim procedure = ProcedureBO.GetById(row.procedure_id, Nothing)
            Dim procedureName = If(procedure.Procedure.Count > 0, DBCommon.StringDBValue(procedure.Procedure(0), "readablename"), "")
            Dim sb As New StringBuilder()
            Dim court = CourtOf(row)
            ' CourtOf gives the genitive form, but here the court is the subject of the sentence,
            ' so the form is turned back to the nominative. With no court, the generic
            ' "Арбитражный суд" is used.
            sb.Append(If(court = "", "Арбитражный суд", court.Replace("Арбитражного суда", "Арбитражный суд")))
            sb.Append(" по делу № ").Append(DBCommon.StringDBValue(row, "verdict_id")).Append(" от ").Append(DateText(row, "procedure_start"))
            sb.Append(If(byDefinition, " определил ввести в отношении ", " решил признать "))
            sb.Append(DBCommon.StringDBValue(deptor.Deptor(0), "name")).Append(DebtorNumbers(deptor.Deptor(0), True))
            sb.Append(If(byDefinition, " процедуру ", " банкротом и открыть процедуру ")).Append(procedureName)
            If Not row.Isprocedure_finishNull() Then sb.Append(" сроком до ").Append(DateText(row, "procedure_finish"))
            ' The debtor's numbers were already appended after its name, so the identical
            ' DebtorNumbers text is cut out of ManagerPart's output to avoid repeating it.
            sb.Append(". ").Append(ManagerPart(row, deptor.Deptor(0), manager.Manager(0)).Replace(DebtorNumbers(deptor.Deptor(0), True), ""))
            If withManagerAddress Then
                ' Uses the manager's a_ address columns, the same ones ManagerBO lists as the
                ' legal address.
                Dim address = DeptorBO.JoinAddress(manager.Manager(0), "a_index", "a_region", "a_city", "a_address")
                If address <> "" Then sb.Append(", адрес для направления корреспонденции: ").Append(address)
            End If
            Return sb.Append(".").ToString()
        End Function

        ''' <summary>The message of the procedure's start for the register of bankruptcy information.</summary>
        Public Shared Function GetProcedureMessageForEfir(ByVal row As ManagerProcedureDS.ManagerProcedureRow) As String
            ' The EFIR message always carries the manager's address for letters.
            Return GetProcedureMessage(row, True)
        End Function

        ''' <summary>
        ''' The message of a sale by auction: who sells the debtor's property and on what act, then
        ''' the lots (lotInfo); for a newspaper also how to reach the manager.
        ''' </summary>
        Public Shared Function GetTradeMessageForEfir(ByVal row As ManagerProcedureDS.ManagerProcedureRow, ByVal lotInfo As String, ByVal forNewspaper As Boolean) As String
            ' The closing period of the long foundation is trimmed so that the clauses below
            ' continue the same sentence.
            Dim sb As New StringBuilder(GetLongFoundation(row.manproc_id, row.deptor_id, row.manager_id, True).TrimEnd("."c))
            If forNewspaper Then
                Dim manager = ManagerBO.GetById(row.manager_id)
                If manager.Manager.Count > 0 Then
                    For Each pair In {({"тел.", "phone"}), ({"e-mail:", "email"})}
                        ' Only a filled phone or e-mail is added, each after a comma with its
                        ' label.
                        If DBCommon.StringDBValue(manager.Manager(0), pair(1)) <> "" Then sb.Append(", ").Append(pair(0)).Append(" ").Append(manager.Manager(0)(pair(1)))
                    Next
                End If
            End If
            ' The lot text goes after this fixed sentence unchanged, so lotInfo must be complete
            ' and punctuated by the caller.
            sb.Append(", сообщает о проведении торгов по продаже имущества должника. ")
            Return sb.Append(lotInfo).ToString()
        End Function

        ''' <summary>The rules of taking part in an auction that the messages of a sale carry (art. 110 of the bankruptcy law).</summary>
        Public Shared Function GetTradeRuleMessage() As String
            Return "Для участия в торгах заявитель представляет оператору электронной площадки заявку на участие в торгах в форме электронного документа, " &
                   "подписанного электронной подписью заявителя, с приложением документов, предусмотренных пунктом 11 статьи 110 Федерального закона " &
                   "«О несостоятельности (банкротстве)», и вносит задаток в размере и в срок, указанные в сообщении. " &
                   "Победителем торгов признается участник, предложивший наиболее высокую цену."
        End Function

        ''' <summary>What the documents and web forms are told of the procedure (serialized to JSON); Nothing when there is none.</summary>
        Public Shared Function GetManagerProcedureInfo(ByVal manprocId As Guid) As Object
            Dim ds = GetByManProcId(manprocId)
            If ds.ManagerProcedure.Count = 0 Then Return Nothing
            Dim row = ds.ManagerProcedure(0)
            Dim foundation As New StringBuilder()
            ' Called twice: once for the act that began the procedure, once for the act that
            ' appointed the manager, which differ unless appointFoundation is set.
            GetFoundation(row, foundation, True)
            Dim managerFoundation As New StringBuilder()
            GetFoundation(row, managerFoundation, False)
            ' The Russian keys are what the consumers read. The start and appointment dates pass
            ' through StringDBValue, while the ending date is formatted by GetEndingDate and so is
            ' never empty.
            Return New Dictionary(Of String, Object) From {
                {"номерДела", DBCommon.StringDBValue(row, "verdict_id")},
                {"тип", DBCommon.StringDBValue(row, "p_shortname")},
                {"наименование", DBCommon.StringDBValue(row, "p_readablename")},
                {"датаНачала", DBCommon.StringDBValue(row, "procedure_start")},
                {"датаОкончания", GALRIRIX.GARTARO.Common.Util.GetDate(GetEndingDate(row), GALRIRIX.GARTARO.Common.Util.DateFormat.FULL_DIGIT)},
                {"датаНазначения", DBCommon.StringDBValue(row, "assigned_manager_date")},
                {"суд", GetCourtTitle(row.manager_id, row.procedure_id, row.deptor_id)},
                {"судья", DBCommon.StringDBValue(row, "judge_name")},
                {"основание", foundation.ToString()},
                {"основаниеНазначения", managerFoundation.ToString()},
                {"закрыта", CBool(CheckDBNull(row, "closed", False))}}
        End Function

        ''' <summary>
        ''' The procedure as it becomes when moved to another type (not saved): a copy under a new id
        ''' with the new type's names and no closed register.
        ''' </summary>
        Public Shared Function Move(ByVal managerId As Guid, ByVal procedureId As Guid, ByVal deptorId As Guid, ByVal newProcedureId As Guid) As ManagerProcedureDS.ManagerProcedureRow
            Dim current = GetById(managerId, procedureId, deptorId)
            If current.ManagerProcedure.Count = 0 Then Throw New BOException("Процедура для перевода не найдена")
            Dim ds As New ManagerProcedureDS()
            Dim row = ds.ManagerProcedure.NewManagerProcedureRow()
            ' ItemArray copies every column, the joined display names included. The lines below
            ' then replace the id, the type and the type's names.
            row.ItemArray = current.ManagerProcedure(0).ItemArray
            row.manproc_id = Guid.NewGuid()
            row.procedure_id = newProcedureId
            ' The closed-register date is cleared so that the moved procedure starts with an open
            ' register.
            row.Setregistryclose_dateNull()
            Dim procedure = ProcedureBO.GetById(newProcedureId, Nothing)
            ' If the new type is not found, the row keeps the old type's display names while
            ' procedure_id already points at the new type.
            If procedure.Procedure.Count > 0 Then
                For Each pair In {({"p_name", "name"}), ({"p_shortname", "shortname"}), ({"p_readablename", "readablename"}), ({"p_parent_id", "parent_id"})}
                    row(pair(0)) = procedure.Procedure(0)(pair(1))
                Next
            End If
            ' Adding the row to a fresh set marks it Added, so a later Create or Update inserts
            ' it; nothing is written to the database here.
            ds.ManagerProcedure.AddManagerProcedureRow(row)
            Return row
        End Function

        ''' <summary>
        ''' Deletes the procedure with all that hangs on it: the rows of every table that holds a
        ''' manproc_id of it, then the procedure; in the given transaction, else in one of its own.
        ''' </summary>
        Public Shared Sub CascadeDelete(ByVal managerId As Guid, ByVal procedureId As Guid, ByVal deptorId As Guid, ByVal trans As IDbTransaction)
            ' The lookup runs before any transaction of this method's own is begun, so with trans
            ' Nothing it reads outside it.
            Dim manprocId = GetManProcID(managerId, procedureId, deptorId, trans)
            ' An unknown procedure is not an error: nothing is deleted.
            If manprocId = Guid.Empty Then Return
            Dim own = trans Is Nothing
            ' The method owns the transaction only when none was passed; a caller's transaction is
            ' left for the caller to commit or roll back.
            If own Then trans = DBCommon.GetConnection().BeginTransaction()
            Try
                ' Lists every base table in the current schema that has a manproc_id column,
                ' except ManagerProcedure itself, which PostgreSQL stores in lower case because
                ' the name is unquoted. Views are left out because they are not base tables.
                Dim tables = DataAccess.Fill(New DataTable(), "SELECT table_name FROM information_schema.columns WHERE column_name = 'manproc_id' " &
                    "AND table_schema = current_schema() AND table_name <> 'managerprocedure' AND table_name IN " &
                    "(SELECT table_name FROM information_schema.tables WHERE table_type = 'BASE TABLE' AND table_schema = current_schema())", trans)
                For Each table As DataRow In tables.Rows
                    ' The name is quoted so that it is used exactly as information_schema reports
                    ' it.
                    DataAccess.Execute("DELETE FROM """ & CStr(table(0)) & """ WHERE manproc_id = @p0", trans, manprocId)
                Next
                ' The procedure row goes last, after the rows that reference it.
                DataAccess.Execute("DELETE FROM ManagerProcedure WHERE manproc_id = @p0", trans, manprocId)
                If own Then trans.Commit()
            Catch ex As Exception
                ' Rolls back only its own transaction, then rethrows the failure as a BOException
                ' either way.
                If own Then trans.Rollback()
                Throw New BOException("Ошибка при удалении процедуры", ex)
            End Try
        End Sub

    End Class

End Namespace
