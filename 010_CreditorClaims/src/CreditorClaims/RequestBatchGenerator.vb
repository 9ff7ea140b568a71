' Turns a batch of HTML request documents into files in requestData.pathToSave by driving Word
' through late-bound COM. GenerateRequests starts Word and has Dimension rewrite each HTML body so
' any manager-signature placeholder becomes a shape tag backed by a PNG in a temp folder. It then
' writes each body to a temp .html file, opens it in Word and has SaveToPdF export it, either as
' one package file or as one file per document. The wordApp and doc fields carry the Word session
' across these calls, and doc holds the document opened most recently, which SaveToPdF exports.
' Afterwards Word is unloaded and the temp files and image folder are deleted.
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Threading
Imports GALRIRIX.GARTARO.Analytics
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Common.CS
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Reports

Namespace CreditorClaims
Public Class RequestBatchGenerator
    Private ReadOnly log As log4net.ILog = log4net.LogManager.GetLogger(GetType(RequestBatchGenerator))
    Private ReadOnly doclog As log4net.ILog = GALRIRIX.GARTARO.Common.OptimizationLog.Log
    Private ReadOnly _ownerWin As System.Windows.Forms.IWin32Window
    ReadOnly _CaseHistoryControlID As Guid
    ReadOnly _deptorId As Guid
    ''' <summary>
    ''' Short debtor name from DeptorBO.GetShortDebtorName. It goes into the package file name and
    ''' the output folder name.
    ''' </summary>
    Private _sdefparamFIO As String
    ''' <summary>
    ''' Set in the constructor from the role argument. It picks the file-name prefix and the
    ''' analytics label, and it turns on the spouse naming branch.
    ''' </summary>
    Private ReadOnly _packageActionType As PartyRole = PartyRole.Debtor
    Private ReadOnly _MActions As Boolean = False
    Private ReadOnly _actionType As String
    ''' <summary>
    ''' Late-bound Word.Application instance. It is created in GenerateRequests and shared by
    ''' OpenHtmlInWord, SaveToPdF and UnloadWordApp.
    ''' </summary>
    Private wordApp As Object = Nothing
    ''' <summary>
    ''' The Word document that is open now. OpenHtmlInWord replaces it for each HTML file, and
    ''' SaveToPdF saves whatever it points to.
    ''' </summary>
    Private doc As Object = Nothing

    ''' <summary>
    ''' The debtor lookup reads row 0 of the result, so debtorId must match an existing debtor or
    ''' construction throws.
    ''' </summary>
    Sub New(owner As System.Windows.Forms.IWin32Window, caseId As Guid, debtorId As Guid, role As PartyRole,
            Optional isBankRequests As Boolean = False)

        _ownerWin = owner
        _CaseHistoryControlID = caseId
        _deptorId = debtorId
        _packageActionType = role
        _MActions = isBankRequests
        _actionType = GetName()

        Dim debtor = DeptorBO.GetById(_deptorId).Deptor(0)
        _sdefparamFIO = DeptorBO.GetShortDebtorName(debtor)
    End Sub

    ''' <summary>
    ''' requestData is late-bound and must expose docNames, content, pathToSave, openAfterSave,
    ''' saveAsOne and spouseFIO. content is either a single string or a sequence of strings.
    ''' </summary>
    Public Sub GenerateRequests(requestData As Object)
        ' Running index into docNames and the temp-path array. The writer methods advance it by
        ' reference.
        Dim k = 0
        wordApp = CreateObject("Word.Application")
        If wordApp Is Nothing Then
            Throw New Exception
        End If
        Try
            ' Must run before any file is written, because it swaps content for the
            ' signature-rewritten HTML and saves the PNG that this HTML points to. If it fails,
            ' Word is released and the progress window is closed before the exception propagates.
            Dimension(requestData)
        Catch
            UnloadWordApp(doc, wordApp)
            Progress.CloseP()
            Throw
        End Try
        Dim newArray() As String
        ' Same folder name that ReWriteImageTag builds (GetFileName() plus "_files"), so the
        ' signature image folder is removed by DeleteTempFiles.
        Dim tempColder = IO.Path.Combine(IO.Path.GetTempPath, GetFileName() & "_files")
        ' This gives docNames.Count + 2 slots. Temp HTML paths fill the slots from 0 up, and slot
        ' docNames.Count holds the image folder. Any unused slot stays Nothing, and
        ' DeleteTempFiles skips it because File.Exists and Directory.Exists return False for it.
        ReDim newArray(requestData.docNames.Count + 1)
        newArray(requestData.docNames.Count) = tempColder

        Progress.ShowMessage(String.Format("Путь до сохраненных файлов:" & vbCrLf & "{0}", requestData.pathToSave))
        Progress.ShowMessage("Создаём объект Word.Application..")

        If requestData.saveAsOne Then
            GoogleAnalytics.Instance().SendAction("Пакетная генерация запросов", "Сохранить в PDF", $"{_actionType}, Одним файлом")
            pdfWriteOneFile(newArray, requestData, k)
        Else
            GoogleAnalytics.Instance().SendAction("Пакетная генерация запросов", "Сохранить в PDF", $"{_actionType}, Отдельными файлами")
            pdfWriteFiles(newArray, requestData, k)
        End If
        ' Runs even when a writer returned early after the user cancelled an overwrite, so Word is
        ' always quit before the temp files are removed.
        UnloadWordApp(doc, wordApp)
        DeleteTempFiles(newArray)
        Progress.CloseP()
        If requestData.openAfterSave Then
            Process.Start(requestData.pathToSave)
        End If
    End Sub
    ''' <summary>
    ''' Writes the whole content as one HTML file and one package file. The base name is
    ''' "Пакет_запросов", then a spouse or debtor part, then today's date as eight digits with the
    ''' dots removed. Every error, including a rethrow from OpenHtmlInWord, is only logged and shown
    ''' here.
    ''' </summary>
    Private Sub pdfWriteOneFile(tempPaths() As String, requestData As Object, ByRef k As Integer)
        Dim textInFile As New System.Text.StringBuilder
        Try
            textInFile.Append("Пакет_запросов")

            ' For a spouse package with a name given, the name is declined into Padezh.Datelny.
            ' For a three-word result "A B C" the name part becomes "_по_A_BC_". Otherwise the
            ' debtor name is added after "_для_".
            If _packageActionType = PartyRole.Spouse AndAlso Not String.IsNullOrEmpty(requestData.spouseFIO) Then
                textInFile.Append("_по_")
                Dim spouseFIO As String = requestData.spouseFIO
                Dim analysis = New Slepov.Russian.Morpher.Склонятель().Проанализировать(requestData.spouseFIO)
                If analysis IsNot Nothing Then
                    Dim isFIO As Boolean = analysis.ЯвляетсяФИО
                    Dim gender As Boolean = CBool(analysis.РодЧисло)
                    ' IIf evaluates both arguments, so both declension helpers run. Only the one
                    ' matching ЯвляетсяФИО is kept.
                    spouseFIO = IIf(isFIO, GALRIRIX.GARTARO.Common.ExclusionWordsName.GetFIOToPadezh(requestData.spouseFIO, Padezh.Datelny, gender), GALRIRIX.GARTARO.Common.StringUtils.GetTextToPadezh(requestData.spouseFIO, Padezh.Datelny))
                End If
                Dim elt = spouseFIO.Split(" "c)
                If elt.Length > 0 Then
                    textInFile.AppendFormat("{0}_", elt(0))
                End If
                If elt.Length > 1 AndAlso Not String.IsNullOrWhiteSpace(elt(1)) Then
                    ' Only the first letters of the second and third words are kept. Blank words
                    ' are skipped, which prevents Substring from failing on an empty string.
                    textInFile.Append(elt(1).Substring(0, 1))
                End If
                If elt.Length > 2 AndAlso Not String.IsNullOrWhiteSpace(elt(2)) Then
                    textInFile.Append(elt(2).Substring(0, 1))
                End If
                textInFile.Append("_")
            Else
                textInFile.AppendFormat("_для_{0}_", Util.NormalizeFileNameWithSpacesDots(_sdefparamFIO))
            End If
            textInFile.Append(DateTime.Now.ToString("dd.MM.yyyy").Replace(".", ""))
            Dim tempPath = IO.Path.Combine(IO.Path.GetTempPath, $"{textInFile}.html")
            Progress.ShowMessage($"Создаем временный файл{vbCrLf}{textInFile}.html")
            tempPaths(k) = tempPath
            ' The temp file is removed before it is rewritten. The StreamWriter overwrites it
            ' anyway because append is False.
            If IO.File.Exists(tempPath) Then
                IO.File.Delete(tempPath)
            End If
            doclog.InfoFormat("Начали запись файла {0}", tempPath)
            Using streamWriter As StreamWriter = New StreamWriter(tempPath, False, Text.Encoding.UTF8, 65536)
                streamWriter.Write(requestData.content)
            End Using
            doclog.InfoFormat("Завершили запись файла {0}", tempPath)
            doclog.InfoFormat("Начали открытие файла в Word {0}", tempPath)
            OpenHtmlInWord(tempPath)
            doclog.InfoFormat("Завершили открытие файла в Word {0}", tempPath)
            ' The package file keeps the temp HTML base name and is placed in pathToSave.
            Dim filetopdf = IO.Path.Combine(CStr(requestData.pathToSave), Path.GetFileNameWithoutExtension(tempPath) & ".pdf")
            Progress.ShowMessage($"Создаем PDF файл{vbCrLf}{Path.GetFileNameWithoutExtension(filetopdf) & ".pdf"}")
            If IO.File.Exists(filetopdf) Then
                ' If a package of the same name exists and the user cancels, nothing is saved, but
                ' the temp file is still deleted later.
                If Alert.OkCancel(_ownerWin, "Пакет документов сохранялся ранее, предыдущие документы будут заменены новыми") Then
                    SaveToPdF(filetopdf, tempPath)
                End If
            Else
                SaveToPdF(filetopdf, tempPath)
            End If
        Catch ex As Exception
            Progress.ShowMessage($"Произошла ошибка при сохранении {textInFile.ToString}")
            log.Error($"Произошла ошибка при сохранении {textInFile.ToString}", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a per-document output path. The temp HTML base name is normalised and gets "_" plus
    ''' the date as eight digits. Because the temp name already carries the spouse suffix, the
    ''' output name does too.
    ''' </summary>
    Private Function GetNamePDF(htmlPath As String, folderPath As String) As String
        Dim filename As String
        filename = System.IO.Path.GetFileNameWithoutExtension(htmlPath)
        filename = Util.NormalizeFileNameWithSpacesDots(filename)
        filename = $"{filename}_{DateTime.Now.ToString("dd.MM.yyyy").Replace(".", "")}"
        Return IO.Path.Combine(folderPath, filename & ".pdf")

    End Function
    ''' <summary>
    ''' Writes one HTML file and one output file per entry in content. Entry k is named from
    ''' docNames(k), so docNames needs at least as many entries as content. An entry that fails, for
    ''' example from a missing name, is logged, and the loop moves on to the next one.
    ''' </summary>
    Private Sub pdfWriteFiles(tempPaths() As String, requestData As Object, ByRef k As Integer)
        ' Becomes True once the user agrees to overwrite. After that, later existing files are
        ' replaced without asking again.
        Dim thermometrSave = False
        Dim textInFile As New System.Text.StringBuilder
        ' Same spouse suffix as in pdfWriteOneFile, but without the date and the trailing
        ' underscore. The date is added later by GetNamePDF.
        If _packageActionType = PartyRole.Spouse AndAlso Not String.IsNullOrEmpty(requestData.spouseFIO) Then
            textInFile.Append("_по_")
            Dim spouseFIO As String = requestData.spouseFIO
            Dim analysis = New Slepov.Russian.Morpher.Склонятель().Проанализировать(requestData.spouseFIO)
            If analysis IsNot Nothing Then
                Dim isFIO As Boolean = analysis.ЯвляетсяФИО
                Dim gender As Boolean = CBool(analysis.РодЧисло)
                spouseFIO = IIf(isFIO, GALRIRIX.GARTARO.Common.ExclusionWordsName.GetFIOToPadezh(requestData.spouseFIO, Padezh.Datelny, gender), GALRIRIX.GARTARO.Common.StringUtils.GetTextToPadezh(requestData.spouseFIO, Padezh.Datelny))
            End If
            Dim elt = spouseFIO.Split(" "c)
            If elt.Length > 0 Then
                textInFile.AppendFormat("{0}_", elt(0))
            End If
            If elt.Length > 1 AndAlso Not String.IsNullOrWhiteSpace(elt(1)) Then
                textInFile.Append(elt(1).Substring(0, 1))
            End If
            If elt.Length > 2 AndAlso Not String.IsNullOrWhiteSpace(elt(2)) Then
                textInFile.Append(elt(2).Substring(0, 1))
            End If
        End If
        For Each s As String In requestData.content
            Dim fileNameInPath As String = String.Empty
            Try
                fileNameInPath = Util.NormalizeFileNameWithSpacesDots(requestData.docNames(k))
                Dim tempPath = IO.Path.Combine(IO.Path.GetTempPath, $"{fileNameInPath}{textInFile}.html")
                Progress.ShowMessage($"Создаем временный файл {fileNameInPath}{textInFile}.html")
                tempPaths(k) = tempPath
                If IO.File.Exists(tempPath) Then
                    IO.File.Delete(tempPath)
                End If
                doclog.InfoFormat("Начали запись файла {0}", tempPath)
                Using streamWriter As StreamWriter = New StreamWriter(tempPath, False, Text.Encoding.UTF8, 65536)
                    streamWriter.Write(s)
                End Using
                doclog.InfoFormat("Завершили запись файла {0}", tempPath)
                doclog.InfoFormat("Начали открытие файла в Word {0}", tempPath)
                OpenHtmlInWord(tempPath)
                doclog.InfoFormat("Завершили открытие файла в Word {0}", tempPath)
                Dim filetopdf = GetNamePDF(tempPath, requestData.pathToSave)
                Progress.ShowMessage($"Создаем PDF файл {Path.GetFileNameWithoutExtension(filetopdf) & ".pdf"}")

                ' The question is asked at most once per batch. Cancelling leaves the whole loop,
                ' and files already saved in this run stay on disk.
                If IO.File.Exists(filetopdf) AndAlso thermometrSave = False Then
                    If Alert.OkCancel(_ownerWin, "Пакет документов сохранялся ранее, предыдущие документы будут заменены новыми. Продолжить?") Then
                        thermometrSave = True
                    Else
                        Return
                    End If
                End If
                ' Saves when overwriting was approved or the target does not exist yet. An
                ' existing file is never touched without approval.
                If thermometrSave OrElse Not IO.File.Exists(filetopdf) Then SaveToPdF(filetopdf, tempPath)
            Catch ex As Exception
                Progress.ShowMessage($"Произошла ошибка при сохранении {fileNameInPath}")
                log.Error($"Произошла ошибка при сохранении {fileNameInPath}", ex)
            End Try
            ' k advances even after a failed entry, so docNames and tempPaths stay in step with
            ' the content enumeration.
            k += 1
        Next
    End Sub
    ''' <summary>
    ''' Only one document is kept open. The previous one is closed without saving and its COM
    ''' reference is released before the next HTML file is opened read-only and hidden as a web
    ''' page.
    ''' </summary>
    Private Sub OpenHtmlInWord(htmlPath As String)
        Try
            If doc IsNot Nothing Then
                doc.Close(False)
                If System.Runtime.InteropServices.Marshal.IsComObject(doc) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(doc)
                doc = Nothing
            End If
            ' Opening with NoEncodingdialog and ConfirmConversions off keeps Word from showing
            ' prompts while it runs in the background.
            doc = wordApp.Documents.Open(FileName:=htmlPath, ConfirmConversions:=False, [ReadOnly]:=True, AddToRecentFiles:=False,
                                                           Revert:=True, Visible:=False, OpenAndRepair:=False,
                                                           NoEncodingdialog:=True, DocumentDirection:=Word.WdDocumentViewDirection.wdDocumentViewLtr,
                                                           Format:=Word.WdOpenFormat.wdOpenFormatWebPages)
        Catch ex As Exception
            Progress.ShowMessage($"Не удалось открыть {Path.GetFileName(htmlPath)} в Word")
            log.Error("Произошла ошибка при открытии html в Word", ex)
            ' Rethrown so that the caller's Try skips the save for this file instead of exporting
            ' the previous document.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Saves the current doc to pdfPath with SaveAs and format code 17. fileList is used only in
    ''' messages. Paths over 255 characters are shortened by trimming the file name so the total
    ''' comes to 253.
    ''' </summary>
    Private Sub SaveToPdF(pdfPath As String, fileList As String)
        Try
            If pdfPath.Length > 255 Then
                Dim folderpath As String
                Dim filename As String
                filename = Path.GetFileName(pdfPath)
                folderpath = Left(pdfPath, pdfPath.Length - filename.Length)
                ' Example: a 240-character folder (separator included) and a 30-character file
                ' name give overLen = 30 + 240 - 249 = 21. The name without its extension is cut
                ' to 30 - 21 = 9 characters, ".pdf" is appended, and the path becomes 240 + 13 =
                ' 253 characters.
                Dim overLen As Integer = filename.Length + folderpath.Length - 249
                If overLen <= filename.Length Then
                    ' Trimming can make the path collide with an existing file, so the overwrite
                    ' question is asked again for the shortened name.
                    filename = Left(Path.GetFileNameWithoutExtension(filename), filename.Length - overLen)
                    filename += ".pdf"
                    pdfPath = IO.Path.Combine(folderpath, filename)
                    If IO.File.Exists(pdfPath) Then
                        If Alert.OkCancel(_ownerWin, "Пакет документов сохранялся ранее, предыдущие документы будут заменены новыми") Then
                            doc.SaveAs(pdfPath, 17)
                        End If
                    Else
                        doc.SaveAs(pdfPath, 17)
                    End If
                Else
                    ' When trimming the name cannot be enough, the path is rejected. The catch
                    ' below warns the user and does not rethrow, so the batch goes on.
                    Throw New System.IO.PathTooLongException()
                End If

            Else
                doc.SaveAs(pdfPath, 17)
            End If
        Catch ex As System.IO.PathTooLongException
            Alert.Warning(_ownerWin, "Слишком длинный путь. Укажите другой путь для сохранения документов.")
            log.Error($"Не удалось создать PDF файл {Path.GetFileNameWithoutExtension(fileList) & ".pdf"}", ex)
            Progress.ShowMessage($"Не удалось создать PDF файл {Path.GetFileNameWithoutExtension(fileList) & ".pdf"}")
        Catch ex As Exception
            log.Error($"Не удалось создать PDF файл {Path.GetFileNameWithoutExtension(fileList) & ".pdf"}", ex)
            Progress.ShowMessage($"Не удалось создать PDF файл {Path.GetFileNameWithoutExtension(fileList) & ".pdf"}")
            ' Any other failure is rethrown to the writer, which logs it against the current file.
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' The parameters shadow the fields, so the assignments to Nothing below clear only the locals.
    ''' If no document was ever opened, doc.Close fails, and that failure is only logged before Word
    ''' is quit.
    ''' </summary>
    Private Sub UnloadWordApp(ByVal doc As Object, ByVal wordApplication As Object)
        Progress.ShowMessage("Выгружаем объект Word.Application..")
        Try
            doc.Close()
        Catch ex As Exception
            log.Error("Не удалось закрыть документ word после сохранения запросов в pdf", ex)
        End Try
        If doc IsNot Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(doc) Then
            System.Runtime.InteropServices.Marshal.ReleaseComObject(doc)
        End If
        doc = Nothing

        Try
            wordApplication.Quit()
        Catch ex As Exception
            log.Error("Не удалось закрыть word application после сохранения запросов в pdf", ex)
        End Try
        If wordApplication IsNot Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(wordApplication) Then
            System.Runtime.InteropServices.Marshal.ReleaseComObject(wordApplication)
        End If
        wordApplication = Nothing

    End Sub
    ''' <summary>
    ''' Entries are temp HTML files or the image folder, and the folder is deleted recursively. Each
    ''' entry is handled on its own, so one failure does not stop the others.
    ''' </summary>
    Private Sub DeleteTempFiles(tempPaths() As String)
        'удаляем временные файлы
        For Each item As String In tempPaths
            Try
                If File.Exists(item) Then
                    Progress.ShowMessage("Удаляем временные файлы..")
                    File.Delete(item)
                ElseIf Directory.Exists(item) Then
                    Progress.ShowMessage("Удаляем временные файлы..")
                    Directory.Delete(item, True)
                End If
            Catch ex As Exception
                log.Error($"Не удалось удалить {item}..", ex)
                Progress.ShowMessage($"Не удалось удалить {item}..")
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Looks for a free file name by adding "(n)" before the extension, trying 1, 2 and so on until
    ''' no file by that name exists.
    ''' </summary>
    Private Function CheckIfDocIsSaved(filePath As String) As String
        Dim count As Integer = 0
        Dim fileNameOnly As String = System.IO.Path.GetFileNameWithoutExtension(filePath)
        Dim extension As String = System.IO.Path.GetExtension(filePath)
        Dim path As String = System.IO.Path.GetDirectoryName(filePath)
        Dim newFullPath As String = filePath
        Do While System.IO.File.Exists(newFullPath)
            Dim tempFileName As String = String.Format("{0}({1})", fileNameOnly, System.Math.Max(System.Threading.Interlocked.Increment(count), count - 1))
            newFullPath = System.IO.Path.Combine(path, tempFileName + extension)
        Loop
        Return newFullPath
    End Function

    Public Function FolderExists(folderPath As String) As Boolean
        Return Directory.Exists(folderPath)
    End Function

    ''' <summary>
    ''' Asks the user before creating the folder. A creation error is shown and logged, and the
    ''' result comes from checking the folder again afterwards, so it is False whenever creation
    ''' failed.
    ''' </summary>
    Public Function EnsureFolderExists(folderPath As String) As Boolean
        If Alert.OkCancel(_ownerWin, $"Папки с названием {Path.GetFileName(folderPath)} не существует. Создать и продолжить?") Then
            Try
                Directory.CreateDirectory(folderPath)
            Catch ex As Exception
                Dim errText = $"Не удалось создать путь {folderPath}"
                Alert.ErrorMessage(_ownerWin, ex)
                log.Error(errText, ex)

            End Try
            Return Directory.Exists(folderPath)
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Label sent with the analytics events. The bank flag wins over the role, and a role not
    ''' listed gives an empty label.
    ''' </summary>
    Private Function GetName() As String
        Dim packageName As String
        If _MActions Then
            packageName = "пакет запросов в банки"
        Else
            Select Case _packageActionType
                Case PartyRole.Debtor
                    packageName = "пакет запросов в КО"
                Case PartyRole.Spouse
                    packageName = "пакет запросов по супругам"
                Case PartyRole.Subsidiary
                    packageName = "пакет запросов по КДЛ"
                Case Else
                    packageName = String.Empty
            End Select
        End If
        Return packageName
    End Function

    ''' <summary>
    ''' Prefix shared by the temp image folder and the output folder. Roles other than Spouse and
    ''' Subsidiary fall back to "Запросы".
    ''' </summary>
    Private Function GetFileName() As String
        Dim prefixPackage As String = String.Empty
        Select Case _packageActionType
            Case PartyRole.Spouse
                prefixPackage = "Запросы_по_супругам"
            Case PartyRole.Subsidiary
                prefixPackage = "Запросы_субсидиарная_ответственность"
            Case Else
                prefixPackage = "Запросы"
        End Select
        Return prefixPackage
    End Function
    Private Function GetFileNameBank() As String
        Return "Запросы_в_банк"

    End Function
    ''' <summary>
    ''' Creates, if needed, a folder under the case's outcomes path named prefix, then debtor name,
    ''' then date. Example: a debtor package gives "Запросы_&lt;name&gt;_" followed by eight date
    ''' digits. Bank packages use "Запросы_в_банк" as the prefix.
    ''' </summary>
    Public Function CreateOutputFolder() As String
        Dim path = FileStorageBO.GetOutcomesPath(_CaseHistoryControlID)
        Dim fileName As New Text.StringBuilder
        If _MActions Then
            fileName.AppendFormat("{0}_", GetFileNameBank)
        Else
            fileName.AppendFormat("{0}_", GetFileName)
        End If
        fileName.AppendFormat("{0}_", Util.NormalizeFileNameWithSpacesDots(_sdefparamFIO))
        fileName.Append(DateTime.Now.ToString("dd.MM.yyyy").Replace(".", ""))
        path = IO.Path.Combine(path, fileName.ToString)
        If Not IO.Directory.Exists(path) Then
            IO.Directory.CreateDirectory(path)
        End If
        Return IIf(String.IsNullOrEmpty(path), String.Empty, path)
    End Function

    Public Sub OpenFile(filePath As String)
        Process.Start(filePath)
    End Sub
    ''' <summary>
    ''' ByRef lets the caller's requestData be replaced by a typed DocumentExport whose content is
    ''' the rewritten HTML: a List(Of String) when content was a sequence, otherwise a single
    ''' String. The other fields are copied across unchanged.
    ''' </summary>
    Private Sub Dimension(ByRef requestData As Object)
        'Переводим в generic дженерик
        Dim isArray As Boolean
        ' Any content that is not a String is treated as an enumerable of strings.
        isArray = (Not TypeOf requestData.content Is String)
        Dim filepath As New List(Of String)
        If isArray Then
            For Each s As String In requestData.content
                ' Each document is rewritten separately with a 110 by 110 bound. Every call saves
                ' the same PNG and manifest again into the shared temp folder.
                filepath.Add(ReWriteImageTag(110, 110, s))
            Next
            requestData = New CardIndex.DocumentExport(Of Object, List(Of String), Object, Object, Object, Object)(requestData.docNames, filepath, requestData.pathToSave, requestData.openAfterSave, requestData.saveAsOne, requestData.spouseFIO)
            Return
        End If
        requestData = New CardIndex.DocumentExport(Of Object, String, Object, Object, Object, Object)(requestData.docNames, ReWriteImageTag(110, 110, requestData.content), requestData.pathToSave, requestData.openAfterSave, requestData.saveAsOne, requestData.spouseFIO)
    End Sub

    ''' <summary>
    ''' Replaces the signature markers in html with a Word shape tag sized to fit maxWidth by
    ''' maxHeight, saving the image next to the temp HTML files. The html is returned unchanged when
    ''' there is no marker or the manager has no signature image.
    ''' </summary>
    Private Function ReWriteImageTag(maxWidth As Integer, maxHeight As Integer, html As String) As String
        ' Without Singleline, "." does not cross line breaks, so only a signature container that
        ' opens and closes its div on one line is matched. The lazy group stops at the first
        ' closing div.
        Dim regexSignContainer = New Regex("(<div class=""manager-sign-img-container"")(.*?)(</div>)", RegexOptions.IgnoreCase Or RegexOptions.Multiline)
        Dim patternSign As String = "<img data-src='manager_sign.png'(.*?) />"
        Dim regexSign = New Regex(patternSign)
        If Not regexSignContainer.IsMatch(html) AndAlso Not regexSign.IsMatch(html) Then Return html
        Dim count As Integer = 0
        ' Takes row 0 both for the case's procedure and for its manager, so a case with a
        ' signature marker must have both rows or this throws.
        Dim manager As ManagerDS.ManagerRow = ManagerBO.GetById(ManagerProcedureBO.GetByManProcId(_CaseHistoryControlID).ManagerProcedure(0).manager_id).Manager(0)

        Dim fileName As String = GetFileName() + "_files"
        Dim tempcolder = IO.Path.Combine(IO.Path.GetTempPath, fileName)
        Dim stringsign As String = String.Empty
        If Not manager.Issign_imageNull Then
            Using ms As New MemoryStream(manager.sign_image)
                Using image = Drawing.Image.FromStream(ms)

                    Dim proportionalScaleImage As Drawing.Size = GeneratorUtil.ProportionalScaleImage(
                                            image, maxWidth, maxHeight)
                    stringsign = GeneratorUtil.CreateShapeTagById("manager_sign.png", proportionalScaleImage.Width,
                                                    proportionalScaleImage.Height,
                                                    count, tempcolder)
                    Dim patternOTitle As String = "o:title=""(.*?)"""
                    Dim pattern As Regex = New Regex(patternOTitle)
                    ' The o:title attributes are stripped from the generated tag before it is
                    ' placed in the html.
                    stringsign = pattern.Replace(stringsign, String.Empty)
                    Dim tempfilename = IO.Path.Combine(tempcolder, "manager_sign.png")
                    IO.Directory.CreateDirectory(tempcolder)
                    ' The PNG goes into the temp "_files" folder. The temp HTML files sit in the
                    ' same temp directory, so the relative references in the shape tag and links
                    ' resolve when Word opens them.
                    image.Save(tempfilename, Imaging.ImageFormat.Png)
                End Using
            End Using
        Else
            Return html
        End If
        For Each match As Match In regexSignContainer.Matches(html)
            html = html.Replace(match.Value, stringsign)
        Next
        If regexSign.Match(html).Success Then
            ' Image placeholders get a line break before the shape tag. Container divs were
            ' already replaced whole above.
            html = System.Text.RegularExpressions.Regex.Replace(html, patternSign, "<br/>" + stringsign)
        End If
        ' Declares the namespaces the shape tag uses on the root html element.
        html = System.Text.RegularExpressions.Regex.Replace(html, "<html",
                                                         "<html xmlns:v=""urn:schemas-microsoft-com:vml"" xmlns:o=""urn:schemas-microsoft-com:office:office""")
        If Not html.Contains("filelist.xml") Then
            ' The file-list and edit-data links and the VML behavior style are added only when
            ' there is a <style> tag to put them in front of and no file list is referenced yet.
            If html.Contains("<style>") Then
                Dim styleLink As String = "<link rel=""File-List"" href=""" + fileName + "\filelist.xml"">"
                styleLink = String.Concat(styleLink, "<link rel=""Edit-Time-Data"" href=""",
                                          fileName, "\editdata.mso"">")
                styleLink = String.Concat(styleLink, "<!--[if !mso]><style>v\: * {behavior:url(#default#VML);}</style><![endif]-->")
                html = System.Text.RegularExpressions.Regex.Replace(html, "<style>",
                                                                 String.Concat(styleLink, "<style>"))
            End If
        End If
        ' Writes the manifest that the inserted filelist.xml link points to, listing only the
        ' signature image.
        GeneratorUtil.WriteImageManifest(New ArrayList({"manager_sign.png"}), Guid.Empty,
                                         tempcolder, fileName)
        Return html
    End Function
End Class
End Namespace
