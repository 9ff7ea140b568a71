Imports GALRIRIX.GARTARO.UIBase

Namespace CreditorClaims
''' <summary>A list grid that shows only the rows its Filter lets through (all rows without one).</summary>
Public Class FilterableXceedListControl
    Inherits BaseXceedListControl

    Private _filter As Func(Of Xceed.Grid.DataRow, Boolean)

    Public Property Filter As Func(Of Xceed.Grid.DataRow, Boolean)
        Get
            Return _filter
        End Get
        Set(ByVal value As Func(Of Xceed.Grid.DataRow, Boolean))
            _filter = value
            For Each row As Xceed.Grid.DataRow In Grid.DataRows
                row.Visible = _filter Is Nothing OrElse _filter(row)
            Next
        End Set
    End Property

End Class
End Namespace
