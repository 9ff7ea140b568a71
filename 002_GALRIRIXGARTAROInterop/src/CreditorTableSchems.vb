' Describes the column layout of each register table as shared data and runs no logic of its own.
' Each table number N has three parts that belong together: KeywordTableN, the short table label;
' TitleTableN, the full section title; and HandTableN, the ordered list of its columns. Every
' HandTable row links a short search word found in the column header to an internal field name and
' to the official header text. When the internal name is not empty, the nested Fields class
' repeats it as a constant. The type's initializer sets all shared fields before first use, and
' every caller reads and writes those same instances.
Namespace GALRIRIX.GARTARO.Interop

    ''' <summary>
    ''' Column schemas for the register tables. KeywordTableN, TitleTableN and HandTableN belong
    ''' together, and N matches the number in the keyword text. These are Public Shared fields, not
    ''' constants. Assigning to one, or changing an element of a HandTable row, changes it for every
    ''' user of the class.
    ''' </summary>
    Public Class CreditorTableSchems

        ''' <summary>
        ''' Internal field names. Each value is the same text as the second item of a HandTable row.
        ''' The rows repeat the literal text instead of referring to these constants. Changing a
        ''' value here does not change any table, so the two must be edited together.
        ''' </summary>
        Public Class Fields
            ''' <summary>
            ''' Being Const, each Fields value is compiled into the code that uses it, unlike the
            ''' Shared table fields, which are read at run time. The Num header text varies: tables
            ''' 1, 2 and 4 write "№п/п" and the rest write "№ п/п". Every table's first row still
            ''' maps the search word "№" to this name.
            ''' </summary>
            Public Const Num As String = "Номер пункта"
            ''' <summary>
            ''' Name is the internal name of the "Ф" row in the creditor tables 1, 4, 7, 11 and 17.
            ''' In tables 7, 11 and 17 the header also covers the full name of a legal entity, so
            ''' the column can hold either a person's name or an entity's name.
            ''' </summary>
            Public Const Name As String = "Имя кредитора"
            ''' <summary>
            ''' PostAddress is found by the search word "Адрес" in every creditor table. The
            ''' location header of tables 7, 11 and 17 contains "(адрес)" in lower case. An ordinal,
            ''' case-sensitive test for "Адрес" therefore matches only this column there, while a
            ''' case-insensitive test matches both.
            ''' </summary>
            Public Const PostAddress As String = "Адрес кредитора для почтовых уведомлений"
            ''' <summary>
            ''' LocationAddress appears only in tables 7, 11 and 17, under the search word "Место",
            ''' between the passport row and the postal address row.
            ''' </summary>
            Public Const LocationAddress As String = "Местонахождение юрид. лица"
            ''' <summary>
            ''' Passport sits under the search word "Паспорт" in all five creditor tables. In tables
            ''' 7, 11 and 17 the header limits it to creditors who are natural persons.
            ''' </summary>
            Public Const Passport As String = "Паспортные данные"
            ''' <summary>
            ''' Bank uses the search word "Банк" and occurs only in the creditor tables. Its header
            ''' "Банковские реквизиты" holds "реквизиты" in lower case, so it does not collide with
            ''' the "Реквизит" search word. The creditor tables never use that word anyway.
            ''' </summary>
            Public Const Bank As String = "Банковские реквизиты"
            ''' <summary>
            ''' Director occurs only in tables 7, 11 and 17. Its search word "руководител" is a stem
            ''' contained in the header's "руководителя" and in no other header of those tables.
            ''' </summary>
            Public Const Director As String = "Руководитель"
            ''' <summary>
            ''' CreditorNum is the third row of every table, always under the search word
            ''' "кредитор". The header equals this internal name in every table except 15 and 16.
            ''' There it adds a reference to the register section and part, and table 15 also adds
            ''' the table number.
            ''' </summary>
            Public Const CreditorNum As String = "№ кредитора по реестру"
            ''' <summary>
            ''' ClaimNum is the fourth row of every table except the creditor tables 1, 4, 7, 11 and
            ''' 17, always under the search word "требовани". That stem is also contained in other
            ''' headers, such as "Размер требования в рублях" and "Дата возникновения требования".
            ''' So in most tables the stem alone does not pick out this column; the row's position
            ''' does.
            ''' </summary>
            Public Const ClaimNum As String = "№ требования по реестру"
            ''' <summary>
            ''' ClaimDate exists only in tables 2, 5, 8, 12 and 18. Table 2 finds it by
            ''' "возникновени" and the others by "Дата", where it is the second "Дата" row after the
            ''' entry date. "возникновени" is also contained in the basis document header
            ''' "...основанием возникновения требования", which comes before it in table 2.
            ''' </summary>
            Public Const ClaimDate As String = "Дата возникновения требования"
            ''' <summary>
            ''' Used for the entry date column of every table. In the payment tables the official
            ''' header is the date the payment record was entered, but the internal name is still
            ''' this one.
            ''' </summary>
            Public Const DateIn As String = "Дата внесения записи в реестр"
            ''' <summary>
            ''' ClaimKind belongs to the same five claim tables, always with the search word "Вид".
            ''' The header is plain "Вид обязательства" except in table 12, which adds
            ''' "обязанности", and table 18, which names the claim kinds instead.
            ''' </summary>
            Public Const ClaimKind As String = "Вид обязательства"
            ''' <summary>
            ''' ClaimSum is used for more than the claim amount. It also names the paid sum
            ''' ("Сумма") in the payment tables and the pledge security value in table 9. In table
            ''' 15 it names the claim on which interest is charged.
            ''' </summary>
            Public Const ClaimSum As String = "Размер требования в рублях"
            ''' <summary>
            ''' Besides the claim's basis document, tables 3 and 16 give this name to the payment
            ''' document column. Table 15 gives it to the document for entering the claim into the
            ''' register.
            ''' </summary>
            Public Const ClaimReasonDocument As String = "Реквизиты документа, являющегося основанием возникновения требования"
            ''' <summary>
            ''' ClaimReasonDecision comes from the "определени" row in table 2 and from the second
            ''' "Реквизит" row in tables 5, 8, 12 and 18. The first "Реквизит" row in those tables
            ''' is ClaimReasonDocument, so row order decides which header gets which name.
            ''' </summary>
            Public Const ClaimReasonDecision As String = "Реквизиты определения арбитражного суда о включении требования в реестр"
            ''' <summary>
            ''' Only tables 2 and 5 have a column with this name.
            ''' </summary>
            Public Const ClaimRef3 As String = "Ссылка на часть 1 раздела 3 реестра"
            ''' <summary>
            ''' ClaimMark and Changes hold the identical string. A column stored under one is found
            ''' under the other, so the two cannot name different columns.
            ''' </summary>
            Public Const ClaimMark As String = "Отметка о внесении изменений"
            ''' <summary>
            ''' ClaimDatePaid, ClaimExcludeDate and ClaimExcludeReason occur only in the payment
            ''' tables 3, 6, 10, 13, 16 and 19.
            ''' </summary>
            Public Const ClaimDatePaid As String = "Дата погашения"
            ''' <summary>
            ''' ClaimExcludeDate is the third "Дата" row of each payment table. Its header begins
            ''' "Дата внесения записи", just like the entry date header, so a prefix test on those
            ''' words matches both. Only the words that follow, "об исключении", separate them.
            ''' </summary>
            Public Const ClaimExcludeDate As String = "Дата исключения из реестра"
            ''' <summary>
            ''' ClaimExcludeReason is the second "Реквизит" row of each payment table, and the first
            ''' is the payment document. The internal name speaks of grounds, while the header
            ''' speaks of the document that is the basis for exclusion.
            ''' </summary>
            Public Const ClaimExcludeReason As String = "Основания исключения из реестра"
            ''' <summary>
            ''' The four interest fields occur only in table 15. There they sit next to ClaimNum and
            ''' ClaimSum, whose search words repeat.
            ''' </summary>
            Public Const ClaimPercentRate As String = "Ставка начисляемого процента"
            ''' <summary>
            ''' ClaimPercentPeriod uses the search word "Период", which no other header in table 15
            ''' contains.
            ''' </summary>
            Public Const ClaimPercentPeriod As String = "Период начисления процентов"
            ''' <summary>
            ''' PercentClaimNum starts with "Номер" while its header starts with "№", so unlike
            ''' ClaimNum this name is not a copy of the header. The header also contains
            ''' "требовани", which is the search word of the base claim number row placed before it.
            ''' </summary>
            Public Const PercentClaimNum As String = "Номер требования по процентам по реестру"
            ''' <summary>
            ''' PercentClaimSum is the second "Размер" row of table 15. Its header "Размер
            ''' требования кредитора по процентам" also contains "требовани" and "кредитор", the
            ''' search words of the claim number and creditor number rows.
            ''' </summary>
            Public Const PercentClaimSum As String = "Размер требования по процентам"
            ''' <summary>
            ''' The three pledge fields occur only in table 9.
            ''' </summary>
            Public Const PawnDocument As String = "Реквизиты договора залога"
            ''' <summary>
            ''' PawnRef1 and PawnRef2 both use the search word "Ссылка", and each internal name is
            ''' also the exact header text. They refer to register sections 1 and 2, in that row
            ''' order.
            ''' </summary>
            Public Const PawnRef1 As String = "Ссылка на раздел 1 реестра"
            ''' <summary>
            ''' PawnRef2 differs from PawnRef1 only in the section digit, so a match on a shorter
            ''' prefix such as "Ссылка на раздел" cannot tell the two apart.
            ''' </summary>
            Public Const PawnRef2 As String = "Ссылка на раздел 2 реестра"
            ''' <summary>
            ''' Changes is the internal name of the last row of every HandTable, always under the
            ''' search word "Отметка". The header text varies between tables in spacing and closing
            ''' punctuation, while the search word and internal name stay the same. The header
            ''' contains "№" and "основании", which hold the search words "№" and "основани" used by
            ''' other rows.
            ''' </summary>
            Public Const Changes As String = "Отметка о внесении изменений"
        End Class


        ''' <summary>
        ''' "Таблица 1" is also the start of "Таблица 10" through "Таблица 19". Text holding any of
        ''' those keywords also holds this one.
        ''' </summary>
        Public Shared KeywordTable1 As String = "Таблица 1"
        ''' <summary>
        ''' The queue phrase "первой очереди" also occurs in TitleTable2 and TitleTable3, so it
        ''' marks the group of tables 1 to 3 but not a single table. TitleTable1 is not contained in
        ''' TitleTable2, because one says "о кредиторах" and the other says "о требованиях
        ''' кредиторов".
        ''' </summary>
        Public Shared TitleTable1 As String = "Сведения о кредиторах первой очереди"
        ''' <summary>
        ''' One row per register column, in the order of the official headers. Each row is a
        ''' String() of exactly three items: 0 is the search word, 1 is the internal name (a Fields
        ''' value or empty), 2 is the official header. The rows are typed as Array, so reading an
        ''' item gives an Object; cast the row to String() to use it as text. Search words are short
        ''' and not unique to their column. "№" also occurs in the creditor number, passport and
        ''' change mark headers. "кредитор" also occurs in "Ф.И.О. кредитора". "Ф" is a single
        ''' letter.
        ''' </summary>
        Public Shared HandTable1 As Array() = New Array() {
              New String() {"№", "Номер пункта", "№п/п"},
              New String() {"Дата",
                            "Дата внесения записи в реестр",
                            "Дата внесения записи о кредиторе"},
              New String() {"кредитор",
                            "№ кредитора по реестру",
                            "№ кредитора по реестру"},
              New String() {"Ф", "Имя кредитора",
                            "Ф.И.О. кредитора"},
              New String() {"Паспорт",
                            "Паспортные данные",
                            "Паспортные данные (серия, №, дата выдачи, выдавшие органы)"},
              New String() {"Адрес", "Адрес кредитора для почтовых уведомлений", "Адрес для направления почтовых уведомлений, контактные телефоны"},
              New String() {"Банк", "Банковские реквизиты", "Банковские реквизиты (при их наличии)"},
              New String() {"Отметка",
                            "Отметка о внесении изменений",
                            "Отметка о внесении изменений (№п/п измененной записи; реквизиты документа, на основании которого вносятся изменения, дата внесения изменений, подпись арбитражного управляющего)"}
        }

        ''' <summary>
        ''' Unlike "Таблица 1", the keywords "Таблица 2" to "Таблица 9" are not contained in any
        ''' other keyword here, so a plain text search finds each of them without ambiguity. In
        ''' HandTable2 the stem "возникновени" is contained in both the basis document and claim
        ''' date headers. "основани" is contained in both the basis document and change mark headers
        ''' ("на основании которого"). So the first header that holds a search word is not always
        ''' that row's column.
        ''' </summary>
        Public Shared KeywordTable2 As String = "Таблица 2"
        ''' <summary>
        ''' The opening "Сведения о требованиях кредиторов" is shared by the titles of tables 2, 5,
        ''' 8, 12, 15 and 18. Only the words after it, here "первой очереди", identify the table.
        ''' </summary>
        Public Shared TitleTable2 As String = "Сведения о требованиях кредиторов первой очереди"
        ''' <summary>
        ''' "основани", "возникновени" and "определени" are word stems, so each is contained in the
        ''' header word whatever its ending. Tables 5, 8, 12 and 18 use "Реквизит" and "Дата" for
        ''' the same columns instead. "требовани" is contained in most headers of this table, not
        ''' only the claim number header. "Дата" is contained in both the entry date and the claim
        ''' date headers.
        ''' </summary>
        Public Shared HandTable2 As Array() = New Array() {
           New String() {"№", "Номер пункта", "№п/п"},
             New String() {"Дата",
                           "Дата внесения записи в реестр",
                           "Дата внесения записи о требовании в реестр"},
             New String() {"кредитор",
                           "№ кредитора по реестру",
                           "№ кредитора по реестру"},
             New String() {"требовани",
                           "№ требования по реестру",
                           "№ требования  по реестру"},
             New String() {"Вид",
                           "Вид обязательства",
                           "Вид обязательства"},
             New String() {"основани",
                           "Реквизиты документа, являющегося основанием возникновения требования",
                           "Реквизиты документа, являющегося основанием возникновения требования"},
             New String() {"возникновени",
                           "Дата возникновения требования",
                           "Дата возникновения требования"},
             New String() {"Размер",
                           "Размер требования в рублях",
                           "Размер требования в рублях, определенный арбитражным судом"},
             New String() {"определени",
                           "Реквизиты определения арбитражного суда о включении требования в реестр",
                           "Реквизиты определения арбитражного суда о включении требования в реестр"},
             New String() {"Ссылка",
                           "Ссылка на часть 1 раздела 3 реестра",
                           "Ссылка на часть 1 раздела 3 реестра"},
             New String() {"Отметка",
                           "Отметка о внесении изменений",
                           "Отметка о внесении изменений (№ п/п измененной записи; реквизиты документа, на основании которого вносятся изменения, дата внесения изменений , подпись арбитражного управляющего"}
       }

        ''' <summary>
        ''' Table 3 opens the payment group, and tables 6, 10, 13, 16 and 19 use the same
        ''' thirteen-row layout. In HandTable3 the three "Дата" rows sit at indexes 1, 7 and 10. A
        ''' lookup by search word alone that takes the first row found gives DateIn for all three
        ''' date headers.
        ''' </summary>
        Public Shared KeywordTable3 As String = "Таблица 3"
        ''' <summary>
        ''' All six payment titles (3, 6, 10, 13, 16 and 19) begin with "Сведения о погашении
        ''' (частичном погашении) требований кредиторов" and end with "исключении из реестра". Here
        ''' "первой очереди" between those parts identifies the table.
        ''' </summary>
        Public Shared TitleTable3 As String = "Сведения о погашении (частичном погашении) требований кредиторов первой очереди и их исключении из реестра"
        ''' <summary>
        ''' Search words repeat in this table. "Дата" appears three times (entry, payment,
        ''' exclusion) and "Реквизит" twice, so the search word alone does not tell these columns
        ''' apart. Their internal names do. The "Процент", "Размер" and "Ссылка" rows have an empty
        ''' internal name, so those columns have no Fields entry.
        ''' </summary>
        Public Shared HandTable3 As Array() = New Array() {
           New String() {"№", "Номер пункта", "№ п/п"},
             New String() {"Дата",
                           "Дата внесения записи в реестр",
                           "Дата внесения записи о погашении"},
             New String() {"кредитор",
                           "№ кредитора по реестру",
                           "№ кредитора по реестру"},
             New String() {"требовани",
                           "№ требования по реестру",
                           "№ требования  по реестру"},
             New String() {"Реквизит",
                           "Реквизиты документа, являющегося основанием возникновения требования",
                           "Реквизиты документа, на основании которого осуществляется погашение требований данной очереди"},
             New String() {"Сумма",
                           "Размер требования в рублях",
                           "Сумма погашения в рублях"},
             New String() {"Процент",
                           "",
                           "Процентное отношение погашенной суммы к общей сумме требований кредиторов данной очереди"},
             New String() {"Дата",
                           "Дата погашения",
                           "Дата погашения"},
             New String() {"Размер",
                           "",
                           "Размер непогашенного требования (в случае частичного погашения)"},
             New String() {"Ссылка",
                           "",
                           "Ссылка на запись о следующем этапе погашения требования (в случае частичного погашения)"},
             New String() {"Дата",
                           "Дата исключения из реестра",
                           "Дата внесения записи об исключении требования из реестра"},
             New String() {"Реквизит",
                           "Основания исключения из реестра",
                           "Реквизиты документа, являющегося основанием для исключения требования из реестра"},
             New String() {"Отметка",
                           "Отметка о внесении изменений",
                           "Отметка о внесении изменений (№ п/п измененной записи; реквизиты документа, на основании которого вносятся изменения, дата внесения изменений , подпись арбитражного управляющего"}
       }

        ''' <summary>
        ''' Table 4 is the second-queue counterpart of table 1. HandTable4 repeats HandTable1 as a
        ''' separate array built by its own New expression, so editing a row of one leaves the other
        ''' unchanged.
        ''' </summary>
        Public Shared KeywordTable4 As String = "Таблица 4"
        ''' <summary>
        ''' This title differs from TitleTable1 only in the queue word. HandTable4 has the same rows
        ''' as HandTable1, so only the keyword and the title separate tables 1 and 4.
        ''' </summary>
        Public Shared TitleTable4 As String = "Сведения о кредиторах второй очереди"
        ''' <summary>
        ''' Same rows as HandTable1.
        ''' </summary>
        Public Shared HandTable4 As Array() = New Array() {
                    New String() {"№", "Номер пункта", "№п/п"},
              New String() {"Дата",
                            "Дата внесения записи в реестр",
                            "Дата внесения записи о кредиторе"},
              New String() {"кредитор",
                            "№ кредитора по реестру",
                            "№ кредитора по реестру"},
              New String() {"Ф", "Имя кредитора",
                            "Ф.И.О. кредитора"},
              New String() {"Паспорт",
                            "Паспортные данные",
                            "Паспортные данные (серия, №, дата выдачи, выдавшие органы)"},
              New String() {"Адрес", "Адрес кредитора для почтовых уведомлений", "Адрес для направления почтовых уведомлений, контактные телефоны"},
              New String() {"Банк", "Банковские реквизиты", "Банковские реквизиты (при их наличии)"},
              New String() {"Отметка",
                            "Отметка о внесении изменений",
                           "Отметка о внесении изменений (№п/п измененной записи; реквизиты документа, на основании которого вносятся изменения, дата внесения изменений, подпись арбитражного управляющего)"}
       }

        ''' <summary>
        ''' In HandTable5 the two "Реквизит" rows are at indexes 5 and 8 and the two "Дата" rows at
        ''' indexes 1 and 6. Within each pair, only the position and the internal name separate the
        ''' columns.
        ''' </summary>
        Public Shared KeywordTable5 As String = "Таблица 5"
        ''' <summary>
        ''' The phrase "второй очереди" appears in the titles of tables 4, 5 and 6, just as "первой
        ''' очереди" marks tables 1 to 3.
        ''' </summary>
        Public Shared TitleTable5 As String = "Сведения о требованиях кредиторов второй очереди"

        ''' <summary>
        ''' Same internal names as HandTable2. Here the search words "Реквизит" and "Дата" each
        ''' appear twice. The court decision header adds the administrator's submission as an
        ''' alternative basis.
        ''' </summary>
        Public Shared HandTable5 As Array() = New Array() {
           New String() {"№", "Номер пункта", "№ п/п"},
             New String() {"Дата",
                           "Дата внесения записи в реестр",
                           "Дата внесения записи о требовании в реестр"},
             New String() {"кредитор",
                           "№ кредитора по реестру",
                           "№ кредитора по реестру"},
             New String() {"требовани",
                           "№ требования по реестру",
                           "№ требования  по реестру"},
             New String() {"Вид",
                           "Вид обязательства",
                           "Вид обязательства"},
             New String() {"Реквизит",
                           "Реквизиты документа, являющегося основанием возникновения требования",
                           "Реквизиты документа, являющегося основанием возникновения требования"},
             New String() {"Дата",
                           "Дата возникновения требования",
                           "Дата возникновения требования"},
             New String() {"Размер",
                           "Размер требования в рублях",
                           "Размер требования в рублях, определенный арбитражным судом"},
             New String() {"Реквизит",
                           "Реквизиты определения арбитражного суда о включении требования в реестр",
                           "Реквизиты определения арбитражного суда о включении требования в реестр либо представления арбитражного управляющего"},
             New String() {"Ссылка",
                           "Ссылка на часть 1 раздела 3 реестра",
                           "Ссылка на часть 1 раздела 3 реестра"},
             New String() {"Отметка",
                           "Отметка о внесении изменений",
                           "Отметка о внесении изменений (№ п/п измененной записи; реквизиты документа, на основании которого вносятся изменения, дата внесения изменений , подпись арбитражного управляющего)"}
       }

        ''' <summary>
        ''' In HandTable6 the payment document row has an empty internal name, and tables 10, 13 and
        ''' 19 do the same. So the "Реквизит" search word maps to a named column only at the
        ''' exclusion reason row.
        ''' </summary>
        Public Shared KeywordTable6 As String = "Таблица 6"
        ''' <summary>
        ''' Differs from TitleTable3 only in the queue word, "второй" instead of "первой".
        ''' </summary>
        Public Shared TitleTable6 As String = "Сведения о погашении (частичном погашении) требований кредиторов второй очереди и их исключении из реестра"

        ''' <summary>
        ''' Same rows as HandTable3, except that the payment document row has an empty internal
        ''' name.
        ''' </summary>
        Public Shared HandTable6 As Array() = New Array() {
           New String() {"№", "Номер пункта", "№ п/п"},
             New String() {"Дата",
                           "Дата внесения записи в реестр",
                           "Дата внесения записи о погашении"},
             New String() {"кредитор",
                           "№ кредитора по реестру",
                           "№ кредитора по реестру"},
             New String() {"требовани",
                           "№ требования по реестру",
                           "№ требования  по реестру"},
             New String() {"Реквизит",
                           "",
                           "Реквизиты документа, на основании которого осуществляется погашение требований данной очереди"},
             New String() {"Сумма",
                           "Размер требования в рублях",
                           "Сумма погашения в рублях"},
             New String() {"Процент",
                           "",
                           "Процентное отношение погашенной суммы к общей сумме требований кредиторов данной очереди"},
             New String() {"Дата",
                           "Дата погашения",
                           "Дата погашения"},
             New String() {"Размер",
                           "",
                           "Размер непогашенного требования (в случае частичного погашения)"},
             New String() {"Ссылка",
                           "",
                           "Ссылка на запись о следующем этапе погашения требования (в случае частичного погашения)"},
             New String() {"Дата",
                           "Дата исключения из реестра",
                           "Дата внесения записи об исключении требования из реестра"},
             New String() {"Реквизит",
                           "Основания исключения из реестра",
                           "Реквизиты документа, являющегося основанием для исключения требования из реестра"},
             New String() {"Отметка",
                           "Отметка о внесении изменений",
                           "Отметка о внесении изменений (№ п/п измененной записи; реквизиты документа, на основании которого вносятся изменения, дата внесения изменений , подпись арбитражного управляющего"}
       }

        ''' <summary>
        ''' Tables 7, 11 and 17 share this ten-row layout, and each holds it in its own array.
        ''' Compared with tables 1 and 4, their name, passport and address headers are longer and
        ''' speak of natural persons and legal entities.
        ''' </summary>
        Public Shared KeywordTable7 As String = "Таблица 7"
        ''' <summary>
        ''' The phrase "обеспеченным залогом имущества должника" also occurs in TitleTable8 and
        ''' TitleTable10. TitleTable9 speaks of "залоговых обязательствах" instead and does not
        ''' contain it.
        ''' </summary>
        Public Shared TitleTable7 As String = "Сведения о кредиторах по обязательствам, обеспеченным залогом имущества должника"

        ''' <summary>
        ''' Adds the legal-entity location ("Место") and director ("руководител") columns to the
        ''' creditor layout. "Ф" also starts the director header "Ф.И.О. руководителя". "кредитор"
        ''' occurs in the name, passport, location and director headers as well as the creditor
        ''' number header.
        ''' </summary>
        Public Shared HandTable7 As Array() = New Array() {
           New String() {"№", "Номер пункта", "№ п/п"},
             New String() {"Дата",
                           "Дата внесения записи в реестр",
                           "Дата внесения записи о кредиторе в реестр"},
             New String() {"кредитор",
                           "№ кредитора по реестру",
                           "№ кредитора по реестру"},
             New String() {"Ф", "Имя кредитора", "Ф.И.О. кредитора - физического лица, полное наименование кредитора - юридического лица"},
             New String() {"Паспорт",
                           "Паспортные данные",
                           "Паспортные данные кредитора - физического лица(серия, №, дата выдачи, выдавшие органы)"},
             New String() {"Место",
                           "Местонахождение юрид. лица",
                           "Место нахождения (адрес) (для кредитора - юридического лица)"},
             New String() {"Адрес",
                           "Адрес кредитора для почтовых уведомлений",
                           "Адрес для почтовых уведомлений, контактные телефоны"},
             New String() {"руководител",
                           "Руководитель",
                           "Ф.И.О. руководителя (уполномоченного представителя) кредитора - юридического лица"},
             New String() {"Банк", "Банковские реквизиты", "Банковские реквизиты (при их наличии)"},
             New String() {"Отметка",
                           "Отметка о внесении изменений",
                           "Отметка о внесении изменений (№ п/п измененной записи; реквизиты документа, на основании которого вносятся изменения, дата внесения изменений , подпись арбитражного управляющего)"}
       }

        ''' <summary>
        ''' HandTable8 has "Реквизит" rows at indexes 5 and 8 and "Дата" rows at indexes 1 and 6.
        ''' Tables 12 and 18 keep the same positions, so code that walks one of these tables by
        ''' index can walk the other two the same way.
        ''' </summary>
        Public Shared KeywordTable8 As String = "Таблица 8"
        ''' <summary>
        ''' TitleTable8 shares its opening with TitleTable2 and its ending with TitleTable7, so
        ''' neither part alone picks out table 8.
        ''' </summary>
        Public Shared TitleTable8 As String = "Сведения о требованиях кредиторов по обязательствам, обеспеченным залогом имущества должника"

        ''' <summary>
        ''' Like HandTable5 but without the "Ссылка" column, ten rows instead of eleven.
        ''' </summary>
        Public Shared HandTable8 As Array() = New Array() {
           New String() {"№", "Номер пункта", "№ п/п"},
             New String() {"Дата",
                           "Дата внесения записи в реестр",
                           "Дата внесения записи о требовании в реестр"},
             New String() {"кредитор",
                           "№ кредитора по реестру",
                           "№ кредитора по реестру"},
             New String() {"требовани",
                           "№ требования по реестру",
                           "№ требования  по реестру"},
             New String() {"Вид",
                           "Вид обязательства",
                           "Вид обязательства"},
             New String() {"Реквизит",
                           "Реквизиты документа, являющегося основанием возникновения требования",
                           "Реквизиты документа, являющегося основанием возникновения требования"},
             New String() {"Дата",
                           "Дата возникновения требования",
                           "Дата возникновения требования"},
             New String() {"Размер",
                           "Размер требования в рублях",
                           "Размер требования в рублях, определенный арбитражным судом"},
             New String() {"Реквизит",
                           "Реквизиты определения арбитражного суда о включении требования в реестр",
                           "Реквизиты определения арбитражного суда о включении требования в реестр"},
             New String() {"Отметка",
                           "Отметка о внесении изменений",
                           "Отметка о внесении изменений (№ п/п измененной записи; реквизиты документа, на основании которого вносятся изменения, дата внесения изменений , подпись арбитражного управляющего)"}
       }

        ''' <summary>
        ''' Table 9 is the only table with PawnDocument, PawnRef1 and PawnRef2. Its "Процент" header
        ''' contains "требования" and "кредитора", so the claim number and creditor number search
        ''' words would also match that column.
        ''' </summary>
        Public Shared KeywordTable9 As String = "Таблица 9"
        ''' <summary>
        ''' TitleTable9 contains "требования кредиторов" but not the opening "Сведения о требованиях
        ''' кредиторов" shared by the claim titles. A test on that opening therefore leaves table 9
        ''' out.
        ''' </summary>
        Public Shared TitleTable9 As String = "Сведения о залоговых обязательствах, обеспечивающих требования кредиторов"

        ''' <summary>
        ''' The two "Ссылка" rows are told apart only by their internal names, PawnRef1 and
        ''' PawnRef2. "Размер" here is the pledge value, stored under ClaimSum. "Процент" has no
        ''' internal name.
        ''' </summary>
        Public Shared HandTable9 As Array() = New Array() {
           New String() {"№", "Номер пункта", "№ п/п"},
             New String() {"Дата",
                           "Дата внесения записи в реестр",
                           "Дата внесения записи о залоговом обязательстве в реестр"},
             New String() {"кредитор",
                           "№ кредитора по реестру",
                           "№ кредитора по реестру"},
             New String() {"требовани",
                           "№ требования по реестру",
                           "№ требования  по реестру"},
             New String() {"Реквизит",
                           "Реквизиты договора залога",
                           "Реквизиты договора залога (№, дата заключения договора)"},
             New String() {"Размер",
                           "Размер требования в рублях",
                           "Размер залогового обеспечения (стоимость предмета залога) в рублях"},
             New String() {"Процент",
                           "",
                           "Процентное отношение размера залогового обеспечения к размеру требования кредитора, обеспеченного залогом"},
             New String() {"Ссылка",
                           "Ссылка на раздел 1 реестра",
                           "Ссылка на раздел 1 реестра"},
             New String() {"Ссылка",
                           "Ссылка на раздел 2 реестра",
                           "Ссылка на раздел 2 реестра"},
             New String() {"Отметка",
                           "Отметка о внесении изменений",
                           "Отметка о внесении изменений (№ п/п измененной записи; реквизиты документа, на основании которого вносятся изменения, дата внесения изменений , подпись арбитражного управляющего)"}
       }

        ''' <summary>
        ''' Text holding "Таблица 10" also holds KeywordTable1, so a contains test for "Таблица 1"
        ''' is true for it. Testing the two-digit keywords before "Таблица 1" gives each text a
        ''' single table.
        ''' </summary>
        Public Shared KeywordTable10 As String = "Таблица 10"
        ''' <summary>
        ''' TitleTable10 shares the payment opening with TitleTable3 and the pledge phrase with
        ''' TitleTable7 and TitleTable8. A title match needs both parts to land on table 10.
        ''' </summary>
        Public Shared TitleTable10 As String = "Сведения о погашении (частичном погашении) требований кредиторов по обязательствам, обеспеченным залогом имущества должника, и их исключении из реестра"

        ''' <summary>
        ''' Same rows as HandTable6.
        ''' </summary>
        Public Shared HandTable10 As Array() = New Array() {
           New String() {"№", "Номер пункта", "№ п/п"},
             New String() {"Дата",
                           "Дата внесения записи в реестр",
                           "Дата внесения записи о погашении"},
             New String() {"кредитор",
                           "№ кредитора по реестру",
                           "№ кредитора по реестру"},
             New String() {"требовани",
                           "№ требования по реестру",
                           "№ требования  по реестру"},
             New String() {"Реквизит",
                           "",
                           "Реквизиты документа, на основании которого осуществляется погашение требований данной очереди"},
             New String() {"Сумма",
                           "Размер требования в рублях",
                           "Сумма погашения в рублях"},
             New String() {"Процент",
                           "",
                           "Процентное отношение погашенной суммы к общей сумме требований кредиторов данной очереди"},
             New String() {"Дата",
                           "Дата погашения",
                           "Дата погашения"},
             New String() {"Размер",
                           "",
                           "Размер непогашенного требования (в случае частичного погашения)"},
             New String() {"Ссылка",
                           "",
                           "Ссылка на запись о следующем этапе погашения требования (в случае частичного погашения)"},
             New String() {"Дата",
                           "Дата исключения из реестра",
                           "Дата внесения записи об исключении требования из реестра"},
             New String() {"Реквизит",
                           "Основания исключения из реестра",
                           "Реквизиты документа, являющегося основанием для исключения требования из реестра"},
             New String() {"Отметка",
                           "Отметка о внесении изменений",
                           "Отметка о внесении изменений (№ п/п измененной записи; реквизиты документа, на основании которого вносятся изменения, дата внесения изменений , подпись арбитражного управляющего"}
       }

        ''' <summary>
        ''' Titles 11 and 12 name part 2 of section 3 of the register. TitleTable13, which follows
        ''' them, names no part and can be told apart only by its own short wording.
        ''' </summary>
        Public Shared KeywordTable11 As String = "Таблица 11"
        ''' <summary>
        ''' TitleTable11 and TitleTable12 both refer to part 2 of section 3. They differ in "о
        ''' кредиторах по требованиям" versus "о требованиях кредиторов".
        ''' </summary>
        Public Shared TitleTable11 As String = "Сведения о кредиторах по требованиям, учитываемым в части 2 раздела 3 реестра"

        ''' <summary>
        ''' Same rows as HandTable7.
        ''' </summary>
        Public Shared HandTable11 As Array() = New Array() {
           New String() {"№", "Номер пункта", "№ п/п"},
             New String() {"Дата",
                           "Дата внесения записи в реестр",
                           "Дата внесения записи о кредиторе в реестр"},
             New String() {"кредитор",
                           "№ кредитора по реестру",
                           "№ кредитора по реестру"},
             New String() {"Ф", "Имя кредитора", "Ф.И.О. кредитора - физического лица, полное наименование кредитора - юридического лица"},
             New String() {"Паспорт",
                           "Паспортные данные",
                           "Паспортные данные кредитора - физического лица(серия, №, дата выдачи, выдавшие органы)"},
             New String() {"Место",
                           "Местонахождение юрид. лица",
                           "Место нахождения (адрес) (для кредитора - юридического лица)"},
             New String() {"Адрес",
                           "Адрес кредитора для почтовых уведомлений",
                           "Адрес для почтовых уведомлений, контактные телефоны"},
             New String() {"руководител",
                           "Руководитель",
                           "Ф.И.О. руководителя (уполномоченного представителя) кредитора - юридического лица"},
             New String() {"Банк", "Банковские реквизиты", "Банковские реквизиты (при их наличии)"},
             New String() {"Отметка",
                           "Отметка о внесении изменений",
                           "Отметка о внесении изменений (№ п/п измененной записи; реквизиты документа, на основании которого вносятся изменения, дата внесения изменений , подпись арбитражного управляющего)"}
       }

        ''' <summary>
        ''' The claim number header here is the same text as Fields.ClaimNum, so an exact comparison
        ''' of that header with the constant succeeds in this table.
        ''' </summary>
        Public Shared KeywordTable12 As String = "Таблица 12"
        ''' <summary>
        ''' TitleTable11 says "учитываемым" and this title says "учитываемых", so the text the two
        ''' share ends at "учитываем" and resumes with "в части 2 раздела 3 реестра".
        ''' </summary>
        Public Shared TitleTable12 As String = "Сведения о требованиях кредиторов, учитываемых в части 2 раздела 3 реестра"

        ''' <summary>
        ''' Same internal names and search words as HandTable8. Only the header texts of the claim
        ''' number and obligation kind columns differ.
        ''' </summary>
        Public Shared HandTable12 As Array() = New Array() {
           New String() {"№", "Номер пункта", "№ п/п"},
             New String() {"Дата",
                           "Дата внесения записи в реестр",
                           "Дата внесения записи о требовании в реестр"},
             New String() {"кредитор",
                           "№ кредитора по реестру",
                           "№ кредитора по реестру"},
             New String() {"требовани",
                           "№ требования по реестру",
                           "№ требования по реестру"},
             New String() {"Вид",
                           "Вид обязательства",
                           "Вид обязательства, обязанности"},
             New String() {"Реквизит",
                           "Реквизиты документа, являющегося основанием возникновения требования",
                           "Реквизиты документа, являющегося основанием возникновения требования"},
             New String() {"Дата",
                           "Дата возникновения требования",
                           "Дата возникновения требования"},
             New String() {"Размер",
                           "Размер требования в рублях",
                           "Размер требования в рублях, определенный арбитражным судом"},
             New String() {"Реквизит",
                           "Реквизиты определения арбитражного суда о включении требования в реестр",
                           "Реквизиты определения арбитражного суда о включении требования в реестр"},
             New String() {"Отметка",
                           "Отметка о внесении изменений",
                           "Отметка о внесении изменений (№ п/п измененной записи; реквизиты документа, на основании которого вносятся изменения, дата внесения изменений , подпись арбитражного управляющего)"}
       }

        ''' <summary>
        ''' In HandTable13 the payment document row has an empty internal name, as in tables 6, 10
        ''' and 19. Tables 3 and 16 name that row ClaimReasonDocument instead.
        ''' </summary>
        Public Shared KeywordTable13 As String = "Таблица 13"
        ''' <summary>
        ''' This is the shortest payment title and has no queue or claim-kind words. The other five
        ''' payment titles insert such words after "требований кредиторов".
        ''' </summary>
        Public Shared TitleTable13 As String = "Сведения о погашении (частичном погашении) требований кредиторов и их исключении из реестра"

        ''' <summary>
        ''' Same search words and internal names as HandTable6. Only the spacing and punctuation of
        ''' some header texts differ.
        ''' </summary>
        Public Shared HandTable13 As Array() = New Array() {
           New String() {"№", "Номер пункта", "№ п/п"},
             New String() {"Дата",
                           "Дата внесения записи в реестр",
                           "Дата внесения записи о погашении"},
             New String() {"кредитор",
                           "№ кредитора по реестру",
                           "№ кредитора по реестру"},
             New String() {"требовани",
                           "№ требования по реестру",
                           "№ требования по реестру"},
             New String() {"Реквизит",
                           "",
                           "Реквизиты документа, на основании которого осуществляется погашение требований данной очереди"},
             New String() {"Сумма",
                           "Размер требования в рублях",
                           "Сумма погашения в рублях"},
             New String() {"Процент",
                           "",
                           "Процентное отношение погашенной суммы к общей сумме требований кредиторов данной очереди"},
             New String() {"Дата",
                           "Дата погашения",
                           "Дата погашения"},
             New String() {"Размер",
                           "",
                           "Размер непогашенного требования (в случае частичного погашения)"},
             New String() {"Ссылка",
                           "",
                           "Ссылка на запись о следующем этапе погашения требования (в случае частичного погашения)"},
             New String() {"Дата",
                           "Дата исключения из реестра",
                           "Дата внесения записи об исключении требования из реестра"},
             New String() {"Реквизит",
                           "Основания исключения из реестра",
                           "Реквизиты документа, являющегося основанием для исключения требования из реестра"},
             New String() {"Отметка",
                           "Отметка о внесении изменений",
                           "Отметка о внесении изменений (№ п/п измененной записи; реквизиты документа, на основании которого вносятся изменения, дата внесения изменений , подпись арбитражного управляющего)"}
       }

        ''' <summary>
        ''' HandTable15's eleven rows run №, Дата, кредитор, требовани, Размер, Ставка, Период,
        ''' требовани, Размер, Реквизит, Отметка. Indexes 3 and 7 share "требовани" and indexes 4
        ''' and 8 share "Размер", so in each pair the earlier row is the base claim.
        ''' </summary>
        Public Shared KeywordTable15 As String = "Таблица 15"
        ''' <summary>
        ''' TitleTable15 and TitleTable16 both contain "по процентам, начисленным на сумму
        ''' требований кредиторов в ходе процедур". TitleTable15 begins like the claim titles and
        ''' TitleTable16 like the payment titles.
        ''' </summary>
        Public Shared TitleTable15 As String = "Сведения о требованиях кредиторов по процентам, начисленным на сумму требований кредиторов в ходе процедур банкротств"

        ''' <summary>
        ''' "требовани" and "Размер" each appear twice. The first pair maps to ClaimNum and ClaimSum
        ''' for the base claim, and the second pair maps to PercentClaimNum and PercentClaimSum for
        ''' the interest claim. The creditor and claim number headers say the numbers carry a
        ''' reference to the register section, part and table.
        ''' </summary>
        Public Shared HandTable15 As Array() = New Array() {
          New String() {"№", "Номер пункта", "№ п/п"},
           New String() {"Дата",
                         "Дата внесения записи в реестр",
                         "Дата внесения записи о требовании в реестр"},
           New String() {"кредитор",
                         "№ кредитора по реестру",
                         "№ кредитора по реестру (со ссылкой на № раздела реестра, № части раздела реестра, № таблицы)"},
           New String() {"требовани",
                         "№ требования по реестру",
                         "№ требования по реестру, на сумму которого начисляются проценты (со ссылкой на № раздела реестра, № части раздела реестра, № таблицы)"},
           New String() {"Размер",
                         "Размер требования в рублях",
                         "Размер требования кредитора, на которое начисляются проценты"},
           New String() {"Ставка",
                         "Ставка начисляемого процента",
                         "Ставка начисляемого процента"},
           New String() {"Период",
                         "Период начисления процентов",
                         "Период начисления процентов"},
           New String() {"требовани",
                         "Номер требования по процентам по реестру",
                         "№ требования по процентам по реестру"},
           New String() {"Размер",
                         "Размер требования по процентам",
                         "Размер требования кредитора по процентам"},
           New String() {"Реквизит",
                         "Реквизиты документа, являющегося основанием возникновения требования",
                         "Реквизиты документа, являющегося основанием для внесения требования в реестр"},
           New String() {"Отметка",
                         "Отметка о внесении изменений",
                         "Отметка о внесении изменений (№ п/п измененной записи; реквизиты документа, на основании которого вносятся изменения, дата внесения изменений , подпись арбитражного управляющего)"}}

        ''' <summary>
        ''' HandTable16's creditor number header carries a section and part reference, as in table
        ''' 15, but without the table number that table 15 adds.
        ''' </summary>
        Public Shared KeywordTable16 As String = "Таблица 16"
        ''' <summary>
        ''' This is one of the six payment titles. The words "по процентам" between the shared
        ''' opening and "в ходе процедур" identify it.
        ''' </summary>
        Public Shared TitleTable16 As String = "Сведения о погашении (частичном погашении) требований кредиторов по процентам, начисленным на сумму требований кредиторов в ходе процедур банкротства, и их исключении из реестра"

        ''' <summary>
        ''' Same search words and internal names as HandTable3. The creditor number header adds the
        ''' reference to the register section and part.
        ''' </summary>
        Public Shared HandTable16 As Array() = New Array() {
           New String() {"№", "Номер пункта", "№ п/п"},
             New String() {"Дата",
                           "Дата внесения записи в реестр",
                           "Дата внесения записи о погашении"},
             New String() {"кредитор",
                           "№ кредитора по реестру",
                           "№ кредитора по реестру (со ссылкой на № Раздела реестра, № части Раздела реестра)"},
             New String() {"требовани",
                           "№ требования по реестру",
                           "№ требования  по реестру"},
             New String() {"Реквизит",
                           "Реквизиты документа, являющегося основанием возникновения требования",
                           "Реквизиты документа, на основании которого осуществляется погашение требований данной очереди"},
             New String() {"Сумма",
                           "Размер требования в рублях",
                           "Сумма погашения в рублях"},
             New String() {"Процент",
                           "",
                           "Процентное отношение погашенной суммы к общей сумме требований кредиторов данной очереди"},
             New String() {"Дата",
                           "Дата погашения",
                           "Дата погашения"},
             New String() {"Размер",
                           "",
                           "Размер непогашенного требования (в случае частичного погашения)"},
             New String() {"Ссылка",
                           "",
                           "Ссылка на запись о следующем этапе погашения требования (в случае частичного погашения)"},
             New String() {"Дата",
                           "Дата исключения из реестра",
                           "Дата внесения записи об исключении требования из реестра"},
             New String() {"Реквизит",
                           "Основания исключения из реестра",
                           "Реквизиты документа, являющегося основанием для исключения требования из реестра"},
             New String() {"Отметка",
                           "Отметка о внесении изменений",
                           "Отметка о внесении изменений (№ п/п измененной записи; реквизиты документа, на основании которого вносятся изменения, дата внесения изменений , подпись арбитражного управляющего)"}}

        ''' <summary>
        ''' Tables 17 to 19 cover losses, penalties and other financial sanctions. HandTable17 is a
        ''' separate array holding the same rows as table 7.
        ''' </summary>
        Public Shared KeywordTable17 As String = "Таблица 17"
        ''' <summary>
        ''' The long phrase from "кредиторов по возмещению убытков" to "обязательных платежей"
        ''' occurs in the titles of tables 17, 18 and 19. The openings "о кредиторах по
        ''' требованиям", "о требованиях" and "о погашении" set them apart.
        ''' </summary>
        Public Shared TitleTable17 As String = "Сведения о кредиторах по требованиям кредиторов по возмещению убытков в форме упущенной выгоды, взысканию неустоек (штрафов, пеней) и применению иных финансовых санкций, в том числе за неисполнение или ненадлежащее исполнение обязанности по уплате обязательных платежей"

        ''' <summary>
        ''' Same rows as HandTable7.
        ''' </summary>
        Public Shared HandTable17 As Array() = New Array() {
           New String() {"№", "Номер пункта", "№ п/п"},
             New String() {"Дата",
                           "Дата внесения записи в реестр",
                           "Дата внесения записи о кредиторе в реестр"},
             New String() {"кредитор",
                           "№ кредитора по реестру",
                           "№ кредитора по реестру"},
             New String() {"Ф", "Имя кредитора", "Ф.И.О. кредитора - физического лица, полное наименование кредитора - юридического лица"},
             New String() {"Паспорт",
                           "Паспортные данные",
                           "Паспортные данные кредитора - физического лица(серия, №, дата выдачи, выдавшие органы)"},
             New String() {"Место",
                           "Местонахождение юрид. лица",
                           "Место нахождения (адрес) (для кредитора - юридического лица)"},
             New String() {"Адрес",
                           "Адрес кредитора для почтовых уведомлений",
                           "Адрес для почтовых уведомлений, контактные телефоны"},
             New String() {"руководител",
                           "Руководитель",
                           "Ф.И.О. руководителя (уполномоченного представителя) кредитора - юридического лица"},
             New String() {"Банк", "Банковские реквизиты", "Банковские реквизиты (при их наличии)"},
             New String() {"Отметка",
                           "Отметка о внесении изменений",
                           "Отметка о внесении изменений (№ п/п измененной записи; реквизиты документа, на основании которого вносятся изменения, дата внесения изменений , подпись арбитражного управляющего)"}
       }


        ''' <summary>
        ''' In HandTable18 the obligation kind header does not start with "Вид обязательства", yet
        ''' the row keeps the search word "Вид" and the internal name ClaimKind. That header also
        ''' contains "требования", the claim number search word.
        ''' </summary>
        Public Shared KeywordTable18 As String = "Таблица 18"
        ''' <summary>
        ''' TitleTable18 begins with "Сведения о требованиях кредиторов", like titles 2, 5, 8, 12
        ''' and 15, so that opening alone does not separate it from them.
        ''' </summary>
        Public Shared TitleTable18 As String = "Сведения о требованиях кредиторов по возмещению убытков в форме упущенной выгоды, взысканию неустоек (штрафов, пеней) и применению иных финансовых санкций, в том числе за неисполнение или ненадлежащее исполнение обязанности по уплате обязательных платежей"

        ''' <summary>
        ''' Same internal names and search words as HandTable8. The obligation kind header lists the
        ''' kinds for this table: losses, penalties and other financial sanctions.
        ''' </summary>
        Public Shared HandTable18 As Array() = New Array() {
           New String() {"№", "Номер пункта", "№ п/п"},
             New String() {"Дата",
                           "Дата внесения записи в реестр",
                           "Дата внесения записи о требовании в реестр"},
             New String() {"кредитор",
                           "№ кредитора по реестру",
                           "№ кредитора по реестру"},
             New String() {"требовани",
                           "№ требования по реестру",
                           "№ требования  по реестру"},
             New String() {"Вид",
                           "Вид обязательства",
                           "Вид  требования (убытки, неустойка (штраф, пени), иные финансовые санкции)"},
             New String() {"Реквизит",
                           "Реквизиты документа, являющегося основанием возникновения требования",
                           "Реквизиты документа, являющегося основанием возникновения требования"},
             New String() {"Дата",
                           "Дата возникновения требования",
                           "Дата возникновения требования"},
             New String() {"Размер",
                           "Размер требования в рублях",
                           "Размер требования в рублях, определенный арбитражным судом"},
             New String() {"Реквизит",
                           "Реквизиты определения арбитражного суда о включении требования в реестр",
                           "Реквизиты определения арбитражного суда о включении требования в реестр"},
             New String() {"Отметка",
                           "Отметка о внесении изменений",
                           "Отметка о внесении изменений (№ п/п измененной записи; реквизиты документа, на основании которого вносятся изменения, дата внесения изменений , подпись арбитражного управляющего)"}
       }

        ''' <summary>
        ''' Table 19 is the last payment table. As in HandTable6, HandTable10 and HandTable13, its
        ''' payment document row has an empty internal name, so only the exclusion reason row is a
        ''' named "Реквизит" column.
        ''' </summary>
        Public Shared KeywordTable19 As String = "Таблица 19"
        ''' <summary>
        ''' This is the longest title here. After "Сведения о погашении (частичном погашении)
        ''' требований" it contains the whole claim-kind phrase of TitleTable18, then ends with the
        ''' shared "и их исключении из реестра".
        ''' </summary>
        Public Shared TitleTable19 As String = "Сведения о погашении (частичном погашении) требований кредиторов по возмещению убытков в форме упущенной выгоды, взысканию неустоек (штрафов, пеней) и применению иных финансовых санкций, в том числе за неисполнение или ненадлежащее исполнение обязанности по уплате обязательных платежей, и их исключении из реестра"

        ''' <summary>
        ''' Same rows as HandTable6.
        ''' </summary>
        Public Shared HandTable19 As Array() = New Array() {
           New String() {"№", "Номер пункта", "№ п/п"},
             New String() {"Дата",
                           "Дата внесения записи в реестр",
                           "Дата внесения записи о погашении"},
             New String() {"кредитор",
                           "№ кредитора по реестру",
                           "№ кредитора по реестру"},
             New String() {"требовани",
                           "№ требования по реестру",
                           "№ требования  по реестру"},
             New String() {"Реквизит",
                           "",
                           "Реквизиты документа, на основании которого осуществляется погашение требований данной очереди"},
             New String() {"Сумма",
                           "Размер требования в рублях",
                           "Сумма погашения в рублях"},
             New String() {"Процент",
                           "",
                           "Процентное отношение погашенной суммы к общей сумме требований кредиторов данной очереди"},
             New String() {"Дата",
                           "Дата погашения",
                           "Дата погашения"},
             New String() {"Размер",
                           "",
                           "Размер непогашенного требования (в случае частичного погашения)"},
             New String() {"Ссылка",
                           "",
                           "Ссылка на запись о следующем этапе погашения требования (в случае частичного погашения)"},
             New String() {"Дата",
                           "Дата исключения из реестра",
                           "Дата внесения записи об исключении требования из реестра"},
             New String() {"Реквизит",
                           "Основания исключения из реестра",
                           "Реквизиты документа, являющегося основанием для исключения требования из реестра"},
             New String() {"Отметка",
                           "Отметка о внесении изменений",
                           "Отметка о внесении изменений (№ п/п измененной записи; реквизиты документа, на основании которого вносятся изменения, дата внесения изменений , подпись арбитражного управляющего"}
       }

    End Class

End Namespace
