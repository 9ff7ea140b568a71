' Keeps the lines of a budget in a DataSet whose constructor adds one typed table, which is later
' found by name through the BudgetItem property. Rows come from NewBudgetItemRow, are filled
' through the typed properties and go into Rows through AddBudgetItemRow. Each property reads and
' writes its column by name through the TypedRow helpers, so every string here must match a name
' declared in the table constructor; nothing checks this at compile time. The four columns added
' straight through Columns.Add hold DBNull on a new row, so type_expense and proceeds_expense are
' best tested with their null checks, or read through IsproceedsExpense.
Namespace GALRIRIX.GARTARO.Data

    ''' <summary>The lines of a budget, each of a line type (BudgetItemType) whose name and kind it shows. Pattern: ManagerDS.vb.</summary>
    Partial Public Class BudgetItemDS
        Inherits DataSet

        Public Sub New()
            DataSetName = "BudgetItemDS"
            ' Registers the one table under the name that the BudgetItem property looks up;
            ' Tables.Add raises DuplicateNameException if a table of that name is already in the
            ' set.
            Tables.Add(New BudgetItemDataTable())
        End Sub

        Public ReadOnly Property BudgetItem As BudgetItemDataTable
            Get
                ' The lookup is by name and then a cast: if no table named BudgetItem exists, the
                ' indexer yields Nothing and so does this property, while a table of another type
                ' under that name makes CType throw InvalidCastException.
                Return CType(Tables("BudgetItem"), BudgetItemDataTable)
            End Get
        End Property

        Public Class BudgetItemDataTable
            Inherits TypedTable(Of BudgetItemRow)

            Public Sub New()
                MyBase.New("BudgetItem", "BudgetItem")
                AddColumn("budgetitem_id", GetType(Guid), True)
                AddColumn("budget_id", GetType(Guid))
                AddColumn("itemtype_id", GetType(Guid))
                AddColumn("description", GetType(String))
                AddColumn("projected_expense", GetType(Double))
                AddColumn("real_expense", GetType(Double))
                AddColumn("total_expense", GetType(Double))
                ' Added through Columns.Add rather than AddColumn, these four columns keep the
                ' plain DataColumn settings, which allow nulls and default to DBNull, so a fresh
                ' row holds no value here until one is written.
                Columns.Add("_name", GetType(String))
                Columns.Add("_is_total", GetType(Boolean))
                Columns.Add("type_expense", GetType(Integer))
                Columns.Add("proceeds_expense", GetType(Boolean))
            End Sub

            Public Function NewBudgetItemRow() As BudgetItemRow
                Return NewTypedRow()
            End Function

            Public Sub AddBudgetItemRow(ByVal row As BudgetItemRow)
                ' Rows.Add throws ArgumentNullException for Nothing, ArgumentException for a row
                ' that already belongs to this or another table, and ConstraintException when the
                ' row breaks a unique or primary-key constraint.
                Rows.Add(row)
            End Sub
        End Class

        Public Class BudgetItemRow
            Inherits TypedRow

            ''' <summary>
            ''' Friend limits construction to this assembly; rows are built by the table from a
            ''' DataRowBuilder, not created by callers directly.
            ''' </summary>
            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            Public Property budgetitem_id As Guid
                Get
                    Return GetValue(Of Guid)("budgetitem_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("budgetitem_id", value)
                End Set
            End Property
            Public Property budget_id As Guid
                Get
                    Return GetValue(Of Guid)("budget_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("budget_id", value)
                End Set
            End Property
            ''' <summary>
            ''' A Guid cannot hold a null, so this is the test to make before reading budget_id when
            ''' the value may be missing; the row offers no setter that writes a null back.
            ''' </summary>
            Public Function Isbudget_idNull() As Boolean
                Return IsNull("budget_id")
            End Function
            Public Property itemtype_id As Guid
                Get
                    Return GetValue(Of Guid)("itemtype_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("itemtype_id", value)
                End Set
            End Property
            Public Function Isitemtype_idNull() As Boolean
                Return IsNull("itemtype_id")
            End Function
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
            Public Property projected_expense As Double
                Get
                    Return GetValue(Of Double)("projected_expense")
                End Get
                Set(ByVal value As Double)
                    SetValue("projected_expense", value)
                End Set
            End Property
            Public Property real_expense As Double
                Get
                    Return GetValue(Of Double)("real_expense")
                End Get
                Set(ByVal value As Double)
                    SetValue("real_expense", value)
                End Set
            End Property
            Public Property total_expense As Double
                Get
                    Return GetValue(Of Double)("total_expense")
                End Get
                Set(ByVal value As Double)
                    SetValue("total_expense", value)
                End Set
            End Property
            Public Property _name As String
                Get
                    Return GetValue(Of String)("_name")
                End Get
                Set(ByVal value As String)
                    SetValue("_name", value)
                End Set
            End Property
            Public Property _is_total As Boolean
                Get
                    Return GetValue(Of Boolean)("_is_total")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("_is_total", value)
                End Set
            End Property
            Public Property type_expense As Integer
                Get
                    Return GetValue(Of Integer)("type_expense")
                End Get
                Set(ByVal value As Integer)
                    SetValue("type_expense", value)
                End Set
            End Property
            Public Property proceeds_expense As Boolean
                Get
                    Return GetValue(Of Boolean)("proceeds_expense")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("proceeds_expense", value)
                End Set
            End Property
            ''' <summary>The line is spent from the proceeds of the estate.</summary>
            Public ReadOnly Property IsproceedsExpense As Boolean
                Get
                    ' AndAlso short-circuits, so CBool never sees DBNull: a null column gives
                    ' False, a stored True gives True and a stored False gives False, whereas the
                    ' proceeds_expense property reads the raw value through GetValue.
                    Return Not IsNull("proceeds_expense") AndAlso CBool(Me("proceeds_expense"))
                End Get
            End Property
            ''' <summary>
            ''' Separates a missing value from a stored False, which IsproceedsExpense reports the
            ''' same way.
            ''' </summary>
            Public Function IsproceedsExpenseNull() As Boolean
                Return IsNull("proceeds_expense")
            End Function
            ''' <summary>
            ''' type_expense is an Integer property and cannot report a missing value, so this is
            ''' the test to make first; a new row holds DBNull here until type_expense is written.
            ''' </summary>
            Public Function IstypeExpenseNull() As Boolean
                Return IsNull("type_expense")
            End Function
        End Class

    End Class

End Namespace
