' Builds and writes the HTML that report generation hands to Word and Excel. CreateXmlHeader makes
' a parameter document of page, font and footer settings, and GetXmlHeaderRoot reads its root
' back. GenerateTmpFileName picks a path in the temp folder, and WriteContentToFile rewrites the
' HTML so it points at a companion folder named like the file. SaveDataDocumentToFolder fills that
' folder with the manager's logo and a filelist.xml manifest, then converts the HTML through
' ComBO. The ImageList passed between WriteLogo, CreateImageTag and WriteImageManifest carries the
' image names that the manifest lists.
Imports System.Text.RegularExpressions
Imports System.Xml
Imports System.Text
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Reports.BO
Public Module GeneratorUtil

#Region "Class Members"

    Private _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(GeneratorUtil))

#End Region

#Region "Class Members - Enumerations"

    ''' <summary>
    ''' The file extension GenerateTmpFileName appends: .html, .doc, .zip or .xls.
    ''' </summary>
    Public Enum FileExtension

        HTML
        DOC
        ZIP
        XLS

    End Enum

#End Region

    Public Function GetXmlHeaderRoot(ByRef xmldom As XmlDocument) As XmlNode

        Dim root As XmlNode

        ' Index 2 is the "parameters" element only for documents built by CreateXmlHeader, which
        ' appends the XML declaration (0), the doctype (1) and then the root (2).
        root = xmldom.ChildNodes(2)

        Return root

    End Function

    Private Sub CreateParam(ByVal xmldom As Xml.XmlDocument, ByVal params_node As XmlNode, ByVal name As String, ByVal val As String)

        Dim param As Xml.XmlNode

        param = xmldom.CreateElement(name)
        param.InnerText = val
        params_node.AppendChild(param)

    End Sub

    Public Function CreateXmlHeader(Optional ByVal FooterUrl As String = "", Optional ByVal DocumentID As Guid = Nothing) As XmlDocument

        Dim CultureInfo As Globalization.CultureInfo
        Dim xmldom As XmlDocument
        Dim doctype As Xml.XmlDocumentType
        Dim root As XmlNode
        Dim FullFooterFileName As String

        xmldom = New XmlDocument

        xmldom.AppendChild(xmldom.CreateXmlDeclaration("1.0", "UTF-8", Nothing))

        ' The internal subset declares nbsp, so "&nbsp;" in later content still parses as XML.
        doctype = xmldom.CreateDocumentType("html", Nothing, Nothing, "<!ENTITY nbsp ""&#160;"">")
        xmldom.AppendChild(doctype)

        root = xmldom.CreateElement("parameters")
        xmldom.AppendChild(root)

        ' A fixed en-US culture makes the numeric settings use "." as the decimal separator, so
        ' 1.5 is never written as "1,5" on machines with other regional settings.
        CultureInfo = New System.Globalization.CultureInfo("en-US")

        CreateParam(xmldom, root, "page_header", Settings.Instance.APageHeader.ToString(CultureInfo))
        CreateParam(xmldom, root, "page_footer", Settings.Instance.APageFooter.ToString(CultureInfo))
        CreateParam(xmldom, root, "page_top", Settings.Instance.APageTop.ToString(CultureInfo))
        CreateParam(xmldom, root, "page_left", Settings.Instance.APageLeft.ToString(CultureInfo))
        CreateParam(xmldom, root, "page_bottom", Settings.Instance.APageBottom.ToString(CultureInfo))
        CreateParam(xmldom, root, "page_right", Settings.Instance.APageRight.ToString(CultureInfo))
        CreateParam(xmldom, root, "font_size", Settings.Instance.AFontSize)
        CreateParam(xmldom, root, "font_family", Settings.Instance.AFontFamily)
        CreateParam(xmldom, root, "paragraph_margin", Settings.Instance.AParagraphMargin.ToString(CultureInfo))

        ' Appending ".html" and then removing the extension strips the directory and leaves the
        ' bare name: "C:\Temp\rep_5" becomes "rep_5", so footer_url becomes "rep_5/footer.html",
        ' including the surrounding quote characters.
        FullFooterFileName = System.IO.Path.GetFileNameWithoutExtension(FooterUrl & ".html")
        ' A DocumentID left at its default (an empty Guid) matches neither fixed id, so no footer
        ' parameters are added.
        If DocumentID = Util.ConvertLongToGuid(166) OrElse DocumentID = Util.ConvertLongToGuid(410) Then
            CreateParam(xmldom, root, "IsCreditorRegistry", "True")
            CreateParam(xmldom, root, "footer_url", """" & FullFooterFileName & "/footer.html" & """")
        End If

        If BaseGenerator.IsDocWithNumbering(DocumentID) Then
            CreateParam(xmldom, root, "IsWithNumbering", "True")
            CreateParam(xmldom, root, "footer_url", """" & FullFooterFileName & "/footer.html" & """")
        End If

        Return xmldom

    End Function

    Public Function GenerateTmpFileName(ByVal file_name As String, Optional ByVal AddSuffix As Boolean = True, Optional ByVal Suffix As GeneratorUtil.FileExtension = FileExtension.HTML) As String
        Dim FileExt As String = String.Empty
        Select Case Suffix
            Case FileExtension.HTML
                FileExt = ".html"
            Case FileExtension.DOC
                FileExt = ".doc"
            Case FileExtension.ZIP
                FileExt = ".zip"
            Case FileExtension.XLS
                FileExt = ".xls"
        End Select

        If AddSuffix Then
            ' With AddSuffix the current ticks make the name unique per call, for example "report"
            ' becomes "report_<ticks>.html".
            file_name = file_name & "_" & BaseGenerator.TimeProvider.Now.Ticks & FileExt
        Else
            file_name = file_name & FileExt
        End If

        ' Path.Combine returns file_name unchanged when it is already rooted, so an absolute name
        ' ignores TempFolder.
        Return System.IO.Path.Combine(Settings.Instance.TempFolder, file_name)
    End Function

    Public Function SetHtmlExtension(ByVal file_name As String) As String
        Return file_name & ".html"
    End Function

    Public Function WriteContentToFile(ByVal file_name As String, ByVal content As Byte(), ByVal zipped_data As Boolean) As String
        Dim encoding As Encoding
        Dim line_bytes() As Byte
        Dim fs As System.IO.FileStream

        ' SaveDataDocumentToFolder writes to "<name>.html.html" beside a folder called
        ' "<name>.html", so dropping one ".html" gives the folder path that links must use.
        Dim link_file_name As String = file_name.Replace(".html.html", ".html")
        If zipped_data Then
            content = ZippedData.Extract(content)
        End If
        ' The UTF-8 decoding is chosen only when the default code page's text does not start with
        ' "<" but the UTF-8 text does. The content must hold a non-space character, or Chars(0)
        ' throws.
        encoding = Encoding.Default
        If (Encoding.Default.GetString(content).Trim.Chars(0) = "<") Then
            encoding = Encoding.Default
        ElseIf (Encoding.UTF8.GetString(content).Trim.Chars(0) = "<") Then
            encoding = Encoding.UTF8
        End If

        Dim dst_content = encoding.GetString(content)

        ' ищем тег html
        dst_content = Regex.Replace(dst_content, "<html", "<html xmlns:v=""urn:schemas-microsoft-com:vml"" xmlns:o=""urn:schemas-microsoft-com:office:office""")

        ' добавляем информацию об изображениях если их нет
        If (Not dst_content.Contains("filelist.xml") AndAlso dst_content.Contains("<style>")) Then
            Dim buff As String = "<link rel=""File-List"" href=""" & link_file_name & "\filelist.xml"">"
            buff &= "<link rel=""Edit-Time-Data"" href=""" & link_file_name & "\editdata.mso"">"
            buff &= "<!--[if !mso]><style>v\:* {behavior:url(#default#VML);}</style><![endif]-->"
            dst_content = Regex.Replace(dst_content, "<style>", buff & "<style>")
        End If

        ' Each attribute value that holds a path ending in five digits and ".html", followed by
        ' more text, is repointed: in href="C:\old\r12345.html\filelist.xml" the part
        ' "C:\old\r12345.html" is replaced by link_file_name.
        For Each match As Match In Regex.Matches(dst_content, "=\""(?<url>[^""]+\d{5}\.html)[^""]+\""")
            dst_content = dst_content.Replace(match.Groups("url").Value, link_file_name)
        Next
        ' The text is encoded back with the encoding used to read it, so the output keeps its
        ' original byte form.
        line_bytes = encoding.GetBytes(dst_content)
        fs = System.IO.File.Create(file_name)
        Try
            ' fs.Name is the full path, so the returned name is absolute even if a relative one
            ' was given. File.Create overwrites any existing file.
            file_name = fs.Name
            fs.Write(line_bytes, 0, line_bytes.Length)
        Finally
            fs.Close()
        End Try
        Return file_name
    End Function

    Public Sub OpenWordDocument(ByVal manager_id As Guid, ByVal document_id As Guid, ByVal file_name As String, ByVal content As Byte(), ByVal zipped_data As Boolean, Optional ByVal dstFilename As String = "", Optional ByVal AddSuffix As Boolean = True)

        _log.Debug("Начато открытие word документа")
        ' IIf evaluates both arguments, so a temp name is generated even when dstFilename is
        ' given. The chosen name becomes both the folder name and the stem of the HTML file.
        Dim SaveFilename As String = IIf(dstFilename = String.Empty, GenerateTmpFileName(file_name, AddSuffix), dstFilename)
        Dim ImagesFilename As String = SaveDataDocumentToFolder(manager_id, document_id, SaveFilename, content, zipped_data)
        ComBO.OpenWordDocument(ImagesFilename)

    End Sub
    Public Sub OpenExcelDocument(ByVal file_name As String, ByVal content As Byte(), ByVal zipped_data As Boolean, Optional ByVal dstFilename As String = "", Optional ByVal AddSuffix As Boolean = True)
        If dstFilename = String.Empty Then
            ' Excel output is written as a single file, with no logo or manifest folder.
            ComBO.OpenExcelDocument(WriteContentToFile(GenerateTmpFileName(file_name, AddSuffix, FileExtension.XLS), content, zipped_data))
        Else
            ComBO.OpenExcelDocument(WriteContentToFile(dstFilename, content, zipped_data))
        End If
    End Sub

    Public Function SaveDataDocumentToFolder(ByVal manager_id As Guid, ByVal document_id As Guid, ByVal folderName As String, ByVal content As Byte(), ByVal zipped_data As Boolean, Optional ByVal isWordDoc As Boolean = True) As String
        Dim file_name As String
        Dim FolderNameWithoutExt As String
        Dim ImageList As New ArrayList
        Dim ReturnFileName As String

        FolderNameWithoutExt = folderName
        file_name = SetHtmlExtension(folderName)
        ' The HTML goes to "<folderName>.html", while images and the manifest go into folderName
        ' itself. That pairing is what WriteContentToFile's ".html.html" replacement relies on.
        WriteContentToFile(file_name, content, zipped_data)

        ' WriteLogo creates the folder if needed and adds the logo name to ImageList.
        ' WriteImageManifest must run after it so that the logo is listed.
        WriteLogo(manager_id, FolderNameWithoutExt, ImageList)
        WriteImageManifest(ImageList, document_id, FolderNameWithoutExt, FolderNameWithoutExt)

        ReturnFileName = file_name
        If Not String.IsNullOrEmpty(file_name) Then
            If isWordDoc Then
                file_name = ComBO.HtmlToWord(file_name)
                ' For Word output the HTML path is returned when AGenerateDocsInHtml is set,
                ' otherwise the path that HtmlToWord returns.
                ReturnFileName = IIf(Settings.Instance.AGenerateDocsInHtml, ReturnFileName, file_name)
            End If
        End If

        Return ReturnFileName
    End Function

    Public Function CreateWordDocDocument(ByVal file_name As String, ByVal content As Byte(), Optional ByVal AddSuffix As Boolean = True, Optional ByVal zipped_data As Boolean = False) As String

        Dim ret_file_name As String
        ' No companion folder, logo or manifest is produced here, only the file and its
        ' conversion.
        ret_file_name = ComBO.HtmlToWord(WriteContentToFile(GenerateTmpFileName(file_name, AddSuffix), content, zipped_data))

        Return ret_file_name

    End Function

    Public Sub OpenWordDocument(ByVal file_name As String)
        ComBO.OpenWordDocument(file_name)
    End Sub

    Public Sub SaveLogoToDisk(ByVal manager_id As Guid, Optional ByVal folderName As String = "", Optional ByVal isSaveToOldTemp As Boolean = True)
        Dim tmpHeader As HeaderDS = Data.BO.HeaderBO.GetByID(manager_id)
        Dim logoName As String
        Dim logo_image As Byte()
        Dim logoFileStream As IO.FileStream
        ' A logo is written only when the header row exists and holds both a file name and image
        ' bytes.
        If tmpHeader.Header.Count > 0 AndAlso Not tmpHeader.Header(0).IslogoNull AndAlso Not tmpHeader.Header(0).Islogo_imageNull Then
            logoName = System.IO.Path.Combine(IIf(folderName = "", Settings.Instance.LogoTempFolder, folderName), tmpHeader.Header(0).logo)
            logoFileStream = New IO.FileStream(logoName, IO.FileMode.Create)
            Try
                logo_image = tmpHeader.Header(0).logo_image
                logoFileStream.Write(logo_image, 0, logo_image.Length)
            Finally
                logoFileStream.Close()
            End Try
            'сохраняем логотип в OldTemp, чтобы запросы BRS cfm работали не только после генераций с логотипами
            'При генерации запросов и download LogoTempFolder пустая
            Try
                ' Copy errors are swallowed, so a failure here never stops generation. An existing
                ' copy is overwritten.
                IO.File.Copy(logoName, IO.Path.Combine(Settings.Instance.OldTempFolder, IO.Path.GetFileName(logoName)), True)
            Catch
            End Try
        End If
        If folderName <> "" Then
            'Добавим файлы из аккаунт-менеджера
            Try
                ' Files from OldTempFolder come first, and existing files are never overwritten.
                ' So the logo just written keeps priority, and among same-named files the
                ' OldTempFolder copy wins.
                Dim ImageFiles As List(Of String) = IO.Directory.GetFiles(Settings.Instance.OldTempFolder, "*.png").ToList
                ImageFiles.AddRange(IO.Directory.GetFiles(Settings.Instance.LogoTempFolder, "*.png").ToList)
                For Each ImgFileName In ImageFiles
                    logoName = System.IO.Path.Combine(folderName, IO.Path.GetFileName(ImgFileName))
                    If Not IO.File.Exists(logoName) Then
                        IO.File.Copy(ImgFileName, logoName, True)
                    End If
                Next
            Catch
            End Try
        End If
    End Sub

    Public Sub SaveAllLogoToDisk()
        Dim managers As ManagerDS = Data.BO.ManagerBO.GetAll
        For Each _manager As ManagerDS.ManagerRow In managers.Manager
            ' With no folder given, each manager's logo goes to LogoTempFolder and is copied to
            ' OldTempFolder.
            SaveLogoToDisk(_manager.manager_id)
        Next
    End Sub


    Public Function WriteLogo(ByVal manager_id As Guid, ByVal FolderName As String, ByVal ImageList As ArrayList) As String
        Dim tmpHeader As HeaderDS = Data.BO.HeaderBO.GetByID(manager_id)
        If tmpHeader.Header.Count > 0 AndAlso Not tmpHeader.Header(0).IslogoNull AndAlso Not tmpHeader.Header(0).Islogo_imageNull Then
            Dim lWidth As Long = 0
            Dim lHeight As Long = 0
            Dim strLogo As String = String.Empty
            With tmpHeader.Header(0)
                ' A missing width or height stays 0 and is written into the shape style as 0px.
                If Not .Islogo_widthNull Then lWidth = .logo_width
                If Not .Islogo_heightNull Then lHeight = .logo_height
                strLogo = .logo
            End With

            ' The folder must exist before SaveLogoToDisk opens a FileStream inside it.
            If Not System.IO.Directory.Exists(FolderName) Then System.IO.Directory.CreateDirectory(FolderName)
            SaveLogoToDisk(manager_id, FolderName, False)
            Return CreateImageTag(strLogo, lWidth, lHeight, ImageList, FolderName)

        Else
            Return String.Empty
        End If
    End Function

    Public Function CreateImageTag(ByVal ImageFileName As String, ByVal width As Integer, ByVal height As Integer, ByVal ImageList As ArrayList, ByVal FolderName As String) As String
        ' The number is taken before the name is added, so the first image gets "0000" and the
        ' second "0001", keeping shape ids distinct within one ImageList.
        Dim imgNum As String = String.Format("{0:0000}", ImageList.Count)
        Dim html As New System.Text.StringBuilder
        html.Append("<center>")
        html.Append("<!--[if gte vml 1]>")
        html.Append($"<v:shape id=""_x0000_i{imgNum}""")
        html.Append(" type=""#_x0000_t75""")
        html.Append(" style='width:" & width & "px; height:" & height & "px; color: ffffff;'")
        html.Append(" o:allowoverlap=""f"">")
        html.Append($"<v:imagedata src=""{FolderName}\{ImageFileName}"" o:title=""img{imgNum}"" />")
        html.Append("</v:shape>")
        html.Append("<![endif]-->")
        html.Append("<![if !vml]>")
        html.Append($"<img src=""{FolderName}\{ImageFileName}"" v:shapes=""_x0000_i{imgNum}"">")
        html.Append("<![endif]>")
        html.Append("</center>")

        ' Adding the name here is what lets WriteImageManifest list the image later.
        ImageList.Add(ImageFileName)

        Return html.ToString
    End Function

    ''' <summary>
    ''' The VML shape (with an img for viewers without VML) that shows folderName\imageName at width x height px;
    ''' shapeNumber makes the shape's id, unique within one document.
    ''' </summary>
    Public Function CreateShapeTagById(ByVal imageName As String, ByVal width As Integer, ByVal height As Integer, ByVal shapeNumber As String, ByVal folderName As String) As String
        ' PadLeft only widens short numbers: "7" gives "_x0000_i0007", while "12345" stays as it
        ' is.
        Dim shapeId As String = "_x0000_i" & shapeNumber.PadLeft(4, "0"c)
        Return $"<!--[if gte vml 1]><v:shape id=""{shapeId}"" type=""#_x0000_t75"" style='width:{width}px;height:{height}px'><v:imagedata src=""{folderName}\{imageName}"" o:title=""{imageName}""/></v:shape><![endif]--><![if !vml]><img width={width} height={height} src=""{folderName}\{imageName}"" v:shapes=""{shapeId}""><![endif]>"
    End Function

    Public Sub WriteImageManifest(ByVal ImageList As ArrayList, ByVal DocumentID As Guid, ByVal FolderName As String, ByVal FileName As String)
        Dim writer As IO.StreamWriter
        Dim img_relative_url As String
        ' The manifest is also written without images for the two fixed document ids and for
        ' numbered documents, since they reference footer.html, which every manifest lists.
        If ImageList.Count > 0 OrElse DocumentID = Util.ConvertLongToGuid(166) OrElse DocumentID = Util.ConvertLongToGuid(410) OrElse BaseGenerator.IsDocWithNumbering(DocumentID) Then
            If Not System.IO.Directory.Exists(FolderName) Then
                System.IO.Directory.CreateDirectory(FolderName)
            End If
            writer = IO.File.CreateText(IO.Path.Combine(FolderName, "filelist.xml"))
            Try
                writer.WriteLine("<xml xmlns:o=""urn:schemas-microsoft-com:office:office"">")
                ' The main file is referenced one level up as "<FileName>.html", which matches the
                ' "<folder>.html" file that SaveDataDocumentToFolder writes beside the folder.
                writer.WriteLine(" <o:MainFile HRef=""../" & IO.Path.GetFileName(FileName) & ".html""/>")
                For Each img_relative_url In ImageList
                    writer.WriteLine(" <o:File HRef=""" & img_relative_url & """/>")
                Next
                writer.WriteLine(" <o:File HRef=""filelist.xml""/>")
                writer.WriteLine(" <o:File HRef=""footer.html""/>")
                writer.WriteLine("</xml>")
            Finally
                writer.Close()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' The size of the image fitted into maxWidth x maxHeight with its proportions kept; ratio is
    ''' set to the scale used (for example 1260x900 in 630x630 gives 630x450 and 0.5).
    ''' </summary>
    Public Function ProportionalScaleImage(ByVal image As Drawing.Image, ByVal maxWidth As Integer, ByVal maxHeight As Integer, Optional ByRef ratio As Double = 0) As Drawing.Size
        ' VB's "/" divides as floating point, so there is no truncation. The ratio can exceed 1:
        ' 100x50 in 630x630 gives 6.3 and a size of 630x315. CInt then rounds to the nearest
        ' integer.
        ratio = Math.Min(maxWidth / image.Width, maxHeight / image.Height)
        Return New Drawing.Size(CInt(image.Width * ratio), CInt(image.Height * ratio))
    End Function

End Module
