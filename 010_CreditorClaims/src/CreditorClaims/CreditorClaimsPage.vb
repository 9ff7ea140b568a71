' Builds the creditor-claim grid. The DataSource getter splits the current filter into SQL text
' plus separate queue and part numbers, then loads the registry queue list into DataQueues. It
' fetches claims through CreditorClaimBO.GetFilteredList and checks each claim's queue and part
' against that list. The returned table is also kept in DataCache, and IsBuilder is refreshed from
' the debtor. RegistryQueueBase holds the queue array, which only subclasses may replace, and the
' other overrides supply the key column, filter specs and predefined filter lists that
' BlocksFilters splits into display blocks.
Imports GALRIRIX.GARTARO.Data.FO
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.UI
Imports GALRIRIX.Filters.Interface
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Common.CS

Namespace CreditorClaims
Public Class RegistryQueueBase
    Inherits GridViewState
    ''' <summary>
    ''' In CreditorClaimsPage this array is reloaded by FillDataQueues on every DataSource read, and
    ''' UpdatePartList relies on it being loaded before the claims are checked.
    ''' </summary>
    Private _dataQueues() As [QueueItem]

    Public Sub New(ByVal view As GALRIRIX.Common.UI.Base.IView)
        MyBase.New(view)
    End Sub

    Public Property DataQueues() As QueueItem()
        Get
            Return _dataQueues
        End Get
        Protected Set(ByVal value As [QueueItem]())
            _dataQueues = value
        End Set
    End Property
End Class

''' <summary>
''' Список требований кредиторов
''' </summary>
Public Class CreditorClaimsPage
    Inherits RegistryQueueBase
    Private _dataCache As GALRIRIX.GARTARO.Data.CreditorRegistryDS.CreditorClaimDataTable

    Public Sub New(ByVal view As GALRIRIX.Common.UI.Base.IView)
        MyBase.New(view)
    End Sub

    Public Property DataCache() As GALRIRIX.GARTARO.Data.CreditorRegistryDS.CreditorClaimDataTable
        Get
            Return _dataCache
        End Get
        Set(ByVal value As GALRIRIX.GARTARO.Data.CreditorRegistryDS.CreditorClaimDataTable)
            _dataCache = value
        End Set
    End Property

    Public Property IsBuilder As Boolean

    Public Overrides ReadOnly Property DataSource As System.Data.DataTable
        Get
            CheckFirstLoading()

            Dim ds As New CreditorRegistryDS
            ' Both stay 0 when the filter carries no queue or part parameter, and both are also
            ' reset to 0 by the fallback below.
            Dim fQueue As Byte = 0
            Dim fPart As Byte = 0

            Dim f As New CustomFilterParams(Me.CurrentFilter.First, Me.CurrentFilter.Second, " WHERE ")
            ' The queue and part conditions are cut out of the WHERE text because their values go
            ' to GetFilteredList as separate arguments. Each is left as TRUE, so the parentheses and ANDs
            ' around it stay valid SQL.
            f.FilterWhere = System.Text.RegularExpressions.Regex.Replace(f.FilterWhere, "Registry.filter_queue = @\w+", "TRUE")
            f.FilterWhere = System.Text.RegularExpressions.Regex.Replace(f.FilterWhere, "Registry.filter_part = @\w+", "TRUE")

            ' Every parameter except the queue and part ones is kept, so the rewritten WHERE text
            ' and its parameter list stay in step. Queue and part values may carry '%' wildcards,
            ' which are removed before CByte; a non-numeric value or one outside 0 to 255 throws.
            Dim pl As New ArrayList
            For Each p As IDbDataParameter In f.FilterParams
                If p.ParameterName.Contains("filter_queue") Then
                    fQueue = CByte(p.Value.ToString().Replace("%", ""))
                ElseIf p.ParameterName.Contains("filter_part") Then
                    fPart = CByte(p.Value.ToString().Replace("%", ""))
                Else
                    pl.Add(p)
                End If
            Next
            f.FilterParams = pl
            ' Queue 10 on a non-builder debtor, or queue 3 on a builder debtor with a filter whose
            ' name contains "Третья", falls back to no queue or part, and CurrentFilter.First is
            ' replaced by AllFilter as well.
            If (fQueue = 10 AndAlso GARTAROState.IsBuilderDeptor = False) _
                    Or (GARTAROState.IsBuilderDeptor AndAlso fQueue = 3 AndAlso CurrentFilter.Name.Contains("Третья")) Then
                fQueue = 0
                fPart = 0
                Me.CurrentFilter.First = GALRIRIX.GARTARO.Data.FO.RegistryClaimFO.Instance.AllFilter
            End If

            ' This must run before UpdatePartList, which looks up every claim's queue and part in
            ' DataQueues.
            FillDataQueues()

            Dim bFilterNoArchiv As Boolean = False
            ' The flag is True when there is no second filter or when the second filter is not the
            ' no-archive filter.
            If Me.CurrentFilter.Second Is Nothing OrElse Not GALRIRIX.GARTARO.Data.FO.RegistryClaimFO.IsNoArchiveFilter(Me.CurrentFilter.Second) Then bFilterNoArchiv = True

            GALRIRIX.GARTARO.Data.BO.CreditorClaimBO.GetFilteredList(GARTAROState.ManProcId, ds, fQueue, fPart, IsVisibleColumnPaid, _
                                                     False, bFilterNoArchiv, f)

            ' This throws if a claim row refers to a queue or part absent from DataQueues, because
            ' First finds no match.
            UpdatePartList(ds.CreditorClaim)
            DataCache = ds.CreditorClaim
            ' IsBuilder keeps its previous value when there is no state or the debtor ID is empty.
            If (Not GARTAROState Is Nothing) AndAlso GARTAROState.DebtorID <> Guid.Empty Then
                Dim builder As Boolean = BO.DeptorBO.IsBuilder(GARTAROState.DebtorID, Nothing)
                IsBuilder = builder
            End If
            Return ds.CreditorClaim
        End Get
    End Property

    ''' <summary>
    ''' Returns True when any of the paid sum, paid percent, rest sum or rest percent columns is
    ''' visible. Returns False when there are no grid settings or no columns. DataSource passes the
    ''' result to GetFilteredList.
    ''' </summary>
    Public ReadOnly Property IsVisibleColumnPaid() As Boolean
        Get
            If (Not CurrentGridSettings Is Nothing) AndAlso Not CurrentGridSettings.Columns Is Nothing Then
                Dim col As USettings.ColumnSettings = CurrentGridSettings.Columns.Cast(Of USettings.ColumnSettings).FirstOrDefault(Function(c) c.Name = "_sum_paid")
                Dim colPaid As USettings.ColumnSettings = CurrentGridSettings.Columns.Cast(Of USettings.ColumnSettings).FirstOrDefault(Function(c) c.Name = "_paid_percent")
                Dim colRest As USettings.ColumnSettings = CurrentGridSettings.Columns.Cast(Of USettings.ColumnSettings).FirstOrDefault(Function(c) c.Name = "_sum_rest")
                Dim colRestPercent As USettings.ColumnSettings = CurrentGridSettings.Columns.Cast(Of USettings.ColumnSettings).FirstOrDefault(Function(c) c.Name = "_rest_percent")
                Return (Not col Is Nothing AndAlso col.Visible) OrElse (Not colPaid Is Nothing AndAlso colPaid.Visible) _
                        OrElse (Not colRest Is Nothing AndAlso colRest.Visible) OrElse (Not colRestPercent Is Nothing AndAlso colRestPercent.Visible)
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Rows from queues 41 to 44 are mapped onto parts of queue 4. Any other row is looked up by
    ''' its own queue and part number.
    ''' </summary>
    Private Sub UpdatePartList(ByVal claims As GALRIRIX.GARTARO.Data.CreditorRegistryDS.CreditorClaimDataTable)
        For Each dr As CreditorRegistryDS.CreditorClaimRow In claims
            Dim fqueue As Integer = dr._queue
            Dim fpart As Integer = dr._part
            If fqueue >= 41 AndAlso fqueue <= 44 Then
                UpdatePartList(fqueue, fpart)
            Else
                Dim q As QueueItem = DataQueues.First(Function(item) item.Number = fqueue)
                Dim p As PartItem = q.Parts.First(Function(item) item.Number = fpart)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Maps a queue type to a part of queue 4: 41 gives part 11 and 42 gives part 21. 43 gives 30
    ''' plus the part number, so part 2 gives 32, and anything else gives 40 plus the part number,
    ''' so part 3 gives 43. First throws when queue 4 or the computed part is absent.
    ''' </summary>
    Private Function UpdatePartList(ByVal queueType As Integer, ByVal partNumber As Integer) As PartItem
        Dim idType As Integer = queueType
        Dim idAction As Integer = partNumber
        Dim p As PartItem
        Select Case idType
            Case 41
                p = DataQueues.First(Function(item) item.Number = 4).Parts.First(Function(item) item.Number = 11)
            Case 42
                p = DataQueues.First(Function(item) item.Number = 4).Parts.First(Function(item) item.Number = 21)
            Case 43
                p = DataQueues.First(Function(item) item.Number = 4).Parts.First(Function(item) item.Number = 30 + idAction)
            Case Else
                p = DataQueues.First(Function(item) item.Number = 4).Parts.First(Function(item) item.Number = 40 + idAction)
        End Select

        Return p
    End Function

    Private Sub FillDataQueues()
        ' Queue totals are requested for the manager, procedure and debtor with RegistryOff set
        ' and all four advanced-queue options false. The date passed is Date.MaxValue, so no
        ' earlier date limits the totals.
        Dim ta As New RegistryTotalsArgs(Global.CreditorClaims.GartaroState.Manager_ID, Me.GARTAROState.ProcedureID, Me.GARTAROState.DebtorID)
        ta.RegistryOff = True
        ta.InitAdvancedQueue(False, False, False, False)

        Me.DataQueues = RegistryFacade.GetQueueTable(ta, Date.MaxValue, False, Me.GARTAROState.DebtorID, False).ToArray
    End Sub

    Public Overrides ReadOnly Property IndexColumnName() As String
        Get
            Return "claim_id"
        End Get
    End Property

    Public Overrides ReadOnly Property FilterSpec As FilterItemsSpecs
        Get
            Return RegistryFO.FieldSpecs
        End Get
    End Property

    Public Overrides ReadOnly Property PredefinedFilters() As System.Collections.IList
        Get
            ' Builder debtors get their own predefined list, which BlocksFilters splits after 13
            ' entries instead of 9.
            If GARTAROState.IsBuilderDeptor Then Return RegistryClaimFO.Instance.PredefinedFiltersBuilder
            Return RegistryClaimFO.Instance.PredefinedFilters
        End Get
    End Property
    Public Overrides ReadOnly Property SecondPredefinedFilters() As System.Collections.IList
        Get
            Return RegistryClaimFO.Instance.SecondPredefinedFilters
        End Get
    End Property

    Public Overrides ReadOnly Property IsCreateFilter As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property BlocksFilters() As System.Collections.Generic.List(Of System.Collections.Generic.List(Of GALRIRIX.GARTARO.UI.FilterSimple))
        Get
            ' Predefined filters are split into a first block of 13 entries for builder debtors,
            ' or 9 otherwise, and a second block with the rest. For example, 20 filters for a
            ' non-builder give blocks of 9 and 11. The second predefined filters form a further
            ' block whenever CreatFiltersDetault returns a list.
            Dim countFirstBlock As Integer = IIf(GARTAROState.IsBuilderDeptor, 13, 9)

            Dim resList As New List(Of List(Of FilterSimple))
            Dim res As List(Of FilterSimple) = CreatFiltersDetault(PredefinedFilters)

            If Not res Is Nothing Then
                resList.Add(CreatFiltersDetault(PredefinedFilters.Cast(Of NamedCustomDBFilter).Take(countFirstBlock).ToList()))
                resList.Add(CreatFiltersDetault(PredefinedFilters.Cast(Of NamedCustomDBFilter).Skip(countFirstBlock).ToList()))
            End If

            res = CreatFiltersDetault(GetSecondPredefined())
            If Not res Is Nothing Then resList.Add(res)
            Return resList
        End Get
    End Property

    Public Overrides ReadOnly Property GARTAROFilterType As BO.GARTAROFilterTypes
        Get
            Return BO.GARTAROFilterTypes.CreditorClaimFilter
        End Get
    End Property

End Class
End Namespace
