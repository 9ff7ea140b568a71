' Decides which main-menu commands are enabled for the current user and the selected procedure.
' The constructor makes this controller the shared base-controller instance and passes it to the
' section navigator. EnabledCommand first classifies the selected procedure. It compares the
' procedure's id, or a custom procedure's parent id, with known procedure-type GUIDs. It then maps
' each command name to a helper check, to state flags such as a selected procedure or a set
' manager id, or to the base controller. Procedure data is loaded on the first classification and
' kept in a field for later calls.
Imports GARTARO.Common.CS
Imports GARTARO.UserPermission
Imports log4net
Imports GALRIRIX.GARTARO
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.UIBase

Namespace CreditorClaims
Partial Public Class MainMenuController
    Inherits GARTAROBaseController

    Public Const ProcedureLimit As Integer = 11
    ''' <summary>
    ''' Shared logger for this controller type; IsProcedureOfType writes lookup failures to it.
    ''' </summary>
    Private ReadOnly _log As ILog = log4net.LogManager.GetLogger(GetType(MainMenuController))
    ''' Переменная для получения данных о процедурах
    Private _procedureData As ProcedureDS = Nothing
#Region "Define commands states"


    ''' Расширяет состояние базового класса
    Public ReadOnly Property GARTAROState As GartaroState
        Get
            ' Throws InvalidCastException if the view's state is not an GartaroState.
            Return DirectCast(Me.View.State, GartaroState)
        End Get
    End Property


    ''' <summary>
    ''' The base constructor runs first, then this instance is stored as the shared base-controller
    ''' instance and given to SectionNavigator, so both refer to the same controller. Constructing
    ''' another controller overwrites the shared instance.
    ''' </summary>
    Sub New(ByVal view As GALRIRIX.Common.UI.Base.IView)
        MyBase.New(view)
        GARTAROBaseController.m_Inst = Me

        SectionNavigator.Instance.SetController(Me)
    End Sub
#End Region

    ''' <summary>
    ''' Takes the same CurrentUser as the ShowAll branch of EnabledCommand and returns the
    ''' PermissionChecker answer unchanged.
    ''' </summary>
    Public Function IsOperationAvailable(ByVal commandName As String) As Boolean
        ' Permissions are checked against CurrentUser, the same user used for the ShowAll check
        ' below.
        Return PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, commandName)
    End Function

    ''' <summary>
    ''' Returns True when the procedure matches the given type. A custom procedure matches through
    ''' its parent_id. For example, a custom procedure whose parent_id equals the
    ''' OpenProcedureBankrupt GUID counts as OpenProcedureBankrupt, even though its own id differs.
    ''' A non-custom or unknown id must itself equal the type GUID.
    ''' </summary>
    Private Function IsProcedureOfType(ByVal procedureId As Guid, ByVal procedureType As DBCommon.ManagerProcedureType) As Boolean
        Dim internalProcId = procedureId
        ' Loads all procedures on the first call and reuses them while the field stays set,
        ' because EnabledCommand calls this method many times per command. This load is outside
        ' the Try, so its exceptions reach the caller.
        If IsNothing(_procedureData) Then
            _procedureData = ProcedureBO.GetAll()
        End If
        ' Exceptions from the lookup or from DBCommon.GetGuid are logged, and the method returns
        ' False, so the procedure counts as not of this type.
        Try
            ' A missing id gives Nothing here, and the direct id comparison below then decides.
            Dim Procedure = _procedureData.Procedure.FirstOrDefault(Function(p) p.id = internalProcId)
            If Procedure IsNot Nothing AndAlso Procedure.custom Then
                Return Procedure.parent_id = DBCommon.GetGuid(procedureType)
            End If
            ' Covers procedures that were not found or are not custom: only an exact id match
            ' counts.
            Return internalProcId = DBCommon.GetGuid(procedureType)
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при определении типа процедуры: {0}", ex)
        End Try
        Return False
    End Function



    ''' <summary>
    ''' Starts from True and computes every procedure-type flag on each call, whatever the command.
    ''' Each flag costs one or two IsProcedureOfType lookups against the cached data. Names not
    ''' listed in the Select fall through to the base controller.
    ''' </summary>
    Public Overrides Function EnabledCommand(ByVal commandName As String) As Boolean

        Dim lResult = True
        Dim isConsecutiveBankruptcy = False
        Dim hasBankrot = False


        hasBankrot = True


        Dim isGuest = False

        ' Each flag joins the open and closed variants, or both appoint variants, of one procedure
        ' family for the current ProcedureID.
        Dim isBankrupt As Boolean = (IsProcedureOfType(GARTAROState.ProcedureID, DBCommon.ManagerProcedureType.OpenProcedureBankrupt) OrElse IsProcedureOfType(GARTAROState.ProcedureID, DBCommon.ManagerProcedureType.ClosedProcedureBankrupt))
        Dim isSubsidiary As Boolean = (IsProcedureOfType(GARTAROState.ProcedureID, DBCommon.ManagerProcedureType.OpenProcedureSubsidiary) OrElse IsProcedureOfType(GARTAROState.ProcedureID, DBCommon.ManagerProcedureType.ClosedProcedureSubsidiary))
        Dim isExemption As Boolean = (IsProcedureOfType(GARTAROState.ProcedureID, DBCommon.ManagerProcedureType.OpenProcedureExemption) OrElse IsProcedureOfType(GARTAROState.ProcedureID, DBCommon.ManagerProcedureType.ClosedProcedureExemption))
        Dim isAppointfoundation As Boolean = (IsProcedureOfType(GARTAROState.ProcedureID, DBCommon.ManagerProcedureType.AppointProcedureBankrupt) OrElse IsProcedureOfType(GARTAROState.ProcedureID, DBCommon.ManagerProcedureType.AppointProcedureSubsidiary))
        Dim isFounded As Boolean = IsProcedureOfType(GARTAROState.ProcedureID, DBCommon.ManagerProcedureType.FoundedProcedureBR)
        Dim isFoundedSNO As Boolean = IsProcedureOfType(GARTAROState.ProcedureID, DBCommon.ManagerProcedureType.FoundedProcedureSNO)

        ' Derived menu rules. For a FoundedProcedureSNO procedure only isFoundedSNO is True. That
        ' gives enableAdd True, enableChange False, enableContact False,
        ' enableDebtorsProcessDescription False, IsResultAppointfoundationExemptionSubsidiary
        ' True, enableDebtorsResult True, enableOrganizerResult False and BRorSNO True.
        Dim enableAdd = Not (isBankrupt Or isFounded)
        Dim enableChange = Not (isBankrupt Or isFounded Or isFoundedSNO)
        Dim enableOrganizerResult = (isSubsidiary OrElse isExemption)
        Dim enableContact = Not (isBankrupt OrElse isAppointfoundation OrElse isFoundedSNO OrElse isFounded)
        Dim enableDebtorsProcessDescription = Not (isAppointfoundation Or isFoundedSNO Or isFounded)
        Dim IsResultAppointfoundationExemptionSubsidiary = (isSubsidiary Or isExemption Or isFoundedSNO Or isFounded)
        Dim enableDebtorsResult = Not (isAppointfoundation Or isExemption)
        Dim BRorSNO = (isSubsidiary OrElse isBankrupt OrElse isFoundedSNO OrElse isFounded)

        ' VB runs only the first Case whose list contains the name, so a name listed in two Case
        ' lines is decided by the earlier one.
        Select Case commandName

            
            ' Section and menu commands are delegated to helper checks, each receiving the command
            ' name.
            Case "ActionSection", "ContactSection"
                lResult = IsSectionChangedOrFirstLoad(commandName)
            Case "MailInSection", "MailOutSection", "MailRegistrySection", "MailAgreementSection", "MailOrderSection", "MailOtherSection"
                lResult = IsMailMenuEnabled(commandName)

            Case "RegistryClaimSection", "RegistryCreditorSection"
                lResult = IsRegistryProcedureEnabled(commandName)
            Case "RegistryClaimBuildingsSection", "RegistryCreditorBuildingsSection", "RegistryObjectBuildingsSection"
                lResult = IsBuildingsMenuEnabled(commandName)
            Case "MassaAllSectionByGroup", "MassaAllSectionByList", "MassaDeptorsPropertySection"
                lResult = IsMassaMenuEnabled(commandName)
            Case "PersonalItemList"
                lResult = IsSpecialProcedureSelected(commandName)
            Case "Auction"
                lResult = IsExtendedProcedureSelected(commandName)
            Case "AccountingAllSection", "AccountingIncomeSection", "AccountingOutcomeSection", "AccountingSummarySection", "RegistryClaimCurSection", "RegistryCreditorCurSection"
                lResult = IsCashOperationsMenuEnabled(commandName)

            Case "AnalyticsCardIndex", "AnalyticsRequestHistory", "AnalyticsProfile"
                lResult = IsAlwaysEnabled(commandName)

            Case "FASection"
                lResult = IsNonPhysicalSectionEnabled(commandName)

            Case "AssemblyCreditorSection", "AssemblyCommitteeCreditorSection", "AssemblyWorkerSection"
                lResult = IsAssemblyMenuEnabled(commandName)
            Case "AssemblyDevelopers"
                lResult = CanOpenCreditorsMeeting(commandName)
            Case "ManagerSettings"
                ' Manager settings need a chosen manager; Guid.Empty means none.
                lResult = (GartaroState.Manager_ID <> Guid.Empty)


            
            ' isGuest is False in this method, so the admin flag decides these two commands.
            Case AppCommands.User.ShowAll, "ServiceLicenceManager"
                If isGuest Then
                    lResult = PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, AppCommands.User.ShowAll)
                Else
                    lResult = GartaroState.IsAdmin
                End If
            Case "AccountTransaction1CImport"
                lResult = GARTAROState.IsProcedureSelected
            Case "Km1CImport"
                lResult = GARTAROState.IsProcedureSelected
            Case "ServiceEfirStatementAU"
                lResult = GARTAROState.IsProcedureSelected AndAlso GARTAROState.IsAppointfoundation
            ' isConsecutiveBankruptcy is False in this method, so these import commands evaluate
            ' to enabled.
            Case AppMenuCommands.Import.UniversalFromExcel.MassaObject, AppMenuCommands.Import.UniversalFromExcel.MassaNDS, AppMenuCommands.Import.UniversalFromExcel.MassaCash, AppMenuCommands.Import.UniversalFromExcel.MassaDeptorsDebt, AppMenuCommands.Import.UniversalFromExcel.Contacts, AppMenuCommands.Import.UniversalFromExcel.IncomeOutcome, AppMenuCommands.Import.StandartForms.MassaObject, AppMenuCommands.Import.StandartForms.Creditors
                lResult = Not isConsecutiveBankruptcy
            Case "ServiceImportAssets", "ServiceImportCreditorExcel", "ServiceExportProcedure"
                ' Needs a non-guest user and a selected procedure.
                lResult = Not GartaroState.IsGuest AndAlso GARTAROState.IsProcedureSelected
            Case "ImportFrom1CCommand"
                lResult = Not isConsecutiveBankruptcy
            Case "ServiceEfirAssembly"
                lResult = GARTAROState.IsProcedureSelected
            Case "ServiceEfirNewDeptor"
                lResult = GARTAROState.IsProcedureSelected
            Case "ServiceEfirNewTradeMessage"
                ' With a procedure selected the result follows enableAdd; without one it is False.
                lResult = If(GARTAROState.IsProcedureSelected, enableAdd, False)
            Case "ServiceEfirAssemblyResult"
                lResult = GARTAROState.IsProcedureSelected
            Case "ServiceEfirCommAssembly"
                lResult = GARTAROState.IsProcedureSelected
            Case "ServiceEfirCommAssemblyResult"
                lResult = GARTAROState.IsProcedureSelected
            Case "ServiceEfirWorkerAssembly"
                ' Worker-assembly messages need both a manager and a selected procedure,
                ' regardless of procedure type.
                lResult = Not (GartaroState.Manager_ID = Guid.Empty) AndAlso GARTAROState.IsProcedureSelected
            Case "ServiceEfirWorkerAssemblyResult"
                lResult = Not (GartaroState.Manager_ID = Guid.Empty) AndAlso GARTAROState.IsProcedureSelected
            Case "ServiceEfirBuilderAssembly"
                ' This pattern returns False when no manager or no procedure is selected, and
                ' otherwise the procedure-type flag. For example, a FoundedProcedureBR procedure
                ' has enableChange False, so this command is disabled even with a manager set.
                lResult = If(GartaroState.Manager_ID = Guid.Empty OrElse Not GARTAROState.IsProcedureSelected, False, enableChange)
            Case "ServiceEfirBuilderAssemblyResult"
                lResult = If(GartaroState.Manager_ID = Guid.Empty OrElse Not GARTAROState.IsProcedureSelected, False, enableChange)
            Case "ServiceEfirProcedureExtension"
                lResult = If(GartaroState.Manager_ID = Guid.Empty OrElse Not GARTAROState.IsProcedureSelected, False, enableAdd)
            Case "ServiceEfirAppraiserReport"
                lResult = If(GartaroState.Manager_ID = Guid.Empty OrElse Not GARTAROState.IsProcedureSelected, False, enableChange)
            Case "ServiceEfirDeliberateBankruptcy"
                ' Classifies the procedure again directly. OrElse skips the SNO lookup's second
                ' call when the first matches, and AndAlso skips both lookups when no manager or
                ' procedure is set.
                lResult = Not (GartaroState.Manager_ID = Guid.Empty) AndAlso GARTAROState.IsProcedureSelected AndAlso (IsProcedureOfType(GARTAROState.ProcedureID, DBCommon.ManagerProcedureType.FoundedProcedureSNO) OrElse IsProcedureOfType(GARTAROState.ProcedureID, DBCommon.ManagerProcedureType.FoundedProcedureBR))
            Case "ServiceEfirFailureToApplyRulesOnExemption"
                ' Available only for FoundedProcedureSNO procedures, with a manager and a selected
                ' procedure.
                lResult = Not (GartaroState.Manager_ID = Guid.Empty) AndAlso GARTAROState.IsProcedureSelected AndAlso (IsProcedureOfType(GARTAROState.ProcedureID, DBCommon.ManagerProcedureType.FoundedProcedureSNO))
            Case "ServiceEfirDeclarationPersonSubsidiary"
                lResult = If(GartaroState.Manager_ID = Guid.Empty OrElse Not GARTAROState.IsProcedureSelected, False, enableDebtorsProcessDescription)
            Case "ServiceEfirActPersonSubsidiary"
                lResult = If(GartaroState.Manager_ID = Guid.Empty OrElse Not GARTAROState.IsProcedureSelected, False, enableDebtorsProcessDescription)
            Case "ServiceEfirCreditorChoiceRightSubsidiary"
                lResult = If(GartaroState.Manager_ID = Guid.Empty OrElse Not GARTAROState.IsProcedureSelected, False, enableDebtorsProcessDescription)
            Case "ServiceEfirPropertyInventoryResult"
                lResult = If(GartaroState.Manager_ID = Guid.Empty OrElse Not GARTAROState.IsProcedureSelected, False, enableOrganizerResult)
            Case "ServiceEfirCompletionOfProcedures"
                ' Enabled for subsidiary, exemption and both founded procedure types once a
                ' manager and a procedure are set.
                lResult = If(GartaroState.Manager_ID = Guid.Empty OrElse Not GARTAROState.IsProcedureSelected, False, IsResultAppointfoundationExemptionSubsidiary)
            Case "ServiceEfirOnTerminationOfProceedings"
                lResult = Not (GartaroState.Manager_ID = Guid.Empty) AndAlso GARTAROState.IsProcedureSelected
            Case "ServiceEfirAboutLiberationAU"
                lResult = Not (GartaroState.Manager_ID = Guid.Empty) AndAlso GARTAROState.IsProcedureSelected
            Case "ServiceEFRSBFinalReport"
                ' BRorSNO covers subsidiary, bankrupt and both founded types.
                lResult = If(GartaroState.Manager_ID = Guid.Empty OrElse Not GARTAROState.IsProcedureSelected, False, BRorSNO)
            Case "ServiceArbitrActOfWebsite", "ServiceCourtDocuments"
                lResult = GARTAROState.IsProcedureSelected
            Case AppMenuCommands.Export.Procedure
                ' Export needs a manager, a non-guest user and a selected procedure.
                If isConsecutiveBankruptcy Then
                    lResult = False
                Else
                    lResult = Not (GartaroState.Manager_ID = Guid.Empty) AndAlso Not GartaroState.IsGuest AndAlso GARTAROState.IsProcedureSelected
                End If
            Case AppMenuCommands.Import.Procedure
                ' OrElse means the manager list is read from the data layer only when no manager
                ' id is set. The command is then enabled if at least one manager record exists.
                lResult = GartaroState.Manager_ID <> Guid.Empty OrElse ManagerBO.GetAll(Nothing).Manager.Count > 0
            Case AppMenuCommands.Import.StandartForms.Creditors
                lResult = isGuest Or hasBankrot
            Case "ServiceEfirNewMessage"
                lResult = GARTAROState.IsProcedureSelected
            Case "ActionLog"
                ' Depends on the configured protection mode, not on the user or procedure.
                lResult = StartupModule.PendingConfig.ProtectionMode = ProtectionMode.Normal
            Case "ServiceEfirReceivingDemand"
                lResult = If(GARTAROState.IsProcedureSelected, enableAdd, False)
            Case "ServiceFedresursArbitralDecree"
                ' Disabled for appoint and exemption procedures.
                lResult = If(GARTAROState.IsProcedureSelected, enableDebtorsResult, False)
            Case "OpenDatamart", "ServiceLivingWage"
                ' Disabled for both the pure-trial and the expired pure-trial registration states;
                ' every other status enables it.
                lResult = (GartaroState.GetStatusRegistred <> WorkContext.StatusRegistred.PureTrial AndAlso _
                    Not (GartaroState.GetStatusRegistred = WorkContext.StatusRegistred.PureTrialExpired))
            Case Else
                ' Returns the base result directly, bypassing the True default held in lResult.
                Return MyBase.EnabledCommand(commandName)
        End Select
        ' Every matched Case leaves its answer in lResult; a Case that assigns nothing would keep
        ' the initial True.
        Return lResult
    End Function
End Class
End Namespace
