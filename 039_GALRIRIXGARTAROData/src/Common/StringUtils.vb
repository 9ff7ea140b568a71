Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Slepov.Russian.Morpher

Namespace GALRIRIX.GARTARO.Common

    ''' <summary>Names, addresses, queue names and number agreement as the program writes them in Russian.</summary>
    Public NotInheritable Class StringUtils

        Private Sub New()
        End Sub

        ''' <summary>How Address joins its parts (several names for one form).</summary>
        Public Enum AddressForm
            ''' <summary>index, region, city, street</summary>
            Full
            FullAddress
            full_address
            FULL_NOCOUNTRY
            Normal
            WithIndex
            Postal
            Construct
            infDMfull
            VariantOld
            ''' <summary>region, city, street (no index)</summary>
            [Short]
            Simple
            SAddress
            StringForm
            ''' <summary>city and street</summary>
            OnlyCity
            ''' <summary>index, region, city on one line; the street on the next</summary>
            MultiLine
            ''' <summary>street, city, region, index (the order of the new postal rules)</summary>
            VariantNew
        End Enum

#Region "Declension"

        ''' <summary>
        ''' The text in the case given: a person's full name through the declension library, other
        ''' text (an organisation, a position, a court) by declining the adjectives and the noun it
        ''' starts with; abbreviations, quoted names and what follows the noun stay as they are.
        ''' </summary>
        Public Shared Function GetTextToPadezh(ByVal text As String, ByVal padezh As Padezh) As String
            If String.IsNullOrWhiteSpace(text) OrElse padezh = Padezh.Именительный Then Return text
            Dim parsed = New Склонятель().Проанализировать(text)
            If parsed IsNot Nothing AndAlso parsed.ЯвляетсяФИО Then Return CaseForm(parsed, padezh)
            Return DeclinePhrase(text, padezh)
        End Function

        Friend Shared Function CaseForm(ByVal parsed As IСклоняемое, ByVal padezh As Padezh) As String
            Select Case padezh
                Case Padezh.Родительный : Return parsed.Родительный
                Case Padezh.Дательный : Return parsed.Дательный
                Case Padezh.Винительный : Return parsed.Винительный
                Case Padezh.Творительный : Return parsed.Творительный
                Case Padezh.Предложный : Return parsed.Предложный
                Case Else : Return parsed.Именительный
            End Select
        End Function

        Private Shared ReadOnly AdjectiveEnding As New Regex("(ый|ий|ой|ая|яя|ое|ее)$")
        Private Shared ReadOnly AnimateEnding As New Regex("(тель|тор|ор|ист|ник|чик|щик|ец|ат)$")

        Private Shared Function DeclinePhrase(ByVal text As String, ByVal padezh As Padezh) As String
            Dim words = text.Split(" "c)
            Dim adjectives As New List(Of Integer)
            Dim head As Integer = -1
            For i = 0 To words.Length - 1
                Dim word = words(i)
                If word = "" Then Continue For
                If Not Char.IsLetter(word(0)) OrElse (word.Length > 1 AndAlso word = word.ToUpper()) OrElse Not Regex.IsMatch(word, "^[А-ЯЁа-яё-]+$") Then Exit For
                If AdjectiveEnding.IsMatch(word.ToLower()) Then
                    adjectives.Add(i)
                Else
                    head = i
                    Exit For
                End If
            Next
            Dim gender As Char = "m"c, animate As Boolean
            If head >= 0 Then
                Dim noun = words(head).ToLower()
                gender = NounGender(noun, If(adjectives.Count > 0, AdjectiveGender(words(adjectives.Last()).ToLower()), " "c))
                animate = gender = "m"c AndAlso AnimateEnding.IsMatch(noun)
                words(head) = KeepCase(words(head), DeclineNoun(noun, gender, animate, padezh))
            Else
                ' A phrase of adjectives alone names a person ("конкурсный управляющий").
                animate = adjectives.Count > 0 AndAlso adjectives.Last() = words.Length - 1
            End If
            For Each i In adjectives
                Dim adjective = words(i).ToLower()
                Dim own = AdjectiveGender(adjective)
                words(i) = KeepCase(words(i), DeclineAdjective(adjective, If(head >= 0, gender, own), animate, padezh))
            Next
            Return String.Join(" ", words)
        End Function

        ''' <summary>The declined word with the capitals of the original ("Северо-Западного").</summary>
        Private Shared Function KeepCase(ByVal original As String, ByVal declined As String) As String
            Dim letters = declined.ToCharArray()
            For i = 0 To Math.Min(original.Length, letters.Length) - 1
                If Char.IsUpper(original(i)) Then letters(i) = Char.ToUpper(letters(i))
            Next
            Return New String(letters)
        End Function

        Private Shared Function AdjectiveGender(ByVal adjective As String) As Char
            If adjective.EndsWith("ая") OrElse adjective.EndsWith("яя") Then Return "f"c
            If adjective.EndsWith("ое") OrElse adjective.EndsWith("ее") Then Return "n"c
            Return "m"c
        End Function

        Private Shared Function NounGender(ByVal noun As String, ByVal adjectiveGender As Char) As Char
            If noun.EndsWith("а") OrElse noun.EndsWith("я") Then Return "f"c
            If noun.EndsWith("о") OrElse noun.EndsWith("е") Then Return "n"c
            If noun.EndsWith("ь") Then
                If adjectiveGender <> " "c Then Return adjectiveGender
                Return If(Regex.IsMatch(noun, "(тель|арь|ярь|день|ень)$"), "m"c, "f"c)
            End If
            Return "m"c
        End Function

        ' Endings of the genitive, dative, accusative, instrumental and prepositional.
        Private Shared Function DeclineNoun(ByVal noun As String, ByVal gender As Char, ByVal animate As Boolean, ByVal padezh As Padezh) As String
            Dim stem = noun.Substring(0, noun.Length - 1)
            Dim last = noun(noun.Length - 1)
            Dim before = If(noun.Length > 1, noun(noun.Length - 2), " "c)
            Dim endings As String()
            If noun.EndsWith("ия") Then
                endings = {"и", "и", "ю", "ей", "и"}
            ElseIf last = "я"c Then
                endings = {"и", "е", "ю", "ей", "е"}
            ElseIf last = "а"c Then
                endings = {If("гкхжшчщ".Contains(before), "и", "ы"), "е", "у", If("жшчщц".Contains(before), "ей", "ой"), "е"}
            ElseIf noun.EndsWith("ие") Then
                endings = {"я", "ю", "е", "ем", "и"}
            ElseIf last = "е"c Then
                endings = {"я", "ю", "е", "ем", "е"}
            ElseIf last = "о"c Then
                endings = {"а", "у", "о", "ом", "е"}
            ElseIf last = "ь"c AndAlso gender = "f"c Then
                endings = {"и", "и", "ь", "ью", "и"}
            ElseIf last = "ь"c OrElse last = "й"c Then
                endings = {"я", "ю", If(animate, "я", CStr(last)), "ем", If(noun.EndsWith("ий"), "и", "е")}
            ElseIf "аеёиоуыэю".Contains(last) Then
                Return noun
            Else
                stem = noun
                endings = {"а", "у", If(animate, "а", ""), If("жшчщц".Contains(last), "ем", "ом"), "е"}
            End If
            Return stem & endings(CInt(padezh) - 1)
        End Function

        Private Shared Function DeclineAdjective(ByVal adjective As String, ByVal gender As Char, ByVal animate As Boolean, ByVal padezh As Padezh) As String
            Dim stem = adjective.Substring(0, adjective.Length - 2)
            Dim before = If(stem.Length > 0, stem(stem.Length - 1), " "c)
            ' Soft stems ("синий") and stems on ж ш ч щ ("общий") take е where hard ones take о.
            Dim soft = adjective.EndsWith("ий") AndAlso Not "гкх".Contains(before) OrElse adjective.EndsWith("яя") OrElse adjective.EndsWith("ее")
            Dim hush = "жшчщ".Contains(before)
            Dim o = If(soft, "е", "о")
            Dim endings As String()
            Select Case gender
                Case "f"c
                    Dim ei = If(soft OrElse hush, "ей", "ой")
                    endings = {ei, ei, If(soft, "юю", "ую"), ei, ei}
                Case "n"c
                    endings = {o & "го", o & "му", If(soft, "ее", "ое"), If(soft OrElse "гкхжшчщ".Contains(before), "им", "ым"), o & "м"}
                Case Else
                    endings = {o & "го", o & "му", If(animate, o & "го", adjective.Substring(adjective.Length - 2)),
                               If(soft OrElse "гкхжшчщ".Contains(before), "им", "ым"), o & "м"}
            End Select
            Return stem & endings(CInt(padezh) - 1)
        End Function

#End Region

#Region "Names"

        ''' <summary>"Фамилия Имя Отчество" from its parts (text or a row's value); empty parts are left out.</summary>
        Public Shared Function FullName(ByVal firstName As Object, ByVal middleName As Object, ByVal lastName As Object) As String
            Return JoinParts(" ", Convert.ToString(lastName), Convert.ToString(firstName), Convert.ToString(middleName))
        End Function

        ''' <summary>"Фамилия И.О."</summary>
        Public Shared Function ShortName(ByVal firstName As String, ByVal middleName As String, ByVal lastName As String) As String
            Return JoinParts(" ", lastName, Initial(firstName) & Initial(middleName))
        End Function

        Friend Shared Function Initial(ByVal name As String) As String
            name = If(name, "").Trim()
            Return If(name = "", "", name.Substring(0, 1).ToUpper() & ".")
        End Function

        ''' <summary>True for a male patronymic (the sex column holds True for men).</summary>
        Public Shared Function GetGenderByMiddleName(ByVal middleName As String) As Boolean
            Dim isMale, isFemale As Boolean
            CheckGenderByMiddleName(middleName, isMale, isFemale)
            Return Not isFemale
        End Function

        ''' <summary>Tells the sex from a patronymic; False when it tells none.</summary>
        Public Shared Function CheckGenderByMiddleName(ByVal middleName As String, ByRef isMale As Boolean, ByRef isFemale As Boolean) As Boolean
            Dim name = If(middleName, "").Trim().ToLower()
            isMale = name.EndsWith("ич") OrElse name.EndsWith("оглы") OrElse name.EndsWith("улы")
            isFemale = name.EndsWith("на") OrElse name.EndsWith("кызы")
            Return isMale OrElse isFemale
        End Function

        ''' <summary>Tells the sex from the usual endings of a surname; False when it tells none.</summary>
        Public Shared Function CheckGenderByLastName(ByVal lastName As String, ByRef isMale As Boolean, ByRef isFemale As Boolean) As Boolean
            Dim name = If(lastName, "").Trim().ToLower()
            isFemale = Regex.IsMatch(name, "(ова|ева|ёва|ина|ына|ская|цкая)$")
            isMale = Not isFemale AndAlso Regex.IsMatch(name, "(ов|ев|ёв|ин|ын|ский|цкий)$")
            Return isMale OrElse isFemale
        End Function

        ''' <summary>A sole trader's name split into {kind, surname, name, patronymic} ("ИП Иванов Иван Иванович").</summary>
        Public Shared Function GetFioAndType(ByVal name As String) As String()
            Dim text = If(name, "").Trim()
            Dim kind = ""
            For Each prefix In {"Индивидуальный предприниматель", "Глава КФХ", "ИП", "КФХ"}
                If text.StartsWith(prefix & " ", StringComparison.OrdinalIgnoreCase) Then
                    kind = prefix
                    text = text.Substring(prefix.Length).Trim()
                    Exit For
                End If
            Next
            Dim parts As New List(Of String) From {kind}
            parts.AddRange(text.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries))
            Return parts.ToArray()
        End Function

        Private Shared ReadOnly LegalForms As String(,) = {
            {"Публичное акционерное общество", "ПАО"}, {"Непубличное акционерное общество", "НАО"},
            {"Закрытое акционерное общество", "ЗАО"}, {"Открытое акционерное общество", "ОАО"},
            {"Акционерное общество", "АО"}, {"Общество с ограниченной ответственностью", "ООО"},
            {"Индивидуальный предприниматель", "ИП"}, {"Крестьянское (фермерское) хозяйство", "КФХ"},
            {"Федеральное государственное унитарное предприятие", "ФГУП"},
            {"Государственное унитарное предприятие", "ГУП"}, {"Муниципальное унитарное предприятие", "МУП"},
            {"Автономная некоммерческая организация", "АНО"}, {"Производственный кооператив", "ПК"}}

        ''' <summary>The name with its legal form written short: "ООО "Ромашка"".</summary>
        Public Shared Function GetOrganizationShortName(ByVal name As String) As String
            Dim result = If(name, "").Trim()
            For i = 0 To LegalForms.GetLength(0) - 1
                If result.StartsWith(LegalForms(i, 0), StringComparison.OrdinalIgnoreCase) Then
                    Return LegalForms(i, 1) & result.Substring(LegalForms(i, 0).Length)
                End If
            Next
            Return result
        End Function

        ''' <summary>The court's name as given, short ("АС" for "Арбитражный суд") and as the caption names it.</summary>
        Public Shared Sub GetFullAndShortCourt(ByRef fullName As String, ByRef shortName As String, ByRef court As String)
            fullName = If(fullName, "").Trim()
            shortName = Regex.Replace(fullName, "^Арбитражн\w+ суд\w*", "АС", RegexOptions.IgnoreCase)
            court = fullName
        End Sub

#End Region

#Region "Addresses"

        Private Shared Function JoinParts(ByVal separator As String, ByVal ParamArray parts As String()) As String
            Return String.Join(separator, parts.Select(Function(p) If(p, "").Trim()).Where(Function(p) p <> ""))
        End Function

        ''' <summary>The address from its parts in the form given; the city is left out where the region names it.</summary>
        Public Shared Function Address(ByVal index As String, ByVal region As String, ByVal city As String, ByVal street As String,
                                       Optional ByVal form As AddressForm = AddressForm.Full) As String
            If String.Equals(If(region, "").Trim(), If(city, "").Trim(), StringComparison.OrdinalIgnoreCase) Then city = ""
            Select Case form
                Case AddressForm.Short, AddressForm.Simple, AddressForm.SAddress, AddressForm.StringForm
                    Return JoinParts(", ", region, city, street)
                Case AddressForm.OnlyCity
                    Return JoinParts(", ", If(String.IsNullOrWhiteSpace(city), region, city), street)
                Case AddressForm.MultiLine
                    Return JoinParts(Environment.NewLine, JoinParts(", ", index, region, city), street)
                Case AddressForm.VariantNew
                    Return JoinParts(", ", street, city, region, index)
                Case Else
                    Return JoinParts(", ", index, region, city, street)
            End Select
        End Function

        Public Shared Function GetFullAddress(ByVal index As String, ByVal region As String, ByVal city As String, ByVal street As String) As String
            Return Address(index, region, city, street, AddressForm.Full)
        End Function

        ''' <summary>The association's address as an envelope line: region, district, city, street, house, block, flat.</summary>
        Public Shared Function GetFullSROAddressForEnvelope(ByVal index As String, ByVal region As String, ByVal district As String, ByVal city As String,
                                                            ByVal street As String, ByVal house As String, ByVal block As String, ByVal flat As String) As String
            Return JoinParts(", ", index, region, district, city, street,
                             If(String.IsNullOrWhiteSpace(house), "", "д. " & house.Trim()),
                             If(String.IsNullOrWhiteSpace(block), "", "корп. " & block.Trim()),
                             If(String.IsNullOrWhiteSpace(flat), "", "кв. " & flat.Trim()))
        End Function

#End Region

#Region "Registry queues"

        Private Shared Function QueueWord(ByVal number As Integer, ByVal padezh As Padezh) As String
            Select Case padezh
                Case Padezh.Именительный : Return number & "-я очередь"
                Case Padezh.Винительный : Return number & "-ю очередь"
                Case Padezh.Творительный : Return number & "-й очередью"
                Case Else : Return number & "-й очереди"
            End Select
        End Function

        ''' <summary>
        ''' The name of a registry queue and part: 1, 2, 3 (10 for the building debtor's third queue,
        ''' after which 3 is the fourth), 4, 11-15 the current payments, 41-44 out of the registry, 50
        ''' before the liquidation quota; parts 1 secured by pledge, 2 not secured, 3 interest, 4 penalties.
        ''' </summary>
        Public Shared Function RegistryQueueName(ByVal queue As Byte, ByVal part As Byte, Optional ByVal isBuilder As Boolean = False,
                                                  Optional ByVal padezh As Padezh = Padezh.Именительный) As String
            Dim partName As String
            Select Case part
                Case 1 : partName = ". Требования, обеспеченные залогом"
                Case 2 : partName = ". Требования, не обеспеченные залогом"
                Case 3 : partName = ". Проценты"
                Case 4 : partName = ". Штрафные санкции"
                Case Else : partName = ""
            End Select
            Select Case queue
                Case 1, 2 : Return QueueWord(queue, padezh)
                Case 3 : Return QueueWord(If(isBuilder, 4, 3), padezh) & partName
                Case 10 : Return QueueWord(3, padezh) & partName
                Case 11 To 15 : Return QueueWord(queue - 10, padezh) & " текущих платежей"
                Case 41 To 44 : Return "За реестром, " & QueueWord(queue - 40, padezh) & partName
                Case 50 : Return "Перед распределением ликвидационной квоты (" & part & "-я часть)"
                Case Else : Return QueueWord(queue, padezh) & partName
            End Select
        End Function

        ''' <summary>The queue of current payments (isCurrent) or of the registry.</summary>
        Public Shared Function CreditorQueueName(ByVal queue As Byte, ByVal part As Byte, ByVal isCurrent As Boolean,
                                                 Optional ByVal padezh As Padezh = Padezh.Именительный) As String
            If isCurrent Then Return QueueWord(queue, padezh) & " текущих платежей"
            Return RegistryQueueName(queue, part, False, padezh)
        End Function

        ''' <summary>The names of the five queues of current payments in their order.</summary>
        Public Shared Function ListCreditorQueueCur() As ArrayList
            Dim result As New ArrayList
            For queue As Byte = 1 To 5
                result.Add(CreditorQueueName(queue, 0, True))
            Next
            Return result
        End Function

        ''' <summary>True where the state holds any bit of the mask.</summary>
        Public Shared Function GetItemBitState(ByVal state As Integer, ByVal mask As Integer) As Boolean
            Return (state And mask) <> 0
        End Function

#End Region

#Region "Numbers and text"

        ''' <summary>The word form for the number: forms are for 1, for 2-4 and for 5 (1 запись, 3 записи, 5 записей).</summary>
        Public Shared Function GetNumEnding(ByVal number As Decimal, ByVal ParamArray forms As String()) As String
            Dim n = CLng(Math.Abs(Math.Truncate(number)))
            If n Mod 100 >= 11 AndAlso n Mod 100 <= 14 Then Return forms(2)
            Select Case n Mod 10
                Case 1 : Return forms(0)
                Case 2, 3, 4 : Return forms(1)
                Case Else : Return forms(2)
            End Select
        End Function

        Public Shared Function GetWordEnding(ByVal number As Decimal, ByVal one As String, ByVal few As String, ByVal many As String) As String
            Return GetNumEnding(number, one, few, many)
        End Function

        Public Shared Function GetPercentString(ByVal percent As Decimal) As String
            Return percent.ToString("0.##", CultureInfo.GetCultureInfo("ru-RU")) & "%"
        End Function

        Public Shared Function FormatCurrency(ByVal value As Decimal) As String
            Return Util.FormatCurrency(value)
        End Function

        Public Shared Function HoursMinutes(ByVal value As DateTime) As String
            Return value.ToString("HH:mm")
        End Function

        Public Shared Function EmtpyHoursMinutes() As String
            Return "__:__"
        End Function

        ''' <summary>СНИЛС as "123-456-789 01"; other text as it is.</summary>
        Public Shared Function FormatSnils(ByVal snils As String) As String
            Dim digits = ClearSnilsFormat(snils)
            If digits.Length <> 11 Then Return snils
            Return digits.Substring(0, 3) & "-" & digits.Substring(3, 3) & "-" & digits.Substring(6, 3) & " " & digits.Substring(9)
        End Function

        Public Shared Function ClearSnilsFormat(ByVal snils As String) As String
            Return Regex.Replace(If(snils, ""), "\D", "")
        End Function

        ''' <summary>The text without control characters (tabs and line breaks kept).</summary>
        Public Shared Function GetStringWithoutControlChar(ByVal text As String) As String
            If text Is Nothing Then Return Nothing
            Return New String(text.Where(Function(c) Not Char.IsControl(c) OrElse c = vbCr OrElse c = vbLf OrElse c = vbTab).ToArray())
        End Function

        Public Shared Sub ClearControlCharInString(ByRef text As String)
            Dim clean = GetStringWithoutControlChar(text)
            If clean <> text Then text = clean
        End Sub

        ''' <summary>The text without the characters XML 1.0 can't hold.</summary>
        Public Shared Function CleanInvalidXmlChars(ByVal text As String) As String
            If text Is Nothing Then Return Nothing
            Return Regex.Replace(text, "[^\x09\x0A\x0D\x20-\uD7FF\uE000-\uFFFD]", "")
        End Function

#End Region

    End Class

End Namespace
