' Defines a DataSet that carries exactly one strongly typed table of item groups, with eleven
' columns searched by group_id. The constructor creates and registers that table, the ItemGroup
' property fetches it back by name, and the table itself makes new rows, adds them and finds them
' by group_id. Each ItemGroupRow property reads and writes its column through GetValue and
' SetValue by the column's name, so the name in a property must match the one in its AddColumn
' call. Rows must be made with NewItemGroupRow and added with AddItemGroupRow before
' FindBygroup_id can see them.
Namespace GALRIRIX.GARTARO.Data

    ''' <summary>The groups of the estate: system groups and the manager's own (iscustom), in a tree by parent_group_id. Pattern: ManagerDS.vb.</summary>
    Partial Public Class ItemGroupDS
        Inherits DataSet

        Public Sub New()
            DataSetName = "ItemGroupDS"
            Tables.Add(New ItemGroupDataTable())
        End Sub

        Public ReadOnly Property ItemGroup As ItemGroupDataTable
            Get
                ' Fetches by the table name passed to the ItemGroupDataTable constructor; for an
                ' unknown name the indexer returns Nothing and CType passes it through, so
                ' renaming the table in one place only gives a null table here, not an exception.
                Return CType(Tables("ItemGroup"), ItemGroupDataTable)
            End Get
        End Property

        Public Class ItemGroupDataTable
            Inherits TypedTable(Of ItemGroupRow)

            Public Sub New()
                MyBase.New("ItemGroup", "ItemGroup")
                ' group_id is the only column added with the third argument True and is the column
                ' FindBygroup_id searches; Rows.Find needs the table to have a primary key and
                ' takes one value per key column.
                AddColumn("group_id", GetType(Guid), True)
                AddColumn("name", GetType(String))
                AddColumn("showall", GetType(Boolean))
                AddColumn("iscustom", GetType(Boolean))
                AddColumn("group_type", GetType(Integer))
                AddColumn("manproc_id", GetType(Guid))
                AddColumn("author", GetType(Guid))
                AddColumn("kind", GetType(Integer))
                AddColumn("parent_group_id", GetType(Guid))
                AddColumn("report_order_by", GetType(Integer))
                AddColumn("is_personal_property_group", GetType(Boolean))
            End Sub

            Public Function NewItemGroupRow() As ItemGroupRow
                ' The new row is not yet in Rows: it is neither counted nor found until
                ' AddItemGroupRow adds it.
                Return NewTypedRow()
            End Function

            Public Sub AddItemGroupRow(ByVal row As ItemGroupRow)
                ' Rows.Add raises an exception if the row already belongs to a table or breaks a
                ' constraint, such as a unique column already holding its value.
                Rows.Add(row)
            End Sub

            Public Function FindBygroup_id(ByVal group_id As Guid) As ItemGroupRow
                ' Gives Nothing when no added row has this group_id. Walking up the tree is a
                ' chain of these calls: for a row whose parent_group_id is G, FindBygroup_id(G)
                ' returns the parent, or Nothing if G is not loaded; test Isparent_group_idNull
                ' first.
                Return CType(Rows.Find(group_id), ItemGroupRow)
            End Function
        End Class

        Public Class ItemGroupRow
            Inherits TypedRow

            ''' <summary>
            ''' Friend, and taking a DataRowBuilder: code outside this assembly obtains rows through
            ''' NewItemGroupRow.
            ''' </summary>
            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            Public Property group_id As Guid
                Get
                    Return GetValue(Of Guid)("group_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("group_id", value)
                End Set
            End Property
            Public Property name As String
                Get
                    Return GetValue(Of String)("name")
                End Get
                Set(ByVal value As String)
                    SetValue("name", value)
                End Set
            End Property
            ''' <summary>
            ''' Every column except group_id has such a test, to be used before reading a typed
            ''' property whose column may hold no value.
            ''' </summary>
            Public Function IsnameNull() As Boolean
                Return IsNull("name")
            End Function
            Public Property showall As Boolean
                Get
                    Return GetValue(Of Boolean)("showall")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("showall", value)
                End Set
            End Property
            Public Function IsshowallNull() As Boolean
                Return IsNull("showall")
            End Function
            Public Property iscustom As Boolean
                Get
                    Return GetValue(Of Boolean)("iscustom")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("iscustom", value)
                End Set
            End Property
            Public Function IsiscustomNull() As Boolean
                Return IsNull("iscustom")
            End Function
            Public Property group_type As Integer
                Get
                    Return GetValue(Of Integer)("group_type")
                End Get
                Set(ByVal value As Integer)
                    SetValue("group_type", value)
                End Set
            End Property
            Public Function Isgroup_typeNull() As Boolean
                Return IsNull("group_type")
            End Function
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
            Public Property kind As Integer
                Get
                    Return GetValue(Of Integer)("kind")
                End Get
                Set(ByVal value As Integer)
                    SetValue("kind", value)
                End Set
            End Property
            Public Function IskindNull() As Boolean
                Return IsNull("kind")
            End Function
            Public Property parent_group_id As Guid
                Get
                    Return GetValue(Of Guid)("parent_group_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("parent_group_id", value)
                End Set
            End Property
            Public Function Isparent_group_idNull() As Boolean
                Return IsNull("parent_group_id")
            End Function
            Public Property report_order_by As Integer
                Get
                    Return GetValue(Of Integer)("report_order_by")
                End Get
                Set(ByVal value As Integer)
                    SetValue("report_order_by", value)
                End Set
            End Property
            Public Function Isreport_order_byNull() As Boolean
                Return IsNull("report_order_by")
            End Function
            Public Property is_personal_property_group As Boolean
                Get
                    Return GetValue(Of Boolean)("is_personal_property_group")
                End Get
                Set(ByVal value As Boolean)
                    SetValue("is_personal_property_group", value)
                End Set
            End Property
            Public Function Isis_personal_property_groupNull() As Boolean
                Return IsNull("is_personal_property_group")
            End Function
        End Class

    End Class

End Namespace
