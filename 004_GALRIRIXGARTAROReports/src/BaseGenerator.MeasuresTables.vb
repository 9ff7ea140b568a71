' Builds HTML table fragments, as strings, listing the measures taken in a procedure, one public
' function per table layout. Each function loads the procedure record for the inherited ManProcID
' through ManagerProcedureBO. It reads a JSON list of MeasureInfo from the first ManagerProcedure
' entry and sorts the measures into lists by exact ВидМеры text. It then writes fixed heading
' rows, each followed either by item rows from AddMeasureItemToTable or by one dash row. It ends
' with an "Иные меры" block completed by GetTableFromMailInMaiOut. No state is kept between calls,
' so every call queries the data layer again and returns a fresh string.
Imports Word = Microsoft.Office.Interop.Word
Imports Data = GALRIRIX.GARTARO.Data
Imports ParticipantType = GALRIRIX.GARTARO.Data.DataObjects.ParticipantType
Imports GalririxStringConstants = GALRIRIX.Commons.GalririxStringConstants
Imports ReportConstants = GALRIRIX.GARTARO.Reports.ReportConstants

Partial Public MustInherit Class BaseGenerator

#Region "Подготовка отчета"
#Region "Протокол собрания кредиторов"
#End Region 'Протокол собрания кредиторов
#End Region 'Подготовка отчета

#Region "Пера.Пры проведении анализа"
    ''' <summary>
    ''' получение меры выполнения задачи (табл. № 8 из письма РСО)
    ''' </summary>
    Public Function GetMeasuresForProvidingTableN() As String
        ' The result is built in one StringBuilder that AddMeasureItemToTable and
        ' GetTableFromMailInMaiOut append to directly. The order of Append calls is therefore the
        ' order of rows in the output: table tag, header, five sections, then closing tag.
        Dim result As New Text.StringBuilder

        'mixed+CHAR_SPACE+Admin_data_from_Mail_In_and_Mail_Out

        Dim mangProc = Data.BO.ManagerProcedureBO.GetByManProcId(ManProcID, Nothing)
        ' The empty list is only a starting value. It is replaced by the deserialized list when a
        ' procedure row exists, and stays empty otherwise.
        Dim measures As New List(Of GALRIRIX.GARTARO.Model.Procedures.MeasureInfo)
        ' There is one list per table section. What each list collects is decided only by the
        ' literal tested for it in the loop below, not by the variable name.
        Dim torg_soweshanie As New List(Of GALRIRIX.GARTARO.Model.Procedures.MeasureInfo)
        Dim sdelki_syrja_nedvig As New List(Of GALRIRIX.GARTARO.Model.Procedures.MeasureInfo)
        Dim obespechenie_sohrannosti As New List(Of GALRIRIX.GARTARO.Model.Procedures.MeasureInfo)
        Dim otstranenie_rydkomisio As New List(Of GALRIRIX.GARTARO.Model.Procedures.MeasureInfo)
        Dim other As New List(Of GALRIRIX.GARTARO.Model.Procedures.MeasureInfo)


        ' Only the first ManagerProcedure row (index 0) is read; any further rows are ignored.
        ' With no rows, every list stays empty and every section gets a dash row.
        If (mangProc.ManagerProcedure.Count > 0) Then
            ' The measure field holds the measures as a JSON array of MeasureInfo objects in text
            ' form.
            measures = Newtonsoft.Json.JsonConvert.DeserializeObject(Of List(Of GALRIRIX.GARTARO.Model.Procedures.MeasureInfo))(mangProc.ManagerProcedure(0).measure)

            ' A JSON literal null deserializes to Nothing. This check then leaves all lists empty
            ' instead of failing in the loop.
            If Not measures Is Nothing Then
                For Each measure As GALRIRIX.GARTARO.Model.Procedures.MeasureInfo In measures
                    ' Equals here is an exact, case-sensitive comparison, so the kind text must
                    ' match character for character. ВидМеры must not be Nothing, because Equals
                    ' is called on it. The five literals differ, so a measure goes into at most
                    ' one list, and measures of any other kind are dropped. Within a list, the
                    ' JSON order is kept.
                    If measure.ВидМеры.Equals("Совершение должником сделок с имуществом с письменного согласия ВУ") Then
                        sdelki_syrja_nedvig.Add(measure)
                    End If

                    If measure.ВидМеры.Equals("Требования, предъявляемые в АС, о признании недействительности сделок") Then
                        torg_soweshanie.Add(measure)
                    End If

                    If measure.ВидМеры.Equals("Ходатайства перед АС о доп. мерах по обеспечению сохранности имущества") Then
                        obespechenie_sohrannosti.Add(measure)
                    End If

                    If measure.ВидМеры.Equals("Ходатайства в АС об отстранении руководителя должника от должности") Then
                        otstranenie_rydkomisio.Add(measure)
                    End If

                    ' "Иные меры" measures are not given a dash row when absent. Instead, their
                    ' count decides the arguments passed to GetTableFromMailInMaiOut below.
                    If measure.ВидМеры.Equals("Иные меры") Then
                        other.Add(measure)
                    End If
                Next

            End If
        End If

        '-------------------------Начинаем формировать таблицу ---------------------------------
        result.Append("<table border=""1"" width=""100%"" cellpadding=""3"" cellspacing=""0"">")
        ' The header row gives the two columns, measure and result, each at 50% width, matching
        ' every row below.
        result.Append("<tr align=""center""><td width=""50%"" align=""center"">Меры</td><td width=""50%"" align=""center"">Итоги реализации мер</td></tr>")


        '1
        result.Append("<tr><td width=""50%"">Совершение должником сделок с&#xA0;имуществом с&#xA0;письменного согласия временного управляющего:</td><td width=""50%"" align=""center""></td></tr>")
        ' The heading row above is always written. When the list has items, AddMeasureItemToTable
        ' appends their rows right after it. Otherwise a single dash row is written, so no section
        ' is left without a body row.
        If sdelki_syrja_nedvig.Count > 0 Then
            AddMeasureItemToTable(sdelki_syrja_nedvig, result)
        Else

            ' The dash row fills both columns, so the row shape matches the header.
            result.Append("<tr><td width=""50%"" align=""center"">—</td><td width=""50%"" align=""center"">—</td></tr>")

        End If

        '2
        result.Append("<tr><td width=""50%"">Требования, предъявленные в&#xA0;арбитражный суд, о&#xA0;признании недействительности сделок и&#xA0;решений, а&#xA0;также требований о&#xA0;применении последствий недействительности ничтожных сделок, заключенных или исполненных должником (суть требования):</td><td align=""center""></td></tr>")
        ' Same heading-then-items-or-dash pattern, here for the invalidity claims collected under
        ' the "Требования, предъявляемые в АС…" kind.
        If torg_soweshanie.Count > 0 Then
            AddMeasureItemToTable(torg_soweshanie, result)
        Else
            result.Append("<tr><td width=""50%"" align=""center"">—</td><td width=""50%"" align=""center"">—</td></tr>")
        End If

        '3
        result.Append("<tr><td width=""50%"">Ходатайства перед арбитражным судом о&#xA0;дополнительных мерах по&#xA0;обеспечению сохранности имущества:</td><td align=""center""></td></tr>")
        ' Items of the "Ходатайства перед АС о доп. мерах…" kind, or a dash row when there are
        ' none.
        If obespechenie_sohrannosti.Count > 0 Then
            AddMeasureItemToTable(obespechenie_sohrannosti, result)
        Else
            result.Append("<tr><td width=""50%"" align=""center"">—</td><td width=""50%"" align=""center"">—</td></tr>")
        End If

        '4
        result.Append("<tr><td width=""50%"">Ходатайства в&#xA0;арбитражный суд об&#xA0;отстранении руководителя должника от&#xA0;должности:</td><td align=""center""></td></tr>")
        ' Items of the kind about removing the debtor's head from office, or a dash row when there
        ' are none.
        If otstranenie_rydkomisio.Count > 0 Then
            AddMeasureItemToTable(otstranenie_rydkomisio, result)
        Else
            result.Append("<tr><td width=""50%"" align=""center"">—</td><td width=""50%"" align=""center"">—</td></tr>")
        End If

        '5
        result.Append("<tr><td width=""50%"">Иные меры</td><td align=""center""></td></tr>")
        ' The flag starts True and is cleared only when at least one "Иные меры" measure exists.
        Dim labelMailOutMigit_IsRequired As Boolean = True
        ' Unlike the sections above, an empty "Иные меры" list writes no dash row here. What
        ' follows the heading is left to GetTableFromMailInMaiOut.
        If other.Count > 0 Then
            labelMailOutMigit_IsRequired = False
            AddMeasureItemToTable(other, result)
        End If

        ' This is called before the closing tag, so anything it appends stays inside the table.
        ' For example, with no other measures it receives (result, 0, True); with three it
        ' receives (result, 3, False), after their three sets of rows are already written.
        GetTableFromMailInMaiOut(result, other.Count, labelMailOutMigit_IsRequired)

        ' The closing tag must come last. Anything appended after it would fall outside the table.
        result.Append("</table>")


        Return result.ToString
    End Function

    ''' <summary>
    ''' This layout begins with six fixed rows whose result column is always a dash. They do not
    ''' depend on any data, which is why the table is opened before the procedure is loaded. Three
    ''' data sections follow: invalidity claims, refusal to perform the debtor's deals, then "Иные
    ''' меры".
    ''' </summary>
    Public Function GetMeasuresForProvidingTableVU() As String
        Dim result As New Text.StringBuilder

        result.Append("<table border=""1"" width=""100%"" cellpadding=""3"" cellspacing=""0"">")
        ' &#xA0; is a non-breaking space, so a short preposition stays on the same line as the
        ' next word when the cell text wraps.
        result.Append("<tr><td width=""50%"">Проведение инвентаризации имущества</td><td  width=""50%"" align=""center"">—</td></tr>")
        result.Append("<tr><td width=""50%"">Сведения о&#xA0;собрании кредиторов, утвердившем план внешнего управляющего</td><td width=""50%"" align=""center"">—</td></tr>")
        result.Append("<tr><td width=""50%"">Совершение крупных сделок, а&#xA0;также сделок, в&#xA0;совершении которых имеется заинтересованность, с&#xA0;согласия собрания кредиторов (комитета) кредиторов</td><td width=""50%"" align=""center"">—</td></tr>")
        result.Append("<tr><td width=""50%"">Совершение сделок по&#xA0;продаже заложенного имущества с&#xA0;согласия кредиторов</td><td width=""50%"" align=""center"">—</td></tr>")
        result.Append("<tr><td width=""50%"">Совершение сделок, перечисленных в&#xA0;п. 4&#xA0;ст. 101&#xA0;Федерального закона &laquo;О&#xA0;несостоятельности (банкротстве)&raquo;</td><td width=""50%"" align=""center"">—</td></tr>")
        result.Append("<tr><td width=""50%"">Совершение сделок, не&#xA0;включенных в&#xA0;план внешнего управления, влекущих увеличение задолженности должника на&#xA0;20%, с&#xA0;согласия собрания (комитета) кредиторов</td><td width=""50%"" align=""center"">—</td></tr>")

        ' The same load and first-row rule as in GetMeasuresForProvidingTableN apply here.
        Dim mangProc = Data.BO.ManagerProcedureBO.GetByManProcId(ManProcID, Nothing)
        Dim measures As New List(Of GALRIRIX.GARTARO.Model.Procedures.MeasureInfo)
        ' In this function this list collects the invalidity-claims kind (see the loop), and its
        ' items go under the invalidity-claims heading.
        Dim obespechenie_sohrannosti As New List(Of GALRIRIX.GARTARO.Model.Procedures.MeasureInfo)
        Dim Otkaz_ot_ispolneniya As New List(Of GALRIRIX.GARTARO.Model.Procedures.MeasureInfo)
        Dim other As New List(Of GALRIRIX.GARTARO.Model.Procedures.MeasureInfo)

        If (mangProc.ManagerProcedure.Count > 0) Then
            measures = Newtonsoft.Json.JsonConvert.DeserializeObject(Of List(Of GALRIRIX.GARTARO.Model.Procedures.MeasureInfo))(mangProc.ManagerProcedure(0).measure)

            If Not measures Is Nothing Then
                For Each measure As GALRIRIX.GARTARO.Model.Procedures.MeasureInfo In measures
                    ' Only three kinds are matched here. Any other ВидМеры, such as the
                    ' property-preservation or ВУ-consent kinds used by
                    ' GetMeasuresForProvidingTableN, is skipped.
                    If measure.ВидМеры.Equals("Требования, предъявляемые в АС, о признании недействительности сделок") Then
                        obespechenie_sohrannosti.Add(measure)
                    End If


                    ' The kind "Отказ от исполнения сделок должника" uses the same literal as in
                    ' GetMeasuresForProvidingTableRD, so one stored measure of this kind shows in
                    ' either layout.
                    If measure.ВидМеры.Equals("Отказ от исполнения сделок должника") Then
                        Otkaz_ot_ispolneniya.Add(measure)
                    End If


                    If measure.ВидМеры.Equals("Иные меры") Then
                        other.Add(measure)
                    End If
                Next

            End If
        End If

        ' Требования, предъявляемые в арбитражный суд, о признании недействительности сделок и решений, 
        'а также требований о применении последствий недействительности ничтожных сделок, 
        'заключенных или исполненных должником
        '(сведения указываются согласно реквизиту #1.6 информации из опорного ПО):
        result.Append("<tr><td width=""50%"">Требования, предъявляемые в&#xA0;арбитражный суд, о&#xA0;признании недействительности сделок и&#xA0;решений, а&#xA0;также требований о&#xA0;применении последствий недействительности ничтожных сделок, заключенных или исполненных должником:</td><td align=""center"" width=""50%""></td></tr>")
        ' The heading is always written, then either the item rows or one dash row.
        If obespechenie_sohrannosti.Count > 0 Then
            AddMeasureItemToTable(obespechenie_sohrannosti, result)
        Else
            result.Append("<tr><td width=""50%"" align=""center"">—</td><td width=""50%"" align=""center"">—</td></tr>")
        End If


        ' Отказ от исполнения договоров и иных сделок должника в соответствии со ст. 102 Федерального закона 
        ' «О несостоятельности (банкротстве)». Если осуществляется, указать сведения согласно реквизиту #1.55 информации из опорного ПО:
        result.Append("<tr><td width=""50%"">Отказ от&#xA0;исполнения договоров и&#xA0;иных сделок должника в&#xA0;соответствии со&#xA0;ст. 102&#xA0;Федерального закона &laquo;О&#xA0;несостоятельности (банкротстве)»:</td><td align=""center"" width=""50%""></td></tr>")

        ' Same pattern for the refusal section. For example, two matching measures give two item
        ' sets, and none gives a dash row.
        If Otkaz_ot_ispolneniya.Count > 0 Then
            AddMeasureItemToTable(Otkaz_ot_ispolneniya, result)
        Else
            result.Append("<tr><td width=""50%"" align=""center"">—</td><td width=""50%"" align=""center"">—</td></tr>")
        End If

        ' This is a fixed row with a dash result, not filled from data. It sits between the
        ' refusal section and "Иные меры".
        result.Append("<tr><td width=""50%"">Решения, влекущие увеличение расходов должника, не&#xA0;предусмотренных планом внешнего управления</td><td width=""50%"" align=""center"">—</td></tr>")
        ' Иные меры
        result.Append("<tr><td width=""50%"">Иные меры</td><td width=""50%"" align=""center""></td></tr>")
        ' Same rule as in GetMeasuresForProvidingTableN: True only while there are no "Иные меры"
        ' measures.
        Dim labelMailOutMigit_IsRequired As Boolean = True
        If other.Count > 0 Then
            labelMailOutMigit_IsRequired = False
            AddMeasureItemToTable(other, result)
        End If
        ' Placed before the closing tag so its rows stay inside the table.
        GetTableFromMailInMaiOut(result, other.Count, labelMailOutMigit_IsRequired)

        result.Append("</table>")


        Return result.ToString
    End Function

    ''' <summary>
    ''' This layout handles six kinds and writes five data sections, each with a dash-row fallback.
    ''' The "Иные меры" block has no dash row, and the flag passed to GetTableFromMailInMaiOut is
    ''' always False.
    ''' </summary>
    Public Function GetMeasuresForProvidingTableRD() As String
        Dim result As New Text.StringBuilder
        'mixed+CHAR_SPACE+Admin_data_from_Mail_In_and_Mail_Out

        Dim mangProc = Data.BO.ManagerProcedureBO.GetByManProcId(ManProcID, Nothing)
        Dim measures As New List(Of GALRIRIX.GARTARO.Model.Procedures.MeasureInfo)
        ' Each list is filled in the loop below and written under the heading of the same order
        ' further down.
        Dim sdelki_syrja_nedvig As New List(Of GALRIRIX.GARTARO.Model.Procedures.MeasureInfo)
        Dim torg_soweshanie As New List(Of GALRIRIX.GARTARO.Model.Procedures.MeasureInfo)
        Dim delo_vtret As New List(Of GALRIRIX.GARTARO.Model.Procedures.MeasureInfo)
        Dim obespechenie_sohrannosti As New List(Of GALRIRIX.GARTARO.Model.Procedures.MeasureInfo)
        Dim Otkaz_ot_ispolneniya As New List(Of GALRIRIX.GARTARO.Model.Procedures.MeasureInfo)
        Dim other As New List(Of GALRIRIX.GARTARO.Model.Procedures.MeasureInfo)

        If (mangProc.ManagerProcedure.Count > 0) Then
            measures = Newtonsoft.Json.JsonConvert.DeserializeObject(Of List(Of GALRIRIX.GARTARO.Model.Procedures.MeasureInfo))(mangProc.ManagerProcedure(0).measure)

            If Not measures Is Nothing Then
                For Each measure As GALRIRIX.GARTARO.Model.Procedures.MeasureInfo In measures
                    ' This literal ends in ФУ, not ВУ, so measures stored with the ВУ wording used
                    ' by GetMeasuresForProvidingTableN do not appear in this table.
                    If measure.ВидМеры.Equals("Совершение должником сделок с имуществом с письменного согласия ФУ") Then
                        sdelki_syrja_nedvig.Add(measure)
                    End If

                    If measure.ВидМеры.Equals("Требования, предъявляемые в АС, о признании недействительности сделок") Then
                        torg_soweshanie.Add(measure)
                    End If
                    ' Measures of this kind go into the third-party-participation section.
                    If measure.ВидМеры.Equals("Участие ФУ в качестве третьего лица, на стороне должника") Then
                        delo_vtret.Add(measure)
                    End If
                    ' This literal differs from the one in GetMeasuresForProvidingTableN
                    ' ("Ходатайства перед АС о доп. мерах…"), so the two layouts pick up different
                    ' records.
                    If measure.ВидМеры.Equals("Ходатайства о принятии мер по обеспечению сохранности имущества") Then
                        obespechenie_sohrannosti.Add(measure)
                    End If
                    If measure.ВидМеры.Equals("Отказ от исполнения сделок должника") Then
                        Otkaz_ot_ispolneniya.Add(measure)
                    End If
                    If measure.ВидМеры.Equals("Иные меры") Then
                        other.Add(measure)
                    End If
                Next

            End If
        End If

        '-------------------------Начинаем формировать таблицу ---------------------------------
        result.Append("<table border=""1"" width=""100%"" cellpadding=""3"" cellspacing=""0"">")
        ' Unlike GetMeasuresForProvidingTableN, the alignment is set on the row, not on each cell.
        result.Append("<tr align=""center""><td width=""50%"">Меры</td><td width=""50%"">Итоги реализации мер</td></tr>")

        '1. Пункт "Совершение должником сделок с имуществом с письменного согласия ФУ" формируется 
        '  благодаря внесению в форму отчета информации, указываемой согласно реквизитам #8.12 #0.23.3 
        result.Append("<tr><td width=""50%"">Совершение должником сделок с&#xA0;имуществом с&#xA0;письменного согласия финансового управляющего:</td><td width=""50%"" align=""center""></td></tr>")
        ' The heading is always written, then either the ФУ-consent items or one dash row.
        If sdelki_syrja_nedvig.Count > 0 Then
            AddMeasureItemToTable(sdelki_syrja_nedvig, result)
        Else
            result.Append("<tr><td width=""50%"" align=""center"">—</td><td width=""50%"" align=""center"">—</td></tr>")
        End If

        '2.	«Заявления, предъявленные в арбитражный суд, о признании недействительными сделок по основаниям, предусмотренным статьями 61.2 и 61.3 Федерального закона «О несостоятельности (банкротстве)» от 26.10.2002 г. № 127-ФЗ, а также сделок, совершенных с нарушением Федерального закона «О несостоятельности (банкротстве)» от 26.10.2002 г. № 127-ФЗ (суть требования)». Возможное число сведений 0 и более согласно реквизиту #4.2. информации из опорного ПО 
        result.Append("<tr><td width=""50%"">Заявления, предъявленные в&#xA0;арбитражный суд, о&#xA0;признании недействительными сделок по&#xA0;основаниям, предусмотренным статьями 61.2 и&#xA0;61.3 Федерального закона &laquo;О&#xA0;несостоятельности (банкротстве)&raquo; от&#xA0;26.10.2002 г. № 127-ФЗ, а&#xA0;также сделок, совершенных с&#xA0;нарушением Федерального закона &laquo;О&#xA0;несостоятельности (банкротстве)&raquo; от&#xA0;26.10.2002 г. № 127-ФЗ (суть требования):</td><td width=""50%"" align=""center"">—</td></tr>")
        ' The heading row for this section already carries a dash in its result column. The item
        ' rows, or another dash row, follow it.
        If torg_soweshanie.Count > 0 Then
            AddMeasureItemToTable(torg_soweshanie, result)
        Else
            result.Append("<tr><td width=""50%"" align=""center"">—</td><td width=""50%"" align=""center"">—</td></tr>")
        End If

        ' 2	«Информация об участии финансового управляющего в качестве третьего лица, не заявляющего самостоятельных требований относительно предмета спора, на стороне должника в судах по спорам, касающимся имущества». Если сведения имеются, то для каждого дела по спорам, касающимся имущества должника – гражданина, в котором финансовый управляющий истребует или сохраняет в конкурсной массе выделяется сведение, в последовательности согласно реквизиту #0.17.1 информации из опорного ПО
        result.Append("<tr><td width=""50%"">Информация об&#xA0;участии финансового управляющего в&#xA0;качестве третьего лица, не&#xA0;заявляющего самостоятельных требований относительно предмета спора, на&#xA0;стороне должника в&#xA0;судах по&#xA0;спорам, касающимся имущества:</td><td width=""50%"" align=""center""></td></tr>")
        ' Items for participation as a third party, or a dash row when there are none.
        If delo_vtret.Count > 0 Then
            AddMeasureItemToTable(delo_vtret, result)
        Else
            result.Append("<tr><td width=""50%"" align=""center"">—</td><td width=""50%"" align=""center"">—</td></tr>")
        End If

        ' 3	Ходатайства перед арбитражным судом о принятии мер по обеспечению сохранности имущества должника, а также 
        ' 4	Отмена таких мер. Если сведения имеются, то каждое ходатайство о принятии мер по обеспечению сохранности имущества 
        'должника, а также об отмене таких мер выделяется «сведение»  по аналогии с предыдущим 
        '(сведения указываются согласно реквизиту #2.17.4 информации из опорного ПО)
        result.Append("<tr><td width=""50%"">Ходатайства перед арбитражным судом о&#xA0;принятии мер по&#xA0;обеспечению сохранности имущества должника, а также об отмене таких мер:</td><td width=""50%"" align=""center""></td></tr>")
        ' Items for property-preservation motions, or a dash row when there are none.
        If obespechenie_sohrannosti.Count > 0 Then
            AddMeasureItemToTable(obespechenie_sohrannosti, result)
        Else
            result.Append("<tr><td width=""50%"" align=""center"">—</td><td width=""50%"" align=""center"">—</td></tr>")
        End If

        ' 5	Отказ от исполнения сделок должника, заявленный в порядке, установленном Федеральным законом 
        ' 6	«О несостоятельности (банкротстве)» от 26.10.2002 г. № 127-ФЗ; в количестве согласно реквизиту 
        ' #2.2.55 информации из опорного ПО (реквизит #2.58.4 информации из опорного ПО	
        result.Append("<tr><td width=""50%"">Отказ от&#xA0;исполнения сделок должника, заявленный в&#xA0;порядке, установленном Федеральным законом «О&#xA0;несостоятельности (банкротстве)» от&#xA0;26.10.2002 г. № 127-ФЗ:</td><td width=""50%"" align=""center""></td></tr>")

        ' Items for refusal of the debtor's deals, or a dash row when there are none.
        If Otkaz_ot_ispolneniya.Count > 0 Then
            AddMeasureItemToTable(Otkaz_ot_ispolneniya, result)
        Else
            result.Append("<tr><td width=""50%"" align=""center"">—</td><td width=""50%"" align=""center"">—</td></tr>")
        End If

        ' 7	Иные меры с указанием ФИО, адреса регистрации, сроков регистрации и сведений о получении документации от управляющего сведение по аналогии с пунктом №1

        result.Append("<tr><td width=""50%"">Иные меры</td><td width=""50%"" align=""center""></td></tr>")
        ' No flag is tracked here. Other measures only add their rows, and nothing is written when
        ' the list is empty.
        If other.Count > 0 Then
            AddMeasureItemToTable(other, result)
        End If
        ' False is passed whatever the count, so this call gets the same third argument with zero
        ' or many other measures. Only the count varies.
        GetTableFromMailInMaiOut(result, other.Count, False)

        result.Append("</table>")

        Return result.ToString
    End Function

    ''' <summary>
    ''' This is the shortest layout: two data sections with dash-row fallbacks, then "Иные меры".
    ''' Its own header captions are "Принятые меры" and "Результаты".
    ''' </summary>
    Public Function GetMeasuresForProvidingTableRI() As String
        Dim result As New Text.StringBuilder
        'mixed+CHAR_SPACE+Admin_data_from_Mail_In_and_Mail_Out

        Dim mangProc = Data.BO.ManagerProcedureBO.GetByManProcId(ManProcID, Nothing)
        Dim measures As New List(Of GALRIRIX.GARTARO.Model.Procedures.MeasureInfo)
        Dim torg_soweshanie As New List(Of GALRIRIX.GARTARO.Model.Procedures.MeasureInfo)
        Dim Vedenie_v_sydax As New List(Of GALRIRIX.GARTARO.Model.Procedures.MeasureInfo)
        Dim other As New List(Of GALRIRIX.GARTARO.Model.Procedures.MeasureInfo)

        ' The same load and first-row rule apply as in the other functions.
        If (mangProc.ManagerProcedure.Count > 0) Then
            measures = Newtonsoft.Json.JsonConvert.DeserializeObject(Of List(Of GALRIRIX.GARTARO.Model.Procedures.MeasureInfo))(mangProc.ManagerProcedure(0).measure)

            If Not measures Is Nothing Then
                For Each measure As GALRIRIX.GARTARO.Model.Procedures.MeasureInfo In measures
                    ' Only the invalidity-claims kind, the court-cases kind and "Иные меры" are
                    ' matched here. Measures of every other kind are left out of this table.
                    If measure.ВидМеры.Equals("Требования, предъявляемые в АС, о признании недействительности сделок") Then
                        torg_soweshanie.Add(measure)
                    End If

                    If measure.ВидМеры.Equals("Ведение в судах дел по имуществу гражданина") Then
                        Vedenie_v_sydax.Add(measure)
                    End If

                    If measure.ВидМеры.Equals("Иные меры") Then
                        other.Add(measure)
                    End If
                Next

            End If
        End If

        '-------------------------Начинаем формировать таблицу ---------------------------------
        result.Append("<table  border=""1"" width=""100%"" cellpadding=""3"" cellspacing=""0"">")
        ' The header captions here differ from the other layouts, but the column widths match.
        result.Append("<tr><td width=""50%"" align=""center"">Принятые меры</td><td width=""50%"" align=""center"">Результаты</td></tr>")

        '3.	Требования, предъявляемые в арбитражный суд, о признании недействительности сделок и решений, а также требований о применении последствий недействительности ничтожных сделок, заключенных или исполненных должником; сведение формируется согласно реквизиту #1.6 информации из опорного ПО

        result.Append("<tr><td width=""50%"">Требования, предъявляемые в арбитражный суд, о признании недействительности сделок и решений, а также требований о применении последствий недействительности ничтожных сделок, заключенных или исполненных должником:</td><td align=""center""></td></tr>")

        ' The heading is always written, then either the invalidity-claim items or one dash row.
        If torg_soweshanie.Count > 0 Then
            AddMeasureItemToTable(torg_soweshanie, result)
        Else
            result.Append("<tr><td width=""50%"" align=""center"">—</td><td width=""50%"" align=""center"">—</td></tr>")
        End If

        '9.	Ведение в судах дел об истребовании или о передаче имущества гражданина либо в пользу гражданина; сведения указываются согласно реквизитам #43 и #44 информации из опорного ПО.
        result.Append("<tr><td width=""50%"">Ведение в судах дел об истребовании или о передаче имущества гражданина либо в пользу гражданина:</td><td align=""center""></td></tr>")
        ' Items for court cases over the citizen's property, or a dash row when there are none.
        If Vedenie_v_sydax.Count > 0 Then
            AddMeasureItemToTable(Vedenie_v_sydax, result)
        Else
            result.Append("<tr><td width=""50%"" align=""center"">—</td><td width=""50%"" align=""center"">—</td></tr>")
        End If


        result.Append("<tr><td width=""50%"">Иные меры: </td><td align=""center""></td></tr>")

        ' As in GetMeasuresForProvidingTableRD, an empty list writes nothing here.
        If other.Count > 0 Then
            AddMeasureItemToTable(other, result)
        End If
        ' False is passed whatever the count. The call comes before the closing tag so its output
        ' stays inside the table.
        GetTableFromMailInMaiOut(result, other.Count, False)

        result.Append("</table>")


        ' Returns the complete table markup from the opening to the closing table tag.
        Return result.ToString
    End Function

#End Region

End Class
