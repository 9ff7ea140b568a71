' Builds the HTML rows of a table of sold property for a report date. Sold entries are gathered
' into one list of ItemListSoldInfo, filtered and ordered by sale date, then written as rows
' followed by a total row. GetItemListSoldForRi drives the path: it first adds rows from the
' ItemListCache and DeptorsDebtCache tables through GetOldItemListSold. It then deserializes the
' person's JSON and passes each section of its Data object to a per-category collector. Every
' collector appends to the list it is given and returns that same list, so the caller relies on
' the change to the list, not on the return value.
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Model.DBDataContext

Imports GALRIRIX.GARTARO.Model
Imports System.Linq
Imports System.Text
Imports System.Collections.Generic

Partial Public MustInherit Class BaseGenerator

#Region "Поля"

#End Region

#Region "Методы"

#Region "СВЕДЕНИЯ О ИМУЩЕСТВЕ (выгрузка из базы)"

    ''' <summary>
    ''' Заполнение таблицы с проданным имуществом физ.лица для правления
    ''' </summary>
    ''' <param name="stringTable">Строковый построитель, содержащий html-код существующей таблицы</param>
    ''' <param name="bydate">Дата, на которую строится отчет</param>
    ''' <returns>Таблицу с проданным имуществом физ.лица для правления</returns>
    Protected Friend Function GetItemListSoldForRi(ByVal stringTable As Text.StringBuilder,
                                                   bydate As Date) As String
        ' Rows are appended to the caller's builder, and the whole builder text is returned,
        ' including any markup it already held.
        Dim itemListSold As List(Of ItemListSoldInfo)

        'Получаем полноценный json-объект с параметрами
        Dim pi As New GALRIRIX.GARTARO.Model.PersonalItem.PersonalItemAdapter(Me.ManProcID)
        ' JavaScriptSerializer turns JSON objects into Dictionary(Of String, Object) and JSON
        ' arrays into Object arrays, which is why the collectors can treat array elements as
        ' dictionaries and index them by key.
        Dim jss = New System.Web.Script.Serialization.JavaScriptSerializer()

        Dim serializer As Dictionary(Of String, Object) = Nothing
        ' DeserializeObject returns Object, so this assignment and the indexing below depend on
        ' late binding to treat it as a dictionary.
        serializer = jss.DeserializeObject(pi.Json)

        Dim data As Dictionary(Of String, Object) = Nothing

        itemListSold = New List(Of ItemListSoldInfo)
        ' Database rows go in first. The list is sorted by date later, so this order only decides
        ' position among equal dates and among undated entries, because OrderBy keeps ties in
        ' their original order.
        Me.GetOldItemListSold(bydate, itemListSold)
        Dim k As Integer = 1
        Dim sFormat As String = "{0:0.00}"
        Dim dataInTIsRub As Boolean
        ' When this setting is on, amounts are shown in thousands with three decimals, so a sum of
        ' 1234567 becomes 1234.567. Otherwise they are divided by 1 and shown with two decimals.
        dataInTIsRub = GALRIRIX.GARTARO.Common.Settings.Instance.AIsUnitThousandPhysical
        If dataInTIsRub Then
            k = 1000
            sFormat = "{0:0.000}"
        End If
        If serializer IsNot Nothing Then
            ' Data and each section key below are read with the Dictionary indexer, which throws
            ' KeyNotFoundException when the key is absent. A section whose JSON value is null
            ' arrives as Nothing, and its collector then adds nothing.
            data = serializer("Data")
            If data IsNot Nothing Then


                ' Each collector appends to itemListSold in place, so the returned list is the
                ' same object and the results of these calls are discarded.
                Call GetImmovableItemListSold(data("Immovable"), itemListSold)
                Call GetMovableItemListSold(data("Movable"), itemListSold)
                GetSharesItemListSold(data("Shares"), itemListSold)
                GetOtherSecuritiesItemListSold(data("OtherSecurities"), itemListSold)
                GetCashItemListSold(data("Cash"), itemListSold)
                GetAccountsReceivableItemListSold(data("AccountsReceivable"), itemListSold)
                GetMeanOfIndividualizationItemListSold(data("MeansOfIndividualization"), itemListSold)
            End If
        End If

        ' Dated entries are kept only when the sale falls on or before bydate, compared by
        ' calendar day, and they are sorted ascending by date. An entry whose year equals the year
        ' of DateTime.MinValue counts as undated and is handled by the next statement.
        Dim newList As List(Of ItemListSoldInfo) = (From i In itemListSold Where i.DateSold.Year <> DateTime.MinValue.Year AndAlso (i.DateSold.Year < bydate.Year OrElse (i.DateSold.Year = bydate.Year AndAlso i.DateSold.Date <= bydate.Date))).OrderBy(Function(x) x.DateSold).ToList()

        'Добавляем проданные объекты, для которых не введена дата продажи
        newList.AddRange(From i In itemListSold Where i.DateSold.Year = DateTime.MinValue.Year AndAlso (bydate.Year > DateTime.MinValue.Year) OrElse (i.DateSold.Year = DateTime.MinValue.Year AndAlso bydate.Date > DateTime.MinValue.Date))

        ' Undated entries were added after the sorted ones whenever bydate is later than
        ' DateTime.MinValue, so they come last in the table. totalSum adds raw sums and is divided
        ' by k only once for the total row, so the total is not built from the rounded row values.
        Dim totalSum As Double = 0
        For Each i In newList
            ' The name and the contract number are escaped with HtmlEncode before insertion, so
            ' markup characters in them show as text; the date is written as is.
            stringTable.Append(String.Concat("<tr><td>", System.Net.WebUtility.HtmlEncode(i.NameItem), "</td><td align=""center"">"))
            ' Only an exact DateTime.MinValue leaves the date cell empty. An undated entry holding
            ' another day of that first year still prints its date.
            If i.DateSold.Equals(DateTime.MinValue) Then
                stringTable.Append("</td>")
            Else
                stringTable.Append(i.DateSold.ToShortDateString + "</td>")
            End If
            ' With k = 1000, a Summ of 250000 prints as 250.000. The decimal separator follows the
            ' current culture because String.Format is given no format provider.
            stringTable.Append(String.Concat("<td align=""center"">", System.Net.WebUtility.HtmlEncode(i.ContractNumber), "</td><td align=""right"">", String.Format(sFormat, i.Summ / k), "</td></tr>"))
            totalSum += i.Summ

        Next
        'Total
        stringTable.Append(String.Concat("<tr><td colspan=""3""><b>Итого:</b></td><td align=""right"">", String.Format(sFormat, totalSum / k), "</td></tr>"))
        ' The returned string holds the existing table markup plus every row and the total row
        ' appended here.
        Return stringTable.ToString

    End Function


    ''' <summary>
    ''' Заполняем объект старыми проданными объектами
    ''' </summary>
    Protected Function GetOldItemListSold(ByVal bydate As Date, ByVal list As List(Of ItemListSoldInfo)) As List(Of ItemListSoldInfo)

        'Объекты ИЛ
        For Each row As ItemListDS.ItemListRow In ItemListCache.ItemList
            ' A row counts as sold only when date_sold is not null, the sale day is on or before
            ' bydate, and item_sold is set. The null check must come first, because reading a null
            ' field of a typed DataSet row throws.
            If Not row.Isdate_soldNull Then
                If row.date_sold.Date <= bydate.Date AndAlso row.item_sold Then
                    list.Add(Me.CreateObjectItemListSold(row.name, row.date_sold, row.sold_contract_number, row.price_sold))
                End If
            End If
        Next

        'Должники
        For Each row As DeptorsDebtDS.DeptorsDebtRow In DeptorsDebtCache.DeptorsDebt
            ' Debtor rows follow the same rule, with DebitorName used as the item name.
            If Not row.Isdate_soldNull Then
                If row.date_sold.Date <= bydate.Date AndAlso row.item_sold Then
                    list.Add(Me.CreateObjectItemListSold(row.DebitorName, row.date_sold, row.sold_contract_number, row.price_sold))
                End If
            End If
        Next

        ' Returns the list it was given, now extended, for callers that chain the result.
        Return list

    End Function


    ''' <summary>
    ''' Метод, заполняющий коллекцию ранее проданными объектами (недвижимость). 
    ''' (Нужен для расчета долговых обязательств).
    ''' </summary>
    Protected Function GetImmovableItemListSold(ByVal immovableObject As Dictionary(Of String, Object), ByVal list As List(Of ItemListSoldInfo)) As List(Of ItemListSoldInfo)
        ' Walks the Land, Home, Apartments, Garages and Other arrays in that order. An element is
        ' added when object_is_sale is true and object_not_in_KM is false. Every one of these keys
        ' must exist whenever immovableObject is not Nothing. This section reads the sale date
        ' from object_sale_data_dogovor.
        Dim landObject, aparObject, garageObject, homeObject, otherObject As Dictionary(Of String, Object)
        If immovableObject IsNot Nothing Then

            ' The loop variable is declared as a dictionary, so each Object element of the
            ' deserialized array is converted on assignment.
            For Each landObject In immovableObject("Land")
                If (landObject("object_is_sale") AndAlso Not landObject("object_not_in_KM")) Then
                    list.Add(Me.CreateObjectItemListSold(landObject("report_string"), landObject("object_sale_data_dogovor"), landObject("object_sale_number_dogovor"), landObject("object_sale_value")))
                End If
            Next
            For Each homeObject In immovableObject("Home")
                If (homeObject("object_is_sale") AndAlso Not homeObject("object_not_in_KM")) Then
                    list.Add(Me.CreateObjectItemListSold(homeObject("report_string"), homeObject("object_sale_data_dogovor"), homeObject("object_sale_number_dogovor"), homeObject("object_sale_value")))
                End If
            Next

            For Each aparObject In immovableObject("Apartments")
                If (aparObject("object_is_sale") AndAlso Not aparObject("object_not_in_KM")) Then
                    list.Add(Me.CreateObjectItemListSold(aparObject("report_string"), aparObject("object_sale_data_dogovor"), aparObject("object_sale_number_dogovor"), aparObject("object_sale_value")))
                End If
            Next

            For Each garageObject In immovableObject("Garages")
                If (garageObject("object_is_sale") AndAlso Not garageObject("object_not_in_KM")) Then
                    list.Add(Me.CreateObjectItemListSold(garageObject("report_string"), garageObject("object_sale_data_dogovor"), garageObject("object_sale_number_dogovor"), garageObject("object_sale_value")))
                End If
            Next

            For Each otherObject In immovableObject("Other")
                If (otherObject("object_is_sale") AndAlso Not otherObject("object_not_in_KM")) Then
                    list.Add(Me.CreateObjectItemListSold(otherObject("report_string"), otherObject("object_sale_data_dogovor"), otherObject("object_sale_number_dogovor"), otherObject("object_sale_value")))
                End If
            Next
        End If
        ' A Nothing section leaves the list unchanged.
        Return list
    End Function

    ''' <summary>
    ''' Метод, заполняющий коллекцию ранее проданными объектами (движимость). 
    ''' (Нужен для расчета долговых обязательств).
    ''' </summary>
    Protected Function GetMovableItemListSold(ByVal movableObject As Dictionary(Of String, Object), ByVal list As List(Of ItemListSoldInfo)) As List(Of ItemListSoldInfo)
        ' Uses the same selection rule as the immovable collector over Cars, Lorries, Moto,
        ' Agricultural, Water, Air and Other, again reading the sale date from
        ' object_sale_data_dogovor. The flags are read late-bound and converted to Boolean, so
        ' each one must hold a value that converts.
        Dim carObject, lorryObject, motoObject, agriculturalObject, waterObject, airObject, otherObject As Dictionary(Of String, Object)
        If movableObject IsNot Nothing Then
            For Each carObject In movableObject("Cars")
                If (carObject("object_is_sale") AndAlso Not carObject("object_not_in_KM")) Then
                    list.Add(Me.CreateObjectItemListSold(carObject("report_string"), carObject("object_sale_data_dogovor"), carObject("object_sale_number_dogovor"), carObject("object_sale_value")))
                End If
            Next
            For Each lorryObject In movableObject("Lorries")
                If (lorryObject("object_is_sale") AndAlso Not lorryObject("object_not_in_KM")) Then
                    list.Add(Me.CreateObjectItemListSold(lorryObject("report_string"), lorryObject("object_sale_data_dogovor"), lorryObject("object_sale_number_dogovor"), lorryObject("object_sale_value")))
                End If
            Next
            For Each motoObject In movableObject("Moto")
                If (motoObject("object_is_sale") AndAlso Not motoObject("object_not_in_KM")) Then
                    list.Add(Me.CreateObjectItemListSold(motoObject("report_string"), motoObject("object_sale_data_dogovor"), motoObject("object_sale_number_dogovor"), motoObject("object_sale_value")))
                End If
            Next
            For Each agriculturalObject In movableObject("Agricultural")
                If (agriculturalObject("object_is_sale") AndAlso Not agriculturalObject("object_not_in_KM")) Then
                    list.Add(Me.CreateObjectItemListSold(agriculturalObject("report_string"), agriculturalObject("object_sale_data_dogovor"), agriculturalObject("object_sale_number_dogovor"), agriculturalObject("object_sale_value")))
                End If
            Next
            For Each waterObject In movableObject("Water")
                If (waterObject("object_is_sale") AndAlso Not waterObject("object_not_in_KM")) Then
                    list.Add(Me.CreateObjectItemListSold(waterObject("report_string"), waterObject("object_sale_data_dogovor"), waterObject("object_sale_number_dogovor"), waterObject("object_sale_value")))
                End If
            Next
            For Each airObject In movableObject("Air")
                If (airObject("object_is_sale") AndAlso Not airObject("object_not_in_KM")) Then
                    list.Add(Me.CreateObjectItemListSold(airObject("report_string"), airObject("object_sale_data_dogovor"), airObject("object_sale_number_dogovor"), airObject("object_sale_value")))
                End If
            Next
            For Each otherObject In movableObject("Other")
                If (otherObject("object_is_sale") AndAlso Not otherObject("object_not_in_KM")) Then
                    list.Add(Me.CreateObjectItemListSold(otherObject("report_string"), otherObject("object_sale_data_dogovor"), otherObject("object_sale_number_dogovor"), otherObject("object_sale_value")))
                End If
            Next
        End If
        ' A Nothing section leaves the list unchanged.
        Return list
    End Function

    ''' <summary>
    ''' Метод, заполняющий коллекцию ранее проданными объектами (в наличной форме). 
    ''' (Нужен для расчета долговых обязательств).
    ''' </summary>
    Protected Function GetCashItemListSold(ByVal cashObject As Dictionary(Of String, Object), ByVal list As List(Of ItemListSoldInfo)) As List(Of ItemListSoldInfo)
        ' Applies the same selection over Jewelry, Art, Professional and Other. Unlike the
        ' immovable and movable collectors, it reads the sale date from object_sale_date_dogovor,
        ' so the JSON for this section must use that key.
        Dim jewelryObject, artObject, professionalObject, otherObject As Dictionary(Of String, Object)
        If cashObject IsNot Nothing Then
            For Each jewelryObject In cashObject("Jewelry")
                If (jewelryObject("object_is_sale") AndAlso Not jewelryObject("object_not_in_KM")) Then
                    list.Add(Me.CreateObjectItemListSold(jewelryObject("report_string"), jewelryObject("object_sale_date_dogovor"), jewelryObject("object_sale_number_dogovor"), jewelryObject("object_sale_value")))
                End If
            Next
            For Each artObject In cashObject("Art")
                If (artObject("object_is_sale") AndAlso Not artObject("object_not_in_KM")) Then
                    list.Add(Me.CreateObjectItemListSold(artObject("report_string"), artObject("object_sale_date_dogovor"), artObject("object_sale_number_dogovor"), artObject("object_sale_value")))
                End If
            Next
            For Each professionalObject In cashObject("Professional")
                If (professionalObject("object_is_sale") AndAlso Not professionalObject("object_not_in_KM")) Then
                    list.Add(Me.CreateObjectItemListSold(professionalObject("report_string"), professionalObject("object_sale_date_dogovor"), professionalObject("object_sale_number_dogovor"), professionalObject("object_sale_value")))
                End If
            Next
            For Each otherObject In cashObject("Other")
                If (otherObject("object_is_sale") AndAlso Not otherObject("object_not_in_KM")) Then
                    list.Add(Me.CreateObjectItemListSold(otherObject("report_string"), otherObject("object_sale_date_dogovor"), otherObject("object_sale_number_dogovor"), otherObject("object_sale_value")))
                End If
            Next

        End If
        ' A Nothing section leaves the list unchanged.
        Return list
    End Function

    ''' <summary>
    ''' Метод, заполняющий коллекцию ранее проданными объектами (Акции).
    ''' (Нужен для расчета долговых обязательств).
    ''' </summary>
    Protected Function GetSharesItemListSold(ByVal sharesObject As Object, ByVal list As List(Of ItemListSoldInfo)) As List(Of ItemListSoldInfo)
        ' Shares arrive as one flat array of items, not as named subgroups, so the parameter is
        ' typed Object and each element is indexed late-bound. The selection rule and field keys
        ' match the cash section, including object_sale_date_dogovor.
        If sharesObject IsNot Nothing Then
            For Each itemObject In sharesObject
                If (itemObject("object_is_sale") AndAlso Not itemObject("object_not_in_KM")) Then
                    list.Add(Me.CreateObjectItemListSold(itemObject("report_string"), _
                                                         itemObject("object_sale_date_dogovor"), _
                                                         itemObject("object_sale_number_dogovor"), _
                                                         itemObject("object_sale_value")))
                End If
            Next

        End If
        ' A Nothing input leaves the list unchanged; otherwise the same list comes back with the
        ' selected shares appended.
        Return list
    End Function

#End Region


#End Region

End Class
