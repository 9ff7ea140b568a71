' Wraps a single typed table of planned actions in a DataSet. Each column is exposed as a typed
' property with a null check and a Set...Null method. Rows come from NewActionRow, are filled,
' then added with AddActionRow, and FindByaction_id retrieves them by action_id. manproc_id is the
' only column added straight to the DataColumnCollection, not through AddColumn.
Namespace GALRIRIX.GARTARO.Data

    ' The actions each procedure type plans (ActionList). Pattern: ManagerDS.vb.
    Partial Public Class ActionDS
        Inherits DataSet

        ''' <summary>
        ''' Registers a single table, which the Action property then finds by the name "Action".
        ''' </summary>
        Public Sub New()
            DataSetName = "ActionDS"
            Tables.Add(New ActionDataTable())
        End Sub

        ''' <summary>
        ''' Returns Nothing instead of throwing if no table named "Action" exists, because the
        ''' collection lookup yields Nothing and CType passes it through.
        ''' </summary>
        Public ReadOnly Property Action As ActionDataTable
            Get
                Return CType(Tables("Action"), ActionDataTable)
            End Get
        End Property

        Public Class ActionDataTable
            Inherits TypedTable(Of ActionRow)

            Public Sub New()
                ' The two names differ here. ActionDS.Action looks the table up as "Action", so
                ' that is the name the table must carry in the set.
                MyBase.New("Action", "ActionList")
                ' action_id is the only column given the True flag, and FindByaction_id searches
                ' on it.
                AddColumn("action_id", GetType(Guid), True)
                AddColumn("procedure_id", GetType(Guid))
                AddColumn("name", GetType(String))
                AddColumn("description", GetType(String))
                AddColumn("recommendations", GetType(String))
                AddColumn("priority", GetType(Integer))
                AddColumn("type", GetType(Integer))
                ' deadline_type, deadline_days and deadline_base are three independent columns.
                ' Nothing in this table combines them into a date.
                AddColumn("deadline_type", GetType(Integer))
                AddColumn("deadline_days", GetType(Integer))
                AddColumn("deadline_base", GetType(String))
                ' Added through DataColumnCollection.Add, not AddColumn, so the column has the
                ' framework defaults for a new DataColumn: it allows DBNull and has no default
                ' value.
                Columns.Add("manproc_id", GetType(Guid))
            End Sub

            ''' <summary>
            ''' The row stays detached until AddActionRow is called.
            ''' </summary>
            Public Function NewActionRow() As ActionRow
                Return NewTypedRow()
            End Function

            ''' <summary>
            ''' Throws ConstraintException when action_id repeats an existing row's key, and
            ''' ArgumentException for Nothing or a row already in a table.
            ''' </summary>
            Public Sub AddActionRow(ByVal row As ActionRow)
                Rows.Add(row)
            End Sub

            Public Function FindByaction_id(ByVal action_id As Guid) As ActionRow
                ' Wraps the Guid in a one-element key array, using the Find overload for composite
                ' keys. With a single-column key it matches the same row as passing the Guid
                ' alone, and it returns Nothing when no row matches.
                Return CType(Rows.Find(New Object() {action_id}), ActionRow)
            End Function
        End Class

        ''' <summary>
        ''' Every column, action_id included, has both an Is...Null check and a Set...Null method
        ''' here, unlike the account rows.
        ''' </summary>
        Public Class ActionRow
            Inherits TypedRow

            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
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
            Public Property procedure_id As Guid
                Get
                    Return GetValue(Of Guid)("procedure_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("procedure_id", value)
                End Set
            End Property
            Public Function Isprocedure_idNull() As Boolean
                Return IsNull("procedure_id")
            End Function
            Public Sub Setprocedure_idNull()
                SetNull("procedure_id")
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
            Public Property description As String
                Get
                    Return GetValue(Of String)("description")
                End Get
                Set(ByVal value As String)
                    SetValue("description", value)
                End Set
            End Property
            Public Function IsdescriptionNull() As Boolean
                Return IsNull("description")
            End Function
            Public Sub SetdescriptionNull()
                SetNull("description")
            End Sub
            Public Property recommendations As String
                Get
                    Return GetValue(Of String)("recommendations")
                End Get
                Set(ByVal value As String)
                    SetValue("recommendations", value)
                End Set
            End Property
            Public Function IsrecommendationsNull() As Boolean
                Return IsNull("recommendations")
            End Function
            Public Sub SetrecommendationsNull()
                SetNull("recommendations")
            End Sub
            Public Property priority As Integer
                Get
                    Return GetValue(Of Integer)("priority")
                End Get
                Set(ByVal value As Integer)
                    SetValue("priority", value)
                End Set
            End Property
            ''' <summary>
            ''' priority is an Integer, so a missing value shows only here. The getter cannot return
            ''' one.
            ''' </summary>
            Public Function IspriorityNull() As Boolean
                Return IsNull("priority")
            End Function
            Public Sub SetpriorityNull()
                SetNull("priority")
            End Sub
            Public Property type As Integer
                Get
                    Return GetValue(Of Integer)("type")
                End Get
                Set(ByVal value As Integer)
                    SetValue("type", value)
                End Set
            End Property
            Public Function IstypeNull() As Boolean
                Return IsNull("type")
            End Function
            Public Sub SettypeNull()
                SetNull("type")
            End Sub
            Public Property deadline_type As Integer
                Get
                    Return GetValue(Of Integer)("deadline_type")
                End Get
                Set(ByVal value As Integer)
                    SetValue("deadline_type", value)
                End Set
            End Property
            Public Function Isdeadline_typeNull() As Boolean
                Return IsNull("deadline_type")
            End Function
            Public Sub Setdeadline_typeNull()
                SetNull("deadline_type")
            End Sub
            Public Property deadline_days As Integer
                Get
                    Return GetValue(Of Integer)("deadline_days")
                End Get
                Set(ByVal value As Integer)
                    SetValue("deadline_days", value)
                End Set
            End Property
            ''' <summary>
            ''' Check this before reading deadline_days. The Integer getter cannot carry a missing
            ''' value, and a null count is not the same as zero days.
            ''' </summary>
            Public Function Isdeadline_daysNull() As Boolean
                Return IsNull("deadline_days")
            End Function
            Public Sub Setdeadline_daysNull()
                SetNull("deadline_days")
            End Sub
            Public Property deadline_base As String
                Get
                    Return GetValue(Of String)("deadline_base")
                End Get
                Set(ByVal value As String)
                    SetValue("deadline_base", value)
                End Set
            End Property
            Public Function Isdeadline_baseNull() As Boolean
                Return IsNull("deadline_base")
            End Function
            Public Sub Setdeadline_baseNull()
                SetNull("deadline_base")
            End Sub
            ''' <summary>
            ''' Backed by the column added with Columns.Add, and read and written by name like the
            ''' others.
            ''' </summary>
            Public Property manproc_id As Guid
                Get
                    Return GetValue(Of Guid)("manproc_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("manproc_id", value)
                End Set
            End Property
            ''' <summary>
            ''' manproc_id allows DBNull by default, so this can return True on any row where it was
            ''' never set.
            ''' </summary>
            Public Function Ismanproc_idNull() As Boolean
                Return IsNull("manproc_id")
            End Function
            Public Sub Setmanproc_idNull()
                SetNull("manproc_id")
            End Sub
        End Class

    End Class

End Namespace
