Namespace GALRIRIX.GARTARO.Data

    ''' <summary>A region of the Russian Federation: its code (two digits) and its name.</summary>
    Public Class AddressRegion
        Public Property Code As String
        Public Property Name As String
    End Class

    ''' <summary>
    ''' The regions of the Russian Federation by code, as the address fields of the forms offer
    ''' them (region lists, region codes of addresses).
    ''' </summary>
    Public NotInheritable Class RegionAddressDictionary

        Public Shared ReadOnly AllAddressRegionDictionary As New Dictionary(Of String, String) From {
            {"01", "Республика Адыгея"}, {"02", "Республика Башкортостан"}, {"03", "Республика Бурятия"},
            {"04", "Республика Алтай"}, {"05", "Республика Дагестан"}, {"06", "Республика Ингушетия"},
            {"07", "Кабардино-Балкарская Республика"}, {"08", "Республика Калмыкия"}, {"09", "Карачаево-Черкесская Республика"},
            {"10", "Республика Карелия"}, {"11", "Республика Коми"}, {"12", "Республика Марий Эл"},
            {"13", "Республика Мордовия"}, {"14", "Республика Саха (Якутия)"}, {"15", "Республика Северная Осетия - Алания"},
            {"16", "Республика Татарстан"}, {"17", "Республика Тыва"}, {"18", "Удмуртская Республика"},
            {"19", "Республика Хакасия"}, {"20", "Чеченская Республика"}, {"21", "Чувашская Республика"},
            {"22", "Алтайский край"}, {"23", "Краснодарский край"}, {"24", "Красноярский край"},
            {"25", "Приморский край"}, {"26", "Ставропольский край"}, {"27", "Хабаровский край"},
            {"28", "Амурская область"}, {"29", "Архангельская область"}, {"30", "Астраханская область"},
            {"31", "Белгородская область"}, {"32", "Брянская область"}, {"33", "Владимирская область"},
            {"34", "Волгоградская область"}, {"35", "Вологодская область"}, {"36", "Воронежская область"},
            {"37", "Ивановская область"}, {"38", "Иркутская область"}, {"39", "Калининградская область"},
            {"40", "Калужская область"}, {"41", "Камчатский край"}, {"42", "Кемеровская область"},
            {"43", "Кировская область"}, {"44", "Костромская область"}, {"45", "Курганская область"},
            {"46", "Курская область"}, {"47", "Ленинградская область"}, {"48", "Липецкая область"},
            {"49", "Магаданская область"}, {"50", "Московская область"}, {"51", "Мурманская область"},
            {"52", "Нижегородская область"}, {"53", "Новгородская область"}, {"54", "Новосибирская область"},
            {"55", "Омская область"}, {"56", "Оренбургская область"}, {"57", "Орловская область"},
            {"58", "Пензенская область"}, {"59", "Пермский край"}, {"60", "Псковская область"},
            {"61", "Ростовская область"}, {"62", "Рязанская область"}, {"63", "Самарская область"},
            {"64", "Саратовская область"}, {"65", "Сахалинская область"}, {"66", "Свердловская область"},
            {"67", "Смоленская область"}, {"68", "Тамбовская область"}, {"69", "Тверская область"},
            {"70", "Томская область"}, {"71", "Тульская область"}, {"72", "Тюменская область"},
            {"73", "Ульяновская область"}, {"74", "Челябинская область"}, {"75", "Забайкальский край"},
            {"76", "Ярославская область"}, {"77", "Москва"}, {"78", "Санкт-Петербург"},
            {"79", "Еврейская автономная область"}, {"83", "Ненецкий автономный округ"}, {"86", "Ханты-Мансийский автономный округ - Югра"},
            {"87", "Чукотский автономный округ"}, {"89", "Ямало-Ненецкий автономный округ"}, {"91", "Республика Крым"},
            {"92", "Севастополь"}, {"99", "Байконур"}}

        ''' <summary>The regions in code order, for lists (DisplayMember Name, ValueMember Code).</summary>
        Public Shared ReadOnly Property AllAddressRegion As List(Of AddressRegion)
            Get
                Return AllAddressRegionDictionary.Select(Function(pair) New AddressRegion With {.Code = pair.Key, .Name = pair.Value}).ToList()
            End Get
        End Property

    End Class

    ''' <summary>Finds a region's code by its name and its name by its code (RegionAddressDictionary).</summary>
    Public NotInheritable Class RegionAddressHelper

        ''' <summary>The region's name; an empty string for an unknown code. 5 and "05" both find Дагестан.</summary>
        Public Shared Function RegionByCode(ByVal code As String) As String
            Dim number As Integer
            If String.IsNullOrEmpty(code) OrElse Not Integer.TryParse(code.Trim(), number) Then Return String.Empty
            Dim name As String = Nothing
            If RegionAddressDictionary.AllAddressRegionDictionary.TryGetValue(number.ToString("00"), name) Then Return name
            Return String.Empty
        End Function

        ''' <summary>
        ''' The code of the region of that name (case ignored); with partialMatch also of a region
        ''' whose name contains the text or is contained in it, e.g. "Московская обл." Nothing
        ''' when no region fits.
        ''' </summary>
        Public Shared Function CodeByRegion(ByVal region As String, ByVal partialMatch As Boolean) As String
            If String.IsNullOrWhiteSpace(region) Then Return Nothing
            Dim text = region.Trim().ToLower()
            For Each pair In RegionAddressDictionary.AllAddressRegionDictionary
                If pair.Value.ToLower() = text Then Return pair.Key
            Next
            If Not partialMatch Then Return Nothing
            For Each pair In RegionAddressDictionary.AllAddressRegionDictionary
                Dim name = pair.Value.ToLower()
                Dim stem = name.Split(" "c)(0)
                If name.Contains(text) OrElse text.Contains(name) OrElse (stem.Length > 4 AndAlso text.StartsWith(stem.Substring(0, stem.Length - 2))) Then Return pair.Key
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' True when the region is one of the list; else tells the user that the living wage is
        ''' looked up by the full address, and returns False.
        ''' </summary>
        Public Shared Function ShowInfoAboutRegionNotInRegionList(ByVal region As String) As Boolean
            If CodeByRegion(region, False) IsNot Nothing Then Return True
            Global.GALRIRIX.GARTARO.Common.Alert.Info(Nothing, String.Format("Регион ""{0}"" не найден в списке регионов Российской Федерации. Будет использован полный адрес должника.", region))
            Return False
        End Function

    End Class

End Namespace
