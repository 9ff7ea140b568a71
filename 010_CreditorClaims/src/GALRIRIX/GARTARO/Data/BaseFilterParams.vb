Imports System.Text
Imports GALRIRIX.Filters.Interface

Namespace GALRIRIX.GARTARO.Data
''' <summary>
''' What a grid's filter gives the query of the data layer: the condition (FilterWhere, the
''' prefix and the conditions of the filter joined with AND; empty without any) and its
''' parameters (FilterParams, IDbDataParameters named as the condition names them).
''' </summary>
Public Class BaseFilterParams

    Public Property FilterWhere As String = String.Empty
    Public Property FilterParams As New ArrayList()

    Public Sub New(ByVal filter As NamedCustomDBFilter, ByVal wherePrefix As String)
        If filter Is Nothing OrElse filter.FieldFilters.Count = 0 Then Return
        Dim text As New StringBuilder()
        filter.PrepareWhereCondition(text, Nothing)
        FilterWhere = wherePrefix & text.ToString()
        filter.PrepareParameters(FilterParams)
    End Sub

End Class
End Namespace
