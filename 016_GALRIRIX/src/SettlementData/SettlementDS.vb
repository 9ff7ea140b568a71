' Holds found settlements in a hand-built typed DataSet with one table. The constructor creates
' SettlementsDataTable and adds it to Tables. The table defines the ten columns and, through
' NewRowFromBuilder and GetRowType, makes every row it creates a SettlementsRow, which the indexer
' and Count expose. The row's read-only properties read the columns, the text ones through Text.
Namespace GALRIRIX.GARTARO.Settlements
''' <summary>
''' Найденные населенные пункты: строки таблицы Settlements (009_AppErrors/sql/settlements.sql)
''' с полными наименованиями региона и района, которые подставляют запросы SettlementLookup.
''' Пустое значение текстового поля читается как пустая строка.
''' </summary>
Public Class SettlementDS
    Inherits DataSet

    Private _settlements As SettlementsDataTable

    Public Sub New()
        MyBase.New()
        DataSetName = "SettlementDS"
        _settlements = New SettlementsDataTable()
        Tables.Add(_settlements)
    End Sub

    Public ReadOnly Property Settlements() As SettlementsDataTable
        Get
            Return _settlements
        End Get
    End Property

    Public Class SettlementsDataTable
        Inherits DataTable
        Implements IEnumerable

        Public Sub New()
            MyBase.New("Settlements")
            ' abbreviation, region_id and subregion_id have no typed property on the row; read
            ' them as row("region_id"), which gives a Short or DBNull.
            Columns.Add("ID", GetType(Integer))
            Columns.Add("name", GetType(String))
            Columns.Add("abbreviation", GetType(String))
            Columns.Add("region_id", GetType(Short))
            Columns.Add("subregion_id", GetType(Short))
            Columns.Add("post_index", GetType(String))
            Columns.Add("phone_code", GetType(String))
            Columns.Add("SettlementFullName", GetType(String))
            Columns.Add("RegionFullName", GetType(String))
            Columns.Add("SubRegionFullName", GetType(String))
        End Sub

        ''' <summary>
        ''' Counts Rows, which still holds deleted rows until AcceptChanges.
        ''' </summary>
        Public ReadOnly Property Count() As Integer
            Get
                Return Rows.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As SettlementsRow
            Get
                ' Throws IndexOutOfRangeException outside 0 to Count - 1. The cast holds because
                ' the table creates only SettlementsRow objects.
                Return CType(Rows(index), SettlementsRow)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Rows.GetEnumerator()
        End Function

        ''' <summary>
        ''' Both overrides are needed: NewRowFromBuilder makes NewRow and loading create
        ''' SettlementsRow, and GetRowType tells the table that type. Without them the cast in Item
        ''' fails with InvalidCastException.
        ''' </summary>
        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New SettlementsRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Type
            Return GetType(SettlementsRow)
        End Function
    End Class

    Public Class SettlementsRow
        Inherits DataRow

        Protected Friend Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Private Function Text(ByVal column As String) As String
            ' DBNull becomes String.Empty, so a settlement without a post index gives
            ' String.Empty, and callers can join the parts without null checks.
            If IsNull(column) Then Return String.Empty
            Return CStr(Me(column))
        End Function

        Public ReadOnly Property ID() As Integer
            Get
                ' Read with no null check: a row whose ID is DBNull throws InvalidCastException
                ' here.
                Return CInt(Me("ID"))
            End Get
        End Property

        Public ReadOnly Property name() As String
            Get
                Return Text("name")
            End Get
        End Property

        Public ReadOnly Property post_index() As String
            Get
                Return Text("post_index")
            End Get
        End Property

        Public ReadOnly Property phone_code() As String
            Get
                Return Text("phone_code")
            End Get
        End Property

        Public ReadOnly Property SettlementFullName() As String
            Get
                Return Text("SettlementFullName")
            End Get
        End Property

        Public ReadOnly Property RegionFullName() As String
            Get
                Return Text("RegionFullName")
            End Get
        End Property

        Public ReadOnly Property SubRegionFullName() As String
            Get
                Return Text("SubRegionFullName")
            End Get
        End Property
    End Class

End Class
End Namespace
