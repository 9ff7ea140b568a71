' Builds the report menu for the current procedure type and opens the matching report dialog when
' an entry is clicked. Refresh calls UpdateMenuItems, which clears MenuItems and lets one of the
' SetMenuItemsFor methods fill it. The click handler maps each entry's command string back to a
' Show method. Every action reads the procedure, debtor and user from the shared state held by the
' main menu controller. Each report form opens modally over the main form, and most report actions
' must first pass CanContinueWithProcedureLicenseStatus.
Option Explicit On
Option Strict On

Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Analytics
Imports GALRIRIX.GARTARO.Model
Imports GALRIRIX.GARTARO.UI
Imports CreditorClaims

Namespace GALRIRIX.GARTARO.UI
Partial Public Class UCManagerReportMenu
    Inherits System.Windows.Controls.UserControl

    'Properties

    Private _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(UCManagerReportMenu))

    ''' <summary>
    ''' Created lazily on first read and never replaced afterwards. Because it is an
    ''' ObservableCollection, the Clear and Add calls in UpdateMenuItems notify the bound menu
    ''' directly, so no DataContext reset is needed.
    ''' </summary>
    Private _menuItems As ObservableCollection(Of UIActionBase)
    Public ReadOnly Property MenuItems() As ObservableCollection(Of UIActionBase)
        Get
            If Me._menuItems Is Nothing Then
                Me._menuItems = New ObservableCollection(Of UIActionBase)()
            End If
            Return Me._menuItems
        End Get
    End Property

    ''' <summary>
    ''' Reaches the shared state through the controller singleton. The CType throws if that
    ''' singleton is not a MainMenuController.
    ''' </summary>
    Private ReadOnly Property AppState() As GartaroState
        Get
            Return CType(GALRIRIX.GARTARO.UIBase.GARTAROBaseController.Instance, MainMenuController).GARTAROState
        End Get
    End Property

    'Construct/Destruct

    Public Sub New()
        InitializeComponent()
    End Sub

    'Methods

    Public Sub Refresh()
        UpdateMenuItems()
    End Sub

    Private Sub UpdateMenuItems()
        ' Clearing first stops entries from piling up across repeated refreshes.
        Me.MenuItems.Clear()

        Dim typeProc = Data.DBCommon.GetProcedureType(AppState.ProcedureID)
        Select Case typeProc
            Case Data.DBCommon.ManagerProcedureType.RestructureIndebtedness
                SetMenuItemsForRI()
            Case Data.DBCommon.ManagerProcedureType.RestructurDebetor
                SetMenuItemsForRD()
            Case Data.DBCommon.ManagerProcedureType.KonkursProizvodstvo
                SetMenuItemsForKP()
            Case Data.DBCommon.ManagerProcedureType.Nabludenie
                SetMenuItemsForN()
            ' Both procedure types share one menu layout.
            Case Data.DBCommon.ManagerProcedureType.Obyknovennoe, Data.DBCommon.ManagerProcedureType.Dischargae
                SetMenuItemsForODN()
            ' An unrecognised procedure type leaves the menu empty.
            Case Else
                Return
        End Select
    End Sub


    ''' <summary>
    ''' Процедура реструктуризации задолженности
    ''' </summary>
    Public Sub SetMenuItemsForRI()
        ' Each command is CStr of a ReportCommand value, which in Visual Basic yields the
        ' underlying number, so PreviewReportAU becomes "0". OnRegisterMenuMouseDown compares
        ' against the same conversion. These public fill methods only append, so calling one
        ' outside UpdateMenuItems duplicates entries already present.
        MenuItems.Add(New UIAction("Отчет АУ", CStr(ReportCommand.PreviewReportAU)))
        MenuItems.Add(New UIAction("Отчет об использовании ДС", CStr(ReportCommand.UsageReportDS)))

        MenuItems.Add(New UIAction("Анализ финансового состояния", CStr(ReportCommand.AnalysisFinancialCondition)))

        MenuItems.Add(New UIAction("Реестр кредиторов", CStr(ReportCommand.RegisterCreditors)))
    End Sub

    ''' <summary>
    ''' Проце?ура реструктуриза?ии долгов гражданина
    ''' </summary>
    Public Sub SetMenuItemsForRD()
        MenuItems.Add(New UIAction("Отчет АУ", CStr(ReportCommand.PreviewReportAU)))

        MenuItems.Add(New UIAction("Анализ финансового состояния", CStr(ReportCommand.AnalysisFinancialCondition)))

        MenuItems.Add(New UIAction("Реестр кредиторов", CStr(ReportCommand.RegisterCreditors)))
    End Sub

    ''' <summary>
    ''' Проце?ура кон?урса производства
    ''' </summary>
    Public Sub SetMenuItemsForKP()
        MenuItems.Add(New UIAction("Отчет АУ", CStr(ReportCommand.PreviewReportAU)))
        MenuItems.Add(New UIAction("Отчет об использовании ДС", CStr(ReportCommand.UsageReportDS)))

        MenuItems.Add(New UIAction("Реестр кредиторов", CStr(ReportCommand.RegisterCreditors)))
    End Sub

    ''' <summary>
    ''' Про?едура общей деяте?ьности сверхнормативная нагрузка
    ''' </summary>
    Public Sub SetMenuItemsForODN()
        MenuItems.Add(New UIAction("Отчет АУ", CStr(ReportCommand.PreviewReportAU)))
        MenuItems.Add(New UIAction("Отчет об использовании ДС", CStr(ReportCommand.UsageReportDS)))
        MenuItems.Add(New UIAction("Реестр кредиторов", CStr(ReportCommand.RegisterCreditors)))
    End Sub

    ''' <summary>
    ''' Процедура наблюдения
    ''' </summary>
    Public Sub SetMenuItemsForN()
        MenuItems.Add(New UIAction("Отчет АУ", CStr(ReportCommand.PreviewReportAU)))
        MenuItems.Add(New UIAction("Реестр кредиторов", CStr(ReportCommand.RegisterCreditors)))
    End Sub

    ''' <summary>
    ''' Making the control its own DataContext lets the XAML bind straight to MenuItems.
    ''' </summary>
    Private Sub Grid_Initialized(sender As Object, e As EventArgs)
        Me.DataContext = Me
    End Sub

    Private Sub OnRegisterMenuMouseDown(sender As Object, e As MouseButtonEventArgs)
        Dim uCMenuItem As UCMenuItem = TryCast(sender, UCMenuItem)
        Dim uIAction As UIAction = Nothing

        ' Clicks on anything other than a UCMenuItem carrying a UIAction are ignored. A command
        ' matching no case falls through the Select without effect.
        If uCMenuItem IsNot Nothing AndAlso uCMenuItem.DataContext IsNot Nothing Then
            uIAction = TryCast(uCMenuItem.DataContext, UIAction)

            If uIAction IsNot Nothing Then
                Select Case uIAction.Command
                    Case CStr(ReportCommand.PreviewReportAU)
                        ShowPreviewReportAU()
                    Case CStr(ReportCommand.UsageReportDS)
                        ShowUsageReportDS()
                    Case CStr(ReportCommand.AnalysisFinancialCondition)
                        ShowAnalysisFinancialCondition()
                    Case CStr(ReportCommand.RegisterCreditors)
                        ShowRegisterCreditors()
                End Select
            End If
        End If
    End Sub

    Private Sub ShowFormActionProps(i As Integer, j As Integer)
        ' Converts the two integer identifiers to Guids with Util.ConvertLongToGuid and passes
        ' them, with the current procedure and user, to the document generation form.
        Dim f As New DocumentGenerationForm(AppState.ManProcId, Util.ConvertLongToGuid(i), Util.ConvertLongToGuid(j), AppState.MainForm, True, GartaroState.CurrentUser.Id, Nothing, "")
        f.ShowDialog(AppState.MainForm)
    End Sub


    ''' <summary>
    ''' Показать предварительный просмотр отчета АУ
    ''' </summary>
    Private Sub ShowPreviewReportAU()
        Dim manprocID = AppState.ManProcId
        ' With no procedure selected nothing happens. This check runs before the license check, so
        ' no license message appears for an empty selection.
        If manprocID.Equals(Guid.Empty) Then Return

        If Not CanContinueWithProcedureLicenseStatus() Then Return

        Dim detailsForm As New ManagerReportPreviewForm(manprocID)

        Dim actionName = "Превью отчета (главная форма)."

        Call New GoogleAnalytics().SendAction(actionName, "Click", "Превью отчета (главная форма).")
        ' The extra statistic is sent only when the current procedure's Guid equals the one
        ' DBCommon.GetGuid gives for the Dischargae type.
        If AppState.ProcedureID = DBCommon.GetGuid(DBCommon.ManagerProcedureType.Dischargae) Then
            CType(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(Global.Interop.Datamart.DMStatisticSections.form_ProceedingsFormSuspensionLimitations)
        End If

        ' A confirmed preview may request a jump to a section. Its name goes to DoExternalCommand,
        ' and an empty name means no navigation.
        If detailsForm.ShowDialog(AppState.MainForm) = DialogResult.OK Then
            If Not String.IsNullOrEmpty(detailsForm.RequestedSection) Then
                DoExternalCommand(detailsForm.RequestedSection)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Показать отчет по использованию ДС
    ''' </summary>
    Private Sub ShowUsageReportDS()
        ' The statistic is sent before the license check, so it is recorded even when the form is
        ' then refused.
        CType(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(Global.Interop.Datamart.DMStatisticSections.form_UseOfCash)

        If Not CanContinueWithProcedureLicenseStatus() Then Return
        ' The Using block disposes the form once the modal dialog closes.
        Using ReportsForm As New ManagerFinReportForm(AppState.ManProcId, GartaroState.CurrentUser.Id)
            If ReportsForm.ShowDialog(AppState.MainForm) = DialogResult.OK Then
                ' Only when the form reports an added mailing is the controller asked to run its
                ' Refresh command.
                If (ReportsForm.IsAddMailOut) Then
                    GARTAROBaseController.Instance.DoCommand("Refresh")
                End If
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Returns False only for a read-only procedure, after showing the read-only message. A warning
    ''' state shows the configured warning text but still returns True, and any other state passes
    ''' silently.
    ''' </summary>
    Private Function CanContinueWithProcedureLicenseStatus() As Boolean
        Select Case LicenseChecker.GetProcedureState(AppState.ManProcId)
            Case ValidationState.ReadOnlyState
                ReadOnlyMessageForm.ShowOwned(AppState.MainForm)
                Return False
            Case ValidationState.WarningState
                Alert.Warning(AppState.MainForm, GALRIRIX.GARTARO.Common.Settings.Instance.ProcedureWarningOnlyMessage)
        End Select
        Return True
    End Function

    ''' <summary>
    ''' Показать форму по анализу финансового состояния
    ''' </summary>
    Private Sub ShowAnalysisFinancialCondition()
        If Not CanContinueWithProcedureLicenseStatus() Then Return
        Dim f As New PersonParamsForm(AppState.DebtorID)
        f.StartPosition = FormStartPosition.CenterParent
        If f.ShowDialog(AppState.MainForm) = DialogResult.OK Then
            ' The JSON saved by PersonParamsForm is parsed only to read the optional
            ' notIncludedInReport flag, which stays False when the key is absent. The same JSON
            ' text is then handed unchanged to the reporter.
            Dim jsonObjectValue = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(f._savedParamsJson)
            Dim notIncluded = False
            If jsonObjectValue.ContainsKey("notIncludedInReport") Then
                notIncluded = CBool(jsonObjectValue("notIncludedInReport"))
            End If
            Dim reporter As New FinancialAnalysisReporter(AppState.ManProcId, GartaroState.Manager_ID, AppState.DebtorID, True, f._savedParamsJson)
            Dim progressForm As New Common.FormProgress("Генерация документа", reporter)
            progressForm.StartPosition = FormStartPosition.CenterParent
            ' Generation starts before the progress form is shown modally; the progress form
            ' received the reporter when it was constructed.
            reporter.StartGeneration(notIncluded)
            _log.DebugFormat("Начинаю процесс сбора данных для документа Анализ финансового состояния")
            progressForm.ShowDialog(AppState.MainForm)
        End If
    End Sub


    Private Sub ShowRegisterCreditors()
        Try
            ' The permission check runs only in enterprise mode and requires the
            ' CommonEmployer.Create operation for the current project group. Without it, a warning
            ' is shown and the registry does not open.
            If Common.Common.g_IsEnterprise AndAlso Not Global.GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, AppState.ProjectGroup, Global.GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
                Alert.Warning(AppState.MainForm, Global.GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If

        Catch ex As Exception
            ' An exception during the check is logged and also keeps the registry from opening.
            _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Return
        End Try

        Dim f As New CreditorsRegistryForm(AppState.ManProcId, GartaroState.Manager_ID, AppState.ProcedureID, AppState.DebtorID, GartaroState.CurrentUser.Id)

        f.ShowDialog(AppState.MainForm)
    End Sub

    ''' <summary>
    ''' Turns a section name returned by the preview form into a navigation call on the main menu
    ''' controller. Names not listed do nothing.
    ''' </summary>
    Private Sub DoExternalCommand(ByVal sectionName As String)
        With CType(GALRIRIX.GARTARO.UIBase.GARTAROBaseController.Instance, MainMenuController)
            Select Case sectionName
                Case "OpenManagerProps"
                    .ConfirmProcedureSelection()
                Case "OpenCreditorRegistrySection"
                    .OpenRegistryClaimSection()
                Case "OpenAccountingSummarySection"
                    .OpenAccountingSummarySection()
                Case "OpenBankruptEstateSection"
                    .OpenMassaAllByListSection()
                Case "OpenBankruptEstatePersonalSection"
                    .OpenPersonalItemList()
                Case "OpenCurrentClaimsSection"
                    .OpenRegistryClaimCurSection()
                Case "OpenCreditorMeetingSection"
                    .OpenAssemblySection()
                Case "OpenDebtorDebtsSection"
                    .OpenMassaAllByListSection()
                Case "OpenDebtorPropsAccountsTab"
                    .OpenMessageEditor("DebtorAccountsTab")
                Case "OpenSubsidiaryForm"
                    .OpenSubsidiaryMain()
                Case "OpenRegistryDataForm"
                    .OpenProcedureReport()
                Case "OpenActionsSection"
                    .OpenActionSection()
                Case "OpenMailsSection"
                    .OpenMailSection()
            End Select
        End With

    End Sub

    ''' <summary>
    ''' Members take the values 0 to 3 in order. Their CStr forms are the command strings stored in
    ''' menu entries and matched on click, so reordering the members changes both sides together.
    ''' </summary>
    Private Enum ReportCommand
        PreviewReportAU
        UsageReportDS
        AnalysisFinancialCondition
        RegisterCreditors
    End Enum


End Class
End Namespace
