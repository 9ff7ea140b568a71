Imports Xceed.Grid

Namespace CreditorClaims
''' <summary>The state of the procedure type lookup: the row chosen in its grid.</summary>
Public Class ProcedureListLookupState
    Inherits BaseState

    Public SelectedRow As Xceed.Grid.DataRow

    Public Sub New(ByVal view As IView)
        MyBase.New(view)
    End Sub

    ''' <summary>The procedure type of the chosen row; Guid.Empty when no row is chosen.</summary>
    Public ReadOnly Property ProcedureID() As Guid
        Get
            If SelectedRow Is Nothing Then Return Guid.Empty
            Return DirectCast(CType(SelectedRow, CellRow).Cells("procedure_id").Value, Guid)
        End Get
    End Property
End Class
End Namespace
