Imports GALRIRIX.GARTARO.UIBase
Imports Xceed.Grid

Namespace CreditorClaims
Public Class ManagerEditState
    Inherits BaseState

    Public CurrentRow As Xceed.Grid.DataRow

    ''' <summary>
    ''' ID управляющего. Если строка не выбрана, то возвращается Guid.Empty
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ManagerID() As Guid
        Get
            ' Guid.Empty stands for no selected row.
            If CurrentRow Is Nothing Then Return Guid.Empty

            Return DirectCast(CType(CurrentRow, CellRow).Cells("manager_id").Value, Guid)
        End Get
    End Property

    Public ReadOnly Property ManagerName() As String
        Get
            ' Unlike ManagerID, this has no check for a missing row, so read it only when
            ' CurrentRow is set.
            Return CStr(CType(CurrentRow, CellRow).Cells("lastname").Value)
        End Get
    End Property

    ''' <summary>
    ''' Конструктор состояния View модели.
    ''' </summary>
    ''' <param name="view">View модель, состоянием которой мы управляем.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal view As IView)
        MyBase.New(view)
    End Sub

End Class
End Namespace
