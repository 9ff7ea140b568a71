' Renders the personal property inventory for the current ManProcID as HTML tables: vehicles
' grouped by category, bank accounts, cash, and shares in organisations. Each public table method
' builds its own PersonalItemAdapter and parses its Json with JavaScriptSerializer into nested
' dictionaries and arrays. It then reads one branch under "Data" and appends rows to a
' StringBuilder. Access to the parsed values is late-bound, so keys and calls such as Length are
' resolved at run time, and a missing key throws. Pledge details come from matching an item's
' mortgageeId against the shared "Data"("Mortgagee") list, and text cells pass through
' EncodeCellText.
Imports System.Net
Imports System.Text
Imports System.Web.Script.Serialization

Imports GALRIRIX.GARTARO.Model
Imports GALRIRIX.GARTARO.Model.PersonalItem

Partial Public MustInherit Class BaseGenerator

#Region "Inventory Table"

    ''' <summary>
    ''' Builds the five-column movable property table, one section per vehicle category, and returns
    ''' the complete HTML.
    ''' </summary>
    Public Function GetInventoryMovableTable() As String

        ' The JSON is fetched and parsed again on every call, because no parsed result is kept
        ' between the table methods.
        Dim itemAdapter As New PersonalItemAdapter(ManProcID, Nothing, "")
        Dim serializer As New JavaScriptSerializer()
        ' DeserializeObject yields Dictionary(Of String, Object) for JSON objects and Object() for
        ' arrays, and the casts here and the Length checks below depend on that shape.
        Dim dateDictionary As Dictionary(Of String, Object) = serializer.DeserializeObject(itemAdapter.Json)
        Dim data As Dictionary(Of String, Object) = dateDictionary("Data")
        Dim m_movable As Dictionary(Of String, Object) = data.Item("Movable")

        Dim sb As New StringBuilder()

        ' The title row uses colspan 5, so every later row, including the dash rows, must also
        ' have exactly five cells.
        sb.Append("<table border=""1"" width=""100%"" cellpadding=""0"" cellspacing=""0"">")
        sb.Append("<tr><td colspan=""5"" align=""center""><b>Движимое имущество</b></td></tr>")
        sb.Append("<tr><td align=""center"">Вид, марка, модель, год изготовления и иные характеристики транспортного средства</td><td align=""center"">Идентификационный номер</td><td align=""center"">Вид собственности</td><td align=""center"">Место нахождения</td><td align=""center"">Сведения о залоге и залогодержателе</td></tr>")

        ' Each of the seven categories follows this pattern in a fixed order. A non-empty array
        ' gives a label row followed by one row per item, while an empty array gives a single
        ' label row with dashes.
        If m_movable("Cars").Length > 0 Then
            sb.Append("<tr><td>Автомобили легковые:</td><td></td><td></td><td></td><td></td></tr>")
            ' Rows are appended straight into sb, and the string this call returns is not used.
            GetElementForMovableTable(m_movable("Cars"), data("Mortgagee"), sb)
        Else
            sb.Append("<tr><td>Автомобили легковые:</td><td align=""center"">-</td><td align=""center"">-</td><td align=""center"">-</td><td align=""center"">-</td></tr>")
        End If

        If m_movable("Lorries").Length > 0 Then
            sb.Append("<tr><td>Автомобили грузовые:</td><td></td><td></td><td></td><td></td></tr>")
            GetElementForMovableTable(m_movable("Lorries"), data("Mortgagee"), sb)
        Else
            sb.Append("<tr><td>Автомобили грузовые:</td><td align=""center"">-</td><td align=""center"">-</td><td align=""center"">-</td><td align=""center"">-</td></tr>")
        End If

        If m_movable("Moto").Length > 0 Then
            sb.Append("<tr><td>Мототранспортные средства:</td><td></td><td></td><td></td><td></td></tr>")
            GetElementForMovableTable(m_movable("Moto"), data("Mortgagee"), sb)
        Else
            sb.Append("<tr><td>Мототранспортные средства:</td><td align=""center"">-</td><td align=""center"">-</td><td align=""center"">-</td><td align=""center"">-</td></tr>")
        End If

        If m_movable("Agricultural").Length > 0 Then
            sb.Append("<tr><td>Сельскохозяйственная техника:</td><td></td><td></td><td></td><td></td></tr>")
            GetElementForMovableTable(m_movable("Agricultural"), data("Mortgagee"), sb)
        Else
            sb.Append("<tr><td>Сельскохозяйственная техника:</td><td align=""center"">-</td><td align=""center"">-</td><td align=""center"">-</td><td align=""center"">-</td></tr>")
        End If

        If m_movable("Water").Length > 0 Then
            sb.Append("<tr><td>Водный транспорт:</td><td></td><td></td><td></td><td></td></tr>")
            GetElementForMovableTable(m_movable("Water"), data("Mortgagee"), sb)
        Else
            sb.Append("<tr><td>Водный транспорт:</td><td align=""center"">-</td><td align=""center"">-</td><td align=""center"">-</td><td align=""center"">-</td></tr>")
        End If

        If m_movable("Air").Length > 0 Then
            sb.Append("<tr><td>Воздушный транспорт:</td><td></td><td></td><td></td><td></td></tr>")
            GetElementForMovableTable(m_movable("Air"), data("Mortgagee"), sb)
        Else
            sb.Append("<tr><td>Воздушный транспорт:</td><td align=""center"">-</td><td align=""center"">-</td><td align=""center"">-</td><td align=""center"">-</td></tr>")
        End If

        If m_movable("Other").Length > 0 Then
            sb.Append("<tr><td>Иные транспортные средства:</td><td></td><td></td><td></td><td></td></tr>")
            GetElementForMovableTable(m_movable("Other"), data("Mortgagee"), sb)
        Else
            sb.Append("<tr><td>Иные транспортные средства:</td><td align=""center"">-</td><td align=""center"">-</td><td align=""center"">-</td><td align=""center"">-</td></tr>")
        End If

        sb.Append("</table>")
        ' The empty paragraph separates this table from whatever follows it in the report.
        sb.Append("<p></p>")

        Return sb.ToString()

    End Function

    ''' <summary>
    ''' For each item, finds its pledge text and appends one five-cell row to the caller's builder.
    ''' movableObject and mortgageeObject must be enumerable arrays of dictionaries.
    ''' </summary>
    Public Function GetElementForMovableTable(ByVal movableObject As Object, ByVal mortgageeObject As Object, ByVal sb As StringBuilder) As String

        Dim address As Dictionary(Of String, Object)
        Dim mortgagee_report As String
        Dim value As String

        For Each item As Object In movableObject
            ' Reset for each item, so a pledge found for one vehicle never carries over to the
            ' next one.
            mortgagee_report = String.Empty
            If item("mortgageeId") IsNot Nothing Then
                For Each mortgage As Object In mortgageeObject
                    ' The scan does not stop at a match, so if several entries share the id, the
                    ' last one wins. An item whose id matches nothing gets an empty pledge cell.
                    If mortgage("id") = item("mortgageeId") Then
                        mortgagee_report = mortgage("mortgagee_report")
                    End If
                Next
            End If

            ' Each item must have an "address" object with a "text" key, or this cast or the
            ' lookup below fails.
            address = item("address")

            ' The cells follow the header order: description, identification number, vid in the
            ' ownership column, address text, and pledge text.
            sb.AppendFormat("<tr><td>{0}</td><td>{1}</td><td>{2}</td><td>{3}</td><td>{4}</td></tr>",
                            EncodeCellText(item("inventory_report")),
                            EncodeCellText(item("identification_number")), EncodeCellText(item("vid")),
                            EncodeCellText(address("text")), EncodeCellText(mortgagee_report))

        Next

        ' Returns everything in the builder, including the table start written by the caller, not
        ' only the rows added here.
        value = sb.ToString()

        Return value

    End Function

    ''' <summary>
    ''' Builds the four-column bank account table from "Data"("Accounts")("Account").
    ''' </summary>
    Public Function GetInventoryAccountsTable() As String

        Dim itemAdapter As New PersonalItemAdapter(ManProcID, Nothing, "")
        Dim serializer As New JavaScriptSerializer()
        Dim dateDictionary As Dictionary(Of String, Object) = serializer.DeserializeObject(itemAdapter.Json)
        Dim data As Dictionary(Of String, Object) = dateDictionary("Data")
        Dim m_accounts As Dictionary(Of String, Object) = data.Item("Accounts")
        Dim value As String

        Dim sb As New StringBuilder()

        sb.Append("<table border=""1"" width=""100%"" cellpadding=""0"" cellspacing=""0"">")
        sb.Append("<tr><td colspan=""4"" align=""center""><b>Денежные средства на расчетных счетах</b></td></tr>")
        sb.Append("<tr><td align=""center"">Наименование банка и иной кредитной организации</td><td align=""center"">Вид и валюта счета</td><td align=""center"">Дата открытия счета</td><td align=""center"">Остаток на счете</td></tr>")

        ' With no accounts, one dash row keeps the table from being only headers.
        If m_accounts("Account").Length = 0 Then
            sb.Append("<tr><td align=""center"">-</td><td align=""center"">-</td><td align=""center"">-</td><td align=""center"">-</td></tr>")
        Else
            For Each Account As Object In m_accounts("Account")
                ' An empty balance becomes an empty cell instead of being sent to CDbl, which
                ' would fail on an empty string.
                If Account("balance").Equals("") Then
                    ' Account type and currency share one cell, each with its own label, separated
                    ' by a CrLf.
                    sb.AppendFormat("<tr><td>{0}</td><td>{1}</td><td>{2}</td><td align=""right"">{3}</td></tr>",
                             EncodeCellText(Account("name")), EncodeCellText("Вид счета: " & Account("type") & vbCrLf & "Валюта счета: " & Account("valuta")), EncodeCellText(Account("date_opening")), String.Empty)
                Else
                    ' The point is replaced with a comma before CDbl, which parses by the current
                    ' culture. Under a culture whose decimal separator is a comma, "1500.5"
                    ' becomes "1500,5", parses to 1500.5 and prints as "1500,50".
                    sb.AppendFormat("<tr><td>{0}</td><td>{1}</td><td>{2}</td><td align=""right"">{3}</td></tr>",
                             EncodeCellText(Account("name")), EncodeCellText("Вид счета: " & Account("type") & vbCrLf & "Валюта счета: " & Account("valuta")), EncodeCellText(Account("date_opening")), String.Format("{0:0.00}", CDbl(Account("balance").Replace(".", ","))))
                End If
            Next
        End If

        sb.Append("</table>")
        sb.Append("<p></p>")

        value = sb.ToString()

        Return value

    End Function

    ''' <summary>
    ''' Таблица наличных счетов
    ''' </summary>
    ''' <remarks>новая таблица, добавленная для отображения наличных счетов по задаче 487</remarks>
    Public Function GetInventoryAccountsCashTable() As String
        ' Reads the same "Accounts" branch as the bank table but takes its "Cash" array, producing
        ' a two-column sum and currency table.
        Dim itemAdapter As New PersonalItemAdapter(ManProcID, Nothing, "")
        Dim serializer As New JavaScriptSerializer()
        Dim dateDictionary As Dictionary(Of String, Object) = serializer.DeserializeObject(itemAdapter.Json)
        Dim data As Dictionary(Of String, Object) = dateDictionary("Data")
        Dim m_accounts As Dictionary(Of String, Object) = data.Item("Accounts")
        Dim value As String

        Dim sb As New StringBuilder()

        sb.Append("<table border=""1"" width=""100%"" cellpadding=""0"" cellspacing=""0"">")
        sb.Append("<tr><td colspan=""2"" align=""center""><b>Наличные денежные средства </b></td></tr>")
        sb.Append("<tr><td align=""center"">Сумма</td><td align=""center"">Валюта</td></tr>")

        If m_accounts("Cash").Length = 0 Then
            sb.Append("<tr><td align=""center"">-</td><td align=""center"">-</td></tr>")
        Else
            For Each item As Object In m_accounts("Cash")
                ' As with accounts, an empty balance leaves the sum cell blank while the currency
                ' is still shown.
                If item("balance").Equals("") Then
                    sb.AppendFormat("<tr><td align=""right"">{0}</td><td>{1}</td></tr>",
                                    String.Empty, EncodeCellText(item("valuta")))
                Else
                    ' Same conversion as for accounts: "250.75" becomes "250,75", parses to 250.75
                    ' and prints as "250,75" under a comma-decimal culture.
                    sb.AppendFormat("<tr><td align=""right"">{0}</td><td>{1}</td></tr>",
                                    String.Format("{0:0.00}", CDbl(item("balance").Replace(".", ","))), EncodeCellText(item("valuta")))
                End If
            Next
        End If

        sb.Append("</table>")
        sb.Append("<p></p>")

        value = sb.ToString()

        Return value
    End Function

    ''' <summary>
    ''' Builds the six-column table of shares and other holdings in organisations.
    ''' </summary>
    Public Function GetInventorySharesTable() As String
        Dim itemAdapter As New PersonalItemAdapter(ManProcID, Nothing, "")
        Dim serializer As New JavaScriptSerializer()
        Dim dateDictionary As Dictionary(Of String, Object) = serializer.DeserializeObject(itemAdapter.Json)
        Dim data As Dictionary(Of String, Object) = dateDictionary("Data")
        ' Declared as Object because "Shares" is itself the array, not a dictionary of arrays like
        ' "Movable" or "Accounts".
        Dim m_shares As Object = data.Item("Shares")
        Dim value As String

        Dim sb As New StringBuilder()

        sb.Append("<table border=""1"" width=""100%"" cellpadding=""0"" cellspacing=""0"">")
        sb.Append("<tr><td colspan=""6"" align=""center""><b>Акции и иное участие в коммерческих организациях</b></td></tr>")
        sb.Append("<tr><td align=""center"">Наименование и организационно-правовая форма организации</td><td align=""center"">Местонахождение организации (адрес)</td><td align=""center"">Уставный, складочный капитал, паевый фонд (руб.)</td><td align=""center"">Доля участия</td><td align=""center"">Основание участия</td><td align=""center"">Сведения о залоге и залогодер¬жателе</td></tr>")

        ' An empty array produces a single row of six dashes, matching the header's column count.
        If m_shares.Length = 0 Then
            sb.Append("<tr><td align=""center"">-</td><td align=""center"">-</td><td align=""center"">-</td><td align=""center"">-</td><td align=""center"">-</td><td align=""center"">-</td></tr>")
        Else
            Dim mortgagee_report As String
            For Each i As Object In m_shares
                mortgagee_report = String.Empty
                ' Same lookup as GetElementForMovableTable: a missing mortgageeId, or one with no
                ' matching entry, leaves the pledge cell empty, and duplicate ids resolve to the
                ' last match.
                If i("mortgageeId") IsNot Nothing Then
                    For Each mortgagee As Object In data("Mortgagee")
                        If mortgagee("id") = i("mortgageeId") Then
                            mortgagee_report = mortgagee("mortgagee_report")
                        End If
                    Next
                End If

                Dim address As Dictionary(Of String, Object) = i("address")
                ' An empty capital_sum gives a blank right-aligned cell. Otherwise it is converted
                ' like the balances, so "10000.00" prints as "10000,00" under a comma-decimal
                ' culture.
                If i("capital_sum").Equals("") Then
                    sb.AppendFormat("<tr><td>{0}</td><td>{1}</td><td align=""right"">{2}</td><td align=""right"">{3}</td><td>{4}</td><td>{5}</td></tr>",
                           EncodeCellText(i("name")), EncodeCellText(address("text")), String.Empty, EncodeCellText(i("proportion_portion")), EncodeCellText(i("participation_string")), EncodeCellText(mortgagee_report))
                Else
                    sb.AppendFormat("<tr><td>{0}</td><td>{1}</td><td align=""right"">{2}</td><td align=""right"">{3}</td><td>{4}</td><td>{5}</td></tr>",
                           EncodeCellText(i("name")), EncodeCellText(address("text")), String.Format("{0:0.00}", CDbl(i("capital_sum").Replace(".", ","))), EncodeCellText(i("proportion_portion")), EncodeCellText(i("participation_string")), EncodeCellText(mortgagee_report))
                End If

            Next
        End If

        sb.Append("</table>")
        sb.Append("<p></p>")

        value = sb.ToString()

        Return value
    End Function

    ''' <summary>
    ''' Turns any parsed value into cell text: Nothing gives an empty string. Anything else is
    ''' converted with Convert.ToString and HTML-encoded, so characters such as &lt; and &amp; in
    ''' the data show as text instead of markup.
    ''' </summary>
    Private Shared Function EncodeCellText(ByVal cellValue As Object) As String
        If cellValue Is Nothing Then
            Return String.Empty
        End If
        Return WebUtility.HtmlEncode(Convert.ToString(cellValue))
    End Function

#End Region

End Class
