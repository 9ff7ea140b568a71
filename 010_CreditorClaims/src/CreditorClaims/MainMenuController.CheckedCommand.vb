' Decides, for the main menu, which commands appear checked by reading the open section name from
' GARTAROState.CurrentSection inside the CheckedCommand override. Each leaf command is checked
' only when its own name is the current section. Group commands are checked when the current
' section is one of a fixed list of members, so one open section can check a leaf and one or more
' groups together. Command names not listed here are answered by the base controller.
Option Explicit On

Imports GARTARO.Domain

Imports GALRIRIX.GARTARO.Model
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.Data

Namespace CreditorClaims
Partial Public Class MainMenuController
    Inherits GARTAROBaseController

#Region "Checked"

    ''' <summary>
    ''' Reports whether a menu command is shown checked by comparing its name with the open section
    ''' in GARTAROState.CurrentSection. Group commands are checked when any of their child sections is
    ''' open. A Nothing section compares as an empty string, so nothing here matches it.
    ''' </summary>
    Public Overrides Function CheckedCommand(commandName As String) As Boolean

        ' Each command name appears in exactly one Case, so the order of the Cases does not change
        ' any result.
        Select Case commandName

            ' Leaf pattern used throughout: the command name and the section name are the same
            ' string, so renaming a section means changing both literals.
            Case "ActionSection"
                Return GARTAROState.CurrentSection = "ActionSection"

            Case "ActionNameSection"
                Return GARTAROState.CurrentSection = "ActionNameSection"

            Case "ActionGroupSection"
                Return GARTAROState.CurrentSection = "ActionGroupSection"

            Case "ContactSection"
                Return GARTAROState.CurrentSection = "ContactSection"

            Case "ContactSectionByType"
                Return GARTAROState.CurrentSection = "ContactSectionByType"

            Case "ContactSectionByProcedure"
                Return GARTAROState.CurrentSection = "ContactSectionByProcedure"

            ' Only the claim and creditor registry views count for this group; the Cur and
            ' Buildings variants have groups of their own, so with "RegistryClaimCurSection" open
            ' this returns False.
            Case "RegistrySection"
                Return GARTAROState.CurrentSection = "RegistryClaimSection" OrElse GARTAROState.CurrentSection = "RegistryCreditorSection"

            Case "RegistryClaimSection"
                Return GARTAROState.CurrentSection = "RegistryClaimSection"

            Case "RegistryCreditorSection"
                Return GARTAROState.CurrentSection = "RegistryCreditorSection"

            ' The parentheses only group the OrElse chain and do not change the result.
            Case "RegistryCurSection"
                Return (GARTAROState.CurrentSection = "RegistryClaimCurSection" OrElse GARTAROState.CurrentSection = "RegistryCreditorCurSection")

            Case "RegistryClaimCurSection"
                Return GARTAROState.CurrentSection = "RegistryClaimCurSection"

            Case "RegistryCreditorCurSection"
                Return GARTAROState.CurrentSection = "RegistryCreditorCurSection"

            ' This group has three members, adding the object-based view to the claim and creditor
            ' ones.
            Case "RegistryBuildingsSection"
                Return (GARTAROState.CurrentSection = "RegistryClaimBuildingsSection" OrElse GARTAROState.CurrentSection = "RegistryCreditorBuildingsSection" OrElse GARTAROState.CurrentSection = "RegistryObjectBuildingsSection")

            Case "RegistryClaimBuildingsSection"
                Return  GARTAROState.CurrentSection = "RegistryClaimBuildingsSection"

            Case "RegistryCreditorBuildingsSection"
                Return GARTAROState.CurrentSection = "RegistryCreditorBuildingsSection"

            Case "RegistryObjectBuildingsSection"
                Return GARTAROState.CurrentSection = "RegistryObjectBuildingsSection"

            ' Six mail sections make up this group, and each of them also has its own leaf Case
            ' below.
            Case "MailSection"
                Return GARTAROState.CurrentSection = "MailOutSection" OrElse
                       GARTAROState.CurrentSection = "MailRegistrySection" OrElse
                       GARTAROState.CurrentSection = "MailInSection" OrElse
                       GARTAROState.CurrentSection = "MailAgreementSection" OrElse
                       GARTAROState.CurrentSection = "MailOrderSection" OrElse
                       GARTAROState.CurrentSection = "MailOtherSection"

            Case "MailInSection"
                Return GARTAROState.CurrentSection = "MailInSection"

            Case "MailOutSection"
                Return GARTAROState.CurrentSection = "MailOutSection"

            Case "MailRegistrySection"
                Return GARTAROState.CurrentSection = "MailRegistrySection"

            Case "MailAgreementSection"
                Return GARTAROState.CurrentSection = "MailAgreementSection"

            Case "MailOrderSection"
                Return GARTAROState.CurrentSection = "MailOrderSection"

            Case "MailOtherSection"
                Return GARTAROState.CurrentSection = "MailOtherSection"

            ' "MassaAllSectionByGroup", "MassaAllSectionByList", "PersonalItemList" and "Auction"
            ' check this group but have no Case of their own, so a command with one of those names
            ' is answered by the base class.
            Case "MassaSection"
                Return GARTAROState.CurrentSection = "MassaAllSectionByGroup" OrElse
                       GARTAROState.CurrentSection = "MassaAllSectionByList" OrElse
                       GARTAROState.CurrentSection = "MassaDeptorsPropertySection" OrElse
                       GARTAROState.CurrentSection = "PersonalItemList" OrElse
                       GARTAROState.CurrentSection = "Auction"

            Case "MassaDeptorsPropertySection"
                Return GARTAROState.CurrentSection = "MassaDeptorsPropertySection"

            ' FASection has no sub-sections here and is checked only for its own name.
            Case "FASection"
                Return GARTAROState.CurrentSection = "FASection"

            ' The four accounting views also belong to CashOperationsSection below, so opening one
            ' of them checks up to three menu items.
            Case "AccountingSection"
                Return GARTAROState.CurrentSection = "AccountingAllSection" OrElse
                       GARTAROState.CurrentSection = "AccountingIncomeSection" OrElse
                       GARTAROState.CurrentSection = "AccountingOutcomeSection" OrElse
                       GARTAROState.CurrentSection = "AccountingSummarySection"

            Case "AccountingAllSection"
                Return GARTAROState.CurrentSection = "AccountingAllSection"

            Case "AccountingIncomeSection"
                Return GARTAROState.CurrentSection = "AccountingIncomeSection"

            Case "AccountingOutcomeSection"
                Return GARTAROState.CurrentSection = "AccountingOutcomeSection"

            Case "AccountingSummarySection"
                Return GARTAROState.CurrentSection = "AccountingSummarySection"

            Case "AssemblySection"
                Return GARTAROState.CurrentSection = "AssemblyCreditorSection" OrElse
                       GARTAROState.CurrentSection = "AssemblyCommitteeCreditorSection" OrElse
                       GARTAROState.CurrentSection = "AssemblyWorkerSection" OrElse
                       GARTAROState.CurrentSection = "AssemblyDevelopers"

            Case "AssemblyCreditorSection"
                Return GARTAROState.CurrentSection = "AssemblyCreditorSection"

            Case "AssemblyCommitteeCreditorSection"
                Return GARTAROState.CurrentSection = "AssemblyCommitteeCreditorSection"

            Case "AssemblyWorkerSection"
                Return GARTAROState.CurrentSection = "AssemblyWorkerSection"

            Case "AssemblyDevelopers"
                Return GARTAROState.CurrentSection = "AssemblyDevelopers"

            ' None of the three analytics sections has its own Case, so only the group's check
            ' state is decided in this method.
            Case "AnalyticsSection"
                Return GARTAROState.CurrentSection = "AnalyticsCardIndex" OrElse
                       GARTAROState.CurrentSection = "AnalyticsRequestHistory" OrElse
                       GARTAROState.CurrentSection = "AnalyticsProfile"

            ' Spans two groups. With "AccountingIncomeSection" open, AccountingSection,
            ' AccountingIncomeSection and this command are all True. With
            ' "RegistryCreditorCurSection" open, RegistryCurSection, RegistryCreditorCurSection
            ' and this command are True, while RegistrySection stays False.
            Case "CashOperationsSection"
                Return GARTAROState.CurrentSection = "RegistryClaimCurSection" OrElse  _
                       GARTAROState.CurrentSection = "RegistryCreditorCurSection" OrElse  _
                       GARTAROState.CurrentSection = "AccountingAllSection" OrElse  _
                       GARTAROState.CurrentSection = "AccountingIncomeSection" OrElse  _
                       GARTAROState.CurrentSection = "AccountingOutcomeSection" OrElse  _
                       GARTAROState.CurrentSection = "AccountingSummarySection"

            ' Any name not matched above goes to the inherited CheckedCommand, including unknown
            ' commands. A new section therefore needs a Case here, and needs its name added to the
            ' right group list, or the base class decides its check state.
            Case Else
                Return MyBase.CheckedCommand(commandName)

        End Select

    End Function

#End Region

End Class
End Namespace
