Imports System.Net

' Stands in for the data service's client (the "data showcase" server and its API): the service
' can't be had here, so every request fails as an unreachable server does (WebException, which
' the callers catch and log); what needs no server (the URL argument) is built here.
Namespace gartaro.datamart
''' <summary>The client of the data service at one API address.</summary>
Public Class Client

    Public ReadOnly Property Url As String

    Public Sub New(ByVal url As String)
        Me.Url = url
    End Sub

    ''' <summary>The manager the service's sign-in names (none for the Enterprise edition).</summary>
    Public Class Manager_for_auth
        Public Property name As String
        Public Property surname As String
        Public Property patronymic As String
        Public Property efrsb_number As String
        Public Property inn As String
    End Class

    ''' <summary>A request to the service, its answer: no server answers here.</summary>
    Friend Function Request(ByVal method As String) As String
        Throw New WebException(String.Format("Витрина данных недоступна: {0} ({1})", method, Url), WebExceptionStatus.ConnectFailure)
    End Function

    ''' <summary>A creditors' committee meeting registered with the service: the debtor, where and when.</summary>
    Public Class MeetingInfo
        Public Property debtor As New MeetingDebtor
        Public Property review As New MeetingReview
        Public Property [date] As String
        Public Property time As String
        Public Property procedure_type As String
        Public Property debtor_address As String
        Public Property manager_phone As String
        Public Property case_number As String
    End Class

    Public Class MeetingDebtor
        Public Property inn As String
        Public Property ogrn As String
        Public Property snils As String
        Public Property name As String
    End Class

    ''' <summary>Where and when the meeting's materials (data) and its results (result) can be read.</summary>
    Public Class MeetingReview
        Public Property data As New MeetingReviewPlace
        Public Property result As New MeetingReviewPlace
    End Class

    Public Class MeetingReviewPlace
        Public Property [date] As String
        Public Property address As String
        Public Property time As New MeetingTime
    End Class

    Public Class MeetingTime
        Public Property start As String
        Public Property [end] As String
    End Class

    ''' <summary>The answer to the meeting page on registering a meeting.</summary>
    Public Class CreateAssemblyResponse
        Public Property ok As Boolean
        Public Property message As String
        Public Property id_Meeting As String
    End Class

    ''' <summary>The answer to the meeting page on removing a meeting.</summary>
    Public Class DeleteAssemblyResponse
        Public Property ok As Boolean
        Public Property message As String
        Public Property id_Meeting_can_be_forgotten As Boolean
    End Class

    ''' <summary>The service refused a request; response is its answer.</summary>
    Public Class Failed_to_execute
        Inherits Exception
        Public Property response As Object
    End Class

    ''' <summary>Registers the meeting, its id with the service: the request goes to the service.</summary>
    Public Function CreateAssembly(ByVal meeting As MeetingInfo) As String
        Return Request("create_assembly")
    End Function

    ''' <summary>Removes the meeting: the request goes to the service.</summary>
    Public Sub DeleteAssembly(ByVal meetingId As String)
        Request("delete_assembly")
    End Sub

    ''' <summary>The professional bidding organisers exposed objects can be shown to: the request goes to the service.</summary>
    Public Function GetExposureRecipientProList() As List(Of ExposureRecipientPro)
        Return Newtonsoft.Json.JsonConvert.DeserializeObject(Of List(Of ExposureRecipientPro))(Request("exposure_recipients_pro"))
    End Function

    ''' <summary>The sign-in arguments a page of the service is opened with: licence, password and the manager.</summary>
    Public Shared Function PrepareUrlArgument_auth(ByVal license As String, ByVal password As String, ByVal manager As Manager_for_auth, ByVal token As String) As String
        Dim args As New List(Of String) From {"license=" & Uri.EscapeDataString(If(license, "")), "password=" & Uri.EscapeDataString(If(password, ""))}
        If token IsNot Nothing Then args.Add("token=" & Uri.EscapeDataString(token))
        If manager IsNot Nothing Then
            For Each p As KeyValuePair(Of String, String) In New Dictionary(Of String, String) From {
                    {"name", manager.name}, {"surname", manager.surname}, {"patronymic", manager.patronymic}, {"efrsb_number", manager.efrsb_number}, {"inn", manager.inn}}
                args.Add("manager[" & p.Key & "]=" & Uri.EscapeDataString(If(p.Value, "")))
            Next
        End If
        Return String.Join("&", args)
    End Function
End Class

''' <summary>The work calendars the service keeps, stored as files under the storage root.</summary>
Public Class Рабочие_календари

    Private Shared _storagePath As String

    Public Shared Sub Использовать_путь_к_файловому_хранилищу(ByVal path As String)
        _storagePath = path
    End Sub

    ''' <summary>Downloads the calendars older than maxAgeHours: the request goes to the service.</summary>
    Public Shared Sub Обновить_с_сервера(ByVal client As Client, ByVal years As IEnumerable(Of Integer), ByVal maxAgeHours As Integer)
        client.Request("work_calendars")
    End Sub
End Class

''' <summary>A type of message to the bankruptcy register: its code and its name.</summary>
Public Class Efrsb_message_type
    Public Property db_value As String
    Public Property Readable As String
End Class

''' <summary>The court decision a message of type "a" tells of.</summary>
Public Class Efrsb_decision_type
    Public Property id As String
    Public Property text As String
End Class
End Namespace

Namespace Interop.Datamart
''' <summary>Signs the client in to the data service with the licence and the manager's stored data.</summary>
Public Class DatamartAuthHelper

    Private ReadOnly _connection As IDbConnection

    Public Sub New(ByVal connection As IDbConnection)
        _connection = connection
    End Sub

    ''' <summary>Signs in with the licence and its contract number (the settings' token).</summary>
    Public Function TryAuthBySettings(ByVal client As gartaro.datamart.Client, ByVal managerId As Guid, ByVal license As String, ByVal token As String, ByVal isEnterprise As Boolean) As Boolean
        Return Not String.IsNullOrEmpty(client.Request("auth"))
    End Function

    ''' <summary>Whether the manager signs in with the service's password: no such password is kept for a manager here.</summary>
    Public Function CanAuthByPassword(ByVal managerId As Guid) As Boolean
        Return False
    End Function

    ''' <summary>Signs in with the manager's password.</summary>
    Public Function TryAuthByPassword(ByVal client As gartaro.datamart.Client, ByVal managerId As Guid) As Boolean
        Return Not String.IsNullOrEmpty(client.Request("auth_by_password"))
    End Function

    ''' <summary>Signs in with the licence and a token, giving the manager's data.</summary>
    Public Function TryAuthByTokenWithManagerData(ByVal client As gartaro.datamart.Client, ByVal managerId As Guid, ByVal license As String, ByVal token As String) As Boolean
        Return Not String.IsNullOrEmpty(client.Request("auth_by_token"))
    End Function

    ''' <summary>Signs in with the licence and this computer's token.</summary>
    Public Function TryAuthByToken(ByVal client As gartaro.datamart.Client, ByVal managerId As Guid, ByVal license As String, ByVal token As String, ByVal isEnterprise As Boolean) As Boolean
        Return Not String.IsNullOrEmpty(client.Request("auth_by_token"))
    End Function
End Class
End Namespace

Namespace gartaro.amaext.amap
''' <summary>The client of the managers' profile service (stands in like the data service's: no server answers).</summary>
Public Class Client

    Private ReadOnly _client As gartaro.datamart.Client

    Public Sub New(ByVal url As String)
        _client = New gartaro.datamart.Client(url)
    End Sub

    ''' <summary>The profile newer than revision, Nothing when the one held is fresh: the request goes to the service.</summary>
    Public Function Загрузить_свежий_профиль(ByVal revision As Integer) As Профиль_ПАУ
        Return Newtonsoft.Json.JsonConvert.DeserializeObject(Of Профиль_ПАУ)(_client.Request("profile?revision=" & revision))
    End Function
End Class

''' <summary>The manager's profile: its revision and the register's settings.</summary>
Public Class Профиль_ПАУ
    Public Property Revision As Integer
    Public Property ЕФРСБ As New Настройки_ЕФРСБ
End Class

Public Class Настройки_ЕФРСБ
    Public Property Версия_UI As String
End Class
End Namespace
