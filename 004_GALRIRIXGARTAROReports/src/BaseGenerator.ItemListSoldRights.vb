''' <summary>
''' Иерархия базовых генераторов. реализующих общие алгоритмы.
''' </summary>
Partial Public MustInherit Class BaseGenerator

#Region " Methods "

#Region " Уклонения от ФСФО/МСФО "


    ''' <summary>
    ''' Получение списка объектов данных "Прочие ценности" для выведения в таблицу в Word отчете о Уклонении от ФСФО/МСФО
    ''' </summary>
    Protected Function GetOtherSecuritiesItemListSold(ByVal otherSecuritiesObject As Object, ByVal list As List(Of Model.ItemListSoldInfo)) As List(Of Model.ItemListSoldInfo)
        '======================================================================================================================================
        ' По окончании анализа данные для вставки выводим в виде:
        ' 
        ' «Прочие ценности», принятые на ответственное хранение:
        ' 1. название ценности,
        ' 2. дата договора ссуды
        ' 3. номер договора ссуды
        ' 4. подлежащая к выдаче сумма.
        '
        ' 1. название ценности,
        ' 2. дата договора ссуды
        ' 3. номер договора ссуды
        ' 4. подлежащая к выдаче сумма.
        '======================================================================================================================================
        If otherSecuritiesObject Is Nothing = False Then
            ' The source is iterated with late binding, and each element is indexed by field
            ' name. Only items that are sold and not flagged "object_not_in_KM" produce a row,
            ' in source order.
            For Each otherSecurityObject As Object In otherSecuritiesObject
                ' AndAlso short-circuits, so "object_not_in_KM" is read only for sold items.
                ' Both fields are converted to Boolean at run time, so each must hold a value
                ' convertible to Boolean.
                If otherSecurityObject("object_is_sale") _
                    AndAlso Not otherSecurityObject("object_not_in_KM") Then
                    ' The four fields are converted from Object to String at run time. The
                    ' report text, contract date, contract number and sum fill the row in that
                    ' order.
                    list.Add(CreateObjectItemListSold(otherSecurityObject("report_string"),
                                                      otherSecurityObject("object_sale_date_dogovor"),
                                                      otherSecurityObject("object_sale_number_dogovor"),
                                                      otherSecurityObject("object_sale_value")
                                                      ))
                End If
            Next
        End If
        ' The list passed in is changed in place and also returned. When the source is
        ' Nothing, it comes back unchanged.
        Return list
    End Function

    ''' <summary>
    ''' Получение списка объектов данных "Дебиеторка" для выведения в таблицу в Word отчете о Уклонении от ФСФО/МСФО
    ''' </summary>
    ''' <param name="accountsReceivableObject">Объект с данными о дебиторке</param>
    ''' <param name="list">Список с данными для таблицы, на который будет происходить добавление строки</param>
    Protected Function GetAccountsReceivableItemListSold(ByVal accountsReceivableObject As Object, ByVal list As List(Of Model.ItemListSoldInfo)) As List(Of Model.ItemListSoldInfo)
        '======================================================================================================================================
        ' По окончании анализа данные для вставки выводим в виде:
        ' 
        ' «Дебиторка»:
        ' 1. название ценности
        ' 2. дата договора ссуды
        ' 3. номер договора ссуды
        ' 4. подлежащая к выдаче сумма.
        '
        ' 1. название ценности
        ' 2. дата договора ссуды
        ' 3. номер договора ссуды
        ' 4. подлежащая к выдаче сумма.
        '======================================================================================================================================
        If accountsReceivableObject Is Nothing = False Then
            ' The filter is the same as for other securities: sold items not flagged
            ' "object_not_in_KM".
            For Each accReceivableObject As Object In accountsReceivableObject
                If accReceivableObject("object_is_sale") _
                    AndAlso Not accReceivableObject("object_not_in_KM") Then
                    list.Add(CreateObjectItemListSold(accReceivableObject("report_string"),
                                                      accReceivableObject("object_sale_date_dogovor"),
                                                      accReceivableObject("object_sale_number_dogovor"),
                                                      accReceivableObject("object_sale_value")
                                                     ))
                End If
            Next
        End If
        ' The list passed in is returned, with any new rows appended after those already in
        ' it.
        Return list
    End Function

    ''' <summary>
    ''' Получение списка объектов данных "Средства индивидуализации заложенного имущества" для выведения в таблицу в Word отчете о Уклонении от ФСФО/МСФО
    ''' </summary>
    Protected Function GetMeanOfIndividualizationItemListSold(ByVal meansOfIndividualizationObject As Object, ByVal list As List(Of Model.ItemListSoldInfo)) As List(Of Model.ItemListSoldInfo)
        '======================================================================================================================================
        ' По окончании анализа данные для вставки выводим в виде:
        ' 
        ' «Средства индифивидуализации заложенного имущества»:
        ' 1. поле "название ценности" 
        ' 2. поле "дата договора ссуды"
        ' 3. поле "номер договора ссуды"
        ' 4. поле "подлежащая к выдаче сумма"
        '
        ' 1. поле "название ценности"
        ' 2. поле "дата договора ссуды"
        ' 3. поле "номер договора ссуды"
        ' 4. поле "подлежащая к выдаче сумма"
        '======================================================================================================================================
        If meansOfIndividualizationObject Is Nothing = False Then
            ' The filter is the same as for other securities: sold items not flagged
            ' "object_not_in_KM".
            For Each meansofIndividObject As Object In meansOfIndividualizationObject
                If meansofIndividObject("object_is_sale") _
                    AndAlso Not meansofIndividObject("object_not_in_KM") Then
                    list.Add(CreateObjectItemListSold(meansofIndividObject("report_string"),
                                                      meansofIndividObject("object_sale_date_dogovor"),
                                                      meansofIndividObject("object_sale_number_dogovor"),
                                                      meansofIndividObject("object_sale_value")
                                                     ))
                End If
            Next
        End If
        Return list
    End Function

    ''' <summary>
    ''' Создание объекта Model.ItemListSoldInfo используемого при выгрузке в таблицу в файл Word в отчете Уклонение от ФСФО/МСФО
    ''' </summary>
    Protected Function CreateObjectItemListSold(ByVal name As String, ByVal dateSold As String, ByVal contractNumber As String, ByVal summ As String) As Model.ItemListSoldInfo
        Dim info As New Model.ItemListSoldInfo
        info.NameItem = name
        ' An empty date leaves DateSold unset. The date and sum must not be Nothing, because
        ' Equals is called on them directly.
        If dateSold.Equals(String.Empty) = False Then info.DateSold = dateSold
        ' The contract number is copied even when it is empty.
        info.ContractNumber = contractNumber
        ' Every dot becomes a comma, so a sum like "1500.50" is shown as "1500,50" in the
        ' report. An empty sum leaves Summ unset instead of writing an empty string.
        If summ.Equals(String.Empty) = False Then info.Summ = summ.Replace(".", ",")

        Return info
    End Function

#End Region

#End Region

End Class
