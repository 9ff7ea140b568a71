' Links a contact to a debtor by inserting a DeptorContacts row, and wraps any failure in
' BOException.
Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>The contacts linked to a debtor (DeptorContacts).</summary>
    Public NotInheritable Class DeptorContactsBO

        Private Sub New()
        End Sub

        Public Shared Sub Insert(ByVal deptorId As Guid, ByVal contactId As Guid, Optional ByVal trans As IDbTransaction = Nothing)
            Try
                ' Through ON CONFLICT DO NOTHING, an insert that breaks a unique constraint is
                ' skipped rather than raising an error.
                DataAccess.Execute("INSERT INTO DeptorContacts (deptor_id, contact_id) VALUES (@p0, @p1) ON CONFLICT DO NOTHING", trans, deptorId, contactId)
            Catch ex As Exception
                Throw New BOException("Ошибка при привязке контрагента к предприятию", ex)
            End Try
        End Sub

    End Class

End Namespace
