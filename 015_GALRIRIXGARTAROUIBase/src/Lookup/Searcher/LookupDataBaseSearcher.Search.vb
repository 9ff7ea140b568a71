Imports GALRIRIX.GARTARO.SharpUtils.AsyncSearch
Imports GALRIRIX.Common.UI.Grids

Namespace Lookup.Searcher
    Partial Public Class LookupDataBaseSearcher

        ''' <summary>
        ''' The same results as Find, typed as objects for callers of ISearcher.Search.
        ''' </summary>
        Public Function Search(ByVal objSearch As Object) As IEnumerable(Of Object) Implements ISearcher.Search
            Return Find(objSearch).Cast(Of Object)()
        End Function

        ''' <summary>
        ''' Adds the row with its source row to the portion when one of the filter columns holds
        ''' the text, case aside (empty text matches every row). A full portion is yielded as a
        ''' copy and emptied; otherwise Nothing is yielded.
        ''' </summary>
        Private Iterator Function LocalFind(ByVal row As DataRow, ByVal rowSource As DataRow, ByVal txt As String, ByVal portion As ICollection(Of KeyValuePair(Of DataRow, DataRow)), ByVal columns As ColumnInfo()) As IEnumerable
            Dim lowerText As String = If(txt, String.Empty).ToLower()
            For Each column As ColumnInfo In columns
                If row(column.FieldName).ToString().ToLower().Contains(lowerText) Then
                    portion.Add(New KeyValuePair(Of DataRow, DataRow)(row, rowSource))
                    Exit For
                End If
            Next
            If portion.Count >= MaxNumberOfRowsOnOnePath Then
                Yield New List(Of KeyValuePair(Of DataRow, DataRow))(portion)
                portion.Clear()
            Else
                Yield Nothing
            End If
        End Function

    End Class
End Namespace
