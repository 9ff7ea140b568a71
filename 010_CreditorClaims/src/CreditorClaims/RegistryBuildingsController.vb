' Defines the command names shared by the construction-object registry views and the base
' controller those views derive from. RegistryBuildingsController passes every command through
' EnabledCommand, then runs it inside DoCommand with a wait cursor and an error box. It executes
' only printing itself and hands the rest to SectionController. Printing checks the employee
' permission in enterprise mode, asks for parameters in RegistryBuildingParamsForm, builds a
' RegistryBuildingsContext from them and has Documents generate a .doc, either through the file
' manager or into the temp folder. The archive flag lives in Settings.Instance.ARegistryBShowArch
' and is read by both EnabledCommand and CheckedCommand, so toggling it and refreshing changes the
' grid and the menu state together.
Imports System.IO
Imports GALRIRIX.GARTARO.Data.ManagerProc
Imports GALRIRIX.GARTARO.Data.Analytes
Imports GALRIRIX.GARTARO.Reports
Imports GALRIRIX.GARTARO.Common
Imports GARTARO.UserPermission

Imports GARTARO.NumeratorSysDATE
Imports log4net

Namespace CreditorClaims
    ''' <summary>
    ''' Command identifiers that EnabledCommand, CheckedCommand and DoCommand match by exact string;
    ''' RegistryBuildingActions repeats the same strings as literals, so renaming a value here means
    ''' changing the matching action as well.
    ''' </summary>
    Public NotInheritable Class RegistryBuildingCommands
        Public Const AddBuildingCommand As String = "NewRegistryBuilding"
        Public Const ShowBuildingPropsCommand As String = "ShowRegistryBuildingProps"
        Public Const DeleteBuildingCommand As String = "DeleteRegistryBuilding"
        Public Const PrintBuildingsCommand As String = "PrintRegistryBuildings"

        ''' <summary>
        ''' The archive pair is exclusive: EnabledCommand enables at most one of them at a time,
        ''' depending on ARegistryBShowArch.
        ''' </summary>
        Public Const ShowArchiveCommand As String = "ShowArch"
        Public Const HideArchiveCommand As String = "HideArch"

        Public Const ImportClipboardCommand As String = "ImportFromClipboard"
        Public Const OpenTemplateCommand As String = "OpenImportTemplate"


        Public Const ShowClaimPropsCommand As String = "ClaimProps"
        Public Const DeleteClaimCommand As String = "DelClaim"
        Public Const CloneClaimCommand As String = "CloneClaim"
        Public Const AddClaimCommand As String = "NewClaim"
        Public Const MoveClaimCommand As String = "MoveClaim"
        Public Const SetClaimGroupCommand As String = "SetClaimGroup"

        Public Const ShowCreditorPropsCommand As String = "CreditorProps"
        Public Const DeleteCreditorCommand As String = "DelCreditor"
        Public Const ShowCreditorCardCommand As String = "CreditorCard"

        Public Const MassRepayClaimsCommand As String = "MassRepaymentClaims"
        Public Const RepaySelectedClaimsCommand As String = "RepaymentSelectedClaims"
        Public Const RepayClaimsByBuildingCommand As String = "RepaymentClaimsByBuilding"

    End Class

	''' <summary>
	''' Base controller for the construction-object registry views. It handles printing and the
	''' archive toggle and passes every other command to SectionController.
	''' </summary>
	Public Class RegistryBuildingsController
        Inherits SectionController
        Private logger As ILog = LogManager.GetLogger("RegistryBuildingsController")
        ''' <summary>
        ''' Holds the most recently constructed controller, because the constructor assigns it;
        ''' constructing a RegistryCreditorBuildingsController also overwrites this field with that
        ''' subclass instance.
        ''' </summary>
        Private Shared _registryBuildingsControllerInstance As RegistryBuildingsController = Nothing
		Public Sub New(ByVal view As GALRIRIX.Common.UI.Base.IView)
            MyBase.New(view)
            _registryBuildingsControllerInstance = Me
        End Sub

        Public Shared Property RegistryBuildingsControllerInstance() As RegistryBuildingsController
            Get
                Return _registryBuildingsControllerInstance
            End Get
            Set(ByVal Value As RegistryBuildingsController)
                _registryBuildingsControllerInstance = Value
            End Set
        End Property

        ''' <summary>
        ''' The constructor already stores the new controller in the shared field, so the assignment
        ''' here stores the same object again and replaces any previous instance.
        ''' </summary>
        Public Shared Sub CreateInstance(ByVal view As GALRIRIX.Common.UI.Base.IView)
            _registryBuildingsControllerInstance = New RegistryBuildingsController(view)
        End Sub

        ''' <summary>
        ''' Commands listed here are available only when the current debtor is a builder debtor;
        ''' anything else falls to SectionController. ShowArch is enabled only while archive rows
        ''' are hidden and HideArch only while they are shown, so with a builder debtor exactly one
        ''' of the pair is enabled, and with any other debtor neither is.
        ''' </summary>
        Public Overrides Function EnabledCommand(ByVal Command As String) As Boolean
            Dim isBuilderDeptor As Boolean = MyBase.GARTAROState.IsBuilderDeptor

            Select Case Command
                Case RegistryBuildingCommands.ShowArchiveCommand
                    Return isBuilderDeptor AndAlso Not Settings.Instance.ARegistryBShowArch
                Case RegistryBuildingCommands.HideArchiveCommand
                    Return isBuilderDeptor AndAlso Settings.Instance.ARegistryBShowArch
                ' GridSettingsMenu has no constant and is matched by its literal name.
                Case RegistryBuildingCommands.PrintBuildingsCommand, _
                    "GridSettingsMenu", _
                    RegistryBuildingCommands.ImportClipboardCommand, _
                    RegistryBuildingCommands.OpenTemplateCommand
                    Return isBuilderDeptor

            End Select
            Return MyBase.EnabledCommand(Command)
        End Function
        ''' <summary>
        ''' The three section entries are radio items, checked by exact match with GARTAROState.CurrentSection.
        ''' For the archive pair, the checked item is the one EnabledCommand disables.
        ''' </summary>
        Public Overrides Function CheckedCommand(ByVal Command As String) As Boolean
            Select Case Command
                Case "RegistryObjectBuildingsSection"
                    Return (GARTAROState.CurrentSection = "RegistryObjectBuildingsSection")
                Case "RegistryClaimBuildingsSection"
                    Return (GARTAROState.CurrentSection = "RegistryClaimBuildingsSection")
                Case "RegistryCreditorBuildingsSection"
                    Return (GARTAROState.CurrentSection = "RegistryCreditorBuildingsSection")
                Case RegistryBuildingCommands.ShowArchiveCommand
                    Return Settings.Instance.ARegistryBShowArch
                Case RegistryBuildingCommands.HideArchiveCommand
                    Return Not Settings.Instance.ARegistryBShowArch
                Case Else
                    Return MyBase.CheckedCommand(Command)
            End Select
        End Function
        ''' <summary>
        ''' Every command is first passed through the overridable EnabledCommand, so a disabled
        ''' command is dropped without any message, and a subclass override decides availability
        ''' even for commands this class forwards. Exceptions are shown in an error box rather than
        ''' rethrown, and the Finally restores the default cursor whether the command succeeded or
        ''' failed.
        ''' </summary>
        Public Overrides Sub DoCommand(ByVal Command As String)
            If Not EnabledCommand(Command) Then Return
            GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
            Try
                Select Case Command
                    Case RegistryBuildingCommands.PrintBuildingsCommand
                        Me.PrintRegistryBuildings()
                    Case Else
                        MyBase.DoCommand(Command)
                End Select

            Catch ex As Exception
                Alert.ShowErrorBox(ex)
            Finally
                GAppContext.Instance.MainForm.Cursor = Cursors.Default
            End Try
        End Sub

        Public Shared ReadOnly Property PanelActions() As MenuEntry()
            Get
                Return New MenuEntry() {}
            End Get
        End Property

        ''' <summary>
        ''' Only the generic print action; DoPrint routes it to PrintRegistryBuildings.
        ''' </summary>
        Public Overrides ReadOnly Property PrintActions() As GALRIRIX.Common.UI.Base.Action()
            Get
                Return New GALRIRIX.Common.UI.Base.Action() {SectionController.PrintActionSet.Print}
            End Get
        End Property

        ''' <summary>The section's "Печать": the registry of the premises (as PrintRegistryBuildings).</summary>
        Protected Overrides Sub DoPrint()
            Me.PrintRegistryBuildings()
        End Sub

        ''' <summary>
        ''' Runs in three steps: permission check, parameter dialog, document generation. Cancelling
        ''' the dialog ends the method without output.
        ''' </summary>
        Private Sub PrintRegistryBuildings()
            ' The access check runs only in enterprise mode and requires the Create operation. If
            ' the check itself throws, the error is logged and printing stops without telling the
            ' user.
            Try
                If GALRIRIX.GARTARO.Common.Common.g_IsEnterprise Then
                    Dim appRole As PermissionChecker.ApplicationRole = PermissionChecker.ApplicationRole.fao
                    If Not PermissionChecker.IsOperationAvailable(appRole, GARTAROState.ProjectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
                        Alert.Warning(GARTAROState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel())
                        Return
                    End If
                End If
            Catch ex As Exception
                logger.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                Return
            End Try

            Dim idlg As New RegistryBuildingParamsForm(GARTAROState.ManProcId)
            If idlg.ShowDialog(GARTAROState.MainForm) = DialogResult.OK Then
                ' The context carries the procedure id plus the dialog's registry date, old-holder
                ' flag and name, and creditor id; its IsExtract and CreditorName then decide the
                ' default file name below.
                Dim rbc As New RegistryBuildingsContext( _
                    GARTAROState.ManProcId, _
                    idlg.RegistryDate, _
                    idlg.IsOldHolder, _
                    idlg.OldHolderName, _
                    idlg.CreditorID)

                ' SaveInFM selects the file-manager branch; otherwise the document is written to
                ' the local temp folder.
                If idlg.SaveInFM Then
                    ' For an extract the name comes from GetBuildingRegistryExtractFileName with
                    ' True; otherwise it is the fixed registry title with .doc. IIf evaluates both
                    ' arguments, so GetBuildingRegistryExtractFileName is called even when
                    ' IsExtract is False.
                    Dim defaultFileName As String = CType(IIf(rbc.IsExtract, Documents.GetBuildingRegistryExtractFileName(rbc.CreditorName, True), _
                     "Реестр требований о передаче жилых помещений.doc"), String)
                    ' Replace removes every ".doc" occurrence and leaves a bare name; the
                    ' extension is passed to SelectFileName separately as "doc".
                    defaultFileName = Util.NormalizeFileName(defaultFileName).Replace(".doc", "")
                    ' The proposed name is the base name, an underscore and a random string from
                    ' Path.GetRandomFileName, so repeated prints do not propose the same name.
                    Dim newFileName As String = Nothing
                    'в ФМ  Создаем файл
                    If GALRIRIX.GARTARO.FM.CommonFM.SelectFileName(GartaroState.Manager_ID, GARTAROState.ProcedureID, GARTAROState.DebtorID, Guid.Empty, _
                                            defaultFileName & "_" & Path.GetRandomFileName(), _
                                            newFileName, _
                                            String.Empty, "doc") Then
                        ' Reached only when SelectFileName returns True, with newFileName as it
                        ' stands after that call. Only ApplicationException is caught and shown as
                        ' a warning; other exceptions propagate, and when printing was started
                        ' through DoCommand they end in its error box.
                        Try
                            Documents.TheInstance.GenerateRegistryBuilding(rbc, newFileName)
                        Catch ex As ApplicationException
                            logger.Error(ex)
                            Alert.Warning(Nothing, ex.Message)
                        End Try
                    End If

                Else
                    ' Here the extract name is requested with False, and the fixed title has no
                    ' extension because ".doc" is appended when the path is combined.
                    Dim defaultFileName As String = CType(IIf(rbc.IsExtract, Documents.GetBuildingRegistryExtractFileName(rbc.CreditorName, False), _
                     "Реестр требований о передаче жилых помещений"), String)

                    defaultFileName = Util.NormalizeFileName(defaultFileName)
                    ' Example: the title, then "_", then a random name such as x1y2z3w4.abc, then
                    ' ".doc", all inside Settings.Instance.TempFolder; the random part makes a
                    ' clash with an earlier print's file unlikely.
                    Dim newFileName As String = System.IO.Path.Combine(Settings.Instance.TempFolder, defaultFileName & "_" & Path.GetRandomFileName() & ".doc")
                    Try
                        Documents.TheInstance.GenerateRegistryBuilding(rbc, newFileName)
                    Catch ex As ApplicationException
                        logger.Error(ex)
                        Alert.Warning(Nothing, ex.Message)
                    End Try
                End If

            End If
        End Sub
        ''' <summary>
        ''' Persists the archive flag, then refreshes. DoCommand is overridable, so Refresh runs
        ''' through the subclass's DoCommand and its EnabledCommand gate, and the menu states from
        ''' EnabledCommand and CheckedCommand follow the new flag.
        ''' </summary>
        Protected Sub EnableArchive()
            Settings.Instance.ARegistryBShowArch = True
            DoCommand("Refresh")

        End Sub
        ''' <summary>
        ''' Mirrors EnableArchive: clearing the flag hides archive rows after the refresh and
        ''' enables ShowArch again.
        ''' </summary>
        Protected Sub DisableArchive()
            Settings.Instance.ARegistryBShowArch = False
            DoCommand("Refresh")
        End Sub

        ''' <summary>
        ''' Shared action instances used by the registry views' toolbars, popups and menus. Each
        ''' action's first argument is the command string that DoCommand later receives; it matches
        ''' a RegistryBuildingCommands value or a section name.
        ''' </summary>
        Public Class RegistryBuildingActions
            Public Shared AddBuilding As GALRIRIX.Common.UI.Base.Action = New GALRIRIX.GARTARO.UIBase.ActionToolbar("NewRegistryBuilding", "Добавить объект", "TAddButton.png") With {.IsAdd = True, .IsVisibleText = True}
            Public Shared ShowBuildingProps As GALRIRIX.Common.UI.Base.Action = New GALRIRIX.Common.UI.Base.Action("ShowRegistryBuildingProps", "Свойства", "TOpenInfo.png")
            Public Shared DeleteBuilding As GALRIRIX.Common.UI.Base.Action = New GALRIRIX.GARTARO.UIBase.ActionToolbar("DeleteRegistryBuilding", "Удалить", "TDelete.png") With {.IsVisibleText = True}
            Public Shared ShowArchive As GALRIRIX.Common.UI.Base.Action = New GALRIRIX.Common.UI.Base.Action("ShowArch", "Показывать архивные записи", String.Empty, GALRIRIX.Common.UI.Base.ActionTypes.Radio)
            Public Shared HideArchive As GALRIRIX.Common.UI.Base.Action = New GALRIRIX.Common.UI.Base.Action("HideArch", "Скрывать архивные записи", String.Empty, GALRIRIX.Common.UI.Base.ActionTypes.Radio)
            Public Shared ImportFromClipboard As GALRIRIX.Common.UI.Base.Action = New GALRIRIX.Common.UI.Base.Action("ImportFromClipboard", "Импорт требований из буфера обмена", String.Empty)
            Public Shared OpenImportTemplate As GALRIRIX.Common.UI.Base.Action = New GALRIRIX.Common.UI.Base.Action("OpenImportTemplate", "Открыть образец файла для импорта", String.Empty)
            Public Shared AddClaim As GALRIRIX.Common.UI.Base.Action = New GALRIRIX.GARTARO.UIBase.ActionToolbar("NewClaim", "Зарегистрировать требование", "TAddButton.png") With {.IsAdd = True, .IsVisibleText = True}
            Public Shared RepaySelectedClaims As GALRIRIX.Common.UI.Base.Action = New GALRIRIX.Common.UI.Base.Action("RepaymentSelectedClaims", "Выбранные из списка", String.Empty)
            Public Shared RepayClaimsByBuilding As GALRIRIX.Common.UI.Base.Action = New GALRIRIX.Common.UI.Base.Action("RepaymentClaimsByBuilding", "По выбранному объекту строительства", String.Empty)
            ''' <summary>
            ''' Shares the command RepaymentSelectedClaims with RepaySelectedClaims, so both labels
            ''' trigger the same command.
            ''' </summary>
            Public Shared RepayClaims As GALRIRIX.Common.UI.Base.Action = New GALRIRIX.Common.UI.Base.Action("RepaymentSelectedClaims", "Погасить требования", String.Empty)
            Public Shared ShowClaimProps As GALRIRIX.Common.UI.Base.Action = New GALRIRIX.Common.UI.Base.Action("ClaimProps", "Свойства", "TOpenInfo.png")
            Public Shared DeleteClaim As GALRIRIX.Common.UI.Base.Action = New GALRIRIX.GARTARO.UIBase.ActionToolbar("DelClaim", "Удалить", "TDelete.png") With {.IsVisibleText = True}
            Public Shared CloneClaim As GALRIRIX.Common.UI.Base.Action = New GALRIRIX.GARTARO.UIBase.ActionToolbar("CloneClaim", "Клонировать", "TCopy.png") With {.IsVisibleText = True}
            Public Shared MoveClaim As GALRIRIX.Common.UI.Base.Action = New GALRIRIX.Common.UI.Base.Action("MoveClaim", "Перенести требование в реестр требований кредиторов", String.Empty)
            Public Shared SetClaimGroup As GALRIRIX.Common.UI.Base.Action = New GALRIRIX.Common.UI.Base.Action("SetClaimGroup", "Сделать совместным требованием", String.Empty)
            Public Shared ShowCreditorProps As GALRIRIX.Common.UI.Base.Action = New GALRIRIX.Common.UI.Base.Action("CreditorProps", "Свойства", "TOpenInfo.png")
            Public Shared DeleteCreditor As GALRIRIX.Common.UI.Base.Action = New GALRIRIX.GARTARO.UIBase.ActionToolbar("DelCreditor", "Удалить", "TDelete.png") With {.IsVisibleText = True}
            Public Shared ShowCreditorCard As GALRIRIX.Common.UI.Base.Action = New GALRIRIX.Common.UI.Base.Action("CreditorCard", "Карта кредитора", String.Empty)
            ''' <summary>
            ''' The three section actions are radio items whose command names are the section names
            ''' that CheckedCommand compares with CurrentSection.
            ''' </summary>
            Public Shared BuildingsSection As GALRIRIX.Common.UI.Base.Action = New GALRIRIX.Common.UI.Base.Action("RegistryObjectBuildingsSection", "Список по объектам строительства", "builders_list.png", GALRIRIX.Common.UI.Base.ActionTypes.Radio)
            Public Shared ClaimsSection As GALRIRIX.Common.UI.Base.Action = New GALRIRIX.Common.UI.Base.Action("RegistryClaimBuildingsSection", "Список по требованиям", "claim-list.png", GALRIRIX.Common.UI.Base.ActionTypes.Radio)
            Public Shared CreditorsSection As GALRIRIX.Common.UI.Base.Action = New GALRIRIX.Common.UI.Base.Action("RegistryCreditorBuildingsSection", "Список по кредиторам", "creditor-list.png", GALRIRIX.Common.UI.Base.ActionTypes.Radio)
            Public Shared PrintRegistry As GALRIRIX.Common.UI.Base.Action = New GALRIRIX.GARTARO.UIBase.ActionToolbar("PrintRegistryBuildings", "Печать реестра", "TPrint.png") With {.IsVisibleText = True}
            ''' <summary>
            ''' Shared fields initialize in declaration order, so these menus must stay below the
            ''' actions they contain; if moved above them, the arrays would hold Nothing. Both menus
            ''' use the id OtherMenu and differ only in the third item: MoveClaim for claim views,
            ''' ShowCreditorCard for creditor views.
            ''' </summary>
            Public Shared OtherClaimMenu As GALRIRIX.GARTARO.UIBase.ActionToolbar = New GALRIRIX.GARTARO.UIBase.ActionToolbar("OtherMenu", "Ещё", String.Empty, GALRIRIX.Common.UI.Base.ActionTypes.Menu, _
                                       New GALRIRIX.Common.UI.Base.Action() {ShowArchive, HideArchive, MoveClaim, ImportFromClipboard, OpenImportTemplate}) With {.IsVisibleText = True}
            Public Shared OtherCreditorMenu As GALRIRIX.GARTARO.UIBase.ActionToolbar = New GALRIRIX.GARTARO.UIBase.ActionToolbar("OtherMenu", "Ещё", String.Empty, GALRIRIX.Common.UI.Base.ActionTypes.Menu, _
                                       New GALRIRIX.Common.UI.Base.Action() {ShowArchive, HideArchive, ShowCreditorCard, ImportFromClipboard, OpenImportTemplate}) With {.IsVisibleText = True}
        End Class

    End Class
End Namespace
