' Holds one typed table whose rows are keyed by the pair manproc_id and action_id: the constructor
' registers the table, the ActionStatus property fetches it by name, and
' FindBymanproc_idAndaction_id looks a row up by that pair. Rows are made with NewActionStatusRow,
' filled through properties that go through GetValue and SetValue, and then added with
' AddActionStatusRow; a row becomes findable only once it is in Rows. Each column pairs its
' property with an Is...Null test and a Set...Null reset, the only way here to empty a Boolean,
' Integer or DateTime cell.
Namespace GALRIRIX.GARTARO.Data

    ' How far each planned action of a procedure has come (ActionStatus). Pattern: ManagerDS.vb.
    Partial Public Class ActionStatusDS
        Inherits DataSet

        Public Sub New()
            DataSetName = "ActionStatusDS"
            Tables.Add(New ActionStatusDataTable())
        End Sub

        Public ReadOnly Property ActionStatus As ActionStatusDataTable
            Get
                ' Found by name on each call; if no table named ActionStatus is present, the
                ' collection yields Nothing and so does this property.
                Return CType(Tables("ActionStatus"), ActionStatusDataTable)
            End Get
        End Property

        Public Class ActionStatusDataTable
            Inherits TypedTable(Of ActionStatusRow)

            Public Sub New()
                MyBase.New("ActionStatus", "ActionStatus")
                ' manproc_id and action_id are the two columns flagged True, matching in order the
                ' two values FindBymanproc_idAndaction_id passes to Rows.Find.
                AddColumn("manproc_id", GetType(Guid), True)
                AddColumn("action_id", GetType(Guid), True)
                AddColumn("done_action", GetType(Boolean))
                AddColumn("done_date", GetType(DateTime))
                AddColumn("planned_date", GetType(DateTime))
                AddColumn("deadline_modified", GetType(Boolean))
                AddColumn("is_hided", GetType(Boolean))
                AddColumn("document_body", GetType(String))
                ' name and priority are added directly to Columns, bypassing AddColumn, unlike the
                ' eight columns above.
                Columns.Add("name", GetType(String))
                Columns.Add("priority", GetType(Integer))
            End Sub

            Public Function NewActionStatusRow() As ActionStatusRow
                ' The new row is detached: it has this table's columns but stays outside Rows
                ' until AddActionStatusRow.
                Return NewTypedRow()
            End Function

            Public Sub AddActionStatusRow(ByVal row As ActionStatusRow)
                ' Constraint checks run in Rows.Add, so a rejected row raises here; a row from a
                ' different table raises an ArgumentException.
                Rows.Add(row)
            End Sub

            Public Function FindBymanproc_idAndaction_id(ByVal manproc_id As Guid, ByVal action_id As Guid) As ActionStatusRow
                ' Returns Nothing when no row has this pair; both values are needed, as Rows.Find
                ' takes one value per key column.
                Return CType(Rows.Find(New Object() {manproc_id, action_id}), ActionStatusRow)
            End Function
        End Class

        Public Class ActionStatusRow
            Inherits TypedRow

            ''' <summary>
            ''' A DataRowBuilder can only come from a DataTable, so rows are made by the table
            ''' rather than by callers with New.
            ''' </summary>
            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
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
            Public Property action_id As Guid
                Get
                    Return GetValue(Of Guid)("action_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("action_id", value)
                End Set
            End Property
            Public Function Isaction_idNull() As Boolean
                Return IsNull("action_id")
            End Function
            Public Sub Setaction_idNull()
                SetNull("action_id")
            End Sub
            ''' <summary>
            ''' done_action = Nothing passes False to SetValue; Isdone_actionNull tells an empty
            ''' cell from False.
            ''' </summary>
            Public Property done_action As Boolean
                Get
                    Return GetValue(Of Boolean)("done_action")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("done_action", value)
                End Set
            End Property
            Public Function Isdone_actionNull() As Boolean
                Return IsNull("done_action")
            End Function
            Public Sub Setdone_actionNull()
                SetNull("done_action")
            End Sub
            ''' <summary>
            ''' DateTime is a value type: done_date = Nothing passes DateTime.MinValue, a real date,
            ''' so clearing the date needs Setdone_dateNull and readers should ask Isdone_dateNull
            ''' first.
            ''' </summary>
            Public Property done_date As DateTime
                Get
                    Return GetValue(Of DateTime)("done_date")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("done_date", value)
                End Set
            End Property
            Public Function Isdone_dateNull() As Boolean
                Return IsNull("done_date")
            End Function
            Public Sub Setdone_dateNull()
                SetNull("done_date")
            End Sub
            ''' <summary>
            ''' Kept apart from done_date; each setter passes only its own column to SetValue, so
            ''' neither is derived from the other.
            ''' </summary>
            Public Property planned_date As DateTime
                Get
                    Return GetValue(Of DateTime)("planned_date")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("planned_date", value)
                End Set
            End Property
            Public Function Isplanned_dateNull() As Boolean
                Return IsNull("planned_date")
            End Function
            Public Sub Setplanned_dateNull()
                SetNull("planned_date")
            End Sub
            ''' <summary>
            ''' Like done_action, Nothing passes False here rather than emptying the cell.
            ''' </summary>
            Public Property deadline_modified As Boolean
                Get
                    Return GetValue(Of Boolean)("deadline_modified")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("deadline_modified", value)
                End Set
            End Property
            Public Function Isdeadline_modifiedNull() As Boolean
                Return IsNull("deadline_modified")
            End Function
            Public Sub Setdeadline_modifiedNull()
                SetNull("deadline_modified")
            End Sub
            Public Property is_hided As Boolean
                Get
                    Return GetValue(Of Boolean)("is_hided")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("is_hided", value)
                End Set
            End Property
            Public Function Isis_hidedNull() As Boolean
                Return IsNull("is_hided")
            End Function
            Public Sub Setis_hidedNull()
                SetNull("is_hided")
            End Sub
            ''' <summary>
            ''' The only String column built through AddColumn in this table; an empty cell is
            ''' tested with Isdocument_bodyNull.
            ''' </summary>
            Public Property document_body As String
                Get
                    Return GetValue(Of String)("document_body")
                End Get
                Set(ByVal value As String)
                    SetValue("document_body", value)
                End Set
            End Property
            Public Function Isdocument_bodyNull() As Boolean
                Return IsNull("document_body")
            End Function
            Public Sub Setdocument_bodyNull()
                SetNull("document_body")
            End Sub
            Public Property name As String
                Get
                    Return GetValue(Of String)("name")
                End Get
                Set(ByVal value As String)
                    SetValue("name", value)
                End Set
            End Property
            Public Function IsnameNull() As Boolean
                Return IsNull("name")
            End Function
            Public Sub SetnameNull()
                SetNull("name")
            End Sub
            ''' <summary>
            ''' priority = Nothing passes 0, so IspriorityNull is the way to spot a row whose
            ''' priority cell is empty.
            ''' </summary>
            Public Property priority As Integer
                Get
                    Return GetValue(Of Integer)("priority")
                End Get
                Set(ByVal value As Integer)
                    SetValue("priority", value)
                End Set
            End Property
            Public Function IspriorityNull() As Boolean
                Return IsNull("priority")
            End Function
            Public Sub SetpriorityNull()
                SetNull("priority")
            End Sub
        End Class

    End Class

End Namespace
