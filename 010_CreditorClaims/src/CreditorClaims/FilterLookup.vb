' Returns the first filter in the list whose Name equals filterName exactly, or Nothing. Every
' list item must be a NamedCustomDBFilter.
Imports GALRIRIX.Filters.Interface

Namespace CreditorClaims
Public Class FilterLookup
    Public Shared Function FindFilterByName(filterName As String, filters As IList) As NamedCustomDBFilter
        For Each _filter As NamedCustomDBFilter In filters
            If _filter.Name = filterName Then
                Return _filter
            End If
        Next
        Return Nothing
    End Function

End Class
End Namespace
