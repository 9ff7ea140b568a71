' Keeps the user's program settings in one lazily created shared object, loads them from an XML
' file under the user's application-data folder, and writes them back. Reflection ties the class
' to the file: every public read/write instance property is one element named after the property,
' read through FromText and written with the invariant culture, so saved files read back the same
' on any locale. Instance loads the object on first use and reads SettingsFileName, so that path
' must be set before Instance is first touched, or its setter drops the loaded object. The
' read-only properties are worked out on each read from the stored values, the program folder and
' the temp folder, and several of them create their folder as a side effect. VerifyingAccessLink
' and Proxy reuse the stored proxy values to reach web addresses.
Imports System.Globalization
Imports System.Net
Imports System.Reflection
Imports System.Xml

Namespace GALRIRIX.GARTARO.Common

    ''' <summary>
    ''' How the program starts: the start dialog to show. The licence manager's names stand for the
    ''' start's modes it opens in: ANone (from the login) shows the manager and the help, Checked
    ''' (the manager alone, closing it ends the program) the manager only, Login (from the
    ''' settings window) the help only.
    ''' </summary>
    Public Enum StartUpMode
        ''' <summary>
        ''' The names below are aliases, so each pair of names shares one value and Enum.Parse
        ''' accepts either name for it.
        ''' </summary>
        ANone = 0
        Checked = 1
        Login = 2
        ''' <summary>
        ''' AutoMode has no alias.
        ''' </summary>
        AutoMode = 3
        ''' <summary>
        ''' For a value with more than one name, Enum.ToString returns one of them, and which one is
        ''' not defined. Save therefore may write either name, and Load accepts both.
        ''' </summary>
        ShowManagerAndShowHelp = ANone
        ShowManagerButNotHelp = Checked
        ShowHelpButNotManager = Login
    End Enum

    ''' <summary>
    ''' The user's settings of the program, kept as XML in settings.config under the user's
    ''' application-data folder (EvvoTo/GARTARO, the file 009 reads its DBPATH from). Every public
    ''' read/write property is one element of the file; the read-only ones are worked out from
    ''' them and from the program's folder. A value missing from the file keeps its default.
    ''' </summary>
    Public Class Settings

        ''' <summary>
        ''' The log4net logger for this class; it records failed reads of a settings file and
        ''' addresses that cannot be reached.
        ''' </summary>
        Private Shared ReadOnly _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(Settings))
        ''' <summary>
        ''' Stays Nothing until Instance is first read; the SettingsFileName setter clears it again.
        ''' </summary>
        Private Shared _instance As Settings
        ''' <summary>
        ''' Nothing means the default path under ApplicationData, which is built on the first read.
        ''' </summary>
        Private Shared _settingsFileName As String

        ''' <summary>The documents the financial analysis' generators make (Document rows of 080_finanaliz.sql): the company's
        ''' analysis, the signs of fictitious bankruptcy, the external management plan.</summary>
        Public Shared ReadOnly FINANALIZ_CODE_2 As Guid = Util.ConvertLongToGuid(9101)
        ''' <summary>
        ''' These ids are shared read-only fields, not instance properties, so StoredProperties
        ''' skips them and they never go into the settings file.
        ''' </summary>
        Public Shared ReadOnly FICTBANKRUPT As Guid = Util.ConvertLongToGuid(9102)
        Public Shared ReadOnly VUPLAN As Guid = Util.ConvertLongToGuid(9103)

        ''' <summary>Who a letter's envelope names as its sender.</summary>
        Public Enum EnvelopeFromEnum
            ''' <summary>
            ''' The members take the values 0 to 22 in declaration order, but the file stores the
            ''' name. Renaming a member makes Enum.Parse fail on an old file, and that stops Load.
            ''' </summary>
            DebtorFPName
            DebtorShortName
            Deptor
            DeptorManager
            EFRSB
            EnvelopeFrom_2013_wo_chief
            EnvelopeFrom_2014
            FullSender_InBrackets
            Manager
            ManagerCompanyName
            ManagerDebtorShortName
            ManagerDeptor
            ManagerDeptor2
            ManagerDeptor2Short
            ManagerFIO_Reverse
            ManagerSRO
            Manager_InBrackets
            ProcedureInstrFull_ManagerFIO
            ProcedureInstr_ManagerFIO
            Provider
            Russian_post
            egeInterlocutor
            egeInterlocutorMale
        End Enum

        Public Shared ReadOnly Property Instance As Settings
            Get
                ' The return value of Load is ignored here, so a missing or broken file still
                ' gives an object holding the defaults. A missing file also sets IsFirstRun.
                If _instance Is Nothing Then
                    _instance = New Settings()
                    _instance.Load(SettingsFileName)
                End If
                Return _instance
            End Get
        End Property

        ''' <summary>The user's settings file; set before the first use of Instance to keep them elsewhere.</summary>
        Public Shared Property SettingsFileName As String
            Get
                If _settingsFileName Is Nothing Then
                    ' Roaming application data, e.g.
                    ' ...\AppData\Roaming\<vendor>\GARTARO\settings.config.
                    _settingsFileName = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "EvvoTo", "GARTARO", "settings.config")
                End If
                Return _settingsFileName
            End Get
            Set(ByVal value As String)
                ' Clearing _instance makes the next Instance read create a new object and load it
                ' from the new path. References taken earlier keep the old object.
                _settingsFileName = value
                _instance = Nothing
            End Set
        End Property

        ''' <summary>The settings every user of the machine starts from (written by the installation).</summary>
        Public Shared ReadOnly Property MachineSettingsFileName As String
            Get
                ' The relative path is the same as the user's file but sits under
                ' CommonApplicationData, so the machine file has the same element layout and Load
                ' reads it the same way.
                Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "EvvoTo", "GARTARO", "settings.config")
            End Get
        End Property

#Region "Kept in the file"
        ''' <summary>
        ''' Each property name is its XML element name. Renaming a property leaves its saved value
        ''' unread, so the property keeps its default.
        ''' </summary>
        Public Property ASaveLog As Boolean = True
        Public Property AIsUnitThousand As Boolean = True
        Public Property AIsUnitThousandPhysical As Boolean = True
        Public Property ASomeContactInPackage As Boolean = False
        Public Property AUseProxy As Boolean = False
        Public Property ANewPostAddressForm As Boolean = False
        Public Property AGenerateDocsInHtml As Boolean = True
        Public Property AShowPanel As Boolean = True
        Public Property AManagerTaskOpened As Boolean = False
        Public Property AManagerProcedureShowClosed As Boolean = False
        Public Property AUseMorpher As Boolean = False
        Public Property AIsAutoLogin As Boolean = False
        Public Property AMessengerClubAUIsCollapsed As Boolean = False
        Public Property AShowManagerTaskPanel As Boolean = True
        Public Property AMessengerClubAUOnRightPanel As Boolean = True
        Public Property AConsiderTransferAccountTransactionsInTotalSum As Boolean = False
        Public Property AAdvGraphicView As Boolean = False
        Public Property TakeSoldPrice As Boolean = False
        Public Property IsUseFakeDataForDemonstrate As Boolean = False
        Public Property ACheckMsgPerDay As Boolean = False
        Public Property ShowWarningAboutTransferSumsInManagerFinReport As Boolean = True
        Public Property AdvancedVU As Boolean = False
        Public Property ATypicalManagerReportFormRI As Boolean = True
        Public Property ATypicalManagerReportFormRD As Boolean = True
        Public Property AShowCreditorPercentsInBulletins As Boolean = False
        Public Property ASearchProceduresFromStrBegin As Boolean = False
        Public Property ARegistryOff As Boolean = False
        Public Property ARegisterFromEfir As Boolean = False
        Public Property ARegisterFromDatamart As Boolean = False
        Public Property ARegisterFromBankrotech As Boolean = False
        Public Property APrintSecretary As Boolean = False
        Public Property ANewConfig As Boolean = False
        Public Property AIntegrationPEP As Boolean = False
        Public Property AGroupAccountCategory As Boolean = False
        Public Property ACheckMessageAction As Boolean = True
        Public Property ABackgroundDownloadUpdate As Boolean = True
        Public Property AAskBeforeExit As Boolean = True
        Public Property DoNotShowMessageAboutCountryInRegistryBuilding As Boolean = False
        Public Property DoNotShowCreditorsNotificationListWillNotSaved As Boolean = False
        Public Property AdvancedQueue1 As Boolean = False
        Public Property AdvancedQueue2 As Boolean = False
        Public Property AdvancedQueue3 As Boolean = False
        Public Property AdvancedQueue4 As Boolean = False
        Public Property AWindowMaximized As Boolean = False
        Public Property AVAT As Boolean = False
        Public Property AUseOtherProgramForDoc As Boolean = False
        Public Property AUseIE As Boolean = False
        Public Property AShowProcedureContinueHistory As Boolean = False
        Public Property ASearchInLookupOnAnalytics As Boolean = False
        Public Property ARegistryBShowArch As Boolean = False
        Public Property AOrderByAccountTrans As Boolean = False
        Public Property AOrderByCategoryAccountTrans As Boolean = False
        Public Property AOrderByDateAccountTrans As Boolean = True
        Public Property AGroupCreditorCurClaim As Boolean = False
        Public Property AGroupAward As Boolean = False
        Public Property ACheckGartaroNews As Boolean = True
        Public Property IsFirstOpenManagerTasks As Boolean = True
        Public Property IgnoreMaintenanceCheck As Boolean = False
        Public Property ARightPanel As Boolean = False
        Public Property ShowPrepareDataForPreviewButton As Boolean = False
        Public Property PGSSL As Boolean = False
        Public Property ManReportNShowActionReportSection As Boolean = True
        Public Property ManReportNShowCompleteMeetingsSection As Boolean = True
        Public Property ManReportNShowCurrentClaimsSection As Boolean = True
        Public Property ManReportNShowExpenseSection As Boolean = True
        Public Property ManReportNShowMailsSection As Boolean = True
        Public Property ManReportNShowOtherDataSection As Boolean = True
        Public Property ManReportNShowSubsidiarySection As Boolean = True
        Public Property ManReportKPShowActionReportSection As Boolean = True
        Public Property ManReportKPShowCompleteMeetingsSection As Boolean = True
        Public Property ManReportKPShowCurrentClaimsSection As Boolean = True
        Public Property ManReportKPShowMailsSection As Boolean = True
        Public Property ManReportKPShowOtherDataSection As Boolean = True
        Public Property ManReportODShowActionReportSection As Boolean = True
        Public Property ManReportODShowCompleteMeetingsSection As Boolean = True
        Public Property ManReportODShowCurrentClaimsSection As Boolean = True
        Public Property ManReportODShowMailsSection As Boolean = True
        Public Property ManReportODShowOtherDataSection As Boolean = True
        Public Property ManReportRDShowActionReportSection As Boolean = True
        Public Property ManReportRDShowCompleteMeetingsSection As Boolean = True
        Public Property ManReportRDShowExpenseSection As Boolean = True
        Public Property ManReportRDShowMailsSection As Boolean = True
        Public Property ManReportRDShowOtherDataSection As Boolean = True
        Public Property ManReportRIShowActionReportSection As Boolean = True
        Public Property ManReportRIShowCompleteMeetingsSection As Boolean = True
        Public Property ManReportRIShowLivingWageSection As Boolean = True
        Public Property ManReportRIShowMailsSection As Boolean = True
        Public Property ManReportRIShowOtherDataSection As Boolean = True
        ''' <summary>
        ''' Integers are parsed with Convert.ChangeType. Text that is out of Int32 range throws, and
        ''' that ends Load.
        ''' </summary>
        Public Property AMessengerClubAUWidth As Integer = 300
        Public Property AMessengerClubAUHeight As Integer = 400
        Public Property AWindowWidth As Integer = 1024
        Public Property AWindowHeight As Integer = 740
        Public Property AWindowTop As Integer = 20
        Public Property AWindowLeft As Integer = 20
        Public Property AManagerTaskPanelWidth As Integer = 250
        Public Property AManagerTaskPropsIndex As Integer = 0
        Public Property AMessageDays As Integer = 30
        Public Property AFontSize As Integer = 12
        Public Property ADocTplWindowWidth As Integer = 800
        Public Property ADocTplWindowHeight As Integer = 600
        Public Property AAWWidth As Integer = 800
        Public Property AAWHeight As Integer = 600
        Public Property AAWTop As Integer = 20
        Public Property AAWLeft As Integer = 20
        Public Property ALeftPanelWidth As Integer = 250
        Public Property AProxyPort As Integer = 8080
        Public Property PGDBPort As Integer = 5432
        Public Property MessagesUpdateTime As Integer = 300
        Public Property AParagraphMargin As Integer = 0
        ''' <summary>
        ''' Doubles are written and read with the invariant culture, so 1.5 is stored as "1.5" even
        ''' under ru-RU, where it would show as "1,5".
        ''' </summary>
        Public Property APageTop As Double = 2
        Public Property APageBottom As Double = 2
        Public Property APageLeft As Double = 3
        Public Property APageRight As Double = 1.5
        Public Property APageHeader As Double = 1.25
        Public Property APageFooter As Double = 1.25
        ''' <summary>
        ''' Empty element text reads back as Guid.Empty through FromText. Any other text must parse
        ''' as a Guid, or Load stops.
        ''' </summary>
        Public Property ALastManager As Guid = Guid.Empty
        Public Property ALastProcedure As Guid = Guid.Empty
        Public Property ALastDeptor As Guid = Guid.Empty
        Public Property LastManagerRegister As Guid = Guid.Empty
        ''' <summary>
        ''' These four values, with PGDBPort, make up AConnectedDBPath and decide IsLocalDB when
        ''' DBConnectionType is not "MA".
        ''' </summary>
        Public Property PGDBServer As String = "localhost"
        Public Property PGDBName As String = "gartaro"
        Public Property PGDBUser As String = "gartaro"
        Public Property PGDBPassword As String = "gartaro"
        Public Property DBConnectionType As String = "PG"
        Public Property AFontFamily As String = "Times New Roman"
        Public Property ASection As String = ""
        Public Property ALastLogin As String = ""
        Public Property APasswdHash As String = ""
        Public Property ALastUserEmail As String = ""
        Public Property AProxyServer As String = ""
        Public Property AProxyLogin As String = ""
        Public Property AProxyPassword As String = ""
        Public Property AOtherProgramPath As String = ""
        Public Property AMailRegistryShippingPoint As String = ""
        Public Property AMailRegistryTypeEnvelope As String = ""
        Public Property AMailRegistryTypePayment As String = ""
        Public Property ARsitContract As String = ""
        Public Property ARsitLogin As String = ""
        Public Property ARsitPassword As String = ""
        Public Property AReplicaDBPath As String = ""
        Public Property AImportSettingsPath As String = ""
        Public Property VersionEFRSB As String = ""
        Public Property LastGARTAROVersion As String = ""
        Public Property DefaultCountryForContact As String = "Россия"
        Public Property PgUtilsDir As String = "/usr/bin"
        ' The analytics service: the local stand-in (stubs/AnalyticsService) serves on this address.
        Public Property ALinkAnalytics As String = "http://127.0.0.1:8765"
        Public Property DataMartLink As String = ""
        Public Property DatamartAPILink As String = ""
        Public Property AUCommunityLink As String = ""
        Public Property RamsLink As String = ""
        Public Property RbnkLink As String = ""
        Public Property AmapLink As String = ""
        Public Property RsitLink As String = ""
        Public Property RsitProfileLink As String = ""
        ''' <summary>The Bankro.TECH account registration service (AccountRegistrationHelper posts to it).</summary>
        Public Property BankrotechLink As String = ""
        Public Property ALinkToDiagnostic As String = ""
        Public Property FedresursLink As String = "https://fedresurs.ru"
        Public Property ALinkArbitr As String = "https://kad.arbitr.ru/"
        Public Property BaseEfrsbUrl As String = "https://bankrot.fedresurs.ru"
        Public Property RussianPostLink As String = "https://www.pochta.ru/"
        Public Property RussianPostSendingLink As String = "https://otpravka.pochta.ru/"
        Public Property ADBPath As String = ""
        ''' <summary>
        ''' The initializer runs for every new Settings, so each copy starts with Documents\ПАУ
        ''' until the file overrides it.
        ''' </summary>
        Public Property AFMRoot As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "ПАУ")
        ''' <summary>The folder of the file index; the object index stands beside it (Objects).</summary>
        Public Property AFMIndex As String = Path.Combine(Path.GetDirectoryName(SettingsFileName), "Index", "Files")
        ''' <summary>
        ''' Stored by name and read back with Enum.Parse.
        ''' </summary>
        Public Property AStartUpMode As StartUpMode = StartUpMode.ANone
        Public Property EnvelopeFrom As EnvelopeFromEnum = EnvelopeFromEnum.Manager
        ''' <summary>
        ''' MinValue unless the file has a date; DateTime round-trips through the invariant format.
        ''' </summary>
        Public Property NextMaintenanceRunDate As DateTime = DateTime.MinValue
#End Region

#Region "Worked out"
        ''' <summary>True when no settings file was found at the start.</summary>
        Public ReadOnly Property IsFirstRun As Boolean

        ''' <summary>The database sits on this machine (an Access file, or PostgreSQL on localhost).</summary>
        Public ReadOnly Property IsLocalDB As Boolean
            Get
                ' "MA" is the connection type the class treats as an Access file (see ExistsDB),
                ' and it counts as local whatever PGDBServer holds.
                If DBConnectionType = "MA" Then Return True
                ' The first two comparisons are exact and case-sensitive, so "LOCALHOST" gives
                ' False unless it equals the machine name. Only the machine-name check ignores
                ' case.
                Return PGDBServer = "localhost" OrElse PGDBServer = "127.0.0.1" OrElse String.Equals(PGDBServer, Environment.MachineName, StringComparison.OrdinalIgnoreCase)
            End Get
        End Property

        ''' <summary>
        ''' With the defaults and a non-"MA" type this gives "localhost:5432/gartaro". With "MA" it
        ''' gives the file path as it stands.
        ''' </summary>
        Public ReadOnly Property AConnectedDBPath As String
            Get
                Return If(DBConnectionType = "MA", ADBPath, String.Format("{0}:{1}/{2}", PGDBServer, PGDBPort, PGDBName))
            End Get
        End Property

        ''' <summary>The root of the case folders of the connected database.</summary>
        Public ReadOnly Property AConnectedFMRoot As String
            Get
                ' Returns AFMRoot unchanged; the connected database does not alter it here.
                Return AFMRoot
            End Get
        End Property

        Public ReadOnly Property ADefaultDBPath As String
            Get
                ' Builds a path under CommonApplicationData\ПАУ; it does not read ADBPath or check
                ' that the file exists.
                Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "ПАУ", "gartaro.mdb")
            End Get
        End Property

        ''' <summary>The settlements directory beside the database.</summary>
        Public ReadOnly Property SDataBasePath As String
            Get
                ' With ADBPath "D:\Data\base.mdb" this gives "D:\Data\settlements.mdb". With an
                ' empty ADBPath it falls back to the program folder.
                Dim folder = If(String.IsNullOrEmpty(ADBPath), ProgramFolder, Path.GetDirectoryName(ADBPath))
                Return Path.Combine(folder, "settlements.mdb")
            End Get
        End Property

        Private Shared ReadOnly Property ProgramFolder As String
            Get
                ' The folder the program runs from; it does not depend on the working directory.
                Return AppDomain.CurrentDomain.BaseDirectory
            End Get
        End Property

        ''' <summary>The document templates shipped with the program.</summary>
        Public ReadOnly Property AXsltTemplateRoot As String
            Get
                Return Path.Combine(ProgramFolder, "Templates")
            End Get
        End Property

        Public ReadOnly Property UserTemplateFolder As String
            Get
                ' Reading the property creates the folder under AFMRoot when it is missing, so
                ' changing AFMRoot moves where it is created.
                Return EnsureFolder(Path.Combine(AFMRoot, "Шаблоны документов"))
            End Get
        End Property

        Public ReadOnly Property UserTemplateExampleFolder As String
            Get
                ' Only builds the path; unlike the user folder, nothing is created here.
                Return Path.Combine(AXsltTemplateRoot, "UserTemplates")
            End Get
        End Property

        Public ReadOnly Property EmptyUserTemplateFile As String
            Get
                Return Path.Combine(UserTemplateExampleFolder, "empty.doc")
            End Get
        End Property

        Public ReadOnly Property TempFolder As String
            Get
                ' Creates a GARTARO subfolder of the system temp path on each read where it is
                ' missing.
                Return EnsureFolder(Path.Combine(Path.GetTempPath(), "GARTARO"))
            End Get
        End Property

        ''' <summary>The temporary folder of earlier versions, inside the user's data folder.</summary>
        Public ReadOnly Property OldTempFolder As String
            Get
                ' Reading it creates a Temp folder beside the settings file when none exists.
                Return EnsureFolder(Path.Combine(Path.GetDirectoryName(SettingsFileName), "Temp"))
            End Get
        End Property

        Public ReadOnly Property LogoTempFolder As String
            Get
                ' Nested under TempFolder, whose getter creates the parent first.
                Return EnsureFolder(Path.Combine(TempFolder, "Logo"))
            End Get
        End Property

        ''' <summary>The file the database maintenance holds while it runs, beside the case folders.</summary>
        Public ReadOnly Property MaintenancePath As String
            Get
                ' Only builds the path; nothing here creates or checks the lock file.
                Return Path.Combine(AFMRoot, "maintenance.lock")
            End Get
        End Property

        Public ReadOnly Property PRODUCT_VERSION As String
            Get
                ' GetEntryAssembly can return Nothing when no managed executable started the
                ' process, for example in a test host. In that case the version comes from this
                ' assembly.
                Dim version = Assembly.GetEntryAssembly()?.GetName().Version
                If version Is Nothing Then version = GetType(Settings).Assembly.GetName().Version
                Return String.Format("{0}.{1}", version.Major, version.Minor)
            End Get
        End Property

        Public ReadOnly Property PRODUCT_VERSION_FULL As String
            Get
                Dim version = Assembly.GetEntryAssembly()?.GetName().Version
                If version Is Nothing Then version = GetType(Settings).Assembly.GetName().Version
                Return version.ToString()
            End Get
        End Property

        Public ReadOnly Property Copyright As String
            Get
                Dim attr = CType(Attribute.GetCustomAttribute(If(Assembly.GetEntryAssembly(), GetType(Settings).Assembly), GetType(AssemblyCopyrightAttribute)), AssemblyCopyrightAttribute)
                Return If(attr Is Nothing, String.Empty, attr.Copyright)
            End Get
        End Property

        ''' <summary>
        ''' These three are read/write, so StoredProperties picks them up and Save writes them to
        ''' the file even though they sit among the worked-out values.
        ''' </summary>
        Public Property SupportEmail As String = ""
        Public Property InfoEmail As String = ""
        Public Property DefaultUserPassword As String = ""

        Public ReadOnly Property ProcedureReadOnlyMessage As String
            Get
                ' Fixed text that no stored setting affects.
                Return "Процедура закрыта, данные доступны только для просмотра."
            End Get
        End Property

        Public ReadOnly Property ProcedureWarningOnlyMessage As String
            Get
                ' Fixed text that no stored setting affects.
                Return "Процедура закрыта. Изменения в ней не сохраняются."
            End Get
        End Property

        ''' <summary>The Russian culture the program formats dates and sums in.</summary>
        Public ReadOnly Property WinCulture As CultureInfo
            Get
                ' Gives the stock ru-RU culture. It does not reflect the changes InitCulture makes
                ' to the thread's culture.
                Return CultureInfo.GetCultureInfo("ru-RU")
            End Get
        End Property

        ''' <summary>The proxy of the settings (AUseProxy), else the system's.</summary>
        Public ReadOnly Property Proxy As IWebProxy
            Get
                ' With the setting off, or with no server given, requests use the system default
                ' proxy, and the stored login is ignored.
                If Not AUseProxy OrElse String.IsNullOrEmpty(AProxyServer) Then Return WebRequest.DefaultWebProxy
                Return MakeProxy(AProxyServer, AProxyPort.ToString(), AProxyLogin, AProxyPassword)
            End Get
        End Property

        ' Ids (GetGuid numbers) of the estate groups the reports total apart.
        Public ReadOnly Property GR_ALL As Long = CLng(GALRIRIX.GARTARO.Data.DBCommon.SystemItemGroups.First)
        ''' <summary>
        ''' Read-only auto-properties set from the SystemItemGroups values when the object is built.
        ''' They are not writable, so they are never saved.
        ''' </summary>
        Public ReadOnly Property GR_NDS As Long = CLng(GALRIRIX.GARTARO.Data.DBCommon.SystemItemGroups.nds)
        Public ReadOnly Property GR_BANKROLL As Long = CLng(GALRIRIX.GARTARO.Data.DBCommon.SystemItemGroups.money)
#End Region

        ''' <summary>
        ''' Directory.CreateDirectory also creates any missing parent folders. An invalid path
        ''' throws to the caller of the property.
        ''' </summary>
        Private Shared Function EnsureFolder(ByVal folder As String) As String
            If Not Directory.Exists(folder) Then Directory.CreateDirectory(folder)
            Return folder
        End Function

        ''' <summary>
        ''' Picks up every public, non-indexed, readable and writable instance property wherever it
        ''' is declared in the class. GetProperties returns them in no guaranteed order, which is
        ''' why Load looks elements up by name.
        ''' </summary>
        Private Shared Function StoredProperties() As IEnumerable(Of PropertyInfo)
            Return GetType(Settings).GetProperties(BindingFlags.Instance Or BindingFlags.Public).
                Where(Function(p) p.CanRead AndAlso p.CanWrite AndAlso p.GetIndexParameters().Length = 0)
        End Function

        ''' <summary>Reads the values of the file; a missing or unreadable file keeps the defaults.</summary>
        Private Function Load(ByVal fileName As String) As Boolean
            ' Only a missing file marks a first run. An unreadable file returns False without
            ' setting IsFirstRun.
            If Not File.Exists(fileName) Then
                _IsFirstRun = True
                Return False
            End If
            Try
                Dim doc As New XmlDocument()
                doc.Load(fileName)
                For Each p In StoredProperties()
                    ' Looks for a direct child of the root element with the property's name; the
                    ' root element's own name is not checked. DBPATH and FMPATH match no property,
                    ' so they are never read back.
                    Dim node = doc.DocumentElement.SelectSingleNode(p.Name)
                    ' Properties with no element keep whatever value they have now: the default on
                    ' a new object, or the value in memory when called from RestoreSettings or
                    ' RestoreMachineSettings.
                    If node IsNot Nothing Then p.SetValue(Me, FromText(node.InnerText, p.PropertyType))
                Next
                Return True
            Catch ex As Exception
                ' A failure partway through leaves the properties read before it already changed
                ' and the rest unchanged.
                _log.Error("Ошибка при чтении настроек " & fileName, ex)
                Return False
            End Try
        End Function

        Private Shared Function FromText(ByVal text As String, ByVal type As Type) As Object
            ' Empty text gives Guid.Empty. Other text must be in a Guid format, or New Guid
            ' throws.
            If type Is GetType(Guid) Then Return If(text = "", Guid.Empty, New Guid(text))
            ' Case-sensitive. It takes a member name or a number in text, so "1" for StartUpMode
            ' gives Checked.
            If type.IsEnum Then Return [Enum].Parse(type, text)
            ' The invariant culture matches Save: "True"/"False" become Booleans and "1.5" becomes
            ' a Double. Text that cannot convert throws and ends Load.
            Return Convert.ChangeType(text, type, CultureInfo.InvariantCulture)
        End Function

        ''' <summary>Writes every kept value to the user's settings file.</summary>
        Public Sub Save()
            ' Builds the document anew, so elements of the old file that match no property are not
            ' kept.
            Dim doc As New XmlDocument()
            Dim root = doc.AppendChild(doc.CreateElement("settings"))
            For Each p In StoredProperties()
                ' Convert.ToString with the invariant culture writes enums by name, Guids in their
                ' hyphenated form and Doubles with a dot, which are the forms FromText reads back.
                root.AppendChild(doc.CreateElement(p.Name)).InnerText = Convert.ToString(p.GetValue(Me), CultureInfo.InvariantCulture)
            Next
            ' 009's settlements editor finds the database here, 038's collector the case files.
            root.AppendChild(doc.CreateElement("DBPATH")).InnerText = ADBPath
            ' Written after the property elements, and ignored by Load.
            root.AppendChild(doc.CreateElement("FMPATH")).InnerText = AFMRoot
            ' Creates the folder of the settings file, with any parents, so the first Save works
            ' on a new machine.
            Directory.CreateDirectory(Path.GetDirectoryName(SettingsFileName))
            ' Always writes to the user's SettingsFileName, even when the values were loaded from
            ' the machine file.
            doc.Save(SettingsFileName)
        End Sub

        ''' <summary>Reads the user's settings file again over the values in memory.</summary>
        Public Sub RestoreSettings()
            ' Elements missing from the file do not reset values to their defaults; the values in
            ' memory stay.
            Load(SettingsFileName)
        End Sub

        ''' <summary>A copy of the values in memory.</summary>
        Public Function CloneSettings() As Settings
            ' Copies only the stored properties. IsFirstRun stays False on the copy, and the
            ' worked-out values follow from the copied ones.
            Dim copy As New Settings()
            For Each p In StoredProperties()
                p.SetValue(copy, p.GetValue(Me))
            Next
            Return copy
        End Function

        ''' <summary>The database and case-folder paths of the machine's settings, Nothing where it holds none.</summary>
        Public Sub GetMachineSettings(ByRef dbPath As String, ByRef fmRoot As String)
            ' A separate object, so loading the machine file does not touch this one. Its defaults
            ' apply where the machine file has no element.
            Dim machine As New Settings()
            ' A missing or unreadable machine file leaves both ByRef arguments as the caller
            ' passed them.
            If Not machine.Load(MachineSettingsFileName) Then Return
            If Not String.IsNullOrEmpty(machine.ADBPath) Then dbPath = machine.ADBPath
            ' AFMRoot starts non-empty, so fmRoot is overwritten with that default whenever the
            ' machine file loads, even if the file has no AFMRoot element.
            If Not String.IsNullOrEmpty(machine.AFMRoot) Then fmRoot = machine.AFMRoot
        End Sub

        ''' <summary>Takes the machine's settings over the user's and keeps them in the user's file.</summary>
        Public Sub RestoreMachineSettings()
            ' Loads the machine file over the values in memory and saves them to the user's file.
            ' If the machine file is missing, Load sets IsFirstRun on this object and nothing is
            ' saved.
            If Load(MachineSettingsFileName) Then Save()
        End Sub

        Public Sub SetDBPath(ByVal dbPath As String)
            ' Only changes the value in memory; Save must be called to keep it.
            ADBPath = dbPath
        End Sub

        Public Sub SetFMRoot(ByVal fmRoot As String)
            ' Only changes the value in memory; the worked-out folders move with it on their next
            ' read.
            AFMRoot = fmRoot
        End Sub

        ''' <summary>An Access database file that the settings name and that exists.</summary>
        Public Function ExistsDB() As Boolean
            ' False for any PostgreSQL type, whatever ADBPath holds.
            Return DBConnectionType = "MA" AndAlso File.Exists(ADBPath)
        End Function

        ''' <summary>Russian formats with a comma before the decimals and a space between thousands.</summary>
        Public Sub InitCulture()
            ' GetCultureInfo returns a read-only culture, so it is cloned before its formats are
            ' changed.
            Dim culture = CType(CultureInfo.GetCultureInfo("ru-RU").Clone(), CultureInfo)
            culture.DateTimeFormat.ShortDatePattern = "dd.MM.yyyy"
            culture.DateTimeFormat.ShortTimePattern = "HH:mm"
            culture.NumberFormat.NumberDecimalSeparator = ","
            ' An ordinary space groups thousands, so 1234567.5 formatted with "N2" reads "1 234
            ' 567,50".
            culture.NumberFormat.NumberGroupSeparator = " "
            culture.NumberFormat.CurrencyDecimalSeparator = ","
            culture.NumberFormat.CurrencyGroupSeparator = " "
            ' Only the calling thread changes. Threads started elsewhere keep their own culture.
            Threading.Thread.CurrentThread.CurrentCulture = culture
            Threading.Thread.CurrentThread.CurrentUICulture = culture
        End Sub

        Private Shared Function MakeProxy(ByVal server As String, ByVal port As String, ByVal login As String, ByVal password As String) As IWebProxy
            ' A server and port "8080" give "server:8080"; an empty port leaves the server as
            ' given.
            Dim proxy As New WebProxy(server & If(String.IsNullOrEmpty(port), "", ":" & port))
            ' Credentials are set only when a login is given; the password may be empty.
            If Not String.IsNullOrEmpty(login) Then proxy.Credentials = New NetworkCredential(login, password)
            Return proxy
        End Function

        ''' <summary>Whether the address (the analytics service when empty) answers through the settings' proxy.</summary>
        Public Shared Function VerifyingAccessLink(ByVal url As String) As Boolean
            ' Reads Instance, so it loads the settings if they are not loaded yet.
            Return VerifyingAccessLink(Instance.AUseProxy, Instance.AProxyServer, Instance.AProxyPort.ToString(), Instance.AProxyLogin, Instance.AProxyPassword, url)
        End Function

        ''' <summary>Whether the address (the analytics service when empty) answers through the given proxy.</summary>
        Public Shared Function VerifyingAccessLink(ByVal useProxy As Boolean, ByVal server As String, ByVal port As String,
                                                   ByVal login As String, ByVal password As String, ByVal url As String) As Boolean
            ' An empty url means the analytics service address. If that is also empty, the check
            ' fails without any request being sent.
            If String.IsNullOrEmpty(url) Then url = Instance.ALinkAnalytics
            If String.IsNullOrEmpty(url) Then Return False
            Try
                ' A URL that is not http or https fails this cast, and a malformed one fails
                ' WebRequest.Create. The general Catch turns both into False.
                Dim request = CType(WebRequest.Create(url), HttpWebRequest)
                request.Timeout = 10000
                ' HEAD with a 10-second timeout asks only for headers, so no body is downloaded.
                request.Method = "HEAD"
                ' Without a proxy given here, the request keeps the default proxy WebRequest
                ' assigns it.
                If useProxy AndAlso Not String.IsNullOrEmpty(server) Then request.Proxy = MakeProxy(server, port, login, password)
                Using response = request.GetResponse()
                    Return True
                End Using
            Catch ex As WebException When ex.Response IsNot Nothing
                ' An error status such as 404 or 500 still means the server answered, so the
                ' response is closed and the address counts as reachable.
                ex.Response.Close()
                Return True
            Catch ex As Exception
                ' Name-resolution failures, timeouts and refused connections end here and are
                ' logged at Info level.
                _log.Info("Нет доступа к " & url, ex)
                Return False
            End Try
        End Function

    End Class

End Namespace
