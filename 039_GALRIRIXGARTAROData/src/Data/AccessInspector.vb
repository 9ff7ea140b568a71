Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data.BO

Namespace GALRIRIX.GARTARO.Data

    ''' <summary>
    ''' The rights of the logged-in user over the records. They count in the enterprise edition
    ''' only (Common.g_IsEnterprise); elsewhere everything is open. Users of access level 0 or 1
    ''' (the administrators) may do everything; any other user creates in a procedure only when
    ''' bound to it (UserProcedure), creates nothing outside one, and replaces no claims of which
    ''' another user is the author. SetRowAuthor stamps a record's author column.
    ''' </summary>
    Public NotInheritable Class AccessInspector

        ''' <summary>The reasons the imports write to their report.</summary>
        Public Const MSG_FAILED_IMPORT_CREATE_RIGHTS As String = "недостаточно прав для создания объектов"
        Public Const MSG_FAILED_IMPORT_RIGHTS As String = "недостаточно прав для изменения реестра требований"

        Private Shared ReadOnly _instance As New AccessInspector()
        Private _userId As Guid = Guid.Empty
        Private _accessLevel As Integer = Integer.MaxValue

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property Instance As AccessInspector
            Get
                Return _instance
            End Get
        End Property

        Public ReadOnly Property User_Id As Guid
            Get
                Return _userId
            End Get
        End Property

        ''' <summary>The logged-in user (his UserList row or the user object of the login).</summary>
        Public Shared Sub Initialise(ByVal user As Object)
            _instance._userId = IdOf(user)
            Dim ds = UserBO.GetById(_instance._userId)
            _instance._accessLevel = If(ds.User.Count > 0, DBCommon.IntDBValue(ds.User(0), "accesslevel", Integer.MaxValue), Integer.MaxValue)
        End Sub

        ''' <summary>The administrator: the user of the lowest access level (Guid.Empty: no user).</summary>
        Public Shared ReadOnly Property AdminId As Guid
            Get
                Dim id = DataAccess.ExecuteScalar("SELECT user_id FROM UserList ORDER BY accesslevel, login LIMIT 1", Nothing)
                Return If(id Is Nothing OrElse IsDBNull(id), Guid.Empty, CType(id, Guid))
            End Get
        End Property

        Private ReadOnly Property IsRestricted As Boolean
            Get
                Return g_IsEnterprise AndAlso _accessLevel > 1
            End Get
        End Property

        ''' <summary>
        ''' True when the user may only read, so nothing is to be created: in the procedure
        ''' manprocId when checkProcedure, else anywhere. With showMessage the message is shown.
        ''' </summary>
        Public Function ReadOnlyAccessOnCreate(ByVal showMessage As Boolean, ByVal manprocId As Object, ByVal checkProcedure As Boolean, ByVal message As String) As Boolean
            Dim isReadOnly = IsRestricted AndAlso Not (checkProcedure AndAlso manprocId IsNot Nothing AndAlso
                                                      UserProcedureBO.CheckUserProcedure(_userId, CType(manprocId, Guid)))
            If isReadOnly AndAlso showMessage Then Alert.Warning(Nothing, message)
            Return isReadOnly
        End Function

        ''' <summary>True when the user may not replace the claims (of the procedure) the import rewrites.</summary>
        Public Function ReadOnlyAccessClaimsForImport(ByVal claims As IList, ByVal manprocId As Guid) As Boolean
            If Not IsRestricted Then Return False
            If Not UserProcedureBO.CheckUserProcedure(_userId, manprocId) Then Return True
            Return claims.Cast(Of DataRow)().Any(Function(c) c.Table.Columns.Contains("author") AndAlso
                                                     Not IsDBNull(c("author")) AndAlso CType(c("author"), Guid) <> _userId)
        End Function

        ''' <summary>
        ''' Writes the author of the record into its author column: the author chosen, else, for a
        ''' new record, the current user. A record without an author column is left as it is.
        ''' </summary>
        Public Shared Sub SetRowAuthor(ByVal row As DataRow, ByVal author As Object, ByVal isNew As Boolean, ByVal userCurrent As Object)
            If Not row.Table.Columns.Contains("author") Then Return
            If author IsNot Nothing Then
                row("author") = IdOf(author)
            ElseIf isNew AndAlso userCurrent IsNot Nothing Then
                row("author") = IdOf(userCurrent)
            End If
        End Sub

        ''' <summary>The id of a user given as his UserList row, his id or the login's user object (Id).</summary>
        Private Shared Function IdOf(ByVal user As Object) As Guid
            If TypeOf user Is Guid Then Return CType(user, Guid)
            If TypeOf user Is UserDS.UserRow Then Return CType(user, UserDS.UserRow).user_id
            Return CType(user.Id, Guid)
        End Function

    End Class

End Namespace
