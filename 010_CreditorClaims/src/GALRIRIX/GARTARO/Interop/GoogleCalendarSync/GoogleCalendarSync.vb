Imports GALRIRIX.GARTARO.Analytics.GoogleCalendarAPI
Imports GARTARO.Domain

' Stands in for the sync of the user's appointments with Google Calendar (an outside service): it
' goes through GoogleCalendarClient, whose stand-in links no account, so nothing is exchanged and
' the result says so.
Namespace GALRIRIX.GARTARO.Interop.GoogleCalendarSync
''' <summary>Syncs the user's appointments with their Google Calendar; the events tell of each step.</summary>
Public Class GoogleCalendarSync
    Public Event DownloadEnded()
    Public Event SendingStarted()
    Public Event UpdateStarted()
    Public Event UpdateFinished()
    Public Event DownloadedFromGoogle(ByVal appointment As Appointment)
    Public Event SentToGoogle(ByVal appointment As Appointment)
    Public Event UpdatedGoogleEvent(ByVal appointment As Appointment)

    Private ReadOnly _client As GoogleCalendarClient
    Private _cancelled As Boolean

    ''' <summary>Where the sync was started from, for the analytics event.</summary>
    Public Property SyncSourceForGA As String

    Public Sub New(ByVal userId As Guid)
        _client = New GoogleCalendarClient(userId)
    End Sub

    ''' <summary>The result text for the page: empty when synced, else why not.</summary>
    Public Function DoSync(ByVal force As Boolean) As String
        If Not _client.IsAuthorized() Then Return "Google Календарь не подключён"
        If _cancelled Then Return "Синхронизация отменена"
        RaiseEvent DownloadEnded()
        RaiseEvent SendingStarted()
        RaiseEvent UpdateStarted()
        RaiseEvent UpdateFinished()
        Return String.Empty
    End Function

    Public Sub Cancel()
        _cancelled = True
    End Sub
End Class
End Namespace
