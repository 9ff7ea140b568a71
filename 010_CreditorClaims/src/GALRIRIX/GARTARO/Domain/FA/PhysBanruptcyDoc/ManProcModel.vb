Namespace GALRIRIX.GARTARO.Domain.FA.PhysBanruptcyDoc
''' <summary>The procedure for the financial analysis page: its type, the dates of the ruling, the petition and the manager's appointment, the fee.</summary>
Public Class ManProcModel
    Public Property ProcedureType As String
    Public Property VerdictDate As String
    Public Property DeclarationDate As String
    Public Property VerdictDefId As String
    Public Property AssignedManagerDate As String
    Public Property Managerfee As Double
End Class
End Namespace
