' Holds the budgets of procedures in a single Budget table. Each row is keyed by budget_id, tied
' to a procedure by manproc_id, and carries composition, modification and planned dates and an
' author Guid. Rows are made with NewBudgetRow, filled, and then attached with AddBudgetRow. The
' Budget property finds the table again by its name.
Namespace GALRIRIX.GARTARO.Data

    ''' <summary>The procedure's budget (смета расходов). Pattern: ManagerDS.vb.</summary>
    Partial Public Class BudgetDS
        Inherits DataSet

        Public Sub New()
            DataSetName = "BudgetDS"
            Tables.Add(New BudgetDataTable())
        End Sub

        ''' <summary>
        ''' The table is found by name on each call. If no table is named "Budget" the indexer gives
        ''' Nothing, and this property returns it.
        ''' </summary>
        Public ReadOnly Property Budget As BudgetDataTable
            Get
                Return CType(Tables("Budget"), BudgetDataTable)
            End Get
        End Property

        Public Class BudgetDataTable
            Inherits TypedTable(Of BudgetRow)

            Public Sub New()
                MyBase.New("Budget", "Budget")
                ' budget_id is the one column added with the extra True argument. The other
                ' columns are plain values, with no relation to a procedure or author table
                ' declared.
                AddColumn("budget_id", GetType(Guid), True)
                AddColumn("manproc_id", GetType(Guid))
                AddColumn("date_composition", GetType(DateTime))
                AddColumn("date_modification", GetType(DateTime))
                AddColumn("date_planned", GetType(DateTime))
                AddColumn("author", GetType(Guid))
            End Sub

            ''' <summary>
            ''' Fill budget_id on the new row before AddBudgetRow, since the table's constraints are
            ''' checked when the row is added.
            ''' </summary>
            Public Function NewBudgetRow() As BudgetRow
                Return NewTypedRow()
            End Function

            ''' <summary>
            ''' Rows.Add throws if the row is already in a table or breaks a constraint on
            ''' budget_id.
            ''' </summary>
            Public Sub AddBudgetRow(ByVal row As BudgetRow)
                Rows.Add(row)
            End Sub
        End Class

        ''' <summary>
        ''' Every column except budget_id has an IsXNull test. Use it before reading a date or Guid
        ''' that may be DBNull.
        ''' </summary>
        Public Class BudgetRow
            Inherits TypedRow

            ''' <summary>
            ''' Friend keeps code outside this assembly from building rows. NewBudgetRow supplies
            ''' the DataRowBuilder.
            ''' </summary>
            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            Public Property budget_id As Guid
                Get
                    Return GetValue(Of Guid)("budget_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("budget_id", value)
                End Set
            End Property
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
            ''' <summary>
            ''' The three dates are independent columns. Nothing here checks that modification
            ''' follows composition or how either relates to date_planned.
            ''' </summary>
            Public Property date_composition As DateTime
                Get
                    Return GetValue(Of DateTime)("date_composition")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("date_composition", value)
                End Set
            End Property
            Public Function Isdate_compositionNull() As Boolean
                Return IsNull("date_composition")
            End Function
            Public Property date_modification As DateTime
                Get
                    Return GetValue(Of DateTime)("date_modification")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("date_modification", value)
                End Set
            End Property
            Public Function Isdate_modificationNull() As Boolean
                Return IsNull("date_modification")
            End Function
            Public Property date_planned As DateTime
                Get
                    Return GetValue(Of DateTime)("date_planned")
                End Get
                Set(ByVal value As DateTime)
                    SetValue("date_planned", value)
                End Set
            End Property
            Public Function Isdate_plannedNull() As Boolean
                Return IsNull("date_planned")
            End Function
            Public Property author As Guid
                Get
                    Return GetValue(Of Guid)("author")
                End Get
                Set(ByVal value As Guid)
                    SetValue("author", value)
                End Set
            End Property
            Public Function IsauthorNull() As Boolean
                Return IsNull("author")
            End Function
        End Class

    End Class

End Namespace
