Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.CaseBook.DatamartExport.Xml.ReportPreviewModels.CurrentClaimsData

Namespace GALRIRIX.GARTARO.CaseBook.DatamartExport.Xml.ReportPreviewService
''' <summary>The current payments of a procedure for the report's preview, queue by queue.</summary>
Public Class CurrentClaimsService
    Private ReadOnly _procedureId As Guid
    Private ReadOnly _manProcId As Guid

    Public Sub New(procedureId As Guid, manProcId As Guid)
        _procedureId = procedureId
        _manProcId = manProcId
    End Sub

    ''' <summary>The five queues of current payments (1 to 5), with what is claimed and paid to date.</summary>
    Public Function GetRegistryCurrentTable() As List(Of CurrentQueueModel)
        Dim result As New List(Of CurrentQueueModel)
        For queue As Byte = 1 To 5
            Dim claims = CreditorClaimBO.GetListCurrent(_manProcId, New CreditorRegistryDS(), queue, True).CreditorClaim
            result.Add(New CurrentQueueModel() With {
                .Очередь = queue,
                .Количество_требований = claims.Count,
                .Сумма_требований = claims.Sum(Function(c) If(c.Isclaim_sumNull, 0D, c.claim_sum)),
                .Погашено = claims.Sum(Function(c) CreditorClaimHistoryBO.GetSumPaid(c.claim_id, Date.MaxValue, Guid.Empty, False))})
        Next
        Return result
    End Function
End Class
End Namespace
