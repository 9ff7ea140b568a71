' Maintains the list of obligations that claims are based on. Reads go through Load, which sorts
' by commitment_name and wraps failures in a BOException. The non_voting flag kept here is what
' AssemblyRepresentativeBO's voting query joins on, by name, to drop claims from a meeting's vote
' count.
Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>The list of the obligations claims rest on (CommitmentDS). Pattern: ManagerBO.vb.</summary>
    Public NotInheritable Class CommitmentBO

        Private Sub New()
        End Sub

        Private Shared Function Load(ByVal where As String, ByVal ParamArray args() As Object) As CommitmentDS
            Try
                Dim ds As New CommitmentDS()
                DataAccess.Fill(ds.Commitment, "SELECT * FROM Commitment " & where & " ORDER BY commitment_name", Nothing, args)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении списка обязательств", ex)
            End Try
        End Function

        ''' <summary>A new obligation with its own id, one that gives a vote; not yet added to the table.</summary>
        Public Shared Function NewCommitmentRow(ByVal ds As CommitmentDS) As CommitmentDS.CommitmentRow
            Dim row = ds.Commitment.NewCommitmentRow()
            row.commitment_id = Guid.NewGuid()
            ' Set explicitly so a new obligation is stored as voting instead of null.
            row.non_voting = False
            Return row
        End Function

        Public Shared Function GetAll() As CommitmentDS
            ' An empty fragment leaves only the ORDER BY, so the whole table is read.
            Return Load("")
        End Function

        Public Shared Function GetById(ByVal commitmentId As Guid) As CommitmentDS
            Return Load("WHERE commitment_id = @p0", commitmentId)
        End Function

        ''' <summary>Whether claims on the obligation carry no vote at the meetings.</summary>
        Public Shared Function IsNonVoting(ByVal commitmentId As Guid) As Boolean
            Dim row = GetById(commitmentId).Commitment.FirstOrDefault()
            ' Only a stored True gives True; a missing row or a null flag both count as voting.
            Return row IsNot Nothing AndAlso Not row.Isnon_votingNull() AndAlso row.non_voting
        End Function

        Public Shared Sub Create(ByVal ds As CommitmentDS)
            ' Create is simply Update: the same call writes the table's pending rows.
            Update(ds)
        End Sub

        Public Shared Sub Update(ByVal ds As CommitmentDS)
            Try
                DataAccess.Update(ds.Commitment)
            Catch ex As Exception
                Throw New BOException("Ошибка при сохранении обязательства", ex)
            End Try
        End Sub

        Public Shared Sub Delete(ByVal commitmentId As Guid)
            Try
                ' Claims still naming a deleted obligation find no row in the voting query's LEFT
                ' JOIN, so COALESCE treats them as voting.
                DataAccess.Execute("DELETE FROM Commitment WHERE commitment_id = @p0", Nothing, commitmentId)
            Catch ex As Exception
                Throw New BOException("Ошибка при удалении обязательства", ex)
            End Try
        End Sub

    End Class

End Namespace
