' Turns HTML report text and a list of diagram images into an HTML package that Word can read,
' placed in the temp directory. ExportReport stores the name, images and body, then creates the
' "{name}_files" folder. It decodes each image's base64 data URL to a PNG in that folder and
' writes filelist.xml to list them. On every read, the Content property rewrites the stored HTML:
' it adds Office and VML namespaces and file-list links, and swaps placeholder img tags for VML
' image markup. Read Content only after ExportReport has set the body and images.
Imports System.IO
Imports System.Text.RegularExpressions
Imports log4net
Imports GALRIRIX.GARTARO.Domain.FA.PhysBanruptcyDoc

Namespace CreditorClaims
Public Class HtmlReportExporter
    Public Logger As ILog = LogManager.GetLogger(GetType(HtmlReportExporter))
    Private m_FilesDirectory As String
    Private m_WorkingDirectory As String
    Private m_ReportName As String
    Private m_FilesFolderName As String
    ''' <summary>
    ''' The file writer, the file list and the content rewriter all use these images. Each Name
    ''' serves as the PNG file name without its extension and also locates the image's placeholder
    ''' tag in the body.
    ''' </summary>
    Private m_Images As List(Of DiagramImage)
    ''' <summary>
    ''' Holds the raw HTML body set by ExportReport. It is never modified, because GeneratedContent
    ''' works on its own result string each time.
    ''' </summary>
    Private m_Content As String

    Public Property FilesDirectory() As String
        Get
            Return m_FilesDirectory
        End Get
        Set
            m_FilesDirectory = Value
        End Set
    End Property

    Public Property WorkingDirectory() As String
        Get
            Return m_WorkingDirectory
        End Get
        Set
            m_WorkingDirectory = Value
        End Set
    End Property

    Public Property ReportName() As String
        Get
            Return m_ReportName
        End Get
        Set
            m_ReportName = Value
        End Set
    End Property

    Public Property FilesFolderName() As String
        Get
            Return m_FilesFolderName
        End Get
        Set
            m_FilesFolderName = Value
        End Set
    End Property

    Public Property Images() As List(Of DiagramImage)
        Get
            Return m_Images
        End Get
        Set
            m_Images = Value
        End Set
    End Property

    ''' <summary>
    ''' Получить итоговую строку данных файла
    ''' </summary>
    Public ReadOnly Property Content As String
        Get
            ' Rebuilt on each read, so each read repeats all the regex work. ExportReport must run
            ' first; otherwise the null body or image list makes GeneratedContent throw.
            Return GeneratedContent()
        End Get
    End Property

    ''' <summary>
    ''' Создать папку временных файлов
    ''' </summary>
    Public Sub InitializeFilesDirectory()
        ' Uses the same layout as CreateTemporaryFolder. For ReportName "Claims" the folder is
        ' "<temp>\Claims_files", which is the name that WriteFileList and the image tags expect.
        WorkingDirectory = Path.GetTempPath()
        FilesFolderName = String.Format("{0}_files", ReportName)
        FilesDirectory = Path.Combine(WorkingDirectory, FilesFolderName)

        If (Not Directory.Exists(FilesDirectory)) Then Directory.CreateDirectory(FilesDirectory)
    End Sub

    ''' <summary>
    ''' Записать изображения
    ''' </summary>
    Public Sub SaveImagesToFiles()
        For i As Integer = 0 To Images.Count - 1
            ' Each image has its own Try, so a bad entry is logged by its message and skipped
            ' while the remaining images are still written.
            Try
                Dim image As DiagramImage = Images(i)
                Dim imageName As String = String.Format("{0}", image.Name)
                Dim imagePath As String = Path.Combine(FilesDirectory, (imageName & ".png"))
                Dim value As String = image.Data

                ' Keeps only the part after the first comma of a data URL such as
                ' "data:image/png;base64,...", leaving plain base64 text for FromBase64String.
                Dim base64Source = GetBase64Data(value)

                Dim bytes() As Byte = System.Convert.FromBase64String(base64Source)

                ' FileMode.Create overwrites any PNG left by an earlier export with the same image
                ' name.
                Using imageFile = New FileStream(imagePath, FileMode.Create)
                    imageFile.Write(bytes, 0, bytes.Length)
                    imageFile.Flush()
                End Using

            Catch ex As Exception
                Logger.Error(ex.Message)
            End Try
        Next
    End Sub

    ' Получаем форматированные теги изображения
    Private Function GetFormattedImageTag(ByVal imageName As String, ByVal imageWidth As Integer, ByVal imageHeight As Integer, ByVal imageNumber As Integer, ByVal folderName As String) As String

        ' Pads the number to four digits, so image 7 becomes "0007" and the shape id becomes
        ' "_x0000_i0007". The fallback img tag refers to that id through v:shapes.
        Dim formattedNumber As String = String.Format("{0:0000}", imageNumber)
        Dim sb = New Text.StringBuilder()
        ' Builds a relative path such as "Claims_files\chart1", so an HTML file saved beside the
        ' folder can resolve the PNGs. ".png" is appended when the tags are formatted.
        Dim imagePath As String = Path.Combine(FilesFolderName, imageName)

        ' Uses conditional blocks: VML renderers get a v:shape showing the image at the given
        ' pixel size, and all other renderers get the plain img tag.
        sb.Append("<!--[if gte vml 1]>")
        sb.Append("<v:shape id=""_x0000_i" & formattedNumber & """ ")
        sb.Append("type=""#_x0000_t75"" o:spt=""75"" o:preferrelative=""t"" ")
        sb.Append("style='width:" & imageWidth & "px; height:" & imageHeight & "px;' ")
        sb.Append("o:allowoverlap=""f""> ")
        sb.Append(String.Format("<v:imagedata src=""{0}.png"" o:title=""img{1}.png"" />", imagePath, formattedNumber))
        sb.Append("</v:shape>")
        sb.Append("<![endif]-->")
        sb.Append("<![if !vml]>")
        sb.Append(String.Format("<img src=""{0}.png"" v:shapes=""_x0000_i{1}"" />", imagePath, formattedNumber))
        sb.Append("<![endif]>")

        Return sb.ToString()
    End Function

    ' Получаем окончательное содержание отчета
    Private Function GeneratedContent() As String

        Dim sw = Stopwatch.StartNew()
        ' Adds the HTML 4, VML and Office namespaces to the opening html tag, which declares the
        ' v: and o: prefixes used by the image markup.
        Dim result As String = Regex.Replace(m_Content, "<html", "<html xmlns=""http://www.w3.org/TR/REC-html40"" xmlns:v=""urn:schemas-microsoft-com:vml"" xmlns:o=""urn:schemas-microsoft-com:office:office""")

        ' Adds the link tags only when the body does not already mention filelist.xml and has a
        ' style tag to place them before.
        If (Not m_Content.Contains("filelist.xml") AndAlso m_Content.Contains("<style>")) Then
            Dim str As String = String.Format("<link rel=""File-List"" href=""{0}_files\filelist.xml"">", ReportName)
            str = str & String.Format("<link rel=""Edit-Time-Data"" href=""{0}_files\editdata.mso"">", ReportName)
            str = str & "<!--[if !mso]><style>v\:* {behavior:url(#default#VML);}</style><![endif]-->"
            ' Replaces every "<style>" occurrence, so each style block gets the links and the VML
            ' behavior rule in front of it.
            result = Regex.Replace(result, "<style>", str & "<style>")
        End If

        Dim imageNumber As Integer = 1

        ' Images are numbered 1, 2, 3… in list order. A placeholder that is missing from the body
        ' leaves the result unchanged but still uses up its number.
        For Each image In Images
            ' Тег изображения
            Dim tagImage As String = String.Format("<img data-src=""{0}"" src=""""/>", String.Format("{0}.png", image.Name))

            ' Отформатированный тег изображения
            Dim formattedImage As String = GetFormattedImageTag(image.Name, image.Width, image.Height, imageNumber, FilesFolderName)

            ' Заменяем временный тег окончательным тегом с изображением
            result = Regex.Replace(result, tagImage, formattedImage)

            imageNumber += 1
        Next

        Return result
    End Function

    ''' <summary>
    ''' Записать информацию о вложенных файлах
    ''' </summary>
    Public Sub WriteFileList()
        ' The file is written inside the files folder, so the main file is addressed as
        ' "../{ReportName}.html", one level up, next to the folder.
        Dim sw As StreamWriter = File.CreateText(Path.Combine(FilesDirectory, "filelist.xml"))

        sw.WriteLine("<xml xmlns:o=""urn:schemas-microsoft-com:office:office"">")
        sw.WriteLine(String.Format("<o:MainFile HRef=""../{0}.html""/>", ReportName))

        For Each image As DiagramImage In Images
            sw.WriteLine(String.Format("<o:File HRef=""{0}.png""/>", image.Name))
        Next

        sw.WriteLine("<o:File HRef=""filelist.xml""/>")
        sw.WriteLine("<o:File HRef=""footer.html""/>")
        sw.WriteLine("</xml>")
        sw.Close()
    End Sub

    ' Извлечь содержимое файла из строки в кодировке base64
    Public Function GetBase64Data(ByVal base64Header As String) As String
        ' Returns index 1, the text between the first and second comma. Input with no comma
        ' throws; SaveImagesToFiles catches and logs that error.
        Return base64Header.Split(New Char() {","c})(1)
    End Function

    ''' <summary>
    ''' Создать папку временных файлов
    ''' </summary>
    Private Sub CreateTemporaryFolder()
        WorkingDirectory = Path.GetTempPath()
        FilesFolderName = String.Format("{0}_files", ReportName)
        FilesDirectory = Path.Combine(WorkingDirectory, FilesFolderName)

        If (Not Directory.Exists(FilesDirectory)) Then
            Directory.CreateDirectory(FilesDirectory)
        End If
    End Sub

    Public Sub ExportReport(ByVal name As String, ByVal diagramImages As List(Of DiagramImage), ByVal bodyText As String)
        Me.ReportName = name
        Me.Images = diagramImages
        Me.m_Content = bodyText

        ' The folder must exist before the images and filelist.xml are written into it. The HTML
        ' itself is not written here; callers take it from Content.
        CreateTemporaryFolder()

        SaveImagesToFiles()

        WriteFileList()
    End Sub
End Class
End Namespace
