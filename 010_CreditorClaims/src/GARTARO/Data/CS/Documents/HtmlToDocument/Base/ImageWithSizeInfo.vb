Imports System.Drawing

Namespace GARTARO.Data.CS.Documents.HtmlToDocument.Base
''' <summary>An image a generated document shows, with the size it is shown at.</summary>
Public Class ImageWithSizeInfo
    Public Property Image As Image
    Public Property ProportionalSize As Size
End Class
End Namespace
