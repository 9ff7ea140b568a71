' Background task that refreshes work calendars from the data service once a day. Each run signs a
' client in with the license id, contract number, manager id and edition flag. Only on success
' does it point the calendar store at the configured file root and request an update. Failed
' sign-in, web errors and other exceptions are all logged rather than propagated.
Imports System.ComponentModel
Imports System.Net
Imports System.Text
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data

Namespace CreditorClaims
Public Class WorkCalendarUpdater
    Inherits BackgroundTask

    Private ReadOnly log As log4net.ILog = log4net.LogManager.GetLogger(Me.GetType)

    Public Sub New()
        MyBase.New()
        _intervalSeconds = 86400 ' 1 день
    End Sub

    Protected Overrides Sub DoWork()
        StartWorker()
    End Sub

    Private Sub GetWorkCalendars()
        log.Debug("Получение рабочих календарей")
        Try
            Dim license = LicenseService.License.license_id
            Dim token = LicenseService.ContractNumber
            Dim client = New gartaro.datamart.Client($"{Settings.Instance.DataMartLink}/api.php")
            ' A False result skips the update and only writes an error to the log.
            Dim success = New Interop.Datamart.DatamartAuthHelper(DB.g_Connection).TryAuthBySettings(client, GartaroState.Manager_ID, license, token, GALRIRIX.GARTARO.Common.Common.g_IsEnterprise)

            If success Then
                gartaro.datamart.Рабочие_календари.Использовать_путь_к_файловому_хранилищу(Settings.Instance.AConnectedFMRoot)
                gartaro.datamart.Рабочие_календари.Обновить_с_сервера(client, Nothing, 24)
            Else
                log.Error("Не удалось авторизоваться на Витрине данных при попытке обновить рабочий календарь")
            End If

        Catch ex As WebException
            HandleWebException(ex)
        Catch ex As Exception
            log.ErrorFormat("Ошибка при получении или обновлении рабочих календарей с Витрины данных: {0}", ex)
        End Try
    End Sub

    Private Sub HandleWebException(ex As WebException)
        ' With an HTTP response, the log gives its URL and its numeric and named status, and the
        ' response is then closed. Other web failures are logged in one line as a connectivity
        ' problem.
        If ex.Response IsNot Nothing AndAlso TypeOf ex.Response Is HttpWebResponse Then
            Dim response = DirectCast(ex.Response, HttpWebResponse)
            Dim url = response.ResponseUri.ToString()
            Dim status = response.StatusCode
            log.ErrorFormat("Ошибка при получении или обновлении рабочих календарей с Витрины данных. Адрес: {0}, Код ответа: {1} {2}", url, CInt(status), status)
            response.Close()
        Else
            Dim builder As New StringBuilder
            builder.Append("Ошибка при получении или обновлении рабочих календарей с Витрины данных.")
            builder.Append(", Причина: Проблемы с подключением к сети интернет или удалённый ресурс временно недоступен.")
            log.Error(builder.ToString)
        End If
    End Sub

    Private Sub Worker_DoWork(sender As Object, e As DoWorkEventArgs) Handles Worker.DoWork
        GetWorkCalendars()
    End Sub

End Class
End Namespace
