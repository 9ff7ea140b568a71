' Reads the contact type row with the given id into a new ContactTypeDS, turning any failure into
' a BOException.
Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>The fixed contact types (seeded by 039's sql). Pattern: ManagerBO.vb.</summary>
    Public NotInheritable Class ContactTypeBO

        Private Sub New()
        End Sub

        Public Shared Function GetById(ByVal typeId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As ContactTypeDS
            Try
                Dim ds As New ContactTypeDS()
                ' The id is bound to @p0, and trans lets the read join the caller's open
                ' transaction.
                DataAccess.Fill(ds.ContactType, "SELECT * FROM ContactType WHERE type_id = @p0", trans, typeId)
                Return ds
            Catch ex As Exception
                ' The caught exception is passed on as the inner exception, so the underlying
                ' cause is kept.
                Throw New BOException("Ошибка при получении типа контрагента", ex)
            End Try
        End Function

    End Class

End Namespace
