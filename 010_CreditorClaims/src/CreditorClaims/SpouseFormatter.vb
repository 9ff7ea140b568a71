' Turns a debtor's Spouse record into text for claim documents: the name in several forms and
' grammatical cases, identity and passport data, and marriage or divorce certificate details.
' Every member is shared and keeps no state; each reads the spouse's fields directly and mostly
' trims them. The case-inflected names pass FullName's output to an external inflection helper.
' The marriage and divorce getters share one set of certificate fields (CertificateSerial,
' CertificateNumber, CertificateIssued), and a non-blank divorce date decides which side returns
' them. The two long certificate texts and the passport text print NONAME_STR for each missing
' part.
Namespace CreditorClaims
Public Class SpouseFormatter
	''' <summary>
	''' Placeholder printed in place of any missing value in the passport and certificate texts.
	''' </summary>
	Private Const NONAME_STR As String = "________"

	''' <summary>
	''' ФИО полностью
	''' </summary>
	Public Shared Function FullName(ByVal spouse As GALRIRIX.GARTARO.Domain.Debtor.Spouse) As String
		' Joins with single spaces and then trims, so an empty middle name leaves no trailing
		' space. An empty first name between two parts still leaves two spaces inside the result.
		Return String.Format("{0} {1} {2}", spouse.LastName, spouse.FirstName, spouse.MiddleName).Trim()
	End Function

	''' <summary>
	''' Имя и отчество
	''' </summary>
	Public Shared Function ShortName(ByVal spouse As GALRIRIX.GARTARO.Domain.Debtor.Spouse) As String
		' Only the outer ends are trimmed. For example, an empty middle name turns "Ivan " into
		' "Ivan".
		Return String.Format("{0} {1}",
							 spouse.FirstName,
							 spouse.MiddleName).Trim()
	End Function

	''' <summary>
	''' ФИО полностью супруга-супруге в родительном падеже.
	''' </summary>
	Public Shared Function FullNameGenitive(ByVal spouse As GALRIRIX.GARTARO.Domain.Debtor.Spouse) As String
		' The whole joined full name is inflected in one call rather than part by part. The third
		' argument is the negated result of GetGenderByMiddleName, so the middle name alone
		' chooses the gendered form.
		Return GALRIRIX.GARTARO.Common.ExclusionWordsName.GetFIOToPadezh(FullName(spouse), GALRIRIX.GARTARO.Common.Padezh.Родительный, Not GALRIRIX.GARTARO.Common.StringUtils.GetGenderByMiddleName(spouse.MiddleName))
	End Function

	''' <summary>
	''' ФИО полностью супруга-супруге в дательном падеже.
	''' </summary>
	Public Shared Function FullNameDative(ByVal spouse As GALRIRIX.GARTARO.Domain.Debtor.Spouse) As String
		' Same inputs and gender flag as FullNameGenitive; only the case requested from the helper
		' differs.
		Return GALRIRIX.GARTARO.Common.ExclusionWordsName.GetFIOToPadezh(FullName(spouse), GALRIRIX.GARTARO.Common.Padezh.Дательный, Not GALRIRIX.GARTARO.Common.StringUtils.GetGenderByMiddleName(spouse.MiddleName))
	End Function

	''' <summary>
	''' ФИО полностью супруга-супруге в творительном падеже.
	''' </summary>
	Public Shared Function FullNameInstrumental(ByVal spouse As GALRIRIX.GARTARO.Domain.Debtor.Spouse) As String
		' Same pattern as the genitive and dative versions, with the instrumental case.
		Return GALRIRIX.GARTARO.Common.ExclusionWordsName.GetFIOToPadezh(FullName(spouse), GALRIRIX.GARTARO.Common.Padezh.Творительный, Not GALRIRIX.GARTARO.Common.StringUtils.GetGenderByMiddleName(spouse.MiddleName))
	End Function

	''' <summary>
	''' ФИО сокращенно
	''' </summary>
	Public Shared Function FullNameWithInitials(ByVal spouse As GALRIRIX.GARTARO.Domain.Debtor.Spouse) As String
		' Builds the result step by step so that each initial is added only when its source is
		' present.
		Dim shortName = New Text.StringBuilder()
		shortName.AppendFormat("{0}", spouse.LastName.Trim())
		' A first name that is null or only whitespace adds nothing. Otherwise its first character
		' is added after a space, followed by a period.
		If Not spouse.FirstName Is Nothing AndAlso Not Object.Equals(spouse.FirstName.Trim(), String.Empty) Then
			shortName.Append(" ").Append(spouse.FirstName.Trim().Substring(0, 1)).Append(".")
		End If
		' The middle initial follows the first initial with no space. For example, "Petrov",
		' "Ivan", "Ivanovich" gives "Petrov I.I."
		If Not spouse.MiddleName Is Nothing AndAlso Not Object.Equals(spouse.MiddleName.Trim(), String.Empty) Then
			shortName.Append(spouse.MiddleName.Trim().Substring(0, 1)).Append(".")
		End If
		Return shortName.ToString()
	End Function

	''' <summary>
	''' Фамилия в творительном падеже и инициалы.
	''' </summary>
	Public Shared Function InstrumentalNameWithInitials(ByVal spouse As GALRIRIX.GARTARO.Domain.Debtor.Spouse) As String
		' Only the surname is inflected here; the initials are added uninflected after it. It uses
		' the same negated middle-name gender flag as the full-name methods.
		Dim lastName = GALRIRIX.GARTARO.Common.ExclusionWordsName.GetLastNameToPadezh(spouse.LastName, GALRIRIX.GARTARO.Common.Padezh.Творительный, Not GALRIRIX.GARTARO.Common.StringUtils.GetGenderByMiddleName(spouse.MiddleName))
		' The first name is trimmed before the emptiness test, so a whitespace-only first name
		' gives no initial.
		Dim firstMiddleName = CStr(If(String.IsNullOrEmpty(spouse.FirstName.Trim()), String.Empty, spouse.FirstName.Trim().Substring(0, 1) & "."))
		Dim middleName = String.Empty
		' The middle initial is taken from the trimmed middle name.
		If Not String.IsNullOrEmpty(spouse.MiddleName) Then
			middleName = spouse.MiddleName.Trim().Substring(0, 1) & "."
		End If
		' The initials are joined directly after one space, as in "<surname> I.I.". The final Trim
		' drops the trailing space when both initials are empty.
		Return String.Format("{0} {1}{2}", lastName, firstMiddleName, middleName).Trim()
	End Function

	''' <summary>
	''' ИНН
	''' </summary>
	Public Shared Function Inn(ByVal spouse As GALRIRIX.GARTARO.Domain.Debtor.Spouse) As String
		' Returns the stored value trimmed, without reformatting.
		Return spouse.INN.Trim()
	End Function

	''' <summary>
	''' Регистрационный адрес
	''' </summary>
	Public Shared Function FullAddress(ByVal spouse As GALRIRIX.GARTARO.Domain.Debtor.Spouse) As String
		' A missing address object gives an empty string, so templates print nothing for it.
		If spouse.Address Is Nothing Then
			Return String.Empty
		End If
		Return spouse.Address.FullAddress.Trim()
	End Function


	''' <summary>
	''' Серия паспорта
	''' </summary>
	Public Shared Function PassportSeries(ByVal spouse As GALRIRIX.GARTARO.Domain.Debtor.Spouse) As String
		' This and the following passport getters return the raw trimmed field; the placeholder is
		' applied only in PassportDescription.
		Return spouse.Passport.Series.Trim()
	End Function

	''' <summary>
	''' Номер паспорта
	''' </summary>
	Public Shared Function PassportNumber(ByVal spouse As GALRIRIX.GARTARO.Domain.Debtor.Spouse) As String
		Return spouse.Passport.Number.Trim()
	End Function

	''' <summary>
	''' Кем выданы паспортные данные
	''' </summary>
	Public Shared Function PassportIssuer(ByVal spouse As GALRIRIX.GARTARO.Domain.Debtor.Spouse) As String
		Return spouse.Passport.Given.Trim()
	End Function

	''' <summary>
	''' Код подразделения в паспортных данных
	''' </summary>
	Public Shared Function PassportDepartmentCode(ByVal spouse As GALRIRIX.GARTARO.Domain.Debtor.Spouse) As String
		Return spouse.Passport.Code.Trim()
	End Function

	''' <summary>
	''' Место рождения
	''' </summary>
	Public Shared Function BirthPlace(ByVal spouse As GALRIRIX.GARTARO.Domain.Debtor.Spouse) As String
		' Trimmed as stored; BirthDate below is also a string, not a parsed date.
		Return spouse.BirthPlace.Trim()
	End Function

	''' <summary>
	''' Дата рождения
	''' </summary>
	Public Shared Function BirthDate(ByVal spouse As GALRIRIX.GARTARO.Domain.Debtor.Spouse) As String
		Return spouse.BirthDate.Trim()
	End Function

	''' <summary>
	''' Паспорт РФ(серия, номер, кем и когда выдан, код подразделения).
	''' </summary>
	Public Shared Function PassportDescription(ByVal spouse As GALRIRIX.GARTARO.Domain.Debtor.Spouse) As String
		' Each null or empty part is replaced by NONAME_STR so the sentence keeps its shape. For
		' example, a missing code ends the text with "код подразделения: ________".
		Return String.Format("Паспорт РФ, серия {0}, номер {1}, выдан {2}, код подразделения: {3}",
							 IIf(String.IsNullOrEmpty(spouse.Passport.Series), NONAME_STR, spouse.Passport.Series),
							 IIf(String.IsNullOrEmpty(spouse.Passport.Number), NONAME_STR, spouse.Passport.Number),
							 IIf(String.IsNullOrEmpty(spouse.Passport.Given), NONAME_STR, spouse.Passport.Given),
							 IIf(String.IsNullOrEmpty(spouse.Passport.Code), NONAME_STR, spouse.Passport.Code))
	End Function

	''' <summary>
	''' Дата заключения брака
	''' </summary>
	Public Shared Function MarriageDate(ByVal spouse As GALRIRIX.GARTARO.Domain.Debtor.Spouse) As String
		' Returned whether or not a divorce date is set.
		Return spouse.Marriage.DateOfMarriage.Trim()
	End Function

	''' <summary>
	''' Серия свидетельства о браке
	''' </summary>
	Public Shared Function MarriageCertificateSerial(ByVal spouse As GALRIRIX.GARTARO.Domain.Debtor.Spouse) As String
		' A non-blank divorce date means the shared certificate fields describe the divorce
		' certificate, so the marriage version returns empty. Otherwise the value comes back
		' untrimmed.
		If Not String.IsNullOrWhiteSpace(spouse.Marriage.DateOfDivorce) Then
			Return String.Empty
		End If
		Return spouse.CertificateSerial
	End Function

	''' <summary>
	''' Номер свидетельства о браке
	''' </summary>
	Public Shared Function MarriageCertificateNumber(ByVal spouse As GALRIRIX.GARTARO.Domain.Debtor.Spouse) As String
		' Same divorce-date switch as MarriageCertificateSerial, applied to the shared number
		' field.
		If Not String.IsNullOrWhiteSpace(spouse.Marriage.DateOfDivorce) Then
			Return String.Empty
		End If
		Return spouse.CertificateNumber
	End Function

	''' <summary>
	''' Кем выдано свидетельство о браке
	''' </summary>
	Public Shared Function MarriageCertificateIssuer(ByVal spouse As GALRIRIX.GARTARO.Domain.Debtor.Spouse) As String
		' Same divorce-date switch, applied to the shared issuer field.
		If Not String.IsNullOrWhiteSpace(spouse.Marriage.DateOfDivorce) Then
			Return String.Empty
		End If
		Return spouse.CertificateIssued
	End Function

	''' <summary>
	''' Сертификат брака.
	''' </summary>
	Public Shared Function MarriageCertificateText(ByVal spouse As GALRIRIX.GARTARO.Domain.Debtor.Spouse) As String
		' After a divorce the whole marriage certificate sentence is suppressed, and
		' DivorceCertificateText produces its counterpart instead.
		If Not String.IsNullOrWhiteSpace(spouse.Marriage.DateOfDivorce) Then
			Return String.Empty
		End If
		' Each value is trimmed before the blank test, so whitespace-only parts also print as
		' NONAME_STR.
		Return String.Format("Свидетельство о заключении брака: дата заключения {0}, серия {1}, номер {2}, выдано: {3}",
							 IIf(String.IsNullOrWhiteSpace(spouse.Marriage.DateOfMarriage.Trim()), NONAME_STR, spouse.Marriage.DateOfMarriage.Trim()),
							 IIf(String.IsNullOrWhiteSpace(spouse.CertificateSerial.Trim()), NONAME_STR, spouse.CertificateSerial.Trim()),
							 IIf(String.IsNullOrWhiteSpace(spouse.CertificateNumber.Trim()), NONAME_STR, spouse.CertificateNumber.Trim()),
							 IIf(String.IsNullOrWhiteSpace(spouse.CertificateIssued.Trim()), NONAME_STR, spouse.CertificateIssued.Trim()))
	End Function

	''' <summary>
	''' Дата расторжения брака
	''' </summary>
	Public Shared Function DivorceDate(ByVal spouse As GALRIRIX.GARTARO.Domain.Debtor.Spouse) As String
		' Trimmed raw value; when no divorce is recorded this is the stored blank or empty text.
		Return spouse.Marriage.DateOfDivorce.Trim()
	End Function

	''' <summary>
	''' Серия свидетельства о расторжении брака
	''' </summary>
	Public Shared Function DivorceCertificateSerial(ByVal spouse As GALRIRIX.GARTARO.Domain.Debtor.Spouse) As String
		' The mirror of the marriage getters: the shared certificate fields are returned only when
		' a divorce date is present.
		If Not String.IsNullOrWhiteSpace(spouse.Marriage.DateOfDivorce) Then
			Return spouse.CertificateSerial
		End If
		Return String.Empty
	End Function

	''' <summary>
	''' Номер свидетельства о расторжении брака
	''' </summary>
	Public Shared Function DivorceCertificateNumber(ByVal spouse As GALRIRIX.GARTARO.Domain.Debtor.Spouse) As String
		' Returns the shared number, untrimmed, only after a divorce.
		If Not String.IsNullOrWhiteSpace(spouse.Marriage.DateOfDivorce) Then
			Return spouse.CertificateNumber
		End If
		Return String.Empty
	End Function

	''' <summary>
	''' Кем выдано свидетельство о рассторжении брака
	''' </summary>
	Public Shared Function DivorceCertificateIssuer(ByVal spouse As GALRIRIX.GARTARO.Domain.Debtor.Spouse) As String
		' Returns the shared issuer, untrimmed, only after a divorce.
		If Not String.IsNullOrWhiteSpace(spouse.Marriage.DateOfDivorce) Then
			Return spouse.CertificateIssued
		End If
		Return String.Empty
	End Function

	''' <summary>
	''' Cертификат расторжения брака
	''' </summary>
	Public Shared Function DivorceCertificateText(ByVal spouse As GALRIRIX.GARTARO.Domain.Debtor.Spouse) As String
		' The divorce date is trimmed before the test. Inside this branch the date is known to be
		' non-blank, so its placeholder branch below is never chosen, while the certificate fields
		' can still fall back to NONAME_STR.
		If Not String.IsNullOrWhiteSpace(spouse.Marriage.DateOfDivorce.Trim()) Then
			Return String.Format("Свидетельство о расторжении брака: дата расторжения {0}, серия {1}, номер {2}, выдано: {3}",
							 IIf(String.IsNullOrWhiteSpace(spouse.Marriage.DateOfDivorce.Trim()), NONAME_STR, spouse.Marriage.DateOfDivorce.Trim()),
							 IIf(String.IsNullOrWhiteSpace(spouse.CertificateSerial.Trim()), NONAME_STR, spouse.CertificateSerial.Trim()),
							 IIf(String.IsNullOrWhiteSpace(spouse.CertificateNumber.Trim()), NONAME_STR, spouse.CertificateNumber.Trim()),
							 IIf(String.IsNullOrWhiteSpace(spouse.CertificateIssued.Trim()), NONAME_STR, spouse.CertificateIssued.Trim()))
		Else
			' No recorded divorce gives an empty string, so exactly one of the two certificate
			' texts is non-empty for a given spouse.
			Return String.Empty
		End If
	End Function
End Class


End Namespace
