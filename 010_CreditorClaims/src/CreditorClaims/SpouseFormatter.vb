Namespace CreditorClaims
Public Class SpouseFormatter
	''' <summary>
	''' Placeholder printed in place of any missing value in the passport and certificate texts.
	''' </summary>
	Private Const NONAME_STR As String = "________"

	''' <summary>
	''' ФИО полностью
	''' </summary>
	Public Shared Function FullName(ByVal spouse_type As GALRIRIX.GARTARO.Domain.Debtor.Spouse) As String
		Return String.Format("{0} {1} {2}", spouse_type.LastName, spouse_type.FirstName, spouse_type.MiddleName).Trim()
	End Function

	''' <summary>
	''' Имя и отчество
	''' </summary>
	Public Shared Function ShortName(ByVal spouse_type As GALRIRIX.GARTARO.Domain.Debtor.Spouse) As String
		Return String.Format("{0} {1}",
							 spouse_type.FirstName,
							 spouse_type.MiddleName).Trim()
	End Function

	''' <summary>
	''' ФИО полностью супруга-супруге в родительном падеже.
	''' </summary>
	Public Shared Function FullNameGenitive(ByVal spouse_type As GALRIRIX.GARTARO.Domain.Debtor.Spouse) As String
		Return GALRIRIX.GARTARO.Common.ExclusionWordsName.GetFIOToPadezh(FullName(spouse_type), GALRIRIX.GARTARO.Common.Padezh.Родительный, Not GALRIRIX.GARTARO.Common.StringUtils.GetGenderByMiddleName(spouse_type.MiddleName))
	End Function

	''' <summary>
	''' ФИО полностью супруга-супруге в дательном падеже.
	''' </summary>
	Public Shared Function FullNameDative(ByVal spouse_type As GALRIRIX.GARTARO.Domain.Debtor.Spouse) As String
		Return GALRIRIX.GARTARO.Common.ExclusionWordsName.GetFIOToPadezh(FullName(spouse_type), GALRIRIX.GARTARO.Common.Padezh.Дательный, Not GALRIRIX.GARTARO.Common.StringUtils.GetGenderByMiddleName(spouse_type.MiddleName))
	End Function

	''' <summary>
	''' ФИО полностью супруга-супруге в творительном падеже.
	''' </summary>
	Public Shared Function FullNameInstrumental(ByVal spouse_type As GALRIRIX.GARTARO.Domain.Debtor.Spouse) As String
		Return GALRIRIX.GARTARO.Common.ExclusionWordsName.GetFIOToPadezh(FullName(spouse_type), GALRIRIX.GARTARO.Common.Padezh.Творительный, Not GALRIRIX.GARTARO.Common.StringUtils.GetGenderByMiddleName(spouse_type.MiddleName))
	End Function

	''' <summary>
	''' ФИО сокращенно
	''' </summary>
	Public Shared Function FullNameWithInitials(ByVal spouse_type As GALRIRIX.GARTARO.Domain.Debtor.Spouse) As String
		Dim shortName = New Text.StringBuilder()
		shortName.AppendFormat("{0}", spouse_type.LastName.Trim())
		If Not spouse_type.FirstName Is Nothing AndAlso Not Object.Equals(spouse_type.FirstName.Trim(), String.Empty) Then
			shortName.Append(" ").Append(spouse_type.FirstName.Trim().Substring(0, 1)).Append(".")
		End If
		If Not spouse_type.MiddleName Is Nothing AndAlso Not Object.Equals(spouse_type.MiddleName.Trim(), String.Empty) Then
			shortName.Append(spouse_type.MiddleName.Trim().Substring(0, 1)).Append(".")
		End If
		Return shortName.ToString()
	End Function

	''' <summary>
	''' Фамилия в творительном падеже и инициалы.
	''' </summary>
	Public Shared Function InstrumentalNameWithInitials(ByVal spouse_type As GALRIRIX.GARTARO.Domain.Debtor.Spouse) As String
		Dim lastName = GALRIRIX.GARTARO.Common.ExclusionWordsName.GetLastNameToPadezh(spouse_type.LastName, GALRIRIX.GARTARO.Common.Padezh.Творительный, Not GALRIRIX.GARTARO.Common.StringUtils.GetGenderByMiddleName(spouse_type.MiddleName))
		Dim firstMiddleName = CStr(If(String.IsNullOrEmpty(spouse_type.FirstName.Trim()), String.Empty, spouse_type.FirstName.Trim().Substring(0, 1) & "."))
		Dim middleName = String.Empty
		If Not String.IsNullOrEmpty(spouse_type.MiddleName) Then
			middleName = spouse_type.MiddleName.Trim().Substring(0, 1) & "."
		End If
		Return String.Format("{0} {1}{2}", lastName, firstMiddleName, middleName).Trim()
	End Function

	''' <summary>
	''' ИНН
	''' </summary>
	Public Shared Function Inn(ByVal spouse_type As GALRIRIX.GARTARO.Domain.Debtor.Spouse) As String
		Return spouse_type.INN.Trim()
	End Function

	''' <summary>
	''' Регистрационный адрес
	''' </summary>
	Public Shared Function FullAddress(ByVal spouse_type As GALRIRIX.GARTARO.Domain.Debtor.Spouse) As String
		If spouse_type.Address Is Nothing Then
			Return String.Empty
		End If
		Return spouse_type.Address.FullAddress.Trim()
	End Function


	''' <summary>
	''' Серия паспорта
	''' </summary>
	Public Shared Function PassportSeries(ByVal spouse_type As GALRIRIX.GARTARO.Domain.Debtor.Spouse) As String
		Return spouse_type.Passport.Series.Trim()
	End Function

	''' <summary>
	''' Номер паспорта
	''' </summary>
	Public Shared Function PassportNumber(ByVal spouse_type As GALRIRIX.GARTARO.Domain.Debtor.Spouse) As String
		Return spouse_type.Passport.Number.Trim()
	End Function

	''' <summary>
	''' Кем выданы паспортные данные
	''' </summary>
	Public Shared Function PassportIssuer(ByVal spouse_type As GALRIRIX.GARTARO.Domain.Debtor.Spouse) As String
		Return spouse_type.Passport.Given.Trim()
	End Function

	''' <summary>
	''' Код подразделения в паспортных данных
	''' </summary>
	Public Shared Function PassportDepartmentCode(ByVal spouse_type As GALRIRIX.GARTARO.Domain.Debtor.Spouse) As String
		Return spouse_type.Passport.Code.Trim()
	End Function

	''' <summary>
	''' Место рождения
	''' </summary>
	Public Shared Function BirthPlace(ByVal spouse_type As GALRIRIX.GARTARO.Domain.Debtor.Spouse) As String
		Return spouse_type.BirthPlace.Trim()
	End Function

	''' <summary>
	''' Дата рождения
	''' </summary>
	Public Shared Function BirthDate(ByVal spouse_type As GALRIRIX.GARTARO.Domain.Debtor.Spouse) As String
		Return spouse_type.BirthDate.Trim()
	End Function

	''' <summary>
	''' Паспорт РФ(серия, номер, кем и когда выдан, код подразделения).
	''' </summary>
	Public Shared Function PassportDescription(ByVal spouse_type As GALRIRIX.GARTARO.Domain.Debtor.Spouse) As String
		Return String.Format("Паспорт РФ, серия {0}, номер {1}, выдан {2}, код подразделения: {3}",
							 IIf(String.IsNullOrEmpty(spouse_type.Passport.Series), NONAME_STR, spouse_type.Passport.Series),
							 IIf(String.IsNullOrEmpty(spouse_type.Passport.Number), NONAME_STR, spouse_type.Passport.Number),
							 IIf(String.IsNullOrEmpty(spouse_type.Passport.Given), NONAME_STR, spouse_type.Passport.Given),
							 IIf(String.IsNullOrEmpty(spouse_type.Passport.Code), NONAME_STR, spouse_type.Passport.Code))
	End Function

	''' <summary>
	''' Дата заключения брака
	''' </summary>
	Public Shared Function MarriageDate(ByVal spouse_type As GALRIRIX.GARTARO.Domain.Debtor.Spouse) As String
		Return spouse_type.Marriage.DateOfMarriage.Trim()
	End Function

	''' <summary>
	''' Серия свидетельства о браке
	''' </summary>
	Public Shared Function MarriageCertificateSerial(ByVal spouse_type As GALRIRIX.GARTARO.Domain.Debtor.Spouse) As String
		If Not String.IsNullOrWhiteSpace(spouse_type.Marriage.DateOfDivorce) Then
			Return String.Empty
		End If
		Return spouse_type.CertificateSerial
	End Function

	''' <summary>
	''' Номер свидетельства о браке
	''' </summary>
	Public Shared Function MarriageCertificateNumber(ByVal spouse_type As GALRIRIX.GARTARO.Domain.Debtor.Spouse) As String
		If Not String.IsNullOrWhiteSpace(spouse_type.Marriage.DateOfDivorce) Then
			Return String.Empty
		End If
		Return spouse_type.CertificateNumber
	End Function

	''' <summary>
	''' Кем выдано свидетельство о браке
	''' </summary>
	Public Shared Function MarriageCertificateIssuer(ByVal spouse_type As GALRIRIX.GARTARO.Domain.Debtor.Spouse) As String
		If Not String.IsNullOrWhiteSpace(spouse_type.Marriage.DateOfDivorce) Then
			Return String.Empty
		End If
		Return spouse_type.CertificateIssued
	End Function

	''' <summary>
	''' Сертификат брака.
	''' </summary>
	Public Shared Function MarriageCertificateText(ByVal spouse_type As GALRIRIX.GARTARO.Domain.Debtor.Spouse) As String
		If Not String.IsNullOrWhiteSpace(spouse_type.Marriage.DateOfDivorce) Then
			Return String.Empty
		End If
		Return String.Format("Свидетельство о заключении брака: дата заключения {0}, серия {1}, номер {2}, выдано: {3}",
							 IIf(String.IsNullOrWhiteSpace(spouse_type.Marriage.DateOfMarriage.Trim()), NONAME_STR, spouse_type.Marriage.DateOfMarriage.Trim()),
							 IIf(String.IsNullOrWhiteSpace(spouse_type.CertificateSerial.Trim()), NONAME_STR, spouse_type.CertificateSerial.Trim()),
							 IIf(String.IsNullOrWhiteSpace(spouse_type.CertificateNumber.Trim()), NONAME_STR, spouse_type.CertificateNumber.Trim()),
							 IIf(String.IsNullOrWhiteSpace(spouse_type.CertificateIssued.Trim()), NONAME_STR, spouse_type.CertificateIssued.Trim()))
	End Function

	''' <summary>
	''' Дата расторжения брака
	''' </summary>
	Public Shared Function DivorceDate(ByVal spouse_type As GALRIRIX.GARTARO.Domain.Debtor.Spouse) As String
		Return spouse_type.Marriage.DateOfDivorce.Trim()
	End Function

	''' <summary>
	''' Серия свидетельства о расторжении брака
	''' </summary>
	Public Shared Function DivorceCertificateSerial(ByVal spouse_type As GALRIRIX.GARTARO.Domain.Debtor.Spouse) As String
		If Not String.IsNullOrWhiteSpace(spouse_type.Marriage.DateOfDivorce) Then
			Return spouse_type.CertificateSerial
		End If
		Return String.Empty
	End Function

	''' <summary>
	''' Номер свидетельства о расторжении брака
	''' </summary>
	Public Shared Function DivorceCertificateNumber(ByVal spouse_type As GALRIRIX.GARTARO.Domain.Debtor.Spouse) As String
		If Not String.IsNullOrWhiteSpace(spouse_type.Marriage.DateOfDivorce) Then
			Return spouse_type.CertificateNumber
		End If
		Return String.Empty
	End Function

	''' <summary>
	''' Кем выдано свидетельство о рассторжении брака
	''' </summary>
	Public Shared Function DivorceCertificateIssuer(ByVal spouse_type As GALRIRIX.GARTARO.Domain.Debtor.Spouse) As String
		If Not String.IsNullOrWhiteSpace(spouse_type.Marriage.DateOfDivorce) Then
			Return spouse_type.CertificateIssued
		End If
		Return String.Empty
	End Function

	''' <summary>
	''' Cертификат расторжения брака
	''' </summary>
	Public Shared Function DivorceCertificateText(ByVal spouse_type As GALRIRIX.GARTARO.Domain.Debtor.Spouse) As String
		If Not String.IsNullOrWhiteSpace(spouse_type.Marriage.DateOfDivorce.Trim()) Then
			Return String.Format("Свидетельство о расторжении брака: дата расторжения {0}, серия {1}, номер {2}, выдано: {3}",
							 IIf(String.IsNullOrWhiteSpace(spouse_type.Marriage.DateOfDivorce.Trim()), NONAME_STR, spouse_type.Marriage.DateOfDivorce.Trim()),
							 IIf(String.IsNullOrWhiteSpace(spouse_type.CertificateSerial.Trim()), NONAME_STR, spouse_type.CertificateSerial.Trim()),
							 IIf(String.IsNullOrWhiteSpace(spouse_type.CertificateNumber.Trim()), NONAME_STR, spouse_type.CertificateNumber.Trim()),
							 IIf(String.IsNullOrWhiteSpace(spouse_type.CertificateIssued.Trim()), NONAME_STR, spouse_type.CertificateIssued.Trim()))
		Else
			Return String.Empty
		End If
	End Function
End Class


End Namespace
