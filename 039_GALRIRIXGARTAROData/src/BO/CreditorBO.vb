Imports GALRIRIX.GARTARO.Common

Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>
    ''' The creditors of a procedure as the documents and the address lists see them: the contacts
    ''' of its registry lines, and the lines themselves. Pattern: ManagerBO.vb.
    ''' </summary>
    Public NotInheritable Class CreditorBO

        ' A current claim of registry line cr stands in the registry at @p1: included by then and not excluded.
        Private Const IncludedClaim As String = "EXISTS (SELECT 1 FROM CreditorClaim x WHERE x.registry_id = cr.registry_id AND x.include " &
            "AND NOT COALESCE(x.is_archive, FALSE) AND x.date_in <= @p1 AND (x.exclude_date IS NULL OR x.exclude_date > @p1))"

        Private Sub New()
        End Sub

        Private Shared Function LoadContacts(ByVal where As String, ByVal ParamArray args() As Object) As ContactDS
            Try
                Dim ds As New ContactDS()
                DataAccess.Fill(ds.Contact, "SELECT c.* FROM Contact c WHERE c.contact_id IN (SELECT cr.contact_id FROM CreditorRegistry cr " & where & ") " &
                                "ORDER BY c.lastname, c.firstname, c.middlename", Nothing, args)
                ContactBO.FillContactFullName(ds)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении списка кредиторов", ex)
            End Try
        End Function

        ''' <summary>The creditors of the procedure: all of its registry, or (onlyIncluded) those with a claim in the registry at the date (MinValue: now).</summary>
        Public Shared Function GetListByDeptorEx(ByVal manProcId As Guid, ByVal onlyIncluded As Boolean, ByVal [date] As DateTime) As ContactDS
            Return LoadContacts("WHERE cr.manproc_id = @p0 AND NOT COALESCE(cr.is_archive, FALSE) AND (NOT @p2 OR " & IncludedClaim & ")",
                                manProcId, If([date] = DateTime.MinValue, DateTime.Now, [date]), onlyIncluded)
        End Function

        ''' <summary>The creditors in the registries of the debtor's procedures, with a name holding the filter when one is given.</summary>
        Public Shared Function GetByDeptorIdBinded(ByVal deptorId As Guid, ByVal filter As String) As ContactDS
            Dim ds = ContactBO.GetCreditorsByDeptorID(New ContactDS(), deptorId)
            If Not String.IsNullOrEmpty(filter) Then
                For Each row In ds.Contact.Where(Function(c) c.ContactFullName.IndexOf(filter, StringComparison.OrdinalIgnoreCase) < 0).ToList()
                    ds.Contact.Rows.Remove(row)
                Next
            End If
            Return ds
        End Function

        ''' <summary>Adds to registry the procedure's registry lines with a claim that stands in the registry now.</summary>
        Public Shared Sub GetListInRegistry(ByVal manProcId As Guid, ByVal registry As CreditorRegistryDS)
            GetLines(registry, "WHERE cr.manproc_id = @p0 AND NOT COALESCE(cr.is_archive, FALSE) AND " & IncludedClaim, manProcId, DateTime.Now)
        End Sub

        ''' <summary>Adds to ds the registry lines of the queue and part (0: any) with a claim in the registry at the date (withExcluded: also those excluded by then).</summary>
        Public Shared Sub GetListByQueue(ByVal manProcId As Guid, ByVal queue As Byte, ByVal part As Byte, ByVal [date] As DateTime, ByVal ds As CreditorRegistryDS,
                                         ByVal withExcluded As Boolean)
            GetLines(ds, "WHERE cr.manproc_id = @p0 AND cr.queue = @p2 AND (@p3 = 0 OR cr.part = @p3) AND NOT COALESCE(cr.is_archive, FALSE) AND " &
                     If(withExcluded, "EXISTS (SELECT 1 FROM CreditorClaim x WHERE x.registry_id = cr.registry_id AND x.include AND NOT COALESCE(x.is_archive, FALSE) AND x.date_in <= @p1)",
                        IncludedClaim), manProcId, [date], CShort(queue), CShort(part))
        End Sub

        Private Shared Sub GetLines(ByVal ds As CreditorRegistryDS, ByVal where As String, ByVal ParamArray args() As Object)
            Try
                DataAccess.Fill(ds.CreditorRegistry, CreditorRegistryBO.SelectSql & where & " ORDER BY cr.queue, cr.part, cr.number_line", Nothing, args)
                CreditorClaimBO.NameQueues(ds.CreditorRegistry, Nothing)
                For Each line In ds.CreditorRegistry
                    Dim contact = ContactBO.GetById(line.contact_id).Contact.FirstOrDefault()
                    If contact Is Nothing Then Continue For
                    line._post_index = DBCommon.StringDBValue(contact, "post_index")
                    line._region1 = DBCommon.StringDBValue(contact, "region1")
                    line._city = DBCommon.StringDBValue(contact, "city")
                    line._a_address = DBCommon.StringDBValue(contact, "a_address")
                    For Each column In {"passport_series", "passport_number", "passport_given"}
                        line("_" & column) = DBCommon.StringDBValue(contact, column)
                    Next
                    line.AcceptChanges()
                Next
            Catch ex As Exception
                Throw New BOException("Ошибка при получении списка кредиторов", ex)
            End Try
        End Sub

        ''' <summary>
        ''' The creditor of the claim as the registry prints it: name, details (ИНН, ОГРН), legal
        ''' address, post address, director, bank details; empty strings where there is nothing.
        ''' </summary>
        Public Shared Function GetCreditorInfo(ByVal claim As CreditorRegistryDS.CreditorClaimRow) As String()
            Return GetCreditorInfo(If(claim.Table.Columns.Contains("_contact_id") AndAlso Not claim.IsNull("_contact_id"), CType(claim("_contact_id"), Guid),
                                      CType(DataAccess.ExecuteScalar("SELECT contact_id FROM CreditorRegistry WHERE registry_id = @p0", Nothing, claim.registry_id), Guid)))
        End Function

        Public Shared Function GetCreditorInfo(ByVal line As CreditorRegistryDS.CreditorRegistryRow) As String()
            Return GetCreditorInfo(If(line.Iscontact_idNull(), Guid.Empty, line.contact_id))
        End Function

        Private Shared Function GetCreditorInfo(ByVal contactId As Guid) As String()
            Dim info = {String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty}
            Dim contact = ContactBO.GetById(contactId).Contact.FirstOrDefault()
            If contact Is Nothing Then Return info
            Dim value = Function(column As String) DBCommon.StringDBValue(contact, column)
            info(0) = If(value("shortname") <> "", value("shortname"), ContactBO.GetFullName(contact))
            Dim details As New List(Of String)
            If value("inn") <> "" Then details.Add("ИНН " & value("inn"))
            If value("ogrn") <> "" Then details.Add("ОГРН " & value("ogrn"))
            info(1) = String.Join(", ", details)
            info(2) = StringUtils.Address(value("post_index"), value("region1"), value("city"), value("a_address"))
            info(3) = StringUtils.Address(value("post_index2"), value("region2"), value("city2"), value("a_address2"))
            info(4) = value("director")
            info(5) = ContactBO.GetContactBankProps(contactId)
            Return info
        End Function

    End Class

End Namespace
