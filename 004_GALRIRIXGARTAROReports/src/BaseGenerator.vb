' Abstract base for document generators that build a parameter XML and turn it into a document.
' The constructor loads the Document row for DocumentID and picks a template by its kind. Word and
' Excel kinds get a GARTARODocument; every other kind gets an XSLT template, an output folder and,
' when the manager has a header row, a header template. OutputBuffer drives generation through
' CreateWordBuffer: it raises the init event with a step count, builds the XML with CreateParamXml
' (which fills Params through PrepareParameters when it is empty), writes the logo and images,
' copies the header into the temp folder, runs the XSLT into a stream, then deletes the header
' copy. The cache properties load their data sets on first access, keyed by the IDs the
' constructor stores.
Imports System.Web
Imports Xceed.Chart.Core.Styles
Imports Xceed.Chart.Standard.Charting
Imports Xceed.Chart.Core
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Data.DBCommon
Imports GALRIRIX.GARTARO.Common
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Xml.Xsl
Imports System.Reflection
Imports GALRIRIX.ReportLib
Imports GALRIRIX.ReportLib.Helper
Imports GARTARO.Data
Imports GARTARO.Common.Util
Imports System.Windows.Forms
Imports Word = Microsoft.Office.Interop.Word
Imports System.Runtime.InteropServices
Imports GARTARO.Data.BO

#Region "BaseGenerator"
Partial Public MustInherit Class BaseGenerator
    Protected Const CHOOSE_STR As String = "Выбрать…"
    Protected Const A4WEBWIDTH As Integer = 662
    Protected Const A4WEBHEIGHT As Integer = 935
    Protected Const DEFAULTRESOLUTIONHEIGHT As Integer = 1080
    ''' <summary>
    ''' Evaluated once per instance from the primary screen height, with floating division: a
    ''' 720-pixel screen gives 1.5, a 1080 screen 1.0 and a 2160 screen 0.5.
    ''' </summary>
    Protected ReadOnly ScreenScale As Single = DEFAULTRESOLUTIONHEIGHT / Screen.PrimaryScreen.Bounds.Height
    Private m_log As log4net.ILog = log4net.LogManager.GetLogger(GetType(BaseGenerator))

    ''' <summary>
    ''' Shared by every generator, so replacing it changes the "reportdate" and DATETIME.NOW values
    ''' for all of them; PrepareParameters and PrepareSystemParameter read the time only through it.
    ''' </summary>
    Public Shared TimeProvider As ITimeProvider = New SimpleTimeProvider
#Region "Events"

''' <summary>
''' CreateWordBuffer raises this once before any work, carrying the total from
''' CalculateDocumentSteps.
''' </summary>
Public Event DocumentGeneratorInit As DocumentGeneratorInitEventHandler
''' <summary>
''' Raised per parameter row in CreateParamXml, per merged header parameter, per system parameter
''' and at three fixed stages of CreateWordBuffer.
''' </summary>
Public Event DocumentGeneratorStep As EventHandler
''' <summary>
''' CreateWordBuffer raises this from a Finally block, so listeners get it even when generation
''' throws; FinGeneration raises it too.
''' </summary>
Public Event DocumentGeneratorFinish As EventHandler
Public Event ParameterNotFound As ParameterNotFoundEventHandler

#End Region

#Region "Property"

Public ImageLevel As ImageGenerationLevel = ImageGenerationLevel.None
''' <summary>
''' Read only in PrepareParameters, and only for XSLT documents, where it decides whether the header
''' template's parameters are merged in.
''' </summary>
Public IncludeHeaderParams As Boolean = True
''' <summary>
''' When a caller fills this before generation, CreateParamXml skips PrepareParameters and writes
''' these rows as they are.
''' </summary>
Public Params As InternalDS.PropsDataTable = Nothing
    Public FooterLinkName As String = ""

    ''' <summary>
    ''' Assigned only in the constructor; IsNewDocumentStyle and CreateParamXml turn it into a
    ''' number with Util.ConvertGuidToLong.
    ''' </summary>
    Public ReadOnly DocumentID As Guid
    Protected DocType As Integer
    Protected DocName As String
    ''' <summary>
    ''' Full path of the template file: under the custom or example template folder for Word and
    ''' Excel kinds, under the XSLT root for the others.
    ''' </summary>
    Protected DocTemplate As String
Protected DocCopyFile As Boolean
    Protected DocAddReports As Boolean
    Protected DocMailType As Long
    Protected DocRName As String
    Protected DocRAddr As String
    Protected DocIsCustom As Boolean
    ''' <summary>
    ''' Compared with EndsWith("word") and EndsWith("excel"); any other value takes the XSLT path.
    ''' </summary>
    Protected DocExtend As String

    ''' <summary>The kind of the template ("word", "excel", ...), as the Document row gives it.</summary>
    Public Function GetDocumentExtend() As String
        Return DocExtend
    End Function

    ''' <summary>
    ''' Set only for Word and Excel kinds, and PrepareParameters uses Nothing here to tell that it
    ''' is serving an XSLT document.
    ''' </summary>
    Protected Friend UserDocument As GARTARODocument = Nothing
    ''' <summary>
    ''' Remains Guid.Empty for Word and Excel kinds and when the manager has no header row;
    ''' PrepareHeader, ClearHeader and CreateParamXml all test it.
    ''' </summary>
    Protected HeaderDocumentID As Guid = Guid.Empty
    Protected HeaderFileName As String

    ''' <summary>
    ''' Reads and writes DocumentFileName itself, which for XSLT documents holds a folder path that
    ''' the constructor creates.
    ''' </summary>
    Public Property SupportFolderName() As String
        Get
            Return DocumentFileName
        End Get
        Set(ByVal value As String)
            DocumentFileName = value
        End Set
    End Property

    ''' <summary>
    ''' Key for the item list, debt, item group and assembly caches, and for the action status count
    ''' in CalculateDocumentSteps.
    ''' </summary>
    Protected Friend ManProcID As Guid = Guid.Empty
    Public ManagerID As Guid = Guid.Empty
    Protected Friend ProcedureID As Guid = Guid.Empty
    Public ActionID As Guid = Guid.Empty
    Protected Friend DeptorID As Guid = Guid.Empty
    Protected AuthorID As Guid = Guid.Empty
    Protected FolderName As String
    Protected DocumentFileName As String

    Protected ImageList As New ArrayList
    Protected _isForTestNumbering As Boolean

    '' c 3.4 не удачно разнесённые в свойства методы.
Protected Overridable ReadOnly Property IsNewDocumentStyle() As Boolean
Get
' Documents whose numeric id is in this list get their parameter nodes from
' XmlUtils.NewParamNodeXML, all others from XmlUtils.NewParamNode; subclasses can override the
' choice.
Select Case Util.ConvertGuidToLong(DocumentID)
	Case 50, 107, 76, 109, 54, 108, 208, 429, 430, 433, 434
		Return True
	Case Else
		Return False
End Select
End Get
End Property

' Признак может использоваться не только как протокол сьёмки, но и как сведения
' для заполнения иного документа на основе этих сведений.
Protected ReadOnly Property IsAssemblyProtocol() As Boolean
Get
' True for the numeric document ids listed; the result depends only on DocumentID.
Select Case Util.ConvertGuidToLong(DocumentID)
	Case 47, 51, 82, 219, 220, 353, 162, 414
		Return True
	Case Else
		Return False
End Select
End Get
End Property

    Private _procedureCache As ProcedureDS = Nothing
    ''' <summary>
    ''' The first access loads and stores the data set and later accesses reuse it; the same pattern
    ''' holds for every cache below, and a Nothing result from the loader makes the next access
    ''' query again.
    ''' </summary>
    Protected ReadOnly Property ProcedureCache() As ProcedureDS
        Get
            If _procedureCache Is Nothing Then
                _procedureCache = ProcedureBO.GetById(ProcedureID, Nothing)
            End If
            Return _procedureCache
        End Get
    End Property

    Private _deptorCache As DeptorDS = Nothing
    Protected Friend ReadOnly Property DeptorCache() As DeptorDS
        Get
            If _deptorCache Is Nothing Then
                _deptorCache = DeptorBO.GetById(DeptorID, Nothing)
            End If
            Return _deptorCache
        End Get
    End Property

    Private _managerCache As ManagerDS = Nothing
    ''' <summary>
    ''' Keyed by ManagerID, a public field; assigning it after this cache or HeaderCache has been
    ''' filled does not reload them.
    ''' </summary>
    Protected ReadOnly Property ManagerCache() As ManagerDS
        Get
            If _managerCache Is Nothing Then
                _managerCache = ManagerBO.GetById(ManagerID, Nothing)
            End If
            Return _managerCache
        End Get
    End Property

    Private _managerProcedureCache As ManagerProcedureDS = Nothing
    Protected ReadOnly Property ManagerProcedureCache() As ManagerProcedureDS
        Get
            If _managerProcedureCache Is Nothing Then
                ' Keyed by manager, procedure and debtor together; GetVerifyAssemblyDate reads its
                ' first row.
                _managerProcedureCache = ManagerProcedureBO.GetById(ManagerID, ProcedureID, DeptorID, Nothing)
            End If
            Return _managerProcedureCache
        End Get
    End Property

Private _itemListCache As ItemListDS = Nothing
Protected ReadOnly Property ItemListCache() As ItemListDS
Get
If _itemListCache Is Nothing Then
	_itemListCache = ItemListBO.GetList(ManProcID)
End If
Return _itemListCache
End Get
End Property

Private _deptorsDebtCache As DeptorsDebtDS = Nothing
    Protected ReadOnly Property DeptorsDebtCache() As DeptorsDebtDS
        Get
            If _deptorsDebtCache Is Nothing Then
                _deptorsDebtCache = DeptorDebtsBO.GetDeptors(ManProcID)
            End If
            Return _deptorsDebtCache
        End Get
    End Property

    Private _itemGroupCache As ItemGroupDS = Nothing
    Protected ReadOnly Property ItemGroupCache() As ItemGroupDS
        Get
            If _itemGroupCache Is Nothing Then
                _itemGroupCache = ItemGroupBO.GetList(ManProcID)
            End If
            Return _itemGroupCache
        End Get
    End Property

Private _assemblyCache As AssemblyDS = Nothing
Protected ReadOnly Property AssemblyCache() As AssemblyDS
Get
If _assemblyCache Is Nothing Then
                _assemblyCache = GALRIRIX.GARTARO.Data.BO.AssemblyBO.GetDone(ManProcID)
End If
Return _assemblyCache
End Get
End Property

Private _currentAssemblyCache As AssemblyDS.AssemblyRow = Nothing
''' <summary>
''' GetVerifyAssembly returns Nothing when no assembly date is set, and then every access runs the
''' query again.
''' </summary>
Protected ReadOnly Property CurrentAssemblyCache() As AssemblyDS.AssemblyRow
Get
If _currentAssemblyCache Is Nothing Then
                _currentAssemblyCache = GetVerifyAssembly()
            End If
            Return _currentAssemblyCache
        End Get
    End Property

    Private _headerCache As HeaderDS
    Protected ReadOnly Property HeaderCache() As HeaderDS
        Get
            If _headerCache Is Nothing Then
                ' The constructor reads this for XSLT documents to find the header template, so
                ' ManagerID must already be set at that point.
                _headerCache = HeaderBO.GetByID(ManagerID)
            End If
            Return _headerCache
        End Get
    End Property



#Region "Reused property"
    Protected ReadOnly Property ProcedureName() As String
        Get
            ' This and the next four properties read only the first procedure row and return an
            ' empty string when the procedure was not found.
            If ProcedureCache.Procedure.Count > 0 Then
                Return ProcedureCache.Procedure(0).name
            Else
                Return String.Empty
            End If
        End Get
    End Property

Protected ReadOnly Property ProcedureShortname() As String
Get
If ProcedureCache.Procedure.Count > 0 Then
	Return ProcedureCache.Procedure(0).shortname
Else
	Return String.Empty
End If
End Get
End Property

Protected ReadOnly Property ProcedureNamePadezh() As String
        Get
            If ProcedureCache.Procedure.Count > 0 Then
                Return ProcedureCache.Procedure(0).padezh_name
            Else
                Return String.Empty
            End If
        End Get
    End Property

Protected ReadOnly Property ProcedureManagerTitlePadezh() As String
Get
If ProcedureCache.Procedure.Count > 0 Then
	Return ProcedureCache.Procedure(0).padezh_managertitle
Else
	Return String.Empty
End If
End Get
End Property

Protected ReadOnly Property ProcedureManagerTitle() As String
Get
If ProcedureCache.Procedure.Count > 0 Then
	Return ProcedureCache.Procedure(0).managertitle
Else
	Return String.Empty
End If
End Get
End Property

#End Region

    #End Region

    ''' <summary>
    ''' The IDs are stored first because the Document lookup and HeaderCache read them. The
    ''' constructor throws when the Document row, the template, the Word or Excel blank, or the
    ''' header template file is missing.
    ''' </summary>
    Public Sub New(ByVal ADocumentID As Guid, ByVal AManProcID As Guid, ByVal AManagerID As Guid, ByVal ADeptorID As Guid, ByVal AProcedureID As Guid, Optional ByVal isForTestNumbering As Boolean = False)
        ManProcID = AManProcID
        DocumentID = ADocumentID
        ManagerID = AManagerID
        DeptorID = ADeptorID
        ProcedureID = AProcedureID
        _isForTestNumbering = isForTestNumbering

        ' Информация о документа и его шаблоне
        Dim docinfo As DocumentDS = DocumentBO.GetById(DocumentID)
        If docinfo.Document.Count > 0 Then
            With docinfo.Document(0)
                DocType = .type
                DocName = .name
                DocIsCustom = .custom
                DocExtend = .extend
                ' Or evaluates both tests; either suffix selects the Word/Excel template folders,
                ' chosen by the custom flag, and every other kind is taken from the XSLT root.
                If DocExtend.EndsWith("word") Or DocExtend.EndsWith("excel") Then
                    If DocIsCustom Then
                        DocTemplate = Path.Combine(Config.TheInstance.TplCustomDir, .template)
                    Else
                        DocTemplate = Path.Combine(Settings.Instance.UserTemplateExampleFolder, .template)
                    End If
                Else
                    DocTemplate = Path.Combine(Settings.Instance.AXsltTemplateRoot, .template)
                End If
                DocCopyFile = .copy_file
                DocAddReports = .add_reports
                DocMailType = .mail_type
                ' A null recipient name or address leaves the field Nothing.
                If Not .Isr_nameNull Then DocRName = .r_name
                If Not .Isr_addrNull Then DocRAddr = .r_addr

            End With
            ' The user is warned with the resolved path before the exception goes up, so a wrong
            ' template folder setting shows up at once.
            If Not System.IO.File.Exists(DocTemplate) Then
                GALRIRIX.GARTARO.Common.Alert.Warning(Nothing, "Не удалось найти шаблон документа: " & DocTemplate & _
                    Environment.NewLine & "Проверьте правильность настроек пути каталога шаблонов документов.")
                Throw New FileNotFoundGenerationException("Не удалось найти шаблон документа: " & DocTemplate)
            End If

            ' Word and Excel kinds go no further than the GARTARODocument and its blank; folders
            ' and header templates are only set up for XSLT kinds.
            If DocExtend.EndsWith("word") Or DocExtend.EndsWith("excel") Then
                Try
                    If DocExtend.EndsWith("word") Then
                        UserDocument = New GARTARODocument(docinfo.Document(0), Me, "WORD_DOC")
                    Else
                        UserDocument = New GARTARODocument(docinfo.Document(0), Me, "EXCEL_XLS")
                    End If
                Catch ex As ApplicationException
                    m_log.Error(ex)
                    GALRIRIX.GARTARO.Common.Alert.Warning(Nothing, ex.Message)
                    Throw
                End Try

                If Not System.IO.File.Exists(UserDocument.Blank) Then
                    Throw New Exception("Не удалось найти шаблон бланка документа: " & UserDocument.Blank)
                End If

            Else
                ' This temp name is used as a directory: it is created below and later receives
                ' the logo and is passed to CreateXmlHeader as the support folder.
                DocumentFileName = GeneratorUtil.GenerateTmpFileName(DocName, True, GeneratorUtil.FileExtension.HTML)

                ' Test numbering swaps in a fixed TempFolder\DocumentTest folder, so every test
                ' run writes to the same place.
                If isForTestNumbering Then
                    DocumentFileName = Path.Combine(Settings.Instance.TempFolder, "DocumentTest")
                End If

                If Not Directory.Exists(DocumentFileName) Then Directory.CreateDirectory(DocumentFileName)

                ' The header template comes from the Document row named by the first header row;
                ' HeaderFileName is set only when that row is found.
                If HeaderCache.Header.Count > 0 Then
                    HeaderDocumentID = HeaderCache.Header(0).document_id

                    docinfo = DocumentBO.GetById(HeaderDocumentID)
                    If docinfo.Document.Count > 0 Then
                        HeaderFileName = Path.Combine(Settings.Instance.AXsltTemplateRoot, docinfo.Document(0).template)
                        If Not System.IO.File.Exists(HeaderFileName) Then
                            Throw New Exception("Не удалось найти шаблон заголовка: " & HeaderFileName)
                        End If
                    End If
                Else
                    HeaderDocumentID = Guid.Empty
                    HeaderFileName = String.Empty
                End If
            End If
        Else
            Throw New Exception("Определение документа не найдено")
        End If

    End Sub


    ' Сгенерировать файл word сущности на сервере
    Public Function OutputWordDocument() As String
        ' Nothing is passed for the ByRef XML argument, so the parameter XML built along the way
        ' is discarded and only the document bytes are saved.
        Return GeneratorUtil.SaveDataDocumentToFolder(ManagerID, DocumentID, DocumentFileName, OutputBuffer(Nothing), False, True)
    End Function

    ''' <summary>
    ''' After the call, xml_param holds the InnerXml of the parameter document that fed the
    ''' transform.
    ''' </summary>
    Public Function OutputBuffer(ByRef xml_param As String) As Byte()
        Dim output As IO.Stream = CreateWordBuffer(Nothing, xml_param)
        ' ToArray returns only the bytes up to the stream's Length, without unused capacity.
        ' The cast holds because Transform creates a MemoryStream when it is given Nothing.
        Return CType(output, IO.MemoryStream).ToArray()

    End Function

    ' Подготовить заголовок для документа
    Public Function PrepareHeader() As String
        ' With no header document the result is an empty string, which ClearHeader accepts because
        ' it checks the same condition.
        Dim tmp_header_name As String = String.Empty

        If HeaderDocumentID <> Guid.Empty Then
            tmp_header_name = Path.Combine(Settings.Instance.TempFolder, "tmp_header.xslt")

            ' File.Copy with overwrite fails on a read-only destination, so any earlier copy, such
            ' as one left by a failed run, is made writable first.
            If File.Exists(tmp_header_name) Then
                ' Почему-то считывал заголовок из старого документа, а не формировал заново
                File.SetAttributes(tmp_header_name, FileAttributes.Normal)
            End If
            ' Перезаписать файл в темп
            File.Copy(HeaderFileName, tmp_header_name, True)
            ' The copy keeps the source attributes; clearing them again lets ClearHeader's
            ' File.Delete remove a copy of a read-only template.
            File.SetAttributes(tmp_header_name, FileAttributes.Normal)

        End If

        Return tmp_header_name
    End Function
    ' Очистка временного заголовка
    Public Sub ClearHeader(ByVal tmp_header_name As String)
        ' Deletes only when PrepareHeader made a copy; CreateWordBuffer does not reach this when
        ' the transform throws, and the next PrepareHeader overwrites the leftover.
        If HeaderDocumentID <> Guid.Empty Then
            File.Delete(tmp_header_name)
        End If
    End Sub

    ' Трансформация шаблоном
    Public Function Transform(ByVal output As IO.Stream, ByVal xmldom As XmlDocument) As IO.Stream

' The template is compiled on each call; the resolver handles the URIs the stylesheet refers to,
' and passing Nothing as settings keeps the default XsltSettings.
Dim xslt As New XslCompiledTransform()

xslt.Load(DocTemplate, Nothing, New BO.UserXmlResolver())
' OutputBuffer casts the result to MemoryStream, which holds because CreateWordBuffer passes
' Nothing and gets this stream back.
If output Is Nothing Then output = New MemoryStream
' Text goes out in the system's default ANSI code page, not UTF-8.
Dim writer As XmlTextWriter = New XmlTextWriter(New StreamWriter(output, Encoding.Default))

writer.Formatting = Formatting.Indented

' No argument list is passed, so the stylesheet sees only what CreateParamXml put into xmldom.
xslt.Transform(xmldom, Nothing, writer)

Return output
End Function

#Region "Assemblyct Utils"

''' <summary>
''' The row is read by ManProcID instead of from ManagerProcedureCache, and index 0 needs at least
''' one row. With an assembly date set, the first assembly row for the procedure is returned, or
''' Nothing when there is none.
''' </summary>
Private Function GetVerifyAssembly() As AssemblyDS.AssemblyRow
Dim ProtocolRow As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(ManProcID, Nothing)
' Оновление задним числом. Если отмечена актуальность, то найти именно ту актуальную, 
' иначе - более новую, если она есть.
If Not ProtocolRow.ManagerProcedure(0).Isassembly_dateNull Then
Dim Assemblies As AssemblyDS = AssemblyBO.GetAssembliesByManProcID(ManProcID)
'  Снимки уже выбраны, найдём старший потомок. Они выбраны именно в протокол.
Return Assemblies.Assembly.FirstOrDefault
Else
Return Nothing
End If
End Function

''' <summary>
''' Assembly returns assembly_date and Builder returns assembly_builder_date; a null date, or any
''' other type, gives Date.MinValue. For example, Builder with a null builder date returns
''' Date.MinValue.
''' </summary>
Private Function GetVerifyAssemblyDate(ByVal type As GALRIRIX.GARTARO.Data.BO.AssemblyType) As Date
If type = GALRIRIX.GARTARO.Data.BO.AssemblyType.Assembly AndAlso Not ManagerProcedureCache.ManagerProcedure(0).Isassembly_dateNull Then
Return ManagerProcedureCache.ManagerProcedure(0).assembly_date
ElseIf type = GALRIRIX.GARTARO.Data.BO.AssemblyType.Builder AndAlso Not ManagerProcedureCache.ManagerProcedure(0).Isassembly_builder_dateNull Then
Return ManagerProcedureCache.ManagerProcedure(0).assembly_builder_date
Else
Return Date.MinValue
End If
End Function

    #End Region

    Private Function CreateWordBuffer(ByVal output As IO.Stream, ByRef xmlParam As String) As IO.Stream
        ' The step total is computed before any work so that listeners can size their progress
        ' display.
        RaiseEvent DocumentGeneratorInit(Me, New DocumentGeneratorInitEventArgs(CalculateDocumentSteps))
        Try
            Dim xmldom As XmlDocument = CreateParamXml()
            ' In skeleton mode the parameter XML is also written to a temp file named after the
            ' document with ".xml" appended, in the default encoding.
            If Config.TheInstance.SkeletonMode Then
                Dim paramXmlFileName As String = GeneratorUtil.GenerateTmpFileName(Me.DocName, True, GeneratorUtil.FileExtension.HTML) & ".xml"
                Using FStream As IO.StreamWriter = New IO.StreamWriter(paramXmlFileName, False, System.Text.Encoding.Default)
                    xmldom.Save(FStream)
                End Using
            End If
            Dim logoImages As New ArrayList
            ' The logo goes into DocumentFileName, the folder the constructor created.
            GeneratorUtil.WriteLogo(ManagerID, DocumentFileName, logoImages)

            GenerateImages()
            RaiseStepEvent()

            '' Подготовка заголовка
            Dim tmp_header_name As String = PrepareHeader()

            RaiseStepEvent()

            output = Transform(output, xmldom)
            RaiseStepEvent()

            ' Очистка заголовка
            ClearHeader(tmp_header_name)


            ' The parameter XML goes back to the caller through the ByRef argument before the hook
            ' runs.
            xmlParam = xmldom.InnerXml
            ' The hook runs only on success, whereas the finish event below always fires.
            OnGenerationFinished()

        Finally
            RaiseEvent DocumentGeneratorFinish(Me, EventArgs.Empty)
        End Try
Return output
End Function

''' <summary>
''' Runs the same finishing hook and event as the end of CreateWordBuffer, for generation that takes
''' another route.
''' </summary>
Protected Sub FinGeneration()
        OnGenerationFinished()
        RaiseEvent DocumentGeneratorFinish(Me, EventArgs.Empty)
    End Sub

    Protected Overridable Sub OnGenerationFinished()

    End Sub

    ''' <summary>
    ''' Adds the parameter counts of the document and of the header document (Guid.Empty when there
    ''' is none) to the procedure's action status count. The three stage events in CreateWordBuffer
    ''' are not part of this total.
    ''' </summary>
    Private Function CalculateDocumentSteps() As Integer
        ' Шаги формирования заголовка документа
        Dim result As Integer = ParamBO.GetCountById(DocumentID)
        result += ParamBO.GetCountById(HeaderDocumentID)

        result += ActionStatusBO.GetCountByProcedure(ManProcID)

        Return result
    End Function

    Protected Sub RaiseStepEvent()
        RaiseEvent DocumentGeneratorStep(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Order: base XML with links and support folder, header flag, template number, one node per
    ''' Params row, then the subclass hook.
    ''' </summary>
    Public Overridable Function CreateParamXml() As XmlDocument
        Dim xmldom As XmlDocument = CreateXmlHeader()
        Dim nodeParameters As XmlNode = GeneratorUtil.GetXmlHeaderRoot(xmldom)

        ' The "header" node is added only when a header template exists, and its value is "yes".
        If HeaderDocumentID <> Guid.Empty Then
            XmlUtils.AppendTextNode(xmldom, nodeParameters, "header", "yes", False)
        End If

        Dim delegateCreateParamNode As CreateParamNode
        If IsNewDocumentStyle Then
            delegateCreateParamNode = AddressOf XmlUtils.NewParamNodeXML
        Else
            delegateCreateParamNode = AddressOf XmlUtils.NewParamNode
        End If

        ' The numeric form of DocumentID, the same number IsNewDocumentStyle tests.
        XmlUtils.AppendTextNode(xmldom, nodeParameters, "document_template_number", Util.ConvertGuidToLong(DocumentID).ToString, True)
        ' Filled lazily, so parameters set up before this call are not rebuilt.
        If Params Is Nothing Then
            PrepareParameters(DocumentID)
        End If
        Dim row As InternalDS.PropsRow
        For Each row In Params
            nodeParameters.AppendChild(delegateCreateParamNode(xmldom, row))
            RaiseStepEvent()
        Next

        ' Subclass hook for nodes that come after the parameter list.
        CreateParamXmlParameters(xmldom, nodeParameters)

        Return xmldom
    End Function

    Private Function CreateXmlHeader() As XmlDocument
        ' GeneratorUtil supplies the document with its "parameters" root, which is looked up by
        ' name below.
        Dim xmldom As XmlDocument = GeneratorUtil.CreateXmlHeader(SupportFolderName, DocumentID)

        Dim nodeparameters As XmlElement = xmldom("parameters")

        ' Both link tags are string literals that point into the support folder at filelist.xml
        ' and editdata.mso.
        XmlUtils.AppendTextNode(xmldom, nodeparameters, "path_file_list", "<link rel=""File-List"" href=""" & SupportFolderName & "\filelist.xml"">", False)
        XmlUtils.AppendTextNode(xmldom, nodeparameters, "path_edit_time_data", "<link rel=""Edit-Time-Data"" href=""" & SupportFolderName & "\editdata.mso"">", False)

        XmlUtils.AppendTextNode(xmldom, nodeparameters, "support_folder", SupportFolderName, False)

        Return xmldom
    End Function

    Protected Overridable Sub CreateParamXmlParameters(ByVal xmldom As XmlDocument, ByVal nodeParameters As XmlElement)
    End Sub

''' <summary>
''' The argument hides the DocumentID field. XSLT documents take their rows from the document, plus
''' the header's rows and a logo row, while Word and Excel documents take theirs from the
''' UserDocument query; reportdate is added at the end when it is missing.
''' </summary>
Public Sub PrepareParameters(ByVal DocumentID As Guid)

Dim ds As ParamsDS = Nothing
If UserDocument Is Nothing Then
            ds = ParamBO.GetById(DocumentID)
            ' Строки параметров до 3.5
            If IncludeHeaderParams Then
                Dim headerData As HeaderDS = HeaderBO.GetByID(ManagerID)
                If headerData.Header.Count > 0 Then
                    Dim headerparams As ParamsDS = ParamBO.GetById(headerData.Header(0).document_id)
                    For Each row As ParamsDS.ParamsRow In headerparams.Tables(0).Rows
                        ' Rows are matched by param_id: with document rows A, B and header rows B,
                        ' C, only C is added and B keeps the document's version.
                        Dim res As Boolean = (ds.Tables(0).Select(String.Format("param_id='{0}'", row.param_id)).Length = 0)
                        ' Добавляем только если заголовка нет в списке
                        If res Then


                            Dim nrow As ParamsDS.ParamsRow = ds.Params.NewParamsRow

                            ' The header row is copied field by field, with document_id set to
                            ' this document; the parent ids are copied only when they are not
                            ' null.
                            DBCommon.SetDbValue(nrow, "param_id", Util.FormatGuid(row.param_id), DBCommon.DBTypeEnum.guid)
                            DBCommon.SetDbValue(nrow, "document_id", Util.FormatGuid(DocumentID), DBCommon.DBTypeEnum.guid)
                            DBCommon.SetDbValue(nrow, "name", row.name, DBCommon.DBTypeEnum.string)
                            DBCommon.SetDbValue(nrow, "type", row.type, DBCommon.DBTypeEnum.long)
                            DBCommon.SetDbValue(nrow, "datasource", row.datasource, DBCommon.DBTypeEnum.string)
                            DBCommon.SetDbValue(nrow, "dataname", row.dataname, DBCommon.DBTypeEnum.string)
                            DBCommon.SetDbValue(nrow, "visible", row.visible, DBCommon.DBTypeEnum.boolean)
                            If Not row.Isparent_idNull Then SetDbValue(nrow, "parent_id", Util.FormatGuid(row.parent_id), DBCommon.DBTypeEnum.guid)
                            If Not row.Isparent_action_idNull Then SetDbValue(nrow, "parent_action_id", Util.FormatGuid(row.parent_action_id), DBCommon.DBTypeEnum.guid)
                            ds.Params.AddParamsRow(nrow)
                            RaiseStepEvent()
                        End If
                    Next
                End If
            End If
            ' The "newlogo" row is added only when neither the document nor the header supplied
            ' one.
            If ds.Params.Select("dataname='newlogo'").Length = 0 Then
	ds.Params.AddParamsRow(DocumentID, "Логотип", 7, "preconstructed", "newlogo", Util.ConvertLongToGuid(409), Guid.Empty, Guid.Empty, False)
            End If
        Else
            Dim QParamIds As String = UserDocument.ParamIdentitiesQuery
            ' An empty query leaves ds as Nothing, and then the reportdate row is the only one
            ' this method adds.
            If QParamIds <> String.Empty Then
                ds = ParamBO.GetBySetQuery(DocumentID, QParamIds)
                GARTARODocument.AddPrefixToDataName(ds)
            End If
        End If

' A table that already exists is reused and not replaced.
If Params Is Nothing Then
Params = New InternalDS().Props
End If
If ds IsNot Nothing Then
For Each row As ParamsDS.ParamsRow In ds.Params
	' The datasource is compared in upper case, and any value other than the three named ones goes
	' to PrepareTableParameter.
	Select Case row.datasource.ToUpper
		Case "PRECONSTRUCTED"
                     PreparePreconstructedParameter(DocumentID, Params, row)

                 Case "SYSTEM" 'Системный параметр должен в конкретном документе обрабатываться
                     PrepareSystemParameter(DocumentID, Params, row)

		Case "CUSTOM" 'Пользовательский параметр должен в конкретном документе обрабатываться
                     PrepareGenericParameter(DocumentID, Params, row)
                 Case Else
                     PrepareTableParameter(DocumentID, Params, row)
             End Select
Next
End If

        ' Added only when no earlier step produced "reportdate"; it holds today's date without the
        ' time, in long format.
        If Params.Select("dataname='reportdate'").Length = 0 Then
            Params.AddPropsRow(DocumentID, "preconstructed", "reportdate", "Дата создания документа", 7, Util.GetDate(TimeProvider.Now.Date, Util.DateFormat.LongDate), Util.ConvertLongToGuid(161), True, True)
        End If
    End Sub

'Обработка системного параметра
Private Sub PrepareSystemParameter(ByVal ADocumentID As Guid, ByVal PreparedParameters As InternalDS.PropsDataTable, ByVal row As ParamsDS.ParamsRow)
' DATETIME.NOW gives the current date in long format and DATETIME.NOW.YEAR gives the four-digit
' year; every other name goes to PrepareSystemParameterEx.
Select Case row.dataname.ToUpper
Case "DATETIME.NOW"
	PreparedParameters.AddPropsRow(ADocumentID, row.datasource, row.dataname, row.name, row.type, Util.GetDate(TimeProvider.Now, Util.DateFormat.LongDate), row.param_id, True, row.visible)
Case "DATETIME.NOW.YEAR"
	PreparedParameters.AddPropsRow(ADocumentID, row.datasource, row.dataname, row.name, row.type, TimeProvider.Now.ToString("yyyy"), row.param_id, True, row.visible)
Case Else
	PrepareSystemParameterEx(ADocumentID, PreparedParameters, row)
End Select
' One step event per system parameter, whichever branch handled it.
RaiseStepEvent()
End Sub

End Class

#End Region
