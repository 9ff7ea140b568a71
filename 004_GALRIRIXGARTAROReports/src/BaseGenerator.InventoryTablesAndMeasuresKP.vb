' Builds HTML table fragments for a report from one procedure's data: securities, valuable
' property, receivables, intellectual-property rights, and a table of measures taken. Each
' inventory method builds its own PersonalItemAdapter for the generator's ManProcID and
' deserializes its Json into untyped dictionaries and object arrays, which are then read through
' late binding. Each row's pledge text is looked up by matching its mortgageeId against the shared
' "Mortgagee" list in the same payload. Text cells pass through EncodeCell before they go into the
' markup. The measures table instead reads stored JSON from the first manager-procedure record and
' sorts it into four fixed sections.
Imports System.Text
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Data

Partial Public MustInherit Class BaseGenerator

#Region "Поля"

#End Region

    ''' <summary>
    ''' Convert.ToString turns Nothing into an empty string, so null JSON values give empty cells
    ''' instead of exceptions, and HTML-significant characters in user data are escaped.
    ''' </summary>
    Private Shared Function EncodeCell(ByVal text As Object) As String
        Return System.Net.WebUtility.HtmlEncode(Convert.ToString(text))
    End Function

#Region "Построители таблиц"

    Public Function GetInventoryOtherSecuritiesTable() As String

        ' JavaScriptSerializer.DeserializeObject gives Dictionary(Of String, Object) for JSON
        ' objects and Object() for arrays, so "Data" must be an object and "OtherSecurities" an
        ' array, which is what allows the later .Length call.
        Dim adapterPI = New GARTARO.Model.PersonalItem.PersonalItemAdapter(ManProcID, Guid.Empty, "")
        Dim js As New Web.Script.Serialization.JavaScriptSerializer
        Dim dict As Dictionary(Of String, Object) = js.DeserializeObject(adapterPI.Json)

        Dim data As Dictionary(Of String, Object) = CType(dict("Data"), Global.System.Collections.Generic.IDictionary(Of String, Object))
        Dim securities = data("OtherSecurities")

        Dim sb As New System.Text.StringBuilder
        sb.Append("<table border=""1"" width=""100%"" cellpadding=""0"" cellspacing=""0"">")
        sb.Append("<tr><td colspan=""5"" align=""center""><b>Ценные бумаги</b></td></tr>")
        sb.Append("<tr><td align=""center"">Вид ценной бумаги</td><td align=""center"">Лицо, выпустившее ценную бумагу</td><td align=""center"">Номинальная величина обязательства (руб.)</td><td align=""center"">Общее количество</td><td align=""center"">Сведения о залоге и залогодержателе</td></tr>")

        ' An empty array still produces one row of dashes, so the five-column table never has only
        ' headers.
        If securities.Length = 0 Then
            sb.Append("<tr><td align=""center"">-</td><td align=""center"">-</td><td align=""center"">-</td><td align=""center"">-</td><td align=""center"">-</td></tr>")
        Else
            For Each value In securities
                Dim mDict As Dictionary(Of String, Object)

                Dim mortgagee = String.Empty
                ' The Nothing check covers only a JSON null; the key itself must be present,
                ' because a missing key makes the dictionary indexer throw. If several mortgagees
                ' share the id, the last match wins because the loop never exits early.
                If Not value("mortgageeId") Is Nothing Then
                    For Each secondVal In data("Mortgagee")
                        If secondVal("id") = value("mortgageeId") Then
                            mortgagee = secondVal("mortgagee_report")
                        End If
                    Next
                End If

                mDict = value("address")

                ' An empty nominal gives an empty amount cell; calling CDbl on it would throw.
                If value("nominal").Equals("") Then
                    sb.AppendFormat("<tr><td>{0}</td><td>{1}</td><td align=""right"">{2}</td><td align=""right"">{3}</td><td>{4}</td></tr>", EncodeCell(value("name")), EncodeCell(value("person_released_security")), String.Empty, EncodeCell(value("total")), EncodeCell(mortgagee))
                Else
                    ' Dots are turned into commas before CDbl parses the text with the current
                    ' culture, and "0.00" forces two fractional digits. For example, "1500.5"
                    ' becomes 1500,50 under a comma-decimal culture. This cell is built from the
                    ' parsed number and is not passed through EncodeCell.
                    sb.AppendFormat("<tr><td>{0}</td><td>{1}</td><td align=""right"">{2}</td><td align=""right"">{3}</td><td>{4}</td></tr>", EncodeCell(value("name")), EncodeCell(value("person_released_security")), String.Format("{0:0.00}", CDbl(value("nominal").Replace(".", ","))), EncodeCell(value("total")), EncodeCell(mortgagee))
                End If
            Next
        End If

        sb.Append("</table>")
        sb.Append("<p></p>")
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Each of the four property kinds under "Cash" gets a category row. With no items, the dashes
    ''' sit in that row's own cells. Otherwise the row's cells stay blank and GetElementForCashTable
    ''' appends one row per item below it.
    ''' </summary>
    Public Function GetInventoryCashTable() As String

        Dim adapterPI = New GARTARO.Model.PersonalItem.PersonalItemAdapter(ManProcID, Guid.Empty, "")
        Dim js As New Web.Script.Serialization.JavaScriptSerializer
        Dim dict As Dictionary(Of String, Object) = js.DeserializeObject(adapterPI.Json)
        Dim data As Dictionary(Of String, Object) = CType(dict("Data"), Global.System.Collections.Generic.IDictionary(Of String, Object))
        Dim cash = CType(data("Cash"), Global.System.Collections.Generic.IDictionary(Of String, Object))
        Dim sb As New System.Text.StringBuilder

        sb.Append("<table  border=""1"" width=""100%"" cellpadding=""0"" cellspacing=""0"">")
        sb.Append("<tr><td colspan=""3"" align=""center""><b>Ценное имущество</b></td></tr>")
        sb.Append("<tr><td align=""center"">Вид и наименование имущества</td><td align=""center"">Место нахождения/место хранения</td><td align=""center"">Сведения о залоге и залогодержателе</td></tr>")

        ' "Cash" and each of the Jewelry, Art, Professional and Other keys must exist and hold
        ' arrays; a missing key throws.
        If cash("Jewelry").Length > 0 Then
            sb.Append("<tr><td>Драгоценности, в том числе ювелирные украшения, и другие предметы роскоши:</td><td></td><td></td></tr>")
            ' The return value is ignored here, because rows are appended directly to the shared
            ' builder.
            GetElementForCashTable(cash("Jewelry"), data("Mortgagee"), sb)
        Else
            sb.Append("<tr><td>Драгоценности, в том числе ювелирные украшения, и другие предметы роскоши:</td><td align=""center"">-</td><td align=""center"">-</td></tr>")

        End If

        If cash("Art").Length > 0 Then
            sb.Append("<tr><td>Предметы искусства:</td><td></td><td></td></tr>")
            GetElementForCashTable(cash("Art"), data("Mortgagee"), sb)
        Else
            sb.Append("<tr><td>Предметы искусства:</td><td align=""center"">-</td><td align=""center"">-</td></tr>")
        End If

        If cash("Professional").Length > 0 Then
            sb.Append("<tr><td>Имущество, необходимое для профессиональных занятий:</td><td></td><td></td></tr>")
            GetElementForCashTable(cash("Professional"), data("Mortgagee"), sb)
        Else
            sb.Append("<tr><td>Имущество, необходимое для профессиональных занятий:</td><td align=""center"">-</td><td align=""center"">-</td></tr>")
        End If

        If cash("Other").Length > 0 Then
            sb.Append("<tr><td>Иное ценное имущество:</td><td></td><td></td></tr>")
            GetElementForCashTable(cash("Other"), data("Mortgagee"), sb)
        Else
            sb.Append("<tr><td>Иное ценное имущество:</td><td align=""center"">-</td><td align=""center"">-</td></tr>")
        End If

        sb.Append("</table>")
        sb.Append("<p></p>")
        Return sb.ToString

    End Function

    ''' <summary>
    ''' Appends one three-column row per item to the caller's builder and then returns that
    ''' builder's entire contents, not just the new rows. Both "address" and "storage_address" must
    ''' be objects with a "text" key.
    ''' </summary>
    Public Function GetElementForCashTable(ByVal cashObject As Object, ByVal mortgageeObject As Object, ByVal sb As StringBuilder) As String

        For Each value In cashObject
            Dim addressDict As Dictionary(Of String, Object)
            Dim storageAddressDict As Dictionary(Of String, Object)
            Dim address As String

            Dim mortgagee = String.Empty
            ' Resolves the pledge text the same way as the other tables. An absent or unmatched id
            ' leaves the cell empty.
            If Not value("mortgageeId") Is Nothing Then
                For Each secondVal In mortgageeObject
                    If secondVal("id") = value("mortgageeId") Then
                        mortgagee = secondVal("mortgagee_report")
                    End If
                Next
            End If
            addressDict = value("address")
            storageAddressDict = value("storage_address")
            ' Builds the location text from the two address parts. With both parts, "Moscow" and
            ' "Shed" give "Место нахождения: Moscow. Место хранения: Shed". With only storage, the
            ' result is "Место хранения: Shed". With neither, the cell is empty.
            address = String.Empty
            If Not (addressDict("text").Equals("")) Then
                address += "Место нахождения: " & addressDict("text")
            End If
            If Not (storageAddressDict("text").Equals("")) Then
                ' The ". " separator is added only when a location part came first, so the text
                ' never starts with punctuation.
                If (address.Equals("")) Then
                    address += "Место хранения: " & storageAddressDict("text")
                Else
                    address += ". " & "Место хранения: " & storageAddressDict("text")
                End If
            End If

            sb.AppendFormat("<tr><td>{0}</td><td>{1}</td><td>{2}</td></tr>", EncodeCell(value("name")), EncodeCell(address), EncodeCell(mortgagee))

        Next

        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Receivables have no pledge column, so no Mortgagee lookup happens. Unlike the securities and
    ''' cash tables, nothing is appended after the closing tag.
    ''' </summary>
    Public Function GetInventoryAccountsReceivableTable() As String

        Dim adapterPI = New GARTARO.Model.PersonalItem.PersonalItemAdapter(ManProcID, Guid.Empty, "")
        Dim js As New Web.Script.Serialization.JavaScriptSerializer
        Dim dict As Dictionary(Of String, Object) = js.DeserializeObject(adapterPI.Json)
        Dim data As Dictionary(Of String, Object) = CType(dict("Data"), Global.System.Collections.Generic.IDictionary(Of String, Object))
        Dim accounts = data("AccountsReceivable")
        Dim sb As New System.Text.StringBuilder

        sb.Append("<table border=""1"" width=""100%"" cellpadding=""0"" cellspacing=""0"">")
        sb.Append("<tr><td colspan=""4"" align=""center""><b>Дебиторская задолженность</b></td></tr>")
        sb.Append("<tr><td align=""center"">Дебитор</td><td align=""center"">Сумма задолженности</td><td align=""center"">Содержание обязательства</td><td align=""center"">Основание возникновения</td></tr>")

        If accounts.Length = 0 Then
            sb.Append("<tr><td align=""center"">-</td><td align=""center"">-</td><td align=""center"">-</td><td align=""center"">-</td></tr>")
        Else
            For Each value In accounts
                ' An empty cost leaves the amount cell blank. Otherwise the cost is parsed and
                ' formatted to two decimals just like a security's nominal.
                If value("cost").Equals("") Then
                    sb.AppendFormat("<tr><td>{0}</td><td align=""right"">{1}</td><td>{2}</td><td>{3}</td></tr>", EncodeCell(value("name")), String.Empty, EncodeCell(value("contents_of_obligation")), EncodeCell(value("foundation")))
                Else
                    sb.AppendFormat("<tr><td>{0}</td><td align=""right"">{1}</td><td>{2}</td><td>{3}</td></tr>", EncodeCell(value("name")), String.Format("{0:0.00}", CDbl(value("cost").Replace(".", ","))), EncodeCell(value("contents_of_obligation")), EncodeCell(value("foundation")))
                End If
            Next
        End If

        sb.Append("</table>")
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Uses a four-column grid in which both logical columns span two cells each. The header, the
    ''' dash row and the item rows all use colspan="2" so that they line up.
    ''' </summary>
    Public Function GetInventoryMeansOfIndividualizationTable() As String

        Dim adapterPI = New GARTARO.Model.PersonalItem.PersonalItemAdapter(ManProcID, Guid.Empty, "")
        Dim js As New Web.Script.Serialization.JavaScriptSerializer
        Dim dict As Dictionary(Of String, Object) = js.DeserializeObject(adapterPI.Json)
        Dim data As Dictionary(Of String, Object) = CType(dict("Data"), Global.System.Collections.Generic.IDictionary(Of String, Object))
        Dim meansofind = data("MeansOfIndividualization")

        Dim sb As New System.Text.StringBuilder
        sb.Append("<table border=""1"" width=""100%"" cellpadding=""0"" cellspacing=""0"" padding-bottom=""20mm"">")
        sb.Append("<tr><td colspan=""4"" align=""center""><b>Исключительные права на результаты интеллектуальной деятельности и приравненные к ним средства индивидуализации</b></td></tr>")
        sb.Append("<tr><td colspan=""2"" align=""center"">Наименование</td><td colspan=""2"" align=""center"">Сведения о залоге и залогодержателе</td></tr>")

        ' An empty array yields a single dash row across both logical columns.
        If meansofind.Length = 0 Then
            sb.Append("<tr><td colspan=""2"" align=""center"">-</td><td colspan=""2"" align=""center"">-</td></tr>")

        Else
            For Each value In meansofind
                Dim mortgagee = String.Empty
                If Not value("mortgageeId") Is Nothing Then
                    For Each secondVal In data("Mortgagee")
                        If secondVal("id") = value("mortgageeId") Then
                            mortgagee = secondVal("mortgagee_report")
                        End If
                    Next
                End If
                ' Only the name and the resolved pledge text are shown for each item.
                sb.AppendFormat("<tr><td colspan=""2"">{0}</td><td colspan=""2"">{1}</td></tr>", EncodeCell(value("name")), EncodeCell(mortgagee))
            Next
        End If

        sb.Append("</table>")
        sb.Append("<br/>")
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Sorts the procedure's measures into four sections by exact ВидМеры text and renders them in
    ''' a fixed order. A measure whose kind matches none of the four strings is never shown.
    ''' </summary>
    Public Function GetMeasuresForProvidingTableKP() As String
        Dim sb As New StringBuilder

        ' Only the first ManagerProcedure row is used. With no rows, all four lists stay empty and
        ' every section shows its empty form.
        Dim mpds = ManagerProcedureBO.GetByManProcId(ManProcID, Nothing)

        Dim measuresList = New List(Of Model.Procedures.MeasureInfo)()


        Dim trebMII As New List(Of Model.Procedures.MeasureInfo)()
        Dim zayavMII As New List(Of Model.Procedures.MeasureInfo)()
        Dim iskMII As New List(Of Model.Procedures.MeasureInfo)()
        Dim inoeMII As New List(Of Model.Procedures.MeasureInfo)()

        If mpds.ManagerProcedure.Count > 0 Then

            ' A null or empty "measure" string can deserialize to Nothing, and the IsNot Nothing
            ' check then skips the loop.
            measuresList = Newtonsoft.Json.JsonConvert.DeserializeObject(Of List(Of Model.Procedures.MeasureInfo))(mpds.ManagerProcedure(0).measure)
            If measuresList IsNot Nothing Then

                ' ВидМеры must be non-null, since Equals is called on it. The list names do not
                ' follow the section texts: court claims go to zayavMII and refusals go to iskMII.
                For Each mi As Model.Procedures.MeasureInfo In measuresList
                    If mi.ВидМеры.Equals("Требования, предъявляемые в АС, о признании недействительности сделок") Then
                        zayavMII.Add(mi)
                    End If

                    If mi.ВидМеры.Equals("Заявленные отказы от исполнения договоров и иных сделок") Then
                        iskMII.Add(mi)
                    End If

                    If mi.ВидМеры.Equals("Выявление и истребование имущества должника, находящегося во владении у третьих лиц") Then
                        trebMII.Add(mi)
                    End If

                    If mi.ВидМеры.Equals("Иные меры") Then
                        inoeMII.Add(mi)

                    End If

                Next
            End If
        End If

        ' Each section writes a caption row with a blank results cell. It is followed either by
        ' the matching measures or by a row of em dashes.
        sb.Append("<table border=""1"" width=""100%"" cellpadding=""3"" cellspacing=""0"">")

        sb.Append("<tr><td width=""50%"" align=""center"">Принятые меры</td><td width=""50%"" align=""center"">Результаты</td></tr>")

        ' The &#xA0; non-breaking spaces keep short prepositions and conjunctions on the same line
        ' as the following word.
        sb.Append("<tr><td width=""50%"">Требования, предъявляемые в&#xA0;арбитражный суд, о&#xA0;признании недействительности сделок и&#xA0;решений, а&#xA0;также требований о&#xA0;применении последствий недействительности ничтожных сделок, заключенных или исполненных должником:</td><td width=""50%"" align=""center""></td></tr>")

        If zayavMII.Count > 0 Then
            AddMeasureItemToTable(zayavMII, sb)
        Else
            sb.Append("<tr><td width=""50%"" align=""center"">—</td><td width=""50%"" align=""center"">—</td></tr>")
        End If

        sb.Append("<tr><td width=""50%"">Заявленные отказы от&#xA0;исполнения договоров и&#xA0;иных сделок:</td><td width=""50%"" align=""center""></td></tr>")
        If iskMII.Count > 0 Then
            AddMeasureItemToTable(iskMII, sb)
        Else
            sb.Append("<tr><td width=""50%"" align=""center"">—</td><td width=""50%"" align=""center"">—</td></tr>")
        End If

        sb.Append("<tr><td width=""50%"">Выявление и&#xA0;истребование имущества должника, находящегося во&#xA0;владении у&#xA0;третьих лиц, в&#xA0;том числе:</td><td width=""50%"" align=""center""></td></tr>")
        If trebMII.Count > 0 Then
            AddMeasureItemToTable(trebMII, sb)
        Else
            sb.Append("<tr><td width=""50%"" align=""center"">—</td><td width=""50%"" align=""center"">—</td></tr>")
        End If

        sb.Append("<tr><td width=""50%"">Иные меры</td><td width=""50%"" align=""center""></td></tr>")
        ' The "Иные меры" section has no dash row of its own. Instead GetTableFromMailInMaiOut
        ' always runs and receives the count, along with a flag that is True only when no other
        ' measures were found.
        Dim needFillTable = True
        If inoeMII.Count > 0 Then
            needFillTable = False
            AddMeasureItemToTable(inoeMII, sb)
        End If

        ' This call must come before the closing table tag, because whatever it appends goes into
        ' the same table.
        GetTableFromMailInMaiOut(sb, inoeMII.Count, needFillTable)

        sb.Append("</table>")

        Return sb.ToString
    End Function

#End Region

End Class
