' Builds the recipients block of a case report: court, applicant, debtor, third parties,
' creditors, then case number and judge, as text with BR breaks and bold markers. The constructor
' loads the manager procedure row and its manager, debtor and procedure rows once. The Build
' methods then read only those rows and the recipient models passed in. BuildFromJson deserializes
' a JSON array and hands it to BuildRecipientsText, which calls BuildRecipientsMarkup. For any
' type other than "system", BuildRecipientsText also swaps BR for newlines; any exception on these
' paths is logged and becomes an empty string.
Imports Newtonsoft.Json
Imports GALRIRIX.GARTARO
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Data.DBCommon

Namespace CreditorClaims
Public Class RecipientsTextBuilder

	''' <summary>
	''' Line separator inside the markup; BuildRecipientsText turns it into vbNewLine unless the
	''' builder is in "system" mode.
	''' </summary>
	Private Const BR = "<br/>"
	''' <summary>
	''' True only when the constructor's type argument is "system"; it makes MakeBold emit HTML b
	''' tags and keeps BR in the output.
	''' </summary>
	Private Property _isExtendXSLT As Boolean
	Private Property _hideInfoAboutAU As Boolean
	Private Property _isPhysical As Boolean
	Private Property _procType As ManagerProcedureType
	Private Property _procedureRow As ProcedureDS.ProcedureRow
	Private Property _manProcRow As ManagerProcedureDS.ManagerProcedureRow
	Private Property _debtorRow As DeptorDS.DeptorRow
	Private Property _managerRow As ManagerDS.ManagerRow
	Private Property _isReportAU As Boolean
	''' <summary>
	''' Label written before each address; lowercased to "адрес: " when isReportAU is set.
	''' </summary>
	Private Property _textAddress As String = "Адрес: "
	''' <summary>
	''' Set once the "Кредиторы:" heading is written and never reset, so the heading appears at most
	''' once per builder instance, across repeated calls too.
	''' </summary>
	Private Property isAddTextForCreditors As Boolean = False
	Private Shared log As log4net.ILog = log4net.LogManager.GetLogger(GetType(RecipientsTextBuilder))

	''' <summary>
	''' A row that is not found stays Nothing, and the helpers check _managerRow, _debtorRow and
	''' _procedureRow for that; _isPhysical and _procType keep their defaults when no procedure row
	''' exists.
	''' </summary>
	Public Sub New(ByVal idManagerProcedure As Guid, ByVal type As String, Optional ByVal hideInfoAboutAU As Boolean = False, Optional ByVal isReportAU As Boolean = False)
		Dim dsManagerProc = ManagerProcedureBO.GetByManProcId(idManagerProcedure)
		If dsManagerProc.ManagerProcedure.Count > 0 Then
			Me._manProcRow = dsManagerProc.ManagerProcedure(0)
			' У дела выполняем поиск арбитражного управляющего.
			Dim dsManagers = ManagerBO.GetById(Me._manProcRow.manager_id)
			If dsManagers.Manager.Count > 0 Then
				Me._managerRow = dsManagers.Manager(0)
			End If
			' Выполняем поиск информации о должнике.
			Dim dsDeptors = DeptorBO.GetById(Me._manProcRow.deptor_id)
			If dsDeptors.Deptor.Count > 0 Then
				Me._debtorRow = dsDeptors.Deptor(0)
			End If
			Dim dsProcedures = ProcedureBO.GetById(Me._manProcRow.procedure_id, Nothing)
			If dsProcedures.Procedure.Count > 0 Then
				Me._procedureRow = dsProcedures.Procedure(0)
				Me._isPhysical = DBCommon.ProcedureForPhysical(Me._procedureRow.procedure_id)
				Me._procType = DBCommon.GetProcedureType(Me._procedureRow.procedure_id)
			End If
		End If
		Me._isExtendXSLT = type = "system"
		Me._hideInfoAboutAU = hideInfoAboutAU
		Me._isReportAU = isReportAU
		If (Me._isReportAU) Then
			Me._textAddress = _textAddress.ToLower()
		End If
	End Sub



	''' <summary>
	''' Возвращает список получателей отчета формата "Должник/Кому/Столбец/Адрес" или "Кредитор/Кому/Столбец/Адрес"
	''' </summary>
	''' <param name="json">json массив получателей</param>
	Public Function BuildFromJson(ByVal json As String) As String

		Try
			' Malformed JSON throws here and ends in the catch, giving an empty string instead of
			' an exception.
			Dim jsonobj = JsonConvert.DeserializeObject(Of RecipientsSerialization.RecipientsModel())(json)

			Return BuildRecipientsText(jsonobj)
		Catch ex As Exception
			log.[Error]("Произошла ошибка при формировании получателей отчета из json", ex)
			Return String.Empty
		End Try

	End Function
	Public Function BuildRecipientsText(ByVal recipients As IEnumerable) As String
		Try
			' recipients must hold RecipientsModel items. Anything else fails this cast, is
			' logged, and the result is an empty string.
			Dim reportRecipients = BuildRecipientsMarkup(recipients.Cast(Of RecipientsSerialization.RecipientsModel)().ToArray())
			If (Not Me._isExtendXSLT) Then
				reportRecipients = reportRecipients.Replace(BR, vbNewLine)
			End If
			Return reportRecipients
		Catch ex As Exception
			log.[Error]("Произошла ошибка при формировании получателей отчета", ex)
			Return String.Empty
		End Try
	End Function

	Public Shared Function Create(ByVal idManagerProcedure As Guid, ByVal type As String, ByVal recipients As IEnumerable(Of RecipientsSerialization.RecipientsModel), Optional ByVal hideInfoAboutAU As Boolean = False, Optional ByVal isReportAU As Boolean = False) As String
		Dim builder = New RecipientsTextBuilder(idManagerProcedure, type, hideInfoAboutAU, isReportAU)
		Return builder.BuildRecipientsText(recipients)
	End Function

	''' <summary>
	''' Extended mode gets HTML bold tags; otherwise the text is wrapped in plain tokens, e.g. "Суд"
	''' becomes "beginbold Суд endbold".
	''' </summary>
	Private Function MakeBold(ByVal text As String) As String
		If Me._isExtendXSLT Then
			text = String.Format("<b>{0}</b>", text)
		Else
			text = String.Format("beginbold {0} endbold", text)
		End If
		Return text
	End Function


	''' <summary>
	''' Возвращает значение списка получателей
	''' </summary>
	''' <param name="recipients">Значение списка получателей</param>
	Private Function BuildRecipientsMarkup(ByVal recipients As RecipientsSerialization.RecipientsModel()) As String
		Dim result = New Text.StringBuilder
		' Only the first recipient titled "Суд" is used. Sections are emitted in a fixed order
		' whatever the input order: court, debtor, third parties, creditors, case.
		Dim model = recipients.FirstOrDefault(Function(recipient) recipient.Title = "Суд")
		If Not model Is Nothing Then
			' Формируем текст для арбитражного суда.
			''название (без полномочий или далее по тексту) + адрес
			Dim text As String = String.Empty
			If (Not Me._isReportAU) Then
				text += "В "
			End If
			text += model.SenderName
			result.AppendFormat(MakeBold(text) + BR)

			' A missing court address is printed as an underscore placeholder.
			Dim address = "_________________"
			If Not String.IsNullOrEmpty(model.Address) Then
				address = model.Address
			End If
			result.AppendFormat("{0}{1}{2}", Me._textAddress, address, BR)

			If Not Me._hideInfoAboutAU Then
				' Формируем информацию по заявителю.
				''далее с заголовком "Заявитель:"
				result.Append(BR + Me.CreateReportRecipientsApplicant())
			End If
		End If


		''Формируем информацию по должнику
		If Not recipients.FirstOrDefault(Function(recipient) recipient.Title = "Должник") Is Nothing Then
			If (result.Length > 0) Then
				result.Append(BR)
			End If
			result.Append(CreateReportRecipientsDeptor())
		End If

		''оставшиеся сторонние островлять как есть адрес
		For Each item In recipients.Where(Function(recipient) recipient.Title = "СРО" OrElse recipient.Title = "Росреестр" OrElse recipient.Title = "ФНС" OrElse recipient.Title = "user")
			If (result.Length > 0) Then
				result.Append(BR)
			End If
			result.Append(MakeBold(item.SenderName) + BR)
			result.AppendFormat("{0}{1}{2}", Me._textAddress, item.Address, BR)
		Next

		Dim isAddText = False

		''Формируем информацию по Кредитор
		For Each item In recipients.Where(Function(recipient) recipient.Title = "includeCreditors" OrElse recipient.Title = "excludeCreditors")

			' Признак того, что в этой итерации был добавлен заголовок "Кредиторы:"
			isAddText = False

			If item.Title = "includeCreditors" OrElse item.Title = "excludeCreditors" Then
				' Однократно добавляем в отчет "Кредиторы", перед добавлением проверям наличие значений
				If Not isAddTextForCreditors Then
					' In AU report mode no heading is written, so each creditor is separated only
					' by a BR.
					If Not _isReportAU Then
						If (result.Length > 0) Then
							result.Append(BR)
						End If
						result.Append(MakeBold(String.Format("Кредиторы:{0}", BR)))
						isAddTextForCreditors = True

						isAddText = True
					End If
				End If
			End If

			' Разрыв строки не добавляется, если только что была добавлена строка "Кредиторы:"
			If (result.Length > 0 AndAlso Not isAddText) Then
				result.Append(BR)
			End If

			'Тут обрабатывается наименование (Пустых наименований не будет)
			result.Append(MakeBold(item.SenderName) + BR)

			'Адрес, если пустой - пишем прочерки
			Dim addressAddText = item.Address
			If String.IsNullOrEmpty(addressAddText) Then
				addressAddText = "_________________"
			End If

			result.AppendFormat("{0}{1}{2}", Me._textAddress, addressAddText, BR)
		Next

		''Формируем информацию по дело

		If (Me._isReportAU = False) Then
			If (result.Length > 0) Then
				result.Append(BR)
			End If
			' MakeBold wraps the format string before its placeholders are filled, so the bold
			' markers surround the substituted values too.
			result.AppendFormat(MakeBold("Дело № {0}"), Me._manProcRow.verdict_id)
			result.AppendFormat(MakeBold("{0}Судья: {1}"), BR, Me._manProcRow.judge_name)
		End If

		Return result.ToString()
	End Function

    Private Function CreateReportRecipientsApplicant() As String

        Dim result = New Text.StringBuilder()
        ' For the listed procedure types, the debtor's name in genitive case follows the manager
        ' title. The result is title, BR, debtor, BR, then the manager's full name, all bolded as
        ' one unit and followed by the manager's postal address.
        Dim fio = "Заявитель: " + GetManagerTitle() + BR

        If (Me._procType = ManagerProcedureType.Процедура_наблюдения _
            OrElse Me._procType = ManagerProcedureType.Финансовое_оздоровление _
            OrElse Me._procType = ManagerProcedureType.Внешнее_управление _
            OrElse Me._procType = ManagerProcedureType.Банкротство_через_продажу_имущества_гражданина _
            OrElse Me._procType = ManagerProcedureType.Конкурсное_производство _
            OrElse Me._procType = ManagerProcedureType.Реализация_имущества_должника) Then
            fio += DebtorFIO(True) + BR
        End If

        fio += CreateReportRecipientsProcedure()
        result.Append(MakeBold(fio) + BR)
        result.Append(CreateReportRecipientsAuAddress() + BR)

        Return result.ToString()

    End Function

	Private Function CreateReportRecipientsDeptor() As String

		Dim result = New Text.StringBuilder()
		result.Append(MakeBold(String.Format("Должник: {0}", DebtorFIO(False))))
		result.Append(BR)

		result.Append(DebtorAddress() + BR)

		Return result.ToString()
	End Function

	Private Function GetManagerTitle() As String
		If Not Me._procedureRow Is Nothing Then
			Return Me._procedureRow.managertitle
		Else
			Return String.Empty
		End If
	End Function

	''' <summary>
	''' isPeriod asks for the genitive form, which applies only to individual debtors; an
	''' organisation always gets its name as stored.
	''' </summary>
	Private Function DebtorFIO(ByVal isPeriod As Boolean) As String
		Dim fio As String = String.Empty
		If Not Me._debtorRow Is Nothing Then
			If (Me._isPhysical = True) Then
				fio = DebtorFioPadezh(isPeriod)
			Else
				fio = Me._debtorRow.name
			End If
		End If
		Return fio
	End Function

	Private Function DebtorAddress() As String
		Dim strText As New System.Text.StringBuilder
		If Not Me._debtorRow Is Nothing Then
			' When every primary address field is empty, the second address set is used instead.
			' For an individual in AU report mode, the label then reads "фактическое место
			' жительства" rather than "регистрация по месту жительства".
			Dim isClear As Boolean = (String.IsNullOrEmpty(Me._debtorRow.post_index) AndAlso
														 String.IsNullOrEmpty(Me._debtorRow.region1) AndAlso
														 String.IsNullOrEmpty(Me._debtorRow.city) AndAlso
														 String.IsNullOrEmpty(Me._debtorRow.a_address))
			If _isPhysical Then
				If Me._isReportAU Then
					strText.Append(IIf(isClear, "фактическое место жительства: ", "регистрация по месту жительства: "))
				Else
					strText.Append(_textAddress)
				End If
			Else
				strText.Append(_textAddress)
			End If

			Dim address = String.Empty
			If isClear Then
				address = StringUtils.Address(Me._debtorRow.post_index2,
											  Me._debtorRow.region2,
											  Me._debtorRow.city2,
											  Me._debtorRow.a_address2, StringUtils.AddressForm.Full)
			Else
				address = StringUtils.Address(Me._debtorRow.post_index,
											  Me._debtorRow.region1,
											  Me._debtorRow.city,
											  Me._debtorRow.a_address, StringUtils.AddressForm.Full)
			End If
			' An address that formats to empty becomes the underscore placeholder.
			If String.IsNullOrEmpty(address) Then
				address = "_________________"
			End If
			strText.Append(address)
		End If
		Return strText.ToString()

	End Function

	Private Function DebtorFioPadezh(ByVal isPeriod As Boolean) As String
		Dim fio = StringUtils.FullName(Me._debtorRow.first_name, Me._debtorRow.middle_name, Me._debtorRow.last_name)
		Dim resultFio As String
		If (isPeriod = True) Then
			' Declension is delegated to ExclusionWordsName, with the negated sex flag as its last
			' argument.
			resultFio = ExclusionWordsName.GetFIOToPadezh(fio, Padezh.Родительный, (Not CBool(Me._debtorRow.sex)))
		Else
			resultFio = fio
		End If
		Return resultFio
	End Function

	Private Function CreateReportRecipientsProcedure() As String
		Dim fio As String = String.Empty
		If Not Me._managerRow Is Nothing Then
			' The manager's name is last name, first name, then the middle name only when that
			' column is not null.
			fio = Me._managerRow.lastname + " " + Me._managerRow.firstname
			If Not Me._managerRow.IsmiddlenameNull Then
				fio = fio + " " + Me._managerRow.middlename
			End If
		End If
		Return fio
	End Function

	Private Function CreateReportRecipientsAuAddress() As String
		If Not Me._managerRow Is Nothing Then

			Dim postaddress As String = String.Empty

			With Me._managerRow
				' Picks the manager address by default_post_address: the correspondence address is
				' used as stored, and the other two are formatted in postal form. Any other value
				' yields an empty string, without the label.
				Select Case .default_post_address
					Case ManagerDS.enAdressType.place
						postaddress = Me._textAddress + StringUtils.Address(.a_index, .a_region, .a_city, .a_address, StringUtils.AddressForm.Postal)
					Case ManagerDS.enAdressType.garant
						postaddress = Me._textAddress + StringUtils.Address(.h_index, .h_region, .h_city, .h_address, StringUtils.AddressForm.Postal)
					Case ManagerDS.enAdressType.correspondence
						postaddress = Me._textAddress + .c_address
				End Select
			End With

			Return postaddress
		Else
			Return String.Empty
		End If
	End Function

End Class


End Namespace
