Imports Excel = Microsoft.Office.Interop.Excel

Namespace FromExcel.Inventory
    ''' <summary>
    ''' Base for form-specific parsers. A subclass supplies the form-code check, the header-row
    ''' search and the line-parser factory. The reader is shared: it is neither opened nor closed
    ''' here.
    ''' </summary>
    Public MustInherit Class BaseDocParser
        Implements IDocParser

        ''' <summary>
        ''' Прибор чтения Excel-файла
        ''' </summary>
        ''' <remarks></remarks>
        Protected m_reader As GALRIRIX.Interop.ExcelReader

        ''' <summary>
        ''' Позиция начала данных в файле инвентаризации
        ''' </summary>
        ''' <remarks></remarks>
        Protected m_StartRange As Excel.Range

        ''' <summary>
        ''' Журнал событий
        ''' </summary>
        ''' <remarks></remarks>
        Protected m_log As log4net.ILog

        ''' <summary>
        ''' Фабричный метод создания парсера строки данных
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected MustOverride Function CreateLineParser() As ILineParser
        ''' <summary>
        ''' Поиск начала данных
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected MustOverride Function FindStartPosition(ByVal index As Integer) As Excel.Range
        ''' <summary>
        ''' Проверка документа по его реквизиту 'Okud'
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public MustOverride Function CheckDocument() As Boolean Implements IDocParser.CheckDocument

        ''' <summary>
        ''' ОКУД данного типа документов
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public MustOverride ReadOnly Property Okud() As String

        ''' <summary>инициализации без параметров</summary>
        ''' <remarks></remarks>
        Protected Sub New()
            ' A reader must be assigned through DocReader before use; CheckDocReader throws until
            ' then.
            m_reader = Nothing
        End Sub

        ''' <summary>
        ''' инициализации c назначением ридера
        ''' </summary>
        ''' <param name="reader"></param>
        ''' <remarks></remarks>
        Protected Sub New(ByVal reader As GALRIRIX.Interop.ExcelReader)
            m_reader = reader
        End Sub

        ''' <summary>
        ''' Ридер книги Excel
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property DocReader() As GALRIRIX.Interop.ExcelReader Implements IDocParser.DocReader
            Get
                Return m_reader
            End Get
            Set(ByVal value As GALRIRIX.Interop.ExcelReader)
                m_reader = value
            End Set
        End Property

        ''' <summary>
        ''' Начальная ячейка чтения файла
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property StartRange() As Excel.Range Implements IDocParser.StartRange
            Get
                Return m_StartRange
            End Get
        End Property

        ''' <summary>
        ''' Проверка готовности объекта чтения файла
        ''' </summary>
        ''' <remarks></remarks>
        ''' <exception cref="System.NullReferenceException"></exception>
        ''' <exception cref="System.InvalidOperationException"></exception>
        Public Sub CheckDocReader()
            ' Every public entry point calls this first: the reader must be assigned and open.
            If (DocReader Is Nothing) Then
                'EVENT: не определённый объект файла для чтения
                Throw New NullReferenceException("Reader in null")
            ElseIf (Not (DocReader.IsOpen)) Then
                'EVENT: файл для чтения не открыт
                Throw New InvalidOperationException("Reader state is close")
            End If
        End Sub

        ''' <summary>
        ''' Осуществляет поиск начальной ячейки чтения данных
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetStartRange() As Excel.Range Implements IDocParser.GetStartRange
            CheckDocReader()
            Dim range As Excel.Range = Nothing
            ' Sheets are searched in order and the first sheet with a header row wins; if no sheet
            ' matches, the result is Nothing.
            For i As Integer = 1 To DocReader.Worksheets.Count
                range = FindStartPosition(i)
                If (Not (range Is Nothing)) Then Exit For
            Next
            Return range
        End Function

        ''' <summary>
        ''' Фабричный метод возвращает объект чтения документа
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks>
        '''   1) Проверяеться готовность объекта DocReader
        '''   2) производится поиск ОКУДа по которому определяется прибор чтоения документа
        '''   3) в случае успеха создаеться объект парсера документа и строки
        '''   4) производеться поиск начала чтения документа
        '''   5) связываются объект DocParser c Line Parser'ом
        ''' </remarks>
        Public Overridable Function GetLineParser() As ILineParser Implements IDocParser.GetLineParser
            ' The order matters: the form code is checked first, then the start is found, then the
            ' parser is created. CreateLineParser reads the m_StartRange set just before it.
            CheckDocReader()
            '*** проверка докимента: ОКУД ***
            If (Not (CheckDocument())) Then
                'error protect
                Return Nothing
            Else
                '** поиск начальной позиции чтения ***
                m_StartRange = GetStartRange()
                '*** config parser ***
                Return CreateLineParser()
            End If
        End Function

    End Class

End Namespace
