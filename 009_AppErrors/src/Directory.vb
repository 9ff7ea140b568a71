''' <summary>
''' Набор данных справочника населенных пунктов: таблицы Settlements, Regions и SubRegions
''' базы справочника (sql/settlements.sql). Settlements несет также полные наименования региона
''' и района, которые подставляет запрос поиска.
''' </summary>
Public Class Directory
    Inherits DataSet

    ''' <summary>
    ''' Each table is created once in the constructor and never reassigned, so the properties always
    ''' return the instances held in Tables.
    ''' </summary>
    Private _settlements As SettlementTable
    Private _regions As RegionTable
    Private _subRegions As SubRegionTable

    ''' <summary>
    ''' No relations, keys or constraints are declared between the tables, so a settlement's
    ''' region_id is never checked against Regions.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        DataSetName = "Directory"
        _settlements = New SettlementTable()
        _regions = New RegionTable()
        _subRegions = New SubRegionTable()
        ' Tables get indexes 0, 1 and 2 in the order they are added here. A DataTable can belong
        ' to only one DataSet, so these instances cannot also be added to another set.
        Tables.Add(_settlements)
        Tables.Add(_regions)
        Tables.Add(_subRegions)
    End Sub

    Public ReadOnly Property Settlements() As SettlementTable
        Get
            Return _settlements
        End Get
    End Property

    Public ReadOnly Property Regions() As RegionTable
        Get
            Return _regions
        End Get
    End Property

    Public ReadOnly Property SubRegions() As SubRegionTable
        Get
            Return _subRegions
        End Get
    End Property

    ''' <summary>
    ''' Населенные пункты. ID региона и района хранятся как Byte.
    ''' </summary>
    Public Class SettlementTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("Settlements")
            ' No primary key or AllowDBNull is set, so every column accepts DBNull and duplicate
            ' IDs are not rejected.
            Columns.Add("ID", GetType(Integer))
            Columns.Add("name", GetType(String))
            Columns.Add("abbreviation", GetType(String))
            ' These columns hold Byte values (0 to 255), while Regions.ID and the SubRegions IDs
            ' are SByte (-128 to 127). A boxed Byte never Equals a boxed SByte, so matching a
            ' settlement to its region needs a conversion.
            Columns.Add("region_id", GetType(Byte))
            Columns.Add("subregion_id", GetType(Byte))
            Columns.Add("post_index", GetType(String))
            Columns.Add("phone_code", GetType(String))
            Columns.Add("SettlementFullName", GetType(String))
            Columns.Add("RegionFullName", GetType(String))
            Columns.Add("SubRegionFullName", GetType(String))
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return Rows.Count
            End Get
        End Property

        ''' <summary>
        ''' The cast always succeeds because NewRowFromBuilder creates every row as a SettlementRow.
        ''' An index outside 0 to Count - 1 throws from Rows.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal index As Integer) As SettlementRow
            Get
                Return CType(Rows(index), SettlementRow)
            End Get
        End Property

        ''' <summary>
        ''' Each column accessor looks its column up by name on every call, so the string must match
        ''' the name given in the constructor. ID, region_id and subregion_id have no accessor.
        ''' </summary>
        Public ReadOnly Property nameColumn() As DataColumn
            Get
                Return Columns("name")
            End Get
        End Property

        Public ReadOnly Property abbreviationColumn() As DataColumn
            Get
                Return Columns("abbreviation")
            End Get
        End Property

        Public ReadOnly Property post_indexColumn() As DataColumn
            Get
                Return Columns("post_index")
            End Get
        End Property

        Public ReadOnly Property phone_codeColumn() As DataColumn
            Get
                Return Columns("phone_code")
            End Get
        End Property

        Public ReadOnly Property SettlementFullNameColumn() As DataColumn
            Get
                Return Columns("SettlementFullName")
            End Get
        End Property

        Public ReadOnly Property RegionFullNameColumn() As DataColumn
            Get
                Return Columns("RegionFullName")
            End Get
        End Property

        Public ReadOnly Property SubRegionFullNameColumn() As DataColumn
            Get
                Return Columns("SubRegionFullName")
            End Get
        End Property

        ''' <summary>
        ''' The row returned here is detached. It is not in Rows and not counted until it is passed
        ''' to AddSettlementsRow.
        ''' </summary>
        Public Function NewSettlementsRow() As SettlementRow
            Return CType(NewRow(), SettlementRow)
        End Function

        Public Sub AddSettlementsRow(ByVal row As SettlementRow)
            Rows.Add(row)
        End Sub

        ''' <summary>
        ''' This override makes NewRow and loaded rows SettlementRow instances. Without it, the
        ''' casts in Item and NewSettlementsRow would throw InvalidCastException.
        ''' </summary>
        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New SettlementRow(builder)
        End Function

        ''' <summary>
        ''' Must name the same type that NewRowFromBuilder creates.
        ''' </summary>
        Protected Overrides Function GetRowType() As Type
            Return GetType(SettlementRow)
        End Function
    End Class

    Public Class SettlementRow
        Inherits DataRow

        ''' <summary>
        ''' Rows are built only through the table's NewRow, which supplies the builder.
        ''' </summary>
        Protected Friend Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public Property region_id() As Byte
            Get
                ' When the column holds DBNull, this CType throws InvalidCastException. Only
                ' subregion_id has a null test to call first; for region_id use
                ' IsNull("region_id").
                Return CType(Me("region_id"), Byte)
            End Get
            Set(ByVal value As Byte)
                Me("region_id") = value
            End Set
        End Property

        Public Property subregion_id() As Byte
            Get
                Return CType(Me("subregion_id"), Byte)
            End Get
            Set(ByVal value As Byte)
                Me("subregion_id") = value
            End Set
        End Property

        ''' <summary>
        ''' Call this before reading subregion_id to avoid the cast exception on DBNull.
        ''' </summary>
        Public Function Issubregion_idNull() As Boolean
            Return IsNull("subregion_id")
        End Function
    End Class

    ''' <summary>
    ''' Субъекты РФ. ID хранится как SByte: по нему списки выбора сравнивают SelectedValue.
    ''' </summary>
    Public Class RegionTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("Regions")
            ' An ID above 127 cannot be stored in an SByte column.
            Columns.Add("ID", GetType(SByte))
            Columns.Add("FullName", GetType(String))
        End Sub

        Public Function NewRegionsRow() As RegionRow
            Return CType(NewRow(), RegionRow)
        End Function

        Public Sub AddRegionsRow(ByVal row As RegionRow)
            Rows.Add(row)
        End Sub

        ''' <summary>
        ''' Same pattern as SettlementTable: keeps NewRow returning RegionRow.
        ''' </summary>
        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New RegionRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Type
            Return GetType(RegionRow)
        End Function
    End Class

    Public Class RegionRow
        Inherits DataRow

        Protected Friend Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub
    End Class

    ''' <summary>
    ''' Районы субъекта РФ. SubRegionID нумерует районы внутри региона RegionID.
    ''' </summary>
    Public Class SubRegionTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("SubRegions")
            ' A district is identified by its RegionID and SubRegionID together. No key is
            ' declared, so duplicate pairs are accepted.
            Columns.Add("RegionID", GetType(SByte))
            Columns.Add("SubRegionID", GetType(SByte))
            Columns.Add("FullName", GetType(String))
        End Sub

        Public Function NewSubRegionsRow() As SubRegionRow
            Return CType(NewRow(), SubRegionRow)
        End Function

        Public Sub AddSubRegionsRow(ByVal row As SubRegionRow)
            Rows.Add(row)
        End Sub

        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New SubRegionRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Type
            Return GetType(SubRegionRow)
        End Function
    End Class

    Public Class SubRegionRow
        Inherits DataRow

        Protected Friend Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub
    End Class

End Class
