Imports System.Text.RegularExpressions

Namespace GALRIRIX.GARTARO.Common

    ''' <summary>
    ''' Picks the parts out of free text as registries and 1C write it: a date, a number, the parts
    ''' of an address ("123456, Россия, Московская обл., г. Химки, ул. Мира, д. 1, тел. 111-22-33")
    ''' and of a passport ("серия 45 06 № 123456 выдан ОВД Химки 01.02.2003").
    ''' </summary>
    Public NotInheritable Class Parser

        Private Sub New()
        End Sub

        Private Const RegionWords As String = "(обл\.?|область|край|респ\.?|республика|АО|автономный округ|автономная область)"
        Private Const CityWords As String = "(г\.|гор\.|город|пос\.|п\.|пгт\.?|с\.|село|дер\.|д\.\s*[А-ЯЁ]|ст-ца|станица|рп\.?)"
        Private Const PhoneWords As String = "(тел\.?|телефон|т\.|факс|e-mail|email)"
        Private Shared ReadOnly Countries As String() = {"Россия", "Российская Федерация", "РФ"}
        ' The cities of federal rank are both the city and the region.
        Private Shared ReadOnly FederalCities As String() = {"Москва", "Санкт-Петербург", "Севастополь"}

        ''' <summary>The first date in the text as dd.MM.yyyy (an Excel day number counts too); "" when there is none.</summary>
        Public Shared Function GetData(ByVal text As String) As String
            If String.IsNullOrEmpty(text) Then Return String.Empty
            Dim day As Double
            If Double.TryParse(text.Trim(), day) AndAlso day > 0 AndAlso day < 2958466 Then Return Util.GetDate(DateTime.FromOADate(day))
            Dim m = Regex.Match(text, "\d{4}-\d{1,2}-\d{1,2}|\d{1,2}[./]\d{1,2}[./]\d{2,4}")
            If Not m.Success Then Return String.Empty
            Return Util.GetDate(Util.ParseDate(m.Value.Replace("/", ".")))
        End Function

        ''' <summary>The first whole number in the text; 0 when there is none.</summary>
        Public Shared Function GetFirstNumber(ByVal text As String) As Int64
            Dim m = Regex.Match(If(text, ""), "\d+")
            Dim result As Int64
            If m.Success AndAlso Int64.TryParse(m.Value, result) Then Return result
            Return 0
        End Function

        Private Shared Function Parts(ByVal text As String) As List(Of String)
            Return If(text, "").Split(","c).Select(Function(p) p.Trim()).Where(Function(p) p <> "").ToList()
        End Function

        Private Shared Function IsPostIndex(ByVal part As String) As Boolean
            Return Regex.IsMatch(part, "^\d{6}$")
        End Function

        Private Shared Function IsCountry(ByVal part As String) As Boolean
            Return Countries.Any(Function(c) String.Equals(c, part, StringComparison.OrdinalIgnoreCase))
        End Function

        Private Shared Function IsRegion(ByVal part As String) As Boolean
            Return Regex.IsMatch(part, "(^|\s)" & RegionWords & "(\s|$)", RegexOptions.IgnoreCase) OrElse IsFederalCity(part)
        End Function

        Private Shared Function IsFederalCity(ByVal part As String) As Boolean
            Return FederalCities.Any(Function(c) Regex.IsMatch(part, "^(г\.\s*|город\s+)?" & c & "$", RegexOptions.IgnoreCase))
        End Function

        Private Shared Function IsCity(ByVal part As String) As Boolean
            Return Regex.IsMatch(part, "^" & CityWords, RegexOptions.IgnoreCase)
        End Function

        Private Shared Function IsPhone(ByVal part As String) As Boolean
            Return Regex.IsMatch(part, "^" & PhoneWords, RegexOptions.IgnoreCase)
        End Function

        Public Shared Function GetPostIndex(ByVal text As String) As String
            Dim part = Parts(text).FirstOrDefault(AddressOf IsPostIndex)
            Return If(part, String.Empty)
        End Function

        Public Shared Function GetCountry(ByVal text As String) As String
            Return If(Parts(text).FirstOrDefault(AddressOf IsCountry), String.Empty)
        End Function

        Public Shared Function GetRegion(ByVal text As String) As String
            Return If(Parts(text).FirstOrDefault(AddressOf IsRegion), String.Empty)
        End Function

        ''' <summary>The first town part ("г. Химки"); a city of federal rank is its own region and is returned as the city as well.</summary>
        Public Shared Function GetCity(ByVal text As String) As String
            Dim list = Parts(text)
            Dim city = list.FirstOrDefault(Function(p) IsCity(p) AndAlso Not IsFederalCity(p))
            Return If(city, If(list.FirstOrDefault(AddressOf IsFederalCity), String.Empty))
        End Function

        ''' <summary>The phone the text holds after "тел." (the rest of the text); "" when there is none.</summary>
        Public Shared Function GetPhone(ByVal text As String) As String
            Dim m = Regex.Match(If(text, ""), "(^|[\s,;])(телефон|тел\.?|т\.)\s*:?\s*(?<phone>[^;]+)$", RegexOptions.IgnoreCase)
            Return If(m.Success, m.Groups("phone").Value.Trim(" "c, ","c), String.Empty)
        End Function

        ''' <summary>The street, house and flat: the parts that are no index, country, region, city or phone.</summary>
        Public Shared Function GetAddress(ByVal text As String) As String
            Return Street(text, False)
        End Function

        ''' <summary>As GetAddress, and a country named in the text is left out too.</summary>
        Public Shared Function GetAddressWithCountry(ByVal text As String) As String
            Return Street(text, True)
        End Function

        Private Shared Function Street(ByVal text As String, ByVal withCountry As Boolean) As String
            Dim list = Parts(text)
            Dim city = GetCity(text)
            Dim phoneAt = list.FindIndex(AddressOf IsPhone)
            If phoneAt >= 0 Then list.RemoveRange(phoneAt, list.Count - phoneAt)
            Return String.Join(", ", list.Where(Function(p) Not IsPostIndex(p) AndAlso Not IsRegion(p) AndAlso p <> city AndAlso
                                                      Not (withCountry AndAlso IsCountry(p))))
        End Function

        Private Shared Function Passport(ByVal text As String) As Match
            Return Regex.Match(If(text, ""), "(серия\s*)?(?<series>\d{2}\s?\d{2})\s*(№|N|номер)?\s*(?<number>\d{6})(\D|$)", RegexOptions.IgnoreCase)
        End Function

        ''' <summary>The passport's series, four digits ("45 06" as "4506"); "" when the text holds no passport.</summary>
        Public Shared Function GetSeriesPassport(ByVal text As String) As String
            Dim m = Passport(text)
            Return If(m.Success, m.Groups("series").Value.Replace(" ", ""), String.Empty)
        End Function

        Public Shared Function GetNumberPassport(ByVal text As String) As String
            Dim m = Passport(text)
            Return If(m.Success, m.Groups("number").Value, String.Empty)
        End Function

        ''' <summary>Who issued the passport and when: the text after "выдан"/"выд."; "" when it says none.</summary>
        Public Shared Function GetGivenPassport(ByVal text As String) As String
            Dim m = Regex.Match(If(text, ""), "(выдан|выд\.)\s*:?\s*(?<given>.+)$", RegexOptions.IgnoreCase)
            Return If(m.Success, m.Groups("given").Value.Trim(" "c, ","c, "."c), String.Empty)
        End Function

    End Class

End Namespace
