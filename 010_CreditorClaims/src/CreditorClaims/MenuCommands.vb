' Holds the string keys for menu and ribbon commands as public constants in one non-inheritable
' class, grouped by menu area. There is no logic and no state: each constant's text equals its
' name, so the value seen in a log or in data points back to the constant that produced it.
' Because these are Const members, their values are copied into the compiled code of every caller.
' Changing a value therefore needs callers in other assemblies to be rebuilt, or they keep using
' the old text.
Namespace CreditorClaims
''' <summary>
''' String keys for menu and ribbon commands. Each value equals its constant name. Changing a value
''' changes the key for any code that compares by text instead of by the constant.
''' </summary>
Public NotInheritable Class MenuCommands

    ''' <summary>
    ''' Keys for procedure list loading and procedure selection.
    ''' </summary>
    Public Const RefreshProcedureList As String = "RefreshProcedureList"
    ''' <summary>
    ''' This is a separate key from RefreshProcedureList even though the two names are close. Code
    ''' that handles one key does not receive the other unless it checks for both.
    ''' </summary>
    Public Const FillProcedureList As String = "FillProcedureList"
    Public Const FillManagerProperties As String = "FillManagerProperties"
    Public Const ProcedureChanging As String = "ProcedureChanging"
    ''' <summary>
    ''' SelectProcedureFromRegistry and SelectProcedureFromState differ only in their suffix. Keep
    ''' the values different, or a handler for one would also run for the other.
    ''' </summary>
    Public Const SelectProcedureFromRegistry As String = "SelectProcedureFromRegistry"
    Public Const SelectProcedureFromState As String = "SelectProcedureFromState"
    ''' <summary>
    ''' CreateSectionMenu and UpdateSectionMenu form a create and update pair. They are separate
    ''' keys, so a handler written for one does not fire on the other.
    ''' </summary>
    Public Const CreateSectionMenu As String = "CreateSectionMenu"
    Public Const UpdateSectionMenu As String = "UpdateSectionMenu"
    Public Const UpdateActionMenu As String = "UpdateActionMenu"
    ''' <summary>
    ''' Keys for panel and settings commands.
    ''' </summary>
    Public Const ManagerSettings As String = "ManagerSettings"
    ''' <summary>
    ''' ShowLeftPanel and HideLeftPanel are opposite keys and separate constants. Neither value
    ''' contains the other, so a lookup by exact text never mixes them up.
    ''' </summary>
    Public Const ShowLeftPanel As String = "ShowLeftPanel"
    Public Const HideLeftPanel As String = "HideLeftPanel"
    Public Const CheckProxy As String = "CheckProxy"
    ''' <summary>
    ''' Keys for the File menu.
    ''' </summary>
    Public Const FileLogout As String = "FileLogout"
    ''' <summary>
    ''' FileDbAdminMaintenance starts with the full text of FileDbAdmin. Any comparison by prefix or
    ''' StartsWith, rather than by equality, would match both keys.
    ''' </summary>
    Public Const FileDbAdmin As String = "FileDbAdmin"
    Public Const FileDbAdminMaintenance As String = "FileDbAdminMaintenance"
    Public Const FileExit As String = "FileExit"
    ''' <summary>
    ''' This name and value end in "Command", unlike most keys in the class. Use the constant rather
    ''' than a value built from the other naming pattern, since the text must match exactly.
    ''' </summary>
    Public Const ShowManagerReportPreviewCommand As String = "ShowManagerReportPreviewCommand"
    Public Const ServiceShowTaskListPanel As String = "ServiceShowTaskListPanel"
    ''' <summary>
    ''' ExpandManagerTaskListPanel and CollapseManagerTaskListPanel are paired keys, and
    ''' ServiceShowTaskListPanel above is a third, separate key.
    ''' </summary>
    Public Const ExpandManagerTaskListPanel As String = "ExpandManagerTaskListPanel"
    Public Const CollapseManagerTaskListPanel As String = "CollapseManagerTaskListPanel"
    Public Const ServiceCloseManagerTaskPanel As String = "ServiceCloseManagerTaskPanel"
    Public Const ServiceCloseManagerTaskPropsPanel As String = "ServiceCloseManagerTaskPropsPanel"
    Public Const ServiceUpdateManagerTaskPanel As String = "ServiceUpdateManagerTaskPanel"
    ''' <summary>
    ''' Keys for the Service menu tools, imports and exports.
    ''' </summary>
    Public Const ServiceFileExplorer As String = "ServiceFileExplorer"
    Public Const ServiceStatute As String = "ServiceStatute"
    Public Const ServiceCalendar As String = "ServiceCalendar"
    Public Const ServiceCalculator As String = "ServiceCalculator"
    Public Const ServiceExportContact As String = "ServiceExportContact"
    Public Const ServiceExportProcedure As String = "ServiceExportProcedure"
    Public Const ServiceImportAssets As String = "ServiceImportAssets"
    Public Const ServiceImportCreditorExcel As String = "ServiceImportCreditorExcel"
    ''' <summary>
    ''' These four import keys include "1C" inside the text. Any code that builds or parses keys by
    ''' splitting on letters or digits has to keep that part whole.
    ''' </summary>
    Public Const AccountTransaction1CImport As String = "AccountTransaction1CImport"
    Public Const Contact1CImport As String = "Contact1CImport"
    Public Const Km1CImport As String = "Km1CImport"
    Public Const ImportFrom1CCommand As String = "ImportFrom1CCommand"
    Public Const ImportBankStatement As String = "ImportBankStatement"
    Public Const ServicePrepareReport As String = "ServicePrepareReport"
    ''' <summary>
    ''' ServiceExportToAuction and ServiceImportFromAuction are a separate export and import pair.
    ''' They are not one key with a direction flag.
    ''' </summary>
    Public Const ServiceExportToAuction As String = "ServiceExportToAuction"
    Public Const ServiceImportFromAuction As String = "ServiceImportFromAuction"
    Public Const ActionLog As String = "ActionLog"
    ''' <summary>
    ''' The three replica keys share the "ServiceReplica" naming family. ServiceMergeReplica is also
    ''' a prefix of ServiceMergeReplica2 below, so prefix matching would join them.
    ''' </summary>
    Public Const ServiceReplica As String = "ServiceReplica"
    Public Const ServiceMergeReplica As String = "ServiceMergeReplica"
    ''' <summary>
    ''' This key is separate from ServiceMergeReplica; both values must stay distinct.
    ''' </summary>
    Public Const ServiceMergeReplica2 As String = "ServiceMergeReplica2"
    Public Const ServiceResetReplica As String = "ServiceResetReplica"
    Public Const ServiceUserPasswd As String = "ServiceUserPasswd"
    Public Const ServiceLicenceManager As String = "ServiceLicenceManager"
    Public Const ServiceLookups As String = "ServiceLookups"
    Public Const ServiceLivingWage As String = "ServiceLivingWage"
    ''' <summary>
    ''' Both OpenDatamart keys here start with the text of OpenDatamart, declared further down. The
    ''' same prefix caution applies to all three.
    ''' </summary>
    Public Const OpenDatamartConsents As String = "OpenDatamartConsents"
    Public Const OpenDatamartRegPetition As String = "OpenDatamartRegPetition"
    Public Const ServiceParams As String = "ServiceParams"
    ''' <summary>
    ''' Keys for the Efir message and login commands; every value must stay unique in the class.
    ''' </summary>
    Public Const ServiceEfirLogin As String = "ServiceEfirLogin"
    Public Const ServiceEfirAssembly As String = "ServiceEfirAssembly"
    Public Const ServiceEfirNewMessageBySearch As String = "ServiceEfirNewMessageBySearch"
    ''' <summary>
    ''' This key sits in the Efir group but has no "ServiceEfir" prefix. Code that picks Efir
    ''' commands by that prefix would leave it out, along with ServiceSatisfactionApplications,
    ''' NoticeOfCollectionFromArbitrManager and ServiceIllegalActions.
    ''' </summary>
    Public Const ServiceFedresursArbitralDecree As String = "ServiceFedresursArbitralDecree"
    Public Const ServiceEfirNewMessage As String = "ServiceEfirNewMessage"
    Public Const ServiceEfirNewDeptor As String = "ServiceEfirNewDeptor"
    Public Const ServiceEfirNewTradeMessage As String = "ServiceEfirNewTradeMessage"
    ''' <summary>
    ''' Several Efir keys come in pairs, where the "Result" variant adds that suffix to the base
    ''' key. For example, ServiceEfirAssembly is a prefix of ServiceEfirAssemblyResult, so only
    ''' exact equality tells them apart.
    ''' </summary>
    Public Const ServiceEfirAssemblyResult As String = "ServiceEfirAssemblyResult"
    Public Const ServiceEfirReceivingDemand As String = "ServiceEfirReceivingDemand"
    Public Const ServiceEfirCommAssembly As String = "ServiceEfirCommAssembly"
    Public Const ServiceEfirCommAssemblyResult As String = "ServiceEfirCommAssemblyResult"
    Public Const ServiceEfirWorkerAssembly As String = "ServiceEfirWorkerAssembly"
    Public Const ServiceEfirWorkerAssemblyResult As String = "ServiceEfirWorkerAssemblyResult"
    Public Const ServiceEfirBuilderAssembly As String = "ServiceEfirBuilderAssembly"
    Public Const ServiceEfirBuilderAssemblyResult As String = "ServiceEfirBuilderAssemblyResult"
    Public Const ServiceEfirProcedureExtension As String = "ServiceEfirProcedureExtension"
    Public Const ServiceEfirStatementAU As String = "ServiceEfirStatementAU"
    Public Const ServiceEfirAppraiserReport As String = "ServiceEfirAppraiserReport"
    Public Const ServiceEfirDeliberateBankruptcy As String = "ServiceEfirDeliberateBankruptcy"
    Public Const ServiceEfirFailureToApplyRulesOnExemption As String = "ServiceEfirFailureToApplyRulesOnExemption"
    Public Const ServiceEfirDeclarationPersonSubsidiary As String = "ServiceEfirDeclarationPersonSubsidiary"
    Public Const ServiceEfirActPersonSubsidiary As String = "ServiceEfirActPersonSubsidiary"
    Public Const ServiceSatisfactionApplications As String = "ServiceSatisfactionApplications"
    Public Const ServiceEfirCreditorChoiceRightSubsidiary As String = "ServiceEfirCreditorChoiceRightSubsidiary"
    Public Const ServiceEfirPropertyInventoryResult As String = "ServiceEfirPropertyInventoryResult"
    Public Const ServiceEfirCompletionOfProcedures As String = "ServiceEfirCompletionOfProcedures"
    Public Const ServiceEfirOnTerminationOfProceedings As String = "ServiceEfirOnTerminationOfProceedings"
    Public Const NoticeOfCollectionFromArbitrManager As String = "NoticeOfCollectionFromArbitrManager"
    Public Const ServiceIllegalActions As String = "ServiceIllegalActions"
    Public Const ServiceEfirAboutLiberationAU As String = "ServiceEfirAboutLiberationAU"
    ''' <summary>
    ''' The capital letters in "EFRSB" are part of the value. A case-sensitive comparison will not
    ''' match a key spelled with a different case.
    ''' </summary>
    Public Const ServiceEFRSBFinalReport As String = "ServiceEFRSBFinalReport"
    Public Const ServiceEfirList As String = "ServiceEfirList"
    Public Const ServiceArbitrActOfWebsite As String = "ServiceArbitrActOfWebsite"
    Public Const ServiceCourtDocuments As String = "ServiceCourtDocuments"
    Public Const ServiceBankruptcyPetitionPhysical As String = "ServiceBankruptcyPetitionPhysical"
    ''' <summary>
    ''' The keys from here to OpenDeals follow the Efir summary but carry no Efir naming. They are
    ''' grouped only by where they are declared.
    ''' </summary>
    Public Const AdditionManager As String = "AdditionManager"
    Public Const BlockingWorkplace As String = "BlockingWorkplace"
    Public Const RunLastAvailableUpdate As String = "RunLastAvailableUpdate"
    Public Const CommunityJoinToClubAU As String = "CommunityJoinToClubAU"
    Public Const CommunityOpenClubAU As String = "CommunityOpenClubAU"
    Public Const CommunityOpenGARTAROForum As String = "CommunityOpenGARTAROForum"
    Public Const CommunityOpenMessengerClubAU As String = "CommunityOpenMessengerClubAU"
    Public Const GoToVote As String = "GoToVote"
    Public Const OpenDatamart As String = "OpenDatamart"
    Public Const OpenDeals As String = "OpenDeals"
    ''' <summary>
    ''' Keys for the Help menu.
    ''' </summary>
    Public Const HelpDocBase As String = "HelpDocBase"
    Public Const HelpAbout As String = "HelpAbout"
    Public Const HelpMailFeedback As String = "HelpMailFeedback"
    Public Const HelpShowLog As String = "HelpShowLog"
    Public Const HelpDocumentation As String = "HelpDocumentation"
    Public Const HelpForumVisit As String = "HelpForumVisit"
    ''' <summary>
    ''' HelpForumVisit, HelpForumFind and HelpForumAsk all start with "HelpForum". Each is still its
    ''' own exact key.
    ''' </summary>
    Public Const HelpForumFind As String = "HelpForumFind"
    Public Const HelpForumAsk As String = "HelpForumAsk"
    ''' <summary>
    ''' Keys for registry outputs.
    ''' </summary>
    Public Const RegistryMailIn As String = "RegistryMailIn"
    ''' <summary>
    ''' The three Outcome variants below all start with the text of
    ''' RegistryAccountTransactionOutcome's stem, "RegistryAccountTransaction". They differ only in
    ''' the word before "Outcome", so all four must be compared whole.
    ''' </summary>
    Public Const RegistryAccountTransactionOutcome As String = "RegistryAccountTransactionOutcome"
    Public Const RegistryAccountTransactionPostOutcome As String = "RegistryAccountTransactionPostOutcome"
    Public Const RegistryAccountTransactionEfrsbOutcome As String = "RegistryAccountTransactionEfrsbOutcome"
    Public Const RegistryAccountTransactionKommersantOutcome As String = "RegistryAccountTransactionKommersantOutcome"
    ''' <summary>
    ''' InstallWordAddin and UninstallWordAddin differ only by the "Un" prefix. Because of that, a
    ''' case-insensitive search for "installwordaddin" matches inside both values.
    ''' </summary>
    Public Const InstallWordAddin As String = "InstallWordAddin"
    Public Const UninstallWordAddin As String = "UninstallWordAddin"
    ''' <summary>
    ''' SignDigitalSignature is the last key in the class. A new key needs a value that no other
    ''' constant here already uses.
    ''' </summary>
    Public Const SignDigitalSignature As String = "SignDigitalSignature"

End Class
End Namespace
