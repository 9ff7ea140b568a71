Imports System.Threading

Imports GALRIRIX.Common
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.Interop

Imports System.Text

Imports System.Collections.Generic
Imports System.IO
Imports GALRIRIX.GARTARO.Data.ContactDS
Imports AccountTransactionCommit


Namespace GALRIRIX.GARTARO.Interop

''' <summary>
''' Runs as a background thread procedure in three steps: analysis of the workbook layout, per-table
''' processing into in-memory DataSets, and saving. Its collections are filled by one run and not
''' reset, so an instance serves one import.
''' </summary>
Public Class ImportCreditor
    Inherits Global.GALRIRIX.Common.Sys.ThreadProc
    Private Shared _logger As log4net.ILog _
   = log4net.LogManager.GetLogger(GetType(ImportCreditor))
#Region "Fields"

    'Заголовки таблиц
    Private mTables As New ArrayList

    'Коллекция требований по кредитороам
    Private mClaims As Hashtable = New Hashtable

    'коллекция требований по реестру (в коллекции записи с ключами и номерами - первичные записи о требованиях)
    Private mRegClaims As Hashtable = New Hashtable

    Private manprocId As Guid = Guid.Empty
    Private queueNo As Int64 = -1
    Private partNo As Int64 = -1

    'Лог
    Private mWriteLog As New WriteLog

    'Файл импорта
    Private fileName As String = String.Empty

    'Режим записи
    Private safeMode As Boolean = True

    'Режим импорта кредиторов
    Private mIsImportCreditor As Boolean = False

    ''' <summary>
    ''' Путь к сформированному отчету об импорте
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property LogReportFile() As String
        Get
            Return mWriteLog.LogFileName
        End Get
    End Property

    'Объект с данными требований
    Dim mReader As ExcelReader = Nothing

#End Region

#Region "Обработка входных параметров"

    ''' <summary>
    ''' Класс работы с импортом
    ''' </summary>
    ''' <param name="fileName">Имя файла</param>
    ''' <param name="safeMode">Режим записи</param>
    ''' <param name="manprocId">Номер процедуры</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal fileName As String, ByVal safeMode As Boolean, ByVal manprocId As Guid, ByVal queueNo As Int64, ByVal part As Int64, ByVal isImportCreditor As Boolean)
        Me.fileName = fileName
        Me.safeMode = safeMode
        Me.manprocId = manprocId
        Me.queueNo = queueNo
        Me.partNo = part
        mIsImportCreditor = isImportCreditor

        ' Table definitions are loaded here, before any workbook is read; their order drives
        ' BuildQueueData.
        CreateData()
    End Sub


    ''' <summary>
    ''' Получение настроек импорта
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Import()
        ' StartImport runs on this new thread; LogReportFile holds the complete report only after
        ' that thread has finished.
        CurrentThread = New Thread(AddressOf StartImport)
        Start()
    End Sub

    Private dsClaims As ContactDS = New ContactDS

    ''' <summary>
    ''' Создание данных
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CreateData()
        mWriteLog = New WriteLog


        'Получение таблиц для импорта (массив)
        mTables = ImportCreditorHelper.GetTables(CInt(queueNo), CInt(partNo), False)
    End Sub

#End Region

#Region "Импорт"

    ''' <summary>
    ''' Процесс импорта
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub StartImport()
        Dim failed As Boolean = False
        Try
            mWriteLog.WriteLogText("Импорт кредиторов из MS Excel")
            mWriteLog.WriteLogText("")

            'Проверка наличия файла реестра
            If Not File.Exists(fileName) Then
                mWriteLog.WriteLogText("Не найден файл реестра: " + fileName)
                mWriteLog.WriteLogText("")
                mWriteLog.WriteLogText("Импорт закончен.")
                ProcArgs.State = Global.GALRIRIX.Common.Sys.State.Successful
                Return
            End If

            'не хватает прав на создание
            '!!! - менять сообщение не нужно,отправка кода AccessInspector.MSG_FAILED_IMPORT_CREATE_RIGHTS для вывода в отчете
            If AccessInspector.Instance.ReadOnlyAccessOnCreate(False, Nothing, False, "Недостаточно прав для изменения объекта. Обратитесь к администраторам системы.") Then
                mWriteLog.WriteLogText(String.Format("Импорт отменен (Причина: {0}).", AccessInspector.MSG_FAILED_IMPORT_CREATE_RIGHTS))
                Return
            End If


            'Препроцессинг
            If Preprocessing() = False Then Return

            'Обработка таблиц реестра
            If ProcessRows() = False Then Return

            'Постпросессинг
            If Postprocessing() = False Then Return

        Catch ex As Exception
            ' Any exception from the three steps ends here: it is logged and its message written
            ' to the report, and nothing is rethrown.
            _logger.Error(ex)
            mWriteLog.WriteLogText("Произошла ошибка:")
            mWriteLog.WriteLogText(ex.Message)
            failed = True
            If ThreadException Is Nothing Then ErrorThread(ex)
        Finally
            ' The closing lines are written on every path, including the early returns above; the
            ' Successful state is set unless the import was cancelled or failed.
            mWriteLog.WriteLogText("")
            mWriteLog.WriteLogText("Импорт закончен.")
            If Not failed AndAlso Not ThreadCanceled Then ProcArgs.State = Global.GALRIRIX.Common.Sys.State.Successful
        End Try
    End Sub

    ''' <summary>
    ''' Предпросессинг
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function Preprocessing() As Boolean
        mWriteLog.WriteLogText("АНАЛИЗ СТРУКТУРЫ ДОКУМЕНТА")
        mWriteLog.WriteLogText("----------------------------------------------------------------------")
        mWriteLog.WriteLogText("")

        ProcArgs.ProcStep = 0
        ProcArgs.CanCanceled = True

        'Создаем объект
        mReader = New ExcelReader(fileName)

        'Производим обработку
        mReader.Open(1)


        Try


            'Чтение каждой строки
            For index As Integer = 1 To mReader.LastRowIndex
                'Меняем коллбэк 
                ProcArgs.Count = mReader.LastRowIndex
                ProcArgs.Position = index
                'если прервали
                If ThreadCanceled() Then
                    ProcArgs.State = Global.GALRIRIX.Common.Sys.State.Canceled
                    Return False
                End If
                ProcArgs.Message = "Идет анализ строки: №" + index.ToString + " из " + CStr(mReader.LastRowIndex)
                'Читаем строки 
                rows.Add(mReader.ReadLine(index, mReader.LastColumnIndex))

                'получаем индекс массива добавленной строки
                Dim rowIndex As Integer = rows.Count - 1

                'Поиск номеров очередей в строке таблицы
                FindTable(CType(rows(rowIndex), ArrayList), index)
            Next
            'проверяем есть ли в документе таблицы,которые не найдены в нем..
            Dim rowsNotFound As New ArrayList
            For Each table As ImportCreditorTable In mTables
                If table.StartRowIndex = -1 Then
                    rowsNotFound.Add(table.KeyWord)

                End If
            Next
            If rowsNotFound.Count > 0 Then
                mWriteLog.WriteLogText("В документе не найдены следующие таблицы:")
                mWriteLog.WriteLogText(String.Join(Environment.NewLine, rowsNotFound.ToArray()))
                mWriteLog.WriteLogText("")
            End If

            ' True when at least one table was found. An empty mTables also gives False and stops
            ' the import.
            Return rowsNotFound.Count <> mTables.Count

        Catch ex As Exception
            ErrorThread(ex)
            Throw ex
        Finally
            ' GetRow reads straight from the workbook, so it may only be called before this Close.
            mReader.Close()
        End Try
    End Function

    'Массив со строками
    Private rows As New ArrayList()

    ''' <summary>
    ''' Получение строки таблицы
    ''' </summary>
    ''' <param name="rowIndex"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetRow(ByVal rowIndex As Integer) As ArrayList
        Return mReader.ReadLine(rowIndex, mReader.LastColumnIndex)
    End Function

    ''' <summary>
    ''' Обработка таблицы
    ''' </summary>
    ''' <param name="table">таблица</param>
    ''' <param name="StartIndex">индекс начала таблицы</param>
    ''' <returns>Индекс последней строки с данными таблицы</returns>
    ''' <remarks></remarks>
    Private Function ParseTable(ByVal table As ImportCreditorTable, ByVal StartIndex As Integer) As Integer
        'Определяем индекс на строку после найденного ключевого слова
        'и начинаем считывать строки 
        'чтобы не сравниваться со строкой таблицы, в которой содержится название таблицы
        Dim rowIndex As Integer = StartIndex + 1

        ' StartIndex is the second header row, so data starts on the row after it. Report row
        ' numbers elsewhere are StartRowIndex plus the row's position in Rows. Example: second
        ' header row 10 and five data rows give rows 11 to 15.
        table.StartRowIndex = rowIndex
        Dim row As ArrayList = GetRow(rowIndex)

        While ImportCreditorHelper.CheckEndCondition(table, row) = False

            table.Rows.Add(row)


            rowIndex += 1

            row = GetRow(rowIndex)

        End While

        'строки с данными закончились
        mWriteLog.WriteLogText(String.Format("Количество записей с данными в таблице «{0}»: {1}", table.KeyWord, table.Rows.Count))

        If table.Rows.Count > 0 Then
            mWriteLog.WriteLogText(String.Format("    Строки с данными: с {0} по {1}", table.StartRowIndex, table.StartRowIndex + table.Rows.Count - 1))
        Else
            mWriteLog.WriteLogText(String.Format("    Нет строк с данными"))
        End If

        mWriteLog.WriteLogText("")

        ' FindTable ignores filled tables, so only the first matching occurrence of each keyword
        ' is parsed.
        table.IsFilled = True

        ' This is the row that met the end condition, one past the last data row.
        Return rowIndex

    End Function

    ''' <summary>
    ''' Поиск таблицы по ключевому слову
    ''' </summary>
    ''' <param name="keyRow">Строка с ключевыми словами таблиц</param>
    ''' <param name="rowIndex">Текущий индекс строки</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function FindTable(ByVal keyRow As ArrayList, ByRef rowIndex As Integer) As Integer

        For Each table As ImportCreditorTable In mTables
            'ищем в строке не заполненные таблицы 
            If table.IsFilled = False And ImportCreditorHelper.FindTableKeyWordInRow(table.KeyWord, keyRow) Then
                mWriteLog.WriteLogText(String.Format("Таблица «{0}» найдена в строке {1}", table.KeyWord, rowIndex.ToString))
                'Переходим на следующую строку и первая строка шапки таблицы
                rowIndex += 1

                'Чтение первой строки шапки
                Dim firstRow As ArrayList = GetRow(rowIndex)
                'если следующая строка не соответствует первой строке шапки таблицы то выходим
                If ImportCreditorHelper.FindStartHand(table, firstRow) = False Then
                    mWriteLog.WriteLogText(String.Format("Первая строка шапки таблицы «{0}» не найдена", table.KeyWord))

                    ' A table whose header does not match stays unfilled, so a later row with the
                    ' same keyword can still be taken for it.
                    Return rowIndex
                End If

                'Переходим к следующей строке: вторая строка шапки таблицы
                rowIndex += 1


                'Чтение второй строки шапки
                Dim secondRow As ArrayList = GetRow(rowIndex)

                'Именно тут надо проверить что,строка заголовков таблиц не соответствует 
                If ImportCreditorHelper.CompareHand(table, firstRow, secondRow, mWriteLog) = False Then
                    mWriteLog.WriteLogText(String.Format("Шапка таблицы «{0}» не соотвествует формату файла реестра. " + Environment.NewLine + "Возможная причина: " + Environment.NewLine + "Нумерация таблиц реестра не соответствует документу «ПРИКАЗ МИНИСТЕРСТВА ЭКОНОМИЧЕСКОГО РАЗВИТИЯ И ТОРГОВЛИ РОССИЙСКОЙ ФЕДЕРАЦИИ от 1 сентября 2004 г. N 233 ОБ УТВЕРЖДЕНИИ ТИПОВОЙ ФОРМЫ РЕЕСТРА ТРЕБОВАНИЙ КРЕДИТОРОВ». В нем отсутствует Таблица 14, поэтому нумерация таблиц после Таблицы 13 должна начинаться с 15.", table.KeyWord))
                    mWriteLog.WriteLogText("")
                    Return rowIndex
                End If

                'Парсинг данных таблицы
                Return ParseTable(table, rowIndex)
            End If
        Next

    End Function


    ''' <summary>
    ''' Обработка таблиц реестра
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ProcessRows() As Boolean

        mWriteLog.WriteLogText("ОБРАБОТКА ТАБЛИЦ ДОКУМЕНТА")
        mWriteLog.WriteLogText("----------------------------------------------------------------------")
        mWriteLog.WriteLogText("")

        ProcArgs.ProcStep = 1
        ProcArgs.CanCanceled = True

        If mIsImportCreditor = False Then
            ProcessClaims()
        Else
            ImportCreditor()
        End If

        Return True

    End Function

    ''' <summary>
    ''' Nothing is written to the database here; dsClaims is stored by Postprocessing unless the
    ''' import is a dry run.
    ''' </summary>
    Private Sub ImportCreditor()
        'Обрабатываем данные таблиц: проверяем, ищем кредиторов в базе и добавляем их в коллекцию нового списка кредиторов
        'сами таблицы реестра при этом не обрабатываем, сбор данных производится, только из таблиц сведений о кредиторах
        For Each table As ImportCreditorTable In mTables
            ' Only creditor tables with rows are read; claim and repayment tables are ignored in
            ' this mode.
            If table.Creditor = False Or table.IsEmpty Then Continue For

            ProcArgs.Count = table.Rows.Count
            mWriteLog.WriteLogText("Обработка таблицы: " + table.KeyWord + Environment.NewLine)
            For Each row As ArrayList In table.Rows
                Dim index As Integer = table.Rows.IndexOf(row)
                Dim rowNumber As Integer = index + table.StartRowIndex
                ProcArgs.Message = "Обработка строки: №" + CStr(rowNumber) + " " + table.KeyWord
                ProcArgs.Position = index
                'Выполняем проверку установленных данных
                'это раписано именно тут для большей наглядности того что одни типы таблиц не имеют данных вообще
                Dim mapper As New CreditorRowMapper(table, row)
                mapper.FillFromRow()

                'Выполняет проверку записи
                '-Проверяем правильность заполнения обязательных полей
                '-Выбираем записи из ДБ для получения идентификатора
                '-Проверяем найденные записи в базе данных
                '-Сохраняем найденные записи в таблицы реестра

                'Проверим правильность заполнения наименования кредитора
                Dim mayImport As Boolean = True
                If mapper.CreditorName = String.Empty Then
                    mWriteLog.WriteLogText("Строка №" + CStr(rowNumber) + ": Имя кредитора не может быть пустым")
                    mayImport = False
                End If

                'если запись проходит проверку
                If mayImport Then

                    'Ищем записи по наименованию
                    Dim newCreditors As ContactDS = ContactBO.ExistsByName(mapper.CreditorName, Nothing)

                    'Проверяем найденные записи
                    'кредиторы с таким названием уже есть в базе
                    If newCreditors.Contact.Count > 0 Then
                        mWriteLog.WriteLogText(ImportCreditorHelper.RowNumberString(rowNumber) + String.Format("Кредитор с именем  «{0}» уже существует в базе.", mapper.CreditorName) + Environment.NewLine + "Если это необходимо, уточните данные вручную или создайте нового кредитора с данными:" + Environment.NewLine + ImportCreditorHelper.BuildCreditorSummary(mapper))
                        ' A name already in the database is not added; the row is only reported.
                        Continue For
                    End If

                    'Проверяем: может это наименование уже было найдено
                    Dim updated As Boolean = False
                    Dim newRow As ContactDS.ContactRow
                    ' Single quotes are doubled for the DataTable filter syntax, e.g. A'B becomes
                    ' lastname='A''B'.
                    Dim nameFilter As String = "lastname='" + mapper.CreditorName.Replace("'", "''") + "'"
                    ' Workbook rows with the same name merge into one pending contact: the later
                    ' row is mapped onto the same ContactRow.
                    If dsClaims.Contact.Select(nameFilter).Length > 0 Then
                        newRow = CType(dsClaims.Contact.Select(nameFilter)(0), ContactDS.ContactRow)

                    Else
                        'Новый кредитор
                        newRow = ContactBO.NewContactRow(dsClaims)
                        ' A new row is added to dsClaims only after MapCreditorToContact has
                        ' filled it; a reused row already belongs to dsClaims.
                        updated = True
                    End If


                    ' The last argument is True only for the first two tables, positions 0 and 1
                    ' in mTables.
                    Dim chk As String = ImportCreditorHelper.MapCreditorToContact(mapper, newRow, mTables.IndexOf(table) <= 1)

                    If chk <> String.Empty Then
                        mWriteLog.WriteLogText(ImportCreditorHelper.RowNumberString(rowNumber) + Environment.NewLine + chk)
                    End If

                    'Добавляем в таблицу создаваемых записей        
                    If updated Then dsClaims.Contact.AddContactRow(newRow)

                    mWriteLog.WriteLogText(ImportCreditorHelper.RowNumberString(rowNumber) + String.Format("В базу данных будет добавлен кредитор «{0}» со следующими данными:", mapper.CreditorName))
                    mWriteLog.WriteLogText(ImportCreditorHelper.BuildContactDescription(newRow))
                    mWriteLog.WriteLogText("Проверьте правильность данных. Если они не соответствуют действительности, исправьте их с помощью формы свойств кредитора." + Environment.NewLine)
                End If
            Next
            mWriteLog.WriteLogText("")
        Next
        mWriteLog.WriteLogText("")
    End Sub

    '''<summary>
    '''присвоение присвоение прочитанных таблице кредиторов в переменные
    '''</summary>
    '''<param name="_QueueNo">номер очереди</param>
    '''<returns>таблицы (кредиторы,требования,погашения)</returns>
    '''<remarks></remarks>

    Friend Function BuildQueueData(ByVal _QueueNo As Int64) As CreditorTables
        ' Positions in mTables follow the order GetTables returns for the queue and part; changing
        ' that order changes which table is read as creditors, claims, pledges or repayments.
        ' Members not assigned stay Nothing, and a queue other than 1, 2, 3, 4 or 10 yields no
        ' tables at all.
        Dim result As New CreditorTables
        With result
            Select Case _QueueNo
                Case 1
                    .PersonTable = DirectCast(mTables.Item(0), ImportCreditorTable)
                    .PersonSecondaryTable = DirectCast(mTables.Item(1), ImportCreditorTable)
                    .EntitySecondaryTable = DirectCast(mTables.Item(2), ImportCreditorTable)
                Case 2
                    .PersonTable = DirectCast(mTables.Item(0), ImportCreditorTable)
                    .PersonSecondaryTable = DirectCast(mTables.Item(1), ImportCreditorTable)
                    .EntitySecondaryTable = DirectCast(mTables.Item(2), ImportCreditorTable)

                Case 3, 4, 10
                    ' Queue 4 uses the layouts of parts 2 and 4 (see GetPartIndex). Only layout 1
                    ' sets EntityTable, the pledge table, and layout 3 has no creditor table.
                    Select Case Me.GetPartIndex(CInt(_QueueNo), CInt(partNo))
                        Case 1
                            .PersonTable = DirectCast(mTables.Item(0), ImportCreditorTable)
                            .PersonSecondaryTable = DirectCast(mTables.Item(1), ImportCreditorTable)

                            .EntityTable = DirectCast(mTables.Item(2), ImportCreditorTable)
                            .EntitySecondaryTable = DirectCast(mTables.Item(3), ImportCreditorTable)

                        Case 2
                            .PersonTable = DirectCast(mTables.Item(0), ImportCreditorTable)
                            .PersonSecondaryTable = DirectCast(mTables.Item(1), ImportCreditorTable)
                            .EntitySecondaryTable = DirectCast(mTables.Item(2), ImportCreditorTable)
                        Case 3
                            .PersonSecondaryTable = DirectCast(mTables.Item(0), ImportCreditorTable)
                            .EntitySecondaryTable = DirectCast(mTables.Item(1), ImportCreditorTable)
                        Case 4
                            .PersonTable = DirectCast(mTables.Item(0), ImportCreditorTable)
                            .PersonSecondaryTable = DirectCast(mTables.Item(1), ImportCreditorTable)
                            .EntitySecondaryTable = DirectCast(mTables.Item(2), ImportCreditorTable)

                    End Select
            End Select
        End With

        Return result

    End Function

#Region "Helpers"

    'получение номера части при наличии или отсутствии таблиц сведений 
    'о залоговых обязательствах у 3 очереди
    '(нужно что бы при наличии 3 очереди и наличии залогов таблиы залогов,требований,погашений не сместились 
    'на первую часть 3 очереди(иначе в БД они не попадут))
    '(аналогичная схема работы с таблицами реестра в отягощающей 3 очереди
    'и 3 очереди основной части реестра)
    Private Function GetPartIndex(ByVal queue As Integer, ByVal part As Integer) As Integer

        ' Example: queue 4 part 1 gives 2 and queue 4 part 2 gives 4; any other queue or part is
        ' returned unchanged.
        Dim retPart As Integer = part

        'если очередь 4(у нас под 4 очередь отяготительных залогов попадает 3 очередь)
        If queue = 4 Then
            'если она раздробленная
            If part = 1 Then
                retPart = 2
            End If
            If part = 2 Then
                retPart = 4
            End If
        End If

        Return retPart


    End Function
#End Region

    ''' <summary>
    ''' Обрабатываем данные указанной очереди: ищем кредиторов в базе и добавляем их реестры, добавляем таблицы реестра 
    ''' к найденным кредиторам с учетом таблиц: реестр требований, реестр погашений, отягощающие обязательства
    ''' </summary>
    Private Sub ProcessClaims()
        Dim q As CreditorTables = Me.BuildQueueData(Me.queueNo)

        'формируем сообщение если в документе нет таблиц по которым идет обработка
        '(начинаем обработку только если в пришедшем обработке в данных таблиц таблицы присутствуют)
        If q.PersonTable Is Nothing And queueNo <> 10 And queueNo <> 3 And partNo <> 3 Or q.PersonSecondaryTable Is Nothing Then
            'если таблиц нет .. и такая же очередь была передана для обработки(тогда выводим сообщение не найдено)
            If queueNo < 4 Then
                ' Queues 4 and 10 are both reported as queue 3, with the part number mapped by
                ' GetPartIndex.
                mWriteLog.WriteLogText("Данные по очереди №" + CStr(queueNo) + " часть №" + CStr(partNo) + " не найдены!")
            Else
                mWriteLog.WriteLogText("Данные о зареестровых требованиях по очереди №3 часть №" + CStr(GetPartIndex(CInt(queueNo), CInt(partNo))) + " не найдены!")
            End If
        Else
            Dim count As Integer = 0
            'признак обработки третьей очереди
            Dim isThird As Boolean = ((queueNo = 3) Or (queueNo = 10))

            'обрабатываем заголовки - 2 таблицы (таблицы реестра требований кредиторов и реестра погашений 
            'не имеют заголовков, обрабатываем строки таблиц
            'пропускаем таблицу кредиторов если обрабатывается третья очередь и третья часть она приходит 
            'под другими номерами - 1,2,4(см. GetPartIndex функция) и ее не нужно обрабатывать
            If Not (isThird And partNo = 3) Then
                ' Creditors go first: AnalyzeClaim and AnalyzePawnTable look creditors up in
                ' mRegClaims, and pledges and repayments look claims up in mClaims, which
                ' AnalyzeClaim fills.
                AnalyzeCreditor(q)
            End If

            'Обрабатываем данные таблицы заголовка: для таблицы: реестр требований, реестр погашений, Сведения о требованиях
            'кредиторов по процентам, начисленным на сумму требований
            If isThird And partNo = 3 Then
                ' Part 3 has no creditor table of its own; its interest claims refer to creditors
                ' and claims already stored for the other parts, which PercentClaimTable reads
                ' from the database.
                PercentClaimTable(q)

            Else
                AnalyzeClaim(q)

            End If

                'Обрабатываем Сведения о залоговых обязательствах перобретения права аренды, следующие за основной таблицей реестра
                'требований
                If isThird And partNo = 1 Then
                    AnalyzePawnTable(q)
                End If
                'Обрабатываем таблицу реестра погашений
                'для третьей очереди (3-я и 9-я) 3-й части Таблица содержит сведения  о  погашении    требований по процентам,
                'начисленным на сумму требований кредиторов (за  исключением требований кредиторов, обладающих обеспечительным 
                'залогом имущества и  являющимся   уполномоченным  органом), вместе с тем Таблица не содержит сведений о погашении 
                'требований,    обеспеченных  обеспечительным   залогом имущества (за исключением требований уполномоченного 
                'органа), которые  приведены в Таблице 2, или сведений о  погашении требований по процентам, начисленным на требования,
                'обеспеченные обеспечительным  залогом имущества (за исключением требований уполномоченного органа), которые приведены
                'в Таблице 4
                'для 1,2 и 4 очередей в таблице "Таблица 4" (это AnalyzeInterestClaimHistory метод) не приходит столбец "Дата погашения" Таблица №4
                If (isThird And partNo = 3) Then
                    AnalyzeInterestClaimHistory(q)
                Else


                    AnalyzeClaimHistory(q)
                End If

            mWriteLog.WriteLogText("")

        End If

    End Sub

#Region "Обработка таблиц Реестра"

    ''' <summary>
    ''' Обработка таблицы Реестра кредиторов
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub AnalyzeCreditor(ByVal queuedata As CreditorTables)
        With queuedata

            mWriteLog.WriteLogText("Анализ таблицы реестра кредиторов: " + .PersonTable.KeyWord)
            'Обрабатываем поля. Обрабатываем записи таблицы реестра 

            'Начинаем проходить по всем записям 
            Dim count As Integer = 0
            For Each row As ArrayList In .PersonTable.Rows
                Dim rowNumber As Integer = count + .PersonTable.StartRowIndex
                'Устанавливаем данные контактного лица
                Dim mapper As New CreditorRowMapper(.PersonTable, row)
                mapper.FillFromRow()
                'Подготваливаем объект данных
                Dim contactId As Guid = Guid.Empty

                'Пытаемся найти запись о кредиторе
                Dim records As ContactDS.ContactDataTable = ContactBO.ExistsByName(mapper.CreditorName, Nothing).Contact

                'Пока считаем, что у нас создается только один кредитор
                'проверяем, если записей больше одной, выводим сообщение,
                'записи не несколько
                If records.Count > 0 Then
                    ' With several contacts of the same name contactId stays Guid.Empty and the
                    ' row is still added to the registry.
                    If records.Count > 1 Then
                    Else
                        'иначе ищем ИД контакта
                        contactId = records(0).contact_id
                    End If
                Else
                    'если контакт не найден выводим сообщение
                    mWriteLog.WriteLogText("Строка №" + (count + .PersonTable.StartRowIndex).ToString() + ": Кредитор «" + mapper.CreditorName + "» не найден")
                    ' A creditor missing from the database ends the whole table: the rows after it
                    ' are not read, and their claims later report a missing creditor.
                    Exit Sub
                End If

                Dim ds As New CreditorRegistryDS
                'Создаем запись в таблице реестра
                Dim newCreditor As CreditorRegistryDS.CreditorRegistryRow = CreditorRegistryBO.NewCreditorRegistryRow(ds)

                'обрабатываем номер пп в таблице реестра
                Dim numberLine As Integer = Util.GetIntRegex(mapper.ClauseNumber)
                If numberLine > 0 Then
                    newCreditor.number_line = CType(Util.GetIntRegex(mapper.ClauseNumber), Int64)
                End If

                ' A registry number that is not numeric throws here, and the exception ends the
                ' whole import through the catch in StartImport.
                newCreditor.creditor_no = CType(mapper.RegistryNumber, Int64)
                newCreditor.contact_id = contactId


                newCreditor.queue = CByte(queueNo)
                newCreditor.part = CByte(partNo)
                newCreditor.manproc_id = manprocId
                newCreditor._name = mapper.CreditorName

                DBCommon.SetDbValue(newCreditor, "date_in", Parser.GetData(mapper.RegistryEntryDate), DBCommon.DBTypeEnum.DateType)
                DBCommon.SetDbValue(newCreditor, "note", mapper.ChangeNote, DBCommon.DBTypeEnum.NullType)

                'Проверка замены
                If mRegClaims.ContainsKey(mapper.RegistryNumber) Then

                    Dim dsOld As CreditorRegistryDS = CType(mRegClaims(mapper.RegistryNumber), CreditorRegistryDS)
                    Dim oldRow As CreditorRegistryDS.CreditorRegistryRow = dsOld.CreditorRegistry(0)

                    mWriteLog.WriteLogText(RowNumberString(rowNumber) + " " + "Найдена замена кредитора №" + mapper.RegistryNumber + ": «" + dsOld.CreditorRegistry(0)._name + "» на «" + mapper.CreditorName + "».")

                    mRegClaims.Remove(mapper.RegistryNumber)
                End If

                'Добавляем запись в таблицу реестра
                ds.CreditorRegistry.AddCreditorRegistryRow(newCreditor)
                mRegClaims.Add(mapper.RegistryNumber, ds)

                mWriteLog.WriteLogText(RowNumberString(rowNumber) + " " + "Кредитор «" + mapper.CreditorName + "» с номером " + mapper.RegistryNumber + " добавлен в реестр")

                count += 1
            Next
            mWriteLog.WriteLogText("")
        End With
    End Sub

    ''' <summary>
    ''' Номер строки таблицы
    ''' </summary>
    ''' <param name="number"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function RowNumberString(ByVal number As Integer) As String
        Return "Строка №" + number.ToString() + ":"
    End Function


    ''' <summary>
    ''' Обработка таблицы Реестр требований кредиторов
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub AnalyzeClaim(ByVal queuedata As CreditorTables)
        With queuedata
            mWriteLog.WriteLogText("Анализ таблицы реестра требований: " + .PersonSecondaryTable.KeyWord)

            'Шаблон ключа вычисление в сводной таблице
            ' 'КЛЮЧ: номер п/п + '-' + номер кредитора + '-' + номер_требования
            Dim hashClaimsKeys As New Hashtable

            'Обходим все строки таблицы реестра требований
            Dim count As Integer = 0

            For Each row As ArrayList In .PersonSecondaryTable.Rows
                Dim keysstroka As New StringBuilder
                'Берем запись реестра
                Dim mapper As New CreditorRowMapper(.PersonSecondaryTable, row)
                mapper.FillFromRow()

                'выполняем проверку всех основных полей таблицы mapped'а
                'Проверяем поля
                'проверяем поля по контрагенту
                Dim ds As CreditorRegistryDS = CType(mRegClaims(mapper.RegistryNumber), CreditorRegistryDS)
                ' The creditor must come from the creditor table of this same import; without it
                ' no other field of the row is checked.
                If IsNothing(ds) OrElse ds.CreditorRegistry.Rows.Count = 0 Then
                    keysstroka.Append(ImportCreditorHelper.RowNumberString(count + .PersonSecondaryTable.StartRowIndex) + String.Format("Не найден кредитор №{0}, на которого ссылается требование", mapper.RegistryNumber) + Environment.NewLine)
                End If
                If keysstroka.Length = 0 Then

                    'Проверяем наличие номера требования
                    Dim lineNumber As Integer = Util.GetIntRegex(mapper.ClauseNumber)
                    If lineNumber <= 0 Then

                        keysstroka.Append(ImportCreditorHelper.RowNumberString(count + .PersonSecondaryTable.StartRowIndex) + "Номер записи требования кредитора не найден" + Environment.NewLine)
                    End If

                    'Проверяем наличие номера требования по реестру
                    Dim ClaimNumbw As Integer = 0
                    If Util.IsInt(mapper.ClaimRegistryNumber) Then
                        ClaimNumbw = StringUtil.ParseInt(mapper.ClaimRegistryNumber)
                    End If

                    If ClaimNumbw <= 0 Then
                        keysstroka.Append(ImportCreditorHelper.RowNumberString(count + .PersonSecondaryTable.StartRowIndex) + "Номер требования кредитора не найден" + Environment.NewLine)
                    End If

                    'Проверяем наличие суммы требования
                    If StringUtil.IsCurrency(mapper.ClaimAmount) = False Then
                        keysstroka.Append(ImportCreditorHelper.RowNumberString(count + .PersonSecondaryTable.StartRowIndex) + "Размер требования кредитора не найден" + Environment.NewLine)
                    End If

                    'Проверяем наличие  основания
                    If mapper.CourtRulingRequisites = String.Empty Then
                        keysstroka.Append(ImportCreditorHelper.RowNumberString(count + .PersonSecondaryTable.StartRowIndex) + "Основание включения требования кредитора не найдено" + Environment.NewLine)
                    End If

                    'Проверяем наличие  даты внесения в реестр
                    If mapper.RegistryEntryDate = String.Empty Then
                        keysstroka.Append(ImportCreditorHelper.RowNumberString(count + .PersonSecondaryTable.StartRowIndex) + "Дата внесенения требования в реестр не найдена" + Environment.NewLine)
                    End If
                End If


                'Если все ок, то добавляем данные в реестр
                If keysstroka.Length = 0 Then
                    'В требовании пытаемся 
                    Dim newClaim As CreditorRegistryDS.CreditorClaimRow = CreditorClaimBO.NewCreditorClaimRow(ds)
                    newClaim.include = True


                    ' number_line is the number extracted from the clause cell, the same value
                    ' that forms key_cur.
                    DBCommon.SetDbValue(newClaim, "number_line", CStr(Util.GetIntRegex(mapper.ClauseNumber)), DBCommon.DBTypeEnum.NumberType)
                    DBCommon.SetDbValue(newClaim, "claim_no", mapper.ClaimRegistryNumber, DBCommon.DBTypeEnum.NumberType)
                    DBCommon.SetDbValue(newClaim, "date_in", Parser.GetData(mapper.RegistryEntryDate), DBCommon.DBTypeEnum.DateType)
                    DBCommon.SetDbValue(newClaim, "claim", mapper.BasisDocument, DBCommon.DBTypeEnum.NullType)
                    DBCommon.SetDbValue(newClaim, "claim_date", Parser.GetData(mapper.ClaimDate), DBCommon.DBTypeEnum.DateType)
                    DBCommon.SetDbValue(newClaim, "claim_sum", mapper.ClaimAmount, DBCommon.DBTypeEnum.DecimalType)
                    DBCommon.SetDbValue(newClaim, "reason", mapper.CourtRulingRequisites, DBCommon.DBTypeEnum.NullType)
                    DBCommon.SetDbValue(newClaim, "commitment", mapper.ObligationType, DBCommon.DBTypeEnum.NullType)
                    DBCommon.SetDbValue(newClaim, "note", mapper.ChangeNote, DBCommon.DBTypeEnum.NullType)

                    'только для требования
                    'Ключ для текущего кредитора!!!!
                    Dim num_next As Int64 = Parser.GetFirstNumber(mapper.ChangeNote)
                    Dim key_next As String = num_next.ToString + "-" + mapper.ClaimRegistryNumber
                    Dim key_cur As String = CStr(Util.GetIntRegex(mapper.ClauseNumber)) + "-" + mapper.ClaimRegistryNumber

                    ' DoReplace adds newClaim to ds.CreditorClaim itself, so the row must not be
                    ' added again here. key_cur is this row's clause number and claim number;
                    ' key_next is the first number in the change note and the claim number.
                    ' Example: clause 7, claim 12 and a note whose first number is 9 give key_next
                    ' "9-12"; a later row with clause 9 and claim 12 finds "9-12" and replaces the
                    ' clause 7 row.
                    DoReplace(hach:=hashClaimsKeys, numberNext:=num_next, keyNext:=key_next _
                        , keyCur:=key_cur, rowIndex:=count + .PersonSecondaryTable.StartRowIndex, ds:=ds, row:=newClaim _
                        , mapper:=mapper, isDel:=True)


                    ' The DataSet stored here is the same object held in mRegClaims for this
                    ' creditor, so pledges and repayments later attached through mClaims end up in
                    ' the DataSet that Postprocessing saves from mRegClaims. Only the first
                    ' DataSet seen for a claim number is kept.
                    If Not mClaims.ContainsKey(mapper.ClaimRegistryNumber) Then mClaims.Add(mapper.ClaimRegistryNumber, ds)

                    mWriteLog.WriteLogText(ImportCreditorHelper.RowNumberString(count + .PersonSecondaryTable.StartRowIndex) + String.Format("Требование №{0} добавлено в реестр", mapper.ClaimRegistryNumber))
                End If
                If keysstroka.Length <> 0 Then
                    mWriteLog.WriteLogText(keysstroka.ToString)
                End If
                count += 1
            Next
            mWriteLog.WriteLogText("")
        End With
    End Sub


    ''' <summary>
    ''' Обработка таблицы Сведения о требованиях кредиторов по процентам, начисленным на сумму требований
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub PercentClaimTable(ByVal queuedata As CreditorTables)
        With queuedata
            mWriteLog.WriteLogText("Анализ таблицы Сведений о требованиях кредиторов по процентам, начисленным на сумму требований: " + .PersonSecondaryTable.KeyWord)

            'Обходим все строки таблицы реестра требований
            Dim count As Integer = 0

            'Шаблон ключа вычисление в сводной таблице
            ' 'КЛЮЧ: номер п/п + '-' + номер кредитора + '-' + номер_требования
            Dim hashClaimsKeys As New Hashtable

            For Each row As ArrayList In .PersonSecondaryTable.Rows
                'Берем запись реестра
                Dim mapper As New CreditorRowMapper(.PersonSecondaryTable, row)
                mapper.FillFromRow()

                'Конструируем строку с ошибками
                Dim error_message As New StringBuilder

                ' An invalid creditor or claim number skips every later check for the row, so only
                ' the format errors are reported.
                Dim creditor As New PercentCreditor(mapper.RegistryNumber, CInt(queueNo))
                If creditor.Valid = False Then
                    error_message.Append(ImportCreditorHelper.RowNumberString(count + .PersonSecondaryTable.StartRowIndex) + "Номер кредитора отсутствует или задан в неправильном формате" + Environment.NewLine)
                End If


                Dim claim As New PercentClaim(mapper.ClaimRegistryNumber, CInt(queueNo))
                If claim.Valid = False Then
                    error_message.Append(ImportCreditorHelper.RowNumberString(count + .PersonSecondaryTable.StartRowIndex) + "Номер требования отсутствует или задан в неправильном формате" + Environment.NewLine)
                End If


                'Проверяем валидность правил очередей/частей кредиторов и требований
                If error_message.Length = 0 Then
                    'Сделан дубляж самих проверок на случай изменения и спецефичности указаний очередей 
                    'то можно внести изменения с малой толикой вероятности
                    'ошибки в чужом коде
                    'проверяем основные моменты -11 и 10 часть 3 очереди
                    If creditor._Queue <> 3 AndAlso creditor._Queue <> 10 Then error_message.Append(ImportCreditorHelper.RowNumberString(count + .PersonSecondaryTable.StartRowIndex) + String.Format("Номер кредитора должен быть только из третьей очереди. Найденная очередь: {0}", creditor._Queue) + Environment.NewLine)
                    ' Only creditors and claims of queue 3 or 10, outside part 3, can carry
                    ' interest claims.
                    If creditor._Part = 3 Then error_message.Append(ImportCreditorHelper.RowNumberString(count + .PersonSecondaryTable.StartRowIndex) + String.Format("Номер кредитора не может быть из третьей части третьей очереди. Найденная часть: {0}", creditor._Part) + Environment.NewLine)

                    If claim._Queue <> 3 AndAlso claim._Queue <> 10 Then error_message.Append(ImportCreditorHelper.RowNumberString(count + .PersonSecondaryTable.StartRowIndex) + String.Format("Номер требования должен быть только из третьей очереди. Найденная очередь: {0}", claim._Queue) + Environment.NewLine)
                    If claim._Part = 3 Then error_message.Append(ImportCreditorHelper.RowNumberString(count + .PersonSecondaryTable.StartRowIndex) + String.Format("Номер требования не может быть из третьей части третьей очереди. Найденная часть: {0}", claim._Part) + Environment.NewLine)

                    If creditor._Queue <> claim._Queue OrElse creditor._Part <> claim._Part Then error_message.Append(ImportCreditorHelper.RowNumberString(count + .PersonSecondaryTable.StartRowIndex) + String.Format("Номера очереди и части реестра в сведениях о кредиторе и требовании должны совпадать.Найденные номера: кредитор - {0}P, {1}Ч, требование - {2}Р, {3}Ч", creditor._Queue, creditor._Part, claim._Queue, claim._Part) + Environment.NewLine)

                End If

                Dim ds As New CreditorRegistryDS
                Dim parentCreditor As CreditorRegistryDS.CreditorRegistryRow = Nothing
                If error_message.Length = 0 Then
                    ' Creditor and claim are looked up in the stored registry of the queue and
                    ' part carried by the numbers, not among rows of this workbook, so the parent
                    ' parts have to be saved before part 3 is imported.
                    CreditorRegistryBO.GetList(manprocId, CType(creditor._Queue, Byte), CType(creditor._Part, Byte), ds, False, Nothing, Nothing)

                    'Проверчем наличие кредитора
                    Dim rows As DataRow() = ds.CreditorRegistry.Select("creditor_no=" & CType(creditor._Number, String))
                    If rows.Length = 0 Then
                        error_message.Append(ImportCreditorHelper.RowNumberString(count + .PersonSecondaryTable.StartRowIndex) + String.Format("В реестре кредиторов для выбранной процедуры не найдена запись о кредиторе №{0}", creditor._Number))
                    Else
                        parentCreditor = CType(rows(0), CreditorRegistryDS.CreditorRegistryRow)
                    End If

                End If

                'создаем объект для ссылки
                Dim parentClaim As CreditorRegistryDS.CreditorClaimRow = Nothing

                If error_message.Length = 0 Then
                    'Проверчем наличие требования по процентам
                    CreditorClaimBO.GetList(manprocId, CType(claim._Queue, Byte), CType(claim._Part, Byte), ds, False, Nothing)

                    ' The claim is searched only by claim_no within the queue and part of the
                    ' claim number, not among the claims of parentCreditor.
                    Dim rows As DataRow() = ds.CreditorClaim.Select("claim_no=" & CType(claim._Number, String))
                    If rows.Length = 0 Then
                        error_message.Append(ImportCreditorHelper.RowNumberString(count + .PersonSecondaryTable.StartRowIndex) + String.Format("В реестре кредиторов для выбранной процедуры не найдена запись о требовании №{0}", claim._Number))
                    Else
                        parentClaim = CType(rows(0), CreditorRegistryDS.CreditorClaimRow)
                    End If
                End If

                If error_message.Length = 0 Then
                    If mapper.RegistryEntryDate = String.Empty Then error_message.Append(ImportCreditorHelper.RowNumberString(count + .PersonSecondaryTable.StartRowIndex) + String.Format("Дата внесения записи в реестр отсутствует или задана неправильно"))
                    If StringUtil.IsCurrency(mapper.InterestClaimAmount) = False Then error_message.Append(ImportCreditorHelper.RowNumberString(count + .PersonSecondaryTable.StartRowIndex) + "Не найден размер требования по процентам" + Environment.NewLine)
                    If mapper.BasisDocument = String.Empty Then error_message.Append(ImportCreditorHelper.RowNumberString(count + .PersonSecondaryTable.StartRowIndex) + "Не найдено основание включения требования по процентам" + Environment.NewLine)
                    Dim ClaimNumbw As Integer = 0
                    If Util.IsInt(mapper.InterestClaimNumber) Then
                        ClaimNumbw = StringUtil.ParseInt(mapper.InterestClaimNumber)
                    End If
                    If ClaimNumbw <= 0 Then error_message.Append(ImportCreditorHelper.RowNumberString(count + .PersonSecondaryTable.StartRowIndex) + "Не найден номер требования по процентам по реестру" + Environment.NewLine)
                    Dim lineNumber As Integer = Util.GetIntRegex(mapper.ClauseNumber)
                    If lineNumber <= 0 Then error_message.Append(ImportCreditorHelper.RowNumberString(count + .PersonSecondaryTable.StartRowIndex) + "Не найден номер записи требования по процентам по реестру" + Environment.NewLine)

                End If

                'Если все ок, то добавляем данные в реестр
                If error_message.Length = 0 Then
                    ' Each interest claim gets its own DataSet; it is tied to the stored creditor
                    ' and claim only through registry_id and claim_ref_id.
                    Dim newDS As New CreditorRegistryDS
                    Dim newClaim As CreditorRegistryDS.CreditorClaimRow = CreditorClaimBO.NewCreditorClaimRow(newDS)
                    newClaim.include = True
                    DBCommon.SetDbValue(newClaim, "date_in", Parser.GetData(mapper.RegistryEntryDate), DBCommon.DBTypeEnum.DateType)
                    newClaim.registry_id = parentCreditor.registry_id


                    newClaim.claim_ref_id = parentClaim.claim_id
                    ' A missing or non-numeric rate is stored as zero.
                    If StringUtil.IsCurrency(mapper.InterestRate) = False Then
                        mapper.InterestRate = "0,0"
                    End If
                    DBCommon.SetDbValue(newClaim, "perc_rate", CStr(CDec(mapper.InterestRate)), DBCommon.DBTypeEnum.DecimalType)
                    DBCommon.SetDbValue(newClaim, "perc_period", mapper.InterestPeriod, DBCommon.DBTypeEnum.NullType)
                    DBCommon.SetDbValue(newClaim, "number_line", CStr(Util.GetIntRegex(mapper.ClauseNumber)), DBCommon.DBTypeEnum.NumberType)

                    DBCommon.SetDbValue(newClaim, "claim_no", mapper.InterestClaimNumber, DBCommon.DBTypeEnum.NumberType)
                    DBCommon.SetDbValue(newClaim, "claim_sum", mapper.InterestClaimAmount, DBCommon.DBTypeEnum.DecimalType)
                    DBCommon.SetDbValue(newClaim, "reason", mapper.BasisDocument, DBCommon.DBTypeEnum.NullType)
                    DBCommon.SetDbValue(newClaim, "note", mapper.ChangeNote, DBCommon.DBTypeEnum.NullType)
                    'только для требования
                    'Ключ для текущего кредитора!!!!
                    Dim num_next As Int64 = Parser.GetFirstNumber(mapper.ChangeNote)
                    Dim key_next As String = num_next.ToString + "-" + mapper.InterestClaimNumber
                    Dim key_cur As String = CStr(Util.GetIntRegex(mapper.ClauseNumber)) + "-" + mapper.InterestClaimNumber
                    Dim replaced As Boolean = hashClaimsKeys.ContainsKey(key_cur)

                    DoReplace(hach:=hashClaimsKeys, numberNext:=num_next, keyNext:=key_next _
                        , keyCur:=key_cur, rowIndex:=count + .PersonSecondaryTable.StartRowIndex, ds:=newDS, row:=newClaim _
                        , mapper:=mapper, isDel:=False)


                    If replaced OrElse Not mClaims.ContainsKey(mapper.InterestClaimNumber) Then mClaims(mapper.InterestClaimNumber) = newDS

                    mWriteLog.WriteLogText(ImportCreditorHelper.RowNumberString(count + .PersonSecondaryTable.StartRowIndex) + String.Format("Требование по процентам №{0} добавлено в реестр", mapper.InterestClaimNumber))
                End If
                If error_message.Length <> 0 Then mWriteLog.WriteLogText(error_message.ToString())

                count += 1
                mWriteLog.WriteLogText("")
            Next
            mWriteLog.WriteLogText("")

        End With
    End Sub

    ''' <summary>
    ''' Замена записи требования по номеру п/п
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DoReplace(ByVal hach As Hashtable, ByVal numberNext As Int64, ByVal keyNext As String, ByVal keyCur As String, ByVal rowIndex As Integer, ByVal ds As CreditorRegistryDS, ByVal row As DataRow, ByVal mapper As CreditorRowMapper, ByVal isDel As Boolean)
        ' A row is replaced only when an earlier row of the same table named this row's clause
        ' number in its note. With isDel False the earlier row stays in its own DataSet and is
        ' only dropped from the key table.
        If hach.ContainsKey(keyCur) Then
            Dim oldRow As CreditorRegistryDS.CreditorClaimRow = CType(hach(keyCur), CreditorRegistryDS.CreditorClaimRow)
            mWriteLog.WriteLogText(ImportCreditorHelper.RowNumberString(rowIndex) + " Найдена замена требования №" + mapper.ClaimRegistryNumber + ", №п/п " + CStr(oldRow.number_line) + " на №п/п " + mapper.ClauseNumber + ".")
            If isDel AndAlso oldRow.Table IsNot Nothing Then
                oldRow.Table.Rows.Remove(oldRow)
            End If
            hach.Remove(keyCur)
        End If
        ' Unlike the pledge and repayment overloads, this one adds the row itself, after any
        ' replaced row is removed. Only the first row to name a given keyNext is remembered.
        ds.CreditorClaim.Rows.Add(row)
        If Not hach.ContainsKey(keyNext) Then
            hach.Add(keyNext, row)
        End If
    End Sub

    ''' <summary>
    ''' Замена записи залогового обязательства по номеру п/п
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DoReplace(ByVal hach As Hashtable, ByVal numberNext As Int64, ByVal keyNext As String, ByVal keyCur As String, ByVal rowIndex As Integer, ByVal ds As CreditorRegistryDS, ByVal row As CreditorRegistryDS.CreditorClaimPawnRow, ByVal mapper As CreditorRowMapper)
        If hach.ContainsKey(keyCur) Then
            Dim oldRow As CreditorRegistryDS.CreditorClaimPawnRow = CType(hach(keyCur), CreditorRegistryDS.CreditorClaimPawnRow)
            mWriteLog.WriteLogText(String.Format(ImportCreditorHelper.RowNumberString(rowIndex)) + " Найдена замена строки №п/п " + CStr(oldRow.number_line) + " на №п/п " + mapper.ClauseNumber + ".")
            hach.Remove(keyCur)
            ' The caller adds the new pledge row after this returns, so only the old row is
            ' removed here.
            ds.CreditorClaimPawn.RemoveCreditorClaimPawnRow(oldRow)
        End If
        If Not hach.ContainsKey(keyNext) Then
            hach.Add(keyNext, row)
        End If
    End Sub

    ''' <summary>
    ''' Замена записи погашения по номеру п/п
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DoReplace(ByVal hach As Hashtable, ByVal numberNext As Int64, ByVal keyNext As String, ByVal keyCur As String, ByVal rowIndex As Integer, ByVal ds As CreditorRegistryDS, ByVal row As CreditorRegistryDS.CreditorClaimHistoryRow, ByVal mapper As CreditorRowMapper)
        If hach.ContainsKey(keyCur) Then
            Dim oldRow As CreditorRegistryDS.CreditorClaimHistoryRow = CType(hach(keyCur), CreditorRegistryDS.CreditorClaimHistoryRow)
            mWriteLog.WriteLogText(String.Format(ImportCreditorHelper.RowNumberString(rowIndex)) + " Найдена замена строки №п/п " + CStr(oldRow.number_line) + " на №п/п " + mapper.ClauseNumber + ".")
            hach.Remove(keyCur)
            ' The caller adds the new repayment row after this returns, so only the old row is
            ' removed here.
            ds.CreditorClaimHistory.RemoveCreditorClaimHistoryRow(oldRow)
        End If
        If Not hach.ContainsKey(keyNext) Then
            hach.Add(keyNext, row)
        End If
    End Sub

    ''' <summary>
    ''' Обработка таблицы Сведения о залоговых обязательствах перобретения права аренды, следующие за основной таблицей требований
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub AnalyzePawnTable(ByVal queuedata As CreditorTables)

        With queuedata
            mWriteLog.WriteLogText("Анализ таблицы Сведений о залоговых обязательствах: " + .EntityTable.KeyWord)
            Dim count As Integer = 0
            'Шаблон ключа вычисление в сводной таблице
            ' 'КЛЮЧ: номер п/п + '-' + номер кредитора + '-' + номер_требования
            Dim hashClaimsKeys As New Hashtable

            For Each row As ArrayList In .EntityTable.Rows
                'Устанавливаем данные контактного лица
                Dim rowNumber As Integer = count + .EntityTable.StartRowIndex
                Dim mapper As New CreditorRowMapper(.EntityTable, row)
                mapper.FillFromRow()

                'Собираем ошибки
                Dim error_message As New StringBuilder

                ' Both the creditor and the claim must come from the creditor and claim tables of
                ' this import.
                Dim rd As CreditorRegistryDS = CType(mRegClaims(mapper.RegistryNumber), CreditorRegistryDS)
                If IsNothing(rd) Then error_message.Append(ImportCreditorHelper.RowNumberString(rowNumber) + "Номер кредитора залогового обязательства не найден" + Environment.NewLine)
                Dim ds As CreditorRegistryDS = CType(mClaims(mapper.ClaimRegistryNumber), CreditorRegistryDS)
                Dim crClaim As CreditorRegistryDS.CreditorClaimRow = Nothing
                If IsNothing(ds) Then
                    error_message.Append(ImportCreditorHelper.RowNumberString(rowNumber) + "Номер требования залогового обязательства не найден" + Environment.NewLine)
                Else
                    'Теперь ищем требование по номеру
                    For Each rs As CreditorRegistryDS.CreditorClaimRow In ds.CreditorClaim.Rows
                        ' The claim is matched by the number extracted from the claim number cell;
                        ' the last matching row in the DataSet wins.
                        If rs.claim_no = Util.GetIntRegex(mapper.ClaimRegistryNumber) Then crClaim = rs
                    Next
                    If IsNothing(crClaim) = True Then error_message.Append(ImportCreditorHelper.RowNumberString(rowNumber) + "Номер требования кредитора не найден" + Environment.NewLine)

                End If

                If mapper.RegistryEntryDate = String.Empty Then error_message.Append(ImportCreditorHelper.RowNumberString(rowNumber) + "Дата внесения записи в реестр отсутствует или задана в неправильном формате" + Environment.NewLine)
                If mapper.PledgeRequisites = String.Empty Then error_message.Append(ImportCreditorHelper.RowNumberString(rowNumber) + "Не найдены реквизиты договора залога" + Environment.NewLine)
                If StringUtil.IsCurrency(mapper.ClaimAmount) = False Then error_message.Append(ImportCreditorHelper.RowNumberString(rowNumber) + "Не найден размер залогового обеспечения" + Environment.NewLine)
                Dim lineNumber As Integer = Util.GetIntRegex(mapper.ClauseNumber)
                If lineNumber <= 0 Then error_message.Append(ImportCreditorHelper.RowNumberString(rowNumber) + "Не найден номер записи залогового обеспечения" + Environment.NewLine)

                Dim eror_string As String = error_message.ToString()
                If error_message.ToString() <> String.Empty Then
                    mWriteLog.WriteLogText(error_message.ToString())
                Else
                    ' The pledge row belongs to the creditor's DataSet rd, which is what
                    ' Postprocessing saves.
                    Dim newClaimPawn As CreditorRegistryDS.CreditorClaimPawnRow = CreditorClaimPawnBO.NewCreditorClaimPawnRow(rd)

                    DBCommon.SetDbValue(newClaimPawn, "number_line", CStr(Util.GetIntRegex(mapper.ClauseNumber)), DBCommon.DBTypeEnum.NumberType)
                    DBCommon.SetDbValue(newClaimPawn, "date_in", mapper.RegistryEntryDate, DBCommon.DBTypeEnum.DateType)

                    DBCommon.SetDbValue(newClaimPawn, "contract", mapper.PledgeRequisites, DBCommon.DBTypeEnum.NullType)
                    DBCommon.SetDbValue(newClaimPawn, "pawn_sum", mapper.ClaimAmount, DBCommon.DBTypeEnum.DecimalType)
                    DBCommon.SetDbValue(newClaimPawn, "note", mapper.ChangeNote, DBCommon.DBTypeEnum.NullType)

                    'только для требования
                    Dim num_next As Int64 = Parser.GetFirstNumber(mapper.ChangeNote)
                    ' Example: clause 3, creditor 5 and claim 12 give key_cur "3-5-12".
                    Dim key_next As String = num_next.ToString + "-" + mapper.RegistryNumber + "-" + mapper.ClaimRegistryNumber
                    Dim key_cur As String = mapper.ClauseNumber + "-" + mapper.RegistryNumber + "-" + mapper.ClaimRegistryNumber

                    DoReplace(hach:=hashClaimsKeys, numberNext:=num_next, keyNext:=key_next _
                        , keyCur:=key_cur, rowIndex:=rowNumber, ds:=rd, row:=newClaimPawn _
                        , mapper:=mapper)
                    rd.CreditorClaimPawn.AddCreditorClaimPawnRow(newClaimPawn)


                    mWriteLog.WriteLogText(String.Format(ImportCreditorHelper.RowNumberString(rowNumber) + "Информация о залоговом обязательстве требования №{0} кредитора №{1} добавлена", mapper.ClaimRegistryNumber, mapper.RegistryNumber) + Environment.NewLine)
                End If
                count += 1
                mWriteLog.WriteLogText("")
            Next
            mWriteLog.WriteLogText("")
        End With
    End Sub

    ''' <summary>
    ''' Обработка таблицы Сведения о погашении требований по процентам, начисленным на сумму требований и 
    ''' таблицы Сведения о погашении залоговых обеспечений
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub AnalyzeClaimHistory(ByVal queuedata As CreditorTables)

        With queuedata
            mWriteLog.WriteLogText("Анализ таблицы реестра погашений: " + .EntitySecondaryTable.KeyWord)

            'Проверяем наличие таблицы реестра погашений: очередь:1, часть:1
            'Цикл по всем замещению кредиторов... добавляя данные в реестр кредиторов
            Dim count As Integer = 0
            'Шаблон ключа вычисление в сводной таблице
            ' 'КЛЮЧ: номер п/п + '-' + номер кредитора + '-' + номер_требования

            Dim hashClaimsKeys As New Hashtable

            For Each row As ArrayList In .EntitySecondaryTable.Rows
                'номер итерации
                Dim rowNumber As Integer = count + .EntitySecondaryTable.StartRowIndex
                'Устанавливаем данные контактного лица
                Dim mapper As New CreditorRowMapper(.EntitySecondaryTable, row)
                mapper.FillFromRow()

                'Конструируем строку с ошибками
                Dim error_message As New StringBuilder

                'Ситаем ошибки 
                Dim ds As CreditorRegistryDS = CType(mClaims(mapper.ClaimRegistryNumber), CreditorRegistryDS)

                'ищем номер требования 
                Dim crClaim As CreditorRegistryDS.CreditorClaimRow = Nothing
                ' A claim number absent from mClaims leaves crClaim Nothing, and the row produces
                ' no report line.
                If IsNothing(ds) = False Then
                    'Теперь ищем требование по номеру
                    For Each rs As CreditorRegistryDS.CreditorClaimRow In ds.CreditorClaim.Rows
                        If rs.claim_no = Util.GetIntRegex(mapper.ClaimRegistryNumber) Then crClaim = rs
                    Next
                    If IsNothing(crClaim) = True Then error_message.Append(ImportCreditorHelper.RowNumberString(rowNumber) + "Номер требования кредитора не найден" + Environment.NewLine)
                End If

                If IsNothing(crClaim) = False Then

                    If Not StringUtil.IsCurrency(mapper.ClaimAmount) Then
                        error_message.Append(ImportCreditorHelper.RowNumberString(rowNumber) + "Не найдена сумма погашения" + Environment.NewLine)
                    End If
                    If mapper.RepaymentDate = String.Empty Then
                        error_message.Append(ImportCreditorHelper.RowNumberString(rowNumber) + "Дата погашения отсутствует или задана в неправильном формате" + Environment.NewLine)
                    End If
                    If mapper.RegistryEntryDate = String.Empty Then
                        error_message.Append(ImportCreditorHelper.RowNumberString(rowNumber) + "Дата внесения записи о погашении отсутствует или задана в неправильном формате" + Environment.NewLine)
                    End If

                    Dim lineNumber As Integer = Util.GetIntRegex(mapper.ClauseNumber)

                    If lineNumber <= 0 Then
                        error_message.Append(ImportCreditorHelper.RowNumberString(rowNumber) + "Не найден номер записи погашения" + Environment.NewLine)
                    End If

                    'Если все ок, то добавляем данные в реестр
                    If error_message.Length = 0 Then
                        'В требовании пытаемся 
                        Dim newClaimHistory As CreditorRegistryDS.CreditorClaimHistoryRow = CreditorClaimHistoryBO.NewCreditorClaimHistoryRow(ds)

                        DBCommon.SetDbValue(newClaimHistory, "number_line", CStr(Util.GetIntRegex(mapper.ClauseNumber)), DBCommon.DBTypeEnum.NumberType)
                        DBCommon.SetDbValue(newClaimHistory, "sum_paid", mapper.ClaimAmount, DBCommon.DBTypeEnum.DecimalType)
                        DBCommon.SetDbValue(newClaimHistory, "date_paid", mapper.RepaymentDate, DBCommon.DBTypeEnum.DateType)
                        DBCommon.SetDbValue(newClaimHistory, "date_in", mapper.RegistryEntryDate, DBCommon.DBTypeEnum.DateType)
                        DBCommon.SetDbValue(newClaimHistory, "comment", mapper.BasisDocument, DBCommon.DBTypeEnum.NullType)
                        DBCommon.SetDbValue(newClaimHistory, "note", mapper.ChangeNote, DBCommon.DBTypeEnum.NullType)

                        Dim num_next As Int64 = Parser.GetFirstNumber(mapper.ChangeNote)
                        Dim key_next As String = num_next.ToString + "-" + mapper.RegistryNumber + "-" + mapper.ClaimRegistryNumber
                        Dim key_cur As String = mapper.ClauseNumber + "-" + mapper.RegistryNumber + "-" + mapper.ClaimRegistryNumber
                        DoReplace(hach:=hashClaimsKeys, numberNext:=num_next, keyNext:=key_next _
                            , keyCur:=key_cur, rowIndex:=rowNumber, ds:=ds, row:=newClaimHistory _
                            , mapper:=mapper)

                        ds.CreditorClaimHistory.AddCreditorClaimHistoryRow(newClaimHistory)


                        mWriteLog.WriteLogText(ImportCreditorHelper.RowNumberString(rowNumber) + String.Format("Погашение требования №{0} на сумму {1} добавлено в реестр", mapper.ClaimRegistryNumber, mapper.ClaimAmount))

                    End If

                    ' The exclusion is applied whenever the claim was found, even if the repayment
                    ' fields of the row failed validation; it changes the claim row, not the
                    ' repayment.
                    If mapper.ExclusionDate <> String.Empty Then
                        DBCommon.SetDbValue(crClaim, "exclude_date", mapper.ExclusionDate, DBCommon.DBTypeEnum.DateType)
                        DBCommon.SetDbValue(crClaim, "exclude_reason", mapper.ExclusionGrounds, DBCommon.DBTypeEnum.NullType)

                        mWriteLog.WriteLogText(ImportCreditorHelper.RowNumberString(rowNumber) + String.Format("Требование №{0} исключено из реестра", mapper.ClaimRegistryNumber))

                    End If
                End If

                If error_message.Length <> 0 Then
                    mWriteLog.WriteLogText(error_message.ToString())

                End If


                count += 1
                mWriteLog.WriteLogText("")
            Next

            mWriteLog.WriteLogText("")

        End With
    End Sub

    ''' <summary>
    ''' Обработка таблицы Сведения о погашении требований по процентам, начисленным на сумму требований
    '''</summary>
    '''<remarks></remarks>
    Private Sub AnalyzeInterestClaimHistory(ByVal queuedata As CreditorTables)

        With queuedata
            mWriteLog.WriteLogText("Анализ таблицы сведений о погашении требований по процентам: " + .EntitySecondaryTable.KeyWord)

            'Проверяем наличие таблицы реестра погашений: очередь:1, часть:1
            'Цикл по всем замещению кредиторов... добавляя данные в реестр кредиторов
            Dim count As Integer = 0
            'Ключ хранилища
            'ключ: определяется как - номер п/п + '-' + номер кредитора + '-' + номер_требования

            Dim hashClaimsKeys As New Hashtable

            For Each row As ArrayList In .EntitySecondaryTable.Rows
                'номер итерации
                Dim rowNumber As Integer = count + .EntitySecondaryTable.StartRowIndex
                'Устанавливаем данные контактного лица
                Dim mapper As New CreditorRowMapper(.EntitySecondaryTable, row)
                mapper.FillFromRow()

                'Конструируем строку с ошибками
                Dim error_message As New StringBuilder

                'Ситаем ошибки 
                Dim ds As CreditorRegistryDS = CType(mClaims(mapper.ClaimRegistryNumber), CreditorRegistryDS)

                'ищем номер требования
                Dim crClaim As CreditorRegistryDS.CreditorClaimRow = Nothing
                If IsNothing(ds) = False Then
                    'Теперь ищем требование по номеру
                    For Each rs As CreditorRegistryDS.CreditorClaimRow In ds.CreditorClaim.Rows
                        If rs.claim_no = Util.GetIntRegex(mapper.ClaimRegistryNumber) Then crClaim = rs
                    Next
                    If IsNothing(crClaim) = True Then error_message.Append(ImportCreditorHelper.RowNumberString(rowNumber) + "Номер требования кредитора не найден" + Environment.NewLine)
                End If

                'выводим ошибку один раз если crClaim не найден
                'только в документе может отсутствовать номер требования по процентам,которого нет!
                If IsNothing(crClaim) = True Then
                    error_message.Append(ImportCreditorHelper.RowNumberString(rowNumber) + "Номер требования по процентам не найден" + Environment.NewLine)
                End If

                ' Field checks run only once the claim is found; here dates must parse as dates,
                ' not just be non-empty.
                If error_message.Length = 0 Then
                    If StringUtil.IsDate(mapper.RegistryEntryDate) = False Then
                        error_message.Append(ImportCreditorHelper.RowNumberString(rowNumber) + "Дата внесения в реестр записи о погашении не найдена" + Environment.NewLine)
                    End If


                    If StringUtil.IsCurrency(mapper.ClaimAmount) = False Then
                        error_message.Append(ImportCreditorHelper.RowNumberString(rowNumber) + "Сумма погашения не найдена" + Environment.NewLine)
                    End If

                    If StringUtil.IsDate(mapper.RepaymentDate) = False Then
                        error_message.Append(ImportCreditorHelper.RowNumberString(rowNumber) + "Дата погашения не найдена" + Environment.NewLine)
                    End If

                    Dim lineNumber As Integer = Util.GetIntRegex(mapper.ClauseNumber)
                    If lineNumber <= 0 Then
                        error_message.Append(ImportCreditorHelper.RowNumberString(rowNumber) + "Не найден номер записи погашения" + Environment.NewLine)
                    End If
                End If
                'Если все ок, то добавляем данные в реестр
                If error_message.Length = 0 Then
                    'В требовании пытаемся 
                    Dim newClaimHistory As CreditorRegistryDS.CreditorClaimHistoryRow = CreditorClaimHistoryBO.NewCreditorClaimHistoryRow(ds)

                    DBCommon.SetDbValue(newClaimHistory, "number_line", CStr(Util.GetIntRegex(mapper.ClauseNumber)), DBCommon.DBTypeEnum.NumberType)
                    DBCommon.SetDbValue(newClaimHistory, "sum_paid", mapper.ClaimAmount, DBCommon.DBTypeEnum.DecimalType)
                    DBCommon.SetDbValue(newClaimHistory, "date_paid", mapper.RepaymentDate, DBCommon.DBTypeEnum.DateType)
                    DBCommon.SetDbValue(newClaimHistory, "date_in", mapper.RegistryEntryDate, DBCommon.DBTypeEnum.DateType)
                    DBCommon.SetDbValue(newClaimHistory, "comment", mapper.BasisDocument, DBCommon.DBTypeEnum.NullType)
                    DBCommon.SetDbValue(newClaimHistory, "note", mapper.ChangeNote, DBCommon.DBTypeEnum.NullType)

                    Dim num_next As Int64 = Parser.GetFirstNumber(mapper.ChangeNote)
                    Dim key_next As String = num_next.ToString + "-" + mapper.RegistryNumber + "-" + mapper.ClaimRegistryNumber
                    Dim key_cur As String = mapper.ClauseNumber + "-" + mapper.RegistryNumber + "-" + mapper.ClaimRegistryNumber
                    DoReplace(hach:=hashClaimsKeys, numberNext:=num_next, keyNext:=key_next _
                        , keyCur:=key_cur, rowIndex:=rowNumber, ds:=ds, row:=newClaimHistory _
                        , mapper:=mapper)

                    ds.CreditorClaimHistory.AddCreditorClaimHistoryRow(newClaimHistory)

                    mWriteLog.WriteLogText(ImportCreditorHelper.RowNumberString(rowNumber) + String.Format("Погашение требования по процентам №{0} на сумму {1} добавлено в реестр", mapper.ClaimRegistryNumber, mapper.ClaimAmount))

                End If
                'в документе могут быть строки удаления требования, а номер не появиться 
                'выводить сообщение начать только проверкии добавления если все нормально
                If IsNothing(crClaim) = False Then
                    'Исключение требования из реестра

                    If StringUtil.IsDate(mapper.ExclusionDate) = True Then
                        'Необходимо определить наличие причны
                        If mapper.ExclusionGrounds <> String.Empty Then
                            ' Exclusion here needs a valid date and non-empty grounds; otherwise
                            ' the exclusion columns are left unchanged.
                            DBCommon.SetDbValue(crClaim, "exclude_date", mapper.ExclusionDate, DBCommon.DBTypeEnum.DateType)
                            DBCommon.SetDbValue(crClaim, "exclude_reason", mapper.ExclusionGrounds, DBCommon.DBTypeEnum.NullType)

                            mWriteLog.WriteLogText(ImportCreditorHelper.RowNumberString(rowNumber) + String.Format("Требование по процентам №{0} исключено из реестра", mapper.ClaimRegistryNumber))
                        End If
                    End If


                End If

                If error_message.Length <> 0 Then mWriteLog.WriteLogText(error_message.ToString)


                count += 1
                mWriteLog.WriteLogText("")
            Next

            mWriteLog.WriteLogText("")

        End With
    End Sub

#End Region


    ''' <summary>
    ''' Сохранение данных: Приходится искать каждое значение по номеру кредитора
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function Postprocessing() As Boolean

        ProcArgs.ProcStep = 2
        ' Saving cannot be cancelled once it starts.
        ProcArgs.CanCanceled = False

        'размер прогресс бара
        ProcArgs.Count = 1

        ProcArgs.Message = "Сохранение полученых результатов..."
        'заголовок
        mWriteLog.WriteLogText("СОХРАНЕНИЕ ПОЛУЧЕНЫХ РЕЗУЛЬТАТОВ")
        mWriteLog.WriteLogText("----------------------------------------------------------------------")
        mWriteLog.WriteLogText("")

        'Ничего не делаем, если в холостом режиме
        If safeMode = True Then
            mWriteLog.WriteLogText("Сохранение отменено, импорт производится в холостом режиме")
            Return True
        End If


        'пишем позицию кредитора
        ProcArgs.Position = 1

        If mIsImportCreditor Then
            'Сохраняем найденных заказчиков
            mWriteLog.WriteLogText("Сохранение кредиторов")
            ' All contacts collected in dsClaims are created in one call.
            ContactBO.Create(dsClaims, Nothing)
        Else

            Dim dsRegistry As New CreditorRegistryDS


            'Предварительная инициализация реестра
            CreditorClaimBO.GetList(manprocId, CType(queueNo, Byte), CType(partNo, Byte), dsRegistry, False, Nothing)

            Dim claims As New ArrayList
            For Each clm As CreditorRegistryDS.CreditorClaimRow In dsRegistry.CreditorClaim
                claims.Add(clm)
            Next
            'пользователь не может обрабатывать реестр требований
            'можно просто очищать таблицы и работать с ним
            'вдруг какой-то суперадминистратор)
            Dim manProcedureRow As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureBO.GetByManProcId(manprocId, Nothing).ManagerProcedure(0)

            ' This rights check must stay ahead of the delete below; it covers exactly the claims
            ' that would be deleted.
            If AccessInspector.Instance.ReadOnlyAccessClaimsForImport(claims, manProcedureRow.manproc_id) Then
                mWriteLog.WriteLogText(String.Format("Сохранение отменено (Причина: {0}).", AccessInspector.MSG_FAILED_IMPORT_RIGHTS))
                Return True
            End If

            'Очищаем реестр 
            mWriteLog.WriteLogText("Удаление старых данных очереди")
            'редактировать не чужую а свою-
            Dim editMyOwnKMinProc As Boolean = (Not Common.Common.g_IsEnterprise OrElse UserProcedureBO.CheckUserProcedure(AccessInspector.Instance.User_Id, manProcedureRow.manproc_id))
            ' Every stored claim of this procedure, queue and part is deleted before the new data
            ' is written, so a save replaces the queue's claims as a whole instead of merging;
            ' claims that exist only in the database are not kept. editMyOwnKMinProc is True
            ' outside enterprise mode or when the current user is assigned to the procedure.
            CreditorClaimBO.Delete(claims, editMyOwnKMinProc)

            mWriteLog.WriteLogText("Сохранение данных очереди")

            Dim ds As CreditorRegistryDS
            'Добавляем данные в реестр в незащищенном режиме
            If ((queueNo = 3 OrElse queueNo = 10) And partNo = 3) Then
                'Третья очередь (часть Дополнительные требования)
                For Each ds In mClaims.Values
                    Try
                        ' A DataSet without claim rows is not passed to CreateImportData. A
                        ' failure is caught per DataSet, so the remaining ones are still
                        ' attempted.
                        If ds.CreditorClaim.Count > 0 Then CreditorClaimBO.CreateImportData(ds, True)
                    Catch ex As Exception
                        If ds.CreditorRegistry.Rows.Count > 0 Then
                            mWriteLog.WriteLogText(String.Format("Ошибка в кредиторе {0} или в его требованиях", ds.CreditorRegistry(0).creditor_no))
                            _logger.Error(ex)
                        Else
                            mWriteLog.WriteLogText("Ошибка при сохранении требования по процентам: " + ex.Message)
                            _logger.Error(ex)
                        End If
                    End Try
                Next

            Else
                'Первая, вторая, четвертая очереди

                'Пытаемся сохранить только требования кредитора в случае ошибки композитного сохранения.
                For Each ds In mRegClaims.Values
                    Try
                        ' A creditor without claim rows is not passed to CreateImportData. A
                        ' failure is caught per creditor, so the remaining creditors are still
                        ' attempted.
                        If ds.CreditorClaim.Count > 0 Then CreditorClaimBO.CreateImportData(ds, False)
                    Catch ex As Exception
                        If ds.CreditorRegistry.Rows.Count > 0 Then
                            mWriteLog.WriteLogText(String.Format("Ошибка в кредиторе {0} или в его требованиях", ds.CreditorRegistry(0).creditor_no))
                            _logger.Error(ex)
                        End If
                    End Try
                Next



            End If
        End If
        

        Return True
    End Function
#End Region

End Class
End Namespace
