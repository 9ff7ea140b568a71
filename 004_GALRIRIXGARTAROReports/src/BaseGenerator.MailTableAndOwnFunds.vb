' Builds HTML table rows for a report that pairs the current procedure's outgoing requests with
' the replies found in incoming mail, and totals the outcome amounts of the debtor's own funds.
' GetTableFromMailInMaiOut reads the procedure record, builds a filter from the procedure type,
' and loads the filtered outgoing mail and all incoming mail for ManProcID. It writes a first cell
' for each outgoing letter. It then looks up replies by comparing each incoming number_reply with
' a reference string built from that letter, and writes them into a second cell. Both methods read
' ManProcID, and the table method also reads ProcedureID and DeptorID from the class. The caller
' owns the builder, which only ever receives <tr> rows, so it must already sit inside a table.
Imports System.Text
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.UIBase.FM
Imports GALRIRIX.GARTARO.Model
Imports GALRIRIX.GARTARO.Model.Enumerations
Imports GALRIRIX.GARTARO.Reports.ExcelReports

Partial Public MustInherit Class BaseGenerator

#Region "Поля"

    'полезные поля

#End Region


    ' Выносим метод формирования строк для таблиц, там где существуют сейчас
    ''' <summary>
    ''' Метод формирует блок таблицы в форме строк, взяв исходные таблицы с запросом и входящей почтой, 
    ''' записывая в получившийся общий набор строк. Возвращает готовый набор строк.
    ''' </summary>
    ''' <param name="stringTable">Строки таблицы</param>
    ''' <param name="numberLine">Порядковый номер строки</param>
    ''' <remarks>Метод строит таблицу, объединении таблицы исходящей почты и входящей почты</remarks>
    Public Function GetTableFromMailInMaiOut(ByVal stringTable As StringBuilder, Optional ByVal numberLine As Integer = 0, Optional ByVal isEmptyMeasure As Boolean = False) As StringBuilder

        ' The filter stays empty until the branch below picks one of two date-and-type conditions.
        Dim mainfilter As String = String.Empty
        ' Takes the first ManagerProcedure row for ManProcID, so at least one row must exist. Its
        ' procedure_id, p_parent_id and procedure_start drive the filter and the wording below.
        Dim maphone = ManagerProcedureBO.GetByManProcId(ManProcID, Nothing).ManagerProcedure(0)
        Dim mailout = MailOutBO.GetFiltered(ManProcID, "", False)

        ' Keeps letters sent between the procedure start and now, or never sent. A DATEADD of 0
        ' months leaves both bounds unchanged. Letters with a null or zero type_request are
        ' dropped. For a selection procedure or a survey, ReportOnTheWorkKDL is excluded on top of
        ' the four report and meeting types.
        If ((maphone.procedure_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.ProcedureOfTheSelection)) OrElse (maphone.procedure_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.ConductSurvey))) Then
            mainfilter = String.Format("(send_date BETWEEN DATEADD('m', 0, '{0}') AND DATEADD('m', 0, '{1}') OR send_date IS NULL) AND (type_request IS NOT NULL AND type_request <> 0 AND type_request <> {2} AND type_request <> {3} AND type_request <> {4} AND type_request <> {5} AND type_request <> {6})", maphone.procedure_start, TimeProvider.Now, CStr(DBCommon.MailOutType.ReportOnTheWork), CStr(DBCommon.MailOutType.MeetingMembers), CStr(DBCommon.MailOutType.ReportMeetingCC), CStr(DBCommon.MailOutType.RequestOfCreditors), CStr(DBCommon.MailOutType.ReportOnTheWorkKDL))
        Else
            ' For every other procedure type only the four report and meeting types are excluded,
            ' so ReportOnTheWorkKDL letters are kept.
            mainfilter = String.Format("(send_date BETWEEN DATEADD('m', 0, '{0}') AND DATEADD('m', 0, '{1}') OR send_date IS NULL) AND (type_request IS NOT NULL AND type_request <> 0 AND type_request <> {2} AND type_request <> {3} AND type_request <> {4} AND type_request <> {5})", maphone.procedure_start, TimeProvider.Now, CStr(DBCommon.MailOutType.ReportOnTheWork), CStr(DBCommon.MailOutType.MeetingMembers), CStr(DBCommon.MailOutType.ReportMeetingCC), CStr(DBCommon.MailOutType.RequestOfCreditors))
        End If

        Dim mailoutFiltered = MailOutBO.GetFiltered(ManProcID, mainfilter, False)

        ' All incoming mail of the procedure is loaded unfiltered, once, and searched again for
        ' every outgoing letter in the loop below.
        Dim mailin = MailBO.GetFiltered(ManProcID, "")
        'если нет запросов в рамках проц.
        If mailoutFiltered.MailOut.Count = 0 Then
            ' With no matching outgoing letters the block is a single row of two dashes, and
            ' numberLine is not advanced.
            stringTable.Append("<tr><td width=""50%"" align=""center"">—</td><td width=""50%"" align=""center"">—</td></tr>")
        End If

        If mailoutFiltered.MailOut.Count > 0 Then

            'с фильтром по дате
            'отдельную таблицу строим
            Dim lstMailoutFirst = mailoutFiltered.MailOut.ToList()

            'лист с упорядоченными данными - будем записывать сюда
            Dim lstMailoutLast = lstMailoutFirst.
                Where(Function(s) s.type_request <> "13" AndAlso s.type_request <> "11").
                OrderBy(Function(s) s.send_date).ToList

            ' Letters of types other than 13 and 11 come first, sorted by send_date, and types 13
            ' and 11 follow in their fetched order. Example: [11, A sent on the 3rd, 13, B sent on
            ' the 1st] becomes [B, A, 11, 13].
            lstMailoutLast.AddRange(lstMailoutFirst.Where(Function(s) s.type_request = "13" OrElse s.type_request = "11"))

            ' Each pass opens a <tr> with the request cell. The reply cell is added after the
            ' incoming-mail search, and the row is closed at the end of the pass.
            For Each mailoutRow In lstMailoutLast
                ' numberLine is incremented before it is printed, so a start value of 0 numbers
                ' the first row 1. The parameter is ByVal, so the caller's counter does not
                ' change.
                numberLine = numberLine + 1
                Dim NumberMail As String = String.Empty
                ' A fixed preposition, placed before a sender put in the prepositional case in the
                ' generic branch.
                Dim fio = "в"
                Dim rukfio As String = ""

                ' Type 13 gets the asset-disclosure wording only when the procedure, or its
                ' parent, is a selection procedure. Otherwise type 13 falls through to the generic
                ' branch at the end.
                If mailoutRow.type_request = "13" AndAlso (ProcedureID.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.ProcedureOfTheSelection)) OrElse maphone.p_parent_id.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.ProcedureOfTheSelection))) Then
                    If mailoutRow.Issend_dateNull Then
                        stringTable.AppendFormat("<tr><td valign=""top"">{0}) направлен запрос должнику с требованием предоставить сведения об имеющемся имуществе должника и обеспечить передачу финансовому управляющему всех имеющихся банковских карт, ценных бумаг, товарно-материальных и иных ценностей.</td>", numberLine)
                        ' NumberMail is the reference key that incoming replies must match
                        ' exactly. A null send date becomes "_". Example: mail_number 5,
                        ' document_name X, unsent gives "№ 5. X от _".
                        NumberMail = String.Format("№ {0}. {1} от _", mailoutRow.mail_number.ToString, mailoutRow.document_name)
                    Else
                        stringTable.AppendFormat("<tr><td valign=""top"">{0}) {1} направлен запрос должнику с требованием предоставить сведения об имеющемся имуществе должника и обеспечить передачу финансовому управляющему всех имеющихся банковских карт, ценных бумаг, товарно-материальных и иных ценностей.</td>", numberLine, mailoutRow.send_date.ToShortDateString)
                        NumberMail = String.Format("№ {0}. {1} от {2}", mailoutRow.mail_number.ToString, mailoutRow.document_name, mailoutRow.send_date.ToShortDateString)
                    End If

                ElseIf mailoutRow.type_request = "11" Then
                    ' For type 11 the reply author is the debtor's short name, a comma, and the
                    ' head's full name in the genitive. It is computed once per letter and reused
                    ' for each matching reply.
                    Dim rukovoditel = DeptorBO.GetDebtorInfo(DeptorID)
                    rukfio = rukovoditel.сокрИмя + ", " + StringUtils.GetTextToPadezh(rukovoditel.рукПолноеИмя, Padezh.Rod)

                    ' External management, as the procedure or its parent, gets the notice text
                    ' about management bodies' restrictions.
                    If ProcedureID.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagement)) OrElse maphone.p_parent_id.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagement)) Then
                        If mailoutRow.Issend_dateNull Then
                            stringTable.AppendFormat("<tr><td valign=""top"">{0}) Направлено уведомление органам управления должника об ограничениях и обязанностях должника в ходе наблюдения в соответствии со ст. 64 Федерального закона «О несостоятельности (банкротстве)» от 26.10.2002 г. № 127-ФЗ, а также запрошены сведения об имеющемся имуществе должника.</td>", numberLine)
                            NumberMail = String.Format("№ {0}. {1} от _", mailoutRow.mail_number.ToString, mailoutRow.document_name)
                        Else
                            stringTable.AppendFormat("<tr><td valign=""top"">{0}) {1} направлено уведомление органам управления должника об ограничениях и обязанностях должника в ходе наблюдения в соответствии со ст. 64 Федерального закона «О несостоятельности (банкротстве)» от 26.10.2002 г. № 127-ФЗ, а также запрошены сведения об имеющемся имуществе должника.</td>", numberLine, mailoutRow.send_date.ToShortDateString)
                            NumberMail = String.Format("№ {0}. {1} от {2}", mailoutRow.mail_number.ToString, mailoutRow.document_name, mailoutRow.send_date.ToShortDateString)

                        End If
                    ElseIf ProcedureID.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.Fsfu)) OrElse maphone.p_parent_id.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.Fsfu)) Then
                        If mailoutRow.Issend_dateNull Then
                            stringTable.AppendFormat("<tr><td valign=""top"">{0}) Направлен запрос руководителю должника с требованием предоставить сведения об имеющемся имуществе должника и обеспечить передачу бухгалтерской и иной документации должника, печатей, штампов, материальных и иных ценностей конкурсному управляющему на основании абз. 2 п. 2 ст. 126 Федерального закона «О несостоятельности (банкротстве)» от 26.10.2002 г. № 127-ФЗ.</td>", numberLine)
                            NumberMail = String.Format("№ {0}. {1} от _", mailoutRow.mail_number.ToString, mailoutRow.document_name)
                        Else
                            stringTable.AppendFormat("<tr><td valign=""top"">{0}) {1} направлен запрос руководителю должника с требованием предоставить сведения об имеющемся имуществе должника и обеспечить передачу бухгалтерской и иной документации должника, печатей, штампов, материальных и иных ценностей конкурсному управляющему на основании абз. 2 п. 2 ст. 126 Федерального закона «О несостоятельности (банкротстве)» от 26.10.2002 г. № 127-ФЗ.</td>", numberLine, mailoutRow.send_date.ToShortDateString)
                            NumberMail = String.Format("№ {0}. {1} от {2}", mailoutRow.mail_number.ToString, mailoutRow.document_name, mailoutRow.send_date.ToShortDateString)
                        End If
                    Else
                        ' Other type 11 cases: with no sender the document name is used in the
                        ' sentence, otherwise the sender is named in the nominative.
                        If mailoutRow.Issend_dateNull Then
                            If mailoutRow.IssenderNull Then
                                stringTable.AppendFormat("<tr><td valign=""top"">{0}) Направлен {1} об имеющемся имуществе должника</td>", numberLine, mailoutRow.document_name)
                            Else
                                stringTable.AppendFormat("<tr><td valign=""top"">{0}) Направлен запрос об имеющемся имуществе должника руководителю должника {1}</td>", numberLine, StringUtils.GetTextToPadezh(mailoutRow.sender, Padezh.Im))
                            End If

                            NumberMail = String.Format("№ {0}. {1} от _", mailoutRow.mail_number.ToString, mailoutRow.document_name)
                        Else
                            If mailoutRow.IssenderNull Then
                                stringTable.AppendFormat("<tr><td valign=""top"">{0}) {1} направлен {2} об имеющемся имуществе должника</td>", numberLine, mailoutRow.send_date.ToShortDateString, mailoutRow.document_name)
                            Else
                                stringTable.AppendFormat("<tr><td valign=""top"">{0}) {1} направлен запрос об имеющемся имуществе должника руководителю должника {2}</td>", numberLine, mailoutRow.send_date.ToShortDateString, StringUtils.GetTextToPadezh(mailoutRow.sender, Padezh.Im))
                            End If

                            NumberMail = String.Format("№ {0}. {1} от {2}", mailoutRow.mail_number.ToString, mailoutRow.document_name, mailoutRow.send_date.ToShortDateString)
                        End If

                        ' NumberMail is set here from send_date alone, whatever the sender branch
                        ' above chose.
                        If mailoutRow.Issend_dateNull Then
                            NumberMail = String.Format("№ {0}. {1} от _", mailoutRow.mail_number.ToString, mailoutRow.document_name)
                        Else
                            NumberMail = String.Format("№ {0}. {1} от {2}", mailoutRow.mail_number.ToString, mailoutRow.document_name, mailoutRow.send_date.ToShortDateString)
                        End If
                    End If
                Else
                    ' Remaining types, including type 13 outside a selection procedure. The sender
                    ' goes into the prepositional case after the fixed preposition, or the
                    ' document name is used when the sender is null.
                    If mailoutRow.Issend_dateNull Then
                        If mailoutRow.IssenderNull Then
                            stringTable.AppendFormat("<tr><td valign=""top"">{0}) Направлен {1} об имеющемся имуществе должника</td>", numberLine, mailoutRow.document_name)
                        Else
                            stringTable.AppendFormat("<tr><td valign=""top"">{0}) Направлен запрос об имеющемся имуществе должника {1} {2}</td>", numberLine, fio, StringUtils.GetTextToPadezh(mailoutRow.sender, Padezh.Pred))
                        End If

                        NumberMail = String.Format("№ {0}. {1} от _", mailoutRow.mail_number.ToString, mailoutRow.document_name)
                    Else
                        If mailoutRow.IssenderNull Then
                            stringTable.AppendFormat("<tr><td valign=""top"">{0}) {1} направлен {2} об имеющемся имуществе должника</td>", numberLine, mailoutRow.send_date.ToShortDateString, mailoutRow.document_name)
                        Else
                            stringTable.AppendFormat("<tr><td valign=""top"">{0}) {1} направлен запрос об имеющемся имуществе должника {2} {3}</td>", numberLine, mailoutRow.send_date.ToShortDateString, fio, StringUtils.GetTextToPadezh(mailoutRow.sender, Padezh.Pred))
                        End If

                        NumberMail = String.Format("№ {0}. {1} от {2}", mailoutRow.mail_number.ToString, mailoutRow.document_name, mailoutRow.send_date.ToShortDateString)
                    End If
                End If

                'начальный фильтр на то что мы выводим сейчас из входящей почты, чтоб потом если что-то не прошло
                'вывести строку с вертикальной чертой
                Dim lastrow As Boolean = False

                ' Replies that match the current letter's NumberMail; rebuilt for each outgoing
                ' letter.
                Dim mailInFirstRows As New List(Of MailDS.MailInRow)
                'проверка номера ответа на исходящий документ
                For Each mailinRow In mailin.MailIn
                    ' The match is a plain case-sensitive string equality. A reply whose
                    ' number_reply differs in any character, such as a different date format, is
                    ' not listed.
                    If Not mailinRow.Isnumber_replyNull AndAlso NumberMail.Equals(mailinRow.number_reply) Then
                        mailInFirstRows.Add(mailinRow)
                    End If
                Next

                ' The reply cell is opened only when at least one reply matched. Otherwise the
                ' dash cell below is written instead.
                If mailInFirstRows.Count > 0 Then
                    stringTable.Append("<td  valign=""top"">")
                    'здесь сортируем по дате
                    Dim mailInFirstLastRows As List(Of MailDS.MailInRow) = mailInFirstRows.Where(Function(s) s.document_name.Contains("Уведомление")).OrderBy(Function(s) s.receipt_date).ToList
                    mailInFirstLastRows.AddRange(mailInFirstRows.Where(Function(s) s.document_name.Contains("Уведомление") = False))

                    For Each mailInSecondRow In mailInFirstLastRows
                        ' The reply author depends on the outgoing letter's type. Type 13 uses the
                        ' debtor's full name in the genitive, whatever the procedure is. Type 11
                        ' uses rukfio from above. Any other type uses the reply's own sender in
                        ' the genitive.
                        If mailoutRow.type_request = 13 Then
                            ' Debtor info is fetched again for each reply of a type 13 letter, and
                            ' this overwrites rukfio.
                            Dim rukovoditel = DeptorBO.GetDebtorInfo(DeptorID)
                            rukfio = rukovoditel.полноеИмяРодПадеж
                            ' The same four variants apply in each author branch: with or without
                            ' a receipt date prefix, and with or without the notes text. Each
                            ' reply ends with <br/>, so several replies stack inside one cell.
                            If mailInSecondRow.Isreceipt_dateNull Then
                                If Not mailInSecondRow.IsnotesNull Then
                                    stringTable.AppendFormat("Получен ответ от {0}, который содержит следующие сведения: {1}<br/>", rukfio, mailInSecondRow.notes)
                                Else
                                    stringTable.AppendFormat("Получен ответ от {0} <br/>", rukfio)
                                End If
                            Else
                                If Not mailInSecondRow.IsnotesNull Then
                                    stringTable.AppendFormat("{0} получен ответ от {1}, который содержит следующие сведения: {2}<br/>", mailInSecondRow.receipt_date.ToShortDateString, rukfio, mailInSecondRow.notes)
                                Else
                                    stringTable.AppendFormat("{0} получен ответ от {1}<br/>", mailInSecondRow.receipt_date.ToShortDateString, rukfio)
                                End If
                            End If
                            lastrow = True
                        ElseIf mailoutRow.type_request = 11 Then
                            ' rukfio was filled when the request cell was written for this type 11
                            ' letter.
                            If mailInSecondRow.Isreceipt_dateNull Then
                                If Not mailInSecondRow.IsnotesNull Then
                                    stringTable.AppendFormat("Получен ответ от {0}, который содержит следующие сведения: {1}<br/>", rukfio, mailInSecondRow.notes)
                                Else
                                    stringTable.AppendFormat("Получен ответ от {0} <br/>", rukfio)
                                End If
                            Else
                                If Not mailInSecondRow.IsnotesNull Then
                                    stringTable.AppendFormat("{0} получен ответ от {1}, который содержит следующие сведения: {2}<br/>", mailInSecondRow.receipt_date.ToShortDateString, rukfio, mailInSecondRow.notes)
                                Else
                                    stringTable.AppendFormat("{0} получен ответ от {1}<br/>", mailInSecondRow.receipt_date.ToShortDateString, rukfio)
                                End If
                            End If
                            lastrow = True
                        Else
                            If mailInSecondRow.Isreceipt_dateNull Then
                                If Not mailInSecondRow.IsnotesNull Then
                                    stringTable.AppendFormat("Получен ответ от {0}, который содержит следующие сведения: {1}<br/>", StringUtils.GetTextToPadezh(mailInSecondRow.sender, Padezh.Rod), mailInSecondRow.notes)
                                Else
                                    stringTable.AppendFormat("Получен ответ от {0} <br/>", StringUtils.GetTextToPadezh(mailInSecondRow.sender, Padezh.Rod))
                                End If
                            Else
                                If Not mailInSecondRow.IsnotesNull Then
                                    stringTable.AppendFormat("{0} получен ответ от {1}, который содержит следующие сведения: {2}<br/>", mailInSecondRow.receipt_date.ToShortDateString, StringUtils.GetTextToPadezh(mailInSecondRow.sender, Padezh.Rod), mailInSecondRow.notes)
                                Else
                                    stringTable.AppendFormat("{0} получен ответ от {1}<br/>", mailInSecondRow.receipt_date.ToShortDateString, StringUtils.GetTextToPadezh(mailInSecondRow.sender, Padezh.Rod))
                                End If
                            End If
                            ' Each branch sets the flag, so it is True whenever at least one reply
                            ' was written.
                            lastrow = True
                        End If
                    Next
                End If

                ' No reply: a centered dash cell completes the row. Otherwise only the open reply
                ' cell and the row are closed.
                If lastrow = False Then
                    stringTable.Append("<td align=""center"">—</td></tr>")
                Else
                    stringTable.Append("</td></tr>")
                End If
            Next
        End If
        ' Returns the same builder instance the caller passed in, now with the rows appended.
        GetTableFromMailInMaiOut = stringTable
    End Function

    ''' <summary>
    ''' Проверяет если ли собственные средства у должника, собираем сумму.
    ''' </summary>
    Private Function GetOwnFundsSum() As Double
        ' Loads the outcome transactions of the procedure that are classed as own funds.
        Dim ownFunds = AccountTransactionBO.GetOutcomeOwnFunds(ManProcID)
        ' The sum is kept in Decimal so that adding many amounts does not pick up binary rounding.
        ' It is converted to Double only on return.
        Dim ownFundsSum As Decimal = New Decimal(0)

        ' With no rows the loop does nothing and the result is 0.
        For Each item In ownFunds.AccountingOutcome
            ownFundsSum += item.amount
        Next

        ' Returns the magnitude of the signed total. Example: amounts -100 and 40 sum to -60, and
        ' 60 is returned.
        Return CDbl(Math.Abs(ownFundsSum))
    End Function


End Class
