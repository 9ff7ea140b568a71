' Migrates the user settings file when the application version is newer than the version recorded
' in it. UpdateUserSettings runs the migration logics whose version lies above the stored version
' and at or below the app version. First each logic adds columns to the in-memory grid settings,
' then the file is saved and reloaded as XML, and each logic edits a fixed set of grids in that
' XML. The result goes to a temp file that UpdateFiles swaps in, keeping the old file as a "$"
' backup. The settings are then reloaded and the new product version is recorded. On failure after
' the swap starts, the in-memory settings are saved back and the exception is rethrown.
Imports GALRIRIX.Common.USettings
Imports System.IO
Imports System.Xml

Public Class ProcUpdateSettings

    Private ReadOnly _fullPathFile As String

    Public Sub New(ByVal FullPathFile As String)
        _fullPathFile = FullPathFile
    End Sub
    ''' <summary>
    ''' Обновляет настройки пользователя по версии
    ''' </summary>
    Private Sub UpdateUserSettings()
        If GetAppVersion.CompareTo(GetUserSettingsVersion) > 0 Then
            Dim valCurent As New ProductInfoSetting(Application.ProductName, Application.ProductVersion)
            Dim CurentSetings = GARTARO.Common.Settings.Instance.CloneSettings()
            ' UpdateSetting runs before the Try, so an exception raised in it propagates without
            ' RevertSetting being called.
            UpdateSetting(CurentSetings)
            Try
                ' The file swap must come before Reload so the reload reads the migrated file.
                ' SetProductInfo then writes the new version into the reloaded settings.
                UpdateFiles()
                UserSettings.Instance.Reload()
                CurentSetings.Save()
                SetProductInfo(valCurent)
                GARTARO.Common.Settings.Instance.RestoreSettings() ' Загружаем текущие настройки пользователя
            Catch ex As Exception
                RevertSetting()
                Throw
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Возвращает список всех доступных для обновления логик обновления настроек
    ''' </summary>
    Public Function GetAllUpdateLogic() As IList
        ' Both passes of UpdateSetting iterate this list in order, so the sequence in which
        ' migrations run follows the list, not GetVersion.
        Dim list As New ArrayList
        list.Add(New UpdateUserSetting1800)
        list.Add(New UpdateUserSetting1900)
        list.Add(New UpdateUserSetting2300)
        list.Add(New UpdateUserSetting2410)
        list.Add(New UpdateUserSetting2412)
        list.Add(New UpdateUserSetting2511)
        list.Add(New UpdateUserSetting2512)
        list.Add(New UpdateUserSetting2600)
        list.Add(New UpdateUserSetting2616)
        list.Add(New UpdateUserSetting2619)
        list.Add(New UpdateUserSetting2711)

        list.Add(New UpdateUserSetting3040)

        Return list


    End Function
    Public Shared Sub Update()
        Update(UserSettings.Instance.FullPath)
    End Sub
    ''' <summary>
    ''' Обновить
    ''' </summary>
    Public Shared Sub Update(ByVal FullPathName As String)
        Dim proc As New ProcUpdateSettings(FullPathName)
        proc.UpdateUserSettings()
    End Sub
    ''' <summary>
    ''' Ищем версию приложения с которой надо обновится
    ''' </summary>
    Private Function GetUserSettingsVersion() As Version
        Dim Product = UserSettings.Instance.GetProductInfo

        If Not Product Is Nothing Then
            Return Product.Version
        Else
            ' With no product info stored, the file is treated as version 1.7.4.0. That value is
            ' recorded and saved, and the recursive call then returns it from the stored info.
            Dim val As New Version(1, 7, 4, 0)
            Dim NewProduct As New ProductInfoSetting("GARTARO", val)
            SetProductInfo(NewProduct)
            Return GetUserSettingsVersion()
        End If
    End Function
    ''' <summary>
    ''' Возвращает версию приложения
    ''' </summary>
    Private Function GetAppVersion() As Version
        ' Application.ProductVersion must parse as a Version with two to four numeric parts, or
        ' this constructor throws.
        Return New Version(Application.ProductVersion)
    End Function

    ''' <summary>
    ''' Обновляем настройки
    ''' </summary>
    Private Overloads Sub UpdateSetting(ByVal CurentSetings As GARTARO.Common.Settings)

        Dim streamRead As Stream = Nothing
        Dim sw As StreamWriter = Nothing
        Try

            Dim TargetVer = GetAppVersion()
            Dim CurrentVer = GetUserSettingsVersion()

            If CurrentVer < New Version(3, 0, 1, 0) Then UserSettings.Instance.ClearSectionSettings()
            Dim doc As New XmlDocument
            Dim arrObj As IList = GetAllUpdateLogic()
            For Each logic As BaseUpdateUserSettings In arrObj
                ' In the first pass the logics change grid settings in memory only; nothing is
                ' written yet.
                AddNewColumns(logic, TargetVer, CurrentVer)
            Next

            GARTARO.Common.Util.SetNotReadOnly(UserSettings.Instance.FullPath)
            ' Saving here puts the columns just added into the file, so the XML pass below sees
            ' them.
            UserSettings.Instance.Save() ' сохраняем то что есть
            ' Opens the path given to the constructor, whereas the save above and the temp file
            ' use UserSettings.Instance.FullPath. The parameterless Update passes that same path.
            streamRead = New FileStream(FullPath, FileMode.Open, FileAccess.ReadWrite, FileShare.Read)
            Dim readerXml As New StreamReader(streamRead, System.Text.Encoding.Default)
            doc.Load(readerXml)
            For Each logic As BaseUpdateUserSettings In arrObj
                SetUserSettings(logic, TargetVer, CurrentVer, doc)
            Next
            ' The migrated XML is written to the temp file, not over the original; UpdateFiles
            ' later moves it into place.
            sw = New StreamWriter(TempFileName, False, System.Text.Encoding.Default)
            doc.Save(sw)
            sw.Close()
            readerXml.Close()
        Finally
            If Not streamRead Is Nothing Then DirectCast(streamRead, IDisposable).Dispose()
            If Not sw Is Nothing Then DirectCast(sw, IDisposable).Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Устанавливаем настройки
    ''' </summary>
    Public Sub SetUserSettings(ByVal logic As BaseUpdateUserSettings, ByVal TargetVer As Version, ByVal CurrentVer As Version, ByVal SettingDoc As XmlDocument)
        If CanUseUpdate(logic, TargetVer, CurrentVer) Then
            logic.Init(SettingDoc)
            ' Init hands the document to the logic, then each listed grid is updated in turn.
            logic.Update(GridNames.AssemblyGridName)
            logic.Update(GridNames.DebtorsDebtGridName)
            logic.Update(GridNames.MassaGroupsGridName)
            logic.Update(GridNames.MassaAllByGroupGridName)
            logic.Update(GridNames.MassaAllByListGridName)
            logic.Update(GridNames.ProceduresTemplatesGridName)
            logic.Update(GridNames.RegistryClaimGridName)
            logic.Update(GridNames.MailInGridName)
            logic.Update(GridNames.MailOutGridName)
            logic.Update(GridNames.RegistryCreditorGridName)
            logic.Update(GridNames.RegistryClaimBuildingsGridName)
        End If
    End Sub
    ''' <summary>
    ''' Добавляем новые колонки
    ''' </summary>
    Public Sub AddNewColumns(ByVal logic As BaseUpdateUserSettings, ByVal TargetVer As Version, ByVal CurrentVer As Version)
        If CanUseUpdate(logic, TargetVer, CurrentVer) Then
            logic.AddNewColumns(UserSettings.Instance.GetAllGridSettings)
        End If
    End Sub
    ''' <summary>
    ''' Проверяем нужно ли вызывать обновление
    ''' </summary>
    Public Function CanUseUpdate(ByVal logic As BaseUpdateUserSettings, ByVal TargetVer As Version, ByVal CurrentVer As Version) As Boolean
        Return CurrentVer.CompareTo(logic.GetVersion) < 0 AndAlso TargetVer.CompareTo(logic.GetVersion) >= 0
    End Function
    ''' <summary>
    ''' Задаём текущую версию приложения
    ''' </summary>
    Private Sub SetProductInfo(ByVal Product As ProductInfoSetting)
        UserSettings.Instance.AddProductInfo(Product)
        GARTARO.Common.Util.SetNotReadOnly(UserSettings.Instance.FullPath)
        UserSettings.Instance.Save()
    End Sub

    ''' <summary>
    ''' Writes the current in-memory settings back to the file; the catch in UpdateUserSettings
    ''' calls this before rethrowing.
    ''' </summary>
    Public Sub RevertSetting()
        GARTARO.Common.Util.SetNotReadOnly(UserSettings.Instance.FullPath)
        UserSettings.Instance.Save()
    End Sub
    ''' <summary>
    ''' Обновляем файлы
    ''' </summary>
    Private Function UpdateFiles() As Boolean
        Dim backupPath As String = UserSettings.Instance.FullPath() & "$"
        Dim fn As String = UserSettings.Instance.FullPath
        Dim tmp = TempFileName
        ' Any old backup is removed first, because File.Move throws when its destination already
        ' exists.
        If File.Exists(backupPath) Then File.Delete(backupPath)

        Try
            File.Move(fn, backupPath)
            File.Move(tmp, fn)
            Return True
        Catch ex As Exception
            ' If the first move succeeded but the second failed, the backup is moved back to the
            ' original name before the exception is rethrown.
            If File.Exists(backupPath) Then File.Move(backupPath, fn)
            Throw
        End Try
    End Function

    Private ReadOnly Property TempFileName() As String
        Get
            ' "tmp" is appended with no dot, so "user.xml" becomes "user.xmltmp".
            Return String.Format("{0}{1}", UserSettings.Instance.FullPath, "tmp")
        End Get
    End Property

    Public ReadOnly Property FullPath() As String
        Get
            Return _fullPathFile
        End Get
    End Property

End Class
