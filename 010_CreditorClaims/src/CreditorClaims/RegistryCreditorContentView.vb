' Shows the creditor registry in an Xceed grid with a fixed column set, grouped by the
' _queueString column. As rows are added, AddingDataRow greys out each creditor whose
' _registry_state is not 0. As groups are added, GroupAdded finds the cached rows whose
' _queueString equals the group title. It then rewrites that title with the queue's totals, which
' GetPartItem finds in the DataQueues of the CreditorRegistryPanel held in State.
Imports GALRIRIX.Common.UI.Grids
Imports GALRIRIX.GARTARO.UIBase
Imports Xceed.Grid

Namespace CreditorClaims
Public Class RegistryCreditorContentView
    Inherits RegistryTotalsView

    Public Sub New()
        MyBase.New()
    End Sub

    Private Sub InitializeComponent()
        Me.Name = "RegistryCreditorContentView"
    End Sub


    Public Const GridNameValue As String = "RegistryCreditor grid"
    ''' <summary>
    ''' Each entry gives a field key, caption, width and two flags, then optionally a cell type,
    ''' sort direction and sort index. Only number_line and creditor_no carry an ascending sort,
    ''' with indices 0 and 1. The keys must match the names that LoadInterface, DefaultGroupColumn
    ''' and the handlers use.
    ''' </summary>
    Private Shared s_ColumnInfo() As ColumnInfo = {
    New ColumnInfo(
       "number_line",
       "№",
       40,
       True _
   , True, GridColumnTypes.Text, SortDirection.Ascending, 0),
       New ColumnInfo(
       "creditor_no",
       "№ кредитора",
       50,
       True _
   , False, GridColumnTypes.Text, SortDirection.Ascending, 1),
       New ColumnInfo(
       "name_grid",
       "Кредитор",
       500,
       True _
   , True),
       New ColumnInfo(
       "_claim_sum",
       "Размер, руб.",
       150,
       True _
   , True, GridColumnTypes.Currency),
        New ColumnInfo(
       "date_in",
       "Дата внесения",
       120,
       True _
   , True, GridColumnTypes.DateTime),
       New ColumnInfo(
       "_paid_sum",
       "Погашено, руб.",
       90,
       True _
   , False, GridColumnTypes.Currency),
      New ColumnInfo(
       "_paid_percent",
       "Погашено, %",
       60,
       True _
   , False, GridColumnTypes.Currency),
        New ColumnInfo(
       "_sum_rest",
       "Не погашено, руб.",
       90,
       True _
   , False, GridColumnTypes.Currency),
       New ColumnInfo(
       "_rest_percent",
       "Не погашено, %",
       110,
       True _
   , False, GridColumnTypes.Currency),
        New ColumnInfo(
       "note",
       "Отметки",
       150,
       True _
   , False),
        New ColumnInfo(
       "_queueString",
       "Очередь реестра",
       400,
       True _
   , False)}

    Private Shared s_GroupInfo() As GroupingInfo = {
        New GroupingInfo("Одним списком", "WithoutGroupingSettings")}


    ''' <summary>
    ''' Reads ignore the stored value and return the shared RegistryCreditorController instance,
    ''' which that controller's constructor or Create sets. Writes go to the base class.
    ''' </summary>
    Public Overrides Property Controller() As IController
        Get
            Return RegistryCreditorController.RegistryCreditorControllerInstance
        End Get
        Set(ByVal Value As IController)
            MyBase.Controller = Value
        End Set
    End Property

    ''' <summary>
    ''' Builds a new CreditorRegistryPanel around this view on every read.
    ''' </summary>
    Protected Overrides ReadOnly Property CurrentState As GridViewState
        Get
            Return New CreditorRegistryPanel(Me)
        End Get
    End Property

    ''' <summary>
    ''' CType throws InvalidCastException if State holds anything other than a
    ''' CreditorRegistryPanel. GetRegistryCreditorViewState does the same cast with the concrete
    ''' type that the handlers need.
    ''' </summary>
    Public Overrides ReadOnly Property ContentViewState As GridViewState
        Get
            Return CType(State, CreditorRegistryPanel)
        End Get
    End Property

    Public ReadOnly Property GetRegistryCreditorViewState() As CreditorRegistryPanel
        Get
            Return CType(State, CreditorRegistryPanel)
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultColumns() As System.Collections.IList
        Get
            Return s_ColumnInfo
        End Get
    End Property


    ''' <summary>
    ''' Grouping by _queueString lets GroupAdded match a group's title back to its rows through
    ''' GetQueueCreditors.
    ''' </summary>
    Public Overrides ReadOnly Property DefaultGroupColumn() As String
        Get
            Return "_queueString"
        End Get
    End Property

    Public Overrides ReadOnly Property GridName() As String
        Get
            Return GridNameValue
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultGroups() As System.Collections.IList
        Get
            Return s_GroupInfo
        End Get
    End Property

    Protected Overrides Sub InitView()
        MyBase.InitView()

        AddHandler ContentViewGrid.Grid.AddingDataRow, AddressOf AddingDataRow
        AddHandler ContentViewGrid.Grid.GroupAdded, AddressOf GroupAdded
    End Sub

    ''' <summary>
    ''' The name column gets the state icons of RegistryCreditorRowImages, and the amount and
    ''' percent columns get centred text. The two remaining-sum columns are set only when the grid
    ''' returns them.
    ''' </summary>
    Public Overrides Sub LoadInterface(ByVal sorted As Boolean)
        MyBase.LoadInterface(sorted)

        ContentViewGrid.Grid.Columns("name_grid").CellViewer = New RegistryCreditorRowImages
        ContentViewGrid.Grid.Columns("_claim_sum").CellViewer = New CenteredTextViewer
        ContentViewGrid.Grid.Columns("_paid_percent").CellViewer = New CenteredTextViewer
        ContentViewGrid.Grid.Columns("_paid_sum").CellViewer = New CenteredTextViewer
        Dim col As Column = ContentViewGrid.Grid.Columns("_sum_rest")
        If Not col Is Nothing Then
            col.CellViewer = New CenteredTextViewer
        End If
        Dim col2 As Column = ContentViewGrid.Grid.Columns("_rest_percent")
        If Not col2 Is Nothing Then
            col2.CellViewer = New CenteredTextViewer
        End If

    End Sub

    Private Sub AddingDataRow(ByVal sender As Object, ByVal e As Xceed.Grid.AddingDataRowEventArgs)

        ' The creditor is the row the grid row is bound to, whatever the grid's sorting or grouping.
        Dim Row As GALRIRIX.GARTARO.Data.CreditorRegistryDS.CreditorRegistryRow = CType(CType(e.DataRow.SourceObject, DataRowView).Row,
            GALRIRIX.GARTARO.Data.CreditorRegistryDS.CreditorRegistryRow)

        ' A row in state 0 is drawn black and every other state mid grey, so a state-2 row is grey
        ' and also shows ImgDeleted in its name cell.
        e.DataRow.ForeColor = IIf(Row._registry_state = 0, Color.Black, ColorPalette.MidGray)
    End Sub

    Private Sub GroupAdded(ByVal sender As Object, ByVal e As Xceed.Grid.GroupAddedEventArgs)
        ' Here the title is still the raw _queueString value. A title that matches no cached row
        ' is left unchanged.
        Dim rows = GetQueueCreditors(e.Group.Title)
        If rows.Any Then
            Dim cred = rows.First

            Dim queueName = GALRIRIX.GARTARO.Common.StringUtils.RegistryQueueName(cred.queue, cred.part, GetRegistryCreditorViewState.IsBuilder, GALRIRIX.GARTARO.Common.Padezh.Nomin)
            Dim partItem = GetPartItem(cred)


            If Not partItem Is Nothing Then
                Dim sum = CDec(partItem.Sum)
                Dim cancel = CDec(partItem.Cancel)
                Dim percent = CDec(partItem.Percent)

                Dim restSum = Decimal.Subtract(sum, cancel)
                ' With Sum 1000, Cancel 250 and Percent 25, restSum is 750 and restPercent is 75.
                ' With Sum 500 and Cancel 500, restSum is 0 and restPercent is forced to 0
                ' whatever Percent holds.
                Dim restPercent = If(restSum = 0, 0, Decimal.Subtract(100D, percent))

                ' Amounts use the current culture's "n" format. Only the first matching row's
                ' queue and part feed these totals, and when no PartItem is found the title stays
                ' raw.
                e.Group.Title = _
                    String.Format("{0} - итого: {1} руб., погашено {2} руб. ({3}), не погашено {4} руб. ({5}) ", _
                                  queueName, sum.ToString("n"), cancel.ToString("n"), _
                                  GALRIRIX.GARTARO.Common.StringUtils.GetPercentString(percent), _
                                  restSum.ToString("n"), _
                                  GALRIRIX.GARTARO.Common.StringUtils.GetPercentString(restPercent))
            End If
        End If
    End Sub


    ''' <summary>
    ''' Queues 1, 2, 3, 10 and 50 read their own queue number with the row's part. Queues 41 and 42
    ''' read queue 4, parts 11 and 21. Queues 43 and 44 read queue 4 with part 30 or 40 plus the
    ''' row's part, so queue 43, part 2 reads queue 4, part 32. Any other queue yields Nothing.
    ''' </summary>
    Private Function GetPartItem(cred As GALRIRIX.GARTARO.Data.CreditorRegistryDS.CreditorRegistryRow) As GALRIRIX.GARTARO.Data.PartItem
        Select Case cred.queue
            Case 1, 2, 3, 10, 50
                Return GetPartItem(GetRegistryCreditorViewState.DataQueues.FirstOrDefault(Function(v) v.Number = cred.queue), cred.part)
            Case 41
                Return GetPartItem(GetRegistryCreditorViewState.DataQueues.FirstOrDefault(Function(v) v.Number = 4), CType(11, Byte))
            Case 42
                Return GetPartItem(GetRegistryCreditorViewState.DataQueues.FirstOrDefault(Function(v) v.Number = 4), CType(21, Byte))
            Case 43
                Return GetPartItem(GetRegistryCreditorViewState.DataQueues.FirstOrDefault(Function(v) v.Number = 4), CType(30 + cred.part, Byte))
            Case 44
                Return GetPartItem(GetRegistryCreditorViewState.DataQueues.FirstOrDefault(Function(v) v.Number = 4), CType(40 + cred.part, Byte))
            Case Else : Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Returns Nothing when the queue is missing or has no part with that number.
    ''' </summary>
    Private Function GetPartItem(queue As GALRIRIX.GARTARO.Data.QueueItem, number As Byte) As GALRIRIX.GARTARO.Data.PartItem
        If queue Is Nothing Then Return Nothing

        Return queue.Parts.FirstOrDefault(Function(v) v.Number = number)
    End Function

    Private Function GetQueueCreditors(title As String) As IEnumerable(Of GALRIRIX.GARTARO.Data.CreditorRegistryDS.CreditorRegistryRow)
        Return GetRegistryCreditorViewState.DataCache.Where(Function(row) row._queueString = title)
    End Function

End Class
End Namespace
