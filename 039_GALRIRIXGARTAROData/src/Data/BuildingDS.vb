' The buildings (objects of construction) of a builder debtor; claims of participants hang on them.
Namespace GALRIRIX.GARTARO.Data

    Partial Public Class BuildingDS
        Inherits DataSet

        Public Sub New()
            DataSetName = "BuildingDS"
            Tables.Add(New BuildingDataTable())
        End Sub

        Public ReadOnly Property Building As BuildingDataTable
            Get
                ' Gives Nothing when the set has no table named Building, and throws
                ' InvalidCastException if the table under that name has another type.
                Return CType(Tables("Building"), BuildingDataTable)
            End Get
        End Property

        Public Class BuildingDataTable
            Inherits TypedTable(Of BuildingRow)

            Public Sub New()
                MyBase.New("Building", "Building")
                AddColumn("building_id", GetType(Guid), True)
                AddColumn("manproc_id", GetType(Guid))
                AddColumn("number", GetType(Integer))
                AddColumn("name", GetType(String))
                AddColumn("address", GetType(String))
                ' DefaultValue makes new rows start with an empty fulladdress and a zero
                ' building_sum and building_rest instead of DBNull, so these three can be read on
                ' a fresh row without a null test; the constructor sets no default for any other
                ' column.
                AddColumn("fulladdress", GetType(String)).DefaultValue = ""
                AddColumn("building_sum", GetType(Decimal)).DefaultValue = 0D
                AddColumn("building_rest", GetType(Decimal)).DefaultValue = 0D
                AddColumn("author", GetType(Guid))
            End Sub

            Public Function NewBuildingRow() As BuildingRow
                Return NewTypedRow()
            End Function

            Public Sub AddBuildingRow(ByVal row As BuildingRow)
                ' Rows.Add refuses Nothing and any row that already belongs to a table, and it
                ' throws ConstraintException when the row repeats a value held in a unique or
                ' primary-key column.
                Rows.Add(row)
            End Sub

            Public Sub RemoveBuildingRow(ByVal row As BuildingRow)
                ' Remove detaches the row at once instead of marking it Deleted, so it leaves no
                ' deleted state for GetChanges or a DataAdapter update to act on.
                Rows.Remove(row)
            End Sub

            Public Function FindBybuilding_id(ByVal building_id As Guid) As BuildingRow
                ' Rows.Find matches building_id against the table's primary key and returns
                ' Nothing when no row has that value; it throws MissingPrimaryKeyException if the
                ' table has no primary key, and CType only narrows the found DataRow to
                ' BuildingRow.
                Return CType(Rows.Find(building_id), BuildingRow)
            End Function
        End Class

        Public Class BuildingRow
            Inherits TypedRow

            ''' <summary>
            ''' Friend keeps row construction inside this assembly; the table supplies the
            ''' DataRowBuilder when it creates a row.
            ''' </summary>
            Friend Sub New(ByVal builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub

            Public Property building_id As Guid
                Get
                    Return GetValue(Of Guid)("building_id")
                End Get
                Set(ByVal value As Guid)
                    SetValue("building_id", value)
                End Set
            End Property
            ''' <summary>
            ''' Every column of this row has an Is...Null and Set...Null pair. The Guid, Integer and
            ''' Decimal properties cannot hold a null, so Set...Null is the only way shown to clear
            ''' one, and Is...Null is the test to make before reading.
            ''' </summary>
            Public Function Isbuilding_idNull() As Boolean
                Return IsNull("building_id")
            End Function
            Public Sub Setbuilding_idNull()
                SetNull("building_id")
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
            Public Property number As Integer
                Get
                    Return GetValue(Of Integer)("number")
                End Get
                Set(ByVal value As Integer)
                    SetValue("number", value)
                End Set
            End Property
            Public Function IsnumberNull() As Boolean
                Return IsNull("number")
            End Function
            Public Sub SetnumberNull()
                SetNull("number")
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
            Public Property address As String
                Get
                    Return GetValue(Of String)("address")
                End Get
                Set(ByVal value As String)
                    SetValue("address", value)
                End Set
            End Property
            Public Function IsaddressNull() As Boolean
                Return IsNull("address")
            End Function
            Public Sub SetaddressNull()
                SetNull("address")
            End Sub
            Public Property fulladdress As String
                Get
                    Return GetValue(Of String)("fulladdress")
                End Get
                Set(ByVal value As String)
                    SetValue("fulladdress", value)
                End Set
            End Property
            Public Function IsfulladdressNull() As Boolean
                Return IsNull("fulladdress")
            End Function
            Public Sub SetfulladdressNull()
                SetNull("fulladdress")
            End Sub
            ''' <summary>
            ''' building_sum and building_rest are Decimal, so amounts keep exact decimal digits,
            ''' and both start at 0 on a new row; Setbuilding_sumNull or Setbuilding_restNull
            ''' replaces that starting value with DBNull.
            ''' </summary>
            Public Property building_sum As Decimal
                Get
                    Return GetValue(Of Decimal)("building_sum")
                End Get
                Set(ByVal value As Decimal)
                    SetValue("building_sum", value)
                End Set
            End Property
            Public Function Isbuilding_sumNull() As Boolean
                Return IsNull("building_sum")
            End Function
            Public Sub Setbuilding_sumNull()
                SetNull("building_sum")
            End Sub
            Public Property building_rest As Decimal
                Get
                    Return GetValue(Of Decimal)("building_rest")
                End Get
                Set(ByVal value As Decimal)
                    SetValue("building_rest", value)
                End Set
            End Property
            Public Function Isbuilding_restNull() As Boolean
                Return IsNull("building_rest")
            End Function
            Public Sub Setbuilding_restNull()
                SetNull("building_rest")
            End Sub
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
            Public Sub SetauthorNull()
                SetNull("author")
            End Sub
        End Class

    End Class

End Namespace
