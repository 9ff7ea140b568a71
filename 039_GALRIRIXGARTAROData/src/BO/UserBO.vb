' Reads and writes the UserList table into a UserDS, for logins, a manager's users and per-user
' settings. Each query fills ds.User through DataAccess.Fill, and the trailing arguments bind to
' @p0, @p1 in the order given. A database failure surfaces as a BOException with a Russian message
' and the original exception as inner one. Reads take an optional transaction. Writes pass
' Nothing, use the caller's connection, or hand a whole table to DataAccess.Update.
' GetEnterpriseUsers and IsValidLoginPassword reuse GetAll and GetByLogin rather than querying
' themselves.
Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>The users (logins) of the program; each belongs to a manager. Pattern: ManagerBO.vb.</summary>
    Public NotInheritable Class UserBO

        Private Sub New()
        End Sub

        ''' <summary>
        ''' A manager with no users gives an empty User table rather than Nothing; rows come sorted
        ''' by login.
        ''' </summary>
        Public Shared Function GetByManagerId(ByVal managerId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As UserDS
            Try
                Dim ds As New UserDS()
                DataAccess.Fill(ds.User, "SELECT * FROM UserList WHERE manager_id = @p0 ORDER BY login", trans, managerId)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении пользователей арбитражного управляющего", ex)
            End Try
        End Function

        ''' <summary>
        ''' Users with and without a manager alike, sorted by login.
        ''' </summary>
        Public Shared Function GetAll(Optional ByVal trans As IDbTransaction = Nothing) As UserDS
            Try
                Dim ds As New UserDS()
                DataAccess.Fill(ds.User, "SELECT * FROM UserList ORDER BY login", trans)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении списка пользователей", ex)
            End Try
        End Function

        ''' <summary>The users of the enterprise edition's login: every user.</summary>
        Public Shared Function GetEnterpriseUsers() As UserDS
            ' The same rows, order and error message as GetAll, since it only delegates.
            Return GetAll()
        End Function

        ''' <summary>The users of the manager's edition's login: those who belong to a manager.</summary>
        Public Shared Function GetProUsers() As UserDS
            Try
                Dim ds As New UserDS()
                ' Rows whose manager_id is NULL are left out; no transaction can be passed, so
                ' Nothing goes to Fill.
                DataAccess.Fill(ds.User, "SELECT * FROM UserList WHERE manager_id IS NOT NULL ORDER BY login", Nothing)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении списка пользователей", ex)
            End Try
        End Function

        Public Shared Function GetByLogin(ByVal login As String, Optional ByVal trans As IDbTransaction = Nothing) As UserDS
            Try
                Dim ds As New UserDS()
                ' Every row with that login is returned; IsValidLoginPassword reads only the
                ' first.
                DataAccess.Fill(ds.User, "SELECT * FROM UserList WHERE login = @p0", trans, login)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении пользователя", ex)
            End Try
        End Function

        ''' <summary>True when a user of the login exists and his stored password hash is the one given.</summary>
        Public Shared Function IsValidLoginPassword(ByVal login As String, ByVal passwordHash As String) As Boolean
            ' An empty or null login or hash gives False without touching the database.
            If String.IsNullOrEmpty(login) OrElse String.IsNullOrEmpty(passwordHash) Then Return False
            Dim ds = GetByLogin(login)
            ' AndAlso stops early, so an unknown login or a NULL password column gives False
            ' before the typed password property is read. The stored value must equal the given
            ' hash exactly; hashing is left to the caller.
            Return ds.User.Count > 0 AndAlso Not ds.User(0).IsNull("password") AndAlso ds.User(0).password = passwordHash
        End Function

        ''' <summary>Whether the form of a new claim opens after an operation that creates current claims.</summary>
        Public Shared Sub SetOpenCreateFormClaimCur(ByVal userId As Guid, ByVal value As Boolean)
            Try
                ' value binds to @p0 and userId to @p1, matching the argument order; an unknown
                ' userId changes no row.
                DataAccess.Execute("UPDATE UserList SET open_create_form_claim_cur = @p0 WHERE user_id = @p1", Nothing, value, userId)
            Catch ex As Exception
                Throw New BOException("Ошибка при сохранении настройки пользователя", ex)
            End Try
        End Sub

        Public Shared Sub UpdateUserDataExchangeOptions(ByVal userId As Guid, ByVal settings As String)
            Try
                ' The settings string is stored whole, as given.
                DataAccess.Execute("UPDATE UserList SET data_exchange_settings = @p0 WHERE user_id = @p1", Nothing, settings, userId)
            Catch ex As Exception
                Throw New BOException("Ошибка при сохранении настроек обмена данными", ex)
            End Try
        End Sub

        ''' <summary>When the user's last data exchange finished, on the caller's connection.</summary>
        Public Shared Sub UpdateDataExchangeFinish(ByVal finishDate As DateTime, ByVal userId As Guid, ByVal conn As IDbConnection)
            Try
                ' Uses the overload that takes the connection first, so the update runs on the
                ' connection the caller already has open.
                DataAccess.Execute(conn, "UPDATE UserList SET data_exchange_finish = @p0 WHERE user_id = @p1", finishDate, userId)
            Catch ex As Exception
                Throw New BOException("Ошибка при сохранении времени обмена данными", ex)
            End Try
        End Sub

        Public Shared Function GetById(ByVal userId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As UserDS
            Try
                Dim ds As New UserDS()
                DataAccess.Fill(ds.User, "SELECT * FROM UserList WHERE user_id = @p0", trans, userId)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении пользователя", ex)
            End Try
        End Function

        Public Shared Sub Update(ByVal ds As UserDS, Optional ByVal trans As IDbTransaction = Nothing)
            ' Only the User table of the dataset is saved.
            Update(ds.User, trans)
        End Sub

        Public Shared Sub Update(ByVal table As UserDS.UserDataTable, Optional ByVal trans As IDbTransaction = Nothing)
            Try
                DataAccess.Update(table, trans)
            Catch ex As Exception
                Throw New BOException("Ошибка при сохранении пользователя", ex)
            End Try
        End Sub

    End Class

End Namespace
