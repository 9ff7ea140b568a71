' Keeps, in a one-table DataSet, rows that pair an Integer control_person_id with the Guid
' manproc_id of a procedure. The constructor creates the table and the ControlPerson property
' fetches it by name. Rows come from NewControlPersonRow, join the table through
' AddControlPersonRow and are found with FindBycontrol_person_id. Both columns have a typed
' property with matching Is...Null and Set...Null members.
Namespace GALRIRIX.GARTARO.Data

    Partial Public Class ControlPersonDS
        Inherits DataSet

        Public Sub New()
            DataSetName = "ControlPersonDS"
            Tables.Add(New ControlPersonDataTable())
        End Sub

        Public ReadOnly Property ControlPerson As ControlPersonDataTable
            Get
                Return CType(Tables("ControlPerson"), ControlPersonDataTable)
            End Get
        End Property

        Public Class ControlPersonDataTable
            Inherits TypedTable(Of ControlPersonRow)

            Public Sub New()
                MyBase.New("ControlPerson", "ControlPerson")
                ' Unlike the Guid keys of the other data sets here, this key is an Integer. So
                ' FindBycontrol_person_id takes an Integer, and Rows.Find matches it against the
                ' primary key.
                AddColumn("control_person_id", GetType(Integer), True)
                AddColumn("manproc_id", GetType(Guid))
            End Sub

            Public Function NewControlPersonRow() As ControlPersonRow
                ' The new row stays outside Rows until AddControlPersonRow adds it, so
                ' FindBycontrol_person_id cannot see it before then.
                Return NewTypedRow()
            End Function

            Public Sub AddControlPersonRow(ByVal row As ControlPersonRow)
                Rows.Add(row)
            End Sub

            Public Function FindBycontrol_person_id(ByVal control_person_id As Integer) As ControlPersonRow
                Return CType(Rows.Find(control_person_id), ControlPersonRow)
            End Function
        End Class

        Public Class ControlPersonRow
            Inherits TypedRow

            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            Public Property control_person_id As Integer
                Get
                    Return GetValue(Of Integer)("control_person_id")
                End Get
                Set(ByVal value As Integer)
                    SetValue("control_person_id", value)
                End Set
            End Property
            Public Function Iscontrol_person_idNull() As Boolean
                Return IsNull("control_person_id")
            End Function
            Public Sub Setcontrol_person_idNull()
                SetNull("control_person_id")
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
