' Backs an HTML page of court documents hosted in a WebBrowser form: the page's script calls the
' public methods, and each one answers with a JSON string built by JavaScriptSerializer. The form
' holds one current bankruptcy procedure, its id plus its ManagerProcedure row, loaded in the
' constructor and replaceable through GetProcedureInfo. The document, claim, folder and site calls
' then work on that procedure. Most methods catch exceptions and answer with result false and the
' exception message instead of throwing. Stored file paths may be absolute or relative to the file
' storage root, so the open and show methods resolve relative ones through AddFMRootToRelativePath
' before touching the disk.
Imports System.Web.Script.Serialization
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GARTARO.Domain
Imports GALRIRIX.GARTARO.WebForms
Imports GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.CourtDocuments
Imports GALRIRIX.GARTARO.WebForms.Helpers
Imports GALRIRIX.GARTARO.Interop
Imports GALRIRIX.GARTARO.Analytics
Imports System.Runtime.InteropServices
Imports System.IO

Namespace CreditorClaims
<ComVisible(True)>
Partial Public Class CourtDocumentsForm : Inherits WebBrowserFormBase
    Implements IExternalCourtDocuments

#Region "Fields"

    Private Shared _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(CourtDocumentsForm))
    ''' <summary>
    ''' Current procedure id; GetProcedureInfo can replace it, so it may differ from the id given to
    ''' the constructor.
    ''' </summary>
    Private _managerProcId As Guid
    Private ReadOnly _manProcDocsId As Guid
    ''' <summary>
    ''' Row of the current procedure: its manager, deptor and procedure ids locate the storage
    ''' folder, and verdict_def_id feeds the page info and the site link.
    ''' </summary>
    Private _managerProcedureRow As ManagerProcedureDS.ManagerProcedureRow

#End Region

#Region "Constuctors"

    ''' <summary>
    ''' Документы по лицам
    ''' </summary>
    ''' <param name="manProcId">Идентификатор процедуры банкротства</param>
    ''' <param name="manProcDocsId">Идентификатор открытого в форме лица</param>
    Public Sub New(ByVal manProcId As Guid, ByVal manProcDocsId As Guid)
        InitializeComponent()
        _manProcDocsId = manProcDocsId
        _managerProcId = manProcId
        ' Takes the first row of the lookup, so the procedure must exist or the indexing throws
        ' and the form is never built.
        _managerProcedureRow = ManagerProcedureBO.GetByManProcId(_managerProcId).ManagerProcedure(0)
        ' Page navigation and the size limits run later, in OnFormLoad, once the form raises Load.
        AddHandler Load, AddressOf OnFormLoad
        GoogleAnalytics.Instance.SendScreen(Text)
    End Sub

#End Region

    Public Overrides Function GetFormName() As String
        Return "courtDocs"
    End Function

    Public Overrides Sub CloseForm()
        MyBase.Close()
    End Sub

    Public Sub OnFormLoad(sender As Object, e As EventArgs)
        WebBrowser.Navigate(PathHelper.CourtDocsHtmlPath)
        SetContextMenuItemForInputElement()
        ' Enforces a minimum size of 830 by 330 pixels, e.g. a form 700 wide grows to 830, while a
        ' wider or taller form is left as it is.
        If Me.Width < 830 Then
            Me.Width = 830
        End If
        If Me.Height < 330 Then
            Me.Height = 330
        End If
        SendScreenToGoogleAnalitycs(Text)
    End Sub

#Region "JavaScript functions"

#Region "Инициализация"
    ''' <summary>
    ''' Возвращает данные необходимые для отображение страницы, когда страница формируется
    ''' </summary>
    ''' <param name="procedureId">Идентификатор процедуры</param>
    Public Function GetProcedureInfo(procedureId As String) As String
        ' A null or empty id keeps the procedure from the constructor; otherwise both the id and
        ' its row are switched, which changes what every later call reads and writes. A malformed
        ' id makes New Guid throw out of this method.
        If Not String.IsNullOrEmpty(procedureId) Then
            _managerProcId = New Guid(procedureId)
            _managerProcedureRow = ManagerProcedureBO.GetByManProcId(_managerProcId).ManagerProcedure(0)
        End If
        Dim jsonserializer = New JavaScriptSerializer
        ' The anonymous type's keys become the JSON names manProcId, verdictDefId and
        ' contactFullName; the name comes from the first contact row for the procedure's
        ' contact_id.
        Return jsonserializer.Serialize(
            New With {
            Key .manProcId = _managerProcId,
            Key .verdictDefId = _managerProcedureRow.verdict_def_id,
            Key .contactFullName = ContactBO.GetById(_managerProcedureRow.contact_id, Nothing).Contact(0).ContactFullName})
    End Function


#End Region

#Region "Court docs functions"

    Public Function GetCourtDocList() As String Implements IExternalCourtDocuments.GetCourtDocList
        Dim courtDocs = CourtDocumentsBO.GetCourtDocList(_managerProcId, False)

        ' JavaScriptSerializer writes a DateTime as UTC milliseconds and shifts non-UTC values by
        ' the local offset, so relabelling each date as UTC first keeps the stored clock time
        ' unchanged in the JSON.
        For Each x In courtDocs
            x.PublishDate = ConvertToUTC(x.PublishDate)
        Next

        Dim jsonserializer = New JavaScriptSerializer
        Return jsonserializer.Serialize(courtDocs)
    End Function

    Public Function GetCourtCreditorClaims() As String Implements IExternalCourtDocuments.GetCourtCreditorClaims
        Dim claims = CaseBookCreditorClaimBO.GetClaimsByManProcId(_managerProcId)
        Dim jsonserializer = New JavaScriptSerializer
        Return jsonserializer.Serialize(claims)
    End Function

    ''' <summary>
    ''' There is no Try here, so a docId that is not a GUID throws to the caller instead of
    ''' returning error JSON.
    ''' </summary>
    Public Function GetCourtDocById(ByVal docId As String) As String Implements IExternalCourtDocuments.GetCourtDocById
        Dim crtDocInfo As CourtDocInfo = CourtDocumentsBO.GetCourtDocumentsInfoById(New Guid(docId))
        Dim jsonserializer = New JavaScriptSerializer
        Return jsonserializer.Serialize(crtDocInfo)
    End Function

    Public Function CreateCourtDoc(docJson As String, fileChanged As Boolean) As String Implements IExternalCourtDocuments.CreateCourtDoc

        Dim jsonserializer = New JavaScriptSerializer
        Dim crtDocInfo As New CourtDocInfo
        Dim errorText As String = String.Empty
        Try
            crtDocInfo = jsonserializer.Deserialize(Of CourtDocInfo)(docJson)
            ' The file is copied into the procedure's 'Определения суда' subfolder only when the
            ' page reports a newly chosen file; otherwise the incoming FilePath is stored as sent.
            If (fileChanged) Then
                Dim dFolder As String = Path.Combine(FileStorageBO.GetProcedureFolderPath(_managerProcedureRow.manager_id, _managerProcedureRow.deptor_id, _managerProcedureRow.procedure_id, Nothing), "Определения суда")
                If Not Directory.Exists(dFolder) Then
                    Directory.CreateDirectory(dFolder)
                End If
                Dim newFilePath As String = Path.Combine(dFolder, Path.GetFileName(crtDocInfo.FilePath))
                ' Compares full paths ignoring case, so a file already sitting in the target
                ' folder is not copied onto itself.
                If Not String.Equals(Path.GetFullPath(crtDocInfo.FilePath), Path.GetFullPath(newFilePath), StringComparison.OrdinalIgnoreCase) Then
                    FileCopy(crtDocInfo.FilePath, newFilePath)
                End If
                ' Stores the path with the AFMRoot text removed, e.g. root X:\Root and
                ' X:\Root\P1\Определения суда\a.pdf give \P1\Определения суда\a.pdf, which is the
                ' same form CheckDocumentExist rebuilds.
                crtDocInfo.FilePath = newFilePath.Replace(Settings.Instance.AFMRoot, "")
            End If
            ' Create returns the new record's id, and that id goes back to the page together with
            ' the final FilePath.
            crtDocInfo.Id = CourtDocumentsBO.Create(crtDocInfo)
        Catch ex As Exception
            errorText = ex.Message
        End Try
        Dim result As String
        If String.IsNullOrEmpty(errorText) Then
            result = jsonserializer.Serialize(New With {Key .id = crtDocInfo.Id, Key .result = True, Key .FilePath = crtDocInfo.FilePath})
        Else
            ' Even on failure FilePath is returned, holding whatever value it had reached before
            ' the exception, possibly the path sent by the page.
            result = jsonserializer.Serialize(New With {Key .result = False, Key .error = errorText, Key .FilePath = crtDocInfo.FilePath})
        End If
        Return result
    End Function


    ''' <summary>
    ''' Deserializes the whole document from the page's JSON and hands it to UpdateCourtDocById;
    ''' unlike CreateCourtDoc, no file is copied and no path is rewritten.
    ''' </summary>
    Public Function UpdateCourtDoc(docJson As String) As String Implements IExternalCourtDocuments.UpdateCourtDoc

        Dim jsonserializer = New JavaScriptSerializer
        Dim errorText As String = String.Empty
        Dim courtDoc As New CourtDocInfo
        Try
            courtDoc = jsonserializer.Deserialize(Of CourtDocInfo)(docJson)
            CourtDocumentsBO.UpdateCourtDocById(courtDoc)
        Catch ex As Exception
            errorText = ex.Message
        End Try
        Dim result As String
        If String.IsNullOrEmpty(errorText) Then
            result = jsonserializer.Serialize(New With {Key .id = courtDoc.Id, Key .result = True})
        Else
            result = jsonserializer.Serialize(New With {Key .result = False, Key .error = errorText})
        End If
        Return result
    End Function

    Public Function DeleteCourtDoc(docJson As String) As String Implements IExternalCourtDocuments.DeleteCourtDoc

        Dim jsonserializer = New JavaScriptSerializer
        Dim errorText As String = String.Empty
        Dim ans = New Object()
        Try
            ' Deserializing to Object turns a JSON object into a string-keyed dictionary, so the
            ' page must send an object whose id property holds a GUID string.
            ans = jsonserializer.Deserialize(Of Object)(docJson)
            CourtDocumentsBO.DeleteById(New Guid(ans("id").ToString))
        Catch ex As Exception
            errorText = ex.Message
        End Try
        Dim result As String
        If String.IsNullOrEmpty(errorText) Then
            result = jsonserializer.Serialize(New With {Key .id = ans("id"), Key .result = True})
        Else
            ' The failure response carries no id, because ans may not hold one when parsing
            ' failed.
            result = jsonserializer.Serialize(New With {Key .result = False, Key .error = errorText})
        End If
        Return result
    End Function

#End Region

#Region "Работа с файлами"
    ''' <summary>
    ''' Показывает файл в папке.
    ''' </summary>
    Public Function ShowCourtDocInFolder(ByVal docId As String) As String Implements IExternalCourtDocuments.ShowCourtDocInFolder
        Dim serializer = New JavaScriptSerializer
        Dim errorText As String = String.Empty

        Try
            Dim crtDocInfo As CourtDocInfo = CourtDocumentsBO.GetCourtDocumentsInfoById(New Guid(docId))
            Dim toStartPath As String = Nothing
            ' Relative stored paths are joined to the file storage root before the disk is
            ' checked; absolute ones are used as they are.
            If CourtDocumentsBO.IsPathRooted(crtDocInfo.FilePath) Then
                toStartPath = crtDocInfo.FilePath
            Else
                toStartPath = CourtDocumentsBO.AddFMRootToRelativePath(crtDocInfo.FilePath)
            End If
            If IO.Directory.Exists(IO.Path.GetDirectoryName(toStartPath)) AndAlso IO.File.Exists(toStartPath) Then
                ' explorer with /select opens the containing folder with the file highlighted, and
                ' the quotes keep a path with spaces as one argument.
                Process.Start("explorer", "/select, " + """" + toStartPath + """")
            Else
                ' The fixed code 'nofile' gives the page a stable value to test, unlike exception
                ' messages.
                errorText = "nofile"
            End If
        Catch ex As Exception
            errorText = ex.Message
        End Try

        Dim result As String
        If String.IsNullOrEmpty(errorText) Then
            result = serializer.Serialize(New With {Key .result = True})
        Else
            result = serializer.Serialize(New With {Key .result = False, Key .error = errorText})
        End If
        Return result
    End Function


    ''' <summary>
    ''' Открывает PDF документ в стандартном вьювере.
    ''' </summary>
    ''' <param name="path">Путь к файлу</param>
    Public Sub OpenCourtDocPdfByPath(ByVal path As String) Implements IExternalCourtDocuments.OpenCourtDocPdfByPath
        Try
            Dim toStartPath As String = Nothing
            If CourtDocumentsBO.IsPathRooted(path) Then
                toStartPath = path
            Else
                toStartPath = CourtDocumentsBO.AddFMRootToRelativePath(path)
            End If

            If IO.File.Exists(toStartPath) Then
                ' Process.Start given a file path opens it in the program associated with its
                ' extension.
                Process.Start(toStartPath)
            Else
                Alert.Warning(Me, $"Файл по пути '{toStartPath}' не найден, поэтому он не будет открыт.")
            End If
        Catch ex As Exception
            ' Failures are only logged, since this method returns nothing to the page.
            _log.ErrorFormat("Произошла ошибка при открытии документа PDF: {0}", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Открывает PDF документ в стандартном вьювере
    ''' </summary>
    ''' <param name="docId">Идентификатор документа</param>
    Public Function OpenCourtDocPDF(ByVal docId As String) As String Implements IExternalCourtDocuments.OpenCourtDocPDF
        Dim jsonserializer = New JavaScriptSerializer
        Dim errorText As String = String.Empty

        Try
            Dim crtDocInfo As CourtDocInfo = CourtDocumentsBO.GetCourtDocumentsInfoById(New Guid(docId))
            Dim toStartPath As String = Nothing
            If CourtDocumentsBO.IsPathRooted(crtDocInfo.FilePath) Then
                toStartPath = crtDocInfo.FilePath
            Else
                toStartPath = CourtDocumentsBO.AddFMRootToRelativePath(crtDocInfo.FilePath)
            End If

            If IO.File.Exists(toStartPath) Then
                Process.Start(toStartPath)
            Else
                ' A missing file only raises a warning dialog; errorText stays empty, so the page
                ' still receives result true.
                Alert.Warning(Me, $"Файл по пути '{toStartPath}' не найден, поэтому он не будет открыт.")
            End If
        Catch ex As Exception
            errorText = ex.Message
        End Try

        Dim result As String
        If String.IsNullOrEmpty(errorText) Then
            result = jsonserializer.Serialize(New With {Key .result = True})
        Else
            result = jsonserializer.Serialize(New With {Key .result = False, Key .error = errorText})
        End If
        Return result
    End Function


    Public Function GetHtmlFileFromPDF(ByVal docId As String) As String Implements IExternalCourtDocuments.GetHtmlFileFromPDF
        Dim jsonserializer = New JavaScriptSerializer
        Dim docbody As String = Nothing
        ' This lookup sits outside the Try, so a bad docId throws to the caller instead of
        ' producing error JSON.
        Dim crtDocInfo As CourtDocInfo = CourtDocumentsBO.GetCourtDocumentsInfoById(New Guid(docId))
        Try
            Dim toStartPath As String = String.Empty
            If CourtDocumentsBO.IsPathRooted(crtDocInfo.FilePath) Then
                toStartPath = crtDocInfo.FilePath
            ElseIf crtDocInfo.InFileStorage Then
                toStartPath = CourtDocumentsBO.AddFMRootToRelativePath(crtDocInfo.FilePath)
            End If

            If IO.File.Exists(toStartPath) Then
                docbody = GALRIRIX.GARTARO.PDF.Utils.Converter.ConverterPdf.OpenHtmlFile(toStartPath)
            End If
            ' Success needs both an existing file and non-empty converted HTML; a file that
            ' converts to nothing gets the same not-found message.
            If Not String.IsNullOrEmpty(docbody) Then
                Return jsonserializer.Serialize(New With {Key .result = True, Key .filePath = crtDocInfo.FilePath, Key .docbody = docbody, Key .docname = crtDocInfo.Name, Key .doctype = crtDocInfo.Type})
            Else
                Return jsonserializer.Serialize(New With {Key .result = False, Key .error = $"Файл '{toStartPath}' не найден."})
            End If
        Catch ex As Exception
            Return jsonserializer.Serialize(New With {Key .result = False, Key .error = ex.Message})
        End Try

    End Function

    Public Function SelectDocument() As String Implements IExternalCourtDocuments.SelectDocument
        Dim jsonserializer = New JavaScriptSerializer
        Dim result = String.Empty

        ' Using disposes the dialog; cancelling returns result with no path selected, and a chosen
        ' file returns its full name.
        Using dialog = New OpenFileDialog() With {
            .RestoreDirectory = True,
            .Filter = "Pdf files (*.pdf)|*.pdf|Image Files(*.BMP;*.JPG;*.GIF)|*.BMP;*.JPG;*.GIF|Word Documents|*.doc;*.docx|Excel Worksheets|*.xls|All Files (*.*)|*.*",
            .Multiselect = False,
            .InitialDirectory = Settings.Instance.AConnectedFMRoot}


            If dialog.ShowDialog = DialogResult.OK Then
                result = dialog.FileName
            End If
        End Using
        Return jsonserializer.Serialize(New With {Key .result = result})
    End Function

    Public Function CaseOpenSite() As String Implements IExternalCourtDocuments.CaseOpenSite
        Dim jsonserializer = New JavaScriptSerializer
        Dim errorText As String = String.Empty
        Try
            ' Opens the external case page for the current procedure's verdict_def_id, and any
            ' failure becomes the JSON error.
            Arbitr.OpenPageOfActOnArbitr(_managerProcedureRow.verdict_def_id)
        Catch ex As Exception
            errorText = ex.Message
        End Try

        Dim result As String
        If String.IsNullOrEmpty(errorText) Then
            result = jsonserializer.Serialize(New With {Key .result = True})
        Else
            result = jsonserializer.Serialize(New With {Key .result = False, Key .error = errorText})
        End If
        Return result
    End Function

    ''' <summary>
    ''' Same folder that CreateCourtDoc copies files into, so both build matching paths.
    ''' </summary>
    Private Function GetCourtDocsFolderPath() As String
        Return Path.Combine(FileStorageBO.GetProcedureFolderPath(_managerProcedureRow.manager_id, _managerProcedureRow.deptor_id, _managerProcedureRow.procedure_id, Nothing), "Определения суда")
    End Function

    Public Function CheckDocumentExist(docPath As String, isFileStorage As Boolean) As String Implements IExternalCourtDocuments.CheckDocumentExist
        Dim filepath As String = Nothing
        ' For file-storage documents the path is rebuilt exactly as CreateCourtDoc stores it:
        ' target folder, file name, then AFMRoot text removed; any other path is compared as
        ' given.
        If isFileStorage Then
            filepath = GetCourtDocsFolderPath()
            filepath = Path.Combine(filepath, Path.GetFileName(docPath))
            filepath = filepath.Replace(Settings.Instance.AFMRoot, "")
        Else
            filepath = docPath
        End If
        Dim serializer = New JavaScriptSerializer
        ' Round-trips the current procedure's list through GetCourtDocList's JSON and compares
        ' FilePath by exact, case-sensitive equality; the first match returns JSON true, otherwise
        ' false.
        Dim docs = serializer.Deserialize(Of List(Of CourtDocInfo))(GetCourtDocList())
        For Each doc In docs
            If doc.FilePath.Equals(filepath) Then
                Return serializer.Serialize(True)
            End If
        Next
        Return serializer.Serialize(False)
    End Function

#End Region

#End Region

    ''' <summary>
    ''' Keeps the year through the second and labels the result UTC without shifting the clock,
    ''' dropping milliseconds: 10:15:30.750 local becomes 10:15:30 UTC.
    ''' </summary>
    Private Function ConvertToUTC(ByVal value As DateTime, Optional ByVal kind As DateTimeKind = DateTimeKind.Utc) As DateTime
        Dim source As DateTime = value
        Return New DateTime(source.Year, source.Month, source.Day, source.Hour, source.Minute, source.Second, DateTimeKind.Utc)
    End Function

    Public Function GetProcedureList() As String
        Dim procedures As ManagerProcedureDS = Nothing
        ' Procedures of the manager held in GartaroState, filtered by that id and the
        ' AManagerProcedureShowClosed setting.
        procedures = ManagerProcedureBO.GetByManagerId(GartaroState.Manager_ID, Settings.Instance.AManagerProcedureShowClosed, CType(Nothing, IDbTransaction))
        Dim items As New List(Of ProcedureListItem)
        ' With no rows the list stays empty and the JSON is an empty array.
        If procedures.ManagerProcedure.Count > 0 Then
            items.AddRange(procedures.ManagerProcedure.Rows.Cast(Of ManagerProcedureDS.ManagerProcedureRow)().Select(Function(row) New ProcedureListItem(row)))
        End If
        Dim jsonserializer = New JavaScriptSerializer
        ' Raises the serializer's output limit above its default, so a long procedure list
        ' serializes instead of throwing.
        jsonserializer.MaxJsonLength = 8388608
        Return jsonserializer.Serialize(items.Select(Function(item) item.ToSerializable()).ToArray())
    End Function

    ''' <summary>
    ''' Flat copy of a procedure row; ToSerializable renames the fields to the keys manproc_id,
    ''' d_name, p_name, verdict_def_id and closed for the JSON.
    ''' </summary>
    Private Class ProcedureListItem
        Public ManprocId As String
        Public DeptorName As String
        Public ProcedureName As String
        Public VerdictDefId As String
        Public Closed As Boolean

        Public Function ToSerializable() As Object
            Return New With {Key .manproc_id = ManprocId, Key .d_name = DeptorName, Key .p_name = ProcedureName, Key .verdict_def_id = VerdictDefId, Key .closed = Closed}
        End Function

        Public Sub New(ByVal row As ManagerProcedureDS.ManagerProcedureRow)
            ' The GUID is kept as text, so it serializes as a plain string.
            ManprocId = row.manproc_id.ToString()
            DeptorName = row.d_name
            ProcedureName = row.p_name
            VerdictDefId = row.verdict_def_id
            Closed = row.closed
        End Sub
    End Class

End Class
End Namespace
