' The list of the kinds of obligation a claim rests on (the commitment of a claim).
Namespace GALRIRIX.GARTARO.Data

    Partial Public Class CommitmentDS
        Inherits DataSet

        Public Sub New()
            DataSetName = "CommitmentDS"
            Tables.Add(New CommitmentDataTable())
        End Sub

        Public ReadOnly Property Commitment As CommitmentDataTable
            Get
                ' A missing table gives Nothing, and a table of another type under the name
                ' Commitment makes CType throw InvalidCastException.
                Return CType(Tables("Commitment"), CommitmentDataTable)
            End Get
        End Property

        Public Class CommitmentDataTable
            Inherits TypedTable(Of CommitmentRow)

            Public Sub New()
                MyBase.New("Commitment", "Commitment")
                AddColumn("commitment_id", GetType(Guid), True)
                AddColumn("commitment_name", GetType(String))
                AddColumn("non_voting", GetType(Boolean))
            End Sub

            Public Function NewCommitmentRow() As CommitmentRow
                Return NewTypedRow()
            End Function

            Public Sub AddCommitmentRow(ByVal row As CommitmentRow)
                ' Rows.Add throws for Nothing and for a row already in some table, and it throws
                ' ConstraintException when commitment_id repeats a value in a unique or
                ' primary-key column.
                Rows.Add(row)
            End Sub

            Public Sub RemoveCommitmentRow(ByVal row As CommitmentRow)
                ' Remove detaches the row immediately, so no deletion of it is left for an adapter
                ' to see afterwards; DataRow.Delete is the call that marks a row Deleted instead.
                Rows.Remove(row)
            End Sub

            Public Function FindBycommitment_id(ByVal commitment_id As Guid) As CommitmentRow
                ' Find looks commitment_id up through the primary key and yields Nothing when
                ' nothing matches; if the table has no primary key, it throws
                ' MissingPrimaryKeyException.
                Return CType(Rows.Find(commitment_id), CommitmentRow)
            End Function
        End Class

        Public Class CommitmentRow
            Inherits TypedRow

            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            Public Property commitment_id As Guid
                Get
                    Return GetValue(Of Guid)("commitment_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("commitment_id", value)
                End Set
            End Property
            Public Function Iscommitment_idNull() As Boolean
                Return IsNull("commitment_id")
            End Function
            ''' <summary>
            ''' Writes DBNull to the id column, which the Guid property itself cannot do, since a
            ''' Guid has no null value.
            ''' </summary>
            Public Sub Setcommitment_idNull()
                SetNull("commitment_id")
            End Sub
            Public Property commitment_name As String
                Get
                    Return GetValue(Of String)("commitment_name")
                End Get
                Set(ByVal value As String)
                    SetValue("commitment_name", value)
                End Set
            End Property
            Public Function Iscommitment_nameNull() As Boolean
                Return IsNull("commitment_name")
            End Function
            Public Sub Setcommitment_nameNull()
                SetNull("commitment_name")
            End Sub
            Public Property non_voting As Boolean
                Get
                    Return GetValue(Of Boolean)("non_voting")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("non_voting", value)
                End Set
            End Property
            ''' <summary>
            ''' non_voting is a Boolean and cannot report a missing value, so this check separates
            ''' an unset flag from a stored False; reading the property alone cannot tell the two
            ''' apart.
            ''' </summary>
            Public Function Isnon_votingNull() As Boolean
                Return IsNull("non_voting")
            End Function
            Public Sub Setnon_votingNull()
                SetNull("non_voting")
            End Sub
        End Class

    End Class

End Namespace
