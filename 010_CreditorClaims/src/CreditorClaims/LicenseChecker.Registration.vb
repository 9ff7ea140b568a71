Imports GARTARO.ServerLicense.Models

Namespace CreditorClaims
''' <summary>
''' The online registration with the licence server (the manager search's and the trial's steps).
''' The server can't be had here: every request is refused, so nothing is registered, sent or unlocked.
''' </summary>
Partial Friend Class LicenseChecker

    ''' <summary>Registers a manager and asks for the licence: refused.</summary>
    Friend Shared Function RegisterOnline(ByVal manager As managers, ByVal email As String, ByVal phone As String, ByVal source As String) As license_response
        Return RequestServer("RegisterOnline")
    End Function

    ''' <summary>The licence of a registered manager: none, the server refuses.</summary>
    Friend Shared Function RegisterOnline(ByVal lastName As String, ByVal middleName As String, ByVal firstName As String, ByVal efrsbNumber As String) As LicenseInfo
        RequestServer("RegisterOnline")
        Return Nothing
    End Function

    Friend Shared Sub RegisterManagerOnline(ByVal manager As managers)
        RequestServer("RegisterManagerOnline")
    End Sub

    ''' <summary>Downloads the licensee's database: refused, nothing is downloaded.</summary>
    Friend Shared Sub DownloadDatabaseByLicensee(ByVal progress As Control)
        RequestServer("DownloadDatabaseByLicensee")
    End Sub

    ''' <summary>The greeting after a registration the server accepted; with no licence active it shows nothing.</summary>
    Friend Shared Sub OpenFormOfCongratulation(ByVal activeManagerCount As Integer, ByVal text As String, ByVal owner As IWin32Window)
        If Not LicenseService.IsLicensed() Then Return
        MessageBox.Show(owner, If(String.IsNullOrEmpty(text), "Регистрация завершена. Управляющих в лицензии: " & activeManagerCount, text), LicenseService.ProductName())
    End Sub

    ''' <summary>Sends the confirmation code by SMS: refused, no code is sent (empty answer).</summary>
    Friend Shared Function RegisterOnlineSendSMS(ByVal phone As String) As String
        RequestServer("RegisterOnlineSendSMS")
        Return String.Empty
    End Function

    Friend Shared Function RegisterOnlineSendLetter(ByVal email As String) As String
        RequestServer("RegisterOnlineSendLetter")
        Return String.Empty
    End Function

    Friend Shared Function RegisterOnlineVerifySMSCode(ByVal login As String, ByVal code As String, ByVal loginType As String) As Boolean
        RequestServer("RegisterOnlineVerifySMSCode")
        Return False
    End Function

    ''' <summary>Sends the trial's code: refused (the caller tells of a failed registration step).</summary>
    Friend Shared Function RegisterOnlineSendTrialSMS(ByVal phone As String) As String
        Throw New InvalidOperationException(RequestServer("RegisterOnlineSendTrialSMS").error)
    End Function

    Friend Shared Function RegisterOnlineVerifyCodeTrialManager() As license_response
        Return RequestServer("RegisterOnlineVerifyCodeTrialManager")
    End Function

    ''' <summary>The trial manager's data: refused (the caller keeps its own text).</summary>
    Friend Shared Function RegisterOnlineGetInfoTrialData() As String
        Throw New InvalidOperationException(RequestServer("RegisterOnlineGetInfoTrialData").error)
    End Function

    Friend Shared Function RegisterOnlineGetBlockingCode(ByVal loginType As String, ByVal login As String) As String
        RequestServer("RegisterOnlineGetBlockingCode")
        Return String.Empty
    End Function

    Friend Shared Function RegisterOnlineVerifyBlockingCode(ByVal login As String, ByVal loginType As String, ByVal code As String) As String
        Return RequestServer("RegisterOnlineVerifyBlockingCode").error
    End Function

    ''' <summary>Moves the workplace to this computer: refused.</summary>
    Friend Shared Function RegisterOnlineTransferWorkplace(ByVal login As String) As Boolean
        RequestServer("RegisterOnlineTransferWorkplace")
        Return False
    End Function

End Class
End Namespace
