' Reads, saves and deletes a procedure debtor's personal property rows in PersonalItem through a
' PersonalItemDS. NewPersonalItemRow gives a row with item_id and manproc_id already set, but the
' caller must add it to the table itself. Create and Update then save the table in the optional
' transaction. Delete removes one row by id directly with a SQL statement and does not go through
' the dataset.
Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>The citizen debtor's personal property (PersonalItem, the details in json). Pattern: ManagerBO.vb.</summary>
    Public NotInheritable Class PersonalItemBO

        Private Sub New()
        End Sub

        Private Shared Function Load(ByVal where As String, ByVal ParamArray args() As Object) As PersonalItemDS
            Dim ds As New PersonalItemDS()
            ' Load takes only the WHERE clause, so GetById and GetByManProcId pass their id as the
            ' parameter @p0 instead of putting it into the SQL text.
            DataAccess.Fill(ds.PersonalItem, "SELECT * FROM PersonalItem " & where, Nothing, args)
            Return ds
        End Function

        Public Shared Function GetById(ByVal itemId As Guid) As PersonalItemDS
            Return Load("WHERE item_id = @p0", itemId)
        End Function

        Public Shared Function GetByManProcId(ByVal manprocId As Guid) As PersonalItemDS
            Return Load("WHERE manproc_id = @p0", manprocId)
        End Function

        ''' <summary>A new item of the procedure with its own id, not yet added to the table.</summary>
        Public Shared Function NewPersonalItemRow(ByVal ds As PersonalItemDS, ByVal manprocId As Guid) As PersonalItemDS.PersonalItemRow
            Dim row = ds.PersonalItem.NewPersonalItemRow()
            row.item_id = Guid.NewGuid()
            row.manproc_id = manprocId
            Return row
        End Function

        Public Shared Sub Create(ByVal ds As PersonalItemDS, Optional ByVal trans As IDbTransaction = Nothing)
            ' Create only calls Update, so a row from NewPersonalItemRow is saved only after it
            ' has been added to ds.PersonalItem.
            Update(ds, trans)
        End Sub

        Public Shared Sub Update(ByVal ds As PersonalItemDS, Optional ByVal trans As IDbTransaction = Nothing)
            Try
                DataAccess.Update(ds.PersonalItem, trans)
            Catch ex As Exception
                Throw New BOException("Ошибка при сохранении личного имущества", ex)
            End Try
        End Sub

        Public Shared Sub Delete(ByVal itemId As Guid, Optional ByVal trans As IDbTransaction = Nothing)
            DataAccess.Execute("DELETE FROM PersonalItem WHERE item_id = @p0", trans, itemId)
        End Sub

    End Class

End Namespace
