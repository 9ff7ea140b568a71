' Drives a lightweight lookup form: commands from the form arrive at DoCommand, which starts
' searches, reloads data, creates or deletes objects, or closes the form with a selection.
' Searches run through a dispatcher chain built in InitSearch. Results come back through
' OnFoundChunk, which moves onto the form's thread and either replaces the whole data source or
' appends portions to it. LightLookupState holds the shared data: Source is the table shown in the
' grid, and ArrRows holds, at the same index, the DataRow handed back to callers for each grid
' row. Keeping those two in step is what lets SelectItem and SelectRows map a grid row back to its
' result row.
Imports System.Text
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.SharpUtils.AsyncSearch
Imports GALRIRIX.GARTARO.UIBase.Lookup.Searcher
Imports GALRIRIX.Common.UI.Base
Imports GALRIRIX.Common.UI.Grids
Imports GALRIRIX.Common.UI.Helpers
Imports System.Windows.Forms

Namespace Lookup.LightLookup
    Public Class LightLookupController
        Inherits GARTAROBaseController

        ''' <summary>
        ''' Command names accepted by DoCommand; the form also sends raw names such as BInsert,
        ''' DClick or ResizeCtrl, which are handled alongside these.
        ''' </summary>
        Public Class Commands
            Public Const SearchText As String = "SearchText"
            Public Const Refresh As String = "Refresh"
            Public Const Create As String = "Create"
            Public Const Delete As String = "Delete"
            Public Const StopSearch As String = "StopSearch"
        End Class

        Private ReadOnly logger As log4net.ILog = log4net.LogManager.GetLogger("LightLookupController")
        Private _rows As List(Of String)
        Private _searchService As LookupDataBaseSearcher
        ''' <summary>
        ''' Current request dispatcher, whose OnFindPortion handler is OnFoundChunk; SearchByText
        ''' issues a search by assigning its Conditions.
        ''' </summary>
        Private _searcher As IRevisionedRequestDispatcher
        Private _dispatcher As AsynchronousDispatcher

        Private ReadOnly Property Lookup() As FormLightLookup
            Get
                Return CType(View, FormLightLookup)
            End Get
        End Property

        Private ReadOnly Property MyState() As LightLookupState
            Get
                Return CType(View.State, LightLookupState)
            End Get
        End Property

        ''' <summary>
        ''' Disabled commands are dropped before anything runs. The wait cursor is restored in
        ''' Finally, and an exception from any handler is shown in an error box rather than
        ''' propagated.
        ''' </summary>
        Public Overrides Sub DoCommand(ByVal command As String)
            If Not Me.EnabledCommand(command) Then
                Return
            End If

            Lookup.Cursor = Cursors.WaitCursor
            Try
                Select Case command
                    Case Commands.SearchText
                        ' While the search box shows only its watermark, an empty string is
                        ' searched so the placeholder text is never used as a condition.
                        SearchByText(IIf(Lookup.Search.IsWatermark, String.Empty, Lookup.Search.VirtualTextBox.Text))
                    Case Commands.Refresh
                        Refresh()
                    Case Commands.StopSearch
                        StopSearch()
                    Case Commands.Create, "BInsert"
                        Create()
                    Case Commands.Delete
                        Delete()
                    Case "ResizeCtrl"
                        ResizeColumn()
                    Case "DClick", "BEnter"
                        SelectItem()
                    ' Right click and the delete key are consumed here and never reach the base
                    ' controller.
                    Case "RClick", "BDelete"
                        Return
                    Case Else
                        MyBase.DoCommand(command)
                End Select
            Catch ex As Exception
                Alert.ShowErrorBox(ex)
            Finally
                Lookup.Cursor = Cursors.Default
            End Try
        End Sub

        Private Sub SearchByText(searchText As String)
            ' Existing rows are cleared before a new search so appended results start from empty;
            ' both lists are cleared together to keep their indexes aligned.
            If Not IsNothing(MyState.Source) Then
                MyState.Source.Clear()
                MyState.ArrRows.Clear()
            End If

            CType(_searcher, IRequest).Conditions = searchText
        End Sub

        ''' <summary>
        ''' Reloads the data, then reruns the current search text through DoCommand, so the command
        ''' passes EnabledCommand again.
        ''' </summary>
        Private Sub Refresh()
            LoadSearchData()
            DoCommand("SearchText")
        End Sub

        Private Sub LoadSearchData()
            If Not MyState.Settings.IsUnderTesting Then
                Lookup.ContentViewGrid.StartLoading()
                Lookup.ContentViewGrid.Cursor = Cursors.WaitCursor
            End If
            ' With Source cleared, OnFoundChunk ignores partial portions until a full source
            ' arrives.
            MyState.Source = Nothing
            _searchService.LoadDataSearch(MyState.FilterCurrent)
        End Sub

        Private Sub StopSearch()
            ' The handler is detached before the dispatcher is disposed so no further chunks reach
            ' the form; _dispatcher then stays Nothing for the rest of this controller's life.
            CType(_searcher, IDispatcher).OnFindPortion = Nothing
            _dispatcher.Dispose()
            _dispatcher = Nothing
        End Sub

        Private Sub [Create]()
            Dim newObject = MyState.FilterCurrent.CreateDialogNewObject()
            If Not newObject Is Nothing Then
                ' Grid keys are captured before the dialog so that, once Refresh has refilled the
                ' grid, SetFocus can find the one row that did not exist before. On cancel the
                ' snapshot is dropped so FillContentViewGrid skips the focus step.
                _rows = GetKeysFromGrid()
                If newObject.ShowDialog(Lookup) = DialogResult.OK Then
                    Refresh()
                Else
                    _rows = Nothing
                End If
                newObject.Dispose()
            End If
        End Sub

        Private Sub Delete()
            ' Deletes the current selection through the filter, then reloads so the grid reflects
            ' the change.
            MyState.FilterCurrent.DeleteObject(Lookup, MyState.SelectItem)
            Refresh()
        End Sub

        Private Sub ResizeColumn()
            BaseXceedListControl.SetXceedColumnWidth(Lookup.ContentViewGrid.Grid, 11)
        End Sub

        Private Sub SelectItem()
            ' PackageRows is emptied so SelectRows answers from the grid selection.
            MyState.PackageRows.Clear()
            Lookup.DialogResult = DialogResult.OK
            Lookup.Close()
        End Sub

        Private Sub FillContentViewGrid()
            ' The grid stays hidden while settings, columns and data are rebuilt; analytic columns
            ' come first, followed by the current filter's own columns.
            Lookup.ContentViewGrid.Visible = False
            MyState.GridInf = New GALRIRIX.Common.USettings.GridSettings("Lookup list", String.Empty, String.Empty, True)
            Dim columnsLookup As List(Of ColumnInfo) = LookupFilter.ColumnsAnalytics.ToList
            If Not IsNothing(MyState.FilterCurrent) Then
                columnsLookup.AddRange(MyState.FilterCurrent.Columns.ToList())
            End If
            GridHelper.FillGridSettings(MyState.GridInf, columnsLookup)

            Lookup.ContentViewGrid.DataLoad(MyState.GridInf, Me, MyState.Source, False)

            ' Cursor, loading indicator and column resize are skipped in test mode.
            If Not MyState.Settings.IsUnderTesting Then
                Lookup.ContentViewGrid.Cursor = Cursors.Arrow
                Lookup.ContentViewGrid.EndLoading()
                DoCommand("ResizeCtrl")
            End If

            ' _rows is non-null only after a Create whose dialog ended with OK.
            If Not _rows Is Nothing Then
                SetFocus()
            End If
            Lookup.ContentViewGrid.Visible = True
        End Sub

        Public Sub New(ByVal view As IView)
            MyBase.New(view)
            InitSearch()
        End Sub

        Private Sub InitSearch()
            _searchService = New LookupDataBaseSearcher()
            ' Service, search thread, asynchronous dispatcher and search spec are chained; the
            ' spec's request dispatcher becomes _searcher.
            _dispatcher = New AsynchronousDispatcher(New SearchThread(_searchService))
            SetDispatcher(New SearchSpec("параллельный", Me._dispatcher).RequestDispatcher)
        End Sub

        Private Sub SetDispatcher(ByVal searcher As IRevisionedRequestDispatcher)
            ' The old searcher's handler is removed first so it cannot keep delivering results
            ' into this controller.
            If Me._searcher IsNot Nothing Then
                CType(Me._searcher, IDispatcher).OnFindPortion = Nothing
            End If
            Me._searcher = searcher
            CType(Me._searcher, IDispatcher).OnFindPortion = AddressOf OnFoundChunk
        End Sub

        Private Sub OnFoundChunk(ByVal revision As Integer, ByVal result As Object)
            With Me
                Try
                    ' Messages are pumped until the form has a handle, returning if the form is
                    ' disposed meanwhile; all grid work then runs inside Invoke on the form's
                    ' thread.
                    While Not Lookup.IsHandleCreated
                        If Lookup.IsDisposed Then Return
                        Application.DoEvents()
                    End While
                    Lookup.Invoke(New MethodInvoker(Sub()
                                                        ' A table with its row list is a complete result and
                                                        ' is accepted whatever its revision; other results
                                                        ' are portions and are dropped unless their revision
                                                        ' is the searcher's current one, so output from a
                                                        ' superseded search never mixes into a newer one.
                                                        Dim isFullSource = TypeOf result Is KeyValuePair(Of DataTable, ArrayList)

                                                        If revision = CType(_searcher, IRevisionedRequest).Revision OrElse isFullSource Then
                                                            Lookup.ContentViewGrid.Grid.SuspendLayout()
                                                            Try
                                                            If isFullSource Then
                                                                Dim dataSource = CType(result, KeyValuePair(Of DataTable, ArrayList))
                                                                ' The table is copied and the list shallow-cloned,
                                                                ' so the grid works on its own instances.
                                                                MyState.Source = dataSource.Key.Copy()
                                                                MyState.ArrRows = CType(dataSource.Value.Clone(), ArrayList)
                                                                FillContentViewGrid()
                                                            ElseIf Not IsNothing(MyState.Source) Then
                                                                Dim portion = TryCast(result, ICollection(Of KeyValuePair(Of DataRow, DataRow)))
                                                                If Not IsNothing(portion) Then
                                                                    For Each item In portion
                                                                        Me.MyState.Source.Rows.Add(item.Key.ItemArray)
                                                                        MyState.ArrRows.Add(item.Value)
                                                                    Next
                                                                End If
                                                            End If
                                                            Catch ex As Exception
                                                                Alert.ShowErrorBox(ex)
                                                                Lookup.ContentViewGrid.Visible = True
                                                            Finally
                                                                Me.Lookup.ContentViewGrid.Grid.ResumeLayout()
                                                            End Try
                                                        End If
                                                    End Sub))
                Catch dispose As ObjectDisposedException
                    logger.Debug(dispose)
                Catch invalExc As InvalidOperationException
                    logger.Debug(invalExc)
                Catch nullExc As NullReferenceException
                    logger.Debug(nullExc)
                End Try
            End With
        End Sub

        ''' <summary>
        ''' Makes current the grid row whose key is the first one missing from the snapshot taken in
        ''' Create. A key joins the filter's column values in column order, e.g. Code 7 and Name
        ''' Bolt give 7Bolt. The snapshot is cleared afterwards whether or not a row was found.
        ''' </summary>
        Private Sub SetFocus()
            Dim newRow = GetKeysFromGrid()
            Dim newKey = newRow.Except(_rows).FirstOrDefault()
            Dim strNewRow = Lookup.ContentViewGrid.Grid.DataRows.Cast(Of Xceed.Grid.DataRow)().FirstOrDefault(
                Function(row)
                    Dim key As New StringBuilder()
                    For index = 0 To MyState.FilterCurrent.Columns.Count() - 1
                        key.Append(row.Cells(MyState.FilterCurrent.Columns(index).FieldName).Value.ToString())
                    Next
                    Return key.ToString() = newKey
                End Function)
            If Not strNewRow Is Nothing Then
                MovingToKey(strNewRow)
                Lookup.ContentViewGrid.Focus()
            End If

            _rows = Nothing
        End Sub

        Private Sub MovingToKey(row As Xceed.Grid.DataRow)
            Lookup.ContentViewGrid.SetCurrentRow(row)
        End Sub

        ''' <summary>
        ''' Builds the same concatenated key as SetFocus for every grid row, in grid order.
        ''' </summary>
        Private Function GetKeysFromGrid() As List(Of String)
            Dim keys = Lookup.ContentViewGrid.Grid.DataRows.Cast(Of Xceed.Grid.DataRow)().Select(
                Function(row)
                    Dim key As New StringBuilder()
                    For index = 0 To MyState.FilterCurrent.Columns.Count() - 1
                        key.Append(row.Cells(MyState.FilterCurrent.Columns(index).FieldName).Value.ToString())
                    Next
                    Return key.ToString()
                End Function).ToList()
            Return keys
        End Function

        ''' <summary>
        ''' Makes the first row current and marks the result OK without closing the form.
        ''' </summary>
        Public Sub SelectFirst()
            Lookup.ContentViewGrid.SelectFirst()
            Lookup.DialogResult = DialogResult.OK
        End Sub

    End Class

    ''' <summary>
    ''' Per-form state of the light lookup: the chosen filter, the loaded data and the mapping from
    ''' grid rows to result rows that the controller fills.
    ''' </summary>
    Public Class LightLookupState
        Inherits BaseState
        Implements ILookupState


        Private _flashSource As DataTable
        Public ReadOnly Settings As LookupSettings
        Public ReadOnly FilterCurrent As LookupFilter

        Public Property Source As DataTable Implements ILookupState.Source
            Get
                Return _flashSource
            End Get
            Set(value As DataTable)
                _flashSource = value
            End Set
        End Property

        ''' <summary>
        ''' ArrRows(i) is the result row for row i of Source; FindRow relies on this order.
        ''' </summary>
        Public ArrRows As New ArrayList
        Public GridInf As GALRIRIX.Common.USettings.GridSettings

        Public ReadOnly Property IsCreate As Boolean
            Get
                Return FilterCurrent.IsCreateNewObject
            End Get
        End Property

        Public ReadOnly Property IsSelected() As Boolean
            Get
                Return Not CurrentRow Is Nothing
            End Get
        End Property


        Public ReadOnly Property Controller() As LightLookupController
            Get
                Return CType(Lookup.Controller, LightLookupController)
            End Get
        End Property

        ''' <summary>
        ''' Maps the current grid row to its index in the grid's table, then to the matching stored
        ''' row, e.g. table index 2 with five entries in ArrRows returns ArrRows(2).
        ''' </summary>
        Public ReadOnly Property SelectItem() As DataRow Implements ILookupState.SelectItem
            Get
                If CurrentRow Is Nothing Then
                    Return Nothing
                End If
                Return FindRow(Table.Rows.IndexOf(CType(CurrentRow.SourceObject, DataRowView).Row))
            End Get
        End Property

        ''' <summary>
        ''' With getIncludingAnalytics set and PackageRows non-empty, that list is returned as is;
        ''' otherwise each selected grid row is mapped through FindRow, and Nothing is returned when
        ''' the grid has no selection collection.
        ''' </summary>
        Public ReadOnly Property SelectRows(ByVal getIncludingAnalytics As Boolean) As ArrayList Implements ILookupState.SelectRows
            Get
                If getIncludingAnalytics AndAlso _packageRows.Count > 0 Then
                    Return PackageRows
                End If
                Dim result = New ArrayList

                If Not IsNothing(Lookup.ContentViewGrid.Grid.SelectedRows) Then
                    For Each gridRow As Xceed.Grid.DataRow In Lookup.ContentViewGrid.Grid.SelectedRows
                        result.Add(FindRow(CType(gridRow.GridControl.DataSource, DataTable).Rows.IndexOf(CType(gridRow.SourceObject, DataRowView).Row)))
                    Next
                    Return result
                End If
                Return Nothing
            End Get
        End Property

        Private ReadOnly Property Lookup() As FormLightLookup
            Get
                Return CType(View, FormLightLookup)
            End Get
        End Property

        Private ReadOnly Property CurrentRow() As Xceed.Grid.DataRow
            Get
                Return CType(Lookup.ContentViewGrid.Grid.CurrentRow, Xceed.Grid.DataRow)
            End Get
        End Property

        ''' <summary>
        ''' Usable only while a row is current, since it reads the table bound to that row's grid.
        ''' </summary>
        Private ReadOnly Property Table As DataTable
            Get
                Return CType(CurrentRow.GridControl.DataSource, DataTable)
            End Get
        End Property

        Private ReadOnly _packageRows As New ArrayList

        Public ReadOnly Property PackageRows As ArrayList
            Get
                Return _packageRows
            End Get
        End Property


        Public Sub New(ByVal view As IView, ByVal settings As LookupSettings)
            MyBase.New(view)
            Me.Settings = settings
            ' FilterDefault takes precedence; otherwise the first configured filter is used, which
            ' is Nothing when none exist. IsMultiSelect chooses extended selection, otherwise a
            ' single row.
            If Me.Settings.FilterDefault Is Nothing Then
                FilterCurrent = settings.Filters.FirstOrDefault
            Else
                FilterCurrent = Me.Settings.FilterDefault
            End If

            Lookup.ContentViewGrid.Grid.SelectionMode = CInt(IIf(settings.IsMultiSelect, SelectionMode.MultiExtended, SelectionMode.One))
        End Sub

        Private Function FindRow(ByVal index As Integer) As DataRow
            ' Table indexes covered by ArrRows map to its rows. Beyond its count, the row comes
            ' from the grid's own table.
            If ArrRows.Count > index Then
                Return CType(ArrRows.Item(index), DataRow)
            End If
            Return Table.Rows(index)
        End Function
    End Class
End Namespace
