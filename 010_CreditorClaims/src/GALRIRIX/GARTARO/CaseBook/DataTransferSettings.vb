Namespace GALRIRIX.GARTARO.CaseBook

''' <summary>
''' What one data exchange run does: the settings file handed to the console exchange tool
''' (serialized to JSON by AutoDataTransferManager, DataExchangeForm, ProcedureRegistrar, ...).
''' </summary>
Public Class DataTransferSettings
    Public Property UserId As Guid
    Public Property ManagerId As Guid
    Public Property GARTAROVersion As String
    Public Property Token As String
    Public Property ContractNumber As String
    Public Property ProductEdition As String
    Public Property LogFilePath As String
    Public Property IsAutomatic As Boolean
    Public Property GetCourtDates As Boolean
    Public Property SaveCourtDocs As Boolean
    Public Property AddEfirOutcomes As Boolean
    Public Property DownloadEfrsbMessage As Boolean
    Public Property ShouldSyncWithGoogleCalendar As Boolean
    Public Property ShouldSaveClaims As Boolean
    Public Property SkipClaimsWithoutContactData As Boolean
    Public Property DeleteContentAfterSync As Boolean
    Public Property ContentSyncPath As String
    Public Property SendKmForBidding As Boolean
    Public Property LoadControlPersons As Boolean
    Public Property IsSendDebtorsDebt As Boolean
    Public Property Procedures As List(Of DataTransferProcedureInfoShort)
End Class

''' <summary>A procedure of an exchange run and what may be sent for it.</summary>
Public Class DataTransferProcedureInfoShort
    Public Property ManProcID As Guid
    Public Property AllowCTB As Boolean
    Public Property AllowSendKmToDatamart As Boolean
    Public Property AllowSendRegistryToDatamart As Boolean
    Public Property AllowSendRttToDatamart As Boolean
    Public Property AllowSendReportToDatamart As Boolean
    Public Property IsDeptorPayer As Boolean
    Public Property SendKmForBidding As Boolean
End Class

''' <summary>The background data exchange as the main window sees it (AutoDataTransferManager).</summary>
Public Interface IAutoDataTransfer
    Event DataExchangeStarted As Action
    Event DataExchangeFinished As Action
    Event MessageSent As Action(Of String)
    Event ErrorSent As Action(Of String)
    ReadOnly Property IsDataExchangeProcessing As Boolean
    ReadOnly Property CurrentSettings As DataTransferSettings
    Sub StartDataTransfer(settings As DataTransferSettings)
    Sub CancelDataTransfer()
End Interface

End Namespace
