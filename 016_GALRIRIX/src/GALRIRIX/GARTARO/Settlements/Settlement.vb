' Gives other code access to settlements: the database path from the shared settings, the selector
' dialog that returns a chosen settlement ID, and shutdown of the shared database connection.
Option Explicit On

Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Settlements

Namespace GALRIRIX.GARTARO.Settlements
Public Module Settlement

    Friend ReadOnly Property DatabasePath() As String
        Get
            Return GALRIRIX.GARTARO.Common.Settings.Instance.AConnectedDBPath
        End Get
    End Property

    ''' <summary>
    ''' Passes on the selector's codes unchanged: -2, 0, -1 or a record ID.
    ''' </summary>
    Function FindByName(ByVal ControlToAdjust As System.Windows.Forms.Control, ByVal Filter As String) As Int64
        Return FormFindSettlement.ShowSelector(ControlToAdjust, Filter)
    End Function

    Sub CloseDatabaseConnection()
        Try
            ' Setting the connection to Nothing makes a repeat call do nothing; errors are
            ' ignored.
            If Not (SettlementData.DatabaseSession._connection Is Nothing) Then
                SettlementData.DatabaseSession._connection.Close()
                SettlementData.DatabaseSession._connection.Dispose()
                SettlementData.DatabaseSession._connection = Nothing
            End If
        Catch
        End Try
    End Sub

End Module
End Namespace
