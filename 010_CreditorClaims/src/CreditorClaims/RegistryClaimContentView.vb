' Configures the creditor-claims registry grid: its default columns, its single grouping, its cell
' viewers, gray text for inactive claims and group titles that carry per-queue totals. InitView
' hooks the grid's row-added and group-added events. LoadInterface applies the saved settings,
' falls back to the defaults when required columns are absent, and then attaches the viewer
' classes defined at the end of the file. GridGroupAdded finds the first cached claim whose queue
' string equals the group title. It maps that claim's queue and part to a PartItem in the view
' state's DataQueues and rewrites the title with the sum, paid and unpaid amounts.
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.Common.UI.Grids

Namespace CreditorClaims
Partial Public Class RegistryClaimContentView
    Inherits RegistryTotalsView

    ''' <summary>
    ''' Returned by GridName, so it identifies this grid's layout to the base view.
    ''' </summary>
    Public Const RegistryGridName As String = "RegistryClaim grid"

    ''' <summary>
    ''' Default layout used when saved settings are missing required columns. Only number_line
    ''' carries an explicit ascending sort direction. The column keys are the CreditorClaimRow
    ''' fields that the viewers and event handlers below read.
    ''' </summary>
    Private Shared m_defaultColumns As ColumnInfo() = New ColumnInfo() {New ColumnInfo("number_line", "№", 40, True, True, GridColumnTypes.Int32, Xceed.Grid.SortDirection.Ascending, 0), _
                                     New ColumnInfo("claim_no", "№ требования", 50, True, False), _
                                     New ColumnInfo("_have_group_id", "Совместное", 40, True, False, GridColumnTypes.Image), _
                                     New ColumnInfo("_name", "Кредитор", 200, True, True), _
                                     New ColumnInfo("commitment", "Назначение", 150, True, True), _
                                     New ColumnInfo("claim_sum", "Размер, руб.", 150, True, True, GridColumnTypes.Currency), _
                                     New ColumnInfo("include", "Вкл", 30, True, False, GridColumnTypes.Image), _
                                     New ColumnInfo("date_in", "Дата включения", 120, True, True, GridColumnTypes.DateTime), _
                                     New ColumnInfo("__exclude", "Иск.", 30, True, False, GridColumnTypes.Image), _
                                     New ColumnInfo("exclude_date", "Дата исключения", 120, True, False, GridColumnTypes.DateTime), _
                                     New ColumnInfo("_creditor_no", "№ кредитора", 50, True, False), _
                                     New ColumnInfo("_sum_paid", "Погашено, руб.", 100, True, False, GridColumnTypes.Currency), _
                                     New ColumnInfo("_paid_percent", "Погашено, %", 110, True, False, GridColumnTypes.Currency), _
                                     New ColumnInfo("_sum_rest", "Не погашено, руб.", 90, True, False, GridColumnTypes.Currency), _
                                     New ColumnInfo("_rest_percent", "Не погашено, %", 110, True, False, GridColumnTypes.Currency), _
                                     New ColumnInfo("claim_date", "Дата возникновения", 80, True, False, GridColumnTypes.DateTime), _
                                     New ColumnInfo("receipt_date", "Дата получения", 80, True, False, GridColumnTypes.DateTime), _
                                     New ColumnInfo("note", "Отметки", 150, True, False), _
                                     New ColumnInfo("comment", "Примечание", 200, True, True), _
                                     New ColumnInfo("_queueString", "Очередь реестра", 200, True, False)}

    ''' <summary>
    ''' The only default grouping offered.
    ''' </summary>
    Private Shared m_defaultGroupings As GroupingInfo() = New GroupingInfo() {New GroupingInfo("Одним списком", "WithoutGroupingSettings")}

    Public Overrides Property Controller() As IController
        Get
            ' The getter returns the shared registry controller instance rather than anything
            ' passed to the setter, which goes only to the base class.
            Return RegistryClaimController.RegistryControllerInstance
        End Get
        Set(ByVal value As IController)
            MyBase.Controller = value
        End Set
    End Property

    Protected Overrides ReadOnly Property CurrentState() As GridViewState
        Get
            ' Builds a new CreditorClaimsPage snapshot of this view on every read.
            Return New CreditorClaimsPage(Me)
        End Get
    End Property

    Public Overrides ReadOnly Property ContentViewState() As GridViewState
        Get
            ' DirectCast throws InvalidCastException if State holds a GridViewState that is not a
            ' CreditorClaimsPage.
            Return DirectCast(State, CreditorClaimsPage)
        End Get
    End Property
    Public ReadOnly Property GetRegistryClaimViewState() As CreditorClaimsPage
        Get
            Return DirectCast(State, CreditorClaimsPage)
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultColumns() As System.Collections.IList
        Get
            Return m_defaultColumns
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultGroupColumn() As String
        Get
            ' Grouping by the queue string makes each group title equal a _queueString value,
            ' which GridGroupAdded then matches through GetGroupRows.
            Return "_queueString"
        End Get
    End Property

    Public Overrides ReadOnly Property GridName() As String
        Get
            Return RegistryGridName
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultGroups() As System.Collections.IList
        Get
            Return m_defaultGroupings
        End Get
    End Property

    Protected Overrides Sub InitView()
        MyBase.InitView()
        ' The handlers are attached after the base initialisation, once ContentViewGrid.Grid is
        ' available.
        AddHandler ContentViewGrid.Grid.AddingDataRow, AddressOf GridAddingDataRow
        AddHandler ContentViewGrid.Grid.GroupAdded, AddressOf GridGroupAdded
    End Sub

    Public Overrides Sub LoadInterface(ByVal isPartialy As Boolean)
        MyBase.LoadInterface(isPartialy)

        ' If the saved settings lack any of these five columns, the defaults replace them and the
        ' interface is loaded a second time, so the viewer assignments below find those columns.
        If ContentViewGrid.Grid.Columns("_have_group_id") Is Nothing OrElse ContentViewGrid.Grid.Columns("_sum_rest") Is Nothing OrElse ContentViewGrid.Grid.Columns("_paid_percent") Is Nothing OrElse ContentViewGrid.Grid.Columns("_rest_percent") Is Nothing OrElse ContentViewGrid.Grid.Columns("comment") Is Nothing Then
            ContentViewState.CurrentGridSettings = DefaultGridSettings
            MyBase.LoadInterface(isPartialy)
        End If
        ' number_line shows the linked icon for joint claims, and _name shows the claim's status
        ' icon.
        ContentViewGrid.Grid.Columns("number_line").CellViewer = New LinkedImageViewer()
        ContentViewGrid.Grid.Columns("_name").CellViewer = New ArchiveStatusImageViewer()

        ContentViewGrid.Grid.Columns("claim_sum").CellViewer = New CenteredTextViewer()
        ContentViewGrid.Grid.Columns("_sum_paid").CellViewer = New CenteredTextViewer()
        ' These three columns are looked up and null-checked before a viewer is assigned.
        Dim cSumRest = ContentViewGrid.Grid.Columns("_sum_rest")
        If cSumRest IsNot Nothing Then
            cSumRest.CellViewer = New CenteredTextViewer()
        End If

        Dim cSumPaidPrecent = ContentViewGrid.Grid.Columns("_paid_percent")
        If cSumPaidPrecent IsNot Nothing Then
            cSumPaidPrecent.CellViewer = New CenteredTextViewer()
        End If

        Dim cSumRestPrecent = ContentViewGrid.Grid.Columns("_rest_percent")
        If cSumRestPrecent IsNot Nothing Then
            cSumRestPrecent.CellViewer = New CenteredTextViewer()
        End If

        ' The comment column is drawn as a single line; see CommentViewer.
        ContentViewGrid.Grid.Columns("comment").CellViewer = New CommentViewer()
    End Sub


    Private Sub GridAddingDataRow(ByVal sender As Object, ByVal e As Xceed.Grid.AddingDataRowEventArgs)
        ' The claim is the row the grid row is bound to, whatever the grid's sorting or grouping.
        Dim R As CreditorRegistryDS.CreditorClaimRow = DirectCast(DirectCast(e.DataRow.SourceObject, DataRowView).Row, CreditorRegistryDS.CreditorClaimRow)
        ' Each row starts black and turns gray only when one of the inactive conditions holds.
        e.DataRow.ForeColor = Drawing.Color.Black
        ' AndAlso binds tighter than OrElse, so the status test is one grouped term. For example,
        ' a row that is included, is its own root, is not archived and has no exclude date still
        ' turns gray if status is 1.
        If Not R.include OrElse R.root_id <> R.claim_id OrElse R.is_archive OrElse Not R.Isexclude_dateNull() OrElse _
            Not R.IsstatusNull() AndAlso R.status = 1 Then
            e.DataRow.ForeColor = ColorPalette.MidGray
        End If
    End Sub

    Private Sub GridGroupAdded(ByVal sender As Object, ByVal e As Xceed.Grid.GroupAddedEventArgs)
        ' Groups whose title matches no cached row, or whose queue maps to no part, keep their
        ' original title.
        Dim RRows = GetGroupRows(e.Group.Title)
        If RRows.Any Then
            Dim R = RRows.First
            ' The queue name comes from the first matching row's queue and part, in the
            ' Padezh.Imenitelny form.
            Dim StrQueue = StringUtils.RegistryQueueName(R._queue, R._part, GetRegistryClaimViewState.IsBuilder, Padezh.Imenitelny)
            Dim P = GetPartByRegQueue(R)
            If P IsNot Nothing Then
                ' The totals come from the stored PartItem rather than from summing the group's
                ' rows.
                Dim Sum = CDec(P.Sum)
                Dim Cnc = CDec(P.Cancel)
                Dim Prc = CDec(P.Percent)

                Dim RestSum = Sum - Cnc
                ' For Sum 1000, Cancel 250 and Percent 25, RestSum is 750 and RestPrc is 75. When
                ' the part is fully paid (Sum equals Cancel), RestSum is 0 and RestPrc is forced
                ' to 0 instead of 100 minus Percent.
                Dim RestPrc = If(RestSum = 0, 0, 100 - Prc)

                ' The "n" format prints each amount with group separators and two decimals in the
                ' current culture.
                e.Group.Title = String.Format("{0} - итого: {1} руб., погашено {2} руб. ({3}), не погашено {4} руб. ({5}) ", _
                    StrQueue, Sum.ToString("n"), Cnc.ToString("n"), StringUtils.GetPercentString(Prc), _
                    RestSum.ToString("n"), StringUtils.GetPercentString(RestPrc))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Queues 1, 2, 3, 10 and 50 use the queue of the same number and the row's own part. Queues 41
    ''' to 44 all resolve to queue 4 with a derived part number: 41 gives part 11, 42 gives 21, 43
    ''' gives 30 plus the part and 44 gives 40 plus the part. For example, _queue 43 with _part 2
    ''' gives queue 4, part 32. Any other queue yields Nothing.
    ''' </summary>
    Private Function GetPartByRegQueue(ByVal R As CreditorRegistryDS.CreditorClaimRow) As PartItem
        Select Case R._queue
            Case 1, 2, 3, 10, 50
                Return GetPartByQueue(GetRegistryClaimViewState.DataQueues.FirstOrDefault(Function(x) x.Number = R._queue), R._part)
            Case 41
                Return GetPartByQueue(GetRegistryClaimViewState.DataQueues.FirstOrDefault(Function(x) x.Number = 4), 11)
            Case 42
                Return GetPartByQueue(GetRegistryClaimViewState.DataQueues.FirstOrDefault(Function(x) x.Number = 4), 21)
            Case 43
                ' CByte raises OverflowException if 30 plus the part exceeds 255.
                Return GetPartByQueue(GetRegistryClaimViewState.DataQueues.FirstOrDefault(Function(x) x.Number = 4), CByte(30 + R._part))
            Case 44
                Return GetPartByQueue(GetRegistryClaimViewState.DataQueues.FirstOrDefault(Function(x) x.Number = 4), CByte(40 + R._part))
            Case Else
                Return Nothing
        End Select
    End Function

    Private Function GetPartByQueue(ByVal queue As QueueItem, ByVal partNumber As Byte) As PartItem
        ' A queue missing from DataQueues arrives here as Nothing and produces no part.
        If queue Is Nothing Then Return Nothing
        ' Returns the first part with the requested number, or Nothing if there is none.
        Return queue.Parts.FirstOrDefault(Function(x) x.Number = partNumber)
    End Function

    Private Function GetGroupRows(queueString As String) As IEnumerable(Of CreditorRegistryDS.CreditorClaimRow)
        ' The Where is deferred, so DataCache is scanned when the caller calls Any and again when
        ' it calls First.
        Return GetRegistryClaimViewState.DataCache.Where(Function(x) x._queueString = queueString)
    End Function

End Class
''' <summary>
''' Draws the linked icon in a cell when its claim row has _have_group_id set, and nothing
''' otherwise.
''' </summary>
Public Class LinkedImageViewer
    Inherits ViewRowImageBaseRight

    Private m_imgLinked As Drawing.Image


    Public ReadOnly Property ImgLinked() As Drawing.Image
        Get
            If m_imgLinked Is Nothing Then
                ' The icon is loaded on first use and cached per viewer instance. LoadInterface
                ' creates new viewers on each call, so each call loads it again.
                m_imgLinked = IconList.GetImage("linked.png")
            End If
            Return m_imgLinked
        End Get
    End Property


    Protected Overrides Function LoadImage(cell As Xceed.Grid.Cell) As Drawing.Image
        ' The cell's parent must be a data row bound to a DataRowView; otherwise the cast throws.
        Dim dataRow As Xceed.Grid.DataRow = DirectCast(cell.ParentRow, Xceed.Grid.DataRow)
        Dim R = DirectCast(DirectCast(dataRow.SourceObject, DataRowView).Row, CreditorRegistryDS.CreditorClaimRow)
        If R._have_group_id Then
            Return ImgLinked
        End If

        Return Nothing
    End Function

End Class

''' <summary>
''' Picks one status icon per claim row, lazily loading and caching each icon per viewer instance.
''' </summary>
Public Class ArchiveStatusImageViewer
    Inherits ViewRowImageBase

    Private m_imgArchiveClaim As Drawing.Image
    Private m_imgDeleted As Drawing.Image
    Private m_imgStoped As Drawing.Image
    Private m_imgMoved As Drawing.Image

    Public ReadOnly Property ImgArchive() As Drawing.Image
        Get
            If m_imgArchiveClaim Is Nothing Then
                m_imgArchiveClaim = IconList.GetImage("archive.png")
            End If
            Return m_imgArchiveClaim
        End Get
    End Property

    Public ReadOnly Property ImgDeleted() As Drawing.Image
        Get
            If m_imgDeleted Is Nothing Then
                m_imgDeleted = IconList.GetImage("deleted.png")
            End If
            Return m_imgDeleted
        End Get
    End Property

    Public ReadOnly Property ImgStoped() As Drawing.Image
        Get
            If m_imgStoped Is Nothing Then
                m_imgStoped = IconList.GetImage("stoped.png")
            End If
            Return m_imgStoped
        End Get
    End Property

    Public ReadOnly Property ImgMoved() As Drawing.Image
        Get
            If m_imgMoved Is Nothing Then
                m_imgMoved = IconList.GetImage("moved.png")
            End If
            Return m_imgMoved
        End Get
    End Property


    Protected Overrides Function LoadImage(cell As Xceed.Grid.Cell) As Drawing.Image
        Dim dataRow As Xceed.Grid.DataRow = DirectCast(cell.ParentRow, Xceed.Grid.DataRow)
        Dim R = DirectCast(DirectCast(dataRow.SourceObject, DataRowView).Row, CreditorRegistryDS.CreditorClaimRow)
        ' The checks run in priority order and the first match wins, so an archived claim that is
        ' also excluded shows only the archive icon. These are the same conditions that gray out
        ' the row text in GridAddingDataRow.
        If R.root_id <> R.claim_id OrElse R.is_archive Then
            Return ImgArchive
        ElseIf Not R.include Then
            Return ImgStoped
        ElseIf Not R.Isexclude_dateNull() Then
            Return ImgDeleted
        ElseIf Not R.IsstatusNull() AndAlso R.status = 1 Then
            Return ImgMoved
        Else
            Return Nothing
        End If
    End Function

End Class

Public Class CenteredTextViewer
    Inherits ViewRowBase

    Protected Overrides Sub Paint(e As Xceed.Grid.GridPaintEventArgs, cell As Xceed.Grid.Cell)
        ' Every cell drawn by this viewer is centered horizontally, whatever its column type.
        Me.PaintString(e, cell, 0, Xceed.Grid.HorizontalAlignment.Center, 10, False, "")
    End Sub

End Class

Public Class CommentViewer
    Inherits ViewRowBase

    Public Overrides Function PaintCellValue(e As Xceed.Grid.GridPaintEventArgs, cell As Xceed.Grid.Cell) As Boolean
        ' Replacing CRLF pairs with spaces keeps multi-line comments readable in a single-line
        ' cell.
        Dim cellText = cell.Value.ToString.Replace(vbCrLf, " ")
        Me.Paint(e, cell, cellText)
        Return True
    End Function
End Class


End Namespace
