' Request-history grid state that only passes its view to the base grid state.
Imports System.Windows.Forms

Namespace CourtRecords
Public Class RequestHistoryState
    Inherits CreditorClaims.AnalyticsRequestHistoryGrid

    Public Sub New(view As GALRIRIX.Common.UI.Base.IView)
        MyBase.New(view)

    End Sub

End Class
End Namespace
