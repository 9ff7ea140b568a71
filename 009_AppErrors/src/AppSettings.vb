' Keeps the program's settings in one shared instance, which is built the first time the class is
' touched. Construction sets the thread culture and the registry key prefix. LoadWindowState reads
' the window geometry from the current user's registry, resolves the database path from the XML
' settings file and builds ConnectionString from that same file. SaveWindowState writes the
' geometry back. Until LoadWindowState runs, ConnectionString is Nothing and ADataBasePath points
' beside the executable.
Imports Microsoft.Win32
Imports Microsoft.Win32.Registry
Imports log4net

Public Class AppSettings

    Private Const APAU_DATABASE_FILENAME As String = "gartaro.mdb"
    Private Const SETTLEMENTS_DATABASE_FILENAME As String = "settlements.mdb"

    Private Const PASSWORD As String = "<database-password>"
    Private Const ADMIN As String = "Admin"
    Private Const ASD_CAPTION As String = "SettlementsEd"

    Public Version As String = "0.0.0"

    Public Const CyrillicCodePage As Integer = 1251
    Public WindowWidth As Integer
    Public WindowHeight As Integer
    Public WindowLeft As Integer
    Public WindowTop As Integer
    Public WindowMaximized As Boolean
    Public ConnectionString As String
    Protected DataBasePathOverride As String = Nothing
    Protected AppRegistryKeyValue As String
    Protected FirstRunFlag As Boolean
    Private Shared Log As ILog = log4net.LogManager.GetLogger(GetType(AppSettings))
    ''' <summary>
    ''' Shared initializers run in textual order, so Log is set before this constructor runs. The
    ''' culture change applies only to the thread that first touches AppSettings.
    ''' </summary>
    Private Shared Ainstance As New AppSettings()
    Private Sub New()
        ' The culture is ru-RU, with dates forced to dd.MM.yyyy, times to HH:mm, comma decimals
        ' and space group separators. The validators parse with the current culture, so on this
        ' thread 12,5 reads as twelve and a half.
        Dim cultureInfo As New System.Globalization.CultureInfo("ru-RU")
        With cultureInfo
            .DateTimeFormat.ShortDatePattern = "dd.MM.yyyy"
            .DateTimeFormat.ShortTimePattern = "HH:mm"
            With .NumberFormat
                .CurrencyDecimalSeparator = ","
                .CurrencyGroupSeparator = " "
                .NumberDecimalSeparator = ","
                .NumberGroupSeparator = " "
                .PercentDecimalSeparator = ","
                .PercentGroupSeparator = " "
            End With
        End With
        Threading.Thread.CurrentThread.CurrentCulture = cultureInfo
        Threading.Thread.CurrentThread.CurrentUICulture = Threading.Thread.CurrentThread.CurrentCulture
        ' This prefix is joined to "SettlementsEd\" with no separator, so it must end with a
        ' backslash for the subkey to nest under it.
        AppRegistryKey = Program.ApplicationRegistryKey
    End Sub

    Public Shared ReadOnly Property Instance() As AppSettings
        Get
            Return Ainstance
        End Get
    End Property

    Public Shared ReadOnly Property SettingsFileName() As String
        Get
            Return System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "EvvoTo", "GARTARO", "settings.config")
        End Get
    End Property

    Private ReadOnly Property ADefaultDataBasePath() As String
        Get
            Return System.IO.Path.Combine(NativeMethods.GetSpecialFolderPath(46), "ПАУ\gartaro.mdb")
        End Get
    End Property

    Public Property AppRegistryKey() As String
        Get
            Return AppRegistryKeyValue
        End Get
        Set(ByVal value As String)
            AppRegistryKeyValue = value
        End Set
    End Property

    Public ReadOnly Property IsFirstRun() As Boolean
        Get
            Return FirstRunFlag
        End Get
    End Property

    Public Property ADataBasePath() As String
        Get
            ' With no override, or after the property is set to Nothing, the path is the file
            ' named by APAU_DATABASE_FILENAME in the executable's folder.
            If DataBasePathOverride Is Nothing Then Return System.IO.Path.Combine(System.IO.Path.GetDirectoryName(Application.ExecutablePath), APAU_DATABASE_FILENAME)
            Return DataBasePathOverride
        End Get
        Set(ByVal value As String)
            DataBasePathOverride = value
        End Set
    End Property

    Public ReadOnly Property SDataBasePath() As String
        Get
            ' The settlements file always comes from the same folder as ADataBasePath, so changing
            ' that path moves both databases.
            Return System.IO.Path.Combine(System.IO.Path.GetDirectoryName(ADataBasePath), SETTLEMENTS_DATABASE_FILENAME)
        End Get
    End Property

    Public Sub SaveWindowState()
        Dim skey As RegistryKey
        ' The key is opened writable and created when missing, so the first save also creates it.
        ' Integers are stored as DWORD values and the Boolean as the text True or False, which
        ' CBool reads back in LoadWindowState.
        skey = CurrentUser.OpenSubKey(AppRegistryKeyValue & _
            "SettlementsEd\", True)
        If skey Is Nothing Then
            skey = CurrentUser.CreateSubKey(AppRegistryKeyValue & _
                "SettlementsEd\")
        End If
        skey.SetValue("WindowWidth", WindowWidth)
        skey.SetValue("WindowHeight", WindowHeight)
        skey.SetValue("WindowLeft", WindowLeft)
        skey.SetValue("WindowTop", WindowTop)
        skey.SetValue("WindowMaximized", WindowMaximized)
        skey.Close()
    End Sub

    Protected Sub ResetWindowState()
        ' This is the only place FirstRunFlag becomes True, so IsFirstRun is True just when the
        ' registry key was absent at load.
        FirstRunFlag = True
        WindowWidth = 1024
        WindowHeight = 740
        WindowLeft = 0
        WindowTop = 0
        WindowMaximized = False
    End Sub

    Public Sub LoadWindowState()
        Dim stringBuilder As Text.StringBuilder
        Dim skey As RegistryKey
        skey = CurrentUser.OpenSubKey(AppRegistryKeyValue & _
            "SettlementsEd\", False)
        If skey Is Nothing Then
            ResetWindowState()
        Else
            Try
                ' GetValue's default covers a value name that is missing inside an existing key,
                ' and gives the same sizes that ResetWindowState uses.
                WindowWidth = CInt(skey.GetValue("WindowWidth", 1024))
                WindowHeight = CInt(skey.GetValue("WindowHeight", 740))
                WindowLeft = CInt(skey.GetValue("WindowLeft", 0))
                WindowTop = CInt(skey.GetValue("WindowTop", 0))
                WindowMaximized = CBool(skey.GetValue("WindowMaximized", False))
            Finally
                skey.Close()
            End Try
        End If
        Dim appver As String = Application.ProductVersion
        Version = Left(appver, appver.LastIndexOf("."c))
        Dim x As New Xml.XmlDocument
        ' Any failure here, such as a missing file or bad XML, falls back to the default path. It
        ' also leaves x without a root, which SettingValue treats as all defaults.
        Try
            x.Load(SettingsFileName)
            Dim dbpath As Xml.XmlNode = x.DocumentElement.SelectSingleNode("DBPATH")
            ' A DBPATH that is blank or only whitespace counts as absent.
            If dbpath IsNot Nothing AndAlso Not String.IsNullOrEmpty(dbpath.InnerText.Trim()) Then
                ADataBasePath = dbpath.InnerText.Trim()
            Else
                ADataBasePath = ADefaultDataBasePath
            End If
        Catch ex As Exception
            ADataBasePath = ADefaultDataBasePath
        End Try
        Log.InfoFormat("Database Path: {0}", SDataBasePath)
        stringBuilder = New Text.StringBuilder
        With stringBuilder
            ' The settlements tables live in the program's PostgreSQL database (sql/settlements.sql), as its settings name it.
            .Append("Host=").Append(SettingValue(x, "PGDBServer", "localhost")).Append(";Port=").Append(SettingValue(x, "PGDBPort", "5432")).Append(";")
            .Append("Database=").Append(SettingValue(x, "PGDBName", "gartaro")).Append(";")
            .Append("Username=").Append(SettingValue(x, "PGDBUser", "gartaro")).Append(";Password=").Append(SettingValue(x, "PGDBPassword", "gartaro")).Append(";")
        End With
        ' With no settings file, every part takes its default, giving host localhost on port 5432.
        ' Values are appended as found, with only surrounding whitespace trimmed.
        ConnectionString = stringBuilder.ToString
    End Sub

    ' A value of the program's settings file (an element under its root), else the default.
    Private Shared Function SettingValue(ByVal x As Xml.XmlDocument, ByVal name As String, ByVal defaultValue As String) As String
        ' DocumentElement is Nothing when Load failed in LoadWindowState, so every setting then
        ' returns its default.
        Dim node As Xml.XmlNode = If(x.DocumentElement Is Nothing, Nothing, x.DocumentElement.SelectSingleNode(name))
        If node Is Nothing OrElse String.IsNullOrEmpty(node.InnerText.Trim()) Then Return defaultValue
        Return node.InnerText.Trim()
    End Function

End Class
