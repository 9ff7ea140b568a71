' Stores which violations belong to which prosecution, in a typed DataSet that has a single table
' keyed by the pair of integer ids. The constructor builds the table and the property finds it by
' name. The table's helpers create, add and look up rows. The row class reads and writes through
' TypedRow, so reading a NULL id throws StrongTypingException, because neither column has a
' default.
Namespace GALRIRIX.GARTARO.Data

    Partial Public Class ProsecutionViolationDS
        Inherits DataSet

        Public Sub New()
            DataSetName = "ProsecutionViolationDS"
            Tables.Add(New ProsecutionViolationDataTable())
        End Sub

        Public ReadOnly Property ProsecutionViolation As ProsecutionViolationDataTable
            Get
                Return CType(Tables("ProsecutionViolation"), ProsecutionViolationDataTable)
            End Get
        End Property

        Public Class ProsecutionViolationDataTable
            Inherits TypedTable(Of ProsecutionViolationRow)

            Public Sub New()
                ' The first name is the DataTable name that the ProsecutionViolation property
                ' looks up; the second is kept as DbTableName.
                MyBase.New("ProsecutionViolation", "ProsecutionViolation")
                ' Both columns pass isKey, so they form the primary key in this order, and a row
                ' whose id is still NULL is refused when it is added.
                AddColumn("prosecution_id", GetType(Integer), True)
                AddColumn("violation_id", GetType(Integer), True)
            End Sub

            Public Function NewProsecutionViolationRow() As ProsecutionViolationRow
                Return NewTypedRow()
            End Function

            Public Sub AddProsecutionViolationRow(ByVal row As ProsecutionViolationRow)
                Rows.Add(row)
            End Sub

            Public Function FindByprosecution_id_violation_id(ByVal prosecution_id As Integer, ByVal violation_id As Integer) As ProsecutionViolationRow
                ' The key array must follow the order of the AddColumn calls, prosecution first:
                ' (5, 9) finds the row with prosecution_id 5 and violation_id 9, and Nothing comes
                ' back when no row matches.
                Return CType(Rows.Find(New Object() {prosecution_id, violation_id}), ProsecutionViolationRow)
            End Function
        End Class

        Public Class ProsecutionViolationRow
            Inherits TypedRow

            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            Public Property prosecution_id As Integer
                Get
                    Return GetValue(Of Integer)("prosecution_id")
                End Get
                Set(ByVal value As Integer)
                    SetValue("prosecution_id", value)
                End Set
            End Property
            Public Function Isprosecution_idNull() As Boolean
                Return IsNull("prosecution_id")
            End Function
            Public Sub Setprosecution_idNull()
                SetNull("prosecution_id")
            End Sub
            Public Property violation_id As Integer
                Get
                    Return GetValue(Of Integer)("violation_id")
                End Get
                Set(ByVal value As Integer)
                    SetValue("violation_id", value)
                End Set
            End Property
            Public Function Isviolation_idNull() As Boolean
                Return IsNull("violation_id")
            End Function
            Public Sub Setviolation_idNull()
                SetNull("violation_id")
            End Sub
        End Class

    End Class

End Namespace
