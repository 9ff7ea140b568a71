Imports GALRIRIX.Common.DataMap
Imports GALRIRIX.Filters.Common
Imports GALRIRIX.Filters.Interface

Namespace GALRIRIX.GARTARO.Data.FO
''' <summary>
''' The preset filters of a grid (030's BaseFilter of the generated filter classes): the filter of
''' all rows first, then the presets the filter panel offers. A preset is a NamedCustomDBFilter over
''' the fields of the grid (FieldSpecs of its class); its number conditions compare with "=".
''' </summary>
Public MustInherit Class PresetFilters
    Inherits GALRIRIX.Filters.Predefined.BaseFilter

    Public Const AllName As String = "Все"

    Public ReadOnly Property PredefinedFilters As New ArrayList()

    Protected Sub New(ByVal specs As FilterItemsSpecs)
        m_All = New NamedCustomDBFilter(specs, AllName)
        PredefinedFilters.Add(m_All)
    End Sub

    Public ReadOnly Property AllFilter As NamedCustomDBFilter
        Get
            Return All
        End Get
    End Property

    ''' <summary>
    ''' The fields of a grid's table for the filters: triples of column, type and title (text,
    ''' number, date or yes/no).
    ''' </summary>
    Protected Shared Function CreateSpecs(ByVal table As String, ByVal title As String, ByVal ParamArray fields() As Object) As FilterItemsSpecs
        Dim map As New TableDList(New DatabaseDescription(), Nothing, table, table, title)
        Dim specs As New FilterItemsSpecs(map)
        For i As Integer = 0 To fields.Length - 1 Step 3
            Dim field As New UFieldD(map, CStr(fields(i)), CType(fields(i + 1), SqlDbType), 255, CStr(fields(i + 2)))
            Dim spec As FilterItemSpec ' each spec joins the list as it is made
            Select Case field.DbType
                Case SqlDbType.Int, SqlDbType.SmallInt : spec = New NFISpec(specs, field, CStr(fields(i + 2)), NFISpec.NFISubFormat.Integer)
                Case SqlDbType.Money : spec = New NFISpec(specs, field, CStr(fields(i + 2)), NFISpec.NFISubFormat.Currency)
                Case SqlDbType.DateTime : spec = New DFISpec(specs, field, CStr(fields(i + 2)))
                Case SqlDbType.Bit : spec = New BFISpec(specs, field, CStr(fields(i + 2)))
                Case Else : spec = New SFISpec(specs, field, CStr(fields(i + 2)))
            End Select
        Next
        Return specs
    End Function

    ''' <summary>A preset: the rows whose number fields equal the values (pairs of column and value).</summary>
    Protected Shared Function Preset(ByVal specs As FilterItemsSpecs, ByVal name As String, ByVal ParamArray conditions() As Object) As NamedCustomDBFilter
        Dim filter As New NamedCustomDBFilter(specs, name)
        For i As Integer = 0 To conditions.Length - 1 Step 2
            Dim column As String = CStr(conditions(i))
            Dim spec = specs.OfType(Of NFISpec)().First(Function(s) s.FieldName = column)
            filter.FieldFilters.Add(New NumberFieldFilter(spec, True) With {.CompareNumberVariant = CompareNumberVariants.Equal, .ValueToCompareWith = CDec(conditions(i + 1))})
        Next
        Return filter
    End Function

End Class

''' <summary>
''' What the filter dialogs hand to the condition editors: the lists a lookup condition offers
''' (ListLookupSpec reads them as properties by name). The presets ask no lookup list.
''' </summary>
Public Class GARTARODataMap
End Class
End Namespace
