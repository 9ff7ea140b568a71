' Turns one data row of a material-values inventory into a KmItemMaterial. The base constructor
' activates the start sheet and sets CurIndex to the header row. Each Parse call steps one row
' down, so the first call reads the row below the header. Column positions follow the DataFormat
' that MaterialDocParser.FindStartPosition chose.
Namespace FromExcel.Inventory
    ''' <summary>Объект чтения данных документа материальных ценностей</summary>
    ''' <remarks></remarks>
    Public Class MaterialLineParser
        Inherits BaseLineParser

        Public Sub New(ByVal DocInventory As IDocParser)
            MyBase.New(DocInventory)
            m_log = log4net.LogManager.GetLogger(GetType(MaterialLineParser))
        End Sub

        ''' <summary>
        ''' Returns Nothing when the base CheckEndData finds column 1 empty or not an integer.
        ''' CurIndex is advanced before that check, so the row that ends the data is consumed too.
        ''' </summary>
        Public Overrides Function Parse() As IKmItem
            m_CurIndex += 1
            '*** проверка на конец данных (Нумерация) ***
            If (CheckEndData(DocParser.StartRange.Worksheet, Me.CurIndex, 1)) Then
                'ошибочная ячейка
                Return Nothing
            Else
                Dim sbComment As New Text.StringBuilder()
                'основная информация
                sbComment.AppendFormat("Импортировано из акта инвентаризации расчетов с дебиторами и кредиторами, файл {0}. ", System.IO.Path.GetFileName(DocReader.FileName))

                Dim item As KmItemMaterial = New KmItemMaterial()

                Dim count As String
                Dim pricePart As String
                Dim priceTotal As String

                ' The cast needs the doc parser to be a MaterialDocParser, because only that class
                ' has Format. In each layout the total is read from the column whose header held
                ' "13": M, N or T. Most STANDARD fields move one column right in MUTATION1, for
                ' example the name moves from C to D.
                Select Case CType(m_DocParser, MaterialDocParser).Format
                    Case MaterialDocParser.DataFormat.STANDARD
                        '******** 1 ******
                        item.Name = DocReader.ReadCell(CurIndex, 3)     'C
                        item.CountUnit = DocReader.ReadCell(CurIndex, 5)     'E
                        item.InventoryNumber = DocReader.ReadCell(CurIndex, 8)      'H
                        count = DocReader.ReadCell(CurIndex, 10)     'J
                        pricePart = DocReader.ReadCell(CurIndex, 11)     'K
                        priceTotal = DocReader.ReadCell(CurIndex, 13)     'M
                    Case MaterialDocParser.DataFormat.MUTATION1
                        '******** 2-1 ******
                        item.Name = DocReader.ReadCell(CurIndex, 4)     'D
                        item.CountUnit = DocReader.ReadCell(CurIndex, 7)     'G
                        item.InventoryNumber = DocReader.ReadCell(CurIndex, 9)      'I
                        count = DocReader.ReadCell(CurIndex, 11)    'K
                        pricePart = DocReader.ReadCell(CurIndex, 12)    'L
                        priceTotal = DocReader.ReadCell(CurIndex, 14)    'N
                    Case MaterialDocParser.DataFormat.MUTATION2
                        '******** 2-2 ******
                        item.Name = DocReader.ReadCell(CurIndex, 5)     'E
                        item.CountUnit = DocReader.ReadCell(CurIndex, 9)     'I
                        item.InventoryNumber = DocReader.ReadCell(CurIndex, 13)     'M
                        count = DocReader.ReadCell(CurIndex, 16)    'P
                        pricePart = DocReader.ReadCell(CurIndex, 17)    'Q
                        priceTotal = DocReader.ReadCell(CurIndex, 20)    'T


                End Select
                ' Name and total are required, and an empty one throws EmptyRequiredFieldException
                ' naming the field. Count and unit price stay unset when empty. DoubleParse
                ' rethrows non-numeric text as a FormatException that quotes the text.
                If (item.Name.Length = 0) Then
                    'EVENT: пустое обязательное поле
                    Throw New EmptyRequiredFieldException("Не заполнено обязательное поле", Nothing, "Наименование")
                End If
                If (count.Length > 0) Then item.Count = DoubleParse(count)
                If (pricePart.Length > 0) Then item.PricePermanent = DoubleParse(pricePart)
                If (priceTotal.Length > 0) Then
                    item.PriceBalance = DoubleParse(priceTotal)
                Else
                    'EVENT: пустое обязательное поле
                    Throw New EmptyRequiredFieldException("Не заполнено обязательное поле", Nothing, "Всего")
                End If

                item.Comment = sbComment.ToString

                Return item
            End If
        End Function

    End Class
End Namespace
