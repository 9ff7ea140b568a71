Imports Xceed.Grid

Namespace CreditorClaims
''' <summary>The state of the manager list: the current row, the search hits and the manager last saved (LastSavedManagerId).</summary>
Public Class ManagerState
    Inherits BaseState

    Public CurrentRow As Xceed.Grid.DataRow

    Public FoundRowsCount As Integer

    ''' <summary>The manager the last edit saved; the list selects it again after reloading.</summary>
    Public LastSavedManagerId As Guid = Guid.Empty

    Public Sub New(ByVal view As IView)
        MyBase.New(view)
    End Sub

    ''' <summary>The manager of the current row, read from the bound table (the grid keeps only its configured columns); Guid.Empty when no row is current.</summary>
    Public ReadOnly Property ManagerID() As Guid
        Get
            If CurrentRow Is Nothing Then Return Guid.Empty
            Return CType(CType(CurrentRow.SourceObject, System.Data.DataRowView).Row, GALRIRIX.GARTARO.Data.ManagerDS.ManagerRow).manager_id
        End Get
    End Property
End Class
End Namespace
