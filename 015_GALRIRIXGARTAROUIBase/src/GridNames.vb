''' <summary>
''' Константы при работе с назвнием грида
''' </summary>
Public Class GridNames

    ''' <summary>
    ''' Each value is a grid name ending in " grid". ProcUpdateSettings.SetUserSettings passes these
    ''' names to each update logic, so changing one changes which grid settings a migration touches.
    ''' </summary>
    Public Const AssemblyGridName As String = "Assembly grid"
    Public Const MassaAllByGroupGridName As String = "MassaAllByGroup grid"
    Public Const MassaAllByListGridName As String = "MassaAllByList grid"
	Public Const MassaGroupsGridName As String = "MassaGroups grid"
    Public Const DebtorsDebtGridName As String = "DebtorsDebt grid"
    Public Const MailOutGridName As String = "MailOut grid"
    Public Const MailInGridName As String = "MailIn grid"
    Public Const ProceduresTemplatesGridName As String = "Procedures templates grid"
    Public Const RegistryClaimGridName As String = "RegistryClaim grid"
    Public Const RegistryClaimBuildingsGridName As String = "RegistryClaimBuildings grid"
    Public Const RegistryCreditorGridName As String = "RegistryCreditor grid"
    ''' <summary>
    ''' This is the one grid name here that SetUserSettings does not pass to the update logic.
    ''' </summary>
    Public Const AnalyticsGridName As String = "Analytics grid"

    ''' <summary>
    ''' This is the name of a settings entry, not of a grid; its value is Russian text meaning
    ''' "default".
    ''' </summary>
    Public Const DefaultGridSettingsName As String = "По умолчанию"

End Class
