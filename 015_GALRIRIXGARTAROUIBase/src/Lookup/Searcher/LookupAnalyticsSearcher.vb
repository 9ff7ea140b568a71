' Turns contact search results into DataRows for a lookup grid. LoadDataSearch must run first: it
' stores the API and the filter, caps results at 25 and builds an empty table from the filter's
' columns followed by the shared analytics columns. Find then runs one Search when it is
' enumerated and yields a single element, a list of rows made from that table but never added to
' it.
Imports GALRIRIX.GARTARO.Analytics.API
Imports GALRIRIX.GARTARO.SharpUtils.AsyncSearch
Imports GALRIRIX.GARTARO.Analytics.Serialization
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.UIBase.Lookup
Imports GALRIRIX.Common.UI.Grids

Namespace Lookup.Searcher
    Partial Public Class LookupAnalyticsSearcher : Implements ISearcher
        Private m_enableSearch As Boolean

        Property EnableSearch() As Boolean Implements ISearcher.EnableSearch
            Get
                Return m_enableSearch
            End Get
            Set(ByVal value As Boolean)
                m_enableSearch = value
            End Set
        End Property

        Dim api As LookupAnalyticsAPI

        Dim _tableOutSearch As DataTable
        Dim _filterLookup As LookupFilter

        Sub LoadDataSearch(ByVal api As LookupAnalyticsAPI, ByVal filter As LookupFilter)
            Me.api = api

            Me._filterLookup = filter

            _tableOutSearch = New DataTable()
            ' Overrides any cap set on the API before this call.
            api.MaximumNumberResults = 25

            ' A filter column with the same name as an analytics column makes Columns.Add throw,
            ' so the two sets must not overlap.
            If Not IsNothing(filter) Then
                For Each column As ColumnInfo In filter.Columns
                    _tableOutSearch.Columns.Add(column.FieldName)
                Next

            End If

            For Each column As ColumnInfo In LookupFilter.ColumnsAnalytics
                _tableOutSearch.Columns.Add(column.FieldName)
            Next

        End Sub

        ''' <summary>
        ''' Поиск
        ''' </summary>
        ''' <param name="otxt">Текст поиска </param>
        ''' <returns></returns>
        Public Iterator Function Find(ByVal otxt) As System.Collections.IEnumerable Implements ISearcher.Find
            Dim txt As String = CType(otxt, String)
            Dim contacts As IList(Of ContactLite)

            ' Search runs only once the caller starts enumerating, and always with
            ' SearchOptions.All; empty text or a lost connection gives an empty list.
            contacts = api.Search(txt, ContactAPI.SearchOptions.All)

            ' The whole result is one yielded element, even when it holds no rows.
            Yield AnalyticsContactToRowTable(contacts)
        End Function

        Private Function AnalyticsContactToRowTable(ByVal contactLites As IList(Of ContactLite)) As IEnumerable
            Dim list As New List(Of DataRow)
            For i As Integer = 0 To contactLites.Count - 1
                Dim contactLite As ContactLite = contactLites(i)
                ' NewRow gives a row with the table's schema that stays detached, so the table
                ' itself never fills.
                Dim row As DataRow = _tableOutSearch.NewRow()
                If Not IsNothing(_filterLookup) Then
                    ' The first filter column shows the short title, or the full title when the
                    ' short one is Nothing or empty.
                    row(_filterLookup.Columns(0).FieldName) = IIf(String.IsNullOrEmpty(contactLite.stitle), contactLite.title, contactLite.stitle)
                End If

                ' Each text field maps Nothing to an empty string, so the column holds an empty
                ' string instead of staying DBNull.
                row(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.address) = IIf(contactLite.address Is Nothing = False, contactLite.address, [String].Empty)
                row(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.ogrn) = IIf(contactLite.ogrn Is Nothing = False, contactLite.ogrn, [String].Empty)
                row(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.inn) = IIf(contactLite.inn Is Nothing = False, contactLite.inn, [String].Empty)
                row(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.okpo) = IIf(contactLite.okpo Is Nothing = False, contactLite.okpo, [String].Empty)
                row(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.stitle) = IIf(contactLite.stitle Is Nothing = False, contactLite.stitle, [String].Empty)
                row(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.title) = IIf(contactLite.title Is Nothing = False, contactLite.title, [String].Empty)
                row(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.fio) = IIf(contactLite.fio Is Nothing = False, contactLite.fio, [String].Empty)
                ' id is copied as it is, with no Nothing check.
                row(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.id) = contactLite.id
                row(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.addressf) = IIf(contactLite.addressf Is Nothing = False, contactLite.addressf, [String].Empty)
                row(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.date_reg) = IIf(contactLite.date_reg Is Nothing = False, contactLite.date_reg, [String].Empty)
                row(LookupAnalyticsAPI.LookupAnalyticsColumnInfo.region) = IIf(contactLite.region Is Nothing = False, contactLite.region, [String].Empty)

                list.Add(row)
            Next

            Return list
        End Function

        Private cancelFindStatus As Boolean = False

        Public Sub Dispose() Implements ISearcher.Dispose
            cancelFindStatus = True
        End Sub
    End Class
End Namespace
