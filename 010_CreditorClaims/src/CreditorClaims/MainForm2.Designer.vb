Namespace CreditorClaims
Partial Class MainForm2
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm2))
        Me.mnuMainMenu = New System.Windows.Forms.MenuStrip()
        Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFileLogout = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFileDbAdmin = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuServiceReplica = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuServiceMergeReplica = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuServiceResetReplica = New System.Windows.Forms.ToolStripMenuItem()
        Me.sepResetReplicaAndFileExit = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuFileExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuView = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuViewRefresh = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuViewSelectAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuManager = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAction = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuService = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuServiceFileManager = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuServiceStatute = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuServiceCalendar = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuServiceCalculator = New System.Windows.Forms.ToolStripMenuItem()
        Me.sepCalculatorAndActionTemplate = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuActionTemplate = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDocumentsTemplate = New System.Windows.Forms.ToolStripMenuItem()
        Me.sepDocumentsTemplateAndEfirExport = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuServiceUserList = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuServiceUserPasswd = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuServiceManagers = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuServiceLicenceManager = New System.Windows.Forms.ToolStripMenuItem()
        Me.sepLicenceManagerAndSettlements = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuServiceExport = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuServiceExportContact = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuExportProcedure = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuServiceImport = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuServiceImportAssets = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuImportCreditorExcel = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu1CImport = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu1CImportRevenuesExpenses = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu1CImportСontact = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu1CImportKm = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuImportProcedure = New System.Windows.Forms.ToolStripMenuItem()
        Me.sep1CImportAndUserList = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuServiceLookups = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuServiceParams = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuBlockingWorkplace = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelpDocumentation = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelpDocBase = New System.Windows.Forms.ToolStripMenuItem()
        Me.sepHelpDocBaseAndHelpAbout = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuHelpAbout = New System.Windows.Forms.ToolStripMenuItem()
        Me.sepHelpAboutAndHelpMailFeedback = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuHelpMailFeedback = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelpForum = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelpForumVisit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelpForumFind = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelpForumAsk = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelpShowLog = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuServiceEfirCommAssembly = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuServiceEfirCommAssemblyResult = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuServicePrepareReport = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuServiceExportToAuction = New System.Windows.Forms.ToolStripMenuItem()
        Me.sepExportToAuctionAndImportAssets = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuServiceImportFromAuction = New System.Windows.Forms.ToolStripMenuItem()
        Me.splitter = New System.Windows.Forms.Splitter()
        Me.pnlRightBody = New System.Windows.Forms.Panel()
        Me.splManagerTask = New System.Windows.Forms.Splitter()
        Me.pnlManagerTask = New System.Windows.Forms.Panel()
        Me.pnlBody = New System.Windows.Forms.Panel()
        Me.pnlRightBottom = New System.Windows.Forms.Panel()
        Me.splitterForMessenger = New System.Windows.Forms.Splitter()
        Me.pnlRightClubAU = New System.Windows.Forms.Panel()
        Me.btnShowHideMessenger = New System.Windows.Forms.Button()
        Me.ehManagerTaskProps = New System.Windows.Forms.Integration.ElementHost()
        Me.pnlLeftBody = New System.Windows.Forms.Panel()
        Me.pnlContent = New System.Windows.Forms.Panel()
        Me.pnlDown = New System.Windows.Forms.Panel()
        Me.pnlUp = New System.Windows.Forms.Panel()
        Me.pnlSeparator1 = New System.Windows.Forms.Panel()
        Me.pnlSeparator2 = New System.Windows.Forms.Panel()
        Me.TimerShutdown = New System.Timers.Timer()
        Me.ttLeft = New System.Windows.Forms.ToolTip(Me.components)
        Me.m_PanelNavigate = New PanelNavigate()
        Me.mnuMainMenu.SuspendLayout()
        Me.pnlRightBody.SuspendLayout()
        Me.pnlBody.SuspendLayout()
        Me.pnlRightClubAU.SuspendLayout()
        Me.pnlContent.SuspendLayout()
        Me.pnlDown.SuspendLayout()
        CType(Me.TimerShutdown, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'mnuMainMenu
        '
        Me.mnuMainMenu.BackColor = System.Drawing.SystemColors.Control
        Me.mnuMainMenu.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.mnuMainMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.mnuView, Me.mnuManager, Me.mnuAction, Me.mnuService, Me.mnuHelp})
        Me.mnuMainMenu.Location = New System.Drawing.Point(0, 0)
        Me.mnuMainMenu.Name = "mnuMainMenu"
        Me.mnuMainMenu.Size = New System.Drawing.Size(1076, 24)
        Me.mnuMainMenu.TabIndex = 0
        Me.mnuMainMenu.Text = "MenuStrip1"
        Me.mnuMainMenu.Visible = False
        '
        'mnuFile
        '
        Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFileLogout, Me.mnuFileDbAdmin, Me.mnuServiceReplica, Me.mnuServiceMergeReplica, Me.mnuServiceResetReplica, Me.sepResetReplicaAndFileExit, Me.mnuFileExit})
        Me.mnuFile.Name = "mnuFile"
        Me.mnuFile.Size = New System.Drawing.Size(48, 20)
        Me.mnuFile.Text = "&Файл"
        '
        'mnuFileLogout
        '
        Me.mnuFileLogout.Name = "mnuFileLogout"
        Me.mnuFileLogout.Size = New System.Drawing.Size(391, 22)
        Me.mnuFileLogout.Text = "Войти под другим именем…"
        '
        'mnuFileDbAdmin
        '
        Me.mnuFileDbAdmin.Name = "mnuFileDbAdmin"
        Me.mnuFileDbAdmin.Size = New System.Drawing.Size(391, 22)
        Me.mnuFileDbAdmin.Text = "Настройка приложения…"
        '
        'mnuServiceReplica
        '
        Me.mnuServiceReplica.Name = "mnuServiceReplica"
        Me.mnuServiceReplica.Size = New System.Drawing.Size(391, 22)
        Me.mnuServiceReplica.Text = "Переход в автономный режим…"
        '
        'mnuServiceMergeReplica
        '
        Me.mnuServiceMergeReplica.Name = "mnuServiceMergeReplica"
        Me.mnuServiceMergeReplica.Size = New System.Drawing.Size(391, 22)
        Me.mnuServiceMergeReplica.Text = "Переход в основной режим работы…"
        '
        'mnuServiceResetReplica
        '
        Me.mnuServiceResetReplica.Name = "mnuServiceResetReplica"
        Me.mnuServiceResetReplica.Size = New System.Drawing.Size(391, 22)
        Me.mnuServiceResetReplica.Text = "Переход в основной режим работы без синхронизации…"
        '
        'sepResetReplicaAndFileExit
        '
        Me.sepResetReplicaAndFileExit.Name = "sepResetReplicaAndFileExit"
        Me.sepResetReplicaAndFileExit.Size = New System.Drawing.Size(388, 6)
        '
        'mnuFileExit
        '
        Me.mnuFileExit.Name = "mnuFileExit"
        Me.mnuFileExit.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.F4), System.Windows.Forms.Keys)
        Me.mnuFileExit.Size = New System.Drawing.Size(391, 22)
        Me.mnuFileExit.Text = "Выход"
        '
        'mnuView
        '
        Me.mnuView.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuViewRefresh, Me.mnuViewSelectAll})
        Me.mnuView.Name = "mnuView"
        Me.mnuView.Size = New System.Drawing.Size(39, 20)
        Me.mnuView.Text = "&Вид"
        '
        'mnuViewRefresh
        '
        Me.mnuViewRefresh.Name = "mnuViewRefresh"
        Me.mnuViewRefresh.ShortcutKeys = System.Windows.Forms.Keys.F5
        Me.mnuViewRefresh.Size = New System.Drawing.Size(190, 22)
        Me.mnuViewRefresh.Text = "Обновить"
        '
        'mnuViewSelectAll
        '
        Me.mnuViewSelectAll.Name = "mnuViewSelectAll"
        Me.mnuViewSelectAll.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.A), System.Windows.Forms.Keys)
        Me.mnuViewSelectAll.Size = New System.Drawing.Size(190, 22)
        Me.mnuViewSelectAll.Text = "Выделить всё"
        '
        'mnuManager
        '
        Me.mnuManager.Name = "mnuManager"
        Me.mnuManager.Size = New System.Drawing.Size(100, 20)
        Me.mnuManager.Text = "&Управляющий"
        '
        'mnuAction
        '
        Me.mnuAction.Name = "mnuAction"
        Me.mnuAction.Size = New System.Drawing.Size(70, 20)
        Me.mnuAction.Text = "Действия"
        '
        'mnuService
        '
        Me.mnuService.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuServiceFileManager, Me.mnuServiceStatute, Me.mnuServiceCalendar, Me.mnuServiceCalculator, Me.sepCalculatorAndActionTemplate, Me.mnuActionTemplate, Me.mnuDocumentsTemplate, Me.sepDocumentsTemplateAndEfirExport, Me.mnuServiceUserList, Me.mnuServiceUserPasswd, Me.mnuServiceManagers, Me.mnuServiceLicenceManager, Me.sepLicenceManagerAndSettlements, Me.mnuServiceExport, Me.mnuServiceImport, Me.sep1CImportAndUserList, Me.mnuServiceLookups, Me.mnuServiceParams, Me.mnuBlockingWorkplace})
        Me.mnuService.Name = "mnuService"
        Me.mnuService.Size = New System.Drawing.Size(59, 20)
        Me.mnuService.Text = "&Сервис"
        '
        'mnuServiceFileManager
        '
        Me.mnuServiceFileManager.Name = "mnuServiceFileManager"
        Me.mnuServiceFileManager.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.E), System.Windows.Forms.Keys)
        Me.mnuServiceFileManager.Size = New System.Drawing.Size(286, 22)
        Me.mnuServiceFileManager.Text = "Файловое хранилище"
        '
        'mnuServiceStatute
        '
        Me.mnuServiceStatute.Name = "mnuServiceStatute"
        Me.mnuServiceStatute.ShortcutKeys = System.Windows.Forms.Keys.F10
        Me.mnuServiceStatute.Size = New System.Drawing.Size(286, 22)
        Me.mnuServiceStatute.Text = "Открыть ФЗ О несостоятельности"
        '
        'mnuServiceCalendar
        '
        Me.mnuServiceCalendar.Name = "mnuServiceCalendar"
        Me.mnuServiceCalendar.ShortcutKeys = System.Windows.Forms.Keys.F11
        Me.mnuServiceCalendar.Size = New System.Drawing.Size(286, 22)
        Me.mnuServiceCalendar.Text = "Календарь"
        '
        'mnuServiceCalculator
        '
        Me.mnuServiceCalculator.Name = "mnuServiceCalculator"
        Me.mnuServiceCalculator.ShortcutKeys = System.Windows.Forms.Keys.F12
        Me.mnuServiceCalculator.Size = New System.Drawing.Size(286, 22)
        Me.mnuServiceCalculator.Text = "Калькулятор"
        '
        'sepCalculatorAndActionTemplate
        '
        Me.sepCalculatorAndActionTemplate.Name = "sepCalculatorAndActionTemplate"
        Me.sepCalculatorAndActionTemplate.Size = New System.Drawing.Size(283, 6)
        '
        'mnuActionTemplate
        '
        Me.mnuActionTemplate.Name = "mnuActionTemplate"
        Me.mnuActionTemplate.Size = New System.Drawing.Size(286, 22)
        Me.mnuActionTemplate.Text = "Шаблоны мероприятий"
        '
        'mnuDocumentsTemplate
        '
        Me.mnuDocumentsTemplate.Name = "mnuDocumentsTemplate"
        Me.mnuDocumentsTemplate.Size = New System.Drawing.Size(286, 22)
        Me.mnuDocumentsTemplate.Text = "Шаблоны документов"
        '
        'sepDocumentsTemplateAndEfirExport
        '
        Me.sepDocumentsTemplateAndEfirExport.Name = "sepDocumentsTemplateAndEfirExport"
        Me.sepDocumentsTemplateAndEfirExport.Size = New System.Drawing.Size(283, 6)
        '
        'mnuServiceUserList
        '
        Me.mnuServiceUserList.Name = "mnuServiceUserList"
        Me.mnuServiceUserList.Size = New System.Drawing.Size(286, 22)
        Me.mnuServiceUserList.Text = "Список пользователей"
        '
        'mnuServiceUserPasswd
        '
        Me.mnuServiceUserPasswd.Name = "mnuServiceUserPasswd"
        Me.mnuServiceUserPasswd.Size = New System.Drawing.Size(286, 22)
        Me.mnuServiceUserPasswd.Text = "Сменить пароль…"
        '
        'mnuServiceManagers
        '
        Me.mnuServiceManagers.Name = "mnuServiceManagers"
        Me.mnuServiceManagers.Size = New System.Drawing.Size(286, 22)
        Me.mnuServiceManagers.Text = "Список управляющих"
        '
        'mnuServiceLicenceManager
        '
        Me.mnuServiceLicenceManager.Name = "mnuServiceLicenceManager"
        Me.mnuServiceLicenceManager.Size = New System.Drawing.Size(286, 22)
        Me.mnuServiceLicenceManager.Text = "Менеджер ключей"
        '
        'sepLicenceManagerAndSettlements
        '
        Me.sepLicenceManagerAndSettlements.Name = "sepLicenceManagerAndSettlements"
        Me.sepLicenceManagerAndSettlements.Size = New System.Drawing.Size(283, 6)
        '
        'mnuServiceExport
        '
        Me.mnuServiceExport.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuServiceExportContact, Me.mnuExportProcedure})
        Me.mnuServiceExport.Name = "mnuServiceExport"
        Me.mnuServiceExport.Size = New System.Drawing.Size(286, 22)
        Me.mnuServiceExport.Text = "Экспорт"
        '
        'mnuServiceExportContact
        '
        Me.mnuServiceExportContact.Name = "mnuServiceExportContact"
        Me.mnuServiceExportContact.Size = New System.Drawing.Size(259, 22)
        Me.mnuServiceExportContact.Text = "Экспорт данных по контрагентам"
        '
        'mnuExportProcedure
        '
        Me.mnuExportProcedure.Name = "mnuExportProcedure"
        Me.mnuExportProcedure.Size = New System.Drawing.Size(259, 22)
        Me.mnuExportProcedure.Text = "Экспорт процедуры"
        '
        'mnuServiceImport
        '
        Me.mnuServiceImport.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuServiceImportAssets, Me.mnuImportCreditorExcel, Me.mnu1CImport, Me.mnuImportProcedure})
        Me.mnuServiceImport.Name = "mnuServiceImport"
        Me.mnuServiceImport.Size = New System.Drawing.Size(286, 22)
        Me.mnuServiceImport.Text = "Импорт"
        '
        'mnuServiceImportAssets
        '
        Me.mnuServiceImportAssets.Name = "mnuServiceImportAssets"
        Me.mnuServiceImportAssets.Size = New System.Drawing.Size(291, 22)
        Me.mnuServiceImportAssets.Text = "Импорт конкурсной массы из MS Excel"
        '
        'mnuImportCreditorExcel
        '
        Me.mnuImportCreditorExcel.Name = "mnuImportCreditorExcel"
        Me.mnuImportCreditorExcel.Size = New System.Drawing.Size(291, 22)
        Me.mnuImportCreditorExcel.Text = "Импорт кредиторов из MS Excel"
        '
        'mnu1CImport
        '
        Me.mnu1CImport.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnu1CImportRevenuesExpenses, Me.mnu1CImportСontact, Me.mnu1CImportKm})
        Me.mnu1CImport.Name = "mnu1CImport"
        Me.mnu1CImport.Size = New System.Drawing.Size(291, 22)
        Me.mnu1CImport.Text = "Импорт данных из 1С"
        '
        'mnu1CImportRevenuesExpenses
        '
        Me.mnu1CImportRevenuesExpenses.Name = "mnu1CImportRevenuesExpenses"
        Me.mnu1CImportRevenuesExpenses.Size = New System.Drawing.Size(175, 22)
        Me.mnu1CImportRevenuesExpenses.Text = "Доходы/Расходы"
        '
        'mnu1CImportСontact
        '
        Me.mnu1CImportСontact.Name = "mnu1CImportСontact"
        Me.mnu1CImportСontact.Size = New System.Drawing.Size(175, 22)
        Me.mnu1CImportСontact.Text = "Контрагенты"
        '
        'mnu1CImportKm
        '
        Me.mnu1CImportKm.Name = "mnu1CImportKm"
        Me.mnu1CImportKm.Size = New System.Drawing.Size(175, 22)
        Me.mnu1CImportKm.Text = "Конкурсная масса"
        '
        'mnuImportProcedure
        '
        Me.mnuImportProcedure.Name = "mnuImportProcedure"
        Me.mnuImportProcedure.Size = New System.Drawing.Size(291, 22)
        Me.mnuImportProcedure.Text = "Импорт процедуры"
        '
        'sep1CImportAndUserList
        '
        Me.sep1CImportAndUserList.Name = "sep1CImportAndUserList"
        Me.sep1CImportAndUserList.Size = New System.Drawing.Size(283, 6)
        '
        'mnuServiceLookups
        '
        Me.mnuServiceLookups.Name = "mnuServiceLookups"
        Me.mnuServiceLookups.Size = New System.Drawing.Size(286, 22)
        Me.mnuServiceLookups.Text = "Справочники"
        '
        'mnuServiceParams
        '
        Me.mnuServiceParams.Name = "mnuServiceParams"
        Me.mnuServiceParams.Size = New System.Drawing.Size(286, 22)
        Me.mnuServiceParams.Text = "Параметры"
        '
        'mnuBlockingWorkplace
        '
        Me.mnuBlockingWorkplace.Name = "mnuBlockingWorkplace"
        Me.mnuBlockingWorkplace.Size = New System.Drawing.Size(286, 22)
        Me.mnuBlockingWorkplace.Text = "Перенести это рабочее место"
        '
        'mnuHelp
        '
        Me.mnuHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuHelpDocumentation, Me.mnuHelpDocBase, Me.sepHelpDocBaseAndHelpAbout, Me.mnuHelpAbout, Me.sepHelpAboutAndHelpMailFeedback, Me.mnuHelpMailFeedback, Me.mnuHelpForum, Me.mnuHelpShowLog})
        Me.mnuHelp.Name = "mnuHelp"
        Me.mnuHelp.ShowShortcutKeys = False
        Me.mnuHelp.Size = New System.Drawing.Size(65, 20)
        Me.mnuHelp.Text = "Справка"
        '
        'mnuHelpDocumentation
        '
        Me.mnuHelpDocumentation.Name = "mnuHelpDocumentation"
        Me.mnuHelpDocumentation.ShortcutKeys = System.Windows.Forms.Keys.F1
        Me.mnuHelpDocumentation.Size = New System.Drawing.Size(242, 22)
        Me.mnuHelpDocumentation.Text = "Содержание"
        '
        'mnuHelpDocBase
        '
        Me.mnuHelpDocBase.Name = "mnuHelpDocBase"
        Me.mnuHelpDocBase.Size = New System.Drawing.Size(242, 22)
        Me.mnuHelpDocBase.Text = "Нормативная база"
        '
        'sepHelpDocBaseAndHelpAbout
        '
        Me.sepHelpDocBaseAndHelpAbout.Name = "sepHelpDocBaseAndHelpAbout"
        Me.sepHelpDocBaseAndHelpAbout.Size = New System.Drawing.Size(239, 6)
        '
        'mnuHelpAbout
        '
        Me.mnuHelpAbout.Name = "mnuHelpAbout"
        Me.mnuHelpAbout.Size = New System.Drawing.Size(242, 22)
        Me.mnuHelpAbout.Text = "О программе"
        '
        'sepHelpAboutAndHelpMailFeedback
        '
        Me.sepHelpAboutAndHelpMailFeedback.Name = "sepHelpAboutAndHelpMailFeedback"
        Me.sepHelpAboutAndHelpMailFeedback.Size = New System.Drawing.Size(239, 6)
        '
        'mnuHelpMailFeedback
        '
        Me.mnuHelpMailFeedback.Name = "mnuHelpMailFeedback"
        Me.mnuHelpMailFeedback.Size = New System.Drawing.Size(242, 22)
        Me.mnuHelpMailFeedback.Text = "Письмо в Сервисный Центр"
        '
        'mnuHelpForum
        '
        Me.mnuHelpForum.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuHelpForumVisit, Me.mnuHelpForumFind, Me.mnuHelpForumAsk})
        Me.mnuHelpForum.Name = "mnuHelpForum"
        Me.mnuHelpForum.Size = New System.Drawing.Size(242, 22)
        Me.mnuHelpForum.Text = "Форум"
        '
        'mnuHelpForumVisit
        '
        Me.mnuHelpForumVisit.Name = "mnuHelpForumVisit"
        Me.mnuHelpForumVisit.Size = New System.Drawing.Size(254, 22)
        Me.mnuHelpForumVisit.Text = "Посетить форум по банкротству"
        '
        'mnuHelpForumFind
        '
        Me.mnuHelpForumFind.Name = "mnuHelpForumFind"
        Me.mnuHelpForumFind.Size = New System.Drawing.Size(254, 22)
        Me.mnuHelpForumFind.Text = "Найти на форуме"
        '
        'mnuHelpForumAsk
        '
        Me.mnuHelpForumAsk.Name = "mnuHelpForumAsk"
        Me.mnuHelpForumAsk.Size = New System.Drawing.Size(254, 22)
        Me.mnuHelpForumAsk.Text = "Спросить на форуме"
        '
        'mnuHelpShowLog
        '
        Me.mnuHelpShowLog.Name = "mnuHelpShowLog"
        Me.mnuHelpShowLog.Size = New System.Drawing.Size(242, 22)
        Me.mnuHelpShowLog.Text = "Протокол работы программы"
        '
        'mnuServiceEfirCommAssembly
        '
        Me.mnuServiceEfirCommAssembly.Name = "mnuServiceEfirCommAssembly"
        Me.mnuServiceEfirCommAssembly.Size = New System.Drawing.Size(300, 22)
        Me.mnuServiceEfirCommAssembly.Text = "Уведомление о проведении заседания комитета кредиторов"
        '
        'mnuServiceEfirCommAssemblyResult
        '
        Me.mnuServiceEfirCommAssemblyResult.Name = "mnuServiceEfirCommAssemblyResult"
        Me.mnuServiceEfirCommAssemblyResult.Size = New System.Drawing.Size(300, 22)
        Me.mnuServiceEfirCommAssemblyResult.Text = "Сообщение о результатах проведения комитета кредиторов"
        '
        'mnuServicePrepareReport
        '
        Me.mnuServicePrepareReport.Name = "mnuServicePrepareReport"
        Me.mnuServicePrepareReport.Size = New System.Drawing.Size(32, 19)
        '
        'mnuServiceExportToAuction
        '
        Me.mnuServiceExportToAuction.Name = "mnuServiceExportToAuction"
        Me.mnuServiceExportToAuction.Size = New System.Drawing.Size(32, 19)
        '
        'sepExportToAuctionAndImportAssets
        '
        Me.sepExportToAuctionAndImportAssets.Name = "sepExportToAuctionAndImportAssets"
        Me.sepExportToAuctionAndImportAssets.Size = New System.Drawing.Size(272, 6)
        '
        'mnuServiceImportFromAuction
        '
        Me.mnuServiceImportFromAuction.Name = "mnuServiceImportFromAuction"
        Me.mnuServiceImportFromAuction.Size = New System.Drawing.Size(32, 19)
        '
        'splitter
        '
        Me.splitter.BackColor = System.Drawing.SystemColors.Control
        Me.splitter.Location = New System.Drawing.Point(232, 0)
        Me.splitter.MinExtra = 0
        Me.splitter.MinSize = 0
        Me.splitter.Name = "splitter"
        Me.splitter.Size = New System.Drawing.Size(3, 545)
        Me.splitter.TabIndex = 0
        Me.splitter.TabStop = False
        '
        'pnlRightBody
        '
        Me.pnlRightBody.Controls.Add(Me.splManagerTask)
        Me.pnlRightBody.Controls.Add(Me.pnlManagerTask)
        Me.pnlRightBody.Controls.Add(Me.pnlBody)
        Me.pnlRightBody.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlRightBody.Location = New System.Drawing.Point(290, 0)
        Me.pnlRightBody.Name = "pnlRightBody"
        Me.pnlRightBody.Padding = New System.Windows.Forms.Padding(0, 1, 0, 0)
        Me.pnlRightBody.Size = New System.Drawing.Size(786, 475)
        Me.pnlRightBody.TabIndex = 3
        '
        'splManagerTask
        '
        Me.splManagerTask.Location = New System.Drawing.Point(270, 1)
        Me.splManagerTask.Name = "splManagerTask"
        Me.splManagerTask.Size = New System.Drawing.Size(3, 474)
        Me.splManagerTask.TabIndex = 0
        Me.splManagerTask.TabStop = False
        '
        'pnlManagerTask
        '
        Me.pnlManagerTask.BackColor = System.Drawing.SystemColors.Control
        Me.pnlManagerTask.Dock = System.Windows.Forms.DockStyle.Left
        Me.pnlManagerTask.Location = New System.Drawing.Point(0, 1)
        Me.pnlManagerTask.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlManagerTask.MaximumSize = New System.Drawing.Size(400, 0)
        Me.pnlManagerTask.MinimumSize = New System.Drawing.Size(55, 0)
        Me.pnlManagerTask.Name = "pnlManagerTask"
        Me.pnlManagerTask.Size = New System.Drawing.Size(270, 474)
        Me.pnlManagerTask.TabIndex = 0
        Me.pnlManagerTask.Visible = False
        '
        'pnlBody
        '
        Me.pnlBody.Controls.Add(Me.pnlRightBottom)
        Me.pnlBody.Controls.Add(Me.splitterForMessenger)
        Me.pnlBody.Controls.Add(Me.pnlRightClubAU)
        Me.pnlBody.Controls.Add(Me.ehManagerTaskProps)
        Me.pnlBody.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlBody.Location = New System.Drawing.Point(0, 1)
        Me.pnlBody.Name = "pnlBody"
        Me.pnlBody.Size = New System.Drawing.Size(786, 474)
        Me.pnlBody.TabIndex = 1
        '
        'pnlRightBottom
        '
        Me.pnlRightBottom.BackColor = System.Drawing.Color.White
        Me.pnlRightBottom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlRightBottom.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.pnlRightBottom.Location = New System.Drawing.Point(0, 0)
        Me.pnlRightBottom.Name = "pnlRightBottom"
        Me.pnlRightBottom.Size = New System.Drawing.Size(783, 474)
        Me.pnlRightBottom.TabIndex = 1
        '
        'splitterForMessenger
        '
        Me.splitterForMessenger.Dock = System.Windows.Forms.DockStyle.Right
        Me.splitterForMessenger.Location = New System.Drawing.Point(783, 0)
        Me.splitterForMessenger.Name = "splitterForMessenger"
        Me.splitterForMessenger.Size = New System.Drawing.Size(3, 474)
        Me.splitterForMessenger.TabIndex = 0
        Me.splitterForMessenger.TabStop = False
        Me.splitterForMessenger.Visible = False
        '
        'pnlRightClubAU
        '
        Me.pnlRightClubAU.Controls.Add(Me.btnShowHideMessenger)
        Me.pnlRightClubAU.Dock = System.Windows.Forms.DockStyle.Right
        Me.pnlRightClubAU.Location = New System.Drawing.Point(786, 0)
        Me.pnlRightClubAU.Name = "pnlRightClubAU"
        Me.pnlRightClubAU.Size = New System.Drawing.Size(0, 474)
        Me.pnlRightClubAU.TabIndex = 2
        Me.pnlRightClubAU.Visible = False
        '
        'btnShowHideMessenger
        '
        Me.btnShowHideMessenger.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnShowHideMessenger.FlatAppearance.BorderColor = System.Drawing.SystemColors.ControlDark
        Me.btnShowHideMessenger.FlatAppearance.MouseDownBackColor = System.Drawing.SystemColors.ControlLight
        Me.btnShowHideMessenger.FlatAppearance.MouseOverBackColor = System.Drawing.SystemColors.ControlDark
        Me.btnShowHideMessenger.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnShowHideMessenger.Location = New System.Drawing.Point(0, 0)
        Me.btnShowHideMessenger.Name = "btnShowHideMessenger"
        Me.btnShowHideMessenger.Size = New System.Drawing.Size(15, 474)
        Me.btnShowHideMessenger.TabIndex = 0
        Me.btnShowHideMessenger.Text = ">"
        Me.btnShowHideMessenger.UseVisualStyleBackColor = True
        '
        'ehManagerTaskProps
        '
        Me.ehManagerTaskProps.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ehManagerTaskProps.Location = New System.Drawing.Point(0, 0)
        Me.ehManagerTaskProps.Name = "ehManagerTaskProps"
        Me.ehManagerTaskProps.Size = New System.Drawing.Size(786, 474)
        Me.ehManagerTaskProps.TabIndex = 0
        Me.ehManagerTaskProps.Text = "ElementHost1"
        Me.ehManagerTaskProps.Visible = False
        Me.ehManagerTaskProps.Child = Nothing
        '
        'pnlLeftBody
        '
        Me.pnlLeftBody.Dock = System.Windows.Forms.DockStyle.Left
        Me.pnlLeftBody.Location = New System.Drawing.Point(0, 0)
        Me.pnlLeftBody.Name = "pnlLeftBody"
        Me.pnlLeftBody.Size = New System.Drawing.Size(290, 475)
        Me.pnlLeftBody.TabIndex = 2
        '
        'pnlContent
        '
        Me.pnlContent.Controls.Add(Me.pnlDown)
        Me.pnlContent.Controls.Add(Me.pnlUp)
        Me.pnlContent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlContent.Location = New System.Drawing.Point(0, 26)
        Me.pnlContent.Name = "pnlContent"
        Me.pnlContent.Size = New System.Drawing.Size(1076, 565)
        Me.pnlContent.TabIndex = 1
        '
        'pnlDown
        '
        Me.pnlDown.Controls.Add(Me.pnlRightBody)
        Me.pnlDown.Controls.Add(Me.pnlLeftBody)
        Me.pnlDown.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlDown.Location = New System.Drawing.Point(0, 90)
        Me.pnlDown.Name = "pnlDown"
        Me.pnlDown.Size = New System.Drawing.Size(1076, 475)
        Me.pnlDown.TabIndex = 5
        '
        'pnlUp
        '
        Me.pnlUp.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlUp.Location = New System.Drawing.Point(0, 0)
        Me.pnlUp.Name = "pnlUp"
        Me.pnlUp.Size = New System.Drawing.Size(1076, 90)
        Me.pnlUp.TabIndex = 4
        '
        'pnlSeparator1
        '
        Me.pnlSeparator1.BackColor = System.Drawing.SystemColors.ActiveBorder
        Me.pnlSeparator1.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlSeparator1.Location = New System.Drawing.Point(0, 25)
        Me.pnlSeparator1.Name = "pnlSeparator1"
        Me.pnlSeparator1.Size = New System.Drawing.Size(1076, 1)
        Me.pnlSeparator1.TabIndex = 6
        Me.pnlSeparator1.Visible = False
        '
        'pnlSeparator2
        '
        Me.pnlSeparator2.BackColor = System.Drawing.Color.WhiteSmoke
        Me.pnlSeparator2.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlSeparator2.Location = New System.Drawing.Point(0, 24)
        Me.pnlSeparator2.Name = "pnlSeparator2"
        Me.pnlSeparator2.Size = New System.Drawing.Size(1076, 1)
        Me.pnlSeparator2.TabIndex = 7
        Me.pnlSeparator2.Visible = False
        '
        'TimerShutdown
        '
        Me.TimerShutdown.Interval = 30000.0R
        Me.TimerShutdown.SynchronizingObject = Me
        '
        'm_PanelNavigate
        '
        Me.m_PanelNavigate.BackColor = System.Drawing.Color.FromArgb(243, 242, 240)
        Me.m_PanelNavigate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_PanelNavigate.Location = New System.Drawing.Point(0, 0)
        Me.m_PanelNavigate.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.m_PanelNavigate.Name = "m_PanelNavigate"
        Me.m_PanelNavigate.Padding = New System.Windows.Forms.Padding(24, 0, 0, 0)
        Me.m_PanelNavigate.Size = New System.Drawing.Size(112, 122)
        Me.m_PanelNavigate.TabIndex = 0
        '
        'MainForm2
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.ClientSize = New System.Drawing.Size(1076, 591)
        Me.Controls.Add(Me.pnlContent)
        Me.Controls.Add(Me.pnlSeparator1)
        Me.Controls.Add(Me.pnlSeparator2)
        Me.Controls.Add(Me.mnuMainMenu)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.mnuMainMenu
        Me.MinimumSize = New System.Drawing.Size(800, 450)
        Me.Name = "FormMain"
        Me.Text = "Помощник арбитражного управляющего"
        Me.mnuMainMenu.ResumeLayout(False)
        Me.mnuMainMenu.PerformLayout()
        Me.pnlRightBody.ResumeLayout(False)
        Me.pnlBody.ResumeLayout(False)
        Me.pnlRightClubAU.ResumeLayout(False)
        Me.pnlContent.ResumeLayout(False)
        Me.pnlDown.ResumeLayout(False)
        CType(Me.TimerShutdown, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents mnuMainMenu As System.Windows.Forms.MenuStrip
    Friend WithEvents mnuFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileLogout As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileDbAdmin As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuServiceReplica As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuServiceMergeReplica As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuServiceResetReplica As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents sepResetReplicaAndFileExit As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuFileExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents splitter As System.Windows.Forms.Splitter
    Friend WithEvents mnuManager As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pnlRightBody As System.Windows.Forms.Panel
    Friend WithEvents pnlLeftBody As System.Windows.Forms.Panel
    Friend WithEvents m_PanelNavigate As PanelNavigate
    Friend WithEvents pnlBody As System.Windows.Forms.Panel
    Friend WithEvents pnlContent As System.Windows.Forms.Panel
    Friend WithEvents pnlRightBottom As System.Windows.Forms.Panel
    Friend WithEvents mnuHelp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuService As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuView As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuViewRefresh As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pnlUp As System.Windows.Forms.Panel
    Friend WithEvents pnlDown As System.Windows.Forms.Panel
    Friend WithEvents pnlSeparator1 As System.Windows.Forms.Panel
    Friend WithEvents pnlSeparator2 As System.Windows.Forms.Panel
    Friend WithEvents mnuDocumentsTemplate As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents sepDocumentsTemplateAndEfirExport As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuServiceExportContact As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu1CImport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents sep1CImportAndUserList As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuServiceUserList As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelpAbout As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents sepHelpAboutAndHelpMailFeedback As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuHelpMailFeedback As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelpDocBase As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents sepHelpDocBaseAndHelpAbout As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuViewSelectAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuServiceFileManager As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAction As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuServiceParams As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuServiceUserPasswd As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuServiceStatute As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuServiceCalendar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuServiceCalculator As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents sepCalculatorAndActionTemplate As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuActionTemplate As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuServiceLicenceManager As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents sepLicenceManagerAndSettlements As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TimerShutdown As System.Timers.Timer
    Friend WithEvents ttLeft As System.Windows.Forms.ToolTip
    Friend WithEvents mnuHelpShowLog As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuServiceLookups As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuServicePrepareReport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu1CImportRevenuesExpenses As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu1CImportСontact As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu1CImportKm As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuServiceExportToAuction As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents sepExportToAuctionAndImportAssets As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuServiceImportAssets As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuServiceImport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuImportProcedure As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuServiceExport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuExportProcedure As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelpDocumentation As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelpForum As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelpForumVisit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelpForumFind As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelpForumAsk As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuServiceManagers As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuImportCreditorExcel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuServiceImportFromAuction As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuServiceEfirCommAssembly As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuServiceEfirCommAssemblyResult As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pnlRightClubAU As System.Windows.Forms.Panel
    Friend WithEvents btnShowHideMessenger As System.Windows.Forms.Button
    Friend WithEvents splitterForMessenger As System.Windows.Forms.Splitter
    Friend WithEvents splManagerTask As System.Windows.Forms.Splitter
    Friend WithEvents pnlManagerTask As System.Windows.Forms.Panel
    Friend WithEvents ehManagerTaskProps As System.Windows.Forms.Integration.ElementHost
    Friend WithEvents mnuBlockingWorkplace As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
