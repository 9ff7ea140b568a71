' Imports rows from an Excel workbook on a background thread into one of three record kinds,
' chosen by a type selector. StartImport picks a document parser and the matching worker method,
' opens the reader, gets a line parser and starts the thread. File and format errors go to the
' user-facing log instead of being thrown. Each worker builds its import business object, passes
' it to LoadData and marks the shared progress state Finished when it ends. The fields StartImport
' sets are read by the worker thread, so StartImport must run first.
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.KmImport.FromExcel
Imports GALRIRIX.KmImport.FromExcel.Inventory
Imports GALRIRIX.Common.Sys
Imports GALRIRIX.Interop
Imports GALRIRIX.KmImport
Imports GALRIRIX.GARTARO.Interop.KmImport
Imports log4net
Imports System.IO

Namespace GALRIRIX.GARTARO.Interop

    Public Class ImportController
        Inherits GALRIRIX.Common.Sys.ThreadProc
        Implements IDisposable

        ''' <summary>
        ''' Owner identifier passed to each import business object's constructor.
        ''' </summary>
        Private _manBankID As Guid
        ''' <summary>
        ''' User-facing import log, created anew by each StartImport; LogFileName reads it, so that
        ''' property needs StartImport to have run.
        ''' </summary>
        Private _log As WriteLog
        Private ReadOnly _logger As ILog = LogManager.GetLogger(GetType(ImportController))
        Private _lineParse As ILineParser
        Private _excelFileName As String
        Private _itemGroup As ItemGroupDS.ItemGroupRow
        Private _docParse As IDocParser

        Public Sub New(ByVal ManProcID As Guid)
            _manBankID = ManProcID
        End Sub

        Public Sub StartImport(ByVal ExcelFileName As String, ByVal SelectKmType As typeKM, ByVal ItemAssistantGroup As ItemGroupDS.ItemGroupRow)
            ' State starts as Stopped so that every early return or caught error below leaves it
            ' Stopped and no Finished is ever reported.
            ProcArgs.State = State.Stopped
            _log = New WriteLog
            _excelFileName = ExcelFileName
            _itemGroup = ItemAssistantGroup
            ' The reader is only constructed here; it is opened inside the Try below so that load,
            ' not-found and Excel creation errors are caught and logged.
            Dim ereader As New ExcelReader(ExcelFileName)
            Select Case SelectKmType
                Case typeKM.OS
                    _docParse = New OSDocParser(ereader)
                    CurrentThread = New Threading.Thread(AddressOf ImportOS)
                Case typeKM.Material
                    _docParse = New MaterialDocParser(ereader)
                    CurrentThread = New Threading.Thread(AddressOf ImportMaterial)
                Case typeKM.DebtorDepts
                    _docParse = New DeptorsDebtsDocParser(ereader)
                    CurrentThread = New Threading.Thread(AddressOf ImportDeptorsDebts)
                Case Else
                    Alert.NotImplemented()
            End Select
            ' Progress is reset to position 0 of 5, and cancellation is disabled because none of
            ' the workers checks for it.
            ProcArgs.CanCanceled = False
            ProcArgs.UseReversInc = True
            ProcArgs.UseAutoInc = True
            ProcArgs.Count = 5
            ProcArgs.Position = 0

            Try
                _docParse.DocReader.Open()
                _lineParse = _docParse.GetLineParser()

                ' A missing line parser means the sheet layout was not recognised; the reader is
                ' closed and no thread starts.
                If (_lineParse Is Nothing) Then
                    _log.WriteLogText(String.Format("Файл '{0}', с данными для импорта, имеет неизвестный формат.", _docParse.DocReader.FileName))
                    _log.WriteLogText("Импорт данных инвентаризации не возможен.")
                    _docParse.DocReader.Close()
                    Return
                End If

                ' Started is set before Start so that the worker's Finished is never overwritten.
                ' If Start throws, the state goes back to Stopped.
                ProcArgs.State = State.Started
                Try
                    CurrentThread.Start()
                Catch
                    ProcArgs.State = State.Stopped
                    Throw
                End Try

            Catch ex As FileLoadException
                _logger.Warn(ex.Message, ex)
                _log.WriteLogText(String.Format("Файл '{0}', с данными для импорта, имеет неизвестный формат.", _docParse.DocReader.FileName))
                _log.WriteLogText("Импорт данных инвентаризации не возможен.")

            Catch ex As FileNotFoundException
                _logger.Warn(ex.Message, ex)
                _log.WriteLogText(String.Format("Файл '{0}', с данными для импорта, не найден.", _docParse.DocReader.FileName))

            Catch ex As ApplicationException
                ' An ApplicationException is reported to the user as a failure to create the Excel
                ' object.
                _log.WriteLogText(String.Format("Не удалось создать объект Excel. Проверьте что Microsoft Excel корректно установлен на данной машине."))
            End Try
        End Sub

        ''' <summary>
        ''' Blocks until the import thread ends. If the start failed, it returns at once because no
        ''' thread runs.
        ''' </summary>
        Public Sub StartImportAndJoin(ByVal ExcelFileName As String, ByVal SelectKmType As typeKM, ByVal ItemAssistantGroup As ItemGroupDS.ItemGroupRow)
            StartImport(ExcelFileName, SelectKmType, ItemAssistantGroup)
            If CurrentThread IsNot Nothing AndAlso CurrentThread.IsAlive Then
                CurrentThread.Join()
            End If
        End Sub

        ''' <summary>
        ''' The Finally sets Finished even if logging or LoadData throws, so anything polling the
        ''' state sees the end.
        ''' </summary>
        Private Sub ImportOS()
            Try
                _log.WriteLogText("Импорт конкурсной массы начат.")
                _log.WriteLogText(String.Format("Импорт объектов основныx средств из файла {0} в группу {1}",
                                                _lineParse.DocParser.DocReader.FileName, _itemGroup.name))
                Dim BO As New OSImportBO(_manBankID, _itemGroup.group_id, Nothing)
                BO.LogReport = _log
                LoadData(BO, "При добавлении импортированных объектов основных средств, произошла ошибка.")
                _log.WriteLogText("Импорт основных средств завершен.")
                _log.WriteLogText("Импорт конкурсной массы завершен.")

            Finally
                ProcArgs.State = State.Finished
            End Try
        End Sub
        ''' <summary>
        ''' Same pattern as ImportOS, but the business object takes only the owner identifier and no
        ''' item group is logged.
        ''' </summary>
        Private Sub ImportDeptorsDebts()
            Try
                _log.WriteLogText("Импорт конкурсной массы начат.")
                _log.WriteLogText(String.Format("Импорт дебиторской задолженности из файла {0}", _lineParse.DocParser.DocReader.FileName))
                Dim BO As New DeptorsDebtsImportBO(_manBankID)
                BO.LogReport = _log
                LoadData(BO, "При добавлении импортированной дебиторской задолженности, произошла ошибка.")
                _log.WriteLogText("Импорт дебиторской задолженности завершен.")
                _log.WriteLogText("Импорт конкурсной массы завершен.")

            Finally
                ProcArgs.State = State.Finished
            End Try
        End Sub
        ''' <summary>
        ''' Same pattern as ImportOS, writing a single completion message.
        ''' </summary>
        Private Sub ImportMaterial()
            Try
                _log.WriteLogText("Импорт конкурсной массы начат.")
                _log.WriteLogText(String.Format("Импорт данных конкурсной массы из файла {0} в группу {1}",
                               _lineParse.DocParser.DocReader.FileName, _itemGroup.name))
                Dim BO As New MaterialImportBO(_manBankID, _itemGroup.group_id)
                BO.LogReport = _log
                LoadData(BO, "При добавлении конкурсной массы произошла ошибка.")
                _log.WriteLogText("Импорт конкурсной массы завершен.")

            Finally
                ProcArgs.State = State.Finished
            End Try

        End Sub

        ''' <summary>
        ''' Pulls items from the line parser until Parse returns Nothing and queues each one on the
        ''' business object. It then saves them all with one AddItems call. A row with an empty
        ''' required field or a bad format is logged and skipped, and the loop goes on. Any other
        ''' exception stops the whole import before AddItems, so nothing is saved. For example, with
        ''' 10 rows of which 2 lack a required field, 8 items are queued, CountError is 2 and those
        ''' 8 are saved.
        ''' </summary>
        Public Sub LoadData(ByVal KMImportBO As BaseKmImportBO, ByVal ErrorMsgAddItems As String)
            Dim CountError As Integer = 0
            Dim KmItem As IKmItem
            Try
                Do
                    Try
                        KmItem = _lineParse.Parse()
                        If KmItem Is Nothing Then
                            Exit Do
                        End If

                        ' Shows the current item's name as progress text; the catches below clear
                        ' it for failed rows.
                        ProcArgs.Message = KmItem.Name
                        KMImportBO.AddKmItem(KmItem)

                    Catch ex As EmptyRequiredFieldException
                        ' The row number comes from the line parser's current index and the sheet
                        ' name from the worksheet of the parser's start range.
                        _log.WriteLogText(String.Format("Ошибка при обработке строки № {0} лист '{1}', в Excel файле, не заполнено обязательное поле '{2}'.", _lineParse.CurIndex, CType(_lineParse.DocParser.StartRange.Worksheet, Excel._Worksheet).Name, ex.NameRequiredField))
                        CountError += 1
                        ProcArgs.Message = String.Empty
                    Catch ex As System.FormatException
                        _logger.Debug(ex.Message, ex)
                        _log.WriteLogText(String.Format("Ошибка при обработке строки № {0} лист '{1}', в Excel файле, неверный формат данных.", _lineParse.CurIndex, CType(_lineParse.DocParser.StartRange.Worksheet, Excel._Worksheet).Name))
                        CountError += 1
                        ProcArgs.Message = String.Empty
                    End Try
                Loop

            Catch ex As Exception
                _logger.Error(ex.Message, ex)
                _log.WriteLogText(String.Format("Ошибка при обработке строки № {0}.", _lineParse.CurIndex))
                _log.WriteLogText(String.Format("При импорте данных инвентаризации произошла ошибка."))
                _log.WriteLogText(String.Format("Дальнейшее продолжение импорта не возможно."))
                _log.WriteLogText(String.Format("Импортированные объекты не добавлены."))
                ' Finished is set here as well as in the worker's Finally, which sets it again.
                ProcArgs.State = State.Finished
                Return

            Finally
                ' Runs on every path, including the Return above, so the workbook is closed before
                ' saving or on abort.
                _lineParse.DocParser.DocReader.Close()
            End Try

            ' Row error counts are added to the business object's totals only when parsing ran to
            ' the end.
            KMImportBO.CountError += CountError
            KMImportBO.CountImport += CountError

            ' A save failure is logged and not rethrown, so the worker still writes its closing
            ' messages and reaches its Finally.
            Try
                _log.WriteLogText("")
                KMImportBO.AddItems()
                _log.WriteLogText("")
            Catch ex As Exception
                _log.WriteLogText("")
                _log.WriteLogText(ErrorMsgAddItems)
                _log.WriteLogText(ex.Message)
                _logger.Error(ex.Message, ex)
                _log.WriteLogText("")
            End Try
        End Sub

        Public ReadOnly Property LogFileName() As String
            Get
                Return _log.LogFileName
            End Get
        End Property

        ''' <summary>
        ''' Only drops the parser references; closing the reader is done by LoadData or by the early
        ''' return in StartImport.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            _lineParse = Nothing
            _docParse = Nothing
        End Sub
    End Class

End Namespace
