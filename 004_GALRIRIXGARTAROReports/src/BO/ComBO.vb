' Drives Word and Excel through late-bound COM automation to open report documents for the user,
' print them, convert them between HTML, DOC, XLS and PDF, merge several into one, and trim the
' end of a document. Each public member starts its own application instance with CreateObject and
' works on one document or workbook. Nested Finally blocks close the document, quit the
' application when nothing is left on screen, and release the COM references. Converters return
' the path they wrote, or Nothing after a failure, so callers must check the result; the Try*
' functions return a Boolean and only log. The only state shared by the methods is the logger.
Imports System.IO
Imports System.Text
Imports System.Runtime.InteropServices
Imports System.Drawing.Printing
Imports GALRIRIX.GARTARO.Common

Namespace BO

    Public Class ComBO

        ''' <summary>
        ''' Shared by every method; it receives debug progress messages and logs each caught error
        ''' together with its exception.
        ''' </summary>
        Private Shared log As log4net.ILog = log4net.LogManager.GetLogger(GetType(ComBO))


        ''' <summary>
        ''' Открывает Word документ. Указанный файл должен существовать. The optional flags are those
        ''' of Word's Documents.Open.
        ''' </summary>
        Public Shared Sub OpenWordDocument(ByVal file_name As String, Optional ByVal read_only As Boolean = False, Optional ByVal confirm_conversions As Boolean = False, Optional ByVal add_to_recent_files As Boolean = False, Optional ByVal revert As Boolean = False, Optional ByVal open_and_repair As Boolean = False, Optional ByVal password_document As String = "")
            Dim msword As Object
            msword = CreateObject("Word.Application")
            log.Debug("Получили обьект Word")
            Try
                ' A Nothing result is turned into an exception so that it reaches the outer Catch
                ' and its "could not create Word.Application" warning.
                If msword Is Nothing Then
                    Throw New Exception
                End If
                Dim worddoc As Object
                Try
                    worddoc = Nothing
                    'saving settings
                    With msword
                        ' Marking the Normal template as saved and switching alerts off keeps this
                        ' instance from stopping on save or confirmation prompts.
                        .NormalTemplate.Saved = True
                        .DisplayAlerts = False 'ответный wdAlertsNone
                    End With
                    'opening doc file
                    log.Debug("Открывается документ")

                    ' The optional parameters go to Documents.Open as named arguments, so their
                    ' defaults apply unless the caller sets them; an empty password is passed
                    ' straight through.
                    worddoc = msword.Documents.Open(FileName:=file_name, ConfirmConversions:=confirm_conversions, ReadOnly:=read_only, AddToRecentFiles:=add_to_recent_files, PasswordDocument:=password_document, Revert:=revert, OpenAndRepair:=open_and_repair)
                    log.Debug("Документ открыт")
                    ' On success the window is shown and the document activated, and Word is never
                    ' quit here. From this point the user owns the instance, and the Finally block
                    ' only drops this process's COM reference.
                    msword.Visible = True
                    worddoc.Activate()

                Catch ex As Exception
                    Alert.ShowErrorBox(ex)
                    ' Quit runs only when the document never opened, so no hidden Word instance is
                    ' left behind with nothing in it. If Open succeeded and a later step failed,
                    ' Word stays running.
                    If worddoc Is Nothing Then
                        Try
                            msword.Quit()
                        Catch
                        End Try
                    End If
                Finally
                    If Not worddoc Is Nothing Then
                        ' ReleaseComObject drops the runtime wrapper's reference; it does not
                        ' close the document the user now sees.
                        If Marshal.IsComObject(worddoc) Then Marshal.ReleaseComObject(worddoc)
                    End If
                    worddoc = Nothing
                End Try
            Catch ex As Exception
                ' Reached when the Word object is Nothing or when an exception escapes the inner
                ' block. It logs the error and shows the same installation hint whatever the
                ' cause.
                log.Error("Ошибка при открытии Word документа", ex)
                Alert.Warning(Nothing, "Ошибка при формировании документа: не удалось создать объект Word.Application." + vbCrLf + vbCrLf + "Проверьте, что Microsoft Word корректно установлен на этом компьютере.")
            Finally
                If msword IsNot Nothing Then
                    If Marshal.IsComObject(msword) Then Marshal.ReleaseComObject(msword)
                    msword = Nothing
                End If
            End Try
        End Sub

        ''' <summary>Prints the HTML file through Word; without the print dialog, on the default printer.</summary>
        Public Shared Sub PrintHtmlWordDocument(ByVal fileName As String, Optional ByVal owner As IWin32Window = Nothing, Optional ByVal showPrintDialog As Boolean = True)
            Try
                Dim msword As Object = CreateObject("Word.Application")
                If msword Is Nothing Then
                    Throw New Exception
                End If
                Try
                    Dim worddoc As Object = Nothing
                    Try
                        log.Debug("Открывается документ")
                        worddoc = msword.Documents.Open(fileName)
                        log.Debug("Документ открыт")
                        ' The .doc file is written next to the source under the same base name,
                        ' for example C:\r\rep.html becomes C:\r\rep.doc, in format 0 (Word
                        ' document) before printing.
                        Dim doc_file_name = Path.Combine(Path.GetDirectoryName(fileName), Path.GetFileNameWithoutExtension(fileName) + ".doc")
                        log.Debug("Сохраняется в формате .doc")
                        worddoc.SaveAs(doc_file_name, 0)

                        log.Debug("Печать документа")
                        ' The dialog is built even when it is not shown, because its
                        ' PrinterSettings supplies the printer name; without the dialog that name
                        ' is the default printer.
                        Dim printerDoalog As New PrintDialog()
                        ' OrElse skips ShowDialog when showPrintDialog is False; with the dialog,
                        ' Cancel skips printing but still closes the document and quits Word.
                        If Not showPrintDialog OrElse printerDoalog.ShowDialog(owner) = Windows.Forms.DialogResult.OK Then
                            ' FilePrintSetup points this Word instance at the chosen printer, and
                            ' DoNotSetAsSysDefault:=1 leaves the Windows default printer
                            ' unchanged.
                            msword.WordBasic.FilePrintSetup(Printer:=printerDoalog.PrinterSettings.PrinterName, DoNotSetAsSysDefault:=1)
                            worddoc.Activate()
                            log.Debug("Печать документа начата")
                            ' Background:=False makes PrintOut return only after the job has been
                            ' handed over, so the Close and Quit that follow in Finally do not cut
                            ' printing short.
                            worddoc.PrintOut(Background:=False)
                        End If

                    Catch ex As Exception
                        Alert.ShowErrorBox(ex)
                    Finally
                        Try
                            ' Close sits in its own Try because worddoc is still Nothing when Open
                            ' failed, and any failure here must not stop Quit and the releases
                            ' that follow.
                            worddoc.Close()
                        Catch
                        End Try
                        If worddoc IsNot Nothing Then
                            If Marshal.IsComObject(worddoc) Then Marshal.ReleaseComObject(worddoc)
                        End If
                        worddoc = Nothing
                    End Try
                Finally
                    Try
                        ' Unlike the open methods, this one always quits Word, because nothing is
                        ' left on screen for the user.
                        msword.Quit()
                    Catch
                    End Try
                    If msword IsNot Nothing Then
                        If Marshal.IsComObject(msword) Then Marshal.ReleaseComObject(msword)
                    End If
                    msword = Nothing
                End Try
            Catch ex As Exception
                log.Error("Ошибка при работе с Word.Application", ex)
                Alert.Warning(Nothing, "Ошибка при формировании документа: не удалось создать объект Word.Application." + vbCrLf + vbCrLf + "Проверьте, что Microsoft Word корректно установлен на этом компьютере.")
            End Try
        End Sub


        ''' <summary>
        ''' Works like OpenWordDocument for Excel: it opens the workbook, shows it, and hands the
        ''' visible instance to the user. Excel is quit only when the workbook could not be opened.
        ''' </summary>
        Public Shared Sub OpenExcelDocument(ByVal file_name As String)
            Dim mssheel As Object
            mssheel = CreateObject("Excel.Application")
            Dim workbook As Object = Nothing
            Try
                If mssheel Is Nothing Then
                    Throw New Exception
                End If
                Try
                    workbook = mssheel.Workbooks.Open(file_name)

                    mssheel.Visible = True
                    workbook.Activate()

                Catch ex As Exception
                    Alert.ShowErrorBox(ex)
                    If workbook Is Nothing Then
                        Try
                            mssheel.Quit()
                        Catch
                        End Try
                    End If
                Finally
                    If workbook IsNot Nothing Then
                        If Marshal.IsComObject(workbook) Then Marshal.ReleaseComObject(workbook)
                    End If
                    workbook = Nothing
                End Try
            Catch ex As Exception
                log.Error("Ошибка при открытии Excel документа", ex)
                Alert.Warning(Nothing, "Ошибка при формировании документа: не удалось создать объект Excel.Application." + vbCrLf + vbCrLf + "Проверьте, что Microsoft Excel корректно установлен на этом компьютере.")
            Finally
                If Marshal.IsComObject(mssheel) Then Marshal.ReleaseComObject(mssheel)
                mssheel = Nothing
            End Try
        End Sub

        ''' <summary>
        ''' Пересохраняет документ Word в PDF (wdFormatPDF, 17); False, если Word этого не смог.
        ''' </summary>
        Public Shared Function TryConvertDocToPdf(ByVal doc_file_name As String, ByVal pdf_file_name As String) As Boolean
            ' Both objects are declared before the Try so that the Finally block can close
            ' whatever was created before a failure.
            Dim msword As Object = Nothing
            Dim worddoc As Object = Nothing
            Try
                msword = CreateObject("Word.Application")
                worddoc = msword.Documents.Open(doc_file_name)
                worddoc.SaveAs(pdf_file_name, 17)
                Return True
            Catch ex As Exception
                ' Errors are only logged and no dialog appears, so callers such as the batch
                ' converter can keep going and decide for themselves what to show.
                log.Error("Ошибка при сохранении документа в PDF", ex)
                Return False
            Finally
                Try
                    ' Close and Quit are wrapped together so that a cleanup error cannot replace
                    ' the True or False already chosen.
                    If worddoc IsNot Nothing Then worddoc.Close()
                    If msword IsNot Nothing Then msword.Quit()
                Catch
                End Try
            End Try
        End Function

        ''' <summary>
        ''' Shows a Word document as PDF only (read only): saved as PDF beside it and opened with the
        ''' system's viewer; when Word can't convert it nothing is shown.
        ''' </summary>
        Public Shared Sub OpenDocumentInPDF(ByVal doc_file_name As String)
            ' ChangeExtension keeps the folder and base name, for example C:\r\act.doc becomes
            ' C:\r\act.pdf.
            Dim pdf_file_name As String = IO.Path.ChangeExtension(doc_file_name, "pdf")
            ' Process.Start opens the PDF with the application the system associates with PDF
            ' files; a failed conversion returns False and nothing opens.
            If TryConvertDocToPdf(doc_file_name, pdf_file_name) Then Process.Start(pdf_file_name)
        End Sub

        ''' <summary>
        ''' Пересохраняет в PDF каждый документ (ключ) в свой файл (значение); False, если хоть один не удалось.
        ''' </summary>
        Public Shared Function TryConvertManyDocToPdf(ByVal files As IDictionary(Of String, String)) As Boolean
            ' The conversion call comes before AndAlso so that every pair is converted even after
            ' a failure. Example: with three files where the second fails, the steps give True,
            ' False, False, and the third file is still converted. An empty dictionary returns the
            ' seed, True.
            Return files.Aggregate(True, Function(converted, pair) TryConvertDocToPdf(pair.Key, pair.Value) AndAlso converted)
        End Function

        ''' <summary>
        ''' Изменяет расширение html файла на .doc и пересохраняет его в word
        ''' (useHtmlSetting False: converts also when the HTML documents setting is on).
        ''' </summary>
        Public Shared Function HtmlToWord(ByVal file_name As String, Optional ByVal useHtmlSetting As Boolean = True) As String
            Try
                'если выбрана настройка формировать документ в HTML - не конвертируем и не проверяем Word
                If useHtmlSetting AndAlso Settings.Instance.AGenerateDocsInHtml Then
                    Return file_name
                End If
                Dim msword As Object = CreateObject("Word.Application")
                If msword Is Nothing Then
                    Throw New Exception
                End If
                Try
                    Dim worddoc As Object = Nothing
                    Try
                        'opening doc file
                        worddoc = msword.Documents.Open(file_name)

                        ' Example: D:\out\rep.htm becomes D:\out\rep.doc, written in format 0
                        ' (Word document).
                        Dim doc_file_name = Path.Combine(Path.GetDirectoryName(file_name), Path.GetFileNameWithoutExtension(file_name) + ".doc")

                        worddoc.SaveAs(doc_file_name, 0)

                        ' Returning inside the Try still runs both Finally blocks, so the document
                        ' is closed and Word quit after the .doc has been written.
                        Return doc_file_name

                    Catch ex As Exception

                        Alert.ShowErrorBox(ex)
                    Finally
                        Try
                            worddoc.Close()
                        Catch
                        End Try
                        If worddoc IsNot Nothing Then
                            If Marshal.IsComObject(worddoc) Then Marshal.ReleaseComObject(worddoc)
                        End If
                        worddoc = Nothing
                    End Try
                Finally
                    Try
                        msword.Quit()
                    Catch
                    End Try
                    If msword IsNot Nothing Then
                        If Marshal.IsComObject(msword) Then Marshal.ReleaseComObject(msword)
                    End If
                    msword = Nothing
                End Try
            Catch ex As Exception
                log.Error("Ошибка при работе с Word.Application", ex)
                Alert.Warning(Nothing, "Ошибка при формировании документа: не удалось создать объект Word.Application." + vbCrLf + vbCrLf + "Проверьте, что Microsoft Word корректно установлен на этом компьютере.")
            End Try
            ' Reached only after an error, already shown or logged; callers receive Nothing
            ' instead of a path.
            Return Nothing
        End Function

        Public Shared Function WordToHtml(ByVal file_name As String, toFile As String) As String
            Try
                Dim msword As Object = CreateObject("Word.Application")
                If msword Is Nothing Then
                    Throw New Exception
                End If
                Try
                    Dim worddoc As Object = Nothing
                    Try
                        'opening doc file
                        worddoc = msword.Documents.Open(file_name)
                        ' Format 10 is Word's filtered HTML. toFile is used exactly as given, with
                        ' no change to its extension.
                        worddoc.SaveAs(toFile, 10)
                        Return toFile
                    Catch ex As Exception

                        Alert.ShowErrorBox(ex)
                    Finally
                        Try
                            worddoc.Close()
                        Catch
                        End Try
                        If worddoc IsNot Nothing Then
                            If Marshal.IsComObject(worddoc) Then Marshal.ReleaseComObject(worddoc)
                        End If
                        worddoc = Nothing
                    End Try
                Finally
                    Try
                        msword.Quit()
                    Catch
                    End Try
                    If msword IsNot Nothing Then
                        If Marshal.IsComObject(msword) Then Marshal.ReleaseComObject(msword)
                    End If
                    msword = Nothing
                End Try
            Catch ex As Exception
                log.Error("Ошибка при работе с Word.Application", ex)
                Alert.Warning(Nothing, "Ошибка при формировании документа: не удалось создать объект Word.Application." + vbCrLf + vbCrLf + "Проверьте, что Microsoft Word корректно установлен на этом компьютере.")
            End Try
            ' Returns Nothing after any failure, just like HtmlToWord.
            Return Nothing
        End Function

        ''' <summary>
        ''' Объединяет список файлов в один при помощи Word и сохраняет его как doc
        ''' </summary>
        Public Shared Function MoreWordInSingle(ByVal file_name As String, ByVal files As ArrayList) As String
            Try
                Dim msword As Object = CreateObject("Word.Application")
                If msword Is Nothing Then
                    Throw New Exception
                End If
                Try

                    Dim worddoc As Object = Nothing
                    Try
                        If files.Count > 0 Then
                            ' Documents.Add with a path uses that file as the template, so the new
                            ' document starts with the first file's content; an empty list
                            ' produces a blank document.
                            worddoc = msword.Documents.Add(files(0))
                        Else
                            worddoc = msword.Documents.Add()
                        End If
                        ' The loop starts at index 1 because the first file is already in the
                        ' document; with one file or none it does not run.
                        For i As Integer = 1 To files.Count - 1
                            ' The application Selection is in the new document, which is the
                            ' active one. Moving it to the end of the story before each break and
                            ' insert makes files append in list order; three files give f0, break,
                            ' f1, break, f2.
                            msword.Selection.EndOf(Word.WdUnits.wdStory)
                            msword.Selection.InsertBreak(Word.WdBreakType.wdPageBreak)
                            msword.Selection.InsertFile(files(i))

                        Next
                        ' The result is named after file_name with .doc in its place, whatever
                        ' file_name's own extension is, and saved in format 0.
                        Dim doc_file_name = Path.Combine(Path.GetDirectoryName(file_name), Path.GetFileNameWithoutExtension(file_name) + ".doc")
                        worddoc.SaveAs(doc_file_name, 0)

                        Return doc_file_name

                    Catch ex As Exception

                        Alert.ShowErrorBox(ex)
                    Finally
                        Try
                            worddoc.Close()
                        Catch
                        End Try
                        If worddoc IsNot Nothing Then
                            If Marshal.IsComObject(worddoc) Then Marshal.ReleaseComObject(worddoc)
                        End If
                        worddoc = Nothing
                    End Try
                Finally
                    Try
                        msword.Quit()
                    Catch
                    End Try
                    If msword IsNot Nothing Then
                        If Marshal.IsComObject(msword) Then Marshal.ReleaseComObject(msword)
                    End If
                    msword = Nothing
                End Try
            Catch ex As Exception
                log.Error("Ошибка при работе с Word.Application", ex)
                Alert.Warning(Nothing, "Ошибка при формировании документа: не удалось создать объект Word.Application." + vbCrLf + vbCrLf + "Проверьте, что Microsoft Word корректно установлен на этом компьютере.")
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' fileFormat is passed unchanged to Excel's SaveAs; the output always gets the .xls name
        ''' beside the source, whatever format is chosen.
        ''' </summary>
        Public Shared Function HtmlToExcel(ByVal file_name As String, Optional ByVal fileFormat As Object = Nothing) As String
            Try
                Dim mexcel As Object = CreateObject("Excel.Application")
                If mexcel Is Nothing Then
                    Throw New Exception
                End If
                Try
                    Dim workbook As Object = Nothing
                    Try
                        'opening doc file
                        workbook = mexcel.Workbooks.Open(file_name)
                        ' Example: C:\r\list.html becomes C:\r\list.xls.
                        Dim xls_file_name = Path.Combine(Path.GetDirectoryName(file_name), Path.GetFileNameWithoutExtension(file_name) + ".xls")
                        ' Without a format Excel keeps the opened HTML: 56 (xlExcel8) writes a real .xls workbook.
                        If fileFormat Is Nothing Then workbook.SaveAs(xls_file_name, 56) Else workbook.SaveAs(xls_file_name, fileFormat)
                        Return xls_file_name

                    Catch ex As Exception
                        Alert.ShowErrorBox(ex)
                    Finally
                        Try
                            workbook.Close()
                        Catch ignore As Exception
                        End Try
                        If workbook IsNot Nothing Then
                            If Marshal.IsComObject(workbook) Then Marshal.ReleaseComObject(workbook)
                        End If
                        workbook = Nothing
                    End Try
                Finally
                    Try
                        mexcel.Quit()
                    Catch
                    End Try
                    ' No Nothing check is needed here, because a Nothing Excel object was already
                    ' rejected before this Try was entered.
                    If Marshal.IsComObject(mexcel) Then Marshal.ReleaseComObject(mexcel)
                    mexcel = Nothing
                End Try
            Catch ex As Exception
                log.Error("Ошибка при работе с Excel.Application", ex)
                Alert.Warning(Nothing, "Ошибка при формировании документа: не удалось создать объект Excel.Application." + vbCrLf + vbCrLf + "Проверьте, что Microsoft Excel корректно установлен на этом компьютере.")
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Opens the file, removes the trailing part of documents under 1200 pages, and saves over
        ''' the same file. Failures are logged, and inner errors are also shown to the user.
        ''' </summary>
        Public Shared Sub DeleteFooterFromRegistryBuilding(file_name As String)
            Try
                Dim msword As Object = CreateObject("Word.Application")
                If msword Is Nothing Then
                    Throw New Exception
                End If
                Dim worddoc As Object = Nothing
                Try
                    worddoc = msword.Documents.Open(file_name)
                    ' ComputeStatistics counts the pages as laid out by Word. The late-bound
                    ' result is converted with Convert.ToInt32 before the comparison.
                    Dim page_count = worddoc.ComputeStatistics(Word.WdStatistic.wdStatisticPages)

                    ' Documents of 1200 pages or more skip the deletion but are still saved.
                    If Convert.ToInt32(page_count) < 1200 Then
                        ' GoTo the last table returns a collapsed range at that table. EndOf with
                        ' wdExtend stretches it to the end of the document, so the last table and
                        ' everything after it are deleted.
                        Dim sel As Word.Range = worddoc.Range.GoTo(Word.WdGoToItem.wdGoToTable, Word.WdGoToDirection.wdGoToLast)
                        sel.EndOf(Unit:=Word.WdUnits.wdStory, Extend:=Word.WdMovementType.wdExtend)
                        sel.Delete(Unit:=Word.WdUnits.wdCharacter, Count:=sel.Characters.Count)
                        sel = Nothing
                        ' After the first deletion, the same extend-and-delete runs from the last
                        ' remaining line to the end, removing one more trailing line.
                        sel = worddoc.Range.GoTo(Word.WdGoToItem.wdGoToLine, Word.WdGoToDirection.wdGoToLast)
                        sel.EndOf(Unit:=Word.WdUnits.wdStory, Extend:=Word.WdMovementType.wdExtend)
                        sel.Delete(Unit:=Word.WdUnits.wdCharacter, Count:=sel.Characters.Count)
                        sel = Nothing
                    End If

                    ' Save writes the changes back to file_name in its current format; there is no
                    ' separate output file.
                    worddoc.Save()

                Catch ex As Exception
                    Alert.ShowErrorBox(ex)
                Finally
                    Try
                        worddoc.Close()
                    Catch
                    End Try
                    If worddoc IsNot Nothing Then
                        If Marshal.IsComObject(worddoc) Then Marshal.ReleaseComObject(worddoc)
                    End If
                    worddoc = Nothing
                    Try
                        msword.Quit()
                    Catch
                    End Try
                    If msword IsNot Nothing Then
                        If Marshal.IsComObject(msword) Then Marshal.ReleaseComObject(msword)
                    End If
                    msword = Nothing
                End Try
            Catch ex As Exception
                ' Unlike the other methods, no warning dialog appears here; the error is only
                ' logged.
                log.Error("Ошибка при удалении подписи с последней страницы реестра застройщика", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Copies characters until the first NUL (code 0) and returns that prefix; for example "ab"
        ''' &amp; Chr(0) &amp; "cd" gives "ab", and a string with no NUL comes back whole.
        ''' </summary>
        Private Shared Function CutAtNullChar(ByVal ComStr As String) As String
            Dim results As New StringBuilder
            Dim i As Integer = 0
            While i < ComStr.Length
                If (Asc(ComStr(i)) = 0) Then
                    Exit While
                End If
                results.Append(ComStr(i))
                i += 1
            End While
            Return results.ToString
        End Function

    End Class
End Namespace
