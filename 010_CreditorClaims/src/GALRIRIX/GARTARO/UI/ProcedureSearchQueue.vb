' Runs procedure searches on a BackgroundWorker and keeps at most one search string waiting while
' a search runs. Enqueue replaces any waiting string and starts the worker if it is idle. The work
' handler takes that string, picks a matcher from its characters and a setting, then filters the
' full list. The completion handler raises SearchCompleted and starts the worker again if a newer
' string arrived in the meantime. The queue is locked because both the worker and the caller touch
' it.
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports log4net

Namespace GALRIRIX.GARTARO.UI
Public Class ProcedureSearchQueue
    Implements IDisposable

    ''' <summary>
    ''' Holds at most one string because Enqueue clears it before adding. Typing "a", "ab", "abc"
    ''' during one search leaves only "abc" to run next.
    ''' </summary>
    Private ReadOnly _queue As Queue(Of String) = New Queue(Of String)
    Private ReadOnly _searchBgw As BackgroundWorker
    Private ReadOnly _allProcedures As IList(Of ProcedureItem)
    Private ReadOnly _log As ILog = LogManager.GetLogger(GetType(ProcedureSearchQueue))

    Public Event SearchCompleted As Action(Of IList(Of ProcedureItem))

    Public ReadOnly Property IsSearching As Boolean
        Get
            Return _isSearching
        End Get
    End Property

    ''' <summary>
    ''' Set when Enqueue starts the worker. Cleared only when a run ends with nothing waiting, is
    ''' cancelled, or fails.
    ''' </summary>
    Private _isSearching As Boolean = False

    Public Sub New(allProcedures As IList(Of ProcedureItem))
        _allProcedures = allProcedures

        _searchBgw = New BackgroundWorker
        _searchBgw.WorkerSupportsCancellation = True
        AddHandler _searchBgw.DoWork, AddressOf SearchProcedures_Work
        AddHandler _searchBgw.RunWorkerCompleted, AddressOf SearchProcedures_Completed
    End Sub

    Public Sub Enqueue(searchString As String)
        SyncLock _queue
            _queue.Clear()
            _queue.Enqueue(searchString)
        End SyncLock
        ' While a search runs, the new string only waits, and the completion handler starts it
        ' later. This avoids calling RunWorkerAsync on a busy worker.
        If Not _isSearching Then
            _isSearching = True
            _searchBgw.RunWorkerAsync()
        End If
    End Sub

    ''' <summary>
    ''' Returns String.Empty when the queue is empty, and the work handler treats that as "return
    ''' everything".
    ''' </summary>
    Private Function Dequeue() As String
        SyncLock _queue
            If _queue.Count > 0 Then
                Return _queue.Dequeue()
            End If
            Return String.Empty
        End SyncLock
    End Function

    Private Function GetQueueCount() As Integer
        SyncLock _queue
            Return _queue.Count
        End SyncLock
    End Function

    ''' <summary>
    ''' Only asks for cancellation. The work loop checks for it between items, and a cancelled run
    ''' raises no event. Any waiting string stays queued until the next Enqueue replaces it.
    ''' </summary>
    Public Sub Cancel()
        If _searchBgw.IsBusy Then
            _searchBgw.CancelAsync()
        End If
    End Sub

    Private disposedValue As Boolean
    ''' <summary>
    ''' Removes both handlers and disposes the worker only on the first call. The disposing flag is
    ''' not read.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            RemoveHandler _searchBgw.DoWork, AddressOf SearchProcedures_Work
            RemoveHandler _searchBgw.RunWorkerCompleted, AddressOf SearchProcedures_Completed
            _searchBgw.Dispose()
        End If
        Me.disposedValue = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' An empty string returns the full list unfiltered. Otherwise each procedure is tested with
    ''' the chosen matcher. If a cancel is pending, the partial result is replaced with the full
    ''' list and the run is marked cancelled.
    ''' </summary>
    Private Sub SearchProcedures_Work(sender As Object, e As DoWorkEventArgs)
        Dim searchText = Dequeue()
        Dim result As List(Of ProcedureItem)
        Dim method = GetSearchMethod(searchText)
        If String.IsNullOrEmpty(searchText) Then
            result = _allProcedures
        Else
            result = New List(Of ProcedureItem)
            For Each procedure As ProcedureItem In _allProcedures
                If _searchBgw.CancellationPending Then
                    result = _allProcedures
                    e.Cancel = True
                    Exit For
                End If
                If method(searchText, procedure) Then
                    result.Add(procedure)
                End If
            Next
        End If
        e.Result = result
    End Sub

    ''' <summary>
    ''' Picks a matcher from the string's characters. ASearchProceduresFromStrBegin chooses prefix
    ''' (StartsWith) or substring (Contains) matching. Example: "7701" is all digits and uses the
    ''' Inn/Ogrn/Snils matchers. "123-456 789" has only digits, hyphens and spaces and uses
    ''' FormattedSnils. "Ivanov" uses Title.
    ''' </summary>
    Private Function GetSearchMethod(searchString As String) As Func(Of String, ProcedureItem, Boolean)
        If searchString Is Nothing Then
            searchString = String.Empty
        End If
        ' hasLettersOrSymbol is True only when every character is a digit. hasLetters is True when
        ' only digits, hyphens and spaces occur. An empty string makes both True.
        Dim hasLettersOrSymbol As Boolean = Regex.Matches(searchString, "[^0-9]").Count = 0
        Dim hasLetters As Boolean = Regex.Matches(searchString, "[^0-9- ]").Count = 0
        Dim method As Func(Of String, ProcedureItem, Boolean)

        If Common.Settings.Instance.ASearchProceduresFromStrBegin Then
            If hasLettersOrSymbol Then
                method = AddressOf StartsWithByInnOgrnSnils
            ElseIf hasLetters Then
                method = AddressOf StartsWithByFormattedSnils
            Else
                method = AddressOf StartsWithByTitle
            End If
        Else
            If hasLettersOrSymbol Then
                method = AddressOf ContainsByInnOgrnSnils
            ElseIf hasLetters Then
                method = AddressOf ContainsByFormattedSnils
            Else
                method = AddressOf ContainsByTitle
            End If
        End If
        Return method
    End Function

    ''' <summary>
    ''' Title matching ignores case under the current culture. The identifier matchers below use the
    ''' plain overloads.
    ''' </summary>
    Private Function ContainsByTitle(searchStr As String, procedure As ProcedureItem) As Boolean
        Return procedure.Title.IndexOf(searchStr, StringComparison.CurrentCultureIgnoreCase) <> -1
    End Function

    ''' <summary>
    ''' Inn is checked for every procedure, Ogrn only for organizations, and Snils only for
    ''' non-organizations.
    ''' </summary>
    Private Function ContainsByInnOgrnSnils(searchStr As String, procedure As ProcedureItem) As Boolean
        Return procedure.Inn.Contains(searchStr) OrElse
               (procedure.IsOrganization AndAlso procedure.Ogrn.Contains(searchStr)) OrElse
               ((Not procedure.IsOrganization) AndAlso procedure.Snils.Contains(searchStr))
    End Function

    Private Function ContainsByFormattedSnils(searchStr As String, procedure As ProcedureItem) As Boolean
        Return (Not procedure.IsOrganization) AndAlso procedure.FormattedSnils.Contains(searchStr)
    End Function

    Private Function StartsWithByTitle(searchStr As String, procedure As ProcedureItem) As Boolean
        Return procedure.Title.StartsWith(searchStr, StringComparison.CurrentCultureIgnoreCase)
    End Function

    Private Function StartsWithByInnOgrnSnils(searchStr As String, procedure As ProcedureItem) As Boolean
        Return procedure.Inn.StartsWith(searchStr) OrElse
               (procedure.IsOrganization AndAlso procedure.Ogrn.StartsWith(searchStr)) OrElse
               ((Not procedure.IsOrganization) AndAlso procedure.Snils.StartsWith(searchStr))
    End Function

    Private Function StartsWithByFormattedSnils(searchStr As String, procedure As ProcedureItem) As Boolean
        Return (Not procedure.IsOrganization) AndAlso procedure.FormattedSnils.StartsWith(searchStr)
    End Function

    ''' <summary>
    ''' Runs after each worker pass. On success it raises the result, or an empty list if the result
    ''' is missing or not a List. It then restarts the worker if a newer string was queued.
    ''' Cancellation or an error just stops the search, and errors are logged.
    ''' </summary>
    Private Sub SearchProcedures_Completed(sender As Object, e As RunWorkerCompletedEventArgs)
        If e.Error Is Nothing Then
            If Not e.Cancelled Then
                Dim searchResult As List(Of ProcedureItem) = Nothing
                If e.Result IsNot Nothing Then
                    searchResult = TryCast(e.Result, List(Of ProcedureItem))
                End If
                If searchResult Is Nothing Then
                    searchResult = New List(Of ProcedureItem)
                End If
                RaiseEvent SearchCompleted(searchResult)

                If GetQueueCount() > 0 Then
                    _searchBgw.RunWorkerAsync()
                Else
                    _isSearching = False
                End If
            Else
                _isSearching = False
            End If
        Else
            _log.Error("Произошла ошибка во время поиска процедур", e.Error)
            _isSearching = False
        End If
    End Sub
End Class
End Namespace
