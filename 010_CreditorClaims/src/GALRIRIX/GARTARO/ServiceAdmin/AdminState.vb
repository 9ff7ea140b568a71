Imports GALRIRIX.GARTARO.Data

Namespace GALRIRIX.GARTARO.ServiceAdmin
''' <summary>
''' The state of the settings window (AdminForm): whether closing it ends the program, whether data
''' is being moved to another database, and the computers connected to the database.
''' </summary>
Public Class AdminState
    Inherits GALRIRIX.Common.UI.Base.BaseState

    ''' <summary>Closing the settings window ends the program, unless it hands over to another window.</summary>
    Public Shared ExitAppOnClose As Boolean = True
    ''' <summary>Data is being moved to another database: the login waits for the settings window.</summary>
    Public Shared IsMoveData As Boolean = False

    Public Property IsMoreUserDB As Boolean
    ''' <summary>The computers connected to the database, by name (or address).</summary>
    Public ReadOnly Property UserDB As New SortedList()

    Public Sub New(ByVal view As GALRIRIX.Common.UI.Base.IView)
        MyBase.New(view)
    End Sub

    ''' <summary>Reads the computers that have a session open on the program's database.</summary>
    Public Sub RefreshUserDB()
        UserDB.Clear()
        Try
            Using conn = DB.GetConnectionByConfig()
                conn.Open()
                Using cmd = conn.CreateCommand()
                    cmd.CommandText = "SELECT DISTINCT COALESCE(client_hostname, host(client_addr), 'localhost') FROM pg_stat_activity WHERE datname = current_database()"
                    Using reader = cmd.ExecuteReader()
                        While reader.Read()
                            UserDB(reader.GetString(0)) = reader.GetString(0)
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            log4net.LogManager.GetLogger(GetType(AdminState)).Error(ex)
        End Try
    End Sub

End Class
End Namespace
