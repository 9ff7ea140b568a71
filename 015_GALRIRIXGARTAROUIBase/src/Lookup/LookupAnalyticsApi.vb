' Tracks whether the contact search service is reachable and runs capped contact searches against
' it. Run raises an initial state event, subscribes to the service's error event and starts a
' timer that polls the connection at once and then every five seconds on a thread-pool thread,
' raising ConnectEvent or DisconnectEvent on each poll. Search flags itself as running so that
' polls skip meanwhile, and it returns nothing while disconnected. StopChangeStatus silences both
' state events and halts the timer, and Dispose stops the timer and unsubscribes.
Imports System.Threading
Imports GALRIRIX.GARTARO.Analytics.API
Imports GALRIRIX.GARTARO.Analytics.Serialization
Imports log4net
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.Common.UI.Grids
Imports GALRIRIX.GARTARO.UIBase.Lookup.Searcher


Namespace Lookup


    Public Class LookupAnalyticsAPI
        Implements IDisposable
        Private _log As log4net.ILog = LogManager.GetLogger(GetType(LookupAnalyticsAPI))
        Public Event ProgressSearchEvent As System.ComponentModel.ProgressChangedEventHandler

        Public Event DisconnectEvent As EventHandler

        Public Event ConnectEvent As EventHandler

        ''' <summary>
        ''' Caps Search results: a cap of 0 returns an empty list, and a negative cap is never
        ''' reached, so every result is kept.
        ''' </summary>
        Public Property MaximumNumberResults As Integer = 25

        ''' <summary>
        ''' Set for the length of a Search so that PollConnectionState returns without touching
        ''' ConnectedToServer.
        ''' </summary>
        Private _runningStateSearchTask As Boolean = False

        Public Property ConnectedToServer As Boolean = False

        Private _threadTimer As System.Threading.Timer

        Public Sub Run()

            SendChangeState()
            AddHandler ContactAPI.Instance.OnError, AddressOf DSHome_OnError
            ' A due time of 0 runs the first poll at once, and callbacks then come every 5000 ms
            ' on thread-pool threads.
            Me._threadTimer = New System.Threading.Timer(AddressOf PollConnectionState, Nothing, 0, 5000)

        End Sub

        Private Sub PollConnectionState(ByVal state As Object)
            If Me._runningStateSearchTask = True Then
                Return
            End If

            ' Authorization is asked only when the access-link check passes; otherwise the state
            ' becomes disconnected.
            If Settings.VerifyingAccessLink("") Then
                ConnectedToServer = ContactAPI.Instance.IsAuthorized()
            Else
                ConnectedToServer = False
            End If

            ' An event is raised on every poll, not only when the state changes.
            SendChangeState()
        End Sub

        Private Sub DSHome_OnError(sender As BaseAPI, args As APIEventArgs)
            ' Any service error counts as a disconnect until the next poll asks again.
            ConnectedToServer = False
            SendChangeState()
            _log.Debug(args.Exception.[ToString]())
        End Sub

        ''' <summary>
        '''     Поиск контрагентов
        ''' </summary>
        ''' <param name="txt">Текст запроса</param>
        ''' <param name="options">Вариантв поиска</param>
        ''' <returns></returns>
        Public Function Search(ByVal txt As String, options As ContactAPI.SearchOptions) As IList(Of ContactLite)
            Dim totalContactList As List(Of ContactLite) = New List(Of ContactLite)()

            If [String].IsNullOrEmpty(txt) Then
                Return totalContactList
            End If

            Dim countResults As Integer = 0

            ' A disconnected search returns the empty list without calling the service or raising
            ' progress.
            If Me.ConnectedToServer = False Then
                Return totalContactList
            End If

            Me._runningStateSearchTask = True

            ' ProgressSearchEvent fires once per search, before results are read, with no sender
            ' and no arguments.
            OnProgressSearch()

            ' The count is checked before each contact is added, so with a cap of 25 the list holds
            ' at most 25.
            For Each currentContact As ContactLite In ContactAPI.Instance.SearchContragents(txt, options)
                If countResults = MaximumNumberResults Then
                    Exit For
                End If
                totalContactList.Add(currentContact)
                countResults += 1
            Next

            Me._runningStateSearchTask = False

            Return totalContactList
        End Function

        Private _stopChangeStatus As Boolean

        Public Property StopChangeStatus As Boolean
            Get
                Return _stopChangeStatus
            End Get
            Set(value As Boolean)
                If value AndAlso Not IsNothing(_threadTimer) Then
                    ' Change(-1, -1) halts the timer, and clearing the flag later does not restart
                    ' it; only Run creates a timer.
                    Me._threadTimer.Change(-1, -1)
                End If

                _stopChangeStatus = value
            End Set
        End Property

        ''' <summary>
        ''' Both branches return early while StopChangeStatus is set, so no state event is raised
        ''' then.
        ''' </summary>
        Private Sub SendChangeState()
            If ConnectedToServer Then
                If StopChangeStatus Then
                    Return
                End If

                RaiseEvent ConnectEvent(Me, Nothing)
            Else

                If StopChangeStatus Then
                    Return
                End If

                RaiseEvent DisconnectEvent(Me, Nothing)
            End If
        End Sub

        Private Sub OnProgressSearch()
            RaiseEvent ProgressSearchEvent(Nothing, Nothing)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If Not IsNothing(_threadTimer) Then
                Me._threadTimer.Change(-1, -1)
                _threadTimer.Dispose()
            End If
            RemoveHandler ContactAPI.Instance.OnError, AddressOf DSHome_OnError
            ' The flag is cleared without raising DisconnectEvent.
            Me.ConnectedToServer = False
        End Sub

        ''' <summary>
        ''' Поля объектов контрагента
        ''' </summary>
        Public Class LookupAnalyticsColumnInfo
            ''' <summary>
            ''' Names of the row columns that LookupAnalyticsSearcher fills from ContactLite fields;
            ''' each must match a column its table gets from LookupFilter.ColumnsAnalytics, or the
            ''' assignment fails.
            ''' </summary>
            Public Shared analytics_image As String = "analytics_image"

            Public Shared ogrn As String = "analytics_ogrn"

            Public Shared inn As String = "analytics_inn"

            Public Shared okpo As String = "analytics_okpo"

            Public Shared stitle As String = "analytics_stitle"

            Public Shared title As String = "analytics_title"

            Public Shared fio As String = "analytics_fio"

            Public Shared address As String = "analytics_address"

            Public Shared addressf As String = "analytics_addressf"

            Public Shared date_reg As String = "analytics_date_reg"

            Public Shared region As String = "analytics_region"

            Public Shared id As String = "analytics_id"
        End Class

    End Class
End Namespace
