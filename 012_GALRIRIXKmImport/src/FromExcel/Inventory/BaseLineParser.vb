Option Explicit On

Namespace FromExcel.Inventory
    ''' <summary>
    ''' Базовый объект чтения документа синтетического учета ОС
    ''' </summary>
    ''' <remarks></remarks>
    Public MustInherit Class BaseLineParser
        Implements ILineParser

        ''' <summary>
        ''' Объект парсера файла инвентаризации
        ''' </summary>
        ''' <remarks></remarks>
        Protected m_DocParser As IDocParser
        ''' <summary>Объект журнала событий</summary>
        ''' <remarks></remarks>
        Protected m_log As log4net.ILog
        ''' <summary>
        ''' Текущий индекс парсера строки
        ''' </summary>
        ''' <remarks></remarks>
        Protected m_CurIndex As Integer
        ''' <summary>
        ''' Счетчик ошибочных строк
        ''' </summary>
        ''' <remarks></remarks>
        Protected m_CountError As Integer

        ''' <summary>Разбор строки данных на объект</summary>
        ''' <returns>Извлеченный из строки данных КМ-объект</returns>
        ''' <remarks></remarks>
        Public MustOverride Function Parse() As IKmItem Implements ILineParser.Parse

        ''' <summary>
        ''' Вставка ридера файла парсера строки
        ''' </summary>
        ''' <remarks></remarks>
        Protected Sub New(ByVal DocInventory As IDocParser)
            If (DocInventory Is Nothing) Then
                Throw New ArgumentNullException("DocInventory")
            Else
                ' The reader's sheet is switched to the one holding the header, so the
                ' row-and-column ReadCell calls in Parse read that sheet. StartRange must be set;
                ' the doc parsers create line parsers only when it is.
                m_DocParser = DocInventory

                'настраиваем активный шит
                DocReader.ActivateSheet(CType(DocInventory.StartRange.Worksheet, Microsoft.Office.Interop.Excel._Worksheet).Index)
                '2) определение начальной позиции текущей строки парсера
                m_CurIndex = DocInventory.StartRange.Row
            End If
        End Sub

        ''' <summary>
        ''' Объект парсера файла инвентаризации
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property DocParser() As IDocParser Implements ILineParser.DocParser
            Get
                Return m_DocParser
            End Get
        End Property

        ''' <summary>
        ''' Объеок чтения документа
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected ReadOnly Property DocReader() As GALRIRIX.Interop.ExcelReader
            Get
                Return m_DocParser.DocReader
            End Get
        End Property

        ''' <summary>
        ''' Проверка конца данных
        ''' </summary>
        ''' <param name="Worksheet">Настраница проверки данных</param>
        ''' <param name="rowIndex">Номер строки проверяемой ячейки</param>
        ''' <param name="columnIndex">Номер стролбца проверяемой ячейки</param>
        ''' <returns>True - конец данных</returns>
        ''' <remarks>Проверка на существование номера строки. При отсутствии считаеться коенч данных</remarks>
        Public Overridable Function CheckEndData(ByVal Worksheet As Microsoft.Office.Interop.Excel.Worksheet, ByVal rowIndex As Integer, ByVal columnIndex As Integer) As Boolean
            ' The parameters are not used; the check always reads column A of the current row.
            ' Data rows carry a sequence number there, so the first blank or non-integer cell ends
            ' the data: "12" continues and "Итого" stops.
            Dim cellIndexText As String = DocReader.ReadCell(Worksheet, CurIndex, 1)
            If (cellIndexText.Length = 0) Then
                Return True
            Else
                Try
                    ' Integer.Parse raises FormatException or OverflowException, both
                    ' SystemException, so "1.5" or "99999999999" also ends the data.
                    Integer.Parse(cellIndexText)
                Catch e As SystemException
                    ' The normal end of a table is logged at Error level too.
                    m_log.Error(e.Message, e)
                    Return True
                End Try

                Return False
            End If
        End Function

        ''' <summary>
        ''' Текущий индекс чтения
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property CurIndex() As Integer Implements ILineParser.CurIndex
            Get
                Return m_CurIndex
            End Get
        End Property

        ''' <summary>
        ''' Текущее количество ошибочно прочитанных строк
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property CountError() As Integer Implements ILineParser.CountError
            Get
                Return m_CountError
            End Get
        End Property

        ''' <summary>
        ''' Преобразование строки в вещественное число
        ''' </summary>
        ''' <param name="text">Преобразуемое значение</param>
        ''' <returns>Вещественное число</returns>
        ''' <remarks></remarks>
        ''' <exception cref="System.FormatException">Ошибка формата входной строки</exception>
        Protected Function DoubleParse(ByVal text As String) As Double
            Try
                ' Depends on the current thread culture; for example, under a Russian culture the
                ' decimal separator is a comma. Only FormatException is rewrapped with the
                ' offending text; other exceptions pass through unchanged.
                Return Double.Parse(text)
            Catch e As FormatException
                Throw New FormatException(String.Format("Input string '{0}' was not in a correct format.", text), e)
            End Try
        End Function

    End Class
End Namespace
