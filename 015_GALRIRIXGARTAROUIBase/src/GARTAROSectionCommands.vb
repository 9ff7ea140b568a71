''' <summary>
''' Команды для секций
''' </summary>
Public NotInheritable Class GARTAROSectionCommands

	''' <summary>
	''' Values in this group are the constant name with the suffix "Section" appended. Renaming a
	''' constant leaves its value unchanged, and changing a value changes the string that any code
	''' holding the constant receives.
	''' </summary>
	Public Const Action As String = "ActionSection"
	Public Const ActionName As String = "ActionNameSection"
	Public Const ActionGroup As String = "ActionGroupSection"
	''' <summary>
    ''' Общая секция контактных лиц (для обратной совместимости при обновлении настроек)
	''' </summary>
    Public Const Contact As String = "ContactSection"

    ''' <summary>
    ''' These two values put "Section" in the middle ("ContactSectionByType"), unlike the pattern
    ''' above, so they cannot be built from the constant name plus a suffix.
    ''' </summary>
    Public Const ContactByType As String = "ContactSectionByType"
    Public Const ContactByProcedure As String = "ContactSectionByProcedure"

    Public Const Registry As String = "RegistrySection"
	Public Const RegistryCur As String = "RegistryCurSection"
	Public Const RegistryBuildings As String = "RegistryBuildingsSection"
	Public Const RegistryClaim As String = "RegistryClaimSection"
	Public Const RegistryCreditor As String = "RegistryCreditorSection"

	''' <summary>
	''' Cur variants of the claim and creditor registries, each with its own value separate from
	''' RegistryClaim and RegistryCreditor.
	''' </summary>
	Public Const RegistryClaimCur As String = "RegistryClaimCurSection"
	Public Const RegistryCreditorCur As String = "RegistryCreditorCurSection"

    Public Const RegistryObjectBuildings As String = "RegistryObjectBuildingsSection"
    Public Const RegistryClaimBuildings As String = "RegistryClaimBuildingsSection"
    Public Const RegistryCreditorBuildings As String = "RegistryCreditorBuildingsSection"

    Public Const Mail As String = "MailSection"
    Public Const MailIn As String = "MailInSection"
    Public Const MailOut As String = "MailOutSection"

    Public Const MailRegistry As String = "MailRegistrySection"
    Public Const MailAgreement As String = "MailAgreementSection"
    Public Const MailOrder As String = "MailOrderSection"
    Public Const MailOther As String = "MailOtherSection"

    Public Const Massa As String = "MassaSection"
    ''' <summary>
    ''' Like the contact entries, these place "Section" before the ByGroup or ByList part.
    ''' </summary>
    Public Const MassaAllByGroup As String = "MassaAllSectionByGroup"
    Public Const MassaAllByList As String = "MassaAllSectionByList"
    Public Const MassaDeptorsProperty As String = "MassaDeptorsPropertySection"

    Public Const FA As String = "FASection"

	Public Const Assembly As String = "AssemblySection"

	Public Const Accounting As String = "AccountingSection"
	Public Const AccountingAll As String = "AccountingAllSection"
	Public Const AccountingIncome As String = "AccountingIncomeSection"
	Public Const AccountingOutcome As String = "AccountingOutcomeSection"

    Public Const Analytics As String = "AnalyticsSection"
    ''' <summary>
    ''' The three analytics sub-entries have no "Section" suffix, unlike Analytics itself; each
    ''' value equals its constant name.
    ''' </summary>
    Public Const AnalyticsRequestHistory As String = "AnalyticsRequestHistory"
    Public Const AnalyticsProfile As String = "AnalyticsProfile"
    Public Const AnalyticsCardIndex As String = "AnalyticsCardIndex"

    ''' <summary>
    ''' Both values equal their constant names with no suffix.
    ''' </summary>
    Public Const PersonalItemList As String = "PersonalItemList"
    Public Const Auction As String = "Auction"
End Class
