Namespace FromExcel.Inventory
    ''' <summary>Объект чтения данных из AR</summary>
    ''' <remarks></remarks>
    Public Class DeptorsDebtsLineParser
        Inherits BaseLineParser

        Public Sub New(ByVal DocInventory As IDocParser)
            MyBase.New(DocInventory)
            m_log = log4net.LogManager.GetLogger(GetType(DeptorsDebtsLineParser))
        End Sub

        Public Overrides Function Parse() As IKmItem
            ' The index is advanced before reading, so the first call reads the row below the
            ' header. After the end is reached, each further call moves one row further.
            m_CurIndex += 1
            '*** проверка на конец данных (Нумерация) ***
            If (CheckEndData(DocParser.StartRange.Worksheet, Me.CurIndex, 1)) Then
                'ошибочная ячейка
                Return Nothing
            Else
                Dim sbComment As New Text.StringBuilder()
                'основная информация
                sbComment.AppendFormat("Импортировано из акта инвентаризации расчетов с дебиторами и кредиторами, файл {0}. ", System.IO.Path.GetFileName(DocReader.FileName))

                Dim item As KmItemDebtorDebt = New KmItemDebtorDebt()

                ' A row gets here only when column A is neither blank nor "ИТОГО:", because
                ' CheckEndData tests the same column.
                item.Name = DocReader.ReadCell(CurIndex, 1)         'A - наименование
                item.Comment = "Импортировано из акта инвент. расчетов с дебиторами и кредиторами [ОКУД 0317015]. "           'сборка на переменные

                item.Adress = "Адрес не указан"

                Dim [bag] As String
                Dim account As String

                ' Column D holds the total and column B the account number; only the total is
                ' required.
                account = DocReader.ReadCell(CurIndex, 4)       'D - сумма
                bag = DocReader.ReadCell(CurIndex, 2)       'B - на счете
                If (bag.Length > 0) Then
                    sbComment.AppendFormat("Дебиторская задолженность на счете {0}. ", bag)
                End If
                If (item.Name.Length = 0) Then
                    'EVENT: пустое обязательное поле
                    Throw New EmptyRequiredFieldException("Не заполнено обязательное поле", Nothing, "Нименование")
                End If
                '*** PriceBalance (Итого) ***
                If (account.Length > 0) Then
                    ' Parsed under the current thread culture; text that is not numeric raises
                    ' FormatException.
                    item.PriceBalance = DoubleParse(account)
                Else
                    'EVENT: пустое обязательное поле
                    Throw New EmptyRequiredFieldException("Не заполнено обязательное поле", Nothing, "Всего")
                End If

                ' Replaces the comment assigned above, so only the builder text reaches the item.
                item.Comment = sbComment.ToString

                Parse = item
            End If
        End Function

        ''' <summary>
        ''' Проверка конца данных
        ''' </summary>
        ''' <param name="Worksheet">Настраница проверки данных</param>
        ''' <param name="rowIndex">Номер строки проверяемой ячейки</param>
        ''' <param name="columnIndex">Номер стролбца проверяемой ячейки</param>
        ''' <returns>True - конец данных</returns>
        ''' <remarks>Пустая ячейка или строка "ИТОГО:" считаеться концом данных</remarks>
        Public Overrides Function CheckEndData(ByVal Worksheet As Microsoft.Office.Interop.Excel.Worksheet, ByVal rowIndex As Integer, ByVal columnIndex As Integer) As Boolean
            ' The parameters are not used; the check always reads column A of the current row. A
            ' blank cell or exactly "ИТОГО:" ends the data. Any other text counts as a data row,
            ' unlike the base check, which needs a number.
            Dim cellIndexText As String = DocReader.ReadCell(Worksheet, Me.CurIndex, 1)
            If (cellIndexText.Length = 0) Then
                Return True
            Else
                Return (cellIndexText.CompareTo("ИТОГО:") = 0)
            End If
        End Function
    End Class
End Namespace
