Imports System.IO
Imports System.Web.Script.Serialization
Imports GARTARO.Domain
Imports GARTARO.ServerLicense
Imports GARTARO.ServerLicense.Models

Namespace CreditorClaims
''' <summary>
''' Reads and writes the licence file through ContractStorage and keeps date_create, the usage date
''' saved with each write.
''' </summary>
Public Class LicenseFile

    ''' <summary>
    ''' Shared per process. It starts at launch time and is moved by CheckUsageDate and
    ''' WriteLicenseFile.
    ''' </summary>
    Private Shared date_create As Date = Date.Now
    Private Shared log As log4net.ILog = log4net.LogManager.GetLogger(GetType(LicenseFile))

    ''' <summary>
    ''' Записать лицензию в файл и обновить дату создания
    ''' </summary>
    ''' <param name="license_envelope">The license envelope.</param>
    Public Shared Sub WriteLicenseFile(ByVal license_envelope As license_envelope)

        Try
            'проверяем дату использования лицензии в файле
            If Not CheckUsageDate() Then Return

            Dim NewDateCreate As Date = SLFunctions.GetCurrentDate

            ' TimeSpan.Days truncates toward zero, so a gap under one day in either direction,
            ' e.g. 23 hours, gives 0 and keeps the current value.
            Dim tmp = (date_create - NewDateCreate)

            If tmp.Days <> 0 Then
                date_create = NewDateCreate
            End If

            Dim manLic = LicenseChecker.ManagersFromServer

            ' Replaces the whole stored content; managers come from the last server answer.
            ContractStorage.A((New license_file With {.managers = manLic, .license_envelope = license_envelope, .usage_date = date_create}).WriteToString)

        Catch exception As Exception
            log.ErrorFormat("Ошибка записи лицензии: {0}", exception.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Сбрасываем файл
    ''' </summary>
    Public Shared Sub ClearLicenseFile()
        ' Empty content makes ReadLicenseFile return Nothing, so the next CheckUsageDate passes.
        ContractStorage.A("")
    End Sub

    ''' <summary>
    ''' Проверяем дату использования лицензии в файле
    ''' </summary>
    ''' <returns></returns>
    Private Shared Function CheckUsageDate() As Boolean

        ' A missing, empty or invalid file gives Nothing, and then the check passes.
        Dim license_file = ReadLicenseFile()

        If license_file IsNot Nothing Then
            ' A stored usage date later than now means the clock is behind the last write.
            If license_file.usage_date <= Date.Now Then

                'ограничение что бы нельзя было перевести время для сбора статистики, и посотянно передвигать 
                date_create = Date.Now
            Else
                GALRIRIX.GARTARO.Common.Alert.Warning(Nothing, "Дата запуска программы не совпадает с требуемой.")
                Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Проверка на то, что не передвинули календарь
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function IsDateNotInFuture(on_type As Date) As Boolean
        If on_type > Date.Now Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Считывание лицензии из файла
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function ReadLicenseFile() As license_file
        ' Only FileNotFoundException is caught here; other exceptions from reading, parsing or
        ' decrypting go to the caller.
        Try
            Dim json = ContractStorage.D()

            If String.IsNullOrEmpty(json) Then
                log.[Error]("Ошибка чтения лицензии из файла. Файл пуст")
                Return Nothing
            End If

            Dim license_file = json.ReadFromString(Of license_file)

            Dim license_unpacked = SLFunctions.DecryptLicenseGARTARO(license_file.license_envelope.license, license_file.license_envelope.license_signature).ReadFromString(Of license_unpacked)
            'проверяем годность лицензии
            If (New SLFunctions).IsValidLicenseFromFile(license_unpacked, license_file.date_recording, license_file.hours_active_license, GartaroState.ProductEdition) Then
                license_file.license_unpacked = license_unpacked
                Return license_file
            Else
                log.[Error]("Ошибка чтения лицензии из файла. Не проходит валидация")
            End If

        Catch ex As FileNotFoundException
            log.[Error]("Ошибка чтения лицензии из файла. Файл не найден")
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Проверяем является ли менеджер арбитражным на основании лицензии из файла
    ''' </summary>
    ''' <param name="ableProjectGroup">Название проф сообщества</param>
    ''' <returns></returns>
    Public Shared Function IsManagerNameLicensed(ableProjectGroup As String) As Boolean
        Dim license_file = ReadLicenseFile()

        If license_file IsNot Nothing AndAlso license_file.managers IsNot Nothing Then
            For Each manager In license_file.managers
                ' Exact, case-sensitive match against each manager name; no licence file or no
                ' managers gives False.
                If ableProjectGroup = manager.Name Then
                    Return True
                End If
            Next
        End If

        Return False
    End Function

End Class
End Namespace
