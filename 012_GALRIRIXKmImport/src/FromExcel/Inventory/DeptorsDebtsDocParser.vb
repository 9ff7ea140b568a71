' Recognises debtor and creditor inventory workbooks by their OKUD cell and hands out a
' DeptorsDebtsLineParser for them. The base GetLineParser first calls CheckDocument, then
' GetStartRange, which tries FindStartPosition on each sheet until one returns a cell, and finally
' CreateLineParser, which reads the m_StartRange that this step has just set.
Namespace FromExcel.Inventory
    Public Class DeptorsDebtsDocParser
        Inherits BaseDocParser

        ''' <summary>
        ''' Константа ОКУДа данного типа докумена
        ''' </summary>
        ''' <remarks></remarks>
        Private Const OKUD_INVENTORY_DEBTORDEBT As String = "0317015"

        Public Sub New(ByVal Reader As GALRIRIX.Interop.ExcelReader)
            MyBase.New(Reader)
            m_log = log4net.LogManager.GetLogger(GetType(DeptorsDebtsDocParser))
        End Sub

        ''' <summary>
        ''' Reads row 6, column 13 of the reader's active sheet and accepts the document only when
        ''' that text equals the constant exactly. CheckDocReader throws first if the reader is
        ''' missing or not open.
        ''' </summary>
        Public Overrides Function CheckDocument() As Boolean
            CheckDocReader()
            '************************
            Dim okud As String = DocReader.ReadCell(6, 13)
            '************************
            Return OKUD_INVENTORY_DEBTORDEBT.CompareTo(okud) = 0
        End Function

        Protected Overrides Function CreateLineParser() As ILineParser
            If (m_StartRange Is Nothing) Then
                Return Nothing
            Else
                Dim parser As ILineParser = Nothing
                Dim isParser As Boolean
                ' A "4" in column 5 of the header row confirms the layout. Any other text gives
                ' Nothing, which GetLineParser returns unchanged.
                isParser = m_reader.ReadCell(m_StartRange.Worksheet, m_StartRange.Row, 5) = "4"
                m_log.Info(m_reader.ReadCell(m_StartRange.Worksheet, m_StartRange.Row, 5))
                '*** дебиторы и кредиторы ***
                If (isParser) Then
                    Return New DeptorsDebtsLineParser(Me)
                Else
                    Return Nothing
                End If

            End If
        End Function

        Public Overrides ReadOnly Property Okud() As String
            Get
                Return OKUD_INVENTORY_DEBTORDEBT
            End Get
        End Property

        ''' <summary>
        ''' Scans rows 1 to LastRowIndex of the given sheet for the header row, where columns 1, 2
        ''' and 14 read "1", "2" and "6". For example, a match in row 12 returns cell A12. Returns
        ''' Nothing if no row matches.
        ''' </summary>
        Protected Overrides Function FindStartPosition(ByVal indexSheet As Integer) As Microsoft.Office.Interop.Excel.Range
            Dim start As Integer = 1
            Dim [end] As Integer = DocReader.LastRowIndex
            m_log.DebugFormat("Stop position {0}", [end])

            For row As Integer = start To [end]
                If (DocReader.ReadCell(indexSheet, row, 1) = "1" AndAlso _
                    DocReader.ReadCell(indexSheet, row, 2) = "2" AndAlso _
                    DocReader.ReadCell(indexSheet, row, 14) = "6") Then
                    m_log.DebugFormat("Find position worksheet {0}, x=" & row.ToString & " y=" & CStr(1), indexSheet)
                    Return CType(DocReader.Worksheets.Item(indexSheet), Microsoft.Office.Interop.Excel.Worksheet).Cells(row, 1)
                End If
            Next
            Return Nothing
        End Function
    End Class
End Namespace
