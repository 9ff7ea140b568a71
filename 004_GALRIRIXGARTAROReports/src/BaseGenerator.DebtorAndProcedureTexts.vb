' Builds Russian-language text fragments for generated documents: a debtor identity line, a
' sentence describing the court act that opened the procedure and appointed the manager, and HTML
' list items naming that act as an attachment, plus two membership tests on document IDs. The
' procedure and debtor texts read only the first row of ManagerProcedureCache and DeptorCache.
' When the procedure cache is empty, those two methods return Nothing instead of text. Court-act
' wording comes from the class's AppendDefinition and GetManagerName, and case inflection from
' StringUtils.GetTextToPadezh.
Imports System.Text
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Model
Imports GALRIRIX.GARTARO.Model.Constants
Imports GALRIRIX.GARTARO.Data.Dao
Imports GALRIRIX.Commons
Imports GALRIRIX.GARTARO.Common.Constants
Imports Word = Microsoft.Office.Interop.Word
Imports microsoft.office.interop.word
Imports GARTARO.FM
Imports FileMagic = GALRIRIX.GARTARO.Common.FileMagic
Imports System.Web



Partial Public MustInherit Class BaseGenerator


#Region "Utility functions"


    ''' <summary>
    ''' Возвращает строку в формате: Фамилия Имя Отчество (дата рождения: 01.01.2000г., место рождения: , СНИЛС , ИНН , место жительства: почтовый индекс, регион, город, адрес)
    ''' </summary>
    ''' <param name="deptorRow"></param>
    ''' <param name="isRI"></param>
    ''' <returns></returns>
    Private Function DeptorName(ByVal deptorRow As DeptorDS.DeptorRow, ByVal isRI As Boolean, ByVal isMessageToKommersant As Boolean) As String

        'Выводим в таком формате: Фамилия Имя Отчество (дата рождения: 01.01.2000г., место рождения: , СНИЛС , ИНН , место жительства: почтовый индекс, регион, город, адрес)
        Dim FirstName As String = StringUtils.FullName(ManagerProcedureBO.CheckDBNull(deptorRow, "first_name", String.Empty), ManagerProcedureBO.CheckDBNull(deptorRow, "middle_name", String.Empty), ManagerProcedureBO.CheckDBNull(deptorRow, "last_name", String.Empty))
        ' isRI keeps the name in the nominative; any other caller gets the genitive.
        Dim padez As Padezh = IIf(isRI = True, Padezh.Nominative, Padezh.Genetiv)
        'Выводим Фамилия И.О. (ДР, СНИЛС, ИНН ...)
        Dim str As New System.Text.StringBuilder
        ' An empty composed name is replaced by an underscore blank before case conversion, so the
        ' output always has something in the name position.
        str.Append(StringUtils.GetTextToPadezh(IIf(FirstName = String.Empty, "____________", FirstName).ToString, padez))
        ' Each CheckDBNull call gets an underscore fallback, so a missing field leaves a fill-in
        ' line. The literal "г." is appended after the birth date even when the date is that
        ' blank.
        str.Append(" (дата рождения: ").Append(ManagerProcedureBO.CheckDBNull(deptorRow, "date_birth", "____________"))
        str.Append("г., место рождения: ").Append(ManagerProcedureBO.CheckDBNull(deptorRow, "place_birth", "____________"))
        str.Append(", СНИЛС ").Append(ManagerProcedureBO.CheckDBNull(deptorRow, "snils", "________________"))
        str.Append(", ИНН ").Append(ManagerProcedureBO.CheckDBNull(deptorRow, "inn", "____________"))

        ' The registered address counts as empty only when all four parts are null or empty. If
        ' any one part is filled, the full formatted address is used.
        Dim IsActualAddressIsEmpty As Boolean = String.IsNullOrEmpty(deptorRow.post_index) AndAlso String.IsNullOrEmpty(deptorRow.region1) AndAlso String.IsNullOrEmpty(deptorRow.city) AndAlso String.IsNullOrEmpty(deptorRow.a_address)
        ' Messages to Kommersant get a neutral label. Otherwise the label follows the same
        ' emptiness test as the value, so "фактическое" always pairs with region2 and the
        ' registration label with the composed address.
        If isMessageToKommersant Then
            str.Append(", место жительства: ")
        Else
            str.Append(IIf(IsActualAddressIsEmpty, ", фактическое место жительства: ", ", регистрация по месту жительства: "))
        End If
        If IsActualAddressIsEmpty Then
            ' With no registered address parts, region2 is written as the residence text.
            str.Append(deptorRow.region2)
        Else
            str.Append(StringUtils.Address(deptorRow.post_index, deptorRow.region1, deptorRow.city, deptorRow.a_address, StringUtils.AddressForm.Full))
        End If

        ' The parenthesis is closed with a trailing space so the caller can append the next words
        ' directly.
        DeptorName = (str.Append(") ").ToString)
    End Function

    Private Function IsDocumentOfFirstGroup(ByVal documentID As Guid) As Boolean
        ' The list is rebuilt on every call. Array.IndexOf compares Guids by value and returns -1
        ' when the ID is absent.
        Dim documents As Guid() = {Util.ConvertLongToGuid(10005), Util.ConvertLongToGuid(10460), Util.ConvertLongToGuid(10468), Util.ConvertLongToGuid(10517), Util.ConvertLongToGuid(10518), Util.ConvertLongToGuid(10054), Util.ConvertLongToGuid(10515), Util.ConvertLongToGuid(10516)}
        Return Array.IndexOf(documents, documentID) > -1
    End Function

    Private Function IsDocumentOfSecondGroup(ByVal documentID As Guid) As Boolean
        ' This works the same way as the first group; none of its values appear in that group.
        Dim documents As Guid() = {Util.ConvertLongToGuid(427), Util.ConvertLongToGuid(10523), Util.ConvertLongToGuid(10524), Util.ConvertLongToGuid(426), Util.ConvertLongToGuid(10401), Util.ConvertLongToGuid(10413), Util.ConvertLongToGuid(10414), Util.ConvertLongToGuid(10415), Util.ConvertLongToGuid(10437)}
        Return Array.IndexOf(documents, documentID) > -1
    End Function

    ''' <summary>
    ''' Возвращает строку с описанием судебного акта о введении процедуры и утверждении управляющего.
    ''' </summary>
    ''' <returns></returns>
    Private Function GetProcedureDescription() As String
        ' An empty procedure cache yields Nothing, which callers must handle. Only the first
        ' procedure row and the first debtor row are used.
        If ManagerProcedureCache.ManagerProcedure.Count > 0 Then
            Dim managerKind As String
            Dim deptorRow As DeptorDS.DeptorRow
            Dim text As New System.Text.StringBuilder
            deptorRow = DeptorCache.Deptor(0)
            Dim courtName As String
            Dim procedureRow As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureCache.ManagerProcedure(0)
            ' The court name is the lastname of the contact referenced by the procedure's
            ' contact_id, put into the genitive to follow "Решением"/"Определением".
            courtName = StringUtils.GetTextToPadezh(ContactBO.GetById(procedureRow.contact_id, Nothing).Contact(0).lastname, Padezh.Genetiv)
            Dim procedureText, preposition, deptorFullName As String
            Dim padez As Padezh

            ' Bankruptcy and asset-realisation procedures are opened by a decision ("Решением");
            ' every other short name, including unknown ones, gets a determination
            ' ("Определением").
            Select Case procedureRow.p_shortname.ToLower
                Case "кп", "кпс", "од", "одс", "ри"
                    text.Append("Решением ")
                Case Else
                    text.Append("Определением ")
            End Select
            text.Append(courtName)
            ' ToShortDateString follows the current culture, so the date format depends on the
            ' machine running the generator.
            text.Append(" от ").Append(procedureRow.procedure_start.ToShortDateString & "г.")
            text.Append(" по делу № ").Append(procedureRow.verdict_def_id)

            procedureText = String.Empty
            managerKind = String.Empty
            preposition = " "
            ' A short name matching no case leaves procedureText and managerKind empty and the
            ' preposition as a single space, so the sentence still joins without doubled words.
            Select Case procedureRow.p_shortname.ToLower
                Case "кп", "кпс"
                    procedureText = " признано несостоятельным (банкротом), открыто конкурсное производство. "
                    managerKind = "Конкурсным"
                Case "од", "одс"
                    procedureText = " признано несостоятельным (банкротом) по упрощенной процедуре отсутствующего должника, открыто конкурсное производство. "
                    managerKind = "Конкурсным"
                Case "н", "нс"
                    procedureText = " введена процедура наблюдения. "
                    managerKind = "Временным"
                    preposition = " в отношении "
                Case "ву", "вус"
                    procedureText = " введена процедура внешнего управления. "
                    managerKind = "Внешним"
                    preposition = " в отношении "
                Case "рд"
                    procedureText = " введена процедура реструктуризации долгов. "
                    managerKind = "Финансовым"
                    preposition = " в отношении "
                Case "ри"
                    ' A sex value of 0 selects the feminine wording; any other value selects the
                    ' masculine.
                    procedureText = IIf(DeptorCache.Deptor(0).sex = 0, " признана несостоятельной", " признан несостоятельным") + " (банкротом) и введена процедура реализации имущества. "
                    managerKind = "Финансовым"
            End Select
            text.Append(preposition)

            ' For "рд" and "ри" the debtor's personal name is printed, nominative for "ри" and
            ' genitive for "рд". Other procedures print the name field unchanged.
            If procedureRow.p_shortname.ToLower = "рд" Or procedureRow.p_shortname.ToLower = "ри" Then
                deptorFullName = StringUtils.FullName(ManagerProcedureBO.CheckDBNull(deptorRow, "first_name", String.Empty), ManagerProcedureBO.CheckDBNull(deptorRow, "middle_name", String.Empty), ManagerProcedureBO.CheckDBNull(deptorRow, "last_name", String.Empty))
                padez = IIf(procedureRow.p_shortname.ToLower = "ри", Padezh.Nominative, Padezh.Genetiv)
                text.Append(StringUtils.GetTextToPadezh(IIf(deptorFullName = String.Empty, "____________", deptorFullName).ToString, padez))
            Else
                ' Organisation-style procedures print the stored name as is, with no case
                ' conversion.
                text.Append(deptorRow.name)
            End If
            text.Append(procedureText)

            ' When appointFoundation is set, the same act appointed the manager, so the
            ' capitalised kind starts the next sentence, e.g. "...открыто конкурсное производство.
            ' Конкурсным управляющим утвержден ...". Otherwise a separate determination is cited
            ' with its own date and verdict_id, and the kind is lowercased.
            If procedureRow.appointFoundation Then
                text.Append(managerKind)
            Else
                text.Append("Определением ").Append(courtName)
                text.Append(" от ").Append(procedureRow.assigned_manager_date.ToShortDateString & "г.")
                text.Append(" по делу № ").Append(procedureRow.verdict_id)
                text.Append(" " & managerKind.ToLower)
            End If
            ' For short name "Н" without appointFoundation, the result is "Определением <court> от
            ' <date>г. по делу № <def> в отношении <name> введена процедура наблюдения.
            ' Определением <court> от <date>г. по делу № <id> временным управляющим утвержден
            ' <manager>."
            text.Append(" управляющим утвержден ").Append(GetManagerName(False)).Append(".")

            Return text.ToString
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Возвращает строку, которую необходимо указать в приложении к документу.
    ''' Например: "Копия решения Арбитражного суда Новгородской области".
    ''' </summary>
    ''' <param name="ADocumentID"></param>
    ''' <param name="IsAttestedByCourt">Необходимо включить в строку слово "Заверенная"</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetFoundationAttachments(ByVal ADocumentID As Guid, ByVal IsAttestedByCourt As Boolean) As String

        ' Without a cached procedure, no attachment text is produced and Nothing is returned.
        If ManagerProcedureCache.ManagerProcedure.Count > 0 Then
            Dim ObligationSimpleList As New System.Text.StringBuilder
            Dim str As String

            ' The chosen prefix is used for both list items.
            If IsAttestedByCourt Then
                str = "Заверенная арбитражным судом копия "
            Else
                str = "Копия "
            End If


            ' Items are emitted as bare li elements; the caller supplies the surrounding list tag.
            ObligationSimpleList.Append("<li>")
            ObligationSimpleList.Append(str)
            AppendDefinition(ObligationSimpleList, True)
            ObligationSimpleList.Append(".").Append("</li>")

            Dim SecondAttachmentString As New System.Text.StringBuilder
            ' The second item is added only if AppendDefinition writes something into this
            ' separate builder.
            AppendDefinition(SecondAttachmentString, False)
            If SecondAttachmentString.Length <> 0 Then
                ObligationSimpleList.Append("<li>")
                ObligationSimpleList.Append(str)
                ObligationSimpleList.Append(SecondAttachmentString).Append(".")
                ObligationSimpleList.Append("</li>")
            End If

            ' For this one document ID, every "определения" in both items is replaced by
            ' "решения", since String.Replace changes all occurrences.
            If ADocumentID = Util.ConvertLongToGuid(195) Then
                GetFoundationAttachments = ObligationSimpleList.ToString.Replace("определения", "решения")
            Else
                GetFoundationAttachments = ObligationSimpleList.ToString
            End If
        Else
            Return Nothing
        End If
    End Function
#End Region

End Class
