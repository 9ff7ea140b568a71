' Shared helpers for importing a creditor register that arrives as rows of cell values held in
' ArrayLists. GetTables produces fresh ImportCreditorTable schemas for a queue and part.
' FindStartHand, CompareHand and CheckEndCondition then locate a table's header, map its columns
' into HandsIndex and detect where its data rows stop; CheckEndCondition and
' CreditorRowMapper.FillFromRow depend on the column map that CompareHand stores.
' MapCreditorToContact copies a filled mapper into a ContactRow and returns any problems as text,
' while BuildCreditorSummary, BuildContactDescription and the Append helpers format indented
' report lines.
Imports System.Text
Imports GALRIRIX.GARTARO.Common

Namespace GALRIRIX.GARTARO.Interop

    Public Class ImportCreditorHelper

        ''' <summary>
        ''' Compares the trimmed keyword against each trimmed cell, ignoring case, and stops at the
        ''' first hit; a row with no cells gives False. Unlike FindStartHand, the whole cell must
        ''' equal the keyword, not just contain it.
        ''' </summary>
        Public Shared Function FindTableKeyWordInRow(ByVal keyword As String, ByVal keyRow As ArrayList) As Boolean
            For Each item As String In keyRow
                If item.Trim().ToLower = keyword.Trim().ToLower Then Return True
            Next
            Return False
        End Function

        ''' <summary>
        ''' Tests whether the first cell contains the header text of the table's first descriptor
        ''' (Hand(0)(0)). The test is for containment and is case-sensitive, so extra text around
        ''' the header in the cell still counts.
        ''' </summary>
        Public Shared Function FindStartHand(ByVal table As ImportCreditorTable, ByVal row As ArrayList) As Boolean
            Dim startHand As String() = CType(table.Hand(0), String())

            Return Not CStr(row(0)).IndexOf(startHand(0)) = -1
        End Function

        ''' <summary>
        ''' Decides whether a row ends the table by looking at the cell under the first mapped
        ''' column, so HandsIndex must already be filled. A row continues the table only when that
        ''' cell, trimmed, starts with a digit: "12" gives False, while "" or "Итого" give True.
        ''' </summary>
        Public Shared Function CheckEndCondition(ByVal table As ImportCreditorTable, ByVal row As ArrayList) As Boolean
            Dim strVal As String = row(table.HandsIndex(0)).ToString.Trim()
            Return Not (strVal <> String.Empty AndAlso Char.IsDigit(strVal.Chars(0)))
        End Function

        ''' <summary>
        ''' Returns the position of the first cell at or after startindex that is neither Nothing
        ''' nor empty, or -1 when there is none, including when startindex is past the end. A cell
        ''' holding only spaces counts as filled.
        ''' </summary>
        Public Shared Function FirstNotNullItem(ByVal row As ArrayList, ByVal startindex As Integer) As Integer
            For i As Integer = startindex To row.Count - 1
                If Not row(i) Is Nothing AndAlso CStr(row(i)) <> String.Empty Then
                    Return i
                End If
            Next
            Return -1
        End Function

        ''' <summary>
        ''' Checks the header row against the table's descriptors in order. On success it stores the
        ''' matched column positions in table.HandsIndex, one per descriptor, so that HandsIndex(i)
        ''' belongs to Hand(i). rowDigitHand is the row of column numbers under the header. On the
        ''' first mismatch it logs a reason and returns False, leaving the previous HandsIndex in
        ''' place.
        ''' </summary>
        Public Shared Function CompareHand(ByVal table As ImportCreditorTable, ByVal rowHand As ArrayList, _
                                           ByVal rowDigitHand As ArrayList, ByVal _LogReport As Common.WriteLog) As Boolean
            Dim rowNo As Integer = 0
            Dim row As Integer = 1
            Dim arIndex As New ArrayList
            Dim curInd As Integer = 0
            For Each arm As String() In table.Hand
                ' Empty header cells are skipped, so a descriptor maps to the next filled cell
                ' after the previous match. For rowHand {"№", "", "Имя кредитора"}, the first two
                ' descriptors map to columns 0 and 2.
                Dim startInd As Integer = FirstNotNullItem(rowHand, curInd)
                If startInd = -1 Then
                    _LogReport.WriteLogText("Количество колонок в таблице не соотвествует формату файла реестра")
                    Return False
                End If
                ' The cell must contain the descriptor's header text. A table with fewer filled
                ' header cells than descriptors already fails at the startInd check above.
                If CStr(rowHand(startInd)).IndexOf(arm(0)) = -1 Then
                    _LogReport.WriteLogText( _
                    String.Format("Название колонки «{0}» не соотвествует формату файла реестра", CStr(rowHand(startInd))))
                    Return False
                End If
                ' The expected column number is the descriptor's 1-based position in Hand. The
                ' third descriptor, for example, must sit over a cell reading 3 in the number row,
                ' whatever its actual column.
                Dim num As Integer = Array.IndexOf(table.Hand, arm) + 1
                If GALRIRIX.Common.StringUtil.ParseInt(CStr(rowDigitHand(startInd))) <> num Then
                    _LogReport.WriteLogText( _
                      String.Format("Номер колонки «{0}» не соотвествует формату файла реестра»", CStr(rowHand(startInd))))
                    Return False
                End If
                arIndex.Add(startInd)
                ' Searching resumes after the matched cell, which keeps the mapped columns
                ' strictly increasing.
                curInd = startInd + 1
            Next
            ' Assigned only after every descriptor has matched, so a partial mapping is never
            ' stored.
            table.HandsIndex = arIndex
            Return True
        End Function

        ''' <summary>
        ''' Equality that ignores spaces, line breaks and letter case: "Имя  кредитора" followed by
        ''' CRLF equals "имякредитора". Tabs and other whitespace are kept and still count.
        ''' </summary>
        Public Shared Function CompareString(ByVal str1 As String, ByVal str2 As String) As Boolean
            str1 = str1.Replace(" ", "").Replace(vbCrLf, "").Replace(vbCr, "").Replace(vbLf, "").ToLower()
            str2 = str2.Replace(" ", "").Replace(vbCrLf, "").Replace(vbCr, "").Replace(vbLf, "").ToLower()
            Return str1 = str2
        End Function

        ''' <summary>
        ''' True when value is non-empty and at least minlength characters long. A Nothing value
        ''' compares equal to String.Empty in Visual Basic, so it returns False before Length is
        ''' read.
        ''' </summary>
        Public Shared Function CheckStringField(ByVal value As String, ByVal minlength As Integer) As Boolean
            Return Not (value = String.Empty OrElse value.Length < minlength)
        End Function

        ''' <summary>
        ''' Builds a fresh set of table schemas for a queue number and part, so rows and column maps
        ''' never carry over between calls. Queues 3 and 10 share the same parts, and queue 4 reuses
        ''' third-queue parts 2 and 4 as its parts 1 and 2. Within each group only the first table
        ''' gets the creditor flag True, except the part-3 group, where neither table does. Any
        ''' other combination yields an empty list.
        ''' </summary>
        Public Shared Function GetTables(ByVal _QueueNo As Integer, ByVal _Part As Integer, Optional ByVal _All As Boolean = False) As ArrayList
            Dim isThirdQueue As Boolean = _QueueNo = 3 OrElse _QueueNo = 10
            Dim tables As New ArrayList
            ' Queue -1 without _All takes the first table of each group (1, 4, 7, 11, 17). With
            ' _All this default block is skipped and every group below is added once.
            If _QueueNo = -1 AndAlso (Not _All) Then
                ' парметры по умолчанию
                tables.Add(New ImportCreditorTable(CreditorTableSchems.KeywordTable1, CreditorTableSchems.TitleTable1, CreditorTableSchems.HandTable1, True))
                tables.Add(New ImportCreditorTable(CreditorTableSchems.KeywordTable4, CreditorTableSchems.TitleTable4, CreditorTableSchems.HandTable4, True))
                tables.Add(New ImportCreditorTable(CreditorTableSchems.KeywordTable7, CreditorTableSchems.TitleTable7, CreditorTableSchems.HandTable7, True))
                tables.Add(New ImportCreditorTable(CreditorTableSchems.KeywordTable11, CreditorTableSchems.TitleTable11, CreditorTableSchems.HandTable11, True))
                tables.Add(New ImportCreditorTable(CreditorTableSchems.KeywordTable17, CreditorTableSchems.TitleTable17, CreditorTableSchems.HandTable17, True))
            End If
            If _QueueNo = 1 OrElse _All Then
                tables.Add(New ImportCreditorTable(CreditorTableSchems.KeywordTable1, CreditorTableSchems.TitleTable1, CreditorTableSchems.HandTable1, True))
                tables.Add(New ImportCreditorTable(CreditorTableSchems.KeywordTable2, CreditorTableSchems.TitleTable2, CreditorTableSchems.HandTable2, False))
                tables.Add(New ImportCreditorTable(CreditorTableSchems.KeywordTable3, CreditorTableSchems.TitleTable3, CreditorTableSchems.HandTable3, False))
            End If
            If _QueueNo = 2 OrElse _All Then
                tables.Add(New ImportCreditorTable(CreditorTableSchems.KeywordTable4, CreditorTableSchems.TitleTable4, CreditorTableSchems.HandTable4, True))
                tables.Add(New ImportCreditorTable(CreditorTableSchems.KeywordTable5, CreditorTableSchems.TitleTable5, CreditorTableSchems.HandTable5, False))
                tables.Add(New ImportCreditorTable(CreditorTableSchems.KeywordTable6, CreditorTableSchems.TitleTable6, CreditorTableSchems.HandTable6, False))
            End If
            ' And binds tighter than OrElse, so this reads (isThirdQueue And _Part = 1) OrElse
            ' _All; GetTables(10, 1), for example, gives tables 7, 8, 9 and 10.
            If isThirdQueue And _Part = 1 OrElse _All Then
                tables.Add(New ImportCreditorTable(CreditorTableSchems.KeywordTable7, CreditorTableSchems.TitleTable7, CreditorTableSchems.HandTable7, True))
                tables.Add(New ImportCreditorTable(CreditorTableSchems.KeywordTable8, CreditorTableSchems.TitleTable8, CreditorTableSchems.HandTable8, False))
                tables.Add(New ImportCreditorTable(CreditorTableSchems.KeywordTable9, CreditorTableSchems.TitleTable9, CreditorTableSchems.HandTable9, False))
                tables.Add(New ImportCreditorTable(CreditorTableSchems.KeywordTable10, CreditorTableSchems.TitleTable10, CreditorTableSchems.HandTable10, False))
            End If
            ' GetTables(3, 2) and GetTables(4, 1) both give tables 11, 12 and 13.
            If isThirdQueue And _Part = 2 OrElse (_QueueNo = 4 And _Part = 1) OrElse _All Then
                tables.Add(New ImportCreditorTable(CreditorTableSchems.KeywordTable11, CreditorTableSchems.TitleTable11, CreditorTableSchems.HandTable11, True))
                tables.Add(New ImportCreditorTable(CreditorTableSchems.KeywordTable12, CreditorTableSchems.TitleTable12, CreditorTableSchems.HandTable12, False))
                tables.Add(New ImportCreditorTable(CreditorTableSchems.KeywordTable13, CreditorTableSchems.TitleTable13, CreditorTableSchems.HandTable13, False))
            End If
            If isThirdQueue And _Part = 3 OrElse _All Then
                tables.Add(New ImportCreditorTable(CreditorTableSchems.KeywordTable15, CreditorTableSchems.TitleTable15, CreditorTableSchems.HandTable15, False))
                tables.Add(New ImportCreditorTable(CreditorTableSchems.KeywordTable16, CreditorTableSchems.TitleTable16, CreditorTableSchems.HandTable16, False))
            End If
            ' GetTables(3, 4) and GetTables(4, 2) both give tables 17, 18 and 19.
            If isThirdQueue And _Part = 4 OrElse (_QueueNo = 4 And _Part = 2) OrElse _All Then
                tables.Add(New ImportCreditorTable(CreditorTableSchems.KeywordTable17, CreditorTableSchems.TitleTable17, CreditorTableSchems.HandTable17, True))
                tables.Add(New ImportCreditorTable(CreditorTableSchems.KeywordTable18, CreditorTableSchems.TitleTable18, CreditorTableSchems.HandTable18, False))
                tables.Add(New ImportCreditorTable(CreditorTableSchems.KeywordTable19, CreditorTableSchems.TitleTable19, CreditorTableSchems.HandTable19, False))
            End If
            Return tables
        End Function

        ''' <summary>
        ''' Prefix for log lines about a given source row: 5 gives "Строка №5: ", with a trailing
        ''' space before the text that follows.
        ''' </summary>
        Public Shared Function RowNumberString(ByVal number As Integer) As String
            Return String.Format("Строка №{0}: ", number)
        End Function

        ''' <summary>
        ''' Writes five labelled lines from the mapper's contact fields, each indented three spaces
        ''' and ended by a newline. Empty fields are still printed, with nothing after the colon.
        ''' </summary>
        Friend Shared Function BuildCreditorSummary(ByVal mapper As AccountTransactionCommit.CreditorRowMapper) As String
            Dim sb As New StringBuilder
            sb.Append(String.Format("   Паспортные данные: {0}", mapper.PassportData))
            sb.Append(Environment.NewLine)
            sb.Append(String.Format("   Почтовый адрес, контакты: {0}", mapper.PostalAddress))
            sb.Append(Environment.NewLine)
            sb.Append(String.Format("   Место нахождения: {0}", mapper.RegistrationPlace))
            sb.Append(Environment.NewLine)
            sb.Append(String.Format("   Ф.И.О. руководителя: {0}", mapper.DirectorName))
            sb.Append(Environment.NewLine)
            sb.Append(String.Format("   Банковские реквизиты: {0}", mapper.BankRequisites))
            sb.Append(Environment.NewLine)
            Return sb.ToString
        End Function

        ''' <summary>
        ''' Describes a stored contact as indented lines built with the Append helpers, printing
        ''' Null columns as empty values. A legal contact gets its director line. Any other type
        ''' gets a subsection with an empty label, holding passport series, number and issuer one
        ''' level deeper.
        ''' </summary>
        Friend Shared Function BuildContactDescription(ByVal row As Data.ContactDS.ContactRow) As String
            Dim log As New StringBuilder
            AppendFieldValueLine("Наименование (Ф.И.О.)", Data.BO.ContactBO.GetFullName(row), log, 1)
            AppendFieldValueLine("Тип кредитора", CType(IIf(row.type_id = Data.DBCommon.GetGuid(Data.DBCommon.ContactType.Person), _
                                                   "Физическое лицо", "Юридическое лицо"), String), log, 1)
            If (row.type_id = Data.DBCommon.GetGuid(Data.DBCommon.ContactType.Legal)) Then  ' Юридическое лицо 
                AppendFieldValueLine("Руководитель", If(row.IsdirectorNull, String.Empty, row.director), log, 1)
            Else
                AppendFieldLine("", log, 1)
                AppendFieldValueLine("Серия", If(row.Ispassport_seriesNull, String.Empty, row.passport_series), log, 2)
                AppendFieldValueLine("Номер", If(row.Ispassport_numberNull, String.Empty, row.passport_number), log, 2)
                AppendFieldValueLine("Выдан", If(row.Ispassport_givenNull, String.Empty, row.passport_given), log, 2)
            End If
            AppendFieldValueLine("Банк", If(row.Isbank_requisitesNull, String.Empty, row.bank_requisites), log, 1)
            ' The first address block comes from the post_index, region1, city and a_address
            ' columns, which MapCreditorToContact fills from the registration place. The second
            ' block comes from the columns ending in 2, which hold the postal address.
            AppendFieldLine("", log, 1)
            AppendFieldValueLine("Индекс", If(row.Ispost_indexNull, String.Empty, row.post_index), log, 2)
            AppendFieldValueLine("Регион", If(row.Isregion1Null, String.Empty, row.region1), log, 2)
            AppendFieldValueLine("Город", If(row.IscityNull, String.Empty, row.city), log, 2)
            AppendFieldValueLine("Адрес", If(row.Isa_addressNull, String.Empty, row.a_address), log, 2)
            AppendFieldLine("", log, 1)
            AppendFieldValueLine("Индекс", If(row.Ispost_index2Null, String.Empty, row.post_index2), log, 2)
            AppendFieldValueLine("Регион", If(row.Isregion2Null, String.Empty, row.region2), log, 2)
            AppendFieldValueLine("Город", If(row.Iscity2Null, String.Empty, row.city2), log, 2)
            AppendFieldValueLine("Адрес", If(row.Isa_address2Null, String.Empty, row.a_address2), log, 2)
            AppendFieldValueLine("Контактные телефоны", row.phone, log, 1)
            Return log.ToString
        End Function

        ''' <summary>
        ''' The loop runs from 0 to indent inclusive, giving indent + 1 blocks of four spaces: 0
        ''' gives 4 spaces, 1 gives 8 and 2 gives 12. A negative value gives an empty string.
        ''' </summary>
        Friend Shared Function MakeIndent(ByVal indent As Integer) As String
            Dim spaces As String = String.Empty
            For i As Integer = 0 To indent
                spaces += "    "
            Next
            Return spaces
        End Function

        ''' <summary>
        ''' Writes a label line ending in a colon. With an empty name it emits just the indent and a
        ''' colon, which serves as a subsection heading.
        ''' </summary>
        Friend Shared Sub AppendFieldLine(ByVal name As String, ByVal log As StringBuilder, ByVal indent As Integer)
            Dim blank As String = MakeIndent(indent)
            log.AppendFormat("{0}{1}:", blank, name)
            log.Append(Environment.NewLine)
        End Sub

        ''' <summary>
        ''' Writes "name: value" at the given indent and ends the line.
        ''' </summary>
        Friend Shared Sub AppendFieldValueLine(ByVal name As String, ByVal value As String, ByVal log As StringBuilder, ByVal indent As Integer)
            Dim blank As String = MakeIndent(indent)
            log.AppendFormat("{0}{1}: {2}", blank, name, value)
            log.Append(Environment.NewLine)
        End Sub

        ''' <summary>
        ''' A legal contact keeps the whole untrimmed name as lastname. For a person, the trimmed
        ''' name splits at the first and second spaces. "Иванов Иван Иванович" gives firstindex 6
        ''' and lasindex 4 + 7 = 11, so lastname is "Иванов", firstname is Substring(7, 4) = "Иван"
        ''' and middlename is "Иванович".
        ''' </summary>
        Friend Shared Sub SplitCreditorName(ByVal creditor As Data.ContactDS.ContactRow, ByVal mapperName As String)
            If creditor.type_id = Data.DBCommon.GetGuid(Data.DBCommon.ContactType.Legal) Then
                creditor.lastname = mapperName
            Else
                Dim firstindex As Integer = mapperName.Trim.IndexOf(" ")
                Dim lasindex As Integer = (mapperName.Trim.Substring(firstindex + 1).IndexOf(" "))
                ' Shifts the position found in the remainder back to a position in the whole
                ' trimmed name.
                If lasindex <> -1 Then lasindex = lasindex + (firstindex + 1)

                ' A single word has no space, so no name column is touched.
                If firstindex <> -1 Then
                    creditor.lastname = mapperName.Trim.Substring(0, firstindex)
                    If lasindex <> firstindex AndAlso lasindex <> -1 Then

                        creditor.firstname = mapperName.Trim.Substring(firstindex + 1, lasindex - firstindex - 1)
                        ' Everything after the second space goes here, so "A B C D" gives
                        ' middlename "C D".
                        creditor.middlename = mapperName.Trim.Substring(lasindex + 1)
                    Else
                        ' With two words the rest becomes firstname, and middlename is left as it
                        ' was.
                        creditor.firstname = mapperName.Trim.Substring(firstindex + 1)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Copies a mapped register row into a ContactRow and returns the problems found as
        ''' indented lines; an empty result means every field was written. Type and name are always
        ''' set. The remaining columns are written only when the address checks below add no
        ''' message.
        ''' </summary>
        Friend Shared Function MapCreditorToContact(ByVal mapper As AccountTransactionCommit.CreditorRowMapper, ByVal creditor As Data.ContactDS.ContactRow, ByVal isnaturaltable As Boolean) As String
            Dim msg As New StringBuilder

            ' Passport text longer than six characters marks a natural person; shorter or empty
            ' text makes the creditor legal. The type must be set first, because SplitCreditorName
            ' and the check below branch on it.
            If mapper.PassportData <> String.Empty AndAlso mapper.PassportData.Length > 6 Then
                creditor.type_id = Data.DBCommon.GetGuid(Data.DBCommon.ContactType.Person)
            Else
                creditor.type_id = Data.DBCommon.GetGuid(Data.DBCommon.ContactType.Legal)
            End If

            SplitCreditorName(creditor, mapper.CreditorName)

            ' Проверка незаполненных данных:
            If mapper.RegistrationPlace = String.Empty And creditor.type_id = Data.DBCommon.GetGuid(Data.DBCommon.ContactType.Legal) And Not isnaturaltable Then
                ' A missing registration place is reported only for legal creditors outside the
                ' natural-person table, while a missing postal address is always reported.
                msg.Append("    Не указано место нахождения юридического лица.")
                msg.Append(Environment.NewLine)
            End If
            If mapper.PostalAddress = String.Empty Then
                msg.Append("    Не указан адрес для почтовых отправлений.")
                msg.Append(Environment.NewLine)
            End If

            ' Any message above stops all further writes, leaving only type and name set. The
            ' passport message below does not stop them: addresses, director and bank are still
            ' written, and the message is still returned.
            If msg.Length = 0 Then
                If mapper.PassportData <> String.Empty Then
                    Dim passportNumber As String = Parser.GetNumberPassport(mapper.PassportData)
                    Dim passportGiven As String = Parser.GetGivenPassport(mapper.PassportData)
                    Dim passportSeries As String = Parser.GetSeriesPassport(mapper.PassportData)
                    ' All three parts must parse to non-empty text. Otherwise nothing
                    ' passport-related is written, and the raw register text is echoed so it can
                    ' be entered by hand.
                    If passportNumber <> String.Empty And passportGiven <> String.Empty And passportSeries <> String.Empty Then
                        Data.DBCommon.SetDbValue(creditor, "passport_id", _
                                     Common.Util.FormatGuid(Data.BO.AccountCategoryBO.PassportID), Data.DBCommon.DBTypeEnum.Guid)
                        Data.DBCommon.SetDbValue(creditor, "passport_number", _
                                     Parser.GetNumberPassport(mapper.PassportData), Data.DBCommon.DBTypeEnum.String)
                        Data.DBCommon.SetDbValue(creditor, "passport_given", _
                                       Parser.GetGivenPassport(mapper.PassportData), Data.DBCommon.DBTypeEnum.String)
                        Data.DBCommon.SetDbValue(creditor, "passport_series", _
                                        Parser.GetSeriesPassport(mapper.PassportData), Data.DBCommon.DBTypeEnum.String)
                    Else
                        msg.Append("    Паспортные данные не найдены или заполнены неправильно. Добавьте их вручную на форме свойств контрагента.")
                        msg.Append(Environment.NewLine)
                        msg.AppendFormat("    Паспортные данные из реестра: {0}", mapper.PassportData)
                        msg.Append(Environment.NewLine)
                    End If
                End If
                If mapper.PostalAddress <> String.Empty Then
                    ' The postal address goes to the second address set and is also the source of
                    ' the phone number; the registration place fills the first set.
                    Data.DBCommon.SetDbValue(creditor, "post_index2", Parser.GetPostIndex(mapper.PostalAddress), Data.DBCommon.DBTypeEnum.String)
                    Data.DBCommon.SetDbValue(creditor, "a_address2", Parser.GetAddress(mapper.PostalAddress), Data.DBCommon.DBTypeEnum.String)
                    Data.DBCommon.SetDbValue(creditor, "city2", Parser.GetCity(mapper.PostalAddress), Data.DBCommon.DBTypeEnum.String)
                    Data.DBCommon.SetDbValue(creditor, "region2", Parser.GetRegion(mapper.PostalAddress), Data.DBCommon.DBTypeEnum.String)
                    Data.DBCommon.SetDbValue(creditor, "phone", Parser.GetPhone(mapper.PostalAddress), Data.DBCommon.DBTypeEnum.String)
                End If
                If mapper.RegistrationPlace <> String.Empty Then
                    Data.DBCommon.SetDbValue(creditor, "post_index", Parser.GetPostIndex(mapper.RegistrationPlace), Data.DBCommon.DBTypeEnum.String)
                    Data.DBCommon.SetDbValue(creditor, "a_address", Parser.GetAddress(mapper.RegistrationPlace), Data.DBCommon.DBTypeEnum.String)
                    Data.DBCommon.SetDbValue(creditor, "city", Parser.GetCity(mapper.RegistrationPlace), Data.DBCommon.DBTypeEnum.String)
                    Data.DBCommon.SetDbValue(creditor, "region1", Parser.GetRegion(mapper.RegistrationPlace), Data.DBCommon.DBTypeEnum.String)
                End If
                If mapper.DirectorName <> String.Empty Then
                    Data.DBCommon.SetDbValue(creditor, "director", mapper.DirectorName, Data.DBCommon.DBTypeEnum.String)
                End If
                If mapper.BankRequisites <> String.Empty Then
                    ' Bank requisites are stored as free text and marked as not structured.
                    creditor.bank_requisites = mapper.BankRequisites
                    creditor.bank_is_structured = False
                End If
            End If
            Return msg.ToString
        End Function


    End Class


End Namespace
