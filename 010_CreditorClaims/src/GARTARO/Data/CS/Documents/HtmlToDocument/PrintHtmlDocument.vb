Imports System.Drawing
Imports System.IO
Imports GARTARO.Data.CS.Documents.HtmlToDocument.Base

Namespace GARTARO.Data.CS.Documents.HtmlToDocument
''' <summary>
''' Writes a page's HTML as a file of a folder, with the images it names (the dictionary's keys) as
''' PNG files beside it at their shown size, for Word to open, print or convert.
''' </summary>
Public Class PrintHtmlDocument

    ''' <summary>The path of the written HTML file; images may be Nothing.</summary>
    Public Function WriteDocument(ByVal html As String, ByVal folder As String, ByVal fileName As String, ByVal images As Dictionary(Of String, ImageWithSizeInfo)) As String
        Directory.CreateDirectory(folder)
        If images IsNot Nothing Then
            For Each pair In images
                Using scaled As New Bitmap(pair.Value.Image, pair.Value.ProportionalSize)
                    scaled.Save(Path.Combine(folder, pair.Key), Imaging.ImageFormat.Png)
                End Using
            Next
        End If
        Dim filePath As String = Path.Combine(folder, fileName)
        File.WriteAllText(filePath, html, System.Text.Encoding.UTF8)
        Return filePath
    End Function
End Class
End Namespace
