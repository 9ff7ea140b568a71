' Supplies the creditor registry grid with its rows, filter specs and predefined filter blocks by
' overriding RegistryQueueBase members. Each read of DataSource takes the current filter and pulls
' the queue and part values out of its WHERE text and parameters. For some queue and filter
' combinations it resets them to the "all" filter. It then reloads queue totals into DataQueues,
' fetches the filtered list, groups sums and stores the table in DataCache. GetPartDataByFSSP
' reads DataQueues, so it depends on LoadTotals having run first.
Imports GARTARO.Domain
Imports GALRIRIX.GARTARO.Data
Imports System.Text
Imports System.Text.RegularExpressions
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data.CreditorRegistryDS
Imports GALRIRIX.Common.USettings


Namespace CreditorClaims
Partial Public Class CreditorRegistryPanel
    Inherits RegistryQueueBase

#Region " Constructors "
    Public Sub New(ByVal view As GALRIRIX.Common.UI.Base.IView)
        MyBase.New(view)
    End Sub
#End Region

#Region " Properties "

    ''' <summary>
    ''' Holds the table most recently returned by DataSource and is overwritten on every read of it.
    ''' </summary>
    Public Property DataCache() As GALRIRIX.GARTARO.Data.CreditorRegistryDS.CreditorRegistryDataTable
    ''' <summary>
    ''' Set only when GARTAROState exists and has a non-empty DebtorID; otherwise it keeps its
    ''' previous value.
    ''' </summary>
    Public Property IsBuilder() As Boolean

    ''' <summary>
    ''' Предоставляет данные для представления
    ''' </summary>
    Public Overrides ReadOnly Property DataSource() As System.Data.DataTable
        Get
            CheckFirstLoading()

            Dim data As New CreditorRegistryDS
            ' Both stay 0 when the filter has no queue or part parameter, and both are forced back
            ' to 0 in the reset case below.
            Dim filterStateRegistry As Byte = 0
            Dim filterPartRegistry As Byte = 0
            Dim factFilter As New CustomFilterParams(MyBase.CurrentFilter.First, " WHERE ")
            ' Queue and part are passed to GetFilteredList as separate arguments, so their conditions are
            ' cut out of the WHERE text here and their parameters are dropped below. Otherwise
            ' they would be applied twice. Each is left as TRUE, so the parentheses and ANDs around
            ' it stay valid SQL.
            factFilter.FilterWhere = System.Text.RegularExpressions.Regex.Replace(factFilter.FilterWhere, "Registry.filter_queue = @\w+", "TRUE")
            factFilter.FilterWhere = System.Text.RegularExpressions.Regex.Replace(factFilter.FilterWhere, "Registry.filter_part = @\w+", "TRUE")

            Dim ParamsTmp As New ArrayList
            For Each param As IDbDataParameter In factFilter.FilterParams

                If param.ParameterName.Contains("filter_queue") Then
                    ' A "%" wildcard is stripped before conversion, so "%3%" gives 3; a value that
                    ' is not a number from 0 to 255 makes CByte throw.
                    filterStateRegistry = CByte(param.Value.ToString.Replace("%", ""))
                ElseIf param.ParameterName.Contains("filter_part") Then
                    filterPartRegistry = CByte(param.Value.ToString.Replace("%", ""))
                Else
                    ' Every other parameter is kept in its original order, because the trimmed
                    ' WHERE text still refers to it.
                    ParamsTmp.Add(param)
                End If
            Next
            factFilter.FilterParams = ParamsTmp

            ' Resets for queue 10 on a non-builder debtor, or for queue 3 on a builder debtor when
            ' the filter name contains "Третья". Or does not short-circuit, so both sides are
            ' always evaluated. factFilter was already built from the old First, so its other
            ' conditions still shape this read, while the AllFilter applies from the next read on.
            If (filterStateRegistry = 10 AndAlso Not GARTAROState.IsBuilderDeptor) _
                Or (GARTAROState.IsBuilderDeptor AndAlso filterStateRegistry = 3 AndAlso MyBase.CurrentFilter.Name.Contains("Третья")) Then
                filterStateRegistry = 0
                filterPartRegistry = 0
                MyBase.CurrentFilter.First = GALRIRIX.GARTARO.Data.FO.RegistryCreditorFO.Instance.AllFilter
            End If

            ' Refreshes DataQueues before the list is fetched, so anything reading queues during
            ' or after this load sees current totals.
            LoadTotals()

            ' The secondary filter is resolved from CurrentFilter.Second, and the queue and part
            ' go as separate arguments next to the trimmed factFilter.
            GALRIRIX.GARTARO.Data.BO.CreditorRegistryBO.GetFilteredList(GARTAROState.ManProcId, data, filterStateRegistry, filterPartRegistry, True, GALRIRIX.GARTARO.Data.FO.RegistryCreditorFO.GetFilter(MyBase.CurrentFilter.Second), Nothing, True, factFilter, True)

            GroupBySums(data.CreditorRegistry)

            ' Cached only after GroupBySums has run, so DataCache holds the grouped table.
            DataCache = data.CreditorRegistry

            If Not GARTAROState Is Nothing AndAlso Not GARTAROState.DebtorID = Guid.Empty Then
                IsBuilder = GALRIRIX.GARTARO.Data.BO.DeptorBO.IsBuilder(GARTAROState.DebtorID, Nothing)
            End If
            Return data.CreditorRegistry

        End Get
    End Property

    Public ReadOnly Property IsVisibleColumnPaid As Boolean
        Get
            ' Missing grid settings are treated as "no paid columns shown".
            If CurrentGridSettings Is Nothing OrElse CurrentGridSettings.Columns Is Nothing Then
                Return False
            End If

            ' A column that is absent from the settings counts as hidden, just like one with
            ' Visible set to False.
            Dim columnSum As ColumnSettings = CType(CurrentGridSettings.Columns, IEnumerable).Cast(Of ColumnSettings)().FirstOrDefault(Function(x) x.Name = "_paid_sum")
            Dim columnPercent As ColumnSettings = CType(CurrentGridSettings.Columns, IEnumerable).Cast(Of ColumnSettings)().FirstOrDefault(Function(x) x.Name = "_paid_percent")
            Dim columnSumRest As ColumnSettings = CType(CurrentGridSettings.Columns, IEnumerable).Cast(Of ColumnSettings)().FirstOrDefault(Function(x) x.Name = "_sum_rest")
            Dim columnPercentRest As ColumnSettings = CType(CurrentGridSettings.Columns, IEnumerable).Cast(Of ColumnSettings)().FirstOrDefault(Function(x) x.Name = "_rest_percent")

            ' True as soon as any one of the four paid or rest columns is visible.
            Return (Not columnSum Is Nothing AndAlso columnSum.Visible) OrElse (Not columnPercent Is Nothing AndAlso columnPercent.Visible) _
                OrElse (Not columnSumRest Is Nothing AndAlso columnSumRest.Visible) OrElse (Not columnPercentRest Is Nothing AndAlso columnPercentRest.Visible)
        End Get
    End Property


    ''' <summary>
    ''' Always looks in queue 4. For example, queue 43 with part 2 gives part 32, and queue
    ''' 50 with part 2 gives part 42. First throws if queue 4 or the part is absent.
    ''' </summary>
    Private Function GetPartDataByFSSP(ByVal queue As Integer, ByVal part As Integer) As GALRIRIX.GARTARO.Data.PartItem

        Select Case queue
            ' Queues 41 and 42 ignore part and map to the fixed parts 11 and 21; every queue other
            ' than 41–43 uses 40 plus part.
            Case 41
                Return DataQueues.First(Function(item) item.Number = 4).Parts.First(Function(item) item.Number = 11)
            Case 42
                Return DataQueues.First(Function(item) item.Number = 4).Parts.First(Function(item) item.Number = 21)
            Case 43
                Return DataQueues.First(Function(item) item.Number = 4).Parts.First(Function(item) item.Number = 30 + part)
            Case Else
                Return DataQueues.First(Function(item) item.Number = 4).Parts.First(Function(item) item.Number = 40 + part)
        End Select
    End Function

    Protected Sub LoadTotals()
        ' The manager ID is read from Global.CreditorClaims.GartaroState, while the procedure and
        ' debtor come from GARTAROState.
        Dim args As New GALRIRIX.GARTARO.Data.RegistryTotalsArgs(Global.CreditorClaims.GartaroState.Manager_ID, GARTAROState.ProcedureID, GARTAROState.DebtorID)
        args.RegistryOff = True
        args.InitAdvancedQueue(False, False, False, False)
        ' Each call replaces DataQueues with a new array rather than merging into the old one.
        DataQueues = GALRIRIX.GARTARO.Data.RegistryFacade.GetQueueTable(args, Date.MaxValue, False, GARTAROState.DebtorID, False).ToArray
    End Sub

#End Region

#Region " Overrides "

    ''' <summary>
    ''' Получение имени колонки в датасете
    ''' </summary>
    Public Overrides ReadOnly Property IndexColumnName() As String
        Get
            ' Rows in the grid are identified by this column of the CreditorRegistry table.
            Return "registry_id"
        End Get
    End Property

    ''' <summary>
    ''' Указывает на необходимость создания простого фильтра.
    ''' </summary>
    Public Overrides ReadOnly Property IsCreateFilter() As Boolean
        Get
            Return False
        End Get
    End Property


    Public Overrides ReadOnly Property FilterSpec() As GALRIRIX.Filters.Interface.FilterItemsSpecs
        Get
            Return GALRIRIX.GARTARO.Data.FO.RegistryFO.FieldSpecs
        End Get
    End Property

    Public Overrides ReadOnly Property PredefinedFilters As System.Collections.IList
        Get
            ' Builder debtors get their own list, and BlocksFilters splits whichever list is
            ' returned here.
            If GARTAROState.IsBuilderDeptor Then
                Return GALRIRIX.GARTARO.Data.FO.RegistryCreditorFO.Instance.PredefinedFiltersBuilder
            Else
                Return GALRIRIX.GARTARO.Data.FO.RegistryCreditorFO.Instance.PredefinedFilters
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property SecondPredefinedFilters As System.Collections.IList
        Get
            ' The same list is used for both debtor kinds, and the chosen item reaches the query
            ' through GetFilter in DataSource.
            Return GALRIRIX.GARTARO.Data.FO.RegistryCreditorFO.Instance.SecondPredefinedFilters
        End Get
    End Property

    Public Overrides ReadOnly Property BlocksFilters As System.Collections.Generic.List(Of List(Of GALRIRIX.GARTARO.UI.FilterSimple))
        Get
            ' The split point depends on the debtor kind. A builder list of 20 filters becomes
            ' blocks of 13 and 7; a non-builder list becomes 9 and the rest.
            Dim indx As Integer = If(GARTAROState.IsBuilderDeptor, 13, 9)
            Dim otherThree As List(Of List(Of GALRIRIX.GARTARO.UI.FilterSimple)) = New List(Of List(Of GALRIRIX.GARTARO.UI.FilterSimple))()

            ' The whole list is first tested only to see whether BlockFilters returns Nothing; in
            ' that case neither split block is added. The variable is then reused for the creator
            ' filters, so the result holds zero to three blocks.
            Dim builder As List(Of GALRIRIX.GARTARO.UI.FilterSimple) = BlockFilters(PredefinedFilters)
            If Not builder Is Nothing Then
                otherThree.Add(BlockFilters(PredefinedFilters.Cast(Of GALRIRIX.Filters.Interface.NamedCustomDBFilter)().Take(indx).ToList()))
                otherThree.Add(BlockFilters(PredefinedFilters.Cast(Of GALRIRIX.Filters.Interface.NamedCustomDBFilter)().Skip(indx).ToList()))
            End If
            builder = BlockFilters(CreatorFilters())
            If Not builder Is Nothing Then
                otherThree.Add(builder)
            End If
            Return otherThree
        End Get
    End Property


    Public Overrides ReadOnly Property GARTAROFilterType As GALRIRIX.GARTARO.Data.BO.GARTAROFilterTypes
        Get
            ' Returns the same type whatever the debtor kind, unlike PredefinedFilters and
            ' BlocksFilters.
            Return GALRIRIX.GARTARO.Data.BO.GARTAROFilterTypes.RegistryCreditor
        End Get
    End Property
#End Region

End Class
End Namespace
