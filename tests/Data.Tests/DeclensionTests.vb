' Checks case declension for organisation titles, positions and personal names, the short name
' with initials, and the wording of registry queues and counted nouns. Each assert pairs one input
' with the exact text expected.
Imports GALRIRIX.GARTARO.Common

' Names and organisations declined the way envelopes and requests word them.
Public Class DeclensionTests

    <Fact>
    Public Sub OrganisationDeclinesItsAdjectivesAndNounOnly()
        Assert.Equal("Арбитражного суда города Москвы", StringUtils.GetTextToPadezh("Арбитражный суд города Москвы", Padezh.Rod))
        ' In the organisation title only the adjective and the head noun change case. The genitive
        ' complement and the number stay as they are.
        Assert.Equal("Межрайонной инспекции ФНС России № 5", StringUtils.GetTextToPadezh("Межрайонная инспекция ФНС России № 5", Padezh.Dative))
        Assert.Equal("генерального директора", StringUtils.GetTextToPadezh("генеральный директор", Padezh.Винительный))
        ' The expected value shows this abbreviation-led name is returned unchanged in the dative.
        Assert.Equal("ПАО Сбербанк", StringUtils.GetTextToPadezh("ПАО Сбербанк", Padezh.Dative))
    End Sub

    <Fact>
    Public Sub FullNameDeclinesThroughTheDeclension()
        Assert.Equal("Петровой Анне Сергеевне", StringUtils.GetTextToPadezh("Петрова Анна Сергеевна", Padezh.Дательный))
    End Sub

    ' Without a patronymic the sex of the record decides: a woman's foreign surname stays.
    <Fact>
    Public Sub NameWithoutPatronymicDeclinesInTheSexGiven()
        ' The third argument gives the sex. With True the foreign surname stays as it is and only
        ' the first name is declined.
        Assert.Equal("Шмидт Анне", ExclusionWordsName.GetFIOToPadezh("Шмидт Анна", Padezh.Dative, True))
        Assert.Equal("Шмидту Ивану", ExclusionWordsName.GetFIOToPadezh("Шмидт Иван", Padezh.Dative, False))
        Assert.Equal("Шмидтом", ExclusionWordsName.GetLastNameToPadezh("Шмидт", Padezh.Творительный, False))
        ' The short form declines the surname and reduces the first name and patronymic to
        ' initials.
        Assert.Equal("Иванова И.П.", ExclusionWordsName.GetShortFIOToPadezh("Иванов Иван Петрович", Padezh.Rod, False))
    End Sub

    <Fact>
    Public Sub QueueNameAndNumberAgreement()
        ' The expected text shows the first argument 3 printed as "4-й", so the queue number is
        ' one more than the value passed.
        Assert.Equal("4-й очереди. Требования, обеспеченные залогом", StringUtils.RegistryQueueName(3, 1, True, Padezh.Родительный))
        ' 12 falls in the 11–14 range, which takes the third form.
        Assert.Equal("записей", StringUtils.GetNumEnding(12, "запись", "записи", "записей"))
        ' 22 ends in 2 outside the teens, so the array overload picks the second form.
        Assert.Equal("записи", StringUtils.GetNumEnding(22, {"запись", "записи", "записей"}))
    End Sub

End Class
