' Defines a DataSet holding one typed table of two columns: an integer violation_id, which is the
' key FindByviolation_id searches, and a manproc_id Guid. The data set constructor creates and
' registers the table. The Violation property only fetches the table back by name, so its string
' must match the name the table passes to its base constructor. Rows come from NewViolationRow,
' are filled through the typed properties, and go into the table through AddViolationRow.
Namespace GALRIRIX.GARTARO.Data

    Partial Public Class ViolationDS
        Inherits DataSet

        Public Sub New()
            DataSetName = "ViolationDS"
            ' The table has to be added here because the Violation property below only looks it up
            ' and never creates it.
            Tables.Add(New ViolationDataTable())
        End Sub

        Public ReadOnly Property Violation As ViolationDataTable
            Get
                ' The collection's name lookup returns Nothing when no table has this name, and
                ' CType lets that Nothing through. A table of another class under this name raises
                ' InvalidCastException instead.
                Return CType(Tables("Violation"), ViolationDataTable)
            End Get
        End Property

        Public Class ViolationDataTable
            Inherits TypedTable(Of ViolationRow)

            Public Sub New()
                MyBase.New("Violation", "Violation")
                ' Only violation_id gets the extra True argument, and it is the column
                ' FindByviolation_id searches.
                AddColumn("violation_id", GetType(Integer), True)
                AddColumn("manproc_id", GetType(Guid))
            End Sub

            Public Function NewViolationRow() As ViolationRow
                Return NewTypedRow()
            End Function

            Public Sub AddViolationRow(ByVal row As ViolationRow)
                Rows.Add(row)
            End Sub

            Public Function FindByviolation_id(ByVal violation_id As Integer) As ViolationRow
                ' Rows.Find raises MissingPrimaryKeyException when the table has no primary key.
                ' It returns Nothing when no row holds the given integer.
                Return CType(Rows.Find(violation_id), ViolationRow)
            End Function
        End Class

        Public Class ViolationRow
            Inherits TypedRow

            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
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
            Public Property manproc_id As Guid
                Get
                    Return GetValue(Of Guid)("manproc_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("manproc_id", value)
                End Set
            End Property
            Public Function Ismanproc_idNull() As Boolean
                Return IsNull("manproc_id")
            End Function
            Public Sub Setmanproc_idNull()
                SetNull("manproc_id")
            End Sub
        End Class

    End Class

End Namespace
