Imports System.Net

' Stands in for the client of the federal bankruptcy register's service (EFRSB: its list of the
' managers' self-regulating organisations). The service can't be had here, so every request fails as
' an unreachable server does (WebException, which the callers catch and log).
Namespace Interop.Probili.efrsb

''' <summary>A self-regulating organisation of arbitration managers as the register lists it.</summary>
Public Class СРО
    Public Property Наименование As String
    Public Property Сокращённое_наименование As String
    Public Property Регистрационный_номер As String
    Public Property Дата_регистрации As String
    Public Property ИНН As String
    Public Property ОГРН As String
    Public Property Адрес As String
End Class

''' <summary>The register service's client.</summary>
Public Class Client
    ''' <summary>The service's address, shared by every client.</summary>
    Public Shared Property base_url As String

    ''' <summary>The licence the requests are signed with.</summary>
    Public Property license_token As String

    Public Function Список_СРО_АУ() As List(Of СРО)
        Throw New WebException(String.Format("Сервер ЕФРСБ недоступен: {0}", base_url), WebExceptionStatus.ConnectFailure)
    End Function
End Class

End Namespace
