Imports GALRIRIX.GARTARO.UIBase.Entities
Imports System.Linq
Imports System.ComponentModel
Imports GALRIRIX.Common.Utils.Extensions

Namespace Lookup.Searcher
    Partial Public Class LookupAnalyticsSearcher
        Implements SharpUtils.AsyncSearch.ISearcher

        ''' <summary>
        ''' This is an iterator, so the checks run only when the result is enumerated. It yields at
        ''' most one element: the whole search result as a single item, not each match. It yields
        ''' nothing when there is no api, search is off, or the searcher was disposed.
        ''' </summary>
        Public Iterator Function Search(ByVal objSearch As Object) As IEnumerable(Of Object) Implements SharpUtils.AsyncSearch.ISearcher.Search
            If Not IsNothing(api) AndAlso EnableSearch AndAlso Not cancelFindStatus Then
                Yield AnalyticsContactToRowTable(api.Search(CStr(objSearch), New Analytics.API.ContactAPI.SearchOptions With {.Category = _filterLookup.Analytics.CategorySearch}))
            End If
        End Function

    End Class


End Namespace
