' Builds the Russian sentence that a report shows for one request or action in a bankruptcy
' procedure. An instance holds a case ID and a procedure ID. BuildRequestDescription compares
' these with procedure-type GUIDs to choose the wording for requests sent to the debtor's head and
' to the debtor. The request type picks a template, and most templates decline the participant
' label into a grammatical case with StringUtils.GetTextToPadezh. A Spouse or Former relation
' sends many templates to spouse phrasing, built by helpers that each return a different
' grammatical case of "супруг(а)". Unknown actions are handed to GetActionReportString, which
' derives the sentence from free-text action wording.
Namespace Hashing
    Public Class RequestDescriptionBuilder

#Region " Variables "

        ''' <summary>
        ''' Идентификатор дела
        ''' </summary>
        Private caseID As Guid

        ''' <summary>
        ''' Идентификатор процедуры
        ''' </summary>
        Private procedureID As Guid

        ''' <summary>
        ''' Список компаний ОСАГО (Может появляться в случае действий над компаниями ОСАГО).
        ''' </summary>
        Public Shared InsolvencyAssociationNames() As String = {"российский союз автостраховщиков"}

        ''' <summary>
        ''' Строка для отчета при отсутствии строки действия.
        ''' </summary>
        Private unknownActionReportName As String = "Формулировка для отчёта"

#End Region


#Region " Contructors, Destructors "

        ''' <summary>
        ''' The two IDs are read only by the RequestToHead and RequestToDebitor branches of
        ''' BuildRequestDescription. No other state is set per instance.
        ''' </summary>
        Public Sub New(case_id As Guid, procedure_id As Guid)
            Me.caseID = case_id
            Me.procedureID = procedure_id
        End Sub

#End Region


#Region " Public Methods "

        ''' <summary>
        ''' Функция строит строку, которая выводится в отчет по мероприятиям,
        ''' которые проходили во время одной процедуры банкротства.
        ''' </summary>
        ''' <param name="request_type">Тип действия из GARTARO.Data.DBCommon.RequestTypeEnum</param>
        Public Function BuildRequestDescription(request_type As GALRIRIX.GARTARO.Data.DBCommon.RequestTypeEnum,
                action_participant_label As String, action_string As String,
                Optional relation As DebtorRelation = DebtorRelation.None,
                Optional isMale As Boolean = False, Optional isPhysical As Boolean = False) As String

            ' Every branch of the Select below assigns this, including Case Else, so it is always
            ' set before the return.
            Dim Out_Message As String

            Select Case request_type

                ' Most single-line templates decline the label into the prepositional case after
                ' "в". EmployerRequest uses the dative instead, and Inquiry inserts the label
                ' unchanged.
                Case GALRIRIX.GARTARO.Data.DBCommon.RequestTypeEnum.TaxesRequest
                    Out_Message = $"Направлен запрос об имеющихся у должника исключительных правах на результаты интеллектуальной деятельности в {GALRIRIX.GARTARO.Common.StringUtils.GetTextToPadezh(action_participant_label, GALRIRIX.GARTARO.Common.Padezh.Predlojanyi)}"

                Case GALRIRIX.GARTARO.Data.DBCommon.RequestTypeEnum.BankRequest
                    Out_Message = $"Направлен запрос в {GALRIRIX.GARTARO.Common.StringUtils.GetTextToPadezh(action_participant_label, GALRIRIX.GARTARO.Common.Padezh.Predlojanyi)} о наличии денежных средств на счете"

                Case GALRIRIX.GARTARO.Data.DBCommon.RequestTypeEnum.RequestToHead
                    ' Observation is tested before ManageOfExternal, so if one stored ID matches
                    ' each type, the observation notice wins. The label is used only in the final
                    ' fallback, where it is declined into the genitive.
                    If caseID = GALRIRIX.GARTARO.Data.DBCommon.GetGuid(GALRIRIX.GARTARO.Data.DBCommon.ManagerProcedureType.Observation) OrElse
                        procedureID = GALRIRIX.GARTARO.Data.DBCommon.GetGuid(GALRIRIX.GARTARO.Data.DBCommon.ManagerProcedureType.Observation) Then
                        Out_Message = "Направлено уведомление органам управления должника об ограничениях и обязанностях должника в ходе наблюдения в соответствии со ст. 64 Федерального закона «О несостоятельности (банкротстве)» от 26.10.2002 г. № 127-ФЗ, а также запрошены сведения об имеющемся имуществе должника."
                    ElseIf caseID = GALRIRIX.GARTARO.Data.DBCommon.GetGuid(GALRIRIX.GARTARO.Data.DBCommon.ManagerProcedureType.ManageOfExternal) OrElse
                        procedureID = GALRIRIX.GARTARO.Data.DBCommon.GetGuid(GALRIRIX.GARTARO.Data.DBCommon.ManagerProcedureType.ManageOfExternal) Then
                        Out_Message = $"Направлен запрос руководителю должника с требованием предоставить сведения об имеющемся имуществе должника и обеспечить передачу бухгалтерской и иной документации должника, печатей, штампов, материальных и иных ценностей конкурсному управляющему на основании абз. 2 п. 2 ст. 126 Федерального закона «О несостоятельности (банкротстве)» от 26.10.2002 г. № 127-ФЗ."
                    Else
                        Out_Message = $"Направлен запрос об имеющемся имуществе должника руководителю должника {GALRIRIX.GARTARO.Common.StringUtils.GetTextToPadezh(action_participant_label, GALRIRIX.GARTARO.Common.Padezh.Roditelanyi)}"
                    End If

                Case GALRIRIX.GARTARO.Data.DBCommon.RequestTypeEnum.RequestToDebitor
                    ' A match on Consumer_Bankruptcy adds the demand to hand bank cards and
                    ' valuables over to the financial manager. The label is ignored in both
                    ' wordings.
                    If caseID = GALRIRIX.GARTARO.Data.DBCommon.GetGuid(GALRIRIX.GARTARO.Data.DBCommon.ManagerProcedureType.Consumer_Bankruptcy) OrElse
                        procedureID = GALRIRIX.GARTARO.Data.DBCommon.GetGuid(GALRIRIX.GARTARO.Data.DBCommon.ManagerProcedureType.Consumer_Bankruptcy) Then
                        Out_Message = $"Направлен запрос должнику с требованием предоставить сведения об имеющемся имуществе должника и обеспечить передачу финансовому управляющему всех имеющихся банковских карт, ценных бумаг, товарно-материальных и иных ценностей."
                    Else
                        Out_Message = $"Направлен запрос должнику с требованием предоставить сведения об имеющемся имуществе должника."
                    End If

                Case GALRIRIX.GARTARO.Data.DBCommon.RequestTypeEnum.Request_Loan
                    Out_Message = "Направлен запрос о заключенных договорах займа и договорах хранения вещей в отношении " +
                        $"должника в {GALRIRIX.GARTARO.Common.StringUtils.GetTextToPadezh(action_participant_label, GALRIRIX.GARTARO.Common.Padezh.Predlojanyi)}"

                Case GALRIRIX.GARTARO.Data.DBCommon.RequestTypeEnum.Request_Benefit
                    Out_Message = "Направлен запрос о предоставлении сведений о выплате должнику пособия по безработице " +
                        $"в {GALRIRIX.GARTARO.Common.StringUtils.GetTextToPadezh(action_participant_label, GALRIRIX.GARTARO.Common.Padezh.Predlojanyi)}."

                Case GALRIRIX.GARTARO.Data.DBCommon.RequestTypeEnum.Request_LeaseAgrement
                    ' With Spouse or Former, a lease request becomes the joint-property spouse
                    ' sentence instead of the lease wording.
                    If relation = DebtorRelation.Former OrElse relation = DebtorRelation.Spouse Then
                        Out_Message = GetSpouseRequestString(action_participant_label, isMale, relation)
                    Else
                        Out_Message = "Направлен запрос о заключенных в отношении должника договорах аренды имущества " +
                        $"в {GALRIRIX.GARTARO.Common.StringUtils.GetTextToPadezh(action_participant_label, GALRIRIX.GARTARO.Common.Padezh.Predlojanyi)}."
                    End If

                Case GALRIRIX.GARTARO.Data.DBCommon.RequestTypeEnum.EmployerRequest
                    Out_Message = "Направлен запрос о размере, порядке и сроках выплаты заработной платы должнику - " +
                        $" {GALRIRIX.GARTARO.Common.StringUtils.GetTextToPadezh(action_participant_label, GALRIRIX.GARTARO.Common.Padezh.Dativ)} (работодатель должника)."

                Case GALRIRIX.GARTARO.Data.DBCommon.RequestTypeEnum.StockExchangeRequest
                    Out_Message = "Направлен запрос об оказанных должнику услугах по хранению сертификатов ценных бумаг " +
                        $"или учету и переходу прав на ценные бумаги в {GALRIRIX.GARTARO.Common.StringUtils.GetTextToPadezh(action_participant_label, GALRIRIX.GARTARO.Common.Padezh.Predlojanyi)}."

                Case GALRIRIX.GARTARO.Data.DBCommon.RequestTypeEnum.ExtractStocks
                    Out_Message = $"Направлен запрос о предоставлении выписки из реестра акционеров в {GALRIRIX.GARTARO.Common.StringUtils.GetTextToPadezh(action_participant_label, GALRIRIX.GARTARO.Common.Padezh.Predlojanyi)}."

                Case GALRIRIX.GARTARO.Data.DBCommon.RequestTypeEnum.Unknown
                    ' This is the only branch that uses action_string and isPhysical.
                    Out_Message = GetActionReportString(action_participant_label, action_string, isPhysical)

                Case GALRIRIX.GARTARO.Data.DBCommon.RequestTypeEnum.Inquiry
                    Out_Message = $"Направлен запрос в {action_participant_label}"

                Case GALRIRIX.GARTARO.Data.DBCommon.RequestTypeEnum.Request_In_FNS,
                    GALRIRIX.GARTARO.Data.DBCommon.RequestTypeEnum.InvestorRequest,
                    GALRIRIX.GARTARO.Data.DBCommon.RequestTypeEnum.RequestToProf,
                    GALRIRIX.GARTARO.Data.DBCommon.RequestTypeEnum.Request_In_BKI,
                    GALRIRIX.GARTARO.Data.DBCommon.RequestTypeEnum.Request_In_RSA,
                    GALRIRIX.GARTARO.Data.DBCommon.RequestTypeEnum.StateFunds,
                    GALRIRIX.GARTARO.Data.DBCommon.RequestTypeEnum.FGIS_Request

                    'Дополнительные действия для опций "Бывший" и "Супруг(а)"
                    If relation = DebtorRelation.Former OrElse relation = DebtorRelation.Spouse Then
                        ' Spouse and Former take the spouse sentence before any of the label
                        ' handling below.
                        Out_Message = GetSpouseRequestString(action_participant_label, isMale, relation)
                    Else

                        Out_Message = "Направлен запрос"

                        ' Trim is called on the label here and in the later branches, so the label
                        ' must not be Nothing. A blank label leaves just "Направлен запрос".
                        If Not String.IsNullOrEmpty(action_participant_label.Trim) Then

                            ' The comparison is exact against the lowercased label, so only a
                            ' label that is the whole association name, in any letter case,
                            ' matches. A match is inserted as written with no declension; any
                            ' other label is declined into the prepositional case.
                            If InsolvencyAssociationNames.Any(Function(insurance_str As String) (insurance_str = action_participant_label.ToLower())) Then
                                Out_Message &= $" в {action_participant_label}"
                            Else
                                Out_Message &= $" в {GALRIRIX.GARTARO.Common.StringUtils.GetTextToPadezh(action_participant_label, GALRIRIX.GARTARO.Common.Padezh.Predlojanyi)}"
                            End If

                        End If

                    End If

                Case GALRIRIX.GARTARO.Data.DBCommon.RequestTypeEnum.References
                    ' When relation is not None, the genitive spouse phrase goes before
                    ' "должника". For example, Former with isMale False gives "...имуществе
                    ' бывшего супруга должника".
                    Out_Message = $"Направлен запрос об имеющемся имуществе {If(relation = DebtorRelation.None, String.Empty, GetBySpouseOptions(isMale, relation) & " ")}должника"
                    If Not String.IsNullOrEmpty(action_participant_label.Trim) Then
                        Out_Message &= $" в {GALRIRIX.GARTARO.Common.StringUtils.GetTextToPadezh(action_participant_label, GALRIRIX.GARTARO.Common.Padezh.Predlojanyi)}"
                    End If

                Case GALRIRIX.GARTARO.Data.DBCommon.RequestTypeEnum.Notification
                    ' This has the same structure as References, with "уведомление" in place of
                    ' "запрос". Any relation other than None inserts the genitive spouse phrase.
                    Out_Message = $"Направлено уведомление об имеющемся имуществе {If(relation = DebtorRelation.None, String.Empty, GetBySpouseOptions(isMale, relation) & " ")}должника"
                    If Not String.IsNullOrEmpty(action_participant_label.Trim) Then
                        Out_Message &= $" в {GALRIRIX.GARTARO.Common.StringUtils.GetTextToPadezh(action_participant_label, GALRIRIX.GARTARO.Common.Padezh.Predlojanyi)}"
                    End If

                Case GALRIRIX.GARTARO.Data.DBCommon.RequestTypeEnum.Request_Ukm
                    ' With None, this is the generic property request. Otherwise the recipient is
                    ' required, so a blank label becomes an underscore blank line. For example,
                    ' Spouse with isMale True and an empty label gives "Направлен запрос в
                    ' ______________ по супруге должника".
                    If relation = DebtorRelation.None Then
                        Out_Message = "Направлен запрос об имеющемся имуществе должника"
                        If Not String.IsNullOrEmpty(action_participant_label.Trim) Then
                            Out_Message &= $" в {GALRIRIX.GARTARO.Common.StringUtils.GetTextToPadezh(action_participant_label, GALRIRIX.GARTARO.Common.Padezh.Predlojanyi)}"
                        End If
                    Else
                        Out_Message = "Направлен запрос"
                        If String.IsNullOrEmpty(action_participant_label.Trim) Then
                            Out_Message &= " в ______________"
                        Else
                            Out_Message &= $" в {GALRIRIX.GARTARO.Common.StringUtils.GetTextToPadezh(action_participant_label, GALRIRIX.GARTARO.Common.Padezh.Predlojanyi)}"
                        End If
                        ' The dative comes after "по". For example, Former with isMale False gives
                        ' "по бывшему супругу должника".
                        Out_Message &= $" по {GetDirectSpouseOptions(isMale, relation)} должника"
                    End If

                Case GALRIRIX.GARTARO.Data.DBCommon.RequestTypeEnum.Objections_on_Request
                    ' The participant leads the sentence in the dative. The result ends with a
                    ' trailing space.
                    Dim Direct_text = GALRIRIX.GARTARO.Common.StringUtils.GetTextToPadezh(action_participant_label, GALRIRIX.GARTARO.Common.Padezh.Dativ)
                    Out_Message = $"{Direct_text} направлены возражения на заявление о включении в реестр требований кредиторов "

                Case Else

                    ' This falls back like the type-group branch: spouse relations get the
                    ' joint-property sentence. Otherwise it gives the generic property request,
                    ' with the label in the prepositional case only when it is not blank.
                    If relation = DebtorRelation.Former OrElse relation = DebtorRelation.Spouse Then
                        Out_Message = GetSpouseRequestString(action_participant_label, isMale, relation)
                    Else

                        Out_Message = "Направлен запрос об имеющемся имуществе должника"

                        If Not String.IsNullOrEmpty(action_participant_label.Trim) Then
                            Out_Message &= $" в {GALRIRIX.GARTARO.Common.StringUtils.GetTextToPadezh(action_participant_label, GALRIRIX.GARTARO.Common.Padezh.Predlojanyi)}"
                        End If

                    End If

            End Select

            Return Out_Message

        End Function

#End Region


#Region " Private Methods "

        ''' <summary>
        ''' Функция формирует стандартную строку по Действию на основании Поля "Строка Действия"
        ''' </summary>
        Private Function GetActionReportString(action_participant_label As String, action_string As String, Optional isPhysical As Boolean = False) As String

            Dim returnString As String

            ' Only Nothing or an empty string gives the placeholder text. A whitespace-only action
            ' string continues below and trims to empty.
            If String.IsNullOrEmpty(action_string) Then
                returnString = unknownActionReportName
            Else
                ' The check runs on the untrimmed lowercased text and needs a space before "рса".
                ' An action string that begins with that abbreviation therefore does not match and
                ' follows the general path.
                If action_string.ToLower.Contains(" рса") Then
                    returnString = "Направлен запрос в Российский Союз Автостраховщиков"
                Else

                    Dim action_string_updated = action_string.Trim()

                    ' The participle agrees with the action noun. Text containing "заявка" gives
                    ' "направлена", and text containing "запрос" or "отчет" keeps "направлен".
                    ' Anything else, such as "Уведомление об увольнении", gives "направлено".
                    ' "заявка" is checked first, so text with both words gets the feminine form.
                    Dim occurrence_text = "направлен"
                    If action_string_updated.ToLower.Contains("заявка") Then
                        occurrence_text &= "а"
                    ElseIf Not action_string_updated.ToLower.Contains("запрос") AndAlso
                        Not action_string_updated.ToLower.Contains("отчет") Then
                        occurrence_text &= "о"
                    End If

                    ' Only the first character is lowercased, so the action can follow the
                    ' participle mid-sentence. A one-character string keeps its original case.
                    If action_string_updated.Length > 1 Then
                        action_string_updated = action_string_updated.Substring(0, 1).ToLower & action_string_updated.Substring(1, action_string_updated.Length - 1)
                    End If

                    ' Both forms are computed up front. The dismissal branch swaps the nominative
                    ' for the dative, and the other branches use the dative directly.
                    Dim Action_participant_label_NOMINAtive = GALRIRIX.GARTARO.Common.StringUtils.GetTextToPadezh(action_participant_label, GALRIRIX.GARTARO.Common.Padezh.Imenitelanyi)
                    Dim Action_participant_label_DATIVE = GALRIRIX.GARTARO.Common.StringUtils.GetTextToPadezh(action_participant_label, GALRIRIX.GARTARO.Common.Padezh.Dativ)

                    If action_string.ToLower.Contains(" об увольнении") Then 'Поле Действия "Уведомление об увольнении" - участник всегда стои в Именительном падеже.

                        ' For "Уведомление об увольнении" this gives "направлено уведомление об
                        ' увольнении …" with every exact, case-sensitive occurrence of the
                        ' nominative label replaced by the dative. In this branch the sentence
                        ' starts in lowercase, and the participant is not prefixed.
                        returnString = $"{occurrence_text} {action_string_updated}".Replace(Action_participant_label_NOMINAtive, Action_participant_label_DATIVE)

                    Else

                        ' isPhysical puts the dative participant first, followed by the participle.
                        If isPhysical Then
                            returnString = $"{Action_participant_label_DATIVE} {occurrence_text} {action_string_updated}"

                        Else

                            ' The phrase is removed only in its all-lowercase and capitalised
                            ' spellings. The rest of the name is declined into the dative, and
                            ' here the action comes before the participle, e.g. "Индивидуальному
                            ' предпринимателю <name> запрос направлен".
                            If action_participant_label.ToLower.Contains("индивидуальный предприниматель") Then

                                Dim Modified_participant_name = action_participant_label.Replace("индивидуальный предприниматель", "").Replace("Индивидуальный предприниматель", "")

                                Dim Additional_txt = $"Индивидуальному предпринимателю"

                                returnString = $"{Additional_txt} {GALRIRIX.GARTARO.Common.StringUtils.GetTextToPadezh(Modified_participant_name, GALRIRIX.GARTARO.Common.Padezh.Dativ)} {action_string_updated} {occurrence_text}"

                            Else
                                returnString = $"{Action_participant_label_DATIVE} {occurrence_text} {action_string_updated}"
                            End If

                        End If

                    End If


                End If

            End If

            Return returnString

        End Function

        ''' <summary>
        ''' The spouse is named twice: in the genitive after "имуществе" and in the instrumental
        ''' after "с". isMale True (the debtor is a man) selects the feminine forms. For example, Former with False
        ''' gives "...имуществе бывшего супруга должника ... с бывшим супругом".
        ''' </summary>
        Private Function GetSpouseRequestString(action_participant_label As String, isMale As Boolean, relation As DebtorRelation) As String
            ' The label is declined into the prepositional case after "в". The same isMale and
            ' relation pair drives both spouse phrases, so they always agree.
            Return "Направлен запрос в " & GALRIRIX.GARTARO.Common.StringUtils.GetTextToPadezh(action_participant_label, GALRIRIX.GARTARO.Common.Padezh.Predlojanyi) &
                            $" об имеющемся имуществе {GetBySpouseOptions(isMale, relation)} должника с целью выявления имущества должника, " &
                            $"находящегося в совместной собственности с {GetSpouseOptions(isMale, relation)}"
        End Function

        ''' <summary>
        ''' Genitive form, used after "имуществе". isMale True gives the feminine, e.g. Former gives
        ''' "бывшей супруги" and Spouse gives "супруги".
        ''' </summary>
        Private Shared Function GetBySpouseOptions(isMale As Boolean, relation As DebtorRelation) As String

            If isMale Then
                Return $"{If(relation = DebtorRelation.Former, "бывшей ", String.Empty)}{"супруги"}"
            Else
                Return $"{If(relation = DebtorRelation.Former, "бывшего ", String.Empty)}{"супруга"}"
            End If

        End Function

        ''' <summary>
        ''' Dative form, used after "по" in Request_Ukm. For example, Spouse with isMale True gives
        ''' "супруге".
        ''' </summary>
        Private Shared Function GetDirectSpouseOptions(isMale As Boolean, relation As DebtorRelation) As String

            If isMale Then
                Return $"{If(relation = DebtorRelation.Former, "бывшей ", String.Empty)}{"супруге"}"
            Else
                Return $"{If(relation = DebtorRelation.Former, "бывшему ", String.Empty)}{"супругу"}"
            End If

        End Function

        ''' <summary>
        ''' Instrumental form, used after "с" in the joint-property sentence. For example, Former
        ''' with isMale True gives "бывшей супругой".
        ''' </summary>
        Private Function GetSpouseOptions(isMale As Boolean, relation As DebtorRelation) As String

            If isMale Then
                Return $"{If(relation = DebtorRelation.Former, "бывшей ", String.Empty)}{"супругой"}"
            Else
                Return $"{If(relation = DebtorRelation.Former, "бывшим ", String.Empty)}{"супругом"}"
            End If

        End Function

        ''' <summary>
        ''' None keeps the plain debtor wording. Spouse and Former switch many request types to
        ''' spouse phrasing, and Former adds the "бывш-" prefix in the matching case.
        ''' </summary>
        Public Enum DebtorRelation
            None = 0
            Spouse = 1
            Former = 2
        End Enum

#End Region


    End Class

End Namespace
