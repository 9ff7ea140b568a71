' Reads, creates, saves and deletes the pledges that secure creditor claims, held in the
' CreditorClaimPawn table of a CreditorRegistryDS. Every read goes through Load, which adds rows
' from the shared query to the given dataset or to a new one, so callers can gather pledges from
' several queries into one dataset. Pledge versions are tied together by root_id: a new row starts
' as its own root, and Delete removes a row together with the rows rooted at it.
Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>The pledges that secure the claims (CreditorRegistryDS.CreditorClaimPawn). Pattern: ManagerBO.vb.</summary>
    Public NotInheritable Class CreditorClaimPawnBO

        ''' <summary>
        ''' Each pledge comes with its claim's number and creditor; _percent is the pledge's share
        ''' of the claim as a fraction, e.g. 50,000 pledged on a 200,000 claim gives 0.25, and 0
        ''' when the claim sum is zero or null.
        ''' </summary>
        Private Const SelectSql As String =
            "SELECT p.*, cc.claim_no AS _claim_no, cr.contact_id AS _contact_id, cr.creditor_no AS _creditor_no, " &
            "CASE WHEN COALESCE(cc.claim_sum, 0) = 0 THEN 0 ELSE p.pawn_sum / cc.claim_sum END AS _percent " &
            "FROM CreditorClaimPawn p JOIN CreditorClaim cc ON cc.claim_id = p.claim_id JOIN CreditorRegistry cr ON cr.registry_id = cc.registry_id "

        Private Sub New()
        End Sub

        Private Shared Function Load(ByVal ds As CreditorRegistryDS, ByVal where As String, ByVal trans As IDbTransaction, ByVal ParamArray args() As Object) As CreditorRegistryDS
            Try
                If ds Is Nothing Then ds = New CreditorRegistryDS()
                ' Rows are appended to ds.CreditorClaimPawn in number_line order; any failure,
                ' including a query error, surfaces as a BOException.
                DataAccess.Fill(ds.CreditorClaimPawn, SelectSql & where & " ORDER BY p.number_line", trans, args)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении залогов требований", ex)
            End Try
        End Function

        ''' <summary>A new pledge with its own id, the first of its versions; not yet added to the table.</summary>
        Public Shared Function NewCreditorClaimPawnRow(ByVal ds As CreditorRegistryDS) As CreditorRegistryDS.CreditorClaimPawnRow
            Dim row = ds.CreditorClaimPawn.NewCreditorClaimPawnRow()
            row.pawn_id = Guid.NewGuid()
            ' A root_id equal to the row's own id marks the first version, which Delete uses to
            ' find the later versions.
            row.root_id = row.pawn_id
            row.is_archive = False
            Return row
        End Function

        Public Shared Function GetListByClaimID(ByVal claimId As Guid, Optional ByVal ds As CreditorRegistryDS = Nothing, Optional ByVal trans As IDbTransaction = Nothing) As CreditorRegistryDS
            Return Load(ds, "WHERE p.claim_id = @p0 AND NOT COALESCE(p.is_archive, FALSE)", trans, claimId)
        End Function

        ''' <summary>The pledges of all the claims of the group (claims held by several creditors).</summary>
        Public Shared Function GetListPawnForGroupClaimsByGroupId(ByVal groupId As Guid, Optional ByVal ds As CreditorRegistryDS = Nothing, Optional ByVal trans As IDbTransaction = Nothing) As CreditorRegistryDS
            Return Load(ds, "WHERE cc.claim_group_id = @p0 AND NOT COALESCE(p.is_archive, FALSE)", trans, groupId)
        End Function

        ''' <summary>
        ''' Unlike the reads by claim and by group, this one also returns archived versions.
        ''' </summary>
        Public Shared Function GetList(ByVal manProcId As Guid, Optional ByVal ds As CreditorRegistryDS = Nothing) As CreditorRegistryDS
            Return Load(ds, "WHERE cc.manproc_id = @p0", Nothing, manProcId)
        End Function

        ''' <summary>Writes the added and changed pledges of the table.</summary>
        Public Shared Sub Update(ByVal ds As CreditorRegistryDS)
            Try
                DataAccess.Update(ds.CreditorClaimPawn)
            Catch ex As Exception
                Throw New BOException("Ошибка при сохранении залога", ex)
            End Try
        End Sub

        Public Shared Sub Delete(ByVal pawnId As Guid)
            Try
                ' Removes the row and every row whose root_id is this id, so passing a first
                ' version's id deletes all of its versions.
                DataAccess.Execute("DELETE FROM CreditorClaimPawn WHERE pawn_id = @p0 OR root_id = @p0", Nothing, pawnId)
            Catch ex As Exception
                Throw New BOException("Ошибка при удалении залога", ex)
            End Try
        End Sub

    End Class

End Namespace
