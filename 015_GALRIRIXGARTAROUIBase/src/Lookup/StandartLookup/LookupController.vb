' Runs a lookup form that searches the database and an analytics service in parallel and shows the
' merged results in one grid. Commands from the form pass through DoCommand. Refresh reloads both
' searchers and then re-runs the current text. Setting Conditions on the revisioned request
' dispatcher starts a search. Results come back to OnPortionFound, which writes them into the
' shared LookupState (Source for the grid, ArrRows for the matching original rows). A snapshot of
' row signatures taken before a create dialog lets LoadGridData select the newly added row once
' the grid is rebuilt.
Imports GALRIRIX.Common.UI.Base
Imports GALRIRIX.GARTARO.UIBase.Lookup.Searcher
Imports GALRIRIX.Common.USettings
Imports GALRIRIX.Common.UI.Grids
Imports GALRIRIX.Common.UI.Helpers
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Analytics.Serialization
Imports GALRIRIX.GARTARO.UIBase.Interfaces
Imports GALRIRIX.GARTARO.UIBase.ViewBase
Imports GALRIRIX.GARTARO.Common
Imports log4net
Imports System.Text
Imports GALRIRIX.GARTARO.SharpUtils.AsyncSearch

Namespace Lookup.StandartLookup
''' <summary>
''' The view passed in must be a FormLookup whose State is a LookupState, because Lookup and MyState
''' cast it on every access.
''' </summary>
Public Class LookupController
    Inherits GARTAROBaseController

    Private ReadOnly log As ILog = log4net.LogManager.GetLogger("LookupController")
    ''' <summary>
    ''' Created only by the StartWorkLookupAPI command and handed to the analytics searcher in
    ''' LoadData, so it is Nothing until that command has run.
    ''' </summary>
    Private _lookupAPI As LookupAnalyticsAPI

    Private _dbSearcher As LookupDataBaseSearcher
    Private _analyticsSearcher As LookupAnalyticsSearcher
    ''' <summary>
    ''' Revisioned request dispatcher: each new Conditions value starts a search, and portions are
    ''' compared against its current Revision to drop stale results.
    ''' </summary>
    Private _repeateRequest As IRevisionedRequestDispatcher
    ''' <summary>
    ''' Owns both search threads; StopSearch disposes it and sets it to Nothing.
    ''' </summary>
    Private _dispatcher As AsynchronousDispatcher
    ''' <summary>
    ''' Snapshot of grid row signatures taken before a create; while it is not Nothing, the next
    ''' LoadGridData selects the row that appeared, and selectRow then resets it.
    ''' </summary>
    Private _rowsSign As List(Of String)
    Private ReadOnly Property Lookup As FormLookup
        Get
            Return CType(View, FormLookup)
        End Get
    End Property

    Public ReadOnly Property MyState As LookupState
        Get
            Return CType(View.State, LookupState)
        End Get
    End Property

    Public Property LookupAPI As LookupAnalyticsAPI
        Get
            Return _lookupAPI
        End Get
        Set(value As LookupAnalyticsAPI)
            _lookupAPI = value
        End Set
    End Property

    Public Sub New(view As IView)
        MyBase.New(view)
        InitSearchScope()
    End Sub

#Region "Работа с коммандами"

    ''' <summary>
    ''' Builds one SearchThread per searcher, runs both under one AsynchronousDispatcher, and binds
    ''' the revisioned request dispatcher from SearchSpec so that results from either thread reach
    ''' OnPortionFound.
    ''' </summary>
    Private Sub InitSearchScope()
        _dbSearcher = New LookupDataBaseSearcher
        Dim threadBase As New SearchThread(_dbSearcher)
        _analyticsSearcher = New LookupAnalyticsSearcher
        Dim threadAnalytics As New SearchThread(_analyticsSearcher)
        _dispatcher = New AsynchronousDispatcher(threadBase, threadAnalytics)
        subscribeRepeatDispatcher(New SearchSpec("параллельный", _dispatcher).RequestDispatcher)
        ' The EndSearchEvent handlers are bound here. OnPortionFound is bound in
        ' subscribeRepeatDispatcher.
        AddHandler threadBase.EndSearchEvent, AddressOf OnDatabaseSearchEnded
        AddHandler threadAnalytics.EndSearchEvent, AddressOf OnAnalyticsSearchEnded
    End Sub


    ''' <summary>
    ''' Disabled commands are ignored. The wait cursor stays on for the whole command and is
    ''' restored in Finally, even on error. Exceptions are shown to the user instead of being
    ''' propagated. Nested calls such as Refresh running SearchText reset the cursor when the inner
    ''' call finishes.
    ''' </summary>
    Public Overrides Sub DoCommand(ByVal command As String)
        If Not EnabledCommand(command) Then Return
        Lookup.Cursor = Cursors.WaitCursor
        Try
            Select Case command
                Case Commands.SearchText
                    ' While the watermark is shown the box counts as empty, so an empty string is
                    ' searched instead of the watermark text.
                    DoSearchText(CStr(IIf(Lookup.Search.IsWatermark, String.Empty, Lookup.Search.VirtualTextBox.Text)))
                Case Commands.Refresh
                    Refresh()
                Case Commands.StopSearch
                    StopSearch()
                Case Commands.Create, "BInsert"
                    DoCreate()
                Case Commands.CreateOfAnalytics
                    DoCreateOfAnalytics()
                Case Commands.Delete
                    DoDelete()
                Case "ResizeCtrl"
                    DoResizeCtrl()
                Case "DClick", "BEnter"
                    DoSelect()
                ' These two commands are consumed with no action, so they never reach the base
                ' controller.
                Case "RClick", "BDelete"
                Case Commands.StartWorkLookupAPI
                    StartLookupAPI()
                Case Commands.StopWorkLookupAPI
                    StopLookupAPI()
                Case Else
                    MyBase.DoCommand(command)
            End Select
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
        Finally
            Lookup.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Requires a prior StartLookupAPI, otherwise LookupAPI is Nothing. Handlers are removed before
    ''' Dispose so the disposed API no longer updates the form.
    ''' </summary>
    Private Sub StopLookupAPI()
        LookupAPI.StopChangeStatus = True
        RemoveHandler LookupAPI.ConnectEvent, AddressOf Connect
        RemoveHandler LookupAPI.DisconnectEvent, AddressOf Disconnect
        RemoveHandler LookupAPI.ProgressSearchEvent, AddressOf UpdateProgressSearching
        LookupAPI.Dispose()
    End Sub

    ''' <summary>
    ''' Each start creates a new API instance. Handlers are attached before Run so that events
    ''' raised from Run already reach the form.
    ''' </summary>
    Private Sub StartLookupAPI()
        LookupAPI = New LookupAnalyticsAPI
        AddHandler LookupAPI.ConnectEvent, AddressOf Connect
        AddHandler LookupAPI.DisconnectEvent, AddressOf Disconnect
        AddHandler LookupAPI.ProgressSearchEvent, AddressOf UpdateProgressSearching
        LookupAPI.Run()
    End Sub

    Private Sub DoResizeCtrl()
        Lookup.ge.DoResize()
    End Sub

    Private Sub Refresh()
        LoadData()
        DoCommand(Commands.SearchText)
    End Sub

    ''' <summary>
    ''' A selected row with a non-empty analytics id is first converted through CreateOfAnalytics.
    ''' If that yields no SelectItemAnalytics, the form stays open. Otherwise the lookup closes with
    ''' OK.
    ''' </summary>
    Private Sub DoSelect()
        MyState.PackageRows.Clear()
        If Not IsNothing(MyState.SelectItem) AndAlso MyState.SelectItem.Table.Columns.IndexOf(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.id) > 0 AndAlso Not String.IsNullOrEmpty(CStr(MyState.SelectItem(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.id))) Then
            DoCommand(Commands.CreateOfAnalytics)
            If IsNothing(MyState.SelectItemAnalytics) Then
                Return
            End If
        End If
        Lookup.DialogResult = DialogResult.OK
        Lookup.Close()
    End Sub

    ''' <summary>
    ''' Rows without an analytics id go through the filter's own create dialog, and analytics rows
    ''' are created from their data. In both branches the signature snapshot is taken before
    ''' Refresh, so the new row can be selected after reload. For NewCounterparty an accepted dialog
    ''' also closes the lookup with OK, and Refresh still runs.
    ''' </summary>
    Private Sub DoCreate()
        If IsNothing(MyState.SelectItem) OrElse MyState.SelectItem.Table.Columns.IndexOf(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.id) < 0 OrElse MyState.SelectItem.IsNull(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.id) Then
            Dim form As Form = MyState.FilterCurrent.CreateDialogNewObject()
            If Not form Is Nothing Then
                _rowsSign = getRowsSign()
                If form.ShowDialog(Lookup) = DialogResult.OK Then
                    If MyState.Settings.TypeOfLookup = TypeLookup.NewCounterparty Then
                        Lookup.DialogResult = DialogResult.OK
                        Lookup.Close()
                    End If
                    Refresh()
                End If
                ' The dialog form is disposed whether it was accepted or cancelled.
                form.Dispose()
            End If
        Else
            Dim selectRowOfAnalytics As DataRow = MyState.FilterCurrent.CreateDialogNewObjectOfAnalytics(PrepareInfoForCreateAnalytics(MyState.SelectItem), True, Not MyState.Settings.IsUnderTesting)
            If Not selectRowOfAnalytics Is Nothing Then
                _rowsSign = getRowsSign()
                Refresh()
            End If
        End If
    End Sub

    ''' <summary>
    ''' With nothing multi-selected, the single SelectItem is converted. Otherwise each selected row
    ''' with an analytics id is converted and other rows are passed through unchanged, in selection
    ''' order. Example: three rows, the first and third with ids, give PackageRows of created,
    ''' original, created, and SelectItemAnalytics becomes the first created row.
    ''' </summary>
    Private Sub DoCreateOfAnalytics()
        Me._rowsSign = getRowsSign()
        If MyState.SelectRows(False).Count <= 0 Then
            MyState.SelectItemAnalytics = MyState.FilterCurrent.CreateDialogNewObjectOfAnalytics(PrepareInfoForCreateAnalytics(MyState.SelectItem), MyState.TypeOfLookup = TypeLookup.NewCounterparty, Not MyState.Settings.IsUnderTesting)
            MyState.PackageRows.Add(MyState.SelectItemAnalytics)
        Else
            For Each row As DataRow In MyState.SelectRows(False)
                If row.Table.Columns.IndexOf(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.id) > 0 AndAlso Not String.IsNullOrEmpty(CStr(row(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.id))) Then
                    MyState.PackageRows.Add(MyState.FilterCurrent.CreateDialogNewObjectOfAnalytics(PrepareInfoForCreateAnalytics(row), MyState.TypeOfLookup = TypeLookup.NewCounterparty, Not MyState.Settings.IsUnderTesting))
                Else
                    MyState.PackageRows.Add(row)
                End If
            Next
            MyState.SelectItemAnalytics = CType(MyState.PackageRows(0), DataRow)
        End If
    End Sub

    ''' <summary>
    ''' Only rows whose analytics id is null are deleted; analytics rows are left untouched and no
    ''' refresh happens for them.
    ''' </summary>
    Private Sub DoDelete()
        If MyState.SelectItem.IsNull(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.id) Then
            MyState.FilterCurrent.DeleteObject(Lookup, MyState.SelectItem)
            Refresh()
        End If
    End Sub

    ''' <summary>
    ''' The loading indicator and cursor are skipped under testing. Both searchers receive the
    ''' current filter, so FilterCurrent must be set before this runs.
    ''' </summary>
    Private Sub LoadData()
        If Not MyState.Settings.IsUnderTesting Then
            Lookup.ge.StartLoading()
            Lookup.ge.Cursor = Cursors.WaitCursor
        End If
        ' Clearing Source makes OnPortionFound drop portions until the new full load arrives.
        MyState.Source = Nothing
        Me._dbSearcher.LoadDataSearch(MyState.FilterCurrent)
        ' LookupAPI is passed as is and is Nothing unless StartWorkLookupAPI has run.
        Me._analyticsSearcher.LoadDataSearch(LookupAPI, MyState.FilterCurrent)
    End Sub

    ''' <summary>
    ''' The grid is hidden while its settings are rebuilt. Analytics columns come first, followed by
    ''' the filter's columns when a filter is set.
    ''' </summary>
    Private Sub LoadGridData()
        Lookup.ge.Visible = False
        MyState.GridInf = New GridSettings("Lookup list", String.Empty, String.Empty, True)

        Dim columnsInfo As List(Of ColumnInfo) = LookupFilter.ColumnsAnalytics.ToList()

        If Not IsNothing(MyState.FilterCurrent) Then
            columnsInfo.AddRange(MyState.FilterCurrent.Columns.ToList())
        End If

        GridHelper.FillGridSettings(MyState.GridInf, columnsInfo)

        Lookup.ge.DataLoad(MyState.GridInf, Me, MyState.Source, False)
        If Not MyState.Settings.IsUnderTesting Then
            Lookup.ge.Cursor = Cursors.Arrow
            Lookup.ge.EndLoading()
            DoCommand("ResizeCtrl")
        End If
        ' Set only after a create; selects the row that is new compared with the snapshot.
        If _rowsSign IsNot Nothing Then
            selectRow()
        End If
        Lookup.ge.Visible = True
    End Sub

    ''' <summary>
    ''' The portion callback is detached before the dispatcher is disposed, so no late portion
    ''' reaches the form.
    ''' </summary>
    Private Sub StopSearch()
        _repeateRequest.OnFindPortion = Nothing
        _dispatcher.Dispose()
        _dispatcher = Nothing
    End Sub

    ''' <summary>
    ''' Existing rows are cleared but the table structure is kept. The analytics enable flag is
    ''' synced before the new Conditions value starts the next revision.
    ''' </summary>
    Public Sub DoSearchText(ByVal searchText As String)
        If Not IsNothing(MyState.Source) Then
            MyState.Source.Clear()
            MyState.ArrRows.Clear()
        End If
        Me._analyticsSearcher.EnableSearch = MyState.SearchInAnalytics
        _repeateRequest.Conditions = searchText
    End Sub

#End Region

    Public Sub SelectFirst()
        Lookup.ge.SelectFirst()
        ' On a modally shown form, setting DialogResult closes it.
        Lookup.DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' The filter must be assigned before Refresh, because LoadData passes FilterCurrent to both
    ''' searchers.
    ''' </summary>
    Public Sub SetFilter(ByVal filter As LookupFilter)
        MyState.FilterCurrent = filter
        EnableAnalyticsSearch(Lookup.GetFirstStateAnalyticsSearch())
        Refresh()
    End Sub

    Public Sub EnableAnalyticsSearch(ByVal enableSearch As Boolean)
        MyState.SearchInAnalytics = enableSearch
        Me._analyticsSearcher.EnableSearch = MyState.SearchInAnalytics
    End Sub

    ''' <summary>
    ''' Shared helper that copies eleven analytics columns into a ContactLite. The row must contain
    ''' every one of these columns, and CStr throws InvalidCastException on a DBNull value.
    ''' </summary>
    Public Shared Function PrepareInfoForCreateAnalytics(ByVal selectRow As DataRow) As ContactLite
        Dim selectAnalyticsInfo As New ContactLite
        selectAnalyticsInfo.id = CStr(selectRow(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.id))
        selectAnalyticsInfo.address = CStr(selectRow(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.address))
        selectAnalyticsInfo.addressf = CStr(selectRow(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.addressf))
        selectAnalyticsInfo.date_reg = CStr(selectRow(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.date_reg))
        selectAnalyticsInfo.fio = CStr(selectRow(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.fio))
        selectAnalyticsInfo.inn = CStr(selectRow(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.inn))
        selectAnalyticsInfo.ogrn = CStr(selectRow(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.ogrn))
        selectAnalyticsInfo.okpo = CStr(selectRow(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.okpo))
        selectAnalyticsInfo.region = CStr(selectRow(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.region))
        selectAnalyticsInfo.stitle = CStr(selectRow(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.stitle))
        selectAnalyticsInfo.title = CStr(selectRow(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.title))
        Return selectAnalyticsInfo
    End Function

    Private Function getRowsSign() As List(Of String)
        ' One signature per visible grid row, in grid order; see getRowSign.
        Return (From xceedRow As Xceed.Grid.DataRow In Me.Lookup.ge.Grid.DataRows Select getRowSign(xceedRow)).ToList()
    End Function

    Private Sub selectRow()
        ' The first signature present now but missing from the snapshot is the added row. Example:
        ' before {"A1","B2"}, after {"A1","B2","C3"} gives "C3".
        Dim codeRow As String = getRowsSign().Except(Me._rowsSign).FirstOrDefault()
        Dim row As Xceed.Grid.DataRow = (From xceedRow As Xceed.Grid.DataRow In Me.Lookup.ge.Grid.DataRows Where getRowSign(xceedRow) = codeRow).FirstOrDefault
        If Not row Is Nothing Then
            selectRow(row)
            Me.Lookup.ge.Focus()
        End If
        ' Cleared so the selection happens only once per create.
        _rowsSign = Nothing
    End Sub

    Private Sub subscribeRepeatDispatcher(ByVal searcher As IRevisionedRequestDispatcher)
        ' Detaches the previous dispatcher's callback so only one dispatcher delivers portions
        ' here.
        If Not _repeateRequest Is Nothing Then _repeateRequest.OnFindPortion = Nothing
        _repeateRequest = searcher
        _repeateRequest.OnFindPortion = AddressOf OnPortionFound
    End Sub

    ''' <summary>
    ''' Called from a search thread. It pumps messages until the form handle exists, because Invoke
    ''' needs one, and then applies the result on the UI thread. A KeyValuePair of table and row
    ''' list is a full load and is accepted whatever its revision. Any other portion is applied only
    ''' if its revision is still current.
    ''' </summary>
    Private Sub OnPortionFound(ByVal revision As Integer, ByVal result As Object)
        Try
            While Not Lookup.IsHandleCreated 'Ожидание OnLoad 
                Application.DoEvents()
            End While
            If Lookup.IsClosed Then
                Return
            End If
            Lookup.Invoke(New MethodInvoker(
                          Sub()
                              Dim updateView As Boolean = TypeOf result Is KeyValuePair(Of DataTable, ArrayList)
                              If revision = _repeateRequest.Revision OrElse updateView Then
                                  Lookup.ge.Grid.SuspendLayout()
                                  If updateView Then
                                      With DirectCast(result, KeyValuePair(Of DataTable, ArrayList))
                                          MyState.Source = .Key.Copy
                                          MyState.ArrRows = CType(.Value.Clone(), ArrayList)
                                          ' When real search text is typed, the full load keeps
                                          ' only the table structure, so only portions of the
                                          ' current search fill the grid.
                                          If Not String.IsNullOrEmpty(Lookup.Search.VirtualTextBox.Text) AndAlso Not Lookup.Search.IsWatermark Then
                                              MyState.Source.Clear()
                                              MyState.ArrRows.Clear()
                                          End If
                                          LoadGridData()
                                      End With
                                  Else
                                      ' Between LoadData and the arrival of the full load, Source
                                      ' is Nothing and portions are dropped. Layout is resumed
                                      ' before returning to balance SuspendLayout.
                                      If IsNothing(MyState.Source) Then
                                          Lookup.ge.Grid.ResumeLayout()
                                          Return
                                      End If
                                      ' Paired portions add the key row's values to Source and the
                                      ' value row to ArrRows, keeping both lists index-aligned,
                                      ' with no duplicate check.
                                      Dim badArray As ICollection(Of KeyValuePair(Of DataRow, DataRow)) = TryCast(result, ICollection(Of KeyValuePair(Of DataRow, DataRow)))
                                      If Not IsNothing(badArray) Then
                                          For Each arrow2 As KeyValuePair(Of DataRow, DataRow) In badArray
                                              MyState.Source.Rows.Add(arrow2.Key.ItemArray)
                                              MyState.ArrRows.Add(arrow2.Value)
                                          Next
                                      Else
                                          ' Plain rows are added only when no already-listed row
                                          ' shares their INN, and the same row goes to both lists.
                                          For Each row As DataRow In CType(result, IList(Of DataRow))
                                              If IsNotFoundInSource(row) Then
                                                  MyState.Source.Rows.Add(row.ItemArray)
                                                  MyState.ArrRows.Add(row)
                                              End If
                                          Next
                                      End If
                                  End If
                                  Lookup.ge.Grid.ResumeLayout()
                                  Lookup.ViewPreview()
                              End If
                          End Sub))

        Catch ex As ObjectDisposedException
            ' These exceptions come from the form closing or being disposed while a portion is
            ' delivered; they are logged at debug level and swallowed.
            log.Debug(ex)
        Catch ex As InvalidOperationException
            log.Debug(ex)
        Catch ex As NullReferenceException
            log.Debug(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns False when an ArrRows entry of one of the four typed row kinds has the same inn as
    ''' the incoming row and that inn is non-empty. The loop runs to Source.Rows.Count but reads
    ''' ArrRows, so both lists must be the same length. Example: ArrRows holds a ContactRow with inn
    ''' "X"; an incoming inn "X" gives False, while an empty inn always gives True.
    ''' </summary>
    Private Function IsNotFoundInSource(row As DataRow) As Boolean
        Dim bFind = True
        For i = 0 To MyState.Source.Rows.Count - 1
            Dim foundRow As DataRow = CType(MyState.ArrRows(i), DataRow)
            If TypeOf foundRow Is ContactDS.ContactRow AndAlso
                CType(foundRow, ContactDS.ContactRow).inn = row(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.inn) AndAlso
                Not String.IsNullOrEmpty(CStr(row(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.inn))) Then
                bFind = False
                Exit For
            End If
            If TypeOf foundRow Is DeptorDS.DeptorRow AndAlso
               CType(foundRow, DeptorDS.DeptorRow).inn = row(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.inn) AndAlso
               Not String.IsNullOrEmpty(CStr(row(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.inn))) Then
                bFind = False
                Exit For
            End If
            If TypeOf foundRow Is ManagerDS.ManagerRow AndAlso
               CType(foundRow, ManagerDS.ManagerRow).inn = row(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.inn) AndAlso
               Not String.IsNullOrEmpty(CStr(row(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.inn))) Then
                bFind = False
                Exit For
            End If
            If TypeOf foundRow Is DeptorsDebtDS.DeptorsDebtRow AndAlso
               CType(foundRow, DeptorsDebtDS.DeptorsDebtRow).inn = row(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.inn) AndAlso
               Not String.IsNullOrEmpty(CStr(row(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.inn))) Then
                bFind = False
                Exit For
            End If

        Next
        Return bFind
    End Function

#Region "Lookup Searcher Status "

    ''' <summary>
    ''' The empty-result notice is checked here only when analytics search is off, since otherwise
    ''' the analytics end handler does it, and only for the current revision.
    ''' </summary>
    Private Sub OnDatabaseSearchEnded(sender As Object, args As EventArgs)
        Dim searcher = CType(sender, SearchThread)
        If Not MyState.SearchInAnalytics AndAlso searcher.Revision = _repeateRequest.Revision AndAlso Not MyState.Settings.IsUnderTesting Then
            CheckNullResultSearch()
        End If
        If searcher.State = State.Done Then
            IsFoundInDb = True
        End If
    End Sub

    Public Property IsFoundInDb As Boolean = False

    Public Property IsFoundInAnalytics As Boolean = False

    Private Sub OnAnalyticsSearchEnded(sender As Object, e As EventArgs)
        Dim searcher = CType(sender, SearchThread)
        ' This check runs whether or not analytics search is enabled, as long as the revision is
        ' current and the form is not under testing.
        If searcher.Revision = _repeateRequest.Revision AndAlso Not MyState.Settings.IsUnderTesting Then
            CheckNullResultSearch()
        End If
        If searcher.State = State.Done Then
            IsFoundInAnalytics = True
        End If
    End Sub

    ''' <summary>
    ''' Shows the empty-result notice only when the grid has no rows and either real text was typed
    ''' or the lookup is NewCounterparty. In every other case the notice is hidden. A disposed form
    ''' is logged and ignored.
    ''' </summary>
    Private Sub CheckNullResultSearch()
        Try
            If (Not String.IsNullOrEmpty(Lookup.Search.VirtualTextBox.Text) AndAlso Not Lookup.Search.IsWatermark) OrElse MyState.TypeOfLookup = TypeLookup.NewCounterparty Then
                If Lookup.ge.Grid.DataRows.Count = 0 Then
                    Lookup.ShowNullResultSearch()
                    Return
                End If
            End If
            Lookup.NotShowNullResultSearch()
        Catch ex As ObjectDisposedException
            log.Debug(ex)
        End Try

    End Sub

    Private Sub selectRow(row As Xceed.Grid.DataRow)
        Lookup.ge.SetCurrentRow(row)
    End Sub

    Private Sub Disconnect(sender As Object, e As EventArgs)
        Lookup.ShowDisconnect()
    End Sub

    Private Sub Connect(sender As Object, e As EventArgs)
        Lookup.ShowConnect()
    End Sub

    Private Sub UpdateProgressSearching(sender As Object, e As EventArgs)
        Lookup.ShowSearching()
    End Sub

    ''' <summary>
    ''' Concatenates the cell values of the filter's columns in column order with no separator.
    ''' Example: cells "12" and "AB" give "12AB".
    ''' </summary>
    Private Function getRowSign(ByVal row As Xceed.Grid.DataRow) As String
        Dim recordKey As New StringBuilder
        For i As Integer = 0 To MyState.FilterCurrent.Columns.Count - 1
            recordKey.Append(row.Cells(MyState.FilterCurrent.Columns(i).FieldName).Value.ToString())
        Next
        Return recordKey.ToString()
    End Function

#End Region

    ''' <summary>
    ''' Returns the string representation of commands
    ''' </summary>
    Public Class Commands

        ''' <summary>
        ''' Constant strings compared in the DoCommand Select Case; the view sends the same strings.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Const SearchText As String = "SearchText"
        Public Const Refresh As String = "Refresh"
        Public Const Create As String = "Create"
        Public Const CreateOfAnalytics As String = "CreateOfAnalytics"
        Public Const Delete As String = "Delete"
        Public Const StopSearch As String = "StopSearch"
        Public Const StartWorkLookupAPI As String = "StartWorkLookupAPI"
        Public Const StopWorkLookupAPI As String = "StopWorkLookupAPI"

    End Class


End Class

End Namespace
