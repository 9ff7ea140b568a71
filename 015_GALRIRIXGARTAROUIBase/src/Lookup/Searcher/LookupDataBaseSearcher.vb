' Searches the rows of a lookup loaded from its LookupFilter, using a table built from the
' filter's columns plus the shared analytics columns. LoadDataSearch only stores the filter and
' discards earlier results, and the first Find afterwards builds the table along with a list of
' the source rows in the same order. Find is an iterator: it yields Nothing first, then the table
' with its source rows when newly built, then each non-Nothing result LocalFind produces for a row
' pair, and last the collected portion. Dispose sets a flag that stops both the table build and
' the search.
Imports GALRIRIX.GARTARO.SharpUtils.AsyncSearch
Imports GALRIRIX.Common.UI.Grids
Imports log4net
Imports GALRIRIX.GARTARO.Common

Namespace Lookup.Searcher
    Partial Public Class LookupDataBaseSearcher : Implements ISearcher
        Private Const MaxNumberOfRowsOnOnePath As Integer = 1000

        ''' <summary>
        ''' Source rows in the same order as the table rows, so index i in both refers to the same
        ''' record; it stays Nothing until a row is added.
        ''' </summary>
        Private Property _arrRows As ArrayList
        Private ReadOnly _log4Net As log4net.ILog = LogManager.GetLogger("LookupDataBaseSearcher")
        Dim _tableOutSearch As DataTable = Nothing
        Dim _filterLookup As LookupFilter
        ''' <summary>
        ''' Set by Dispose and checked during the build and the search; nothing here clears it, so
        ''' once it is set this instance stops searching for good.
        ''' </summary>
        Dim cancelFindStatus As Boolean = False
        Public Sub LoadDataSearch(ByVal filter As LookupFilter)
            Me._filterLookup = filter
            ' Clearing both makes the next Find rebuild from the new filter.
            _tableOutSearch = Nothing
            _arrRows = Nothing
        End Sub

        Public Iterator Function Find(otxt) As System.Collections.IEnumerable Implements ISearcher.Find
            ' Every enumeration starts with a Nothing element, followed by a 10 ms pause.
            Yield Nothing
            System.Threading.Thread.Sleep(10)

            Dim txt As String = CType(otxt, String)

            ' The first search after LoadDataSearch builds the table and hands it on whole; with no
            ' text that is the whole result, and an empty table has nothing to search.
            If _tableOutSearch Is Nothing Then
                _tableOutSearch = CommonLoadData(_filterLookup)
                ' With no rows loaded, _arrRows is still Nothing, so an empty list is handed on
                ' instead.
                Yield New KeyValuePair(Of DataTable, ArrayList)(_tableOutSearch, If(_arrRows, New ArrayList()))
                If String.IsNullOrEmpty(txt) Then Return
            End If
            ' This return also keeps the loop below from reading _arrRows when no row has created
            ' it.
            If _tableOutSearch.Rows.Count = 0 Then Return

            Const maxNumberIterationsInMemory As Integer = 100000000

            Dim inmemoryIteration As Integer = 0
            Dim portion As New List(Of KeyValuePair(Of DataRow, DataRow))()

            While inmemoryIteration < maxNumberIterationsInMemory ' сделано ограничение по количеству итераций для предотвращения зацикливания
                If cancelFindStatus Then
                    Return
                End If

                ' Each table row is paired with the source row at the running index, and because
                ' both lists grow together, one pass covers every pair once.
                For Each row As DataRow In _tableOutSearch.Rows

                    Dim rowSource As DataRow

                    ' Example: with _arrRows.Count = 3, indexes 0 to 2 go through the text
                    ' search. At the next pass the last portion is yielded and the search ends.
                    If _arrRows.Count <= inmemoryIteration Then
                        ' строк больше нет, перестаем писать в массив
                        Yield portion
                        Return
                    End If

                    rowSource = DirectCast(_arrRows(inmemoryIteration), DataRow)

                    ' LocalFind receives portion and fills it; only non-Nothing results are
                    ' yielded, each followed by a 100 ms pause.
                    For Each enumerable As IEnumerable In FindRowsByText(row, rowSource, txt, portion, _filterLookup.Columns)
                        If (enumerable Is Nothing = False) Then

                            If cancelFindStatus Then
                                Return
                            End If

                            Yield enumerable
                            System.Threading.Thread.Sleep(100)
                        End If
                    Next

                    inmemoryIteration += 1
                Next
            End While
        End Function

        Private Iterator Function FindRowsByText(ByVal row As DataRow, ByVal rowSource As DataRow, ByVal txt As String, ByVal portion As ICollection(Of KeyValuePair(Of DataRow, DataRow)), ByVal columns As ColumnInfo()) As IEnumerable
            For Each enumerable As Object In LocalFind(row, rowSource, txt, portion, columns)
                Yield enumerable
            Next
        End Function

        Private Function CommonLoadData(ByVal filter As LookupFilter) As DataTable
            Dim tableOut As New DataTable()

            ' The filter's columns come first, then the analytics ones; ProcessColumn skips a name
            ' already present, so a shared name keeps the type of its first occurrence.
            If Not IsNothing(filter) Then
                For Each column As ColumnInfo In filter.Columns
                    ProcessColumn(tableOut, column)
                Next
            End If

            For Each column As ColumnInfo In LookupFilter.ColumnsAnalytics
                ProcessColumn(tableOut, column)
            Next

            Dim tableForeingKey As DataTable
            If Not IsNothing(filter) Then
                tableForeingKey = filter.LoadData()
            Else
                ' With no filter, the empty table gives ProcessTable no rows, so it never reads
                ' the missing filter's columns.
                tableForeingKey = New DataTable()
            End If

            ' A filter that returns Nothing leaves the table with columns only.
            If tableForeingKey Is Nothing = False Then
                ProcessTable(tableOut, tableForeingKey, filter)
            End If

            Return tableOut
        End Function

        Private Sub ProcessColumn(ByVal tableOut As DataTable, ByVal columnInfo As ColumnInfo)
            ' Алгоритм на случай когда в разных фильтрах одинаковые колонки
            If columnInfo.ColumnType = GridColumnTypes.CheckBox Then
                If tableOut.Columns.IndexOf(columnInfo.FieldName) < 0 Then
                    ' CheckBox columns are typed Boolean so that rows can hold True, while other
                    ' columns get the DataTable default type, String.
                    tableOut.Columns.Add(columnInfo.FieldName, GetType(Boolean))
                End If
            Else
                If tableOut.Columns.IndexOf(columnInfo.FieldName) < 0 Then
                    tableOut.Columns.Add(columnInfo.FieldName)
                End If
            End If
        End Sub

        Private Sub ProcessTable(ByVal tableOut As DataTable, ByVal tableIn As DataTable, ByVal filter As LookupFilter)
            For Each rowForeingKry As DataRow In tableIn.Rows
                If cancelFindStatus Then
                    Exit For
                End If

                Dim tableOutRow As DataRow = tableOut.NewRow()
                For Each columnInfo As ColumnInfo In filter.Columns
                    ' Values are copied by field name, so each filter column must exist in the
                    ' loaded table or the read throws.
                    tableOutRow(columnInfo.FieldName) = rowForeingKry(columnInfo.FieldName)
                Next

                For Each column As ColumnInfo In LookupFilter.ColumnsAnalytics
                    If column.ColumnType = GridColumnTypes.CheckBox Then
                        ' Analytics checkbox columns start as True, and the other analytics
                        ' columns start empty.
                        tableOutRow(column.FieldName) = True
                    Else
                        tableOutRow(column.FieldName) = [String].Empty
                    End If
                Next

                If IsNothing(_arrRows) Then
                    _arrRows = New ArrayList()
                End If

                ' Each output row and its source row are appended in the same step, so a cancel
                ' between rows leaves both lists the same length.
                tableOut.Rows.Add(tableOutRow)

                _arrRows.Add(rowForeingKry)
            Next
        End Sub

        Public Sub Dispose() Implements ISearcher.Dispose
            cancelFindStatus = True
        End Sub

        Public Property EnableSearch() As Boolean Implements ISearcher.EnableSearch

    End Class
End Namespace
