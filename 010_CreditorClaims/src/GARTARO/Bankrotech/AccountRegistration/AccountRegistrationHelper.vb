' Stands in for the client of the Bankro.TECH account registration service. The service can't be
' had here, so a registration ends as one that can't reach the server: no account is created, none
' of the stage events is raised, and the result carries the error the forms show.
Namespace GARTARO.Bankrotech.AccountRegistration
''' <summary>Registers a Bankro.TECH account for the manager, telling its stages through the events.</summary>
Public Class AccountRegistrationHelper
    Public Event AccountCreated()
    Public Event AccountConfirmed()
    Public Event AccountRegisterStatusChecked(sender As Object, e As AccountRegistrationStatusEventArgs)

    Public Function Register(info As BankrotechAccountRegisterInfo) As RegisterResult
        Return New RegisterResult() With {.IsSuccessful = False, .[Error] = "Сервер Bankro.TECH недоступен. Повторите регистрацию позже."}
    End Function
End Class
End Namespace
