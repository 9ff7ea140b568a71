Imports Npgsql

Namespace GALRIRIX.GARTARO.Data

    ''' <summary>
    ''' The connection as the start and the maintenance steps name it. It is DBCommon's one
    ''' connection (g_Connection forwards to DBCommon.g_Connection); the database is PostgreSQL.
    ''' </summary>
    Public Module DB

        ''' <summary>The kinds of database the code tells apart (several names for one kind).</summary>
        Public Enum DBConnectionType
            None = 0
            Access = 1
            MSAccess = Access
            OleDb = Access
            PostgreSQL = 2
            PostGre = PostgreSQL
            Postgres = PostgreSQL
            npgsql = PostgreSQL
            FireBird = 3
            FirebirdRemote = 4
            FirebirdServer = 5
        End Enum

        Public Property g_Connection As DbConnection
            Get
                Return DBCommon.g_Connection
            End Get
            Set(ByVal value As DbConnection)
                DBCommon.g_Connection = value
            End Set
        End Property

        ''' <summary>The kind of the connection by its class.</summary>
        Public Function GetConnectionType(ByVal conn As IDbConnection) As DBConnectionType
            If TypeOf conn Is NpgsqlConnection Then Return DBConnectionType.PostgreSQL
            If conn IsNot Nothing AndAlso TypeOf conn Is System.Data.OleDb.OleDbConnection Then Return DBConnectionType.Access
            Return DBConnectionType.None
        End Function

        ''' <summary>The kind of g_Connection, or, while it is not open, of the database Settings names.</summary>
        Public ReadOnly Property GConnectionType As DBConnectionType
            Get
                If g_Connection IsNot Nothing Then Return GetConnectionType(g_Connection)
                Return If(Common.Settings.Instance.DBConnectionType = "MA", DBConnectionType.Access, DBConnectionType.PostgreSQL)
            End Get
        End Property

        ''' <summary>A new, closed connection to the database Settings names.</summary>
        Public Function GetConnectionByConfig() As DbConnection
            Return New NpgsqlConnection(DBCommon.GetConnectionString())
        End Function

        Public Sub OpenDbConnection(ByVal conn As IDbConnection)
            If conn.State <> ConnectionState.Open Then conn.Open()
        End Sub

        Public Function OpenDatabaseConnectionBySettingsConfig(Optional ByVal showErrors As Boolean = True) As Boolean
            Return DBCommon.OpenDatabaseConnection(showErrors)
        End Function

        Public Sub CloseDatabaseConnection()
            DBCommon.CloseDatabaseConnection()
        End Sub

        Public Sub CloseDatabaseConnection(ByVal conn As IDbConnection)
            If conn IsNot Nothing Then conn.Close()
        End Sub

        ''' <summary>
        ''' The states of the database (GetStatusDB gives the database's own: NotExist,
        ''' PGWrongPassword, PGCannotAccess, ErrorOpen, Old, EmptyMaganer, Online); the others are
        ''' those the start and the licence screens keep for themselves.
        ''' </summary>
        Public Enum StatusDB
            Ok = 0
            Online
            WorkDB
            [New]
            Old
            NotExist
            ErrorOpen
            PGWrongPassword
            PGCannotAccess
            EmptyMaganer
            ManagerNotFound
            NoConnectedFile
            NeefRollback
            CanOnlyRestoreBackup
            Restoring
            Poor
            Full
            Valid
            Expired
            LackAuthentifications
        End Enum

        ''' <summary>The VERSION of the schema the program ships (sql/*.sql beside it): a database of an older one is offered its update.</summary>
        Public ReadOnly SchemaVersion As New Version(6, 400, 3)

        ''' <summary>Whether the database Settings names can be reached, whether it holds the schema of this VERSION, and a manager.</summary>
        Public Function GetStatusDB() As StatusDB
            Using conn As New NpgsqlConnection(DBCommon.GetConnectionString())
                Try
                    conn.Open()
                Catch ex As PostgresException When ex.SqlState = "3D000"
                    Return StatusDB.NotExist
                Catch ex As PostgresException When ex.SqlState = "28P01" OrElse ex.SqlState = "28000"
                    Return StatusDB.PGWrongPassword
                Catch ex As Exception When TypeOf ex Is Net.Sockets.SocketException OrElse TypeOf ex.InnerException Is Net.Sockets.SocketException
                    Return StatusDB.PGCannotAccess
                Catch ex As Exception
                    Return StatusDB.ErrorOpen
                End Try
                Using cmd As New NpgsqlCommand("SELECT to_regclass('manager') IS NOT NULL AND to_regclass('systemtable') IS NOT NULL", conn)
                    If Not CBool(cmd.ExecuteScalar()) Then Return StatusDB.Old
                End Using
                Using cmd As New NpgsqlCommand("SELECT value FROM SystemTable WHERE name = 'VERSION'", conn)
                    Dim found As Version = Nothing
                    If Not Version.TryParse(TryCast(cmd.ExecuteScalar(), String), found) OrElse found < SchemaVersion Then Return StatusDB.Old
                End Using
                Using cmd As New NpgsqlCommand("SELECT count(*) FROM Manager", conn)
                    If CLng(cmd.ExecuteScalar()) = 0 Then Return StatusDB.EmptyMaganer
                End Using
                Return StatusDB.Online
            End Using
        End Function

        ''' <summary>The setup state of the database, as the start screens ask it (DB.Instance.IsNotSetuped()).</summary>
        Public ReadOnly Property Instance As New DBSetup()

        Public NotInheritable Class DBSetup
            ''' <summary>The state of GetStatusDB; a database without a manager is ManagerNotFound.</summary>
            Public Function IsNotSetuped() As StatusDB
                Dim status = GetStatusDB()
                Return If(status = StatusDB.EmptyMaganer, StatusDB.ManagerNotFound, status)
            End Function
        End Class

        ''' <summary>The database can be opened and holds the schema and a manager.</summary>
        Public Function CheckDatabase() As Boolean
            Return GetStatusDB() = StatusDB.Online
        End Function

        ''' <summary>A new, closed connection to the PostgreSQL database given.</summary>
        Public Function GetPostgresqlConnection(ByVal server As String, ByVal port As Integer, ByVal catalogName As String,
                                                ByVal userName As String, ByVal password As String, ByVal ssl As Boolean) As DbConnection
            Dim builder As New NpgsqlConnectionStringBuilder() With {
                .Host = server, .Port = port, .Database = catalogName, .Username = userName, .Password = password,
                .SslMode = If(ssl, SslMode.Prefer, SslMode.Disable)}
            Return New NpgsqlConnection(builder.ConnectionString)
        End Function

        ' Jet (the Access file) can't be had here: the Access calls hand on to the PostgreSQL
        ' database Settings names, which holds what the Access file held.

        ''' <summary>A new, closed connection to the program's database (the Access path is not used).</summary>
        Public Function GetMSAccessConnection(ByVal dbPath As String) As DbConnection
            Return GetConnectionByConfig()
        End Function

        ''' <summary>Opens g_Connection on the program's database (the Access path is not used).</summary>
        Public Function OpenMSAccessDataBaseConnection(ByVal dbPath As String, Optional ByVal showErrors As Boolean = True, Optional ByVal setAsMain As Boolean = True) As Boolean
            Return DBCommon.OpenDatabaseConnection(showErrors)
        End Function

        ''' <summary>Work goes back from the local (autonomous) copy to the main database.</summary>
        Public Sub ResetLocalDBPath()
            SetLocalDBPath(String.Empty)
        End Sub

        ''' <summary>Work goes on in the local (autonomous) copy at the path given.</summary>
        Public Sub SetLocalDBPath(ByVal path As String)
            Common.Settings.Instance.AReplicaDBPath = path
            Common.Settings.Instance.Save()
        End Sub

    End Module

End Namespace
