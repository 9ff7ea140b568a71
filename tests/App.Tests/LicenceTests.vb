Imports CreditorClaims
Imports GARTARO.ServerLicense.Models

' The licence stays in force: each test starts on a computer without a licence and shows a way in refused.
Public Class LicenceTests

    ' The computer's registrations: a manager added without a licence package, removed at the end.
    Private Shared Sub WithManager(ByVal check As Action)
        ContractStorage.initialCheck()
        Dim manager = LicenseService.AddManager("Лицензиев", "Петрович", "Пётр", "")
        Try
            check()
        Finally
            LicenseService.DeleteManager(manager.RegistrarName)
        End Try
    End Sub

    ' A support code entered for a registered manager names nobody: no key fits it.
    <Fact>
    Public Sub SupportCodeIsRefused()
        WithManager(Sub()
                        Dim supportUpdated As Boolean = True
                        Assert.Equal(String.Empty, LicenseService.FindRegistrarByCode("1234-5678-9012", supportUpdated))
                        Assert.False(supportUpdated)
                    End Sub)
    End Sub

    ' The login's check: a registered manager without a valid licence package and no online
    ' licence leave the program locked (LoginForm2 opens the licence manager and stops).
    <Fact>
    Public Sub StartWithoutLicenceIsRefused()
        WithManager(Sub()
                        Assert.True(LicenseService.IsManagerRegistered("Лицензиев", "Петрович", "Пётр"))
                        Assert.False(LicenseService.HasValidManager())
                        Assert.False(LicenseService.IsLicensed())
                        Assert.True(LicenseService.IsManagerLimitExceeded())
                    End Sub)
    End Sub

    ' A licence file whose envelope does not open counts as none; the licence server refuses
    ' the request, so no online licence comes in and the trial's date check fails.
    <Fact>
    Public Sub LicenceFileAndServerAreRefused()
        ContractStorage.initialCheck()
        Dim envelope As New license_envelope With {.license = "eyJsaWNlbnNlX2lkIjoiMSJ9", .license_signature = "c2lnbmF0dXJl"}
        ContractStorage.A((New license_file With {.license_envelope = envelope, .usage_date = Date.Now}).WriteToString())
        Try
            Dim response = LicenseChecker.GetLicense(Nothing, "Лицензиев", "Петрович", "Пётр")
            Assert.False(String.IsNullOrEmpty(response.error))
            Assert.Null(response.license_unpacked)
            Assert.False(LicenseService.IsLicensed())
            Assert.False(LicenseChecker.IsLaunchDateValid())
        Finally
            LicenseFile.ClearLicenseFile()
        End Try
    End Sub

End Class
