' Background task that refreshes a cached profile from the data service once a day. Each run reads
' the cached JSON from the application data folder and takes its revision and UI version. It then
' asks the client for a fresh profile from that revision. If the client returns one, the run
' overwrites the cache and the stored version. Web failures and other errors are logged rather
' than propagated, so a failed run leaves the cache as it was.
Imports System.ComponentModel
Imports System.IO
Imports System.Net
Imports System.Text
Imports gartaro.amaext.amap
Imports Newtonsoft.Json
Imports GALRIRIX.GARTARO.Common

Namespace CreditorClaims
Public Class PauProfileUpdater
    Inherits BackgroundTask

    Private ReadOnly log As log4net.ILog = log4net.LogManager.GetLogger(Me.GetType)

    Private ReadOnly Property PAUProfilePath As String
        Get
            Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "EvvoTo\GARTARO\pauProfile.txt")
        End Get
    End Property

    Public Sub New()
        MyBase.New()
        _intervalSeconds = 86400 ' 1 день
    End Sub

    Protected Overrides Sub DoWork()
        StartWorker()
    End Sub

    Private Sub GetPauProfile()
        log.Debug("Получение профиля ПАУ")

        Try
            ' Stays 0 when the cache is missing, empty or unreadable, or lacks the ЕФРСБ section,
            ' so the client is then asked from revision zero.
            Dim oldRevision As Integer = Nothing
            Dim pauProfile As Профиль_ПАУ = Nothing

            If File.Exists(PAUProfilePath) Then
                Dim json = File.ReadAllText(PAUProfilePath, Encoding.UTF8)

                If Not String.IsNullOrEmpty(json) Then
                    Try
                        pauProfile = JsonConvert.DeserializeObject(Of Профиль_ПАУ)(json)
                    Catch ex As JsonException
                        log.ErrorFormat("Не удалось прочитать сохранённый профиль ПАУ: {0}", ex)
                        pauProfile = Nothing
                    End Try
                    If pauProfile IsNot Nothing AndAlso pauProfile.ЕФРСБ IsNot Nothing Then
                        oldRevision = pauProfile.Revision
                        Settings.Instance.VersionEFRSB = pauProfile.ЕФРСБ.Версия_UI
                    End If
                End If
            End If

            pauProfile = New gartaro.amaext.amap.Client(Settings.Instance.AmapLink).Загрузить_свежий_профиль(oldRevision)
            ' A Nothing result leaves both the cache file and the version setting unchanged.
            If pauProfile IsNot Nothing Then
                File.WriteAllText(PAUProfilePath, JsonConvert.SerializeObject(pauProfile), Encoding.UTF8)
                Settings.Instance.VersionEFRSB = pauProfile.ЕФРСБ.Версия_UI
            End If
        Catch ex As WebException
            HandleWebException(ex)
        Catch ex As Exception
            log.ErrorFormat("Ошибка при получении или обновлении данных профиля ПАУ с Витрины данных: {0}", ex)
        End Try
    End Sub

    Private Sub HandleWebException(ex As WebException)
        Dim errMessage As String
        ' With an HTTP response, the log gives its URL and its status as a number and a name, e.g.
        ' 404 NotFound, and the response is then closed. Without one, the failure is reported as a
        ' connectivity problem.
        If ex.Response IsNot Nothing AndAlso TypeOf ex.Response Is HttpWebResponse Then
            Dim response = DirectCast(ex.Response, HttpWebResponse)
            Dim url = response.ResponseUri.ToString()
            Dim status = response.StatusCode
            errMessage = $"Ошибка при получении или обновлении данных профиля ПАУ с Витрины данных. Адрес: {url}, Код ответа: {CInt(status)} {status}"
            response.Close()
        Else
            Dim builder As New StringBuilder
            builder.AppendLine("Ошибка при получении или обновлении данных профиля ПАУ с Витрины данных.")
            builder.AppendLine("Причина: Проблемы с подключением к сети интернет или удалённый ресурс временно недоступен.")
            errMessage = builder.ToString()
        End If

        log.[Error](errMessage)
    End Sub

    Private Sub Worker_DoWork(sender As Object, e As DoWorkEventArgs) Handles Worker.DoWork
        GetPauProfile()
    End Sub

End Class
End Namespace
