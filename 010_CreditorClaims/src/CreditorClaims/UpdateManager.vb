Imports log4net
Imports GARTARO.ServerLicense
Imports GARTARO.ServerLicense.Models
Imports GALRIRIX.GARTARO.Common

Namespace CreditorClaims
''' <summary>
''' Класс для проверки обновлений программы.
''' </summary>
Public Class UpdateManager
    Implements IProcedureObserver

    Private Shared log As ILog = LogManager.GetLogger(GetType(UpdateManager))

    ''' <summary>
    ''' Синглтон класса.
    ''' </summary>
    Private Shared _instance As UpdateManager = Nothing

    ''' <summary>
    ''' Объект содержащий версии программы.
    ''' </summary>
    Private Shared versionsObject As versions = Nothing

    ''' <summary>
    ''' Конструктор
    ''' </summary>
    Public Sub New()
        DownloadPath = String.Empty
        _notifyFormList = New List(Of IUpdateNotifier)
    End Sub

#Region "Синглтон"

    Public Shared Function GetInstance() As UpdateManager
        If _instance Is Nothing Then

            _instance = New UpdateManager

        End If

        Return _instance
    End Function

#End Region

#Region "Проверка обновлений"

    ''' <summary>
    ''' Проверяет наличие обновлений программы.
    ''' </summary>
    Public Sub CheckForUpdate()
        Try
            ' Получить последнюю доступную версию.
            Dim lastVersionThisOrOlder = FindLatestVersion(GartaroState.MaxSupportDate)

            ' Если версии нет, то больше ничего проверять не нужно.
            Dim newVersion As Boolean = False

            If Not String.IsNullOrEmpty(lastVersionThisOrOlder) Then
                newVersion = IsNewerVersion(lastVersionThisOrOlder, GetProgramVersion)
            End If

            ' Если найдена последняя доступная версия на данный срок и текущая не равна ей, то требуется обновление.
            If newVersion Then
                ' Скачать обновление.
                DownloadUpdate(lastVersionThisOrOlder)
            End If
        Catch ex As Exception
            log.ErrorFormat("Ошибка при проверке обновления: {0}", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Получает версию текущей программы.
    ''' </summary>
    ''' <returns></returns>
    Private Function GetProgramVersion() As String
        ' Разделяем пункты версии программы.
        Dim versionList = Settings.Instance.PRODUCT_VERSION_FULL.Split(".")


        ' Если количество пунктов 4 и последний 0, то не будем из рассматривать.
        ' Это позволит сравнивать номер версии не только с четвертым сегментом, но и так же с номерами версий в формате №.№.*.
        Dim currentProgramVersion As String
        If Enumerable.Count(versionList) = 4 And versionList(3) = 0 Then
            ' Выдергиваем номер версии без последнего сегмента.
            currentProgramVersion = Join(Enumerable.ToArray(Enumerable.Take(versionList, 3)), ".")
        Else
            ' Если сегментов в номере версии более 4 или последний сегмент содержит не 0, то берем полный номер версии.
            currentProgramVersion = Settings.Instance.PRODUCT_VERSION_FULL
        End If

        Return currentProgramVersion
    End Function

    ''' <summary>
    ''' Получить объект содержащий версии программы.
    ''' </summary>
    ''' <returns></returns>
    Public Function GetVersions() As versions
        If versionsObject Is Nothing Then

            Dim serverLicenseFunctions As New SLFunctions
            Dim versionsString As String = serverLicenseFunctions.GetVersions

            If Not String.IsNullOrEmpty(versionsString) Then
                versionsObject = JsonFunctions.ReadFromString(Of versions)(versionsString)

            Else
                versionsObject = New versions

            End If

        End If

        Return versionsObject
    End Function

    ''' <summary>
    ''' Получает список версий программы.
    ''' </summary>
    ''' <returns></returns>
    Public Function GetSortedVersions() As IOrderedEnumerable(Of versionItem)
        Dim versionsObject = GetVersions()
        Return versionsObject.OrderByDescending(Function(x) Date.Parse(x.date))
    End Function

    ''' <summary>
    ''' Получает последнюю актуальную версию программы.
    ''' </summary>
    ''' <returns></returns>
    Public Function FindLatestVersion(actionDate As Date) As String
        Dim versionObjectList = GetSortedVersions()
        Dim lastVersion = versionObjectList.Where(Function(x)
                                                      Dim vDate = Date.Parse(x.date)

                                                      ' Фильтруем данные по актуальной дате.
                                                      Return (Date.Compare(vDate.Date, actionDate.Date) <= 0) And Enumerable.Count(x.version.Split(".")) = 3

                                                  End Function).FirstOrDefault()

        Dim lastVersionFromServer As String

        If lastVersion IsNot Nothing Then

            Dim currVersion = versionObjectList.Where(Function(x)
                                                          Return (Enumerable.Count(x.version.Split(".")) = 4) And x.version.StartsWith(lastVersion.version & ".", StringComparison.Ordinal)
                                                      End Function).FirstOrDefault()

            If currVersion Is Nothing Then
                lastVersionFromServer = lastVersion.version
            Else
                lastVersionFromServer = currVersion.version
            End If

        Else
            lastVersionFromServer = String.Empty
        End If

        Return lastVersionFromServer
    End Function

    ''' <summary>
    ''' Проверяет есть ли более свежая версия программы по сравнению с текущей.
    ''' </summary>
    ''' <param name="serverVerion">Версия пришедшая с сервера.</param>
    ''' <param name="programVersion">Версия текущей программы.</param>
    ''' <returns></returns>
    Public Function IsNewerVersion(serverVerion As String, programVersion As String) As Boolean
        If Not serverVerion = programVersion Then

            Dim versionObjectList = GetSortedVersions()

            ' Получаем объекты версий для сравнения по дате.
            Dim verObjectServer As versionItem = versionObjectList.Where(Function(x) x.version = serverVerion).FirstOrDefault()
            Dim verObjectProgram As versionItem = versionObjectList.Where(Function(x) x.version = programVersion).FirstOrDefault()

            If verObjectServer IsNot Nothing AndAlso verObjectProgram IsNot Nothing Then
                Dim dateServerStr = verObjectServer.date
                Dim dateProgramStr = verObjectProgram.date

                Dim dateServer As DateTime
                Dim dateProgram As DateTime
                If Date.TryParse(dateServerStr, dateServer) AndAlso Date.TryParse(dateProgramStr, dateProgram) Then

                    ' Если версия с сервера не равна текущей и дата с сервера более свежая,
                    ' то требуется обновление.
                    Return Date.Compare(dateServer, dateProgram) > 0

                End If
            End If

        End If

        Return False
    End Function

    ''' <summary>
    ''' Скачивает обновление.
    ''' </summary>
    ''' <param name="versionLast">Актуальная версия программы.</param>
    Public Sub DownloadUpdate(versionLast As String)
        Dim versionItem As versionItem = GetVersions().Where(Function(x) x.version = versionLast).FirstOrDefault()

        If versionItem IsNot Nothing AndAlso versionItem.download_link IsNot Nothing Then
            Dim fileTemp As String = IO.Path.Combine(ContractStorage.StorageDirectoryUpdate, IO.Path.GetFileName(versionItem.download_link))

            DownloadPath = fileTemp

            ' Очистка старых обновлений из папки обновлений.
            ClearUpdateFiles()

            ' если файл с нужным именем уже есть в папке, то не скачиваем. Проверка на MD5
            If IO.File.Exists(fileTemp) Then
                ' Файл есть, проверяем MD5Sum.
                Dim file As String = GetMD5SumForFile(fileTemp)

                ' сравниваем MD5Sum
                If file.ToUpper() = versionItem.md5_file.ToUpper() Then
                    Refresh()
                    Return
                End If
            End If

            If Settings.Instance.ABackgroundDownloadUpdate Then
                Using wc As New Net.WebClient
                    Dim urlDownload As New Uri(versionItem.download_link)

                    If Settings.Instance.AUseProxy Then
                        wc.Proxy = Settings.Instance.Proxy

                    End If

                    AddHandler wc.DownloadProgressChanged, AddressOf DownloadFileProgressChanged
                    AddHandler wc.DownloadFileCompleted, AddressOf DownloadFileCompleted

                    wc.DownloadFileAsync(urlDownload, fileTemp, versionItem.md5_file)
                End Using
            End If
        End If
    End Sub

    ''' <summary>
    ''' Получает установочный файл ПАУ и вычисляет MD5Sum.
    ''' </summary>
    ''' <param name="filename"></param>
    ''' <returns></returns>
    Private Function GetMD5SumForFile(ByVal filename As String) As String
        Dim filedata As Byte() = IO.File.ReadAllBytes(filename)
        Return GALRIRIX.GARTARO.Common.Util.MD5SUM(filedata)
    End Function

    ''' <summary>
    ''' Очищает старые обновления из папки обновлений.
    ''' </summary>
    Private Sub ClearUpdateFiles()
        Try
            Dim di As New IO.DirectoryInfo(ContractStorage.StorageDirectoryUpdate)
            Dim aryFi As IO.FileInfo() = di.GetFiles()

            For Each fi As IO.FileInfo In aryFi
                'Если файл скачали раньше чем 3 мес назад, удаляем
                If Date.Compare(fi.CreationTime.Date, Date.Now.AddMonths(-3).Date) < 0 Then
                    fi.Delete()
                End If
            Next
        Catch ex As Exception
            ' Ошибок быть не должно. Если они возникнут, просто ничего не делаем.
        End Try
    End Sub

    ''' <summary>
    ''' Запускает программу обновления.
    ''' </summary>
    ''' <param name="updateFileName">Полное имя файла с его расположением на диске, который будет запускаться.</param>
    Public Sub RunUpdater(updateFileName As String, window As Windows.Forms.IWin32Window)
        ' Проверка не открыт ли кто-то кроме нас в программе
        Dim list = GALRIRIX.GARTARO.Data.BO.LegacyBO.GetActiveUserList()

        If list.Count > 1 Then
            Dim msg = "Для корректного обновления ПАУ, закройте программу на всех рабочих местах."
            Alert.Info(window, msg)
        Else
            Dim msg = String.Format("Для обновления программы ее необходимо закрыть.{0}{0}Закрыть программу?", vbNewLine)
            Dim res = Alert.YesNo(window, msg)
            If res Then

                ' Запускаем программу обновления.
                Dim updaterPath = IO.Path.Combine(Windows.Forms.Application.StartupPath, "Updater.exe")

                Dim newProccess = New Process()

                newProccess.StartInfo.FileName = updaterPath
                newProccess.StartInfo.Arguments = updateFileName
                newProccess.Start()

                ' Закрываем программу.
                Windows.Forms.Application.Exit()

            End If
        End If
    End Sub

#End Region

#Region "Загрузка обновлений"

    Public DownloadPath As String

    ''' <summary>
    ''' Сработает при изменении прогресса скачивания обновления.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub DownloadFileProgressChanged(sender As Object, e As Net.DownloadProgressChangedEventArgs)

    End Sub

    ''' <summary>
    ''' Сработает после успешного(или не очень) скачивания обновления.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub DownloadFileCompleted(sender As Object, e As System.ComponentModel.AsyncCompletedEventArgs)
        If e.Error Is Nothing Then
            ' Обновление скачано, сверяем MD5Sum с ожидаемой.
            Dim expectedMd5 As String = TryCast(e.UserState, String)
            Dim actualMd5 As String = Nothing

            Try
                actualMd5 = GetMD5SumForFile(DownloadPath)
            Catch ex As Exception
                log.ErrorFormat("Ошибка при проверке файла обновления: {0}", ex.Message)
            End Try

            If Not String.IsNullOrEmpty(expectedMd5) AndAlso actualMd5 IsNot Nothing AndAlso
               String.Equals(actualMd5, expectedMd5, StringComparison.OrdinalIgnoreCase) Then
                Refresh()
            Else
                log.ErrorFormat("Контрольная сумма файла обновления не совпадает: {0}", DownloadPath)
                Try
                    IO.File.Delete(DownloadPath)
                Catch ex As Exception
                    log.ErrorFormat("Ошибка при удалении файла обновления: {0}", ex.Message)
                End Try
            End If
        Else
            log.ErrorFormat("Ошбика при получении файла обновления: {0}", e.Error)
        End If
    End Sub

#End Region

#Region "Обратные вызовы"

    ''' <summary>
    ''' Список форм вызывающих методы обратного вызова.
    ''' </summary>
    Private _notifyFormList As List(Of IUpdateNotifier)

    ''' <summary>
    ''' Добавляет форму в список форм обратных вызовов.
    ''' </summary>
    ''' <param name="notifyFrom"></param>
    Public Sub Subscribe(notifyFrom As IUpdateNotifier) Implements IProcedureObserver.Subscribe
        If Not _notifyFormList.Contains(notifyFrom) Then
            _notifyFormList.Add(notifyFrom)
        End If
    End Sub

    Public Sub Unsubscribe(notifyFrom As IUpdateNotifier) Implements IProcedureObserver.Unsubscribe
        _notifyFormList.Remove(notifyFrom)
    End Sub

    ''' <summary>
    ''' Вызывается после того как обновление успешно скачено.
    ''' Производит вызов всех зарегистрированных обратных вызовов.
    ''' </summary>
    Public Sub Refresh() Implements IProcedureObserver.Refresh
        For Each notify In _notifyFormList
            notify.ShowNotifyUpdate(DownloadPath)
        Next
    End Sub

#End Region

End Class
End Namespace
