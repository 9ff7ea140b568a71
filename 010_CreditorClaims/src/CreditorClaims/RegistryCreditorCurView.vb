' Shows the current creditor registry in a grid, with a totals panel below it. Each read of
' CurrentState creates a RegistryCreditorCurState, and the base view's State exposes its table to
' the grid. UpdateBottomTotals combines that table with the proceeding's creditor claims to fill
' the panel. Grid handlers set cell viewers, order queue groups, grey out rows by registry state
' and rewrite group titles with sums per queue. The titles and totals read LoadedRegistryTable, so
' they depend on the state's DataSource having been loaded.
Imports Xceed.Grid
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Reports
Imports GALRIRIX.GARTARO.Reports.Forms
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.Common.CS
Imports GALRIRIX.Common.UI.Grids
Imports GALRIRIX.GARTARO.UIBase.Controllers

Namespace CreditorClaims
    ''' <summary>
    ''' Текущий реестр суда
    ''' </summary>
    ''' <remarks></remarks>
    Public Class RegistryCreditorCurView
        Inherits SummaryPanel

#Region "Public constants"

        Public Const GridIdentifier As String = "RegistryCreditorCur grid"

#End Region

#Region "IViewWithObjectType, IViewWithToolBar, IViewWithAction Members"

        ''' <summary>
        ''' Возвращает тип объекта обрабатываемого видом
        ''' </summary>
        ''' <returns>Тип объекта</returns>
        ''' <remarks></remarks>
        Public Overrides Function GetActualType() As Type
            Return GetType(RegistryCreditorCurView)
        End Function

        Public Overrides Property Controller() As IController
            Get
                ' The getter returns the shared controller instance whatever the setter has stored
                ' in the base class.
                Return CreditorRegistryController.RegistryCreditorCurControllerInstance
            End Get
            Set(ByVal value As IController)
                MyBase.Controller = value
            End Set
        End Property

        ''' <summary>
        ''' Внутреннее состояние вида
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides ReadOnly Property CurrentState() As GridViewState
            Get
                ' A new state object is created on each read.
                Return New RegistryCreditorCurState(Me)
            End Get
        End Property

        ''' <summary>
        ''' ViewState, где содержится информация по текущей сессии вида
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property ContentViewState() As GridViewState
            Get
                ' The cast throws InvalidCastException if State holds any other GridViewState
                ' type.
                Return CType(Me.State, RegistryCreditorCurState)
            End Get
        End Property

        Public Sub UpdateBottomTotals()
            Dim registry As CreditorRegistryDS.CreditorRegistryDataTable
            ' The loaded table is reused when present; otherwise reading DataSource loads it,
            ' which also sets LoadedRegistryTable.
            If GetRegistryCreditorCurViewState.LoadedRegistryTable IsNot Nothing Then
                registry = GetRegistryCreditorCurViewState.LoadedRegistryTable
            Else
                registry = CType(GetRegistryCreditorCurViewState.DataSource, CreditorRegistryDS.CreditorRegistryDataTable)
            End If

            Dim claims As CreditorRegistryDS.CreditorClaimDataTable = CreditorClaimBO.GetAllByManProcId(GARTAROState.ManProcId, False).CreditorClaim
            ' Only root claims, where claim_id equals root_id, are summed.
            Dim small As IEnumerable(Of CreditorRegistryDS.CreditorClaimRow) = claims.Where(Function(x) x.claim_id = x.root_id)

            Dim claim_byRegistry As Double = 0
            Dim resActualPaidSum As Decimal

            ' For each registry row, root claims with the same contact and queue are summed. Those
            ' dated today or earlier count toward the registry total, and later-dated ones go into
            ' resActualPaidSum.
            For Each row As CreditorRegistryDS.CreditorRegistryRow In registry.Rows
                claim_byRegistry += Convert.ToDouble(small.Where(Function(x) x._contact_id = row.contact_id AndAlso
                                                    x._queue = row.queue AndAlso
                                                    x.claim_date <= Date.Today).Sum(Function(f) f.claim_sum))
                resActualPaidSum += small.Where(Function(x) x._contact_id = row.contact_id AndAlso
                                                    x._queue = row.queue AndAlso
                                                    x.claim_date > Date.Today).Sum(Function(f) f.claim_sum)
            Next

            ' The paid amount comes from the registry table's _paid_sum, not from the claims.
            Dim claim_paid As Decimal = CDec(Convert.ToDouble(registry.Sum(Function(f) f._paid_sum)))
            Dim paid_percent As Decimal
            ' Both sums must be positive before dividing. For example, 50,000 paid against 200,000
            ' in the registry gives 25%.
            If claim_paid > 0 AndAlso claim_byRegistry > 0 Then
                paid_percent = CDec(CDbl(claim_paid) / claim_byRegistry * 100)
            Else
                paid_percent = 0
            End If

            ' The remainder can be negative when paid exceeds the registry total; restPercent then
            ' stays 0.
            Dim claimSumRest As Decimal = CDec(claim_byRegistry - claim_paid)
            Dim restPercent As Decimal = 0
            If claimSumRest > 0 AndAlso claim_byRegistry > 0 Then
                restPercent = (claimSumRest / CDec(claim_byRegistry)) * 100D
            End If


            ' The panel also receives text built from the grid's current groups.
            BuildTotalsSummary(pnlBodyBottom, CDec(claim_byRegistry),
                           claim_paid, paid_percent, claimSumRest, restPercent, resActualPaidSum, GALRIRIX.GARTARO.Common.ViewUtils.GetCopyAllGroupText(ContentViewGrid.Grid.Groups))
        End Sub

#End Region

#Region "Required IShowContentView interface methods"

        ''' <summary>
        ''' Дефолтные свойства колонок
        ''' </summary>
        Public Overrides ReadOnly Property DefaultColumns As System.Collections.IList
            Get
                Return _defaultColumns
            End Get
        End Property

        Public Overrides ReadOnly Property DefaultGroupColumn As String
            Get
                ' Grouping on _queueString makes each group title a queue string, which
                ' OnGroupAdded uses to find the group's rows.
                Return "_queueString"
            End Get
        End Property

        ''' <summary>
        ''' Возвращает имя грида на Content View
        ''' </summary>
        Public Overrides ReadOnly Property GridName As String
            Get
                Return GridIdentifier
            End Get
        End Property
        ''' <summary>
        ''' Дефолтные группировки
        ''' </summary>
        Public Overrides ReadOnly Property DefaultGroups As System.Collections.IList
            Get
                Return _defaultGroup
            End Get
        End Property
#End Region

#Region "Private variables"

        ''' <summary>
        ''' The first column, number_line, is set to sort ascending, so rows follow the per-queue
        ''' numbering by default.
        ''' </summary>
        Private Shared _defaultColumns() As ColumnInfo = New ColumnInfo() {New ColumnInfo("number_line", "№", 40, True, True, GridColumnTypes.None, SortDirection.Ascending),
                  New ColumnInfo("_name", "Кредитор", 500, True, True),
                  New ColumnInfo("_claim_sum", "Размер, руб.", 150, True, True, GridColumnTypes.Numeric),
                  New ColumnInfo("_paid_sum", "Погашено, руб.", 100, True, False, GridColumnTypes.Numeric),
                    New ColumnInfo("_paid_percent", "Погашено, %", 60, True, False, GridColumnTypes.Numeric),
                  New ColumnInfo("_queueString", "Очередь реестра", 100, True, False),
                  New ColumnInfo("_sum_rest", "Не погашено, руб.", 100, True, False, GridColumnTypes.Numeric),
                   New ColumnInfo("_rest_percent", "Не погашено, %", 110, True, False, GridColumnTypes.Numeric)
                                                                           }

        ''' <summary>
        ''' A single grouping option is offered.
        ''' </summary>
        Private Shared _defaultGroup() As GroupingInfo = New GroupingInfo() {New GroupingInfo("Одним списком", "WithoutGroupingSettings")}

#End Region

#Region "Private properties"

        Private ReadOnly Property GetRegistryCreditorCurViewState() As RegistryCreditorCurState
            Get
                Return CType(Me.State, RegistryCreditorCurState)
            End Get
        End Property

#End Region

#Region "Protected methods"

        ''' <summary>
        ''' Инициализация View
        ''' </summary>
        ''' <remarks></remarks>
        Protected Overrides Sub InitView()
            MyBase.InitView()
            ' Handlers are attached each time InitView runs.
            AddHandler Me.ContentViewGrid.Grid.GroupingUpdated, AddressOf Me.OnGroupingUpdated
            AddHandler ContentViewGrid.Grid.AddingDataRow, AddressOf OnAddingDataRow
            AddHandler ContentViewGrid.Grid.GroupAdded, AddressOf OnGroupAdded
        End Sub

        Public Overrides Sub LoadInterface(isUseState As Boolean)
            MyBase.LoadInterface(isUseState)
            ' Totals are computed after the base load, when the state's table is available.
            UpdateBottomTotals()
            ContentViewGrid.Grid.Columns("_name").CellViewer = New RegistryCreditorRowImages
            ContentViewGrid.Grid.Columns("_claim_sum").CellViewer = New CenteredTextViewer
            ContentViewGrid.Grid.Columns("_paid_percent").CellViewer = New CenteredTextViewer
            ' _paid_sum, _sum_rest and _rest_percent get a viewer only when the grid has that
            ' column.
            If ContentViewGrid.Grid.Columns("_paid_sum") Is Nothing = False Then
                ContentViewGrid.Grid.Columns("_paid_sum").CellViewer = New CenteredTextViewer
            End If
            Dim Column As Column = ContentViewGrid.Grid.Columns("_sum_rest")
            If Not Column Is Nothing Then
                Column.CellViewer = New CenteredTextViewer
            End If
            Dim Column1 As Column = ContentViewGrid.Grid.Columns("_rest_percent")
            If Not Column1 Is Nothing Then
                Column1.CellViewer = New CenteredTextViewer
            End If

        End Sub

        ''' <summary>
        ''' The title of a new group is the _queueString value, and it is replaced with the queue
        ''' name and the group's sums.
        ''' </summary>
        Private Sub OnGroupAdded(grid As Object, e As GroupAddedEventArgs)
            Dim creditor As String = e.Group.Title

            Dim rows = GetRowsByCreditorGroup(creditor)

            If rows.Any Then
                Dim row = rows.First
                ' The queue name is built from the first row's queue and part; all rows in the
                ' group share the same _queueString.
                Dim creditorQueueString As String = StringUtils.RegistryQueueName(row.queue, row.part)

                Dim claimSum As Decimal
                Dim paidSum As Decimal
                For Each r In rows
                    claimSum = claimSum + r._claim_sum
                    paidSum = paidSum + r._paid_sum
                Next

                ' A zero paid sum gives 0%. For example, 250 paid of 1,000 gives 25%, and the 750
                ' remaining gives 75%.
                Dim paidPercent As Decimal = If(paidSum = 0, 0, (paidSum / claimSum) * 100)
                Dim restSum As Decimal = claimSum - paidSum
                Dim restPercent As Decimal = If(restSum = 0, 0, (restSum / claimSum) * 100)

                e.Group.Title = String.Format("{0} - итого: {1} руб., погашено {2} руб. ({3}), не погашено {4} руб. ({5}) ",
                                              creditorQueueString,
                                              claimSum.ToString("n"),
                                              paidSum.ToString("n"),
                                              StringUtils.GetPercentString(paidPercent),
                                              restSum.ToString("n"),
                                              StringUtils.GetPercentString(restPercent))
            End If
        End Sub

        Private Function GetRowsByCreditorGroup(creditor As String) As IEnumerable(Of CreditorRegistryDS.CreditorRegistryRow)
            ' LoadedRegistryTable must already be set. The filter runs lazily, each time the
            ' caller enumerates it.
            Dim creditorRows = GetRegistryCreditorCurViewState.LoadedRegistryTable.Where(Function(r) r._queueString = creditor)

            Return creditorRows
        End Function

        Private Sub OnGroupingUpdated(ByVal sender As Object, ByVal e As EventArgs)
            ' The comparer is set again after every grouping change, so queue groups are ordered
            ' by the queue comparer rather than by plain text.
            ContentViewGrid.Grid.Columns(DefaultGroupColumn).DataComparer = New SummaryPanel.CreditorQueueComparer()
        End Sub

        Private Sub OnAddingDataRow(ByVal sender As Object, ByVal e As AddingDataRowEventArgs)
            ' The source row is the one the grid row is bound to, whatever the grid's sorting or
            ' grouping.
            Dim row As CreditorRegistryDS.CreditorRegistryRow = CType(CType(e.DataRow.SourceObject, DataRowView).Row, CreditorRegistryDS.CreditorRegistryRow)

            ' Rows with _registry_state 0 are drawn in black and all others in mid grey. IIf
            ' returns Object, which is why the result is cast to Color.
            e.DataRow.ForeColor = CType(IIf(row._registry_state = 0, Color.Black, ColorPalette.MidGray), Color)
        End Sub


#End Region

    End Class

End Namespace
