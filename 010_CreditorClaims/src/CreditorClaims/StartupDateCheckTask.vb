' Every 20 seconds, for a trial config, calls both license checks. When the trial is not expired
' or the launch date is invalid, it warns the user and exits the application.
Imports System.Windows.Forms
Imports GALRIRIX.GARTARO.Common

Namespace CreditorClaims
''' <summary>
''' Задача проверки даты запуска
''' </summary>
Public Class StartupDateCheckTask
    Inherits BackgroundTask

    Public Sub New()
        Me._intervalSeconds = 20
    End Sub

    ''' <summary>
    ''' Выполняет работу задачи
    ''' </summary>
    Protected Overrides Sub DoWork()

        ' Or, unlike OrElse, evaluates both checks every time.
        If StartupModule.PendingConfig IsNot Nothing AndAlso StartupModule.PendingConfig.IsTrial AndAlso (Not LicenseService.IsTrialExpired() Or Not LicenseChecker.IsLaunchDateValid()) Then
            Alert.Warning(Nothing, "Дата запуска программы не совпадает с требуемой." & vbCrLf & "Приложение будет закрыто.")
            Application.Exit()
        End If

    End Sub
End Class


End Namespace
