' Contract for an Excel document parser that holds the reader, checks the document, locates its
' start range and supplies a line parser.
Imports Excel = Microsoft.Office.Interop.Excel
Imports GALRIRIX.Interop

Namespace FromExcel.Inventory
Public Interface IDocParser
    Property DocReader() As ExcelReader


    Function GetLineParser() As ILineParser

    Function CheckDocument() As Boolean
    ReadOnly Property StartRange() As Excel.Range

    Function GetStartRange() As Excel.Range

End Interface
End Namespace
