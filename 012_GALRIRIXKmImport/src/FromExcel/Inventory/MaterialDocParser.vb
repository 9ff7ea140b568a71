Namespace FromExcel.Inventory
    ''' <summary>
    ''' Парсер документа синтетического учета материальных ценностей
    ''' </summary>
    ''' <remarks></remarks>
    Public Class MaterialDocParser
        Inherits BaseDocParser

        ''' <summary>
        ''' Константа ОКУДа данного типа докумена
        ''' </summary>
        ''' <remarks></remarks>
        Private Const OKUD_INVENTORY_MATERIAL As String = "0317004"

        ''' <summary>Формат исходного документа</summary>
        ''' <remarks></remarks>
        Public Enum DataFormat
            ''' <summary>
            ''' The formats differ only in column layout; MaterialLineParser uses this value to
            ''' choose which columns to read.
            ''' </summary>
            STANDARD = 1
            MUTATION1 = 2
            MUTATION2 = 3
        End Enum

        ''' <summary>
        ''' STANDARD until FindStartPosition sees a matching layout. The value is kept on this
        ''' instance and never reset.
        ''' </summary>
        Private m_DataFormat As DataFormat = MaterialDocParser.DataFormat.STANDARD

        Public ReadOnly Property Format() As DataFormat
            Get
                Return m_DataFormat
            End Get
        End Property


        ''' <summary>
        ''' Инициализация объекта считывания книги
        ''' </summary>
        ''' <param name="Reader">Считывающий объект Excel</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal Reader As GALRIRIX.Interop.ExcelReader)
            MyBase.New(Reader)
            m_log = log4net.LogManager.GetLogger(GetType(MaterialDocParser))
        End Sub

        ''' <summary>
        ''' Проверка документа на соответствие ОКУД 0317004
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function CheckDocument() As Boolean
            CheckDocReader()
            ' The form code is searched in L5:M8 of the reading sheet; the first exact match
            ' returns True.
            For row As Integer = 5 To 8
                For col As Integer = 12 To 13
                    If (OKUD_INVENTORY_MATERIAL.CompareTo(DocReader.ReadCell(row, col)) = 0) Then
                        Return True
                    End If
                Next
            Next
            Return False
        End Function

        ''' <summary>Фабричный метод создания парсера строки данных документа 0317004</summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides Function CreateLineParser() As ILineParser
            If (m_StartRange Is Nothing) Then
                Return Nothing
            Else
                Dim parser As ILineParser = Nothing
                Dim isParser As Boolean
                ' FindStartPosition already required "1" in column A of this row, so this is True
                ' whenever a start was found.
                isParser = m_reader.ReadCell(m_StartRange.Worksheet, m_StartRange.Row, 1) = "1"
                m_log.Info(m_reader.ReadCell(m_StartRange.Worksheet, m_StartRange.Row, 1))
                '*** material ***
                If (isParser) Then
                    Return New MaterialLineParser(Me)
                Else
                    Return Nothing
                End If

            End If
        End Function

        ''' <summary>
        ''' Get тип файла инвентаризации по ОКУД
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property Okud() As String
            Get
                Return OKUD_INVENTORY_MATERIAL
            End Get
        End Property

        Protected Overrides Function FindStartPosition(ByVal indexSheet As Integer) As Microsoft.Office.Interop.Excel.Range
            Dim start As Integer = 1
            ' The row limit comes from the reading sheet, whichever sheet is scanned.
            Dim [end] As Integer = DocReader.LastRowIndex

            For row As Integer = start To [end]
                Dim bind As Boolean
                Dim matched As Boolean = False

                'Standard
                bind = (DocReader.ReadCell(indexSheet, row, 1) = "1" AndAlso _
                    DocReader.ReadCell(indexSheet, row, 2) = "2")
                ' The three checks run in order, and a later match overrides an earlier one:
                ' MUTATION2 over MUTATION1 over STANDARD. MUTATION1 has the STANDARD markers one
                ' column to the right.
                If (bind AndAlso DocReader.ReadCell(indexSheet, row, 6) = "6" AndAlso DocReader.ReadCell(indexSheet, row, 13) = "13") Then m_DataFormat = DataFormat.STANDARD : matched = True 'match

                'Mutation1
                If (bind AndAlso DocReader.ReadCell(indexSheet, row, 7) = "6" AndAlso DocReader.ReadCell(indexSheet, row, 14) = "13") Then m_DataFormat = DataFormat.MUTATION1 : matched = True 'match

                'Mutation2
                If (bind AndAlso DocReader.ReadCell(indexSheet, row, 20) = "13") Then m_DataFormat = DataFormat.MUTATION2 : matched = True 'match

                With CType(DocReader.Worksheets.Item(indexSheet), Microsoft.Office.Interop.Excel.Worksheet)
                    ' A row is taken as the header only when one of the layouts matched in it.
                    ' If no layout matched, the format keeps its previous value.
                    If (matched) Then
                        m_log.DebugFormat("Find position worksheet {0}, x=" & row.ToString & " y=" & CStr(1), indexSheet)
                        Return CType(.Cells(row, 1), Microsoft.Office.Interop.Excel.Range)
                    End If
                End With
            Next
            Return Nothing
        End Function
    End Class
End Namespace
