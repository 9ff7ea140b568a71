' Declares what the subsidiary-liability window needs from the host program: opening dialogs for a
' procedure, licence and support queries, statistics and regions. FormSubsidiaryMain calls
' OpenDocumentForm, OpenPacketRequest, StartLoadControlPersons and OpenOldSubsidiaryForm.
Namespace GARTARO.Data.CS.Subsidiary.Models
''' <summary>What the subsidiary liability window asks of the program: its documents, requests and dialogs, the licence state and the statistics.</summary>
Public Interface ISubsidiaryBridge
    Sub OpenDocumentForm(ByVal manProcId As Guid, ByVal owner As System.Windows.Forms.Form)
    ''' <summary>
    ''' FormSubsidiaryMain stores the returned claim and takes Nothing as a cancelled edit.
    ''' </summary>
    Function OpenOldSubsidiaryForm(ByVal manProcId As Guid, ByVal subsidiary As GALRIRIX.GARTARO.Model.Procedures.SubsidiaryInfo, ByVal owner As System.Windows.Forms.Form) As GALRIRIX.GARTARO.Model.Procedures.SubsidiaryInfo
    Function GetLicenseToken() As String
    Function GetSupportIsActive() As Boolean
    Sub ShowActivateSupportForm()
    Function GetIsTrial() As Boolean
    Sub OpenPacketRequest(ByVal manProcId As Guid, ByVal owner As System.Windows.Forms.Form)
    Sub SetProcedureDeclarationDateByDialog(ByVal manProcId As Guid, ByVal owner As System.Windows.Forms.Form)
    Function HasProbiliSubscription() As Boolean
    Sub StartLoadControlPersons(ByVal manProcId As Guid, ByVal owner As System.Windows.Forms.IWin32Window)
    Sub SendDatamartStatistic(ByVal dm_stat_id As Global.Interop.Datamart.DMStatisticSections)
    Function GetRegions() As Dictionary(Of String, String)
End Interface
End Namespace
