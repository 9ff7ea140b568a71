Imports GARTARO.ServerLicense
Imports GARTARO.ServerLicense.Models
Imports GALRIRIX.GARTARO.Data.BO

Namespace CreditorClaims
''' <summary>
''' Checks the licence: the one kept in the licence file and the licence server's. The server
''' can't be had here: each request to it is refused, so no licence is activated online.
''' </summary>
Partial Friend Class LicenseChecker

    Private Shared ReadOnly log As log4net.ILog = log4net.LogManager.GetLogger(GetType(LicenseChecker))

    Private Const ServerRefusal As String = "Сервер лицензий отклонил запрос"

    ''' <summary>The managers the last licence of the server names.</summary>
    Friend Shared ManagersFromServer As New List(Of managers)

    ''' <summary>The request to the licence server: refused.</summary>
    Private Shared Function RequestServer(ByVal action As String) As license_response
        log.WarnFormat("{0}: {1}", action, ServerRefusal)
        Return New license_response With {.error = ServerRefusal}
    End Function

    ''' <summary>
    ''' The licence of this computer: the licence file's while it holds, else the server's answer.
    ''' A licence that opens activates the online mode of LicenseService.
    ''' </summary>
    Friend Shared Function GetLicense(ByVal owner As IWin32Window, ByVal lastName As String, ByVal middleName As String, ByVal firstName As String) As license_response
        Dim licenseFile As license_file = Nothing
        Try
            licenseFile = CreditorClaims.LicenseFile.ReadLicenseFile()
        Catch ex As Exception
            log.ErrorFormat("Ошибка чтения лицензии из файла: {0}", ex.Message)
        End Try
        Dim response As license_response
        If licenseFile IsNot Nothing Then
            response = New license_response With {.license_envelope = licenseFile.license_envelope, .license_unpacked = licenseFile.license_unpacked}
            If licenseFile.managers IsNot Nothing Then ManagersFromServer = licenseFile.managers
        Else
            response = RequestServer("GetLicense")
        End If
        If response.license_unpacked IsNot Nothing Then
            LicenseService.License = response.license_unpacked
            LicenseService.ContractNumber = response.contract_number
            LicenseService.IsActivated = True
        End If
        Return response
    End Function

    Friend Shared Function CheckLicense(Optional ByVal owner As IWin32Window = Nothing, Optional ByVal lastName As String = "", Optional ByVal middleName As String = "", Optional ByVal firstName As String = "") As license_response
        Return GetLicense(owner, lastName, middleName, firstName)
    End Function

    ''' <summary>
    ''' The workplace's transfer (the main window's BlockingWorkplace): with a licence its page
    ''' opens; the server's refusal is shown.
    ''' </summary>
    Friend Shared Sub TransferWorkplace(ByVal owner As IWin32Window)
        Dim license = CheckLicense(owner)
        If Not String.IsNullOrEmpty(license.error) Then
            GALRIRIX.GARTARO.Common.Alert.Warning(owner, license.error)
            Return
        End If
        Using form As New ManagerSearchForm2(ManagerSearchForm2.SearchPage.BlockingWorkplace)
            form.ShowDialog(owner)
        End Using
    End Sub

    ''' <summary>
    ''' The licence list of this computer: with the online licence active and checkServer set,
    ''' only the managers that licence names.
    ''' </summary>
    Friend Shared Function FilterList(ByVal list As ArrayList, ByVal checkServer As Boolean) As ArrayList
        If Not checkServer OrElse Not LicenseService.IsLicensed() Then Return list
        Dim ret As New ArrayList()
        For Each info As LicenseInfo In list
            If ManagersFromServer.Exists(Function(m) m.Name = info.FullName) Then ret.Add(info)
        Next
        Return ret
    End Function

    ''' <summary>Whether the online licence names this manager.</summary>
    Friend Shared Function ValidateCredentials(ByVal lastName As String, ByVal middleName As String, ByVal firstName As String) As Boolean
        If Not LicenseService.IsLicensed() Then Return False
        Dim fullName As String = lastName + " " + firstName + " " + middleName
        Return ManagersFromServer.Exists(Function(m) m.Name = fullName)
    End Function

    ''' <summary>The online licence covers the managers of the database.</summary>
    Friend Shared Function IsEnterpriseCountValid() As Boolean
        If LicenseService.License Is Nothing Then Return False
        Return ManagerBO.GetAll(Nothing).Manager.Count <= LicenseService.License.manager_count
    End Function

    ''' <summary>The trial licence started no later than today's date.</summary>
    Friend Shared Function IsLicenseCorrect() As Boolean
        Return LicenseService.License IsNot Nothing AndAlso LicenseService.License.trial_date_start IsNot Nothing _
            AndAlso LicenseService.GetTrialStartDate() <= SLFunctions.GetCurrentDate()
    End Function

    ''' <summary>Sends the diagnostic information (the last maintenance date) to the licence server.</summary>
    Friend Shared Sub SendDiagnosticInfo(ByVal lastMaintenanceDate As Object)
        RequestServer("SendDiagnosticInfo")
    End Sub

    ''' <summary>Sends the usage statistics of this start to the licence server.</summary>
    Friend Shared Sub PostStatistic()
        RequestServer("PostStatistic")
    End Sub

    ''' <summary>The date of this launch fits the trial licence.</summary>
    Friend Shared Function IsLaunchDateValid() As Boolean
        Return IsLicenseCorrect()
    End Function

    ''' <summary>The online licence is a subscription (it names its end).</summary>
    Friend Shared Function UseSubscription() As Boolean
        Return LicenseService.License IsNot Nothing AndAlso Not String.IsNullOrEmpty(LicenseService.License.subscription_date_end)
    End Function

    ''' <summary>Where a licence is ordered: a letter to the sales address.</summary>
    Friend Shared Function LinkOrder() As String
        Return "mailto:" & GALRIRIX.GARTARO.Common.Settings.Instance.InfoEmail
    End Function

    ''' <summary>Buying a key: the order letter.</summary>
    Friend Shared Sub kvd()
        Process.Start(LinkOrder())
    End Sub

    ''' <summary>The support: a letter to the support address.</summary>
    Friend Shared Sub VisitSupportSite()
        Process.Start("mailto:" & GALRIRIX.GARTARO.Common.Settings.Instance.SupportEmail)
    End Sub

    Friend Shared Sub ShowAPTOnline()
        VisitSupportSite()
    End Sub

    ''' <summary>The activation of the support: its form.</summary>
    Friend Shared Sub ShowSupportActivation()
        Using form As New SupportActivationForm()
            form.ShowDialog()
        End Using
    End Sub

    Friend Shared Sub ShowActivateSupport()
        ShowSupportActivation()
    End Sub

    ''' <summary>Tells the licence server of a procedure's change.</summary>
    Friend Shared Sub SetManprocLastUpdate(ByVal managerId As Guid, ByVal manProcId As Guid)
        RequestServer("SetManprocLastUpdate")
    End Sub

    ''' <summary>Registers an imported procedure with the licence server (read-only until it answers).</summary>
    Friend Shared Sub ReadOnlyInitialize(ByVal managerId As Guid, ByVal manProcId As Guid)
        RequestServer("ReadOnlyInitialize")
    End Sub

End Class

''' <summary>What the licence lets be done with a procedure.</summary>
Public Enum ValidationState
    Valid = 0
    WarningState
    ReadOnlyState
End Enum
End Namespace
