Option Explicit On

Namespace FromExcel.Inventory
    ''' <summary>
    ''' Парсер документа основных средств
    ''' </summary>
    ''' <remarks></remarks>
    Public Class OSDocParser
        Inherits BaseDocParser


        ''' <summary>
        ''' Константа ОКУДа данного типа докумена
        ''' </summary>
        ''' <remarks></remarks>
        Private Const OKUD_INVENTORY_OS As String = "0317001"

        ''' <summary>Default constructor</summary>
        ''' <remarks></remarks>
        Private Sub New()
            ' Private, so every instance is created with a reader argument, even when that
            ' argument is Nothing.
            Me.New(Nothing)
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the OSDocParser class.
        ''' </summary>
        ''' <param name="Reader">
        ''' The excel reader.
        ''' </param>
        ''' <remarks></remarks>
        Public Sub New(ByVal Reader As GALRIRIX.Interop.ExcelReader)
            MyBase.New(Reader)
            m_log = log4net.LogManager.GetLogger(GetType(OSDocParser))
        End Sub

        ''' <summary>
        ''' Get тип файла инвентаризации по ОКУД
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property Okud() As String
            Get
                Return OKUD_INVENTORY_OS
            End Get
        End Property

        ''' <summary>
        ''' Проверка документа на соответствие ОКУД 0317001
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function CheckDocument() As Boolean
            ' The form code is read from cell DO5 (row 5, column 119) of the reading sheet and
            ' must match exactly after trimming.
            CheckDocReader()
            '************************
            Dim okud As String = DocReader.ReadCell(5, 119)
            '************************
            Return OKUD_INVENTORY_OS.CompareTo(okud) = 0
        End Function

        Protected Overrides Function FindStartPosition(ByVal indexSheet As Integer) As Microsoft.Office.Interop.Excel.Range
            Dim start As Integer = 1
            ' The row limit comes from the reading sheet, whichever sheet is scanned.
            Dim [end] As Integer = DocReader.LastRowIndex
            m_log.DebugFormat("Stop position {0}", [end])

            For row As Integer = start To [end]
                ' The header row is recognised by A = "1", G = "2" and column EG (137) = "14"; the
                ' returned cell is column A of that row.
                If (DocReader.ReadCell(indexSheet, row, 1) = "1" AndAlso _
                    DocReader.ReadCell(indexSheet, row, 7) = "2" AndAlso _
                    DocReader.ReadCell(indexSheet, row, 137) = "14") Then
                    m_log.DebugFormat("Find position worksheet {0}, x=" & row.ToString & " y=" & CStr(1), indexSheet)
                    Return CType(DocReader.Worksheets.Item(indexSheet), Microsoft.Office.Interop.Excel.Worksheet).Cells(row, 1)
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>Фабричный метод создания парсера строки данных документа 0317001</summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides Function CreateLineParser() As ILineParser
            If (m_StartRange Is Nothing) Then
                Return Nothing
            Else
                Dim parser As ILineParser = Nothing
                Dim isParser As Boolean
                ' The header row must also show exactly "3" in column AF (32); otherwise no line
                ' parser is created.
                isParser = m_reader.ReadCell(m_StartRange.Worksheet, m_StartRange.Row, 32) = "3"

                '*** ОС ***
                If (isParser) Then
                    Return New OSLineParser(Me)
                Else
                    Return Nothing
                End If

            End If
        End Function
    End Class
End Namespace
