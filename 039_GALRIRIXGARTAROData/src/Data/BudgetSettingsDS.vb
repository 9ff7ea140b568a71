' Stores one pairing per row of an itemtype_id with a category_id, in a DataSet whose constructor
' adds one typed table, later found by name through BudgetSettings. Only settings_id, itemtype_id
' and category_id go through AddColumn. The name, total flag, description and three expense
' figures are added by Columns.Add, so they start as DBNull on a new row. Rows come from
' NewBudgetSettingsRow and enter the table through AddBudgetSettingsRow. Each property reads and
' writes its column by name, so every name must match a string in the table constructor.
Namespace GALRIRIX.GARTARO.Data

    ''' <summary>The links of budget line types to the accounting categories whose transactions fill them. Pattern: ManagerDS.vb.</summary>
    Partial Public Class BudgetSettingsDS
        Inherits DataSet

        Public Sub New()
            DataSetName = "BudgetSettingsDS"
            Tables.Add(New BudgetSettingsDataTable())
        End Sub

        Public ReadOnly Property BudgetSettings As BudgetSettingsDataTable
            Get
                ' Yields Nothing when no table of that name is in the set, and throws
                ' InvalidCastException if the table under that name is not a
                ' BudgetSettingsDataTable.
                Return CType(Tables("BudgetSettings"), BudgetSettingsDataTable)
            End Get
        End Property

        Public Class BudgetSettingsDataTable
            Inherits TypedTable(Of BudgetSettingsRow)

            Public Sub New()
                MyBase.New("BudgetSettings", "BudgetSettings")
                AddColumn("settings_id", GetType(Guid), True)
                AddColumn("itemtype_id", GetType(Guid))
                AddColumn("category_id", GetType(Guid))
                ' These six columns come from Columns.Add, so they allow nulls and default to
                ' DBNull; their names match columns of BudgetItemDataTable, yet the two tables are
                ' separate and nothing here copies values between them.
                Columns.Add("_name", GetType(String))
                Columns.Add("_is_total", GetType(Boolean))
                Columns.Add("description", GetType(String))
                Columns.Add("projected_expense", GetType(Double))
                Columns.Add("real_expense", GetType(Double))
                Columns.Add("total_expense", GetType(Double))
            End Sub

            Public Function NewBudgetSettingsRow() As BudgetSettingsRow
                Return NewTypedRow()
            End Function

            Public Sub AddBudgetSettingsRow(ByVal row As BudgetSettingsRow)
                ' The table offers no Find or Remove, so a lookup by settings_id has to go through
                ' Rows; Rows.Add rejects Nothing and any row already in a table, and it throws
                ' ConstraintException when a constraint is broken.
                Rows.Add(row)
            End Sub
        End Class

        Public Class BudgetSettingsRow
            Inherits TypedRow

            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            Public Property settings_id As Guid
                Get
                    Return GetValue(Of Guid)("settings_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("settings_id", value)
                End Set
            End Property
            Public Property itemtype_id As Guid
                Get
                    Return GetValue(Of Guid)("itemtype_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("itemtype_id", value)
                End Set
            End Property
            ''' <summary>
            ''' itemtype_id and category_id are Guids, which cannot carry null, so their Is...Null
            ''' checks are the only way shown to see a missing link; the row has no method that
            ''' writes a null back.
            ''' </summary>
            Public Function Isitemtype_idNull() As Boolean
                Return IsNull("itemtype_id")
            End Function
            Public Property category_id As Guid
                Get
                    Return GetValue(Of Guid)("category_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("category_id", value)
                End Set
            End Property
            Public Function Iscategory_idNull() As Boolean
                Return IsNull("category_id")
            End Function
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
            Public Property description As String
                Get
                    Return GetValue(Of String)("description")
                End Get
                Set(ByVal value As String)
                    SetValue("description", value)
                End Set
            End Property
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
        End Class

    End Class

End Namespace
