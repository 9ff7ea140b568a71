' Shows the current creditor registry claims in a grid grouped by registry queue, with totals of
' claimed, paid and unpaid sums for each queue and for the whole list. RegistryClaimCurViewState
' loads the claim rows through CreditorClaimBO.GetListCurrent, using the queue taken from the
' current filter, and keeps the loaded table in DataCache. The view reads that cache to build the
' bottom totals panel and the group header titles. Claims dated after today are kept out of the
' totals and counted as scheduled instead, and their rows are drawn gray and italic. InitView
' wires the grid events and hands the state to the controller, LoadInterface sets cell viewers and
' then computes totals, and RegistryMenuNames holds the command name strings.
Namespace CreditorClaims
Partial Public Class RegistryClaimCurView
    Inherits SummaryPanel
#Region " Const "
    Public Const GridNameText As String = "RegistryClaimCur grid"

    ''' <summary>
    ''' The array order is the default column order. Each field name must match a CreditorClaim
    ''' column, because LoadInterface looks columns up by these names and DefaultGroupColumn returns
    ''' "_queueString".
    ''' </summary>
    Private Shared m_defaultColumns As GALRIRIX.Common.UI.Grids.ColumnInfo() = New GALRIRIX.Common.UI.Grids.ColumnInfo() { _
        New GALRIRIX.Common.UI.Grids.ColumnInfo("number_line", "№", 40, True, True, GALRIRIX.Common.UI.Grids.GridColumnTypes.Text), _
        New GALRIRIX.Common.UI.Grids.ColumnInfo("_name", "Кредитор", 200, True, True), _
        New GALRIRIX.Common.UI.Grids.ColumnInfo("commitment", "Назначение", 200, True, True), _
        New GALRIRIX.Common.UI.Grids.ColumnInfo("claim_sum", "Размер, руб.", 150, True, True, GALRIRIX.Common.UI.Grids.GridColumnTypes.Money), _
        New GALRIRIX.Common.UI.Grids.ColumnInfo("_sum_paid", "Погашено, руб.", 100, True, False, GALRIRIX.Common.UI.Grids.GridColumnTypes.Money), _
        New GALRIRIX.Common.UI.Grids.ColumnInfo("_paid_percent", "Погашено, %", 60, True, False, GALRIRIX.Common.UI.Grids.GridColumnTypes.Money), _
        New GALRIRIX.Common.UI.Grids.ColumnInfo("claim_date", "Дата возникновения", 120, True, True, GALRIRIX.Common.UI.Grids.GridColumnTypes.Date), _
        New GALRIRIX.Common.UI.Grids.ColumnInfo("info_about_account_transaction", "*", 30, True, True, GALRIRIX.Common.UI.Grids.GridColumnTypes.Text), _
        New GALRIRIX.Common.UI.Grids.ColumnInfo("_queueString", "Очередь реестра", 200, True, False), _
        New GALRIRIX.Common.UI.Grids.ColumnInfo("_last_payment_date", "Дата последнего погашения", 120, True, True, GALRIRIX.Common.UI.Grids.GridColumnTypes.Date), _
        New GALRIRIX.Common.UI.Grids.ColumnInfo("_sum_rest", "Не погашено, руб.", 90, True, False, GALRIRIX.Common.UI.Grids.GridColumnTypes.Money), _
        New GALRIRIX.Common.UI.Grids.ColumnInfo("_rest_percent", "Не погашено, %", 110, True, False, GALRIRIX.Common.UI.Grids.GridColumnTypes.Money), _
        New GALRIRIX.Common.UI.Grids.ColumnInfo("claim", "Основание", 150, True, True)}

    ''' <summary>
    ''' Only one predefined grouping entry is offered.
    ''' </summary>
    Private Shared m_defaultGroups As GALRIRIX.Common.UI.Grids.GroupingInfo() = New GALRIRIX.Common.UI.Grids.GroupingInfo() { _
        New GALRIRIX.Common.UI.Grids.GroupingInfo("Одним списком", "WithoutGroupingSettings")}
#End Region
#Region " Constructor "
    Public Sub New()
    End Sub
#End Region

#Region " Overrides "

    Public Overrides Function GetActualType() As System.Type
        Return GetType(RegistryClaimCurView)
    End Function
    ''' <summary>
    ''' Builds the bottom totals from the cached claim table. For example, a past claim of 1000 with
    ''' 250 paid and a claim of 500 dated tomorrow give totalValue 1000, paid 250 (25%), unpaid 750
    ''' (75%) and scheduled 500. When every claim is future-dated, all sums except scheduled stay 0,
    ''' and both guards leave the percentages at 0 without dividing.
    ''' </summary>
    Public Sub UpdateTotals()
        Dim currentItems As GALRIRIX.GARTARO.Data.CreditorRegistryDS.CreditorClaimDataTable
        ' DataCache stays Nothing until DataSource has been read once. The fallback reads
        ' DataSource, which runs a new query and also fills DataCache.
        If (Not (Me.GetRegistryClaimCurViewState.DataCache) Is Nothing) Then
            currentItems = Me.GetRegistryClaimCurViewState.DataCache
        Else
            currentItems = CType(Me.GetRegistryClaimCurViewState.DataSource, GALRIRIX.GARTARO.Data.CreditorRegistryDS.CreditorClaimDataTable)
        End If

        Dim currentDate As Date = Date.Today()
        Dim totalValue, totalMoneyAY, totalMoneyShedule, Percent, NotPercent, NotYetResultMoney As Decimal
        For Each creditorClaimRow As GALRIRIX.GARTARO.Data.CreditorRegistryDS.CreditorClaimRow In currentItems
            ' A claim with no date counts as current, not scheduled.
            If (creditorClaimRow.Isclaim_dateNull() OrElse creditorClaimRow.claim_date <= currentDate) Then
                totalValue += creditorClaimRow.claim_sum
                totalMoneyAY = totalMoneyAY + creditorClaimRow._sum_paid
            Else
                totalMoneyShedule = totalMoneyShedule + creditorClaimRow.claim_sum
            End If
        Next
        ' The check is on the paid sum, so a zero paid amount gives 0% without dividing by
        ' totalValue.
        If totalMoneyAY = 0 Then Percent = 0 Else Percent = totalMoneyAY / totalValue * 100
        NotYetResultMoney = totalValue - totalMoneyAY
        If NotYetResultMoney = 0 Then NotPercent = 0 Else NotPercent = NotYetResultMoney / totalValue * 100
        BuildTotalsSummary(Me.pnlBodyBottom, totalValue, totalMoneyAY, Percent, NotYetResultMoney, NotPercent, totalMoneyShedule, GALRIRIX.GARTARO.Common.ViewUtils.GetCopyAllGroupText(Me.ContentViewGrid.Grid.Groups))
    End Sub

    ''' <summary>
    ''' The getter ignores the stored value and returns the shared
    ''' RegistryClaimCurControllerInstance. The setter only passes the value to the base class.
    ''' </summary>
    Public Overrides Property Controller() As GALRIRIX.Common.UI.Base.IController
        Get
            Return CreditorClaimController.RegistryClaimCurControllerInstance
        End Get
        Set(value As GALRIRIX.Common.UI.Base.IController)
            MyBase.Controller = value
        End Set
    End Property

    ''' <summary>
    ''' Получение нового состояния
    ''' </summary>
    Protected Overrides ReadOnly Property CurrentState() As GridViewState
        Get
            ' Each read creates a new state object bound to this view.
            Return New RegistryClaimCurViewState(Me)
        End Get
    End Property

    Public Overrides ReadOnly Property ContentViewState() As GridViewState
        Get
            ' CType throws InvalidCastException if State holds a state of another type.
            Return CType(Me.State, RegistryClaimCurViewState)
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultColumns As System.Collections.IList
        Get
            Return m_defaultColumns
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultGroupColumn As String
        Get
            ' Groups are keyed by the queue string. Grid_AddGroupCreditor relies on this, because
            ' it matches the new group's title against _queueString.
            Return "_queueString"
        End Get
    End Property

    Public Overrides ReadOnly Property GridName As String
        Get
            Return GridNameText
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultGroups As System.Collections.IList
        Get
            Return m_defaultGroups
        End Get
    End Property

#End Region

#Region " Privates "
    Private ReadOnly Property GetRegistryClaimCurViewState As RegistryClaimCurViewState
        Get
            Return CType(Me.State, RegistryClaimCurViewState)
        End Get
    End Property

    ''' <summary>
    ''' Grid events are subscribed here so that queue ordering, row colouring and group titles apply
    ''' to rows the grid adds later.
    ''' </summary>
    Protected Overrides Sub InitView()
        MyBase.InitView()
        AddHandler Me.ContentViewGrid.Grid.GroupingUpdated, AddressOf Me.Grid_GroupingUpdated
        AddHandler Me.ContentViewGrid.Grid.AddingDataRow, AddressOf Me.Grid_AddingDataRow
        AddHandler Me.ContentViewGrid.Grid.GroupAdded, AddressOf Me.Grid_AddGroupCreditor
        ' The cast requires the controller to be a CreditorClaimController. The controller then
        ' works with this view's state through ClaimList.
        CType(Me.Controller, CreditorClaimController).ClaimList = Me.GetRegistryClaimCurViewState
    End Sub

    ''' <summary>
    ''' The base load runs first so that the grid columns and the data exist before the viewers are
    ''' set and the totals are computed.
    ''' </summary>
    Public Overrides Sub LoadInterface(ByVal refresh_data As Boolean)
        MyBase.LoadInterface(refresh_data)
        SuspendLayout()
        ' These four columns are looked up without a Nothing check, so they must be present in the
        ' grid. _sum_rest and _rest_percent are checked first.
        CType(Me.ContentViewGrid.Grid.Columns("_name"), Xceed.Grid.Column).CellViewer = New ArchiveStatusImageViewer()
        CType(Me.ContentViewGrid.Grid.Columns("claim_sum"), Xceed.Grid.Column).CellViewer = New CenteredTextViewer()
        CType(Me.ContentViewGrid.Grid.Columns("_sum_paid"), Xceed.Grid.Column).CellViewer = New CenteredTextViewer()
        CType(Me.ContentViewGrid.Grid.Columns("_paid_percent"), Xceed.Grid.Column).CellViewer = New CenteredTextViewer()
        Dim sumRestColumn = CType(Me.ContentViewGrid.Grid.Columns("_sum_rest"), Xceed.Grid.Column)
        If sumRestColumn IsNot Nothing Then sumRestColumn.CellViewer = New CenteredTextViewer()
        Dim percentRestColumn = CType(Me.ContentViewGrid.Grid.Columns("_rest_percent"), Xceed.Grid.Column)
        If percentRestColumn IsNot Nothing Then percentRestColumn.CellViewer = New CenteredTextViewer()
        ' Totals are recomputed on every load, including a refresh, so the bottom panel matches
        ' the rows just loaded.
        UpdateTotals()
        ResumeLayout()
    End Sub

    Private Sub Grid_GroupingUpdated(ByVal sender As Object, ByVal e As EventArgs)
        ' The comparer is set again after every grouping change, so the queue groups keep the
        ' order given by CreditorQueueComparer.
        ContentViewGrid.Grid.Columns(DefaultGroupColumn).DataComparer = New SummaryPanel.CreditorQueueComparer()
    End Sub

    Private Sub SetRowStyleRegistryClaimCur(ByVal grdrowClaim As Xceed.Grid.DataRow)
        ' A DBNull date is tested first, so CDate is applied only to a real value. An undated
        ' claim gets the regular font.
        If (Not IsDBNull(CType(grdrowClaim, Xceed.Grid.CellRow).Cells("claim_date").Value) AndAlso CDate(CType(grdrowClaim, Xceed.Grid.CellRow).Cells("claim_date").Value) > Date.Today()) Then
            grdrowClaim.Font = New Font("Segoe UI", 12, FontStyle.Italic)
        Else
            grdrowClaim.Font = New Font("Segoe UI", 12, FontStyle.Regular)
        End If
    End Sub

    Private Sub Grid_AddingDataRow(ByVal sender As Object, ByVal e As Xceed.Grid.AddingDataRowEventArgs)
        ' The claim is the row the grid row is bound to, whatever the grid's sorting or grouping.
        Dim claimRow As GALRIRIX.GARTARO.Data.CreditorRegistryDS.CreditorClaimRow = CType(CType(e.DataRow.SourceObject, DataRowView).Row, GALRIRIX.GARTARO.Data.CreditorRegistryDS.CreditorClaimRow)
        ''Красим строку в серый цвет, если дата требования больше текущей
        If Not claimRow.Isclaim_dateNull AndAlso claimRow.claim_date > Date.Today() Then
            ' Future-dated claims are gray whatever their include flag is.
            e.DataRow.ForeColor = ColorPalette.MidGray
        Else
            ' Current claims are black only when include is true. Excluded ones are gray like
            ' scheduled claims.
            e.DataRow.ForeColor = CType(IIf(claimRow.include, Color.Black, ColorPalette.MidGray), Color)
        End If
        SetRowStyleRegistryClaimCur(e.DataRow)
    End Sub

    ''' <summary>
    ''' Records each group's collapsed flag in GroupStates, keyed by the header title. Existing keys
    ''' are overwritten and new ones are added, so there are no duplicate-key errors. After
    ''' Grid_AddGroupCreditor has run, the title holds the formatted totals, so the key changes
    ''' whenever those sums change.
    ''' </summary>
    Private Sub SaveCurrentCollapsedState(ByVal sender As Object, ByVal e As EventArgs)
        For Each group As Xceed.Grid.GroupBase In Me.ContentViewGrid.Grid.Groups
            If (GroupStates.ContainsKey(CType(group.HeaderRows(0), GALRIRIX.GARTARO.UIBase.CustomGroupManagerRow).Title)) Then
                GroupStates(CType(group.HeaderRows(0), GALRIRIX.GARTARO.UIBase.CustomGroupManagerRow).Title) = group.Collapsed
            Else
                GroupStates.Add(CType(group.HeaderRows(0), GALRIRIX.GARTARO.UIBase.CustomGroupManagerRow).Title, group.Collapsed)
            End If
        Next
    End Sub

    ''' <summary>
    ''' When the event fires, e.Group.Title still holds the raw queue string, which is used to find
    ''' that queue's claims in DataCache. The title is then replaced with a summary line. A group
    ''' with no matching claims keeps its raw title and gets no handler. The totals rule is the same
    ''' as in UpdateTotals, limited to one queue.
    ''' </summary>
    Private Sub Grid_AddGroupCreditor(ByVal sender As Object, ByVal e As Xceed.Grid.GroupAddedEventArgs)
        Dim creditorClaimRow As IEnumerable(Of GALRIRIX.GARTARO.Data.CreditorRegistryDS.CreditorClaimRow) = GetCreditorClaimsFiltered(e.Group.Title)
        If (creditorClaimRow.Any()) Then
            Dim r As GALRIRIX.GARTARO.Data.CreditorRegistryDS.CreditorClaimRow = creditorClaimRow.First()
            ' The display name comes from the first claim's _queue and _part, in the nominative
            ' case. This assumes every claim in the group shares the same queue and part.
            Dim queueString As String = GALRIRIX.GARTARO.Common.StringUtils.RegistryQueueName(r._queue, r._part, False, GALRIRIX.GARTARO.Common.Padezh.Nominative)
            Dim currentDate As Date = Date.Today()
            Dim totalValue, totalMoneyAY, totalMoneyShedule, Percent, NotPercent, NotYetResultMoney As Decimal
            For Each claim As GALRIRIX.GARTARO.Data.CreditorRegistryDS.CreditorClaimRow In creditorClaimRow
                If (claim.Isclaim_dateNull() OrElse claim.claim_date <= currentDate) Then
                    totalValue += claim.claim_sum
                    totalMoneyAY = totalMoneyAY + claim._sum_paid
                Else
                    totalMoneyShedule = totalMoneyShedule + claim.claim_sum
                End If
            Next
            If totalMoneyAY = 0 Then Percent = 0 Else Percent = totalMoneyAY / totalValue * 100
            NotYetResultMoney = totalValue - totalMoneyAY
            If NotYetResultMoney = 0 Then NotPercent = 0 Else NotPercent = NotYetResultMoney / totalValue * 100
            ' The sums use the "n" format of the current culture. For example, a queue with 1000
            ' claimed and 250 paid shows totals of 1000, paid 250 (25%) and unpaid 750 (75%).
            e.Group.Title = String.Format("{0} - итого: {1} руб., погашено {2} руб. ({3}), не погашено {4} руб. ({5}) ", queueString, totalValue.ToString("n"), totalMoneyAY.ToString("n"), GALRIRIX.GARTARO.Common.StringUtils.GetPercentString(Percent), NotYetResultMoney.ToString("n"), GALRIRIX.GARTARO.Common.StringUtils.GetPercentString(NotPercent))
            Dim groupHeader As GALRIRIX.GARTARO.UIBase.CustomGroupManagerRow = CType(e.Group.HeaderRows(0), GALRIRIX.GARTARO.UIBase.CustomGroupManagerRow)
            ' The handler is added each time a group is created. Collapsing or expanding a group
            ' then records its state in GroupStates.
            AddHandler groupHeader.ParentGroup.CollapsedChanged, AddressOf Me.SaveCurrentCollapsedState
            ' The gray note appears only when the queue has future-dated claims. Otherwise it is
            ' empty.
            groupHeader.TitleNote = If(totalMoneyShedule > 0, String.Format("+ {0} руб. запланировано", totalMoneyShedule.ToString("n")), String.Empty)
            groupHeader.TitleNoteForeColor = Color.Gray
        End If
    End Sub

    Private Function GetCreditorClaimsFiltered(ByVal filterString As String) As IEnumerable(Of GALRIRIX.GARTARO.Data.CreditorRegistryDS.CreditorClaimRow)
        ' Where is lazy, so each Any, First and For Each call scans DataCache again. DataCache
        ' must already be filled, or this call fails.
        Return GetRegistryClaimCurViewState.DataCache.Where(Function(t) t._queueString = filterString)
    End Function
#End Region

End Class

''' <summary>
''' Grid state for the view. Its DataSource getter reloads the claims on each read and keeps a copy
''' in DataCache for the view's totals and group titles.
''' </summary>
Public Class RegistryClaimCurViewState
    Inherits GridViewState

#Region " Constructors "
    Public Sub New(ByVal view As GALRIRIX.Common.UI.Base.IView)
        MyBase.New(view)
    End Sub

#End Region

#Region " Privates "

    ''' <summary>
    ''' Получение и хранение DataSource представления
    ''' </summary>
    Private m_dtsCreditorRegistry As GALRIRIX.GARTARO.Data.CreditorRegistryDS.CreditorClaimDataTable
    ''' <summary>
    ''' Set only by the DataSource getter in this code. It holds the last loaded claim table until
    ''' the next load.
    ''' </summary>
    Public Property DataCache() As GALRIRIX.GARTARO.Data.CreditorRegistryDS.CreditorClaimDataTable
        Get
            Return m_dtsCreditorRegistry
        End Get
        Set(value As GALRIRIX.GARTARO.Data.CreditorRegistryDS.CreditorClaimDataTable)
            m_dtsCreditorRegistry = value
        End Set
    End Property
#End Region

#Region " Overrides "
    ''' <summary>
    ''' Получение и хранение DataSource представления
    ''' </summary>
    Public Overrides ReadOnly Property DataSource() As DataTable
        Get
            ' Every read queries the data again and replaces DataCache.
            Dim DSR As New GALRIRIX.GARTARO.Data.CreditorRegistryDS
            Dim queueIndex As Byte = 0
            ' Only the first entry of CurrentFilter is turned into parameters.
            Dim filters = New CustomFilterParams(Me.CurrentFilter.First, " WHERE ")
            For Each param As System.Data.IDbDataParameter In filters.FilterParams
                If param.ParameterName.Contains("filter_queue") Then
                    ' The queue number comes from any parameter whose name contains
                    ' "filter_queue", with "%" signs removed, so "%3%" gives 3. If several match,
                    ' the last one wins. If none match, the index stays 0. CByte throws on text
                    ' that is not a number from 0 to 255.
                    queueIndex = CByte(param.Value.ToString.Replace("%", ""))
                End If
            Next
            ' The rows are loaded into the new CreditorRegistryDS for the current ManProcId and
            ' the chosen queue index.
            GALRIRIX.GARTARO.Data.BO.CreditorClaimBO.GetListCurrent(Me.GARTAROState.ManProcId, DSR, queueIndex, True, True)
            DataCache = DSR.CreditorClaim
            Return DSR.CreditorClaim
        End Get
    End Property

    ''' <summary>
    ''' Получение имени колонки с id
    ''' </summary>
    Public Overrides ReadOnly Property IndexColumnName() As String
        Get
            ' claim_id identifies each grid row.
            Return "claim_id"
        End Get
    End Property

    Public Overrides ReadOnly Property FilterSpec As GALRIRIX.Filters.Interface.FilterItemsSpecs
        Get
            Return GALRIRIX.GARTARO.Data.FO.RegistryCurFO.FieldSpecs
        End Get
    End Property

    Public Overrides ReadOnly Property PredefinedFilters As System.Collections.IList
        Get
            ' Debtors flagged as physical get their own set of predefined filters. All other
            ' debtors get the general set.
            If GARTAROState.IsPhysicalDeptor Then
                Return GALRIRIX.GARTARO.Data.FO.RegistryCurFO.Instance.PredefinedFiltersPhysical
            Else
                Return GALRIRIX.GARTARO.Data.FO.RegistryCurFO.Instance.PredefinedFilters
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property GARTAROFilterType() As GALRIRIX.GARTARO.Data.BO.GARTAROFilterTypes
        Get
            Return GALRIRIX.GARTARO.Data.BO.GARTAROFilterTypes.FilterRegistryCurent
        End Get
    End Property

    ''' <summary>
    ''' Можно ли создать предустановленный фильтр
    ''' </summary>
    Public Overrides ReadOnly Property IsCreateFilter() As Boolean
        Get
            ' Users cannot create predefined filters for this view.
            Return False
        End Get
    End Property
#End Region

End Class

#Region " Constances "

''' <summary>
''' Command identifiers for the registry menus. The string values, not the constant names, are what
''' must match the command handlers, so changing a value renames the command.
''' </summary>
Public NotInheritable Class RegistryMenuNames
    Public Const CreditorPropsCommand As String = "CreditorProps"
    Public Const CreditorCardCommand As String = "CreditorCard"
    Public Const DeleteCreditorCommand As String = "DelCreditor"
    Public Const PrintRegistryCommand As String = "PrintRegistryCurrent"
    Public Const DistributeMoneyCommand As String = "DistrributeMoney"
    Public Const ClaimPropsCommand As String = "ClaimProps"
    Public Const DeleteClaimCommand As String = "DelClaim"
    Public Const MoveClaimToOtherQueueCommand As String = "MoveClaimToOtherQueueMenu"
    Public Const MoveClaimToFirstQueueCommand As String = "MoveClaimToFirstQueue"
    Public Const MoveClaimToSecondQueueCommand As String = "MoveClaimToSecondQueue"
    Public Const MoveClaimToThirdQueueCommand As String = "MoveClaimToThirdQueue"
    Public Const MoveClaimToFourthQueueCommand As String = "MoveClaimToFourthQueue"
    Public Const MoveClaimToFifthQueueCommand As String = "MoveClaimToFifthQueue"
    Public Const NewClaimMenuCommand As String = "NewClaimMenu"
    Public Const NewClaimCommand1 As String = "NewClaim1"
    Public Const NewClaimCommand2 As String = "NewClaim2"
    Public Const NewClaimCommand3 As String = "NewClaim3"
    Public Const NewClaimCommand4 As String = "NewClaim4"
    Public Const NewClaimCommand5 As String = "NewClaim5"
    Public Const MassRepaymentCommand As String = "MassRepaymentClaims"
    ''' <summary>
    ''' Five distribute-claim command names. The array is a shared field, so every user of the class
    ''' sees the same instance.
    ''' </summary>
    Public Shared DistributeClaimNames As String() = New String() {"DistibuteClaim11", _
                                                                   "DistibuteClaim12", _
                                                                   "DistibuteClaim13", _
                                                                   "DistibuteClaim14", _
                                                                   "DistibuteClaim15"}
End Class

#End Region
End Namespace
