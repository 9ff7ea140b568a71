Imports Slepov.Russian.Morpher

Namespace GALRIRIX.GARTARO.Common

    ''' <summary>
    ''' A person's name in a case with the sex the record holds (isFemale: the callers pass
    ''' "Not sex", the sex column holding True for men), and the names of credit organisations
    ''' that the text rules of StringUtils.GetTextToPadezh would decline wrongly.
    ''' </summary>
    Public NotInheritable Class ExclusionWordsName

        Private Sub New()
        End Sub

        ''' <summary>A credit organisation's name as written on its own and after "кому".</summary>
        Public Class ExclusionWord
            Public ReadOnly Property Nominative As String
            Public ReadOnly Property Dative As String

            Public Sub New(ByVal nominative As String, ByVal dative As String)
                Me.Nominative = nominative
                Me.Dative = dative
            End Sub
        End Class

        ' Names whose first word is not their noun ("Почта Банк" is a bank, not a post office).
        Public Shared Function ExclusionKONames() As List(Of ExclusionWord)
            Return New List(Of ExclusionWord) From {
                New ExclusionWord("Почта Банк", "Почта Банку"),
                New ExclusionWord("Тинькофф Банк", "Тинькофф Банку"),
                New ExclusionWord("ОТП Банк", "ОТП Банку"),
                New ExclusionWord("Кредит Европа Банк", "Кредит Европа Банку"),
                New ExclusionWord("Хоум Кредит энд Финанс Банк", "Хоум Кредит энд Финанс Банку"),
                New ExclusionWord("Ренессанс Кредит", "Ренессанс Кредиту"),
                New ExclusionWord("Русский Стандарт", "Русскому Стандарту")}
        End Function

        ''' <summary>
        ''' "Фамилия Имя Отчество" in the case given. A name with a patronymic declines by it; one
        ''' without declines word by word (surname, name) in the sex given; text that is no name
        ''' stays as it is.
        ''' </summary>
        Public Shared Function GetFIOToPadezh(ByVal fio As String, ByVal padezh As Padezh, ByVal isFemale As Boolean) As String
            If String.IsNullOrWhiteSpace(fio) OrElse padezh = Padezh.Именительный Then Return fio
            Dim words = fio.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            Dim parsed = New Склонятель().Проанализировать(fio)
            Dim isName = parsed IsNot Nothing AndAlso parsed.ЯвляетсяФИО
            Dim hasPatronymic = words.Any(Function(w) Text.RegularExpressions.Regex.IsMatch(w.ToLower(), "(ич|вна|чна|оглы|кызы)$"))
            If isName AndAlso (hasPatronymic OrElse (parsed.РодЧисло = РодЧисло.Женский) = isFemale) Then
                Return StringUtils.CaseForm(parsed, padezh)
            End If
            If words.Length > 3 OrElse Not words.All(Function(w) Char.IsUpper(w(0)) AndAlso (w.Contains(".") OrElse w.Substring(1) = w.Substring(1).ToLower())) Then
                Return If(isName, StringUtils.CaseForm(parsed, padezh), fio)
            End If
            For i = 0 To words.Length - 1
                words(i) = NamePart(words(i), i, padezh, isFemale)
            Next
            Return String.Join(" ", words)
        End Function

        Public Shared Function GetLastNameToPadezh(ByVal lastName As String, ByVal padezh As Padezh, ByVal isFemale As Boolean) As String
            Return NamePart(lastName, 0, padezh, isFemale)
        End Function

        Public Shared Function GetFirstNameToPadezh(ByVal firstName As String, ByVal padezh As Padezh, ByVal isFemale As Boolean) As String
            Return NamePart(firstName, 1, padezh, isFemale)
        End Function

        Public Shared Function GetMiddleNameToPadezh(ByVal middleName As String, ByVal padezh As Padezh, ByVal isFemale As Boolean) As String
            Return NamePart(middleName, 2, padezh, isFemale)
        End Function

        ''' <summary>"Фамилия И.О." with the surname in the case given.</summary>
        Public Shared Function GetShortFIOToPadezh(ByVal fio As String, ByVal padezh As Padezh, ByVal isFemale As Boolean) As String
            Dim declined = GetFIOToPadezh(fio, padezh, isFemale)
            Dim words = If(fio, "").Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            If words.Length <> 3 OrElse words.Any(Function(w) w.Contains(".")) Then Return declined
            Return declined.Split(" "c)(0) & " " & StringUtils.Initial(words(1)) & StringUtils.Initial(words(2))
        End Function

        ' One part of a name declined within a full name of the sex given, so that the declension
        ' knows the part's role and the sex.
        Private Shared Function NamePart(ByVal part As String, ByVal index As Integer, ByVal padezh As Padezh, ByVal isFemale As Boolean) As String
            If String.IsNullOrWhiteSpace(part) OrElse part.Trim().Contains(" ") Then Return part
            Dim name = If(isFemale, {"Иванова", "Анна", "Ивановна"}, {"Иванов", "Иван", "Иванович"})
            name(index) = part.Trim()
            Dim parsed = New Склонятель().Проанализировать(String.Join(" ", name))
            If parsed Is Nothing OrElse Not parsed.ЯвляетсяФИО Then Return part
            Return StringUtils.CaseForm(parsed, padezh).Split(" "c)(index)
        End Function

    End Class

End Namespace
