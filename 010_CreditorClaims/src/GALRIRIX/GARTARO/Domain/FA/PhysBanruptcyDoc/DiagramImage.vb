Namespace GALRIRIX.GARTARO.Domain.FA.PhysBanruptcyDoc
''' <summary>
''' A chart of a report page as the page hands it over (JSON): its name (the file name without
''' ".png"), its size and its picture as a base64 data URL.
''' </summary>
Public Class DiagramImage
    Public Property Name As String
    Public Property Width As Integer
    Public Property Height As Integer
    Public Property Data As String
End Class
End Namespace
