' Builds the lot section of an auction announcement in Russian by appending fixed legal wording
' and values from a late-bound bidding description to a caller-supplied prefix. GetLotInfo reads
' the lot list, the electronic platform block and three date/time blocks. It then writes, in a
' fixed order: the lots with start prices, the platform, the bidding start, the application rules,
' the deposit, the auction step, the winner rules and where the property can be viewed. Any
' missing or empty value is replaced by an underscore blank, so the result stays a fillable form.
' When no bidding description is given, a complete, fully blanked text is appended instead.
Imports Microsoft.Office.Interop
Imports GALRIRIX.DataFiles
Imports log4net
Imports GALRIRIX.GARTARO.FM
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Model
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.Commons

Partial Public MustInherit Class BaseGenerator

#Region "Методы для заполнения шаблонов сообщений"


#Region "Аукцион"

    ''' <summary>
    ''' Returns lotInfo with the generated text appended. Because the string is passed ByVal, the
    ''' caller sees the result only through the return value. biddingObject is used late bound, so
    ''' it must support ContainsKey and indexing like a dictionary. managerAddress is used only as a
    ''' viewing address, for a lot that has neither viewing instructions nor an exact address and
    ''' whose first property item is outside the four listed real-estate groups.
    ''' </summary>
    Public Function GetLotInfo(ByVal biddingObject As Object, ByVal lotInfo As String, managerAddress As String) As String
        lotInfo &= "Предмет торгов: "
        If Not biddingObject Is Nothing Then
            Dim lotsInfo As Object
            Dim auctionTime, applicationTimeStart, applicationTimeEnd As Dictionary(Of String, Object)
            Dim bidding As Dictionary(Of String, Object)
            ' The three time blocks and the platform block are optional. A missing key leaves the
            ' local at Nothing, and every later use checks for Nothing before reading "дата",
            ' "время", "operator" or "url".
            applicationTimeStart = If(biddingObject.ContainsKey("Начало_приёма_заявок"), biddingObject("Начало_приёма_заявок"), Nothing)
            applicationTimeEnd = If(biddingObject.ContainsKey("Окончание_приёма_заявок"), biddingObject("Окончание_приёма_заявок"), Nothing)
            auctionTime = If(biddingObject.ContainsKey("Начало_торгов"), biddingObject("Начало_торгов"), Nothing)
            bidding = If(biddingObject.ContainsKey("ЭТП"), biddingObject("ЭТП"), Nothing)
            ' Unlike the optional blocks, "Лоты" is read without a ContainsKey check, so the
            ' description must always carry it. Its value must expose Length and indexing, and
            ' each element is used as a Dictionary(Of String, Object) whose keys are read
            ' directly, so they must be present.
            lotsInfo = biddingObject("Лоты")
            For lot As Integer = 0 To lotsInfo.Length - 1
                Dim lotInfoObject As Dictionary(Of String, Object) = lotsInfo(lot)
                ' Lots are numbered from 1 in the text although the array is zero-based. The name
                ' is written as stored; only the start price is blanked when empty.
                lotInfo &= String.Format("лот № {0}: {1}", lot + 1, lotInfoObject("Наименование"))
                lotInfo &= ", начальная цена продажи: "
                If lotInfoObject("Начальная_цена").Equals(String.Empty) Then
                    lotInfo &= "________ руб."
                Else
                    lotInfo &= String.Format("{0} руб.", lotInfoObject("Начальная_цена"))
                End If

                ' Separators make the list read as one sentence. For two lots with prices 100 and
                ' empty, the result is "лот № 1: A, начальная цена продажи: 100 руб.; лот № 2: B,
                ' начальная цена продажи: ________ руб. ".
                If lot < lotsInfo.Length - 1 Then
                    lotInfo &= "; "
                Else
                    lotInfo &= ". "
                End If
            Next
            ' With an empty lot array the loop writes nothing, so two blank sample lots are
            ' appended in its place to keep the announcement usable as a form.
            If lotsInfo.Length = 0 Then
                lotInfo &= "лот № 1: _________, начальная цена продажи _____________ руб.; " & _
                 "лот № 2: ___________, начальная цена продажи _____________ руб. "
            End If

            ' Both keys must exist for their values to be used. Operator and url are then blanked
            ' independently, giving four combinations, while a missing block or key falls through
            ' to the fully blank sentence in the Else branch.
            If Not bidding Is Nothing AndAlso bidding.ContainsKey("operator") AndAlso bidding.ContainsKey("url") Then
                If bidding("operator").Equals(String.Empty) AndAlso bidding("url").Equals(String.Empty) Then
                    lotInfo &= " Аукцион проводится на электронной площадке _________, размещенной в сети Интернет по адресу: ___________. "
                ElseIf bidding("operator").Equals(String.Empty) Then
                    lotInfo &= String.Format(" Аукцион проводится на электронной площадке ___________, размещенной в сети Интернет по адресу: {0}. ", bidding("url"))
                ElseIf bidding("url").Equals(String.Empty) Then
                    lotInfo &= String.Format(" Аукцион проводится на электронной площадке {0}, размещенной в сети Интернет по адресу: _________. ", bidding("operator"))
                Else
                    lotInfo &= String.Format(" Аукцион проводится на электронной площадке {0}, размещенной в сети Интернет по адресу: {1}. ", bidding("operator"), bidding("url"))
                End If
            Else
                lotInfo &= " Аукцион проводится на электронной площадке _________, размещенной в сети Интернет по адресу ___________. "
            End If

            ' Each date and time starts as an underscore mask. It is replaced only when its block
            ' exists, has the key and the value is not an empty string.
            Dim auctionDate As String = "__.__._____"
            If Not auctionTime Is Nothing AndAlso auctionTime.ContainsKey("дата") _
                AndAlso Not auctionTime("дата").Equals(String.Empty) Then
                auctionDate = auctionTime("дата")
            End If
            Dim startAuctionTime As String = "__:__"
            If Not auctionTime Is Nothing AndAlso auctionTime.ContainsKey("время") AndAlso Not auctionTime("время").Equals(String.Empty) Then
                startAuctionTime = auctionTime("время")
            End If
            lotInfo &= String.Format("Дата и время начала представления предложений о цене: {0} в {1} (здесь и далее по тексту – время московское). ", _
                                                 auctionDate, startAuctionTime)

            lotInfo &= "Заявка на участие в торгах направляется с помощью программно-аппаратных средств сайта электронной площадки, в форме электронного сообщения, подписанного квалифицированной электронной подписью заявителя. "

            ' The application window uses the same masking rule for each of its four values
            ' independently. A known start date with nothing else yields "начало <date> в __:__,
            ' окончание __.__._____ в __:__".
            Dim startApplicationDate As String = "__.__._____"
            If Not applicationTimeStart Is Nothing AndAlso applicationTimeStart.ContainsKey("дата") _
                AndAlso Not applicationTimeStart("дата").Equals(String.Empty) Then
                startApplicationDate = applicationTimeStart("дата")
            End If
            Dim startApplicationTime As String = "__:__"
            If Not applicationTimeStart Is Nothing AndAlso applicationTimeStart.ContainsKey("время") AndAlso Not applicationTimeStart("время").Equals(String.Empty) Then
                startApplicationTime = applicationTimeStart("время")
            End If
            Dim endApplicationDate As String = "__.__._____"
            If Not applicationTimeEnd Is Nothing AndAlso applicationTimeEnd.ContainsKey("дата") _
                AndAlso Not applicationTimeEnd("дата").Equals(String.Empty) Then
                endApplicationDate = applicationTimeEnd("дата")
            End If
            Dim endApplicationTime As String = "__:__"
            If Not applicationTimeEnd Is Nothing AndAlso applicationTimeEnd.ContainsKey("время") AndAlso Not applicationTimeEnd("время").Equals(String.Empty) Then
                endApplicationTime = applicationTimeEnd("время")
            End If
            lotInfo &= String.Format("Дата и время приема заявок на участие в торгах: начало {0} в {1}, окончание {2} в {3}. ", startApplicationDate, startApplicationTime, endApplicationDate, endApplicationTime)

            ' The list of required application contents is fixed text that does not depend on the
            ' input.
            lotInfo &= " Заявка на участие в торгах составляется в произвольной форме на русском языке и должна содержать следующие сведения: 1) наименование, организационно-правовую форму, место нахождения, " & _
                    "почтовый адрес заявителя (для юридического лица), фамилию, имя, отчество, паспортные данные, сведения о месте жительства заявителя (для физического лица); 2) номер контактного телефона, " & _
                    "адрес электронной почты заявителя; 3) сведения о наличии или об отсутствии заинтересованности заявителя по отношению к должнику, кредиторам, арбитражному управляющему и о характере" & _
                    " этой заинтересованности, сведения об участии в капитале заявителя арбитражного управляющего, а также саморегулируемой организации арбитражных управляющих, членом или руководителем которой" & _
                    " является арбитражный управляющий. "

            ' The deposit wording depends on the number of lots. None gives a blank percentage,
            ' and one lot prints its own value. For several lots, each is compared with the first
            ' to choose between one shared figure and a per-lot list.
            If lotsInfo.Length = 0 Then
                lotInfo &= "В целях участия в торгах заявитель должен перечислить задаток в размере _____ % начальной цены продажи лота по следующим реквизитам: ____. "
            ElseIf lotsInfo.Length = 1 Then
                lotInfo &= "В целях участия в торгах заявитель должен перечислить задаток в размере "
                Dim lot As Dictionary(Of String, Object) = lotsInfo(0)
                ' For a single lot, an empty size takes precedence over the unit, so the blank is
                ' phrased as a percentage. Any unit other than "%" is printed as rubles.
                If lot("Размер_задатка").Equals(String.Empty) Then
                    lotInfo &= "_____ % начальной цены продажи лота "
                ElseIf lot("Размер_задатка_ед").Equals("%") Then
                    lotInfo &= String.Format("{0} % начальной цены продажи лота ", lot("Размер_задатка"))
                Else
                    lotInfo &= String.Format("{0} руб. ", lot("Размер_задатка"))
                End If
                lotInfo &= "по следующим реквизитам: ____. "
            Else
                ' Both flags start False, but with two or more lots the loop runs at least once,
                ' so their final values come from real comparisons. Each later lot is compared
                ' with the first, unit first and then size, and the loop stops at the first
                ' difference. For example, deposits of 10 %, 10 % and 5 % leave both flags True
                ' after lot 2, then isSumEquals False after lot 3, so the per-lot list is written.
                Dim isAllEquals As Boolean = False
                Dim isSumEquals As Boolean = False

                Dim lot1 As Dictionary(Of String, Object) = lotsInfo(0)
                For i As Integer = 1 To lotsInfo.Length - 1
                    Dim lot As Dictionary(Of String, Object) = lotsInfo(i)
                    If lot("Размер_задатка_ед").Equals(lot1("Размер_задатка_ед")) Then
                        isAllEquals = True
                        If lot("Размер_задатка").Equals(lot1("Размер_задатка")) Then
                            isSumEquals = True
                        Else
                            isSumEquals = False
                            Exit For
                        End If
                    Else
                        isAllEquals = False
                        Exit For
                    End If
                Next
                ' One figure is printed only when every lot matches the first in both unit and
                ' size. An empty shared size becomes "___", and the unit still selects percent or
                ' rubles.
                If isAllEquals AndAlso isSumEquals Then
                    lotInfo &= "В целях участия в торгах заявитель должен перечислить задаток в размере "
                    If lot1("Размер_задатка").Equals(String.Empty) Then
                        lotInfo &= "___"
                    Else
                        lotInfo &= lot1("Размер_задатка")
                    End If
                    If lot1("Размер_задатка_ед").Equals("%") Then
                        lotInfo &= " % начальной цены продажи лота"
                    Else
                        lotInfo &= " руб."
                    End If
                    lotInfo &= " по следующим реквизитам: ____. "
                Else
                    ' In the per-lot list, each entry follows the single-lot rules with its
                    ' 1-based number. Entries are joined by ", " and closed by one shared
                    ' bank-details blank.
                    lotInfo &= "В целях участия в торгах заявитель должен перечислить задаток: "
                    For i As Integer = 0 To lotsInfo.Length - 1
                        Dim lot As Dictionary(Of String, Object) = lotsInfo(i)
                        If lot("Размер_задатка").Equals(String.Empty) Then
                            lotInfo &= String.Format("лот № {0}: в размере _____ % начальной цены продажи лота", i + 1)
                        ElseIf lot("Размер_задатка_ед").Equals("%") Then
                            lotInfo &= String.Format("лот № {0}: в размере {1} % начальной цены продажи лота", i + 1, lot("Размер_задатка"))
                        Else
                            lotInfo &= String.Format("лот № {0}: в размере {1} руб.", i + 1, lot("Размер_задатка"))
                        End If
                        If i < lotsInfo.Length - 1 Then lotInfo &= ", "
                    Next
                    lotInfo &= " по следующим реквизитам: ________. "
                End If
            End If

            ' The fixed deposit-deadline text ends with the lead-in to the auction step, so the
            ' step value appended next completes the same sentence.
            lotInfo &= "Задаток должен поступить на указанный счет не позднее даты составления протокола об определении участников торгов. Торги проводятся путем повышения начальной цены продажи " & _
         "имущества на «шаг аукциона», который составляет: "

            ' The auction step uses the same none/one/many scheme as the deposit, reading
            ' "Шаг_аукциона" and its unit key "Шаг_аукциона_ед".
            If lotsInfo.Length = 0 Then
                lotInfo &= " _____ % от начальной цены лота."
            ElseIf lotsInfo.Length = 1 Then
                Dim lot As Dictionary(Of String, Object) = lotsInfo(0)
                If lot("Шаг_аукциона").Equals(String.Empty) Then
                    lotInfo &= " _____ % от начальной цены лота."
                ElseIf lot("Шаг_аукциона_ед").Equals("%") Then
                    lotInfo &= String.Format(" {0} % от начальной цены лота", lot("Шаг_аукциона"))
                Else
                    lotInfo &= String.Format(" {0} руб.", lot("Шаг_аукциона"))
                End If
            Else
                ' As with the deposit, each lot is checked against the first in unit and amount,
                ' and the loop exits on the first mismatch. Steps of 5 руб. and 5 руб. give one
                ' shared "5 руб.", while 5 руб. and 5 % produce a per-lot list.
                Dim isAllEquals As Boolean = False
                Dim isSumEquals As Boolean = False

                Dim lot1 As Dictionary(Of String, Object) = lotsInfo(0)
                For i As Integer = 1 To lotsInfo.Length - 1
                    Dim lot As Dictionary(Of String, Object) = lotsInfo(i)
                    If lot("Шаг_аукциона_ед").Equals(lot1("Шаг_аукциона_ед")) Then
                        isAllEquals = True
                        If lot("Шаг_аукциона").Equals(lot1("Шаг_аукциона")) Then
                            isSumEquals = True
                        Else
                            isSumEquals = False
                            Exit For
                        End If
                    Else
                        isAllEquals = False
                        Exit For
                    End If
                Next
                If isAllEquals AndAlso isSumEquals Then
                    If lot1("Шаг_аукциона").Equals(String.Empty) Then
                        lotInfo &= "___"
                    Else
                        lotInfo &= lot1("Шаг_аукциона")
                    End If
                    If lot1("Шаг_аукциона_ед").Equals("%") Then
                        lotInfo &= " % от начальной цены лота."
                    Else
                        lotInfo &= " руб."
                    End If
                Else
                    For i As Integer = 0 To lotsInfo.Length - 1
                        Dim lot As Dictionary(Of String, Object) = lotsInfo(i)
                        If lot("Шаг_аукциона").Equals(String.Empty) Then
                            lotInfo &= String.Format("лот № {0}: _____ % от начальной цены лота", i + 1)
                        ElseIf lot("Шаг_аукциона_ед").Equals("%") Then
                            lotInfo &= String.Format("лот № {0}: {1} % от начальной цены лота", i + 1, lot("Шаг_аукциона"))
                        Else
                            lotInfo &= String.Format("лот № {0}: {1} руб.", i + 1, lot("Шаг_аукциона"))
                        End If
                        If i < lotsInfo.Length - 1 Then lotInfo &= ", "
                    Next
                End If
            End If

            ' The winner, protocol, contract and payment rules are fixed text that uses no data
            ' from the lots.
            lotInfo &= " Победителем аукциона признается участник торгов, предложивший наиболее высокую цену. Результаты торгов будут подведены в день окончания торгов на электронной площадке. " & _
                "Решение организатора торгов об определении победителя торгов оформляется протоколом о результатах проведения торгов. В течение 5 дней с даты утверждения протокола конкурсный " & _
                "управляющий направляет победителю торгов предложение заключить договор купли-продажи имущества с приложением проекта данного договора в соответствии с представленным победителем торгов " & _
                "предложением о цене имущества. Договор купли-продажи имущества должен быть заключен в течение пяти дней с даты получения победителем торгов предложения о заключении данного договора. " & _
                "Победитель торгов перечисляет денежные средства в оплату приобретенного имущества в течение 30 дней со дня подписания договора купли-продажи имущества по следующим реквизитам: _______."

            ' For one lot, the viewing place is chosen in this order. "Порядок_ознакомления" is
            ' used verbatim when filled; otherwise "Точный_адрес" is used. If both are empty, the
            ' first item of "Объект_конкурсной_массы" decides: a group among the four listed gives
            ' a blank, while any other group, or a missing or empty item list, gives
            ' managerAddress.
            If lotsInfo.Length = 0 Then
                lotInfo &= " С имуществом, являющимся предметом торгов, можно ознакомиться по адресу _____________________"
            ElseIf lotsInfo.Length = 1 Then
                lotInfo &= " С имуществом, являющимся предметом торгов, можно ознакомиться по адресу "
                Dim lot As Dictionary(Of String, Object) = lotsInfo(0)
                If Not lot("Порядок_ознакомления").Equals(String.Empty) Then
                    lotInfo += lot("Порядок_ознакомления")
                Else
                    If lot("Точный_адрес").Equals(String.Empty) Then
                        ' Only the first property item of the lot is inspected. massObject is late
                        ' bound and must expose Length and indexing, and its first element must
                        ' contain a "Группа" key.
                        Dim massObject As Object = lot("Объект_конкурсной_массы")
                        If Not massObject Is Nothing AndAlso massObject.Length > 0 Then
                            Dim object1 As Dictionary(Of String, Object) = massObject(0)
                            If object1("Группа").Equals("Земельный участок") OrElse object1("Группа").Equals("Здания") _
                                        OrElse object1("Группа").Equals("Сооружния") OrElse object1("Группа").Equals("Изолированное помещение") Then
                                lotInfo &= "_____________________"
                            Else
                                lotInfo &= managerAddress
                            End If
                        Else
                            lotInfo &= managerAddress
                        End If
                    Else
                        lotInfo += lot("Точный_адрес")
                    End If
                End If
            Else
                ' Lots count as sharing one address only when every "Точный_адрес" equals the
                ' first lot's. The loop exits on the first mismatch, so the flag stays True only
                ' if no lot differs.
                Dim isAllAddressEquals As Boolean = False
                Dim lot1 As Dictionary(Of String, Object) = lotsInfo(0)
                For i As Integer = 1 To lotsInfo.Length - 1
                    Dim lot As Dictionary(Of String, Object) = lotsInfo(i)
                    If lot("Точный_адрес").Equals(lot1("Точный_адрес")) Then
                        isAllAddressEquals = True
                    Else
                        isAllAddressEquals = False
                        Exit For
                    End If
                Next
                If isAllAddressEquals Then
                    lotInfo &= " С имуществом, являющимся предметом торгов, можно ознакомиться по адресу "
                    ' When the addresses match, the first lot's settings stand for all lots,
                    ' including its "Порядок_ознакомления", even if other lots have different
                    ' instructions. If the shared address is empty, the first lot's property group
                    ' alone decides between a blank and managerAddress.
                    If Not lot1("Порядок_ознакомления").Equals(String.Empty) Then
                        lotInfo += lot1("Порядок_ознакомления")
                    Else
                        If lot1("Точный_адрес").Equals(String.Empty) Then
                            Dim massObject As Object = lot1("Объект_конкурсной_массы")
                            If Not massObject Is Nothing AndAlso massObject.Length > 0 Then
                                Dim object1 As Dictionary(Of String, Object) = massObject(0)
                                If object1("Группа").Equals("Земельный участок") OrElse object1("Группа").Equals("Здания") _
                                            OrElse object1("Группа").Equals("Сооружния") OrElse object1("Группа").Equals("Изолированное помещение") Then
                                    lotInfo &= "_____________________"
                                Else
                                    lotInfo &= managerAddress
                                End If
                            Else
                                lotInfo &= managerAddress
                            End If
                        Else
                            lotInfo += lot1("Точный_адрес")
                        End If
                    End If
                Else
                    ' Otherwise each lot gets its own numbered clause, using the single-lot
                    ' priority: viewing instructions first, then exact address, then property
                    ' group. Clauses are joined by ", ".
                    lotInfo &= " С имуществом "
                    For i As Integer = 0 To lotsInfo.Length - 1
                        Dim lot As Dictionary(Of String, Object) = lotsInfo(i)
                        If Not lot("Порядок_ознакомления").Equals(String.Empty) Then
                            lotInfo &= String.Format("по лоту № {0} можно познакомиться {1}", i + 1, lot("Порядок_ознакомления"))
                        Else
                            If lot("Точный_адрес").Equals(String.Empty) Then
                                Dim massObject As Object = lot("Объект_конкурсной_массы")
                                If Not massObject Is Nothing AndAlso massObject.Length > 0 Then
                                    Dim object1 As Dictionary(Of String, Object) = massObject(0)
                                    If object1("Группа").Equals("Земельный участок") OrElse object1("Группа").Equals("Здания") _
                                                OrElse object1("Группа").Equals("Сооружния") OrElse object1("Группа").Equals("Изолированное помещение") Then
                                        lotInfo &= String.Format("по лоту № {0} можно познакомиться по адресу: {1}", i + 1, "_____________________")
                                    Else
                                        lotInfo &= String.Format("по лоту № {0} можно познакомиться по адресу: {1}", i + 1, managerAddress)
                                    End If
                                Else
                                    lotInfo &= String.Format("по лоту № {0} можно познакомиться по адресу: {1}", i + 1, managerAddress)
                                End If
                            Else
                                lotInfo &= String.Format("по лоту № {0} можно познакомиться по адресу: {1}", i + 1, lot("Точный_адрес"))
                            End If
                        End If
                        If i < lotsInfo.Length - 1 Then lotInfo &= ", "
                    Next
                End If
            End If
            ' This closing phrase is appended after every viewing variant, so each variant is
            ' worded to run on into it.
            lotInfo &= " по предварительной записи у организатора торгов."
        Else
            ' Without a bidding description, the whole section is appended as one fully blanked
            ' template, including two sample lots. It uses neither managerAddress nor any other
            ' argument apart from the prefix.
            lotInfo &= "лот № 1: ___________, начальная цена продажи _____________ руб.; " & _
                "лот № 2: ___________, начальная цена продажи _____________ руб."
            lotInfo &= " Аукцион проводится на электронной площадке _____________, размещенной в сети Интернет по адресу: _____________. "
            lotInfo &= "Дата и время начала представления предложений о цене: __.__._____ г. в __:__ (здесь и далее по тексту – время московское).  "
            lotInfo &= "Заявка на участие в торгах направляется с помощью программно-аппаратных средств сайта электронной площадки, в форме электронного сообщения, подписанного квалифицированной электронной подписью заявителя. "
            lotInfo &= "Дата и время приема заявок на участие в торгах: начало __.__._____ г. в __:__, окончание __.__._____ г. в __:__. "
            lotInfo &= "Заявка на участие в торгах составляется в произвольной форме на русском языке и должна содержать следующие сведения: 1) наименование, организационно-правовую форму, место нахождения, " & _
                    "почтовый адрес заявителя (для юридического лица), фамилию, имя, отчество, паспортные данные, сведения о месте жительства заявителя (для физического лица); 2) номер контактного телефона, " & _
                    "адрес электронной почты заявителя; 3) сведения о наличии или об отсутствии заинтересованности заявителя по отношению к должнику, кредиторам, арбитражному управляющему и о характере" & _
                    " этой заинтересованности, сведения об участии в капитале заявителя арбитражного управляющего, а также саморегулируемой организации арбитражных управляющих, членом или руководителем которой" & _
                    " является арбитражный управляющий. "
            lotInfo &= "В целях участия в торгах заявитель должен перечислить задаток в размере _____ % начальной цены продажи лота по следующим реквизитам: ________. "
            lotInfo &= "Задаток должен поступить на указанный счет не позднее даты составления протокола об определении участников торгов. Торги проводятся путем повышения начальной цены продажи имущества на «шаг аукциона», " & _
                "который составляет ______ % от начальной цены продажи лота. "
            lotInfo &= "Победителем аукциона признается участник торгов, предложивший наиболее высокую цену. Результаты торгов будут подведены в день окончания торгов на электронной площадке. " & _
                "Решение организатора торгов об определении победителя торгов оформляется протоколом о результатах проведения торгов. В течение 5 дней с даты утверждения протокола конкурсный " & _
                "управляющий направляет победителю торгов предложение заключить договор купли-продажи имущества с приложением проекта данного договора в соответствии с представленным победителем торгов " & _
                "предложением о цене имущества. Договор купли-продажи имущества должен быть заключен в течение пяти дней с даты получения победителем торгов предложения о заключении данного договора. " & _
                "Победитель торгов перечисляет денежные средства в оплату приобретенного имущества в течение 30 дней со дня подписания договора купли-продажи имущества по следующим реквизитам: _______. " & _
                "С имуществом, являющимся предметом торгов, можно ознакомиться по адресу __________ по предварительной записи у организатора торгов."

        End If
        ' Both branches reach this line with no early exit, so the result is the incoming prefix
        ' followed by the generated text.
        Return lotInfo
    End Function


#End Region 'Аукцион

#End Region 'Методы для заполнения шаблонов сообщений

End Class
