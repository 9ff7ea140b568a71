Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO

Namespace GARTARO.UserPermission

''' <summary>
''' The rights of a user (or a role) to an operation of AppCommands / AppMenuCommands. They count
''' in the enterprise edition only; elsewhere everything is open. Users of access level 0 or 1 (the
''' administrators, as in AccessInspector) may do everything; the other employees the CommonEmployer
''' operations and the procedures' and debtors' work, not the leader's.
''' </summary>
Public NotInheritable Class PermissionChecker

    ''' <summary>The roles an operation is checked for without a user.</summary>
    Public Enum ApplicationRole
        fao
    End Enum

    Private Shared ReadOnly LeaderOperations As String() = {"CommonLeader.", "Manager.", "ProjectGroup.", "Service.", "User.", "UserRole."}

    ''' <summary>Whether the user (his id, UserList row or login user) may run the operation in the project group.</summary>
    Public Shared Function IsOperationAvailable(ByVal user As Object, ByVal projectGroup As Object, ByVal operation As String) As Boolean
        If Not GALRIRIX.GARTARO.Common.Common.g_IsEnterprise Then Return True
        If user Is Nothing Then Return False
        If TypeOf user Is ApplicationRole Then Return Not IsLeaderOperation(operation)
        Dim id As Guid = If(TypeOf user Is Guid, CType(user, Guid), If(TypeOf user Is UserDS.UserRow, CType(user, UserDS.UserRow).user_id, CType(user.Id, Guid)))
        Dim ds = UserBO.GetById(id)
        If ds.User.Count = 0 Then Return False
        Return DBCommon.IntDBValue(ds.User(0), "accesslevel", Integer.MaxValue) <= 1 OrElse Not IsLeaderOperation(operation)
    End Function

    ''' <summary>Whether the user may run the operation, whatever the project group.</summary>
    Public Shared Function IsOperationAvailable(ByVal user As Object, ByVal operation As String) As Boolean
        Return IsOperationAvailable(user, Nothing, operation)
    End Function

    Private Shared Function IsLeaderOperation(ByVal operation As String) As Boolean
        Return LeaderOperations.Any(Function(p) operation.StartsWith(p))
    End Function

    Public Shared Function NotEnoughAccessLevel() As String
        Return "Недостаточно прав для выполнения операции."
    End Function

    Public Shared Function NotEnoughEmplAccessLevel() As String
        Return "Недостаточно прав для выполнения операции. Обратитесь к руководителю."
    End Function

    Public Shared Function NotEnoughLeaderAccessLevel() As String
        Return "Операция доступна только руководителю."
    End Function

End Class

End Namespace
