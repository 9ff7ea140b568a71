' Supplies a grid with the current user's in-progress analytics queries, keyed by
' analytics_query_id and filled only while the current section is "AnalyticsRequestHistory".
Namespace CreditorClaims
Public Class AnalyticsRequestHistoryGrid
	Inherits GridViewState

	Public Sub New(ByVal view As GALRIRIX.Common.UI.Base.IView)
		MyBase.New(view)
	End Sub

    Public Overrides ReadOnly Property DataSource() As System.Data.DataTable

        Get
            Dim dt As DataTable = Nothing
            Select Case GARTAROState.CurrentSection
                Case "AnalyticsRequestHistory"
                    dt = GALRIRIX.GARTARO.Data.AnalyticsQueryBO.GetByAccessAndEmail(GALRIRIX.GARTARO.Common.AnalyticsState.InProgress, GALRIRIX.GARTARO.Common.Settings.Instance.ALastUserEmail).AnalyticsQuery
            End Select
            ' In any other section no query runs, and Nothing is returned before any column is
            ' touched.
            If dt Is Nothing Then Return dt
            ' Each read queries again and builds a fresh table, so the column is not already
            ' present; image_status starts as a copy of status in every row.
            dt.Columns.Add("image_status")
            For Each plagin As DataRow In dt.Rows
                plagin("image_status") = plagin("status")
            Next
            Return dt
        End Get
    End Property

	Public Overrides Sub ClearDataSource()
	End Sub

    Public Overrides ReadOnly Property IndexColumnName() As String
        Get
            Return "analytics_query_id"
        End Get
    End Property

End Class
End Namespace
