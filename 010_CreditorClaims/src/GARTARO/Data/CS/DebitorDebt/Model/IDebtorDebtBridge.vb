Namespace GARTARO.Data.CS.DebitorDebt.Model
''' <summary>
''' What the forms of the debtor's receivables (debts owed to the debtor) ask of the program: the
''' user and project group, the document, lookup, register-extract, contact and income dialogs, the
''' usage statistics and the data service's exposure settings.
''' </summary>
Public Interface IDebtorDebtBridge
    Function GetCurrentUser() As Global.GARTARO.Domain.User
    Function GetCurrentProjectGroup() As Global.GARTARO.Domain.ProjectGroup
    Sub OpenDocumentForm(ByVal debtor_debtID As Guid, ByVal debtorID As Guid, ByVal procedureID As Guid, ByVal ownerForm As Form, ByVal manProcID As Guid)
    Function OpenLookup() As String
    Sub OpenDocEGRUL(ByVal inn As String, ByVal ogrn As String, ByVal fileName As String, ByVal owner As Form)
    Function GetContactFull(ByVal contact As Dictionary(Of String, Object)) As Global.GALRIRIX.GARTARO.Analytics.Serialization.ContactFull
    Function SetInfoContact(ByVal row As Global.GALRIRIX.GARTARO.Data.ContactDS.ContactRow, ByVal json As Global.GALRIRIX.GARTARO.Analytics.Serialization.ContactFull,
                            ByVal command As Dictionary(Of String, Object), ByVal klass As String) As Global.GALRIRIX.GARTARO.Data.ContactDS.ContactRow
    Function AddIncome(ByVal idArbitrProcedure As Guid, ByVal owner As Form) As String
    Sub OpenIncomeProps(ByVal debtor_debtID As Guid, ByVal owner As Form)
    Sub SendStatisticsToDatamartCreateDebtorDebt()
    Sub SendStatisticsToDatamartSpecifyRepaidSum()
    Sub SendStatisticsToDatamartAddRepayment()
    Sub SendStatisticsToDatamartAddIncome()
    Sub SendStatisticsToDatamartSaveSelectedIncome()
    Sub SendStatisticsToDatamartAddPhoto()
    Function GetExposureSettings() As Global.gartaro.datamart.Exposure_settings
End Interface
End Namespace
