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

    End Module

End Namespace
