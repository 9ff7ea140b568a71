Namespace GARTARO.Data.CS.Documents.ExportExcel
''' <summary>What the Excel export of the accounting section makes.</summary>
Public Class ExportExcelModel
    ''' <summary>"0": the grid as shown (the grid report); "1": the procedure's transactions as a workbook.</summary>
    Public Property ExportType As String = "0"
End Class
End Namespace
