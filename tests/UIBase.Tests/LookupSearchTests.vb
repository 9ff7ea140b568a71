' Checks that the asynchronous lookup search drops a request overtaken by a newer one. A
' SearchSpec over an AsynchronousDispatcher searches an in-memory table, and found rows come back
' through OnFindPortion tagged with a revision number. Two conditions set back to back must yield
' rows only for the later one.
Imports System.Threading
Imports GALRIRIX.GARTARO.SharpUtils.AsyncSearch
Imports GALRIRIX.GARTARO.UIBase.Lookup.Searcher

Public Class LookupSearchTests

    ''' <summary>
    ''' As the lookup controllers join it: a SearchSpec over one dispatcher, the search text set on
    ''' its request; text changed within the pause is searched once, at its last state.
    ''' </summary>
    <Fact>
    Public Sub TextTypedQuicklyIsSearchedOnlyAtItsLastState()
        Dim table As New DataTable()
        table.Columns.Add("name")
        For Each name As String In {"Ромашка", "Рога и копыта", "Василёк"}
            table.Rows.Add(name)
        Next

        Dim found As New List(Of KeyValuePair(Of Integer, String))
        Using done As New ManualResetEvent(False),
              dispatcher As New AsynchronousDispatcher(New SearchThread(New SynchronousSearcher(table.Rows)))
            Dim request As IRevisionedRequestDispatcher = New SearchSpec("параллельный", dispatcher).RequestDispatcher
            ' The callback may run on the search thread, so found is locked, and done is set once
            ' rows tagged with revision 2 arrive.
            request.OnFindPortion = Sub(revision As Integer, portion As Object)
                                        SyncLock found
                                            For Each row As DataRow In CType(portion, IList(Of DataRow))
                                                found.Add(New KeyValuePair(Of Integer, String)(revision, CStr(row("name"))))
                                            Next
                                            If found.Any(Function(f) f.Key = 2) Then done.Set()
                                        End SyncLock
                                    End Sub
            request.Conditions = "ром"
            ' Set at once after the first value, so the test expects the first value to be
            ' dropped; "ВАС" must match "Василёк" despite the case.
            request.Conditions = "ВАС"
            ' Fails instead of hanging if revision 2 never arrives within five seconds.
            Assert.True(done.WaitOne(5000))
        End Using

        Assert.Equal({"Василёк"}, found.Where(Function(f) f.Key = 2).Select(Function(f) f.Value).ToArray())
        ' Revision 1 ("ром") would have matched "Ромашка", so it must have been dropped without
        ' being searched.
        Assert.DoesNotContain(found, Function(f) f.Key = 1)
    End Sub

End Class
