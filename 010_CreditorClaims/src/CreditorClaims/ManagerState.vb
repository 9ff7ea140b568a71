Imports Xceed.Grid

Namespace CreditorClaims
''' <summary>The state of the manager list: the current row, the search hits and the manager last saved (jey).</summary>
Public Class ManagerState
    Inherits BaseState

    Public CurrentRow As Xceed.Grid.DataRow

    Public FoundRowsCount As Integer

    ''' <summary>The manager the last edit saved; the list selects it again after reloading.</summary>
    Public jey As Guid = Guid.Empty

    Public Sub New(ByVal view As IView)
        MyBase.New(view)
    End Sub

    ''' <summary>The manager of the current row; Guid.Empty when no row is current.</summary>
    Public ReadOnly Property ManagerID() As Guid
        Get
            If CurrentRow Is Nothing Then Return Guid.Empty
            Return DirectCast(CType(CurrentRow, CellRow).Cells("manager_id").Value, Guid)
        End Get
    End Property
End Class
End Namespace
