' Main application menu: UCMenu creates a UCMenuState, makes it the DataContext and forwards
' Refresh to it. The state builds its item list lazily from settings, license status and
' controller checks, with EmptyUIAction entries between groups and ParentAction entries holding
' submenus. It subscribes to UpdateManager when constructed. When an update installer is reported,
' ShowNotifyUpdate stores its path and version and rebuilds the list so an update item appears.
Imports CreditorClaims
Imports GALRIRIX.GARTARO.UIBase
Imports System.ComponentModel
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Reports.Addin
Imports GARTARO.Common.CS

Namespace GALRIRIX.GARTARO.UI
    Partial Public Class UCMenu
        ''' <summary>
        ''' Nothing until Init runs, so calling Refresh before Init throws a NullReferenceException.
        ''' </summary>
        Private _state As UCMenuState

        Public ReadOnly Property State() As UCMenuState
            Get
                Return _state
            End Get
        End Property

        ''' <summary>
        ''' Each call replaces both the state and the DataContext with a new UCMenuState, which
        ''' subscribes to UpdateManager again.
        ''' </summary>
        Public Sub Init()
            _state = New UCMenuState()
            DataContext = _state
        End Sub

        Public Sub Refresh()
            _state.Refresh()
        End Sub
    End Class

    Public Class UCMenuState
        Inherits NotifyPropertyChanged

        Implements IUpdateNotifier

        ''' <summary>
        ''' Set only by ShowNotifyUpdate; while either is unset or empty, InitMenuItems leaves out
        ''' the update item.
        ''' </summary>
        Private _PathToUpdateInstaller As String
        Private _LastAvailableVersion As String

        Public Sub New()
            ' Registers this state as an IUpdateNotifier, so UpdateManager can later call
            ' ShowNotifyUpdate.
            UpdateManager.GetInstance().Subscribe(Me)
        End Sub

        Private ReadOnly Property Controller() As MainMenuController
            Get
                ' CType throws InvalidCastException if the singleton is not a MainMenuController;
                ' the lambdas in InitMenuItems read this property each time they run.
                Return CType(GARTAROBaseController.Instance, MainMenuController)
            End Get
        End Property

        Private _menuItems As List(Of UIActionBase)
        Public ReadOnly Property MenuItems() As List(Of UIActionBase)
            Get
                If (_menuItems Is Nothing) Then
                    InitMenuItems()
                End If
                Return _menuItems
            End Get

        End Property

        Public Sub Refresh()
            ' Clearing the field first makes the following read of MenuItems rebuild the list;
            ' without it Execute would run on the old items and new settings would not show. The
            ' notification comes last so bindings read the finished list.
            _menuItems = Nothing
            For Each uiaBase As UIActionBase In MenuItems
                uiaBase.Execute()
            Next
            OnPropertyChanged("MenuItems")
        End Sub

        Private Sub InitMenuItems()
            _menuItems = New List(Of UIActionBase)
            _menuItems.Add(New UIAction("Показать список задач", "ServiceShowTaskListPanel"))
            _menuItems.Add(New EmptyUIAction)

            ' The flag is assigned True straight away, so the template items below are always
            ' added and the export and import lambdas see it as True.
            Dim StandardFormsAllowed As Boolean = False
            StandardFormsAllowed = True
            If (StandardFormsAllowed) Then
                ' A lambda is passed instead of a Boolean, so UIAction receives the controller
                ' check as a delegate rather than a precomputed value.
                _menuItems.Add(New UIAction("Шаблоны документов", AppCommands.Service.FormTemplate, Function() Controller.EnabledCommand(AppCommands.Service.FormTemplate)))
                _menuItems.Add(New UIAction("Шаблоны мероприятий", AppCommands.Service.ActionTemplate, Function() Controller.EnabledCommand(AppCommands.Service.ActionTemplate)))
                _menuItems.Add(New EmptyUIAction)
            End If

            _menuItems.Add(New UIAction("Подписать электронной подписью", "SignDigitalSignature"))
            _menuItems.Add(New EmptyUIAction)

            ' Replica items appear only when DBConnectionType equals "MA". IsLocalDB then chooses
            ' between the single ServiceReplica item and the ServiceMergeReplica and
            ' ServiceResetReplica pair, followed by a separator.
            If (Common.Settings.Instance.DBConnectionType = "MA") Then
                If Not (Common.Settings.Instance.IsLocalDB) Then
                    _menuItems.Add(New UIAction("Переход в автономный режим…", "ServiceReplica"))
                Else
                    _menuItems.Add(New UIAction("Переход в основной режим работы…", "ServiceMergeReplica"))
                    _menuItems.Add(New UIAction("Переход в основной режим работы без синхронизации…", "ServiceResetReplica"))
                End If
                _menuItems.Add(New EmptyUIAction)
            End If
            ' False for both PureTrial and PureTrialExpired; the same value is passed to the
            ' Datamart and living-wage items.
            Dim IsNotPureTrial As Boolean = GartaroState.GetStatusRegistred <> WorkContext.StatusRegistred.PureTrial AndAlso Not (GartaroState.GetStatusRegistred = WorkContext.StatusRegistred.PureTrialExpired)
            _menuItems.Add(New UIAction("Перейти на Витрину данных", "OpenDatamart", IsNotPureTrial))
            _menuItems.Add(New EmptyUIAction)

            _menuItems.Add(New UIAction("Анализ сделок", "OpenDeals"))

            _menuItems.Add(New EmptyUIAction)

            _menuItems.Add(New UIAction("Параметры", "ServiceParams"))
            _menuItems.Add(New UIAction("Настройка приложения…", "FileDbAdmin"))


            ' Поддержка
            Dim SubMenuItems As List(Of UIActionBase)
            SubMenuItems = New List(Of UIActionBase)
            SubMenuItems.Add(New UIAction("Справка", "HelpDocumentation"))
            SubMenuItems.Add(New UIAction("Письмо в сервисный центр", "HelpMailFeedback"))
            SubMenuItems.Add(New UIAction("Форум", "HelpForumVisit"))
            SubMenuItems.Add(New UIAction("Протокол работы программы", "HelpShowLog"))
            _menuItems.Add(New ParentAction("Поддержка", SubMenuItems))
            _menuItems.Add(New EmptyUIAction)

            ' Enterprise installs check the user-list command with IsOperationAvailable, other
            ' installs with EnabledCommand.
            If Common.Common.g_IsEnterprise Then
                _menuItems.Add(New UIAction("Список пользователей", AppCommands.User.ShowAll, Function() Controller.IsOperationAvailable(AppCommands.User.ShowAll)))
            Else
                _menuItems.Add(New UIAction("Список пользователей", AppCommands.User.ShowAll, Function() Controller.EnabledCommand(AppCommands.User.ShowAll)))
            End If

            _menuItems.Add(New UIAction("Журнал регистрации действий пользователей", "ActionLog", Function() Controller.EnabledCommand("ActionLog")))

            '' пункт "Активация доп АУ" доступен только Professional редакции
            If (Not (GartaroState.GetStatusRegistred = WorkContext.StatusRegistred.PureTrial) And GartaroState.ProductEdition <> "Enterprise") Then
                _menuItems.Add(New UIAction("Активация дополнительного АУ", "AdditionManager"))
            End If

            ' VB string comparison treats Nothing as equal to String.Empty, so before
            ' ShowNotifyUpdate runs both tests are False and no update item is added.
            If _PathToUpdateInstaller <> String.Empty And _LastAvailableVersion <> String.Empty Then
                _menuItems.Add(New UIAction("Обновить программу до версии " & _LastAvailableVersion, "RunLastAvailableUpdate"))
            End If

            _menuItems.Add(New EmptyUIAction)

            '' Экспорт
            Dim ExportItems As List(Of UIActionBase) = New List(Of UIActionBase)()
            ' IIf evaluates both of its result arguments, so EnabledCommand is called even for a
            ' guest; only the returned value, an Object, depends on the guard.
            ExportItems.Add(New UIAction("Экспорт данных по контрагентам", AppMenuCommands.Export.Contacts, Function() IIf(StandardFormsAllowed AndAlso Not GartaroState.IsGuest, Controller.EnabledCommand(AppMenuCommands.Export.Contacts), False)))
            ExportItems.Add(New UIAction("Экспорт процедуры", AppMenuCommands.Export.Procedure, Function() IIf(StandardFormsAllowed AndAlso Not GartaroState.IsGuest, Controller.EnabledCommand(AppMenuCommands.Export.Procedure), False)))
            _menuItems.Add(New ParentAction("Экспорт", ExportItems))


            '' Импорт
            Dim ImportItems As List(Of UIActionBase) = New List(Of UIActionBase)()


            ' Computed once per rebuild from the MassaObject standard-form command and shared as a
            ' fixed Boolean by every Excel import item, universal and standard alike.
            Dim isEnbl = StandardFormsAllowed AndAlso Controller.EnabledCommand(AppMenuCommands.Import.StandartForms.MassaObject)
            Dim ImportFromExcelUniversal = New List(Of UIActionBase)() From {
                    New UIAction("Объекты КМ", AppMenuCommands.Import.UniversalFromExcel.MassaObject, isEnbl),
                    New UIAction("НДС", AppMenuCommands.Import.UniversalFromExcel.MassaNDS, isEnbl),
                    New UIAction("Денежные средства", AppMenuCommands.Import.UniversalFromExcel.MassaCash, isEnbl),
                    New UIAction("Дебиторские задолженности", AppMenuCommands.Import.UniversalFromExcel.MassaDeptorsDebt, isEnbl),
                    New EmptyUIAction,
                    New UIAction("Контрагенты", AppMenuCommands.Import.UniversalFromExcel.Contacts, isEnbl),
                    New EmptyUIAction,
                    New UIAction("Доходы/Расходы", AppMenuCommands.Import.UniversalFromExcel.IncomeOutcome, isEnbl)
                }

            Dim ImportFromExcelStandardForms = New List(Of UIActionBase)() From {
                    New UIAction("Конкурсная масса", AppMenuCommands.Import.StandartForms.MassaObject, isEnbl),
                     New UIAction("Кредиторы", AppMenuCommands.Import.StandartForms.Creditors, isEnbl)
                }

            Dim ImportFrom1C As New List(Of UIActionBase)
            ImportFrom1C.Add(New UIAction("Доходы/Расходы", "AccountTransaction1CImport", Function() IIf(StandardFormsAllowed AndAlso Not GartaroState.IsGuest, Controller.EnabledCommand("AccountTransaction1CImport"), False)))
            ImportFrom1C.Add(New UIAction("Контрагенты", "Contact1CImport", Function() IIf(StandardFormsAllowed AndAlso Not GartaroState.IsGuest, Controller.EnabledCommand("Contact1CImport"), False)))
            ImportFrom1C.Add(New UIAction("Конкурсная масса", "Km1CImport", Function() IIf(StandardFormsAllowed AndAlso Not GartaroState.IsGuest, Controller.EnabledCommand("Km1CImport"), False)))

            ImportItems.Add(New ParentAction("Импорт данных из Excel (универсальный)", ImportFromExcelUniversal))
            ImportItems.Add(New ParentAction("Импорт данных из Excel (стандартные формы)", ImportFromExcelStandardForms))
            ImportItems.Add(New ParentAction("Импорт данных из 1С 7.7", ImportFrom1C))
            ' Besides the guest guard, procedure import also needs LicenseChecker.IsImportDisabled
            ' to return False.
            ImportItems.Add(New UIAction("Импорт процедуры", AppMenuCommands.Import.Procedure, Function() IIf(StandardFormsAllowed AndAlso Not GartaroState.IsGuest AndAlso Not LicenseChecker.IsImportDisabled(), Controller.EnabledCommand(AppMenuCommands.Import.Procedure), False)))

            _menuItems.Add(New ParentAction("Импорт", ImportItems))
            _menuItems.Add(New UIAction("Заявление о банкротстве гражданина", "ServiceBankruptcyPetitionPhysical"))

            _menuItems.Add(New EmptyUIAction)

            _menuItems.Add(New UIAction("Справочник прожиточных минимумов", "ServiceLivingWage", IsNotPureTrial))
            _menuItems.Add(New UIAction("Справочники", "ServiceLookups"))
            _menuItems.Add(New EmptyUIAction)

            ' Exactly one of install or uninstall is offered, chosen by
            ' OfficeConnection.IsInstalled when the list is built.
            If (OfficeConnection.IsInstalled()) Then
                _menuItems.Add(New UIAction("Удалить надстройку ПАУ для MS Word", "UninstallWordAddin"))
            Else
                _menuItems.Add(New UIAction("Установить надстройку ПАУ для MS Word", "InstallWordAddin"))
            End If

            _menuItems.Add(New EmptyUIAction)
            _menuItems.Add(New UIAction("О программе", "HelpAbout"))
            _menuItems.Add(New UIAction("Выход", "FileExit"))
        End Sub

        ''' <summary>
        ''' Called through IUpdateNotifier; takes the second hyphen-separated part of the installer
        ''' file name as the version. Example: a path ending in a-b-c.exe splits into a, b and c,
        ''' giving b. A name without a hyphen gives one part, and indexing it throws
        ''' IndexOutOfRangeException. Refresh then rebuilds the list with the update item.
        ''' </summary>
        Private Sub ShowNotifyUpdate(PathToUpdateInstaller As String) Implements IUpdateNotifier.ShowNotifyUpdate
            _PathToUpdateInstaller = PathToUpdateInstaller
            Dim FileInfo = IO.Path.GetFileNameWithoutExtension(_PathToUpdateInstaller).Split("-"c)
            _LastAvailableVersion = FileInfo(1)
            Refresh()
        End Sub
    End Class

    '' пустой элемент
    Public Class EmptyUIAction
        Inherits UIActionBase

        ''' <summary>
        ''' Empty title and command; InitMenuItems places these between groups of items.
        ''' </summary>
        Public Sub New()
            MyBase.New(String.Empty, String.Empty)
        End Sub
    End Class
End Namespace
