' Maps integer request-type keys to Russian display labels for outgoing request letters and for
' the replies to them, and normalizes a request-type number before such a lookup. RequestLabels
' holds one entry for each key from 0 to 34, and ResponseLabels holds the reply labels under the
' same numbering. NormalizeRequestType checks the number against RequestTypeEnum from the data
' layer and folds one member onto key 0, the entry both arrays place first. Apart from the two
' arrays, the class holds no state, so its members can be used in any order.
Namespace App.Mail

    ''' <summary>
    ''' Every member is Shared, so callers read the arrays and call NormalizeRequestType through the
    ''' class name, and an instance would carry nothing. Both arrays are public fields filled once
    ''' when the type initializes. A caller that reassigns a field or edits an element changes the
    ''' labels that every other caller sees.
    ''' </summary>
    Public Class LetterCatalog

        ''' <summary>
        ''' Список для хранения значений запросов (использутеся в статусах заявок).
        ''' </summary>
        Public Shared RequestLabels() As KeyValuePair(Of Integer, String) =
            New KeyValuePair(Of Integer, String)() {
            New KeyValuePair(Of Integer, String)(0, "Другое"),
            New KeyValuePair(Of Integer, String)(34, "Возражения на требование кредитора"),
            New KeyValuePair(Of Integer, String)(1, "Запрос в ФНС"),
            New KeyValuePair(Of Integer, String)(2, "Запрос в ГИБДД"),
            New KeyValuePair(Of Integer, String)(3, "Запрос в банк"),
            New KeyValuePair(Of Integer, String)(4, "Запрос в Росреестр"),
            New KeyValuePair(Of Integer, String)(5, "Запрос в ФСС"),
            New KeyValuePair(Of Integer, String)(6, "Запрос в ПФ"),
            New KeyValuePair(Of Integer, String)(33, "Запрос в СФР"),
            New KeyValuePair(Of Integer, String)(7, "Запрос в ССП"),
            New KeyValuePair(Of Integer, String)(8, "Запрос в ГИМС"),
            New KeyValuePair(Of Integer, String)(9, "Запрос в Гостехнадзор"),
            New KeyValuePair(Of Integer, String)(10, "Запрос в Росимущество"),
            New KeyValuePair(Of Integer, String)(11, "Запрос руководителю"),
            New KeyValuePair(Of Integer, String)(12, "Уведомление в Росреестр"),
            New KeyValuePair(Of Integer, String)(13, "Запрос должнику"),
            New KeyValuePair(Of Integer, String)(14, "Запрос в ЕГРН"),
            New KeyValuePair(Of Integer, String)(15, "Запрос в ЗАГС"),
            New KeyValuePair(Of Integer, String)(16, "Запрос в БТИ"),
            New KeyValuePair(Of Integer, String)(17, "Запрос в Роспатент"),
            New KeyValuePair(Of Integer, String)(18, "Запрос в ломбард"),
            New KeyValuePair(Of Integer, String)(19, "Запрос в Службу занятости"),
            New KeyValuePair(Of Integer, String)(20, "Запрос в Администрацию"),
            New KeyValuePair(Of Integer, String)(21, "Запрос работодателю"),
            New KeyValuePair(Of Integer, String)(22, "Запрос в Ростехнадзор"),
            New KeyValuePair(Of Integer, String)(23, "Запрос в Росавиацию"),
            New KeyValuePair(Of Integer, String)(24, "Запрос в БКИ"),
            New KeyValuePair(Of Integer, String)(25, "Запрос в РСА"),
            New KeyValuePair(Of Integer, String)(26, "Запрос в Росгвардию"),
            New KeyValuePair(Of Integer, String)(27, "Запрос в УВМ"),
            New KeyValuePair(Of Integer, String)(28, "Запрос в ЕГРЮЛ"),
            New KeyValuePair(Of Integer, String)(29, "Запрос депозитарию"),
            New KeyValuePair(Of Integer, String)(30, "Запрос регистратору ценных бумаг"),
            New KeyValuePair(Of Integer, String)(31, "Запрос в ЦККИ"),
            New KeyValuePair(Of Integer, String)(32, "Ходатайство в суд")}

        ''' <summary>
        ''' Pairs with RequestLabels by key, not by position: keys 33 and 34 sit out of numeric
        ''' order in both arrays, so lookups must go by Key. There is no entry for key 32, so a
        ''' response lookup for it finds nothing. Key 34 names a different document here than in
        ''' RequestLabels.
        ''' </summary>
        Public Shared ResponseLabels() As KeyValuePair(Of Integer, String) =
            New KeyValuePair(Of Integer, String)() {
            New KeyValuePair(Of Integer, String)(0, "Другое"),
            New KeyValuePair(Of Integer, String)(34, "Заявление о включении в РТК"),
            New KeyValuePair(Of Integer, String)(1, "Ответ на запрос в ФНС"),
            New KeyValuePair(Of Integer, String)(2, "Ответ на запрос в ГИБДД"),
            New KeyValuePair(Of Integer, String)(3, "Ответ на запрос в банк"),
            New KeyValuePair(Of Integer, String)(4, "Ответ на запрос в Росреестр"),
            New KeyValuePair(Of Integer, String)(5, "Ответ на запрос в ФСС"),
            New KeyValuePair(Of Integer, String)(6, "Ответ на запрос в ПФ"),
            New KeyValuePair(Of Integer, String)(33, "Ответ на запрос в СФР"),
            New KeyValuePair(Of Integer, String)(7, "Ответ на запрос в ССП"),
            New KeyValuePair(Of Integer, String)(8, "Ответ на запрос в ГИМС"),
            New KeyValuePair(Of Integer, String)(9, "Ответ на запрос в Гостехнадзор"),
            New KeyValuePair(Of Integer, String)(10, "Ответ на запрос в Росимущество"),
            New KeyValuePair(Of Integer, String)(11, "Ответ на запрос руководителю"),
            New KeyValuePair(Of Integer, String)(12, "Ответ на уведомление в Росреестр"),
            New KeyValuePair(Of Integer, String)(13, "Ответ на запрос должнику"),
            New KeyValuePair(Of Integer, String)(14, "Ответ на запрос в ЕГРН"),
            New KeyValuePair(Of Integer, String)(15, "Ответ на запрос в ЗАГС"),
            New KeyValuePair(Of Integer, String)(16, "Ответ на запрос в БТИ"),
            New KeyValuePair(Of Integer, String)(17, "Ответ на запрос в Роспатент"),
            New KeyValuePair(Of Integer, String)(18, "Ответ на запрос в ломбард"),
            New KeyValuePair(Of Integer, String)(19, "Ответ на запрос в Службу занятости"),
            New KeyValuePair(Of Integer, String)(20, "Ответ на запрос в Администрацию"),
            New KeyValuePair(Of Integer, String)(21, "Ответ на запрос работодателю"),
            New KeyValuePair(Of Integer, String)(22, "Ответ на запрос в Ростехнадзор"),
            New KeyValuePair(Of Integer, String)(23, "Ответ на запрос в Росавиацию"),
            New KeyValuePair(Of Integer, String)(24, "Ответ на запрос в БКИ"),
            New KeyValuePair(Of Integer, String)(25, "Ответ на запрос в РСА"),
            New KeyValuePair(Of Integer, String)(26, "Ответ на запрос в Росгвардию"),
            New KeyValuePair(Of Integer, String)(27, "Ответ на запрос в УВМ"),
            New KeyValuePair(Of Integer, String)(28, "Ответ на запрос в ЕГРЮЛ"),
            New KeyValuePair(Of Integer, String)(29, "Ответ на запрос депозитарию"),
            New KeyValuePair(Of Integer, String)(30, "Ответ на запрос регистратору ценных бумаг"),
            New KeyValuePair(Of Integer, String)(31, "Ответ на запрос в ЦККИ")}


        ''' <summary>
        ''' Returns the value unchanged, except that Petition_Acknowledgement is turned into 0, the
        ''' "Другое" key. Values not defined in RequestTypeEnum are compared as 0 and otherwise
        ''' returned as passed.
        ''' </summary>
        Public Shared Function NormalizeRequestType(_type As Integer) As Integer
            ' The starting value 0 is what an undefined input is compared as. For example, an
            ' input of 99, which neither array holds, keeps req_type at 0. It then comes back as
            ' 99, unless the member with value 0 is Petition_Acknowledgement, in which case the
            ' function returns 0.
            Dim req_type As GALRIRIX.GARTARO.Data.DBCommon.RequestTypeEnum = 0
            ' IsDefined throws ArgumentException unless the underlying type of RequestTypeEnum is
            ' Integer, because an Integer is passed here.
            If [Enum].IsDefined(GetType(GALRIRIX.GARTARO.Data.DBCommon.RequestTypeEnum), _type) Then
                ' CType from Integer to an enum does no range check, so this guarded cast is the
                ' only step that lets a defined number replace the default 0 in req_type.
                req_type = CType(_type, GALRIRIX.GARTARO.Data.DBCommon.RequestTypeEnum)
            End If
            ' The comparison is made on the enum value, while the return values are plain Integers
            ' that callers match against the Key fields of the label arrays.
            If req_type = GALRIRIX.GARTARO.Data.DBCommon.RequestTypeEnum.Petition_Acknowledgement Then
                ' Key 0 is present in both RequestLabels and ResponseLabels, so after this mapping
                ' a lookup of a petition acknowledgement in either array finds an entry.
                Return 0
            End If
            ' The function returns _type rather than req_type, so an undefined number is not
            ' turned into 0 here. A caller that looks the result up may find no entry, for example
            ' 32 in ResponseLabels, or any negative number or number above 34 in either array.
            Return _type
        End Function

    End Class

End Namespace
