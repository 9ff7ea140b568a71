Option Explicit On

Imports GALRIRIX.KmImport
Imports Excel = Microsoft.Office.Interop.Excel
Imports Office = Microsoft.Office.Core

Namespace Global.GALRIRIX.Interop
    ''' <summary>
    ''' Класс работы с Excel
    ''' </summary>
    ''' <remarks>
    ''' В процессе работы создаеться Com-объект Excel.Application
    ''' <list type="bullet">
    '''     <item>
    '''         <description>State</description>
    '''     </item>
    ''' </list>
    ''' </remarks>
    Public Class ExcelReader
        Implements IDisposable
        ''' <summary>
        ''' Имя открываемого файла
        ''' </summary>
        ''' <remarks></remarks>
        Private m_fileName As String = String.Empty

        ''' <summary>
        ''' Объект Com-Excel
        ''' </summary>
        ''' <remarks></remarks>
        Private m_excel As Excel.ApplicationClass
        ''' <summary>
        ''' Книга Excel
        ''' </summary>
        ''' <remarks></remarks>
        Private workBook As Excel.Workbook
        ''' <summary>
        ''' Рабочая страница книги Excel
        ''' </summary>
        ''' <remarks></remarks>
        Private m_workSheet As Excel.Worksheet
        ''' <summary>
        ''' Флаг готовности считывания
        ''' </summary>
        ''' <remarks></remarks>
        Private m_isOpen As Boolean
        ''' <summary>
        ''' Лог событий
        ''' </summary>
        ''' <remarks></remarks>
        Private log As log4net.ILog = log4net.LogManager.GetLogger(GetType(ExcelReader))

        ''' <summary>
        ''' Информация о локализации сведений 
        ''' </summary>
        ''' <remarks>
        ''' Устанавливаеться при открытии COM-объекта после определения языка системы
        ''' </remarks>
        Private cultureInfo As System.Globalization.CultureInfo

#Region " Constructors "
        ''' <summary>
        ''' Конструктор по умолчанию
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()
            ' Leaves the file name empty, so the parameterless Open() throws FileNotFoundException
            ' until a name is given through Open(fileName).
            Me.New(String.Empty)
        End Sub

        ''' <summary>
        ''' Инициализация с указанием имени файла
        ''' </summary>
        ''' <param name="fileName">Имя файла: абсолютный или относительный</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal fileName As String)
            ' Only Nothing is rejected here; an empty name is accepted and is checked only when
            ' the file is opened.
            If (fileName Is Nothing) Then
                Throw New ArgumentNullException("fileName")
            Else
                m_fileName = fileName
            End If
        End Sub
#End Region

        ''' <summary>
        ''' Открытие файла
        ''' </summary>
        ''' <param name="fileName">Имя открываемого файла</param>
        ''' <remarks></remarks>
        Public Sub Open(ByVal fileName As String)
            ' The name is stored before opening, so FileName reports it even when the open that
            ' follows throws.
            If (fileName.Length = 0) Then
                Throw New ArgumentException("fileName is empty")
            Else
                m_fileName = fileName
                ' Always opens with the first sheet as the reading sheet.
                Open(1)
            End If
        End Sub

        ''' <summary>
        ''' Открывает файл импортируемых данных для чтения
        ''' </summary>
        ''' <returns>Результат открытия файла</returns>
        ''' <remarks>
        ''' Открываемый файл определяеться свойстов <see cref="Me.FileName"/>, при помощи которого можно
        ''' настроить открыавемый файл до открытия
        ''' </remarks>
        Public Function Open() As Boolean
            ' Reads the file named by FileName and makes sheet 1 the reading sheet.
            Open(1)
        End Function

        ''' <summary>
        ''' Открывает файл импортируемых данных с указанной страницей по умолчанию
        ''' </summary>
        ''' <param name="indexSheet">Номер страницы по-умолчанию после открытия</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Open(ByVal indexSheet As Integer) As Boolean
            ' A second Open on an open reader throws rather than replacing the running Excel
            ' instance; Close must come first.
            If (m_isOpen) Then
                'EVENT: exist excel object
                Throw New InvalidOperationException("Can`t opened: state is open")
            Else
                ' Sheet numbers are 1-based, as in the Excel object model; 0 or a negative number
                ' is rejected before Excel is started.
                If (indexSheet <= 0) Then
                    'ERROR: invalid value to paramter 'indexSheet'
                    Throw New ArgumentOutOfRangeException("indexSheet")
                End If
                ' File checks run before the COM object is created, so a missing file never starts
                ' an Excel process.
                If (m_fileName.Length = 0) Then
                    'EVENT: Null value to property 'FileName'
                    Throw New IO.FileNotFoundException("File name is empty")
                ElseIf (Not (IO.File.Exists(m_fileName))) Then
                    'EVENT: missing file
                    Throw New IO.FileNotFoundException(String.Format("File {0} not found", m_fileName), m_fileName)
                End If
                'открываем com-обект
                Try
                    ' Each Open starts its own hidden Excel process, which lives until CloseExcel
                    ' calls Quit and releases it.
                    m_excel = New Excel.ApplicationClass()
                    m_excel.Visible = False
                    log.Debug("Create COM object")
                Catch ex As Exception
                    'EVENT: Ошибка создания com-объекта
                    log.Error(ex.Message, ex)
                    ' On failure m_excel stays Nothing, so there is nothing to release afterwards.
                    Throw New ApplicationException("Не удалось создать объект Excel. Проверьте что Microsoft Excel корректно установлен на данной машине.", ex)
                End Try
                'открываем файл
                Try

                    ' Workbooks.Open gets the full path plus twelve Type.Missing values so Excel
                    ' applies its own defaults. GetFullPath resolves a relative name against this
                    ' process's current directory before Excel sees it.
                    Dim args As Object() = New Object( _
                        0 To 12) {IO.Path.GetFullPath(m_fileName), _
                                 Type.Missing, _
                                 Type.Missing, _
                                 Type.Missing, _
                                 Type.Missing, _
                                 Type.Missing, _
                                 Type.Missing, _
                                 Type.Missing, _
                                 Type.Missing, _
                                 Type.Missing, _
                                 Type.Missing, _
                                 Type.Missing, _
                                 Type.Missing} ' - default paramters

                    ' - current language
                    Dim langId As Integer = m_excel.LanguageSettings.LanguageID(Office.MsoAppLanguageID.msoLanguageIDUI)
                    ' This culture is passed to every late-bound call below (Open, Close, Value,
                    ' Count, UsedRange), so Excel interprets them under its own UI language.
                    cultureInfo = New System.Globalization.CultureInfo(langId)

                    Dim _book As Object
                    _book = m_excel.Workbooks
                    ' Called through InvokeMember, so any failure inside Excel arrives wrapped in
                    ' TargetInvocationException.
                    workBook = CType(_book.GetType().InvokeMember("Open", System.Reflection.BindingFlags.InvokeMethod, Nothing, m_excel.Workbooks, args, cultureInfo), Excel.Workbook)

                Catch tie As System.Reflection.TargetInvocationException
                    ' Excel is shut down before rethrowing, so a failed open leaves no hidden
                    ' Excel process; m_isOpen stays False.
                    CloseExcel()
                    ' Only COM errors raised by Excel become FileLoadException, with the COM error
                    ' kept as the inner exception; anything else is rethrown unchanged.
                    If tie.InnerException.GetType() Is GetType(System.Runtime.InteropServices.COMException) Then
                        'EVENT: открытие файла завершено с ошибкой
                        ' Внутренее исключение - ошибка открытия
                        Throw New IO.FileLoadException(String.Format("Не удалось открыть файл {0}", IO.Path.GetFileName(m_fileName)), tie.InnerException)
                    Else
                        Throw
                    End If
                End Try
                'переходим на требуемую страницу
                ActivateSheet(indexSheet)

                ' Set last, so IsOpen becomes True only once the workbook and the reading sheet
                ' are both in place.
                m_isOpen = True
                'EVENT: состояние изменил-ся Close -> Open
                Return True
            End If
        End Function

        ''' <summary>
        ''' Закрывает файл импорта
        ''' </summary>
        ''' <returns>Результат закрытия</returns>
        ''' <remarks></remarks>
        ''' <exception cref="System.InvalidOperationException">При попытке закрыть не открытый файл</exception>
        Public Function Close() As Boolean
            ' Close requires an open reader; Dispose calls CloseExcel directly and does not check
            ' the state.
            If (Not (IsOpen)) Then
                'EVENT: Среда не инициализированна
                Throw New InvalidOperationException("Can`t closed: state is close")
            Else
                CloseExcel()
                m_isOpen = False
                'EVENT: состояние изменил-ся Open -> Close
                Return True
            End If
        End Function

        ''' <summary>
        ''' Закрытие файла и удаление COM-объекта
        ''' </summary>
        ''' <remarks>Ошибки закрытия записываются в журнал</remarks>
        Private Sub CloseExcel()
            ' Errors are logged and never raised, so Dispose and the failed-open path cannot throw
            ' from here.
            Try
                'Закрываем COM
                If (Not (m_excel Is Nothing)) Then
                    'закрываем файл
                    If (Not (workBook Is Nothing)) Then
                        ' The first argument is SaveChanges = False: the workbook is closed
                        ' without saving, so reading never writes the file.
                        Dim args As Object() = New Object( _
                            2) {False, Type.Missing, Type.Missing}
                        workBook.GetType().InvokeMember("Close", System.Reflection.BindingFlags.InvokeMethod, Nothing, workBook, args, cultureInfo)
                        ' The workbook is released before Quit and before the application object,
                        ' so Excel holds no outstanding workbook reference.
                        System.Runtime.InteropServices.Marshal.ReleaseComObject(workBook)
                        workBook = Nothing
                    End If
                    'Завершаем обекст
                    m_excel.Quit()
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(m_excel)
                    ' Both fields end as Nothing, so a later call (Close followed by Dispose)
                    ' finds nothing and does nothing.
                    m_excel = Nothing
                    log.Debug("Release COM object")
                End If
            Catch ex As Exception
                log.Error(ex.Message, ex)
                log.Debug("COM object can't disjoin")
            End Try
        End Sub

        ''' <summary>
        ''' Получение из указанной ячейки строки данных
        ''' </summary>
        ''' <param name="cell">Выделенная ячейка, значение которой необходимо прочитать</param>
        ''' <returns>Прочитанная строка данных</returns>
        ''' <remarks></remarks>
        ''' <exception cref="System.ArgumentNullException">Входной параметр не определен</exception>
        ''' <exception cref="System.Exception">Ошибка при чтении значения ячейки</exception>
        Public Function ReadCell(ByVal cell As Excel.Range) As String
            If (cell Is Nothing) Then
                Throw New ArgumentNullException("cell")
            Else
                Try
                    ' Value is read late-bound under Excel's UI culture.
                    Dim value As Object = cell.GetType().InvokeMember("Value", Reflection.BindingFlags.GetProperty, Nothing, cell, Nothing, cultureInfo)
                    If (Not value Is Nothing) Then
                        ' The value is trimmed, so "  1 " compares equal to "1". An empty cell
                        ' yields Nothing and returns String.Empty, which callers test through
                        ' Length = 0.
                        Return CType(value, String).Trim()
                    Else
                        Return String.Empty
                    End If
                Catch ex As Exception
                    log.Error(ex.Message, ex)
                    ' Logged, then rethrown with its original stack.
                    Throw
                End Try
            End If
        End Function

        ''' <summary>
        ''' Получение из указанной ячейки строки данных с указанной страницы книги
        ''' </summary>
        ''' <param name="Worksheet">Страница отбора данных</param>
        ''' <param name="rowIndex">Позиция строки ячейки</param>
        ''' <param name="columnIndex">Позиция колоки ячейки</param>
        ''' <returns>Прочитанная строка данных</returns>
        ''' <remarks></remarks>
        ''' <exception cref="System.ArgumentNullException">Входной параметр не определен</exception>
        ''' <exception cref="System.Exception">Ошибка при чтении значения ячейки</exception>
        Public Function ReadCell(ByVal Worksheet As Excel.Worksheet, ByVal rowIndex As Integer, ByVal columnIndex As Integer) As String
            If (Worksheet Is Nothing) Then
                Throw New ArgumentNullException("Worksheet")
            Else
                ' Row and column are 1-based Excel indices.
                Return ReadCell(CType(Worksheet.Cells(rowIndex, columnIndex), Excel.Range))
            End If
        End Function

#Region " ReadCell() "
        ''' <summary>
        ''' Получение из указанной ячейки текущей страницы строки данных
        ''' </summary>
        ''' <param name="rowIndex">Позиция строки ячейки</param>
        ''' <param name="columnIndex">Позиция колоки ячейки</param>
        ''' <returns>Прочитанная строка данных</returns>
        ''' <remarks></remarks>
        ''' <exception cref="System.ArgumentNullException">Входной параметр не определен</exception>
        ''' <exception cref="System.Exception">Ошибка при чтении значения ячейки</exception>
        Public Function ReadCell(ByVal rowIndex As Integer, ByVal columnIndex As Integer) As String
            ' Reads from the sheet set by Open or ActivateSheet; before Open that sheet is Nothing
            ' and ArgumentNullException is thrown.
            Return ReadCell(m_workSheet, rowIndex, columnIndex)
        End Function

        ''' <summary>
        ''' Получение из указанной ячейки страницы с заданным номером строки данных
        ''' </summary>
        ''' <param name="indexSheet">Номер страницы отбора данных</param>
        ''' <param name="rowIndex">Позиция строки ячейки</param>
        ''' <param name="columnIndex">Позиция колоки ячейки</param>
        ''' <returns>Прочитанная строка данных</returns>
        ''' <remarks></remarks>
        ''' <exception cref="System.ArgumentNullException">Входной параметр не определен</exception>
        Public Function ReadCell(ByVal indexSheet As Integer, ByVal rowIndex As Integer, ByVal columnIndex As Integer) As String
            ' The bounds check makes an out-of-range sheet number fail with
            ' ArgumentOutOfRangeException instead of a COM error.
            If (indexSheet <= 0) Then
                'ERROR: invalid value of paramters 'indexSheet'
                Throw New ArgumentOutOfRangeException("indexSheet")
            ElseIf (workBook.Worksheets.Count < indexSheet) Then
                'ERROR: invalid value of paramters 'indexSheet'
                Throw New ArgumentOutOfRangeException("indexSheet")
            End If

            ' Reads the given sheet without changing ActiveSheet.
            Dim sheet As Excel.Worksheet = CType(workBook.Sheets(indexSheet), Excel.Worksheet)
            Return ReadCell(sheet, rowIndex, columnIndex)
        End Function
#End Region

        ''' <summary>
        ''' Чтение строки данных начиная с указанного начального индекса прочитаных столбцов
        ''' </summary>
        ''' <param name="rowIndex">Индекс строки</param>
        ''' <param name="count">Количество ячеек</param>
        ''' <returns>Список прочитанных ячеек</returns>
        ''' <remarks></remarks>
        Public Function ReadLine(ByVal rowIndex As Integer, ByVal count As Integer) As ArrayList
            ' Reads columns 1..count of the reading sheet; for example ReadLine(10, 3) returns
            ' A10, B10, C10. A count of 0 or less gives an empty list.
            Dim line As New ArrayList()
            For i As Integer = 1 To count
                line.Add(ReadCell(rowIndex, i))
            Next
            Return line
        End Function

#Region " Properties "
        ''' <summary>
        ''' Состояние обработки документа
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property IsOpen() As Boolean
            Get
                Return m_isOpen
            End Get
        End Property

        ''' <summary>
        ''' Путь к импортируемому файлу
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property FileName() As String
            Get
                Return m_fileName
            End Get
        End Property

        ''' <summary>
        ''' Список страниц книги
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Worksheets() As Excel.Sheets
            Get
                Return workBook.Sheets
            End Get
        End Property

        ''' <summary>
        ''' Текущая активная страница книги
        ''' </summary>
        ''' <remarks></remarks>
        Public ReadOnly Property ActiveSheet() As Excel.Worksheet
            Get
                Return m_workSheet
            End Get
        End Property

        ''' <summary>
        ''' Активация указанной страници
        ''' </summary>
        ''' <param name="indexSheet"></param>
        ''' <remarks></remarks>
        Public Sub ActivateSheet(ByVal indexSheet As Integer)
            ' Changes only which sheet this reader reads from; it does not call Activate, so
            ' Excel's own active sheet is unchanged.
            m_workSheet = CType(workBook.Sheets(indexSheet), Excel.Worksheet)
        End Sub

        ''' <summary>
        ''' Получение номера последней заполненной ячейки в столбце ActiveSheet
        ''' </summary>
        ''' <value>Номер строки</value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property LastRowIndex() As Integer
            Get
                ' The first row of UsedRange plus its row count, less one: a used range of rows 3
                ' to 10 gives 10. It is always measured on the reading sheet.
                Dim rows As Excel.Range = UsedRange.Rows
                Return rows.Row + CType(rows.GetType().InvokeMember("Count", Reflection.BindingFlags.GetProperty, Nothing, rows, Nothing, cultureInfo), Integer) - 1
            End Get
        End Property

        ''' <summary>
        ''' Получение номера последней заполненной ячейки в строке ActiveSheet
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property LastColumnIndex() As Integer
            Get
                ' Same rule as LastRowIndex, for the columns: empty leading columns do not reduce
                ' the result.
                Dim columns As Excel.Range = UsedRange.Columns
                Return columns.Column + CType(columns.GetType().InvokeMember("Count", Reflection.BindingFlags.GetProperty, Nothing, columns, Nothing, cultureInfo), Integer) - 1
            End Get
        End Property

        ''' <summary>
        ''' Последний диапаон использованых ячеек
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property UsedRange() As Excel.Range
            Get
                Return CType(m_workSheet.GetType().InvokeMember("UsedRange", Reflection.BindingFlags.GetProperty, Nothing, m_workSheet, Nothing, cultureInfo), Excel.Range)
            End Get
        End Property
#End Region

#Region " IDisposable "
        ''' <summary>
        ''' Освобождение ресурсов
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Shuts down Excel whatever the state; errors are only logged.
            CloseExcel()
        End Sub
#End Region
    End Class
End Namespace
