Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>The contacts (counterparties: persons, firms, banks, courts, ...). Pattern: ManagerBO.vb.</summary>
    Public NotInheritable Class ContactBO

        Private Const SelectSql As String =
            "SELECT C.*, T.name AS ContactTypeName FROM Contact C LEFT JOIN ContactType T ON T.type_id = C.type_id "

        Private Sub New()
        End Sub

        Private Shared Function Load(ByVal where As String, ByVal trans As IDbTransaction, ByVal ParamArray args() As Object) As ContactDS
            Try
                Dim ds As New ContactDS()
                DataAccess.Fill(ds.Contact, SelectSql & where & " ORDER BY C.lastname, C.firstname, C.middlename", trans, args)
                FillContactFullName(ds)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении контрагентов", ex)
            End Try
        End Function

        ''' <summary>All contacts, or those that match the filter (a DataTable.Select expression such as "inn = '...'").</summary>
        Public Shared Function GetAll(ByVal filter As String) As ContactDS
            Dim ds = Load("", Nothing)
            If Not String.IsNullOrEmpty(filter) Then
                Dim keep = ds.Contact.Select(filter)
                For Each row In ds.Contact.ToList()
                    If Array.IndexOf(keep, row) < 0 Then ds.Contact.Rows.Remove(row)
                Next
            End If
            Return ds
        End Function

        Public Shared Function GetById(ByVal contactId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As ContactDS
            Return Load("WHERE C.contact_id = @p0", trans, contactId)
        End Function

        ''' <summary>The contacts of the type (GetGuid of DBCommon.ContactType), but the one excluded.</summary>
        Public Shared Function GetByTypeId(ByVal typeId As Guid, ByVal excludeId As Guid) As ContactDS
            Return Load("WHERE C.type_id = @p0 AND C.contact_id <> @p1", Nothing, typeId, excludeId)
        End Function

        ''' <summary>The contacts whose name (lastname, or the whole name of a person) is the text, ignoring case; the excluded one left out.</summary>
        Public Shared Function ExistsByName(ByVal name As String, Optional ByVal excludeId As Guid = Nothing) As ContactDS
            Return Load("WHERE (LOWER(TRIM(C.lastname)) = LOWER(TRIM(@p0)) OR " &
                        "LOWER(TRIM(CONCAT_WS(' ', C.lastname, C.firstname, C.middlename))) = LOWER(TRIM(@p0))) AND C.contact_id <> @p1",
                        Nothing, If(name, ""), excludeId)
        End Function

        Public Shared Function ExistsByINN(ByVal inn As String, Optional ByVal excludeId As Guid = Nothing) As ContactDS
            Return Load("WHERE TRIM(C.inn) = TRIM(@p0) AND C.contact_id <> @p1", Nothing, If(inn, ""), excludeId)
        End Function

        ''' <summary>The banks whose contact holds the BIK (bank_bik).</summary>
        Public Shared Function GetByBankBik(ByVal bik As String) As ContactDS
            Return Load("WHERE COALESCE(TRIM(C.bank_bik), '') <> '' AND TRIM(C.bank_bik) = TRIM(@p0)", Nothing, If(bik, ""))
        End Function

        Public Shared Function GetContactByInn(ByVal inn As String) As ContactDS
            Return ExistsByINN(inn)
        End Function

        ''' <summary>Contacts of the type whose name holds the text.</summary>
        Public Shared Function GetContactByNameByType(ByVal name As String, ByVal typeId As Guid) As ContactDS
            Return Load("WHERE C.type_id = @p1 AND LOWER(C.lastname) LIKE '%' || LOWER(@p0) || '%'", Nothing, If(name, ""), typeId)
        End Function

        Public Shared Function GetContactByNameByType(ByVal name As String, ByVal type As DBCommon.ContactType) As ContactDS
            Return GetContactByNameByType(name, DBCommon.GetGuid(type))
        End Function

        ''' <summary>Contacts whose name, short name or INN holds the text; with onlyBanks only banks.</summary>
        Public Shared Function FindContactByString(ByVal text As String, ByVal onlyBanks As Boolean) As ContactDS
            Return Load("WHERE (LOWER(CONCAT_WS(' ', C.lastname, C.firstname, C.middlename)) LIKE '%' || LOWER(@p0) || '%' OR " &
                        "LOWER(C.shortname) LIKE '%' || LOWER(@p0) || '%' OR C.inn LIKE '%' || @p0 || '%')" &
                        If(onlyBanks, " AND C.type_id = @p1", ""), Nothing, If(text, ""), DBCommon.GetGuid(DBCommon.ContactType.Bank))
        End Function

        ''' <summary>A new contact row with its own id, not yet added to the table.</summary>
        Public Shared Function NewContactRow(ByVal ds As ContactDS) As ContactDS.ContactRow
            Dim row = ds.Contact.NewContactRow()
            row.contact_id = Guid.NewGuid()
            Return row
        End Function

        ''' <summary>Saves the contacts of the set; returns the id of the first.</summary>
        Public Shared Function Create(ByVal ds As ContactDS, Optional ByVal trans As IDbTransaction = Nothing) As Guid
            Try
                DataAccess.Update(ds.Contact, trans)
                Return If(ds.Contact.Count > 0, ds.Contact(0).contact_id, Guid.Empty)
            Catch ex As Exception
                Throw New BOException("Ошибка при создании контрагента", ex)
            End Try
        End Function

        ''' <summary>Saves the changes of the set; the changed contact records who changed it (author) when given.</summary>
        Public Shared Sub Update(ByVal ds As ContactDS, ByVal row As ContactDS.ContactRow, Optional ByVal changerId As Guid = Nothing, Optional ByVal trans As IDbTransaction = Nothing)
            Try
                If row IsNot Nothing AndAlso changerId <> Guid.Empty AndAlso row.RowState <> DataRowState.Deleted Then row.author = changerId
                DataAccess.Update(ds.Contact, trans)
            Catch ex As Exception
                Throw New BOException("Ошибка при сохранении контрагента", ex)
            End Try
        End Sub

        Public Shared Sub Delete(ByVal contactId As Guid, Optional ByVal trans As IDbTransaction = Nothing)
            Try
                DataAccess.Execute("DELETE FROM Contact WHERE contact_id = @p0", trans, contactId)
            Catch ex As Exception
                Throw New BOException("Ошибка при удалении контрагента", ex)
            End Try
        End Sub

        Public Shared Sub Delete(ByVal row As ContactDS.ContactRow)
            Delete(row.contact_id)
        End Sub

        ''' <summary>The name of the contact: a person's last, first and middle name, else the name (lastname).</summary>
        Public Shared Function GetFullName(ByVal row As ContactDS.ContactRow) As String
            Dim parts As New List(Of String)
            For Each column In {"lastname", "firstname", "middlename"}
                If Not row.IsNull(column) AndAlso CStr(row(column)).Trim() <> "" Then parts.Add(CStr(row(column)).Trim())
            Next
            Return String.Join(" ", parts)
        End Function

        Public Shared Sub FillContactFullName(ByVal ds As ContactDS)
            For Each row In ds.Contact
                If row.RowState = DataRowState.Deleted Then Continue For
                Dim state = row.RowState
                row.ContactFullName = GetFullName(row)
                If state = DataRowState.Unchanged Then row.AcceptChanges()
            Next
        End Sub

        Public Shared Function GetContactName(ByVal contactId As Guid, ByVal fullName As Boolean, ByVal withType As Boolean) As String
            Dim ds = GetById(contactId)
            If ds.Contact.Count = 0 Then Return String.Empty
            Dim row = ds.Contact(0)
            Dim name = If(fullName OrElse row.IsshortnameNull() OrElse row.shortname.Trim() = "", row.ContactFullName, row.shortname)
            If withType AndAlso Not row.IsContactTypeNameNull() Then name &= " (" & row.ContactTypeName & ")"
            Return name
        End Function

        Public Shared Function ExistsByShortName(ByVal name As String, Optional ByVal excludeId As Guid = Nothing) As ContactDS
            Return Load("WHERE LOWER(TRIM(C.shortname)) = LOWER(TRIM(@p0)) AND C.contact_id <> @p1", Nothing, If(name, ""), excludeId)
        End Function

        Public Shared Function ExistsByOgrn(ByVal ogrn As String, Optional ByVal excludeId As Guid = Nothing) As ContactDS
            Return Load("WHERE TRIM(C.ogrn) = TRIM(@p0) AND C.contact_id <> @p1", Nothing, If(ogrn, ""), excludeId)
        End Function

        ''' <summary>The contacts with this name (as ExistsByName) and INN.</summary>
        Public Shared Function ExistsByNameINN(ByVal name As String, ByVal inn As String, Optional ByVal trans As IDbTransaction = Nothing) As ContactDS
            Return Load("WHERE (LOWER(TRIM(C.lastname)) = LOWER(TRIM(@p0)) OR LOWER(TRIM(CONCAT_WS(' ', C.lastname, C.firstname, C.middlename))) = LOWER(TRIM(@p0))) " &
                        "AND TRIM(C.inn) = TRIM(@p1)", trans, If(name, ""), If(inn, ""))
        End Function

        Public Shared Function ExistsByINNOGRN(ByVal inn As String, ByVal ogrn As String) As ContactDS
            Return Load("WHERE TRIM(C.inn) = TRIM(@p0) AND TRIM(C.ogrn) = TRIM(@p1)", Nothing, If(inn, ""), If(ogrn, ""))
        End Function

        Public Shared Function ExistsByBIK(ByVal bik As String, Optional ByVal excludeId As Guid = Nothing) As Boolean
            Return Load("WHERE TRIM(C.bank_bik) = TRIM(@p0) AND C.contact_id <> @p1", Nothing, If(bik, ""), excludeId).Contact.Count > 0
        End Function

        Public Shared Function GetContactByPassport(ByVal series As String, ByVal number As String) As ContactDS
            Return Load("WHERE TRIM(C.passport_series) = TRIM(@p0) AND TRIM(C.passport_number) = TRIM(@p1)", Nothing, If(series, ""), If(number, ""))
        End Function

        ''' <summary>The contacts whose account_contact_id is the given one.</summary>
        Public Shared Function GetContactByAccountContactID(ByVal accountContactId As Guid) As ContactDS
            Return Load("WHERE C.account_contact_id = @p0", Nothing, accountContactId)
        End Function

        ''' <summary>The contacts that are not natural persons; of the type when one is given.</summary>
        Public Shared Function GetNotPhysical(ByVal typeId As Guid) As ContactDS
            Return Load("WHERE C.type_id IS DISTINCT FROM @p0" & If(typeId = Guid.Empty, "", " AND C.type_id = @p1"), Nothing,
                        DBCommon.GetGuid(DBCommon.ContactType.Physical), typeId)
        End Function

        ''' <summary>The self-regulating organizations with this name or short name.</summary>
        Public Shared Function GetSROByName(ByVal name As String) As ContactDS.ContactDataTable
            Return Load("WHERE C.type_id = @p1 AND (LOWER(TRIM(C.lastname)) = LOWER(TRIM(@p0)) OR LOWER(TRIM(C.shortname)) = LOWER(TRIM(@p0)))",
                        Nothing, If(name, ""), DBCommon.GetGuid(DBCommon.ContactType.SRO)).Contact
        End Function

        Public Shared Function GetManagerSROByINN(ByVal inn As String) As ContactDS.ContactDataTable
            Return Load("WHERE C.type_id = @p1 AND TRIM(C.inn) = TRIM(@p0)", Nothing, If(inn, ""), DBCommon.GetGuid(DBCommon.ContactType.SRO)).Contact
        End Function

        ''' <summary>
        ''' The contacts linked to the debtor (DeptorContacts), narrowed by the SQL condition when one is given;
        ''' "C.type_id = 6" (the 1C money import's number of the banks, here ContactType.Bank) gives the debtor's banks.
        ''' </summary>
        Public Shared Function GetByDeptorId(ByVal deptorId As Guid, Optional ByVal condition As String = Nothing) As ContactDS
            If condition?.Trim() = "C.type_id = 6" Then Return GetBankWithoutAccount(deptorId)
            Return Load("WHERE C.contact_id IN (SELECT DC.contact_id FROM DeptorContacts DC WHERE DC.deptor_id = @p0)" &
                        If(String.IsNullOrWhiteSpace(condition), "", " AND (" & condition & ")"), Nothing, deptorId)
        End Function

        ''' <summary>Fills the set with the creditors (registry lines) of the debtor's procedures.</summary>
        Public Shared Function GetCreditorsByDeptorID(ByVal ds As ContactDS, ByVal deptorId As Guid) As ContactDS
            ds.Merge(Load("WHERE C.contact_id IN (SELECT R.contact_id FROM CreditorRegistry R JOIN ManagerProcedure MP ON MP.manproc_id = R.manproc_id " &
                          "WHERE MP.deptor_id = @p0)", Nothing, deptorId))
            Return ds
        End Function

        ''' <summary>
        ''' Fills the set with the contacts: all of them (allContacts), else the creditors of the
        ''' debtor's procedure of the type; narrowed to the types listed and to names holding the text.
        ''' </summary>
        Public Shared Function GetByFilter(ByVal ds As ContactDS, ByVal procedureId As Guid, ByVal deptorId As Guid, ByVal text As String,
                                           ByVal typeIds As ArrayList, ByVal allContacts As Boolean) As ContactDS
            Dim where As New List(Of String) From {"TRUE"}
            Dim args As New List(Of Object) From {procedureId, deptorId, If(text, "")}
            If Not allContacts Then where.Add("C.contact_id IN (SELECT R.contact_id FROM CreditorRegistry R JOIN ManagerProcedure MP ON MP.manproc_id = R.manproc_id " &
                                              "WHERE MP.procedure_id = @p0 AND MP.deptor_id = @p1)")
            If Not String.IsNullOrEmpty(text) Then where.Add("LOWER(CONCAT_WS(' ', C.lastname, C.firstname, C.middlename, C.shortname)) LIKE '%' || LOWER(@p2) || '%'")
            If typeIds IsNot Nothing AndAlso typeIds.Count > 0 Then
                where.Add("C.type_id IN (" & String.Join(", ", typeIds.Cast(Of Object)().Select(Function(t, i) "@p" & (3 + i))) & ")")
                args.AddRange(typeIds.Cast(Of Object)())
            End If
            ds.Merge(Load("WHERE " & String.Join(" AND ", where), Nothing, args.ToArray()))
            Return ds
        End Function

        ''' <summary>The contact's address (fulladdress, else the first set of address columns), "" when there is none.</summary>
        Public Shared Function GetContactAddress(ByVal contactId As Guid) As String
            Dim ds = GetById(contactId)
            If ds.Contact.Count = 0 Then Return String.Empty
            Dim row = ds.Contact(0)
            Dim full = DBCommon.StringDBValue(row, "fulladdress")
            Return If(full <> "", full, DeptorBO.JoinAddress(row, "post_index", "region1", "city", "a_address"))
        End Function

        ''' <summary>The contact's postal address (the second set of address columns), else its address.</summary>
        Public Shared Function GetContactPostAddress(ByVal contactId As Guid) As String
            Dim ds = GetById(contactId)
            Return If(ds.Contact.Count = 0, String.Empty, GetContactPostAddressFromRow(ds.Contact(0)))
        End Function

        Public Shared Function GetContactPostAddressFromRow(ByVal row As ContactDS.ContactRow) As String
            Dim post = DeptorBO.JoinAddress(row, "post_index2", "region2", "city2", "a_address2")
            If post <> "" Then Return post
            Dim full = DBCommon.StringDBValue(row, "fulladdress")
            Return If(full <> "", full, DeptorBO.JoinAddress(row, "post_index", "region1", "city", "a_address"))
        End Function

        ''' <summary>The contact's bank details as the documents print them.</summary>
        Public Shared Function GetContactBankProps(ByVal contactId As Guid) As String
            Dim ds = GetById(contactId)
            If ds.Contact.Count = 0 Then Return String.Empty
            Dim row = ds.Contact(0)
            If Not CBool(If(row.IsNull("bank_is_structured"), False, row("bank_is_structured"))) AndAlso DBCommon.StringDBValue(row, "bank_requisites") <> "" Then Return row.bank_requisites
            Dim items As New List(Of String)
            For Each pair In {({"р/с", "bank_schet"}), ({"в", "bank_name"}), ({"к/с", "bank_korrschet"}), ({"БИК", "bank_bik"}), ({"л/с", "bank_licschet"})}
                If DBCommon.StringDBValue(row, pair(1)) <> "" Then items.Add(pair(0) & " " & DBCommon.StringDBValue(row, pair(1)))
            Next
            Return String.Join(", ", items)
        End Function

        ''' <summary>A value of the contact by the name the templates use: ADDRESS, POSTADDRESS, NAME, BANKPROPS or a column's name.</summary>
        Public Shared Function GetContactParam(ByVal contactId As Guid, ByVal name As String) As String
            Dim ds = GetById(contactId)
            If ds.Contact.Count = 0 OrElse String.IsNullOrEmpty(name) Then Return String.Empty
            Select Case name.ToUpper()
                Case "ADDRESS" : Return GetContactAddress(contactId)
                Case "POSTADDRESS" : Return GetContactPostAddressFromRow(ds.Contact(0))
                Case "NAME", "FULLNAME" : Return ds.Contact(0).ContactFullName
                Case "BANKPROPS" : Return GetContactBankProps(contactId)
            End Select
            Dim column = ds.Contact.Columns.Cast(Of DataColumn)().FirstOrDefault(Function(c) String.Equals(c.ColumnName, name, StringComparison.OrdinalIgnoreCase))
            Return If(column Is Nothing, String.Empty, DBCommon.StringDBValue(ds.Contact(0), column.ColumnName))
        End Function

        ''' <summary>Makes a contact (a natural person) of the manager's data; returns its id.</summary>
        Public Shared Function CreateContactOnBasisManager(ByVal manager As ManagerDS.ManagerRow, Optional ByVal trans As IDbTransaction = Nothing) As Guid
            Dim ds As New ContactDS()
            Dim row = NewContactRow(ds)
            ds.Contact.AddContactRow(row)
            row.type_id = DBCommon.GetGuid(DBCommon.ContactType.Physical)
            For Each pair In {({"lastname", "lastname"}), ({"firstname", "firstname"}), ({"middlename", "middlename"}), ({"inn", "inn"}), ({"email", "email"}),
                              ({"phone", "phone"}), ({"celphone", "celphone"}), ({"fax", "fax"}), ({"post_index", "a_index"}), ({"region1", "a_region"}),
                              ({"city", "a_city"}), ({"a_address", "a_address"}), ({"passport_series", "passport_series"}),
                              ({"passport_number", "passport_number"}), ({"passport_given", "passport_given"})}
                row(pair(0)) = manager(pair(1))
            Next
            Return Create(ds, trans)
        End Function

        ''' <summary>Makes a contact of the debtor's data (a natural person for a citizen, else a firm); returns its id.</summary>
        Public Shared Function CreateContactOnDeptor(ByVal deptor As DeptorDS.DeptorRow, Optional ByVal trans As IDbTransaction = Nothing) As Guid
            Dim ds As New ContactDS()
            Dim row = NewContactRow(ds)
            ds.Contact.AddContactRow(row)
            Dim citizen = DBCommon.StringDBValue(deptor, "last_name") <> ""
            row.type_id = DBCommon.GetGuid(If(citizen, DBCommon.ContactType.Physical, DBCommon.ContactType.Legal))
            If citizen Then
                row.lastname = deptor.last_name
                row("firstname") = deptor("first_name")
                row("middlename") = deptor("middle_name")
            Else
                row("lastname") = If(DBCommon.StringDBValue(deptor, "fullname") <> "", deptor("fullname"), deptor("name"))
                row("shortname") = deptor("name")
            End If
            For Each column In {"inn", "kpp", "ogrn", "phone_code", "phone", "fax", "email", "celphone", "post_index", "region1", "city", "a_address",
                                "post_index2", "region2", "city2", "a_address2", "passport_series", "passport_number", "passport_given"}
                row(column) = deptor(column)
            Next
            Return Create(ds, trans)
        End Function

        ''' <summary>The banks whose name, short name, INN or BIK holds the text; with withBranches also their branches.</summary>
        Public Shared Function FindBankByString(ByVal text As String, ByVal withBranches As Boolean) As ContactDS
            Return Load("WHERE C.type_id = @p1 AND (@p2 OR COALESCE(C.bank_branch_name, '') = '') AND (LOWER(C.lastname) LIKE '%' || LOWER(@p0) || '%' OR " &
                        "LOWER(C.shortname) LIKE '%' || LOWER(@p0) || '%' OR C.inn LIKE '%' || @p0 || '%' OR C.bank_bik LIKE '%' || @p0 || '%')",
                        Nothing, If(text, ""), DBCommon.GetGuid(DBCommon.ContactType.Bank), withBranches)
        End Function

        ''' <summary>The branches of the bank of that INN whose branch name, name, address or BIK holds the text.</summary>
        Public Shared Function FindBankBranch(ByVal text As String, ByVal bankInn As String, Optional ByVal trans As IDbTransaction = Nothing) As ContactDS
            Return Load("WHERE C.type_id = @p1 AND TRIM(C.inn) = TRIM(@p2) AND (LOWER(COALESCE(C.bank_branch_name, '')) LIKE '%' || LOWER(@p0) || '%' OR " &
                        "LOWER(C.lastname) LIKE '%' || LOWER(@p0) || '%' OR LOWER(COALESCE(C.fulladdress, C.a_address, '')) LIKE '%' || LOWER(@p0) || '%' OR " &
                        "C.bank_bik LIKE '%' || @p0 || '%')", trans, If(text, ""), DBCommon.GetGuid(DBCommon.ContactType.Bank), If(bankInn, ""))
        End Function

        ''' <summary>The debtor's credit organizations, each once without its accounts: the banks linked to the debtor or holding its accounts.</summary>
        Public Shared Function GetBankWithoutAccount(ByVal deptorId As Guid) As ContactDS
            Return Load("WHERE C.type_id = @p1 AND (C.contact_id IN (SELECT DC.contact_id FROM DeptorContacts DC WHERE DC.deptor_id = @p0) OR " &
                        "C.contact_id IN (SELECT DA.account_contact_id FROM DeptorAccount DA WHERE DA.deptor_id = @p0))", Nothing, deptorId, DBCommon.GetGuid(DBCommon.ContactType.Bank))
        End Function

    End Class

End Namespace
