Namespace GARTARO.Bankrotech.AccountRegistration
''' <summary>
''' Registers a Bankro.TECH account for the manager: posts the manager's data as JSON to the
''' registration service (Settings.BankrotechLink) and reads the RegisterResult it answers.
''' AccountCreated is raised once the service reports the account made. A service that can't be
''' reached (or no address set) ends the registration unsuccessful, with the reason as its error.
''' </summary>
Public Class AccountRegistrationHelper
    Public Event AccountCreated()
    Public Event AccountConfirmed()
    Public Event AccountRegisterStatusChecked(sender As Object, e As AccountRegistrationStatusEventArgs)

    Public Function Register(info As BankrotechAccountRegisterInfo) As RegisterResult
        Dim url = GALRIRIX.GARTARO.Common.Settings.Instance.BankrotechLink
        If String.IsNullOrEmpty(url) Then
            Return New RegisterResult() With {.IsSuccessful = False, .[Error] = "Не задан адрес сервиса регистрации Bankro.TECH."}
        End If
        Dim result As RegisterResult
        Try
            Using client As New Net.WebClient()
                client.Headers(Net.HttpRequestHeader.ContentType) = "application/json"
                client.Encoding = Text.Encoding.UTF8
                result = Newtonsoft.Json.JsonConvert.DeserializeObject(Of RegisterResult)(client.UploadString(url, Newtonsoft.Json.JsonConvert.SerializeObject(info)))
            End Using
        Catch ex As Exception
            log4net.LogManager.GetLogger(GetType(AccountRegistrationHelper)).Warn("Bankro.TECH registration failed", ex)
            Return New RegisterResult() With {.IsSuccessful = False, .[Error] = "Не удалось связаться с сервером Bankro.TECH: " & ex.Message}
        End Try
        If result IsNot Nothing AndAlso result.IsSuccessful Then RaiseEvent AccountCreated()
        Return If(result, New RegisterResult() With {.IsSuccessful = False, .[Error] = "Сервер Bankro.TECH не ответил."})
    End Function
End Class
End Namespace
