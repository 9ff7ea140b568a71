' Generates report documents from generator objects, stores them in the document archive or saves
' them to a user-chosen file, reopens archived documents, and prepares per-creditor parameter sets
' for meeting bulletins. Before each generation a generator's Params table is cleared and
' refilled, so a generator must not be reused while another call still depends on its parameters.
' Single documents go through GenerateDocument, which picks a path from the document's extend
' value. Package methods render several documents to temporary files and merge them with
' ComBO.MoreWordInSingle. GenerateParamsForBulletins fills three parallel lists (document ids,
' generators, parameter tables) in step, and the package methods read them back by shared index.
Imports System.Data.OleDb
Imports System.Text
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.FM
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Common.Util
Imports GALRIRIX.GARTARO.Reports.GeneratorUtil
Imports GALRIRIX.GARTARO.Reports.BO.OMGenerator
Imports GALRIRIX.GARTARO.Model.Assembly

Namespace BO
    ''' <summary>
    ''' Класс бизнес логики для генерации документов
    ''' </summary>
    ''' 
    Public Class GenerationBO
        ''' <summary>
        ''' Class-wide logger; in this class it is written to only when the first OpenDocument
        ''' overload starts.
        ''' </summary>
        Shared ReadOnly log As log4net.ILog = log4net.LogManager.GetLogger(GetType(GenerationBO))

        ''' <summary>
        ''' Opens the archived document with the given archive row ID. An ID with no archive row
        ''' does nothing. The document definition decides between the Excel and Word openers, and
        ''' only the Word path looks up a manager.
        ''' </summary>
        Public Shared Sub OpenDocument(ByVal row_id As Guid)
            log.Debug("Начато открытие документа")
            Dim dataSource As DocumentArchiveDS = DocumentArchiveBO.GetByID(row_id)

            If dataSource.DocumentArchive.Count > 0 Then
                Dim row As DocumentArchiveDS.DocumentArchiveRow = dataSource.DocumentArchive(0)

                Dim documentDS As DocumentDS
                documentDS = DocumentBO.GetById(row.document_id)
                ' The comparison here is exact equality with "excel", while GenerateDocument
                ' chooses its branch with EndsWith.
                If (documentDS.Document(0).extend = "excel") Then
                    'Открытие сохраненного документа
                    GeneratorUtil.OpenExcelDocument(row.document_name, row.document, row.zipped_data, "", True)
                Else
                    ' The manager is read from the first manager-procedure row of the archive
                    ' row's manproc_id, so that record must exist for Word documents.
                    Dim manager_id = ManagerProcedureBO.GetByManProcId(row.manproc_id, Nothing).ManagerProcedure(0).manager_id
                    'Открытие сохраненного документа
                    GeneratorUtil.OpenWordDocument(manager_id, row.document_id, row.document_name, row.document, row.zipped_data, "", True)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Opens an archived document. In a trial with the test manager a Word document is shown
        ''' as PDF only.
        ''' </summary>
        Public Shared Sub OpenDocument(ByVal row_id As Guid, ByVal isTrial As Boolean, ByVal isTestManager As Boolean, ByVal read_only As Boolean, ByVal password_document As String)
            ' Reads the archive row again here because the Word path needs the document data, not
            ' just the ID.
            Dim dataSource As DocumentArchiveDS = DocumentArchiveBO.GetByID(row_id)
            ' An unknown row ID opens nothing.
            If dataSource.DocumentArchive.Count = 0 Then Exit Sub
            Dim row As DocumentArchiveDS.DocumentArchiveRow = dataSource.DocumentArchive(0)
            ' Excel documents ignore the trial, read-only and password arguments and are passed to
            ' the simpler overload, which loads the archive row a second time.
            If DocumentBO.GetById(row.document_id).Document(0).extend = "excel" Then
                OpenDocument(row_id)
                Exit Sub
            End If
            Dim manager_id = ManagerProcedureBO.GetByManProcId(row.manproc_id, Nothing).ManagerProcedure(0).manager_id
            ' Writes the stored bytes, passing the zipped_data flag along, to a temporary-named
            ' file for this manager and document. The Word or PDF viewer then opens that file.
            Dim fileName As String = GeneratorUtil.SaveDataDocumentToFolder(manager_id, row.document_id, GeneratorUtil.GenerateTmpFileName(row.document_name, True), row.document, row.zipped_data)
            ' PDF is used only when both flags are set. A trial with any other manager, or the
            ' test manager outside a trial, gets the normal Word opening with read_only and
            ' password applied.
            If isTrial AndAlso isTestManager Then
                ComBO.OpenDocumentInPDF(fileName)
            Else
                ComBO.OpenWordDocument(fileName, read_only, password_document:=password_document)
            End If
        End Sub

        ''' <summary>
        ''' GenerateDocument for the generator's own procedure, manager and debtor. A trial saves no
        ''' free copy: the document is archived. A title, when given, names the document.
        ''' </summary>
        Public Shared Function GenerateDocument(ByVal action_id As Guid, ByVal document_id As Guid, ByVal gen As BaseGenerator, ByVal date_created As Date, ByVal param As InternalDS.PropsDataTable, ByVal copy_flag As Boolean, ByVal author_id As Guid, ByVal file_prefix As String, ByVal isTrial As Boolean, ByVal title As String) As Guid
            ' copy_flag is forced to False in a trial, so trial output always takes the archive
            ' path. Procedure, manager, debtor and manproc ids come from the generator itself.
            Return GenerateDocument(gen.ManProcID, gen.ManagerID, gen.ProcedureID, action_id, document_id, gen.DeptorID, gen, date_created, param, copy_flag AndAlso Not isTrial, author_id, file_prefix, title)
        End Function

        ''' <summary>
        ''' Returns the new archive row ID when the document is archived. Returns Guid.Empty after
        ''' saving a copy to a user-chosen file, when access is refused, when file selection is
        ''' cancelled, when a numbered document ends without archiving, and when an IO or access
        ''' error is caught. A caller cannot tell these Empty cases apart.
        ''' </summary>
        Public Shared Function GenerateDocument(ByVal manproc_id As Guid, _
                                                ByVal manager_id As Guid, _
                                                ByVal procedure_id As Guid, _
                                                ByVal action_id As Guid, _
                                                ByVal document_id As Guid, _
                                                ByVal deptor_id As Guid, _
                                                ByVal gen As BaseGenerator, _
                                                ByVal date_created As Date, _
                                                ByVal param As InternalDS.PropsDataTable, _
                                                ByVal copy_flag As Boolean, _
                                                ByVal author_id As Guid, _
                                                Optional file_prefix As String = "", _
                                                Optional title As String = "") As Guid
            Dim docDS As DocumentDS = DocumentBO.GetById(document_id)
            Dim document_row As DocumentDS.DocumentRow = docDS.Document(0)

            ' A non-empty title is used as given. Otherwise the document name gets file_prefix in
            ' parentheses: name "Report" with prefix "ABC" becomes "Report (ABC)" after
            ' normalisation.
            Dim doc_name As String = If(String.IsNullOrEmpty(title), NormalizeFileName(document_row.name, file_prefix), title)
            Dim doc_type As Integer = document_row.type

            ' A caller may hand in the generator's own table (ProcedureDocumentHandler): it is copied
            ' before the generator's table is cleared.
            If param Is gen.Params Then param = CType(param.Copy(), InternalDS.PropsDataTable)
            ' Clearing first means rows left over from an earlier run never mix with the caller's
            ' parameters.
            gen.Params.Clear()

            If param.DataSet IsNot Nothing Then
                ' AcceptChanges commits pending edits across every table of the owning DataSet,
                ' not only param. The rows merged next therefore arrive in the Unchanged state.
                param.DataSet.AcceptChanges()
            End If

            gen.Params.Merge(param)

            Try
                ' Branch chosen by suffix of extend: "word", then "excel". Any other value is
                ' treated as generator output rendered to a byte buffer.
                If document_row.extend.EndsWith("word") Then

                    Dim fileName As String = String.Empty
                    If (copy_flag) Then
                        ' A True result from the access check means the user may not write to
                        ' storage, so nothing is generated.
                        If AccessInspector.Instance.ReadOnlyAccessOnCreate(True, manproc_id, True, "Недостаточно прав для сохранения документа в файловом хранилище. Обратитесь к администраторам системы.") Then Return Guid.Empty

                        'Если путь выбирает пользователь
                        If Not CommonFM.SelectFileName(manager_id, procedure_id, deptor_id, document_id, doc_name, fileName, String.Empty, "doc") Then Return Guid.Empty

                        ' The three-argument controller writes straight to the file the user
                        ' picked. Nothing is archived, hence the Empty return.
                        Dim Container As New GALRIRIX.ReportLib.GenerationController(gen.UserDocument, False, fileName)
                        Container.Generate()

                        Return Guid.Empty
                    Else
                        'Если сохраняем во временный файл, полного пути не надо
                        fileName = GeneratorUtil.GenerateTmpFileName(doc_name, True, GeneratorUtil.FileExtension.DOC)

                        ' The four-argument form with False writes to the temporary file only.
                        ' That file is then read back for archiving.
                        Dim Container As New GALRIRIX.ReportLib.GenerationController(gen.UserDocument, False, fileName, False)
                        Container.Generate()

                        ' The user document's XML is captured after generation and stored with the
                        ' archive row as UTF-8 bytes.
                        Dim xml_param As String = gen.UserDocument.ConvertToXmlDom.InnerXml()

                        ' With AGenerateDocsInHtml set, the generated temporary file is archived
                        ' as is. Otherwise the path returned by HtmlToWord, the converted file, is
                        ' read instead.
                        fileName = CStr(IIf(Settings.Instance.AGenerateDocsInHtml, fileName, ComBO.HtmlToWord(fileName)))

                        Dim fstream As New System.IO.FileStream(fileName, System.IO.FileMode.Open, System.IO.FileAccess.Read)
                        Dim br As System.IO.BinaryReader = New System.IO.BinaryReader(fstream)
                        ' The whole file is loaded into memory, so archive size is bounded by
                        ' available memory.
                        Dim content() As Byte = br.ReadBytes(fstream.Length)
                        fstream.Close()

                        ' The final Insert flag follows compression. It is True here after
                        ' Compress, and False in the Excel branch, which stores bytes unzipped.
                        ' OpenDocument passes that stored zipped_data flag back when opening.
                        content = ZippedData.Compress(content)

                        Return DocumentArchiveBO.Insert(manproc_id, action_id, document_id, date_created, date_created, doc_name, doc_type, content, System.Text.Encoding.UTF8.GetBytes(xml_param), True)
                    End If
                ElseIf document_row.extend.EndsWith("excel") Then
                    Dim fileName As String = String.Empty
                    If (copy_flag) Then
                        If AccessInspector.Instance.ReadOnlyAccessOnCreate(True, manproc_id, True, "Недостаточно прав для сохранения документа в файловом хранилище. Обратитесь к администраторам системы.") Then Return Guid.Empty

                        'Если путь выбирает пользователь
                        If Not CommonFM.SelectFileName(manager_id, procedure_id, deptor_id, document_id, doc_name, fileName, String.Empty, "xls") Then Return Guid.Empty

                        Dim Container As New GALRIRIX.ReportLib.GenerationController(gen.UserDocument, False, fileName)
                        Container.Generate()

                        Return Guid.Empty
                    Else
                        ' Same flow as the Word branch, but with the XLS extension, no
                        ' HTML-to-Word conversion and no compression.
                        fileName = GeneratorUtil.GenerateTmpFileName(doc_name, True, GeneratorUtil.FileExtension.XLS)

                        Dim Container As New GALRIRIX.ReportLib.GenerationController(gen.UserDocument, False, fileName, False)
                        Container.Generate()

                        Dim xml_param As String = gen.UserDocument.ConvertToXmlDom.InnerXml()

                        Dim fstream As New System.IO.FileStream(fileName, System.IO.FileMode.Open, System.IO.FileAccess.Read)
                        Dim br As System.IO.BinaryReader = New System.IO.BinaryReader(fstream)
                        Dim content() As Byte = br.ReadBytes(fstream.Length)
                        fstream.Close()

                        Return DocumentArchiveBO.Insert(manproc_id, action_id, document_id, date_created, date_created, doc_name, doc_type, content, System.Text.Encoding.UTF8.GetBytes(xml_param), False)
                    End If
                Else
                    Dim xml_param As String = String.Empty
                    ' Non-template documents are rendered to bytes in memory. xml_param is handed
                    ' to OutputBuffer before it is stored with the archive row.
                    Dim content() As Byte = gen.OutputBuffer(xml_param)

                    ' Numbered documents first get a fallback footer, generated from a fixed
                    ' document ID into the generator's support folder name. generateDoc then
                    ' handles both the copy and the archive case, so the code below is skipped.
                    If BaseGenerator.IsDocWithNumbering(document_id) Then 'Формирование запасного колонтитула
                        GenerateFooter(ConvertLongToGuid(341), manproc_id, manager_id, procedure_id, deptor_id, gen.SupportFolderName, False, Date.Now)

                        Return generateDoc(manproc_id, content, gen, copy_flag, manager_id, procedure_id, action_id, document_id, deptor_id, author_id, date_created, doc_name, doc_type, xml_param)

                    ElseIf copy_flag Then

                        ' Copy mode for plain generated content: the raw bytes go to CopyAndOpen
                        ' as Word (isExcel False), with doc_name as the default file name.
                        CopyAndOpen(manager_id, procedure_id, document_id, deptor_id, author_id, content, False, doc_name)
                        Return Guid.Empty
                    End If

                    ' Reached only when copy_flag is False and the document has no numbering.
                    content = ZippedData.Compress(content)

                    Return DocumentArchiveBO.Insert(manproc_id, action_id, document_id, date_created, date_created, doc_name, doc_type, content, System.Text.Encoding.UTF8.GetBytes(xml_param), True)

                End If
            Catch ex As System.IO.IOException
                ' IO and access errors are shown to the user and reported as Guid.Empty. Other
                ' exception types propagate to the caller.
                Alert.ErrorMessage(Nothing, ex)
                Return Guid.Empty
            Catch ex As UnauthorizedAccessException
                Alert.ErrorMessage(Nothing, ex)
                Return Guid.Empty
            End Try
        End Function

        ''' <summary>
        ''' Generates one file per (creditor, agenda item) pair listed in agendaParticipants. In
        ''' archive mode it merges and archives each creditor's files as one document under
        ''' base_document_id. It then merges every generated file into a single package and opens
        ''' it.
        ''' </summary>
        Public Shared Sub GenerateAndOpenPackageDocuments(ByVal manproc_id As Guid, _
                                                ByVal manager_id As Guid, _
                                                ByVal procedure_id As Guid, _
                                                ByVal action_id As Guid, _
                                                ByVal base_document_id As Guid, _
                                                ByVal list_document_id As ArrayList, _
                                                ByVal deptor_id As Guid, _
                                                ByVal list_gen As ArrayList, _
                                                ByVal date_created As Date, _
                                                ByVal contacts As ArrayList, _
                                                ByVal list_params As ArrayList, _
                                                ByVal copy_flag As Boolean, _
                                                ByVal author_id As Guid, _
                                                ByVal agendaParticipants As Dictionary(Of Guid, List(Of String)))

            ' Temporary paths are appended in the same order as index j, so each creditor's files
            ' form one contiguous run.
            Dim listDocPath As New ArrayList 'Список путей к сгененрированным документам
            Dim createdFile As String
            'Получение данных о базовом документе
            Dim doc_name As String
            Dim file As String
            ' xml_param is overwritten by every generation. The value archived for a creditor is
            ' the one from that creditor's last generated document.
            Dim xml_param As String = String.Empty
            Dim document_row As DocumentDS.DocumentRow = DocumentBO.GetById(base_document_id).Document(0)

            ' numDoc marks where the current creditor's run starts in listDocPath. For creditor A
            ' with 2 items and B with 3, A merges entries 0–1, numDoc becomes 2, and B merges
            ' entries 2–4. It only advances in archive mode, the only mode that uses it.
            Dim numDoc As Integer = 0
            ' j runs across all creditors. The three parallel lists must therefore hold one entry
            ' per participant string, in the order the dictionary yields its keys.
            ' GenerateParamsForBulletins builds them that way when it is given a participant list.
            Dim j As Integer = 0
            For Each data As KeyValuePair(Of Guid, List(Of String)) In agendaParticipants
                Dim ParticipantsFromOneCreditor As List(Of String) = data.Value
                For Each participant As String In data.Value


                    Dim document_id As Guid = CType(list_document_id(j), Guid)
                    Dim gen As BaseGenerator = CType(list_gen(j), BaseGenerator)
                    gen.Params.Clear()
                    ' Parameters are merged through the generator's DataSet after the table is
                    ' cleared, replacing the previous document's values.
                    gen.Params.DataSet.Merge(list_params(j))

                    ' Each temporary file is named after its own document, not the base document.
                    createdFile = GeneratorUtil.GenerateTmpFileName(DocumentBO.GetById(document_id).Document(0).name, True, GeneratorUtil.FileExtension.DOC)

                    ' Template-based generators render through GenerationController, which also
                    ' provides the XML. Other generators produce bytes that are flushed to the
                    ' same temporary path.
                    If gen.UserDocument IsNot Nothing Then
                        xml_param = gen.UserDocument.ConvertToXmlDom.InnerXml()

                        Dim Container As New GALRIRIX.ReportLib.GenerationController(gen.UserDocument, False, createdFile, False)
                        Container.Generate()
                    Else
                        Dim oProgress = New GenerationProgressHandler(gen)
                        Dim content = gen.OutputBuffer(xml_param)

                        Util.FlushContentToFile(content, createdFile)
                    End If


                    listDocPath.Add(createdFile)

                    j += 1
                Next

                If copy_flag = False Then
                    ''Тут куда-то записываем файл

                    Dim whomAddressed = ContactBO.GetFullName(ContactBO.GetById(data.Key, Nothing).Contact(0))
                    doc_name = NormalizeFileName(document_row.name, whomAddressed)

                    file = GeneratorUtil.GenerateTmpFileName(doc_name, True, GeneratorUtil.FileExtension.DOC)
                    ' MoreWordInSingle merges only this creditor's run of files. The path it
                    ' returns is the file that gets read and archived.
                    file = ComBO.MoreWordInSingle(file, listDocPath.GetRange(numDoc, ParticipantsFromOneCreditor.Count))

                    Dim fstream As New System.IO.FileStream(file, System.IO.FileMode.Open, System.IO.FileAccess.Read)
                    Dim br As System.IO.BinaryReader = New System.IO.BinaryReader(fstream)
                    Dim content() As Byte = br.ReadBytes(fstream.Length)
                    fstream.Close()

                    content = ZippedData.Compress(content)

                    DocumentArchiveBO.Insert(manproc_id, action_id, base_document_id, date_created, date_created, doc_name, document_row.type, content, System.Text.Encoding.UTF8.GetBytes(xml_param), True)

                    numDoc += ParticipantsFromOneCreditor.Count
                End If
            Next

            ' In both modes every generated file, across all creditors, is merged into one package
            ' and opened. copy_flag decides whether the user picks where it is saved.
            OpenWordDocPackage(manproc_id, manager_id, procedure_id, DocumentBO.GetById(base_document_id).Document(0).name, base_document_id, deptor_id, listDocPath, copy_flag)
        End Sub

        ''' <summary>
        ''' Формирование документов на каждого кредитора.
        ''' </summary>
        ''' <param name="author_id">Guid автора</param>
        ''' <param name="copy_flag">если True, то создается копия пакета документов для быстрого открытия</param>
        ''' <returns>Список идентификаторов вновь созданных записей в DocumentArchive.</returns>

        Public Shared Function GenerateDocumentForListContact(ByVal manproc_id As Guid, _
                                                ByVal manager_id As Guid, _
                                                ByVal procedure_id As Guid, _
                                                ByVal action_id As Guid, _
                                                ByVal document_id As Guid, _
                                                ByVal deptor_id As Guid, _
                                                ByVal gen As BaseGenerator, _
                                                ByVal date_created As Date, _
                                                ByVal contacts As ArrayList, _
                                                ByVal params As ArrayList, _
                                                ByVal copy_flag As Boolean, _
                                                ByVal author_id As Guid, ByVal isSomeContactInPackage As Boolean, _
                                                ByVal isOpen As Boolean, _
                                                Optional ByVal numDoc As Integer = 0, _
                                                Optional ByVal allowCopy As Boolean = True) As List(Of Guid)
            ' With allowCopy False, copy mode is switched off and every contact's document is
            ' archived. The contacts entries are used as the file-name suffix for each document.
            copy_flag = copy_flag AndAlso allowCopy
            Dim documentGuids As New List(Of Guid)
            Dim documentId As Guid
            Dim documentDs As DocumentDS = DocumentBO.GetById(document_id)
            Dim documentRow As DocumentDS.DocumentRow = documentDs.Document(0)

            Dim listDocPath As New ArrayList() 'Список путей к сгененрированным документам
            Dim html_path As String

            Dim xml_param As String = String.Empty
            Dim i As Integer = 0

            For i = 0 To contacts.Count - 1
                ' Without the package flag, each contact goes through GenerateDocument with its
                ' full branching, footer and archiving. With the flag, each contact becomes a
                ' separate HTML file, and the files are opened together as one package.
                If isSomeContactInPackage = False Then
                    'Наполнение параметрами
                    If contacts.Count = 1 Then
                        ' With a single contact, numDoc selects which parameter table to use. For
                        ' five tables and numDoc 3, params(3) is used, so a caller can generate
                        ' one entry from a longer list.
                        documentId = GenerateDocument(manproc_id, manager_id, procedure_id, action_id, document_id, deptor_id, gen, date_created, CType(params(numDoc), InternalDS.PropsDataTable), copy_flag, author_id, contacts(0))
                    Else
                        documentId = GenerateDocument(manproc_id, manager_id, procedure_id, action_id, document_id, deptor_id, gen, date_created, CType(params(i), InternalDS.PropsDataTable), copy_flag, author_id, contacts(i))
                    End If

                    ' Only archived documents can be opened by ID. In copy mode documentId is
                    ' Guid.Empty, so opening is skipped.
                    If Not copy_flag And isOpen Then
                        'Открытие сохраненного документа
                        OpenDocument(documentId)
                    End If

                    ' Added in both modes, so in copy mode the returned list can contain
                    ' Guid.Empty entries.
                    documentGuids.Add(documentId)
                Else

                    gen.Params.Clear()
                    gen.Params.DataSet.Merge(params(i))

                    Dim base_filename = GenerateTmpFileName(documentRow.name, True, FileExtension.HTML)
                    ' html_path is the temporary base name with ".html" appended. WriteLogo and
                    ' WriteImageManifest receive the base name without that suffix.
                    html_path = String.Concat(base_filename, ".html")

                    If gen.UserDocument IsNot Nothing Then
                        xml_param = gen.UserDocument.ConvertToXmlDom.InnerXml()

                        Dim Container As New GALRIRIX.ReportLib.GenerationController(gen.UserDocument, False, html_path, False)
                        Container.Generate()
                    Else
                        Dim oProgress = New GenerationProgressHandler(gen)
                        Dim content = gen.OutputBuffer(xml_param)

                        ' Only generators without a template get the manager's logo and an image
                        ' manifest written next to the HTML file.
                        WriteContentToFile(html_path, content, False)

                        Dim listLink As New ArrayList 'Массив для картинок
                        WriteLogo(manager_id, base_filename, listLink)

                        WriteImageManifest(listLink, document_id, base_filename, base_filename)
                    End If

                    listDocPath.Add(html_path)

                    ' In package mode each contact's HTML is archived separately, compressed, and
                    ' named with that contact's suffix.
                    If copy_flag = False Then
                        Dim fstream As New System.IO.FileStream(html_path, System.IO.FileMode.Open, System.IO.FileAccess.Read)
                        Dim br As System.IO.BinaryReader = New System.IO.BinaryReader(fstream)
                        Dim content() As Byte = br.ReadBytes(fstream.Length)
                        fstream.Close()
                        content = ZippedData.Compress(content)

                        documentId = DocumentArchiveBO.Insert(manproc_id, action_id, document_id, date_created, date_created, NormalizeFileName(documentRow.name, contacts(i)), documentRow.type, content, System.Text.Encoding.UTF8.GetBytes(xml_param), True)
                        documentGuids.Add(documentId)
                    End If
                End If
            Next

            ' The merged package opens only in package mode with isOpen set. Non-package documents
            ' were already opened one by one inside the loop.
            If isSomeContactInPackage = True And isOpen = True Then
                OpenWordDocPackage(manproc_id, manager_id, procedure_id, documentRow.name, document_id, deptor_id, listDocPath, copy_flag)
            End If

            ' In package copy mode nothing is archived and the returned list is empty.
            Return documentGuids
        End Function

        ''' <summary>
        ''' Merges the given files into one document and opens it. Without copy_flag the merge
        ''' target is a temporary name, and the path MoreWordInSingle returns is opened. With
        ''' copy_flag the user must have write access and choose a path. The merge is then written
        ''' there and that chosen path is opened, ignoring the returned one.
        ''' </summary>
        Public Shared Sub OpenWordDocPackage(ByVal manproc_id As Guid, _
                                             ByVal manager_id As Guid, _
                                             ByVal procedure_id As Guid, _
                                             ByVal doc_name As String, _
                                             ByVal document_id As Guid, _
                                             ByVal deptor_id As Guid, _
                                             ByVal files As ArrayList, _
                                             ByVal copy_flag As Boolean)

            ' This temporary path is also the default the file dialog receives when copy_flag is
            ' set.
            Dim documentPath As String = GenerateTmpFileName(NormalizeFileName(doc_name, String.Empty), True, FileExtension.HTML)
            If Not copy_flag Then
                GeneratorUtil.OpenWordDocument(ComBO.MoreWordInSingle(documentPath, files))
            Else
                If AccessInspector.Instance.ReadOnlyAccessOnCreate(True, manproc_id, True, "Недостаточно прав для сохранения документа в файловом хранилище. Обратитесь к администраторам системы.") Then Exit Sub
                If Not CommonFM.SelectFileName(manager_id, procedure_id, deptor_id, document_id, NormalizeFileName(doc_name, String.Empty), documentPath, String.Empty, "doc") Then Exit Sub
                ComBO.MoreWordInSingle(documentPath, files)
                ComBO.OpenWordDocument(documentPath)
            End If
        End Sub

        ''' <summary>
        ''' Renders each listed document to a temporary file, then merges them into one. In copy
        ''' mode it saves the result to a user-chosen file, opens it and returns Guid.Empty. In
        ''' archive mode it returns the new archive row ID under base_document_id. list_gen and
        ''' list_params must be at least as long as list_document_id, because all three share index
        ''' i.
        ''' </summary>
        Public Shared Function GenerateMoreInSingleDocument(ByVal manproc_id As Guid, _
                ByVal manager_id As Guid, _
                ByVal procedure_id As Guid, _
                ByVal action_id As Guid, _
                ByVal base_document_id As Guid, _
                ByVal list_document_id As ArrayList, _
                ByVal deptor_id As Guid, _
                ByVal list_gen As ArrayList, _
                ByVal date_created As Date, _
                ByVal list_params As ArrayList, _
                ByVal copy_flag As Boolean, _
                ByVal author_id As Guid, Optional file_prefix As String = "") As Guid

            Dim document_id As Guid
            'Получение данных о базовом документе
            Dim base_document_row As DocumentDS.DocumentRow = DocumentBO.GetById(base_document_id).Document(0)
            Dim doc_name As String = NormalizeFileName(base_document_row.name, file_prefix)
            Dim doc_type As Integer = base_document_row.type

            Dim gen As BaseGenerator = Nothing
            Dim param As InternalDS.PropsDataTable = Nothing

            Dim listDocPath As New ArrayList 'Список путей к сгененрированным документам
            Dim content_param As String = String.Empty
            Dim fileGen As String = String.Empty
            ' fileSource starts as a temporary merge target. In copy mode the file dialog replaces
            ' it with the user's choice.
            Dim fileSource As String = GeneratorUtil.GenerateTmpFileName(doc_name, True, FileExtension.DOC)

            If copy_flag Then
                ' Permission and destination are checked before any generation work starts, so a
                ' refusal or cancel costs nothing.
                If AccessInspector.Instance.ReadOnlyAccessOnCreate(True, manproc_id, True, "Недостаточно прав для сохранения документа в файловом хранилище. Обратитесь к администраторам системы.") Then Return Guid.Empty
                Dim copyName As String
                ' Without a prefix the dialog gets an empty default name. With one it gets the
                ' full normalised name, e.g. "Report (ABC)".
                copyName = CType(IIf(file_prefix = "", "", doc_name), String)
                'Копия пакета документов
                If Not CommonFM.SelectFileName(manager_id, procedure_id, deptor_id, base_document_id, copyName, fileSource, String.Empty, "doc") Then Return Guid.Empty
            End If

            For i = 0 To list_document_id.Count - 1
                document_id = CType(list_document_id(i), Guid)
                gen = CType(list_gen(i), BaseGenerator)
                param = CType(list_params(i), InternalDS.PropsDataTable)
                gen.Params.Clear()
                ' The generator's parameters are replaced with this document's table before
                ' rendering.
                gen.Params.DataSet.Merge(param)


                fileGen = GeneratorUtil.GenerateTmpFileName(DocumentBO.GetById(document_id).Document(0).name, True, FileExtension.DOC)

                If gen.UserDocument IsNot Nothing Then
                    ' content_param keeps only the latest document's XML. That is the value
                    ' archived with the merged file.
                    content_param = gen.UserDocument.ConvertToXmlDom.InnerXml()

                    Dim Container As New GALRIRIX.ReportLib.GenerationController(gen.UserDocument, False, fileGen, False)
                    Container.Generate()
                Else
                    Dim oProgress = New GenerationProgressHandler(gen)
                    Dim content = gen.OutputBuffer(content_param)

                    Util.FlushContentToFile(content, fileGen)
                End If


                listDocPath.Add(fileGen)
            Next i

            If copy_flag Then
                ' In copy mode the merge writes into the chosen path, which is opened directly.
                ' The path MoreWordInSingle returns is not used.
                ComBO.MoreWordInSingle(fileSource, listDocPath)
                ComBO.OpenWordDocument(fileSource)

                Return Guid.Empty
            Else
                ' In archive mode the returned path is the merged file that is read, compressed
                ' and stored.
                fileSource = ComBO.MoreWordInSingle(fileSource, listDocPath)
                Dim fstream As New System.IO.FileStream(fileSource, System.IO.FileMode.Open, System.IO.FileAccess.Read)

                Dim br As System.IO.BinaryReader = New System.IO.BinaryReader(fstream)
                Dim content() As Byte = br.ReadBytes(fstream.Length)
                fstream.Close()

                content = ZippedData.Compress(content)

                Dim new_archiv_id As Guid = DocumentArchiveBO.Insert(manproc_id, action_id, base_document_id, date_created, date_created, doc_name, doc_type, content, System.Text.Encoding.UTF8.GetBytes(content_param), True)

                Return new_archiv_id
            End If
        End Function

        ''' <summary>
        ''' An empty or Nothing prefix gives the normalised name alone. Otherwise the result is
        ''' "name (prefix)", normalised as one string.
        ''' </summary>
        Private Shared Function NormalizeFileName(ByVal name As String, ByVal prefix As String) As String
            If String.IsNullOrEmpty(prefix) Then
                Return Util.NormalizeFileName(name)
            Else
                Return Util.NormalizeFileName(String.Format("{0} ({1})", name, prefix))
            End If
        End Function

        ''' <summary>
        ''' Writes the content to a temporary HTML file, converts it to Excel or, unless
        ''' AGenerateDocsInHtml is set, to Word, and copies the result to file storage under
        ''' DefaultName. Both temporary files are deleted even if conversion or copying throws.
        ''' </summary>
        Public Shared Sub CopyAndOpen(ByVal manager_id As Guid, _
                                      ByVal procedure_id As Guid, _
                                      ByVal document_id As Guid, _
                                      ByVal deptor_id As Guid, _
                                      ByVal author_id As Guid, _
                                      ByVal content As Byte(), _
                                      ByVal isExcel As Boolean, _
                                      ByVal DefaultName As String, _
                                      Optional ByVal zipped_data As Boolean = False)
            'В каталог фан генерить имя файла не надо (иначе пути к картинкам будут неверные и картинки ее отобразятся)
            Dim file_path = GenerateTmpFileName("TemporaryFile", True, FileExtension.HTML)
            ' The last argument is True only for Word content, and zipped_data tells the writer
            ' whether the bytes are compressed. The returned path is the file that conversion
            ' reads.
            Dim folder_path = SaveDataDocumentToFolder(manager_id, document_id, file_path, content, zipped_data, Not isExcel)

            Dim tmp_path As String = String.Empty
            Try
                Dim extension As String
                If isExcel Then
                    tmp_path = ComBO.HtmlToExcel(folder_path)
                    extension = "xls"
                Else
                    ' With AGenerateDocsInHtml set, tmp_path is the unconverted HTML file itself,
                    ' and it is copied with the "doc" extension.
                    tmp_path = CStr(IIf(Settings.Instance.AGenerateDocsInHtml, CObj(folder_path), ComBO.HtmlToWord(folder_path))).ToString()
                    extension = "doc"
                End If

                ' A converter returning Nothing means nothing is copied. The Finally block still
                ' removes the source file.
                If tmp_path IsNot Nothing Then
                    CommonFM.CopyFileToStorage(manager_id, procedure_id, deptor_id, document_id, tmp_path, DefaultName, extension)
                End If
            Finally
                ' When tmp_path equals folder_path, the second delete targets a file that is
                ' already gone. File.Delete does not throw in that case.
                System.IO.File.Delete(folder_path)
                If tmp_path IsNot Nothing Then
                    'Удаление временного файла
                    System.IO.File.Delete(tmp_path)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Generates the footer document for DocumentID and writes it as an HTML file named from
        ''' "footer" inside the folder named by NameMainFile. With copy_flag that name is used as a
        ''' full path. Without it the folder is placed under the temporary folder.
        ''' </summary>
        Public Shared Sub GenerateFooter(ByVal DocumentID As Guid, _
                                         ByVal ManProcID As Guid, _
                                         ByVal ManagerID As Guid, _
                                         ByVal ProcedureID As Guid, _
                                         ByVal DeptorID As Guid, _
                                         ByVal NameMainFile As String, _
                                         ByVal copy_flag As Boolean, _
                                         ByVal date_created As Date, _
                                         Optional ByVal isFooterRegistry As Boolean = False)
            Dim context As New GenerationContext
            Const htmlname As String = "footer"
            Dim gen As BaseGenerator

            ' A fresh generator is built for the footer, so the caller's generator parameters are
            ' left untouched.
            gen = New DocumentGenerator(DocumentID, ManProcID, ManagerID, ProcedureID, DeptorID, Nothing, Nothing, False)
            ' Set before generation so the footer output can link back to the main file.
            gen.FooterLinkName = NameMainFile 'Для создания ссылки
            gen.PrepareParameters(DocumentID)

            If isFooterRegistry Then
                ' Registry footers get an extra date parameter, formatted with ToLongDateString in
                ' the current culture.
                gen.Params.AddPropsRow(DocumentID, "preconstructed", "registrynew.date", "Дата, на которую формируется новый реестр кредиторов", ManagerProcedureDBType.DateTime, date_created.ToLongDateString, ConvertLongToGuid(270), True, True)
            End If

            context.paramCache.Merge(gen.Params)
            context.paramCache.Props.DefaultView.RowFilter = "visible=True"
            context.paramCache.Props.DefaultView.Sort = "datasource,dataname"

            Dim xmlparam As String = String.Empty
            Dim content As Byte() = gen.OutputBuffer(xmlparam)
            Dim html_path As String

            If copy_flag Then
                html_path = NameMainFile
                html_path = IO.Path.Combine(html_path, GeneratorUtil.SetHtmlExtension(htmlname))
            Else
                ' With TempFolder "C:\Tmp" and NameMainFile "doc_1", the footer goes to
                ' C:\Tmp\doc_1 under the name SetHtmlExtension gives "footer".
                html_path = IO.Path.Combine(Settings.Instance.TempFolder, NameMainFile)
                html_path = IO.Path.Combine(html_path, SetHtmlExtension(htmlname))
            End If

            ' The target folder may not exist yet because the footer is written before the main
            ' document.
            If Not IO.Directory.Exists(IO.Path.GetDirectoryName(html_path)) Then
                IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(html_path))
            End If

            ' FileMode.Create overwrites a footer left by an earlier run.
            Dim strm As New IO.FileStream(html_path, IO.FileMode.Create)
            strm.Write(content, 0, content.Length)
            strm.Close()
        End Sub

        ''' <summary>
        ''' В связи с добавлением нумерации (string#<<порядок#>>) контента, нужно его обработать по новой,
        ''' т.к. выше при обработке xslt шаблоном (тегов link) происходит экранирование символов '<' и '>'
        ''' </summary>
        ''' <param name="content"></param>
        ''' <remarks></remarks>
        Public Shared Sub PrepareContentDocWithNumbering(ByRef content As Byte())
            ' Decodes and re-encodes with the system default code page, so both directions use the
            ' same encoding. Only two escaped forms are restored: "&lt;link" becomes "<link" and
            ' filelist.xml"&gt; becomes filelist.xml">. Every other "&lt;" stays escaped.
            Dim s As String = Encoding.Default.GetString(content)
            s = s.Replace("&lt;link", "<link")
            s = s.Replace("filelist.xml""&gt;", "filelist.xml"">")
            ' The caller's original array is zeroed before the ByRef parameter is pointed at the
            ' new bytes. Any other reference to the old array therefore sees zeros.
            Array.Clear(content, 0, content.Length)
            content = Encoding.Default.GetBytes(s)
        End Sub

        ''' <summary>
        ''' Handles documents with numbering: it restores the escaped link tags, writes the HTML
        ''' into the generator's support folder name (the name GenerateDocument gave
        ''' GenerateFooter), and converts it to Word. It then copies the result to storage, or
        ''' archives it and returns the new ID. Copy mode and a failed conversion return Guid.Empty.
        ''' Both temporary files are deleted in every case.
        ''' </summary>
        Private Shared Function generateDoc(ByVal manproc_id As Guid, _
                ByVal content As Byte(), _
                ByVal gen As BaseGenerator, _
                ByVal copy_flag As Boolean, _
                ByVal manager_id As Guid, _
                ByVal procedure_id As Guid, _
                ByVal action_id As Guid, _
                ByVal document_id As Guid, _
                ByVal deptor_id As Guid, _
                ByVal author_id As Guid, _
                ByVal date_created As Date, _
                ByVal document_name As String, _
                ByVal document_type As Integer, _
                ByVal xml_param As String) As Guid
            ' Must run before the content is written, or the link to the file list would stay
            ' escaped in the saved HTML.
            PrepareContentDocWithNumbering(content)

            Dim fs As IO.FileStream = Nothing
            Dim html_path As String = Nothing
            Dim support_folder As String = gen.SupportFolderName()

            Dim folder_path = SaveDataDocumentToFolder(manager_id, document_id, support_folder, content, False, True)

            Try
                html_path = ComBO.HtmlToWord(folder_path)

                If html_path IsNot Nothing Then
                    If (copy_flag) Then
                        'Сохранение сгенерированного документа
                        CommonFM.CopyFileToStorage(manager_id, procedure_id, deptor_id, document_id, html_path, String.Empty, "doc")
                    Else
                        fs = System.IO.File.OpenRead(html_path)
                        ' An upper bound of Length - 1 gives an array of exactly Length bytes.
                        Dim html_content(fs.Length - 1) As Byte
                        fs.Read(html_content, 0, html_content.Length)
                        fs.Close()

                        html_content = ZippedData.Compress(html_content)

                        ' Returning here still runs the Finally block, which deletes the files
                        ' after they have been read and archived.
                        Return DocumentArchiveBO.Insert(manproc_id, action_id, document_id, date_created, date_created, document_name, document_type, html_content, System.Text.Encoding.UTF8.GetBytes(xml_param), True)
                    End If
                End If
            Finally
                ' Covers an exception thrown between opening and closing the stream. A second
                ' Close on an already closed stream has no effect.
                If fs IsNot Nothing Then fs.Close()
                System.IO.File.Delete(folder_path)
                If html_path IsNot Nothing Then
                    'Удаление временного файла
                    System.IO.File.Delete(html_path)
                End If
            End Try
            Return Guid.Empty
        End Function

#Region "Собрание"

        ''' <summary>
        ''' Returns an empty XmlDocument, with no root element, when the path is empty or the file
        ''' does not exist. Otherwise it returns the XSL transform of the procedure's action report
        ''' XML. UserXmlResolver resolves any external references the stylesheet loads.
        ''' </summary>
        Public Shared Function GetDefaultAgendaXml(ByVal file_agenda As String, ByVal ManProcID As Guid) As Xml.XmlDocument
            Dim rtx As New Xml.XmlDocument

            If Not String.IsNullOrEmpty(file_agenda) Then
                If IO.File.Exists(file_agenda) Then
                    'Подключение пустого xsl шаблона для повестки собрания.
                    Dim writer As IO.StringWriter = New IO.StringWriter()
                    Dim transform = New Xml.Xsl.XslCompiledTransform()
                    Dim wr = New Xml.XmlTextWriter(writer)
                    transform.Load(file_agenda, Nothing, New UserXmlResolver)

                    ' The report XML is built for the procedure alone; both other ids are
                    ' Guid.Empty.
                    transform.Transform(OMGenerator.CreateActionReportXml(ManProcID, Guid.Empty, Guid.Empty), Nothing, wr)
                    rtx.LoadXml(writer.ToString)
                End If
            End If

            Return rtx
        End Function

        ''' <summary>
        ''' For each creditor not yet in agendaParticipants, walks the agenda. For every agenda item
        ''' it prepares, it creates a generator and a dedicated parameter table, appending one entry
        ''' to each of the three lists together. With a participant list it also records the agenda
        ''' numbers each creditor takes part in. These lists are the input to
        ''' GenerateAndOpenPackageDocuments.
        ''' </summary>
        Public Shared Sub GenerateParamsForBulletins(ByVal _ManProcID As Guid, _
                                            ByVal _ManagerID As Guid, _
                                            ByVal _ProcedureID As Guid, _
                                            ByVal _DeptorID As Guid, _
                                            ByVal _ActionID As Guid, _
                                            ByVal list_agenda As IList, _
                                            ByVal paramCacheTemp As InternalDS, _
                                            ByVal contacts As ArrayList, _
                                            ByRef list_document_id As ArrayList, _
                                            ByRef list_gen As ArrayList, _
                                            ByRef list_params As ArrayList, _
                                            ByRef agendaParticipants As Dictionary(Of Guid, List(Of String)), _
                                            Optional ByVal isOnlyAgenda As Boolean = False, _
                                            Optional ByVal participantList As List(Of GARTARO.Model.Assembly.AssemblyParticipant) = Nothing)


            For Each creditorGuid As Guid In contacts
                ' Creditors already in the dictionary, from duplicates in contacts or from earlier
                ' calls, are skipped entirely.
                If Not agendaParticipants.ContainsKey(creditorGuid) Then 'Если еще нет такого кредитора
                    Dim participant As ContactDS = ContactBO.GetById(creditorGuid, Nothing)
                    Dim participants As New List(Of String) From {}

                    ' A 1-based position in list_agenda that also counts filtered-out items.
                    ' GetXMLAgenda receives it, so it must match the item's place in the full
                    ' agenda.
                    Dim index As Integer = 1
                    For Each ai As AssemblyBO.AgendaItem In list_agenda 'Бежим по всей повестке

                        ' AndAlso binds tighter than OrElse. When isOnlyAgenda is False every item
                        ' passes. When it is True, items in the agenda pass, and so do items of
                        ' the Bulletin or Represent bulletin types.
                        If (isOnlyAgenda AndAlso ai.InAgenda) OrElse Not isOnlyAgenda _
                            OrElse ai.BulletinType = DBCommon.BulletinTypes.Bulletin OrElse ai.BulletinType = DBCommon.BulletinTypes.Represent Then

                            ' Without a participant list, every passing item is prepared for every
                            ' creditor, but no numbers are recorded, so the creditor is not added
                            ' to the dictionary.
                            Dim mustPrepare As Boolean = participantList Is Nothing

                            If Not mustPrepare AndAlso participant.Contact.Count > 0 Then
                                Dim currentContact As AssemblyParticipant = participantList.Cast(Of AssemblyParticipant)() _
                                    .FirstOrDefault(Function(x) x.ID = creditorGuid)
                                ' A creditor counts only with a positive total of ordinary and
                                ' pledged claims.
                                If currentContact IsNot Nothing AndAlso currentContact.ClaimSum + currentContact.ClaimPawnSum > 0 Then
                                    ' Read as (not secured-vote AndAlso ClaimSum > 0) OrElse
                                    ' secured-vote. ClaimSum 0 with pledged 500 qualifies only for
                                    ' items with secured creditor votes. ClaimSum 100 qualifies
                                    ' for all items.
                                    If Not ai.IsWithSecuredCreditorVotes AndAlso currentContact.ClaimSum > 0 OrElse ai.IsWithSecuredCreditorVotes Then
                                        participants.Add(ai.Number)
                                        mustPrepare = True
                                    End If
                                End If
                            End If


                            If mustPrepare Then
                                Dim ld_doc_id = DBCommon.GetDocumentIdByBylletin(ai.BulletinType, ai.IdBulletinUser)
                                ' A fresh copy per item keeps creditor and agenda values from
                                ' leaking into the shared template or into other items.
                                Dim tempParamCache As InternalDS = paramCacheTemp.Copy
                                Dim gen = New DocumentGenerator(ld_doc_id, _ManProcID, _ManagerID, _ProcedureID, _DeptorID, _ActionID, Guid.Empty, False)
                                gen.PrepareParameters(ld_doc_id)

                                ' Generator parameters are added only when their param_id is
                                ' missing from the copy, so values already in paramCacheTemp take
                                ' precedence.
                                For Each paramRow As InternalDS.PropsRow In gen.Params
                                    If Not PropsBO.IsParamID(tempParamCache.Props, paramRow.param_id) _
                                        Then tempParamCache.Merge(New InternalDS.PropsRow() {paramRow})
                                Next
                                tempParamCache.Props.DefaultView.RowFilter = "visible=True"
                                tempParamCache.Props.DefaultView.Sort = "datasource,dataname"
                                ' Creditor values are set first, then agenda and representative
                                ' values, all on the same copied table.
                                SetParamsForCreditor(creditorGuid, tempParamCache.Props)
                                SetParamsForAgendaAndRepr(_ManProcID, creditorGuid, tempParamCache.Props, ai, ld_doc_id)
                                ' When this fixed parameter exists, it receives the agenda XML for
                                ' the current assembly at this item's position.
                                Dim propsRow As InternalDS.PropsRow = PropsBO.FindPropsRow(tempParamCache.Props, ConvertLongToGuid(300))
                                If propsRow IsNot Nothing Then
                                    Dim assemblyService As GARTARO.Model.Assembly.Interfaces.IAssemblyDocService = New GARTARO.Model.Assembly.AssemblyDocService()
                                    Dim assemblyID = AssemblyBO.GetCurrentAssemblyWithoutType(_ManProcID).assembly_id
                                    propsRow.value = assemblyService.GetXMLAgenda(assemblyID, index)
                                End If
                                ' The three appends must stay together. Consumers pair entries by
                                ' index, and a skipped append would shift every later document
                                ' onto the wrong generator or parameters.
                                list_document_id.Add(ld_doc_id)
                                list_gen.Add(gen)
                                list_params.Add(tempParamCache.Props.Copy)
                            End If
                        End If
                        index += 1
                    Next

                    ' Only creditors with at least one recorded agenda number enter the
                    ' dictionary.
                    If participants.Count > 0 Then
                        agendaParticipants.Add(creditorGuid, participants)
                    End If
                End If

            Next
        End Sub

        ''' <summary>
        ''' Fills the creditor, agenda and representative parameters for each contact in turn on one
        ''' shared copy of props. After each contact it appends a snapshot to params and the
        ''' contact's name to contactsName, in the same order. Rows not rewritten for a contact keep
        ''' the previous contact's values.
        ''' </summary>
        Public Shared Sub SetParamsForAgendaAndRepr(ByVal _ManProcID As Guid, _
                             ByVal contactsId As ArrayList, _
                             ByVal props As InternalDS, _
                             ByVal agenda As AssemblyBO.AgendaItem, _
                             ByVal document_id As Guid, _
                             ByRef params As ArrayList, _
                             ByRef contactsName As ArrayList)
            Dim tempParamCache As InternalDS = props.Copy
            Dim contact_id As Guid
            For Each itm In contactsId
                contact_id = CType(itm, Guid)
                contactsName.Add(SetParamsForCreditor(contact_id, tempParamCache.Props))
                SetParamsForAgendaAndRepr(_ManProcID, contact_id, tempParamCache.Props, agenda, document_id)
                params.Add(tempParamCache.Props.Copy)
            Next
        End Sub

        ''' <summary>
        ''' Fills agenda parameter rows when agenda is given. It fills representative rows only when
        ''' a current assembly exists for the assembly type derived from the document's group. Each
        ''' lookup that finds no row leaves that parameter untouched.
        ''' </summary>
        Public Shared Sub SetParamsForAgendaAndRepr(ByVal _ManProcID As Guid, _
                                     ByVal contact_id As Guid, _
                                     ByVal props As InternalDS.PropsDataTable, _
                                     ByVal agenda As AssemblyBO.AgendaItem, _
                                     ByVal document_id As Guid)
            'Парметры повестки
            Dim propsRow As InternalDS.PropsRow = Nothing
            If agenda IsNot Nothing Then
                propsRow = PropsBO.FindPropsRowWithIntTail(props, "agenda.result", "result", "agenda")
                If propsRow IsNot Nothing Then propsRow.value = agenda.Result

                propsRow = PropsBO.FindPropsRowWithIntTail(props, "agenda.type", "type", "agenda")
                If propsRow IsNot Nothing Then propsRow.value = DBCommon.BulletinName(agenda.BulletinType, agenda.IdBulletinUser)

                propsRow = PropsBO.FindPropsRowWithIntTail(props, "agenda.number", "number", "agenda")
                If propsRow IsNot Nothing Then propsRow.value = agenda.Number

                propsRow = PropsBO.FindPropsRowWithIntTail(props, "agenda.name", "name", "agenda")
                If propsRow IsNot Nothing Then propsRow.value = agenda.Title

                propsRow = PropsBO.FindPropsRowWithIntTail(props, "agenda.table_variants", "table_variants", "agenda")
                If propsRow IsNot Nothing Then propsRow.value = AssemblyBO.GetAgendaVariants(agenda)
            End If
            'Параметры представителей
            Dim curAssemblyID As Guid
            Dim asmType As AssemblyType
            asmType = DocumentBO.GetAssemblyTypeByDocumentGroup(document_id)
            ' The assembly type comes from the document's group, so bulletins of different groups
            ' can read different assemblies.
            curAssemblyID = AssemblyBO.GetCurrentAssemblyID(_ManProcID, asmType)

            If curAssemblyID <> Guid.Empty Then
                Dim assembly = New GARTARO.Model.Assembly.AssemblyAdapter(curAssemblyID)
                Dim data = assembly.Участники
                Dim row As AssemblyRepresentativeDS.AssemblyRepresentativeRow = Nothing
                ' Takes the first voting representative whose repr_id equals the contact. If none
                ' exists, row stays Nothing and the text fields below are set to empty strings.
                For Each itm As AssemblyRepresentativeDS.AssemblyRepresentativeRow In data.AssemblyRepresentative
                    If itm.repr_id = contact_id AndAlso itm._canvote Then
                        row = itm
                        Exit For
                    End If
                Next

                propsRow = PropsBO.FindPropsRowWithIntTail(props, "representative.name", "name", "representative")
                If propsRow IsNot Nothing Then
                    If row IsNot Nothing Then
                        propsRow.value = row.name
                    Else
                        propsRow.value = ""
                    End If
                End If

                propsRow = PropsBO.FindPropsRowWithIntTail(props, "representative.address", "address", "representative")
                If propsRow IsNot Nothing Then
                    If row IsNot Nothing Then
                        propsRow.value = row.address
                    Else
                        propsRow.value = ""
                    End If
                End If

                propsRow = PropsBO.FindPropsRowWithIntTail(props, "representative.passport", "passport", "representative")
                If propsRow IsNot Nothing Then
                    If row IsNot Nothing Then
                        propsRow.value = row.passport
                    Else
                        propsRow.value = ""
                    End If
                End If

                propsRow = PropsBO.FindPropsRowWithIntTail(props, "representative.document", "document", "representative")
                If propsRow IsNot Nothing Then
                    If row IsNot Nothing Then
                        propsRow.value = row.document
                    Else
                        propsRow.value = ""
                    End If
                End If

                propsRow = PropsBO.FindPropsRowWithIntTail(props, "representative.status", "status", "representative")
                If propsRow IsNot Nothing Then
                    If row IsNot Nothing Then
                        propsRow.value = AssemblyRepresentativeBO.GetTextStatus(CType(row.status, StatusRepr), row.custom_status)
                    Else
                        propsRow.value = ""
                    End If
                End If

                propsRow = PropsBO.FindPropsRowWithIntTail(props, "representative.summa", "summa", "representative")
                If propsRow IsNot Nothing Then
                    ' The sum and percentage depend only on contact_id being non-empty, not on a
                    ' voting representative having been found.
                    If contact_id <> Guid.Empty Then
                        propsRow.value = Util.FormatCurrency(AssemblyBO.GetReprSumma(_ManProcID, curAssemblyID, contact_id))
                    Else
                        propsRow.value = ""
                    End If
                End If
                propsRow = PropsBO.FindPropsRowWithIntTail(props, "representative.percent", "percent", "representative")
                If propsRow IsNot Nothing Then
                    If contact_id <> Guid.Empty Then
                        Dim args = New RegistryTotalsArgs(_ManProcID)
                        ' FormatPercent multiplies by 100 and keeps three decimals. A share of
                        ' 0.12345 is written as "12.345%", with separators from the current
                        ' culture.
                        propsRow.value = FormatPercent(AssemblyRepresentativeBO.GetReprPercent(args, curAssemblyID, contact_id), 3)
                    Else
                        propsRow.value = ""
                    End If
                End If

            End If
        End Sub

        ''' <summary>
        ''' Builds a small XML fragment, Creditor containing Name and ID in CDATA sections, and
        ''' stores it in one fixed parameter with cdata cleared. It puts the plain full name in
        ''' another. Returns the full name, or an empty string when the contact does not exist, in
        ''' which case no row is changed.
        ''' </summary>
        Public Shared Function SetParamsForCreditor(ByVal contact_id As Guid, _
                                 ByVal props As InternalDS.PropsDataTable) As String

            Dim fullName = String.Empty
            Dim propsRow As InternalDS.PropsRow = Nothing
            Dim dataContact = ContactBO.GetById(contact_id, Nothing)
            If (dataContact.Contact.Count > 0) Then
                Dim contact As ContactDS.ContactRow = dataContact.Contact(0)
                Dim creditorNodes As Xml.XmlNode
                Dim xmlCreditor As Xml.XmlDocument = New Xml.XmlDocument()
                creditorNodes = xmlCreditor.AppendChild(xmlCreditor.CreateElement("Creditor"))
                ' Replacing "]]>" with "]] >" keeps a name such as "A]]>B" from closing the CDATA
                ' section early.
                creditorNodes.AppendChild(xmlCreditor.CreateElement("Name")).AppendChild(xmlCreditor.CreateCDataSection(ContactBO.GetFullName(contact).Replace("]]>", "]] >")))
                fullName = ContactBO.GetFullName(contact)
                creditorNodes.AppendChild(xmlCreditor.CreateElement("ID")).AppendChild(xmlCreditor.CreateCDataSection(contact.contact_id.ToString.Replace("]]>", "]] >")))

                propsRow = PropsBO.FindPropsRow(props, ConvertLongToGuid(316))
                If propsRow IsNot Nothing Then
                    propsRow.value = xmlCreditor.OuterXml
                    propsRow.cdata = False
                End If

                propsRow = PropsBO.FindPropsRow(props, ConvertLongToGuid(509))
                If propsRow IsNot Nothing Then
                    propsRow.value = fullName
                End If

            End If
            Return fullName
        End Function

#End Region

    End Class
End Namespace
