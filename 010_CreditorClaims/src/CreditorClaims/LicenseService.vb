' Keeps the application's license state in shared fields and works on the local ContractStorage,
' which holds manager records and named flags. Every method opens its own ContractStorage, saves
' only when it changes something, and closes the storage in a Finally block, so no storage is
' shared between calls. Online licensing is represented by IsActivated and License, which are set
' outside this class and read by the trial, limit and debtor checks. Callers must assign the
' CredentialValidator and ListFilter delegates before the methods that invoke them. Trial timing
' is tracked through the "__UD__" flag in storage.
Imports GARTARO.ServerLicense.Models
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO

Namespace CreditorClaims
  Friend Class LicenseService

    Friend Shared Function ProductName() As String
      Return "GARTARO"
    End Function

    Private Shared Log As log4net.ILog = log4net.LogManager.GetLogger(GetType(LicenseService))

    ''' <summary>
    ''' Read without a null check by GetTrialStartDate and GetLicenseInfo, and by
    ''' IsManagerLimitExceeded and DeptorCountFromLicenseOnline when IsActivated is True, so it has
    ''' to be assigned before those calls.
    ''' </summary>
    Friend Shared License As license_unpacked
    ''' <summary>
    ''' Passed into the LicenseInfo built on GetLicenseInfo's validator path; locally stored records
    ''' carry their own contract number.
    ''' </summary>
    Friend Shared ContractNumber As String
#Region " DEPRECATED "
    Friend Shared DefaultValue As String = String.Empty
#End Region
    ''' <summary>
    ''' если установлен в True, то в режиме проверки лицензии в облаке
    ''' </summary>
    Friend Shared IsActivated As Boolean = False

    ''' <summary>
    ''' флаг - в деморежиме... доступен ключ
    ''' </summary>
    Friend Shared IsTrialActive As Boolean = False

    Friend Shared IsSupportActive As Boolean = False
    Friend Shared IsExtraMode As Boolean = False

    Friend Delegate Function ValidateCredentialsDelegate(lastName As String, middleName As String, firstName As String) As Boolean
    ''' <summary>
    ''' Invoked with the three name parts by IsManagerRegistered when no local record exists, and
    ''' first by GetLicenseInfo; it must be assigned before either runs.
    ''' </summary>
    Friend Shared CredentialValidator As ValidateCredentialsDelegate

    Friend Delegate Function FilterListDelegate(list As ArrayList) As ArrayList
    ''' <summary>
    ''' Applied by GetLicenseList when applyFilter is True, which is the default; its returned list
    ''' replaces the built one.
    ''' </summary>
    Friend Shared ListFilter As FilterListDelegate

#Region " 6 KEY LICENSE RUTIEN "

    Friend Shared Function CreateSystemInfo(ByVal level As Integer) As SystemInfo
      Return New SystemInfo(level)
    End Function

    ''' <summary>
    ''' Returns True as soon as any stored record's package validates at that record's own
    ''' MachineInfoLevel. A validation exception only moves on to the next record. An empty store
    ''' gives False. The Finally block closes the storage even on the early Return.
    ''' </summary>
    Friend Shared Function HasValidManager() As Boolean

      Dim manager As ContractStorage = New ContractStorage()

      Try
        For Each managerObject As ManagerRecord In manager.Managers
          Try
            LicenseManager.ValidateLicense(managerObject.DeveloperPackage, managerObject, managerObject.MachineInfoLevel)
            Return True
          Catch
          End Try
        Next
        Return False
      Finally
        manager.Close()
      End Try

    End Function

#End Region

    ''' <summary>
    ''' true - лицензирование включено на сервере TRUE! 
    ''' </summary>
    Friend Shared Function IsLicensed() As Boolean
      Return If(IsActivated And License IsNot Nothing, True, False)
    End Function

    ''' <summary>
    ''' дата начала демо-режима
    ''' </summary>
    Friend Shared Function GetTrialStartDate() As DateTime
      ' Parsed with the current culture, so the stored text must be in a format DateTime.Parse
      ' accepts.
      Return DateTime.Parse(License.trial_date_start)
    End Function

    ''' <summary>
    ''' Анализ - закончились время бесплатного доступа
    ''' </summary>
    Friend Shared Function IsTrialExpired() As Boolean

      ' The flag is created first, so GetTrialEndDate returns the stored date instead of its
      ' fallback to the current time. When the comparison below holds, the flag is moved forward
      ' to the current time.
      EnsureLastUsedDate()
      Dim x As DateTime = GetTrialEndDate()

      ' Greater-or-equal, so reaching the stored instant exactly already counts as expired.
      Dim res As Boolean = DateTime.Compare(DateTime.Now, x) >= 0
      If res Then UpdateLastUsedDate()

      Return res

    End Function

    ''' <summary>
    ''' Количество менеджеров
    ''' </summary>
    Friend Shared Function IsManagerLimitExceeded() As Boolean
      ' With IsActivated set, compares the managers held by ManagerBO with the licensed
      ' manager_count. Equality already counts as exceeded: 3 managers against manager_count 3
      ' gives True, so only 2 would leave room for one more.
      If IsActivated Then
        Dim x As Integer = ManagerBO.GetAll(Nothing).Manager.Count
        Dim y As Integer = License.manager_count
        Return If(x >= y, True, False)
      End If
      Return True ' для других вариантов будем считать что доступ скорректирем на сервере
    End Function

    Public Shared ReadOnly Property DeptorCountFromLicenseOnline() As Integer
      Get
        ' Not activated gives 0 without touching License.
        Return If(IsActivated, License.debtors_count, 0)
      End Get
    End Property

#Region " Управляющий """

    ''' <summary>
    ''' Получить список всех управляющих з установками
    ''' </summary>
    ''' <param name="applyFilter">true - с выполнением действий энкодинга, ЕФИР, версий</param>
    Friend Shared Function GetLicenseList(Optional ByVal applyFilter As Boolean = True) As ArrayList

      ' Builds one LicenseInfo per stored record. A record whose package fails validation is still
      ' listed, with IsRegistered False. FullName is filled from RegistrarName.
      Dim ret As ArrayList = New ArrayList()

      Dim manager As ContractStorage = New ContractStorage()
      Try

        For Each managerObject As ManagerRecord In manager.Managers

          Dim package As Boolean = False
          ' Validation uses the level saved in MachineInfoLevel by LoadLicenseResponses; any
          ' exception only leaves package False.
          Try
            LicenseManager.ValidateLicense(managerObject.DeveloperPackage, managerObject, managerObject.MachineInfoLevel)
            package = True
          Catch
          End Try

          ret.Add(New LicenseInfo(managerObject.LastName,
                           managerObject.MiddleName,
                           managerObject.FirstName,
                           managerObject.RegistrarName,
                           managerObject.KeyDate,
                           package,
                           managerObject.MaxDeptors,
                           managerObject.SupportKeyDate,
                           managerObject.TerminalCount,
                           managerObject.EfirNumber,
                           managerObject.ContractNumber))
        Next

        If applyFilter Then
          ' The filter's result is returned as is, so it may drop, reorder or replace entries.
          ret = ListFilter(ret)
        End If
        Return ret

      Finally
        manager.Close()
      End Try

    End Function

    Friend Shared Function AddManager(
        ByVal lastName As String,
        ByVal middleName As String,
        ByVal firstName As String,
        ByVal efirNumber As String,
      Optional ByVal createOnly As Boolean = False) As ManagerRecord

      ' The duplicate check below reads RegistrarName from the record after the three name parts
      ' have been set; efirNumber plays no part in it.
      Dim uState As ManagerRecord = New ManagerRecord()
      uState.LastName = lastName
      uState.FirstName = firstName
      uState.MiddleName = middleName
      uState.EfirNumber = efirNumber

      ' With createOnly the record is returned unsaved and storage is never opened.
      If createOnly Then
        Return uState
      End If

      Dim manager As ContractStorage = New ContractStorage()
      Try
        ' A duplicate throws before anything is added; the Finally block still closes the storage.
        If manager.Managers.Contains(uState.RegistrarName) Then
          Throw New Exception("Запрос на имя " + uState.RegistrarName + " уже существует")
        Else
          manager.Managers.Add(uState)
          manager.Save()
          Log.InfoFormat("Create license: {0} {1} {2}, efir number: {3}", uState.LastName, uState.FirstName, uState.MiddleName, uState.EfirNumber)
          Return uState
        End If
      Finally
        manager.Close()
      End Try

    End Function

    Friend Shared Sub DeleteManager(ByVal registrarName As String)
      Dim manager As ContractStorage = New ContractStorage()
      Try
        Dim managers As ManagerCollection = manager.Managers
        ' Looks the record up by registrar name and removes it; the removal is persisted only by
        ' the Save that follows the log entry.
        managers.Remove(managers(registrarName))
        Log.InfoFormat("Delete license: {0}", registrarName)
        manager.Save()
      Finally
        manager.Close()
      End Try
    End Sub

    ''' <summary>
    ''' A locally stored record takes precedence. CredentialValidator is consulted only when the
    ''' lookup raises ManagerNotFoundException.
    ''' </summary>
    Friend Shared Function IsManagerRegistered(ByVal lastName As String, ByVal middleName As String, ByVal firstName As String) As Boolean
      Dim manager As ContractStorage = New ContractStorage()

      Try
        Dim name As ManagerRecord = New ManagerRecord
        name.LastName = lastName
        name.FirstName = firstName
        name.MiddleName = middleName
        name = manager.Managers(name.RegistrarName)
        Return name IsNot Nothing
      Catch ex As ManagerNotFoundException
        Return CredentialValidator(lastName, middleName, firstName)
      Finally
        manager.Close()
      End Try

    End Function

    ''' <summary>
    ''' Names accepted by CredentialValidator get a LicenseInfo built from the online License. Other
    ''' names get one built from their local record. Any exception in the validator path, such as
    ''' License being Nothing or a date failing to parse, lands in the bare Catch, which falls back
    ''' to the local record. A missing record finally reaches the caller as
    ''' ManagerNotFoundException.
    ''' </summary>
    Friend Shared Function GetLicenseInfo(ByVal lastName As String, ByVal middleName As String, ByVal firstName As String) As LicenseInfo

      Dim manager As ContractStorage = New ContractStorage()

      Dim name As ManagerRecord = New ManagerRecord
      name.LastName = lastName
      name.FirstName = firstName
      name.MiddleName = middleName

      Try

        If CredentialValidator(lastName, middleName, firstName) Then

          ' Trial branch: trial_date_start is used as both KeyDate and SupportKeyDate, and the
          ' ten-argument constructor leaves TerminalCount at zero. The resulting LicenseInfo is
          ' trial unless that year reaches UnlimitedDate's year, and its status shows the start
          ' date plus 45 days.
          If License.trial_date_start <> Nothing Then
            Dim v As DateTime = DateTime.Parse(License.trial_date_start)
            ' FullName is composed as last, first, middle name separated by spaces.
            Return New LicenseInfo(lastName, middleName, firstName, lastName + " " + firstName + " " + middleName, v, True, License.debtors_count, v, name.EfirNumber, ContractNumber)
          Else ' простая лицензия с неограниченным периодом бесплатного пользования
            ' Same value as LicenseInfo.UnlimitedDate, so IsTrial is False; the support date and
            ' terminal count come from the online license.
            Dim v As DateTime = New DateTime(2099, 10, 1)
            Dim x As DateTime = DateTime.Parse(License.tech_support)
            Return New LicenseInfo(lastName, middleName, firstName, lastName + " " + firstName + " " + middleName, v, True, License.debtors_count, x, License.terminal_count, name.EfirNumber, ContractNumber)
          End If

        Else
          Try
            ' A not-found raised here is caught by the outer bare Catch, which repeats the lookup;
            ' that second not-found escapes to the caller from the Catch block.
            name = manager.Managers(name.RegistrarName)
          Catch ex As ManagerNotFoundException
            Throw New ManagerNotFoundException
          End Try

          If name IsNot Nothing Then
            Dim y As LicenseInfo = New LicenseInfo(name.LastName, name.MiddleName, name.FirstName, name.RegistrarName, name.KeyDate, True, name.MaxDeptors, name.SupportKeyDate, name.TerminalCount, name.EfirNumber, name.ContractNumber)
            Return y
          Else
            Throw New ManagerNotFoundException
          End If
        End If

      Catch
        Try
          name = manager.Managers(name.RegistrarName)
        Catch ex As ManagerNotFoundException
          Throw New ManagerNotFoundException
        End Try

        If name IsNot Nothing Then
          Dim y As LicenseInfo = New LicenseInfo(name.LastName, name.MiddleName, name.FirstName, name.RegistrarName, name.KeyDate, True, name.MaxDeptors, name.SupportKeyDate, name.TerminalCount, name.EfirNumber, name.ContractNumber)
          Return y
        Else
          Throw New ManagerNotFoundException
        End If
      Finally
        manager.Close()
      End Try

    End Function

    ''' <summary>
    ''' Получить имя управляющего по его ключу лицензии.
    ''' </summary>
    Friend Shared Function FindRegistrarByCode(ByVal code As String, ByRef supportUpdated As Boolean) As String

      Dim manager As ContractStorage = New ContractStorage()
      Try

        ' Reset first so it stays False on every path except the one that stores a new support
        ' date.
        supportUpdated = False

        ' Brute-forces the code: for each record, keys are generated for every day from year 2010
        ' through 2099, with months taken in descending order, and the first match wins. That is
        ' 90 × 365 plus 22 leap days, or 32,872 candidates per record. For example, year 15 with
        ' month 2 tries days 1 to 28.
        For Each managerObject As ManagerRecord In manager.Managers

          For year As Integer = 10 To 99
            For month As Integer = 12 To 1 Step -1
              For day As Integer = 1 To DateTime.DaysInMonth(2000 + year, month)
                Dim key As String = KeyGenerator.GenerateKey(day, managerObject.LastName, managerObject.FirstName, managerObject.MiddleName, year, month)
                ' The code is trimmed, and the match is exact and case-sensitive.
                If code.Trim.Equals(key) Then
                  ' проверка наличия пакета
                  If managerObject.DeveloperPackage Is Nothing OrElse managerObject.KeyDate.Year <> LicenseInfo.UnlimitedDate.Year Then
                    Return managerObject.RegistrarName
                  Else
                    ' The stored date is the matched day and month in year 2000 plus year, saved
                    ' immediately.
                    managerObject.SupportKeyDate = New DateTime(2000 + year, month, day)
                    manager.Save()
                    supportUpdated = True
                    Return managerObject.RegistrarName
                  End If
                End If
              Next

            Next
          Next
        Next

        ' No match in any record gives an empty string.
        Return String.Empty

      Finally
        manager.Close()
      End Try
    End Function

    ''' <summary>
    ''' Список лицензий
    ''' </summary>
    Friend Shared Function LoadLicenseResponses(licenseText As String) As LicenseInfo()
      Dim manager As ContractStorage = New ContractStorage()
      Try

        ' Gets the head of the response chain. The array is sized for every response, but k
        ' advances only for registrars present in the store, so trailing slots stay Nothing when
        ' some are unknown.
        Dim Temp As LicenseResponse = LicenseManager.ParseLicense(licenseText)
        Dim ret As LicenseInfo() = New LicenseInfo(Temp.ResponseCount - 1) {}
        Dim k As Integer = 0

        While Temp IsNot Nothing

          Dim managerObject As ManagerRecord = manager.Managers(Temp.RegistrarName)

          If managerObject IsNot Nothing Then
            ' Maps LevelCode 5 to 1, 6 to 2 and anything above 8 to 3; every other code, including
            ' 7 and 8, stays 0. The result is both the validation level and the MachineInfoLevel
            ' that later validations reuse.
            Dim UpdNew As Integer = 0
            If Temp.LevelCode = 5 Then
              UpdNew = 1 ' Ф186
            End If
            If Temp.LevelCode = 6 Then
              UpdNew = 2 ' Ф200
            End If
            If Temp.LevelCode > 8 Then
              UpdNew = 3
            End If

            ' Validation happens before any field is copied. If it throws, the method exits
            ' without reaching Save, so nothing from this chain is persisted, including records
            ' already updated in memory.
            LicenseManager.ValidateLicense(Temp.DeveloperPackage, managerObject, UpdNew)
            managerObject.InitDate = Temp.InitDate
            managerObject.KeyDate = Temp.KeyDate
            managerObject.DeveloperPackage = Temp.DeveloperPackage
            managerObject.MachineInfoLevel = UpdNew
            managerObject.MaxDeptors = Temp.MaxDeptors
            managerObject.TerminalCount = Temp.TerminalCount
            managerObject.SupportKeyDate = Temp.SupportKeyDate
            managerObject.ContractNumber = Temp.ContractNumber

            ret(k) = New LicenseInfo(managerObject.LastName,
                              managerObject.MiddleName,
                              managerObject.FirstName,
                              managerObject.RegistrarName,
                              managerObject.KeyDate,
                              True,
                              Temp.MaxDeptors,
                              managerObject.SupportKeyDate,
                              managerObject.TerminalCount,
                              managerObject.EfirNumber,
                              managerObject.ContractNumber)


            With ret(k)
              ' Only while the database is online, a database manager record is created. The flag
              ' passed is MaxDeptors above zero, and its login is copied onto the returned entry.
              If DB.GetStatusDB() = DB.StatusDB.Online Then
                ret(k).Login = ManagerBO.CreateManagerRecord(.FirstName, .MiddleName, .LastName, .EfirNumber, .MaxDeptors > 0).login
              End If
            End With

            k += 1
          End If

          Temp = Temp.NextResponse

        End While

        ' A single Save persists all updated records after the whole chain has been processed.
        manager.Save()
        Return ret

      Finally
        manager.Close()
      End Try
    End Function

    ''' <summary>
    ''' Note the parameter order: first, last, then middle name. Every record matching all three
    ''' parts gets the number. Storage is saved even when nothing matched.
    ''' </summary>
    Friend Shared Sub SetEfirNumber(firstName As String, lastName As String, middleName As String, efirNumber As String)
      Dim manager As ContractStorage = New ContractStorage()
      Try
        Dim managerObject As ManagerRecord
        For Each managerObject In manager.Managers
          If managerObject IsNot Nothing Then
            If managerObject.FirstName = firstName And managerObject.LastName = lastName And managerObject.MiddleName = middleName Then
              managerObject.EfirNumber = efirNumber
            End If
          End If
        Next
        manager.Save()
      Finally
        manager.Close()
      End Try
    End Sub

    ''' <summary>
    ''' Clears the package to an empty string, not Nothing; an unknown registrar name changes
    ''' nothing and skips the save.
    ''' </summary>
    Friend Shared Sub ResetDeveloperPackage(registrarName As String)
      Dim manager As ContractStorage = New ContractStorage()
      Try
        Dim managerObject As ManagerRecord = manager.Managers(registrarName)
        If managerObject IsNot Nothing Then
          managerObject.DeveloperPackage = String.Empty
          manager.Save()
        End If
      Finally
        manager.Close()
      End Try
    End Sub

    ''' <summary>
    ''' последняя дата использования ПО (хранение даты в флаге ПО)
    ''' </summary>
    Friend Shared Function GetTrialEndDate() As DateTime
      Dim manager As ContractStorage = New ContractStorage()
      Try
        ' Without the flag the current time is returned, which makes IsTrialExpired's comparison
        ' succeed.
        If manager.Flags.Contains("__UD__") Then
          Return manager.Flags("__UD__").AsDateTime
        Else
          Return DateTime.Now
        End If
      Finally
        manager.Close()
      End Try
    End Function

    ''' <summary>
    ''' Creates the flag or overwrites it with the current time, then persists it.
    ''' </summary>
    Friend Shared Sub UpdateLastUsedDate()
      Dim manager As ContractStorage = New ContractStorage()
      Try
        If Not manager.Flags.Contains("__UD__") Then
          manager.Flags.Add(New NamedValue("__UD__", DateTime.Now))
        Else
          manager.Flags("__UD__").AsDateTime = DateTime.Now
        End If
        manager.Save()
      Finally
        manager.Close()
      End Try
    End Sub

    ''' <summary>
    ''' если нет флага - создаем его с сегодняшней датой
    ''' </summary>
    ''' <remarks></remarks>
    Friend Shared Sub EnsureLastUsedDate()
      ' Adds the flag only when it is absent, so an existing date is never moved. The save runs
      ' either way.
      Dim manager As ContractStorage = New ContractStorage()
      Try
        If Not manager.Flags.Contains("__UD__") Then
          manager.Flags.Add(New NamedValue("__UD__", DateTime.Now))
        End If
        manager.Save()
      Finally
        manager.Close()
      End Try
    End Sub

#End Region

  End Class

End Namespace
