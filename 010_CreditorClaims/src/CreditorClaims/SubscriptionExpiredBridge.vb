' Serves as the object handed to the subscription-expired page's script. OpenDordador opens a
' fixed site through the shell and logs any failure instead of throwing. GetInfoEmail returns the
' info email from settings.
Imports System.Diagnostics
Imports log4net
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal

Namespace CreditorClaims
''' <summary>
''' Мост для взаимодействия с окном ограниченного периода использования
''' </summary>
Public Class SubscriptionExpiredBridge
    Implements IBridgeSubscriptionExpired

    Private Shared log As log4net.ILog = LogManager.GetLogger(GetType(SubscriptionExpiredBridge))

    ''' <summary>
    ''' открыть сайт
    ''' </summary>
    Public Sub OpenDordador() Implements IBridgeSubscriptionExpired.OpenDordador
        Try
            ' Process.Start with a URL relies on the shell to open the default browser. Failures
            ' are logged with their message only.
            Process.Start("https://portal.example/auth/")
        Catch ex As Exception
            log.ErrorFormat("Ошибка открытия сайта portal.example:{0}", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Почта поддержки
    ''' </summary>
    Public Function GetInfoEmail() As String Implements IBridgeSubscriptionExpired.GetInfoEmail
        Return Settings.Instance.InfoEmail
    End Function

End Class
End Namespace
