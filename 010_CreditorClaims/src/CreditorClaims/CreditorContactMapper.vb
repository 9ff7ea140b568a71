' Converts contact rows of the ContactDS dataset to and from creditor objects, search results and
' JSON, and builds the settings a client uses to query external company, bank and branch lookups.
' Reading runs from BuildCreditor through a per-type builder into ConvertADdressForm and
' GetCreditorБанк, and writing runs back through ApplyCreditor, the SaveData methods and
' ConvertAdressForm. Both directions must keep the same column conventions: the organization name
' in lastname, the director as one string, the postal address in the "2" columns, and a bank
' contact's BIK and correspondent account in firstname and middlename. Contact-type Guids and the
' wire type strings are mapped by two mirrored Select Case blocks, and the passport category list
' is loaded once and shared by every call.
Imports System.Text.RegularExpressions
Imports GALRIRIX.GARTARO.Analytics.Serialization
Imports GALRIRIX.GARTARO.CreditorRegistry.Models
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Data.ContactDS
Imports GALRIRIX.GARTARO.Domain.Address
Imports GALRIRIX.GARTARO.Domain.Search
Imports Newtonsoft.Json
Imports GALRIRIX.GARTARO.Common
Imports log4net

Namespace CreditorClaims
Public Class CreditorContactMapper

#Region "Поля (приватные)"

    ''' <summary>
    ''' Used only when BuildContactFull fails to turn a region value into a number.
    ''' </summary>
    Private Shared _Log As ILog = LogManager.GetLogger(GetType(CreditorContactMapper))

#End Region

#Region "Поля (статические)"

    ''' <summary>
    ''' Backing field for PassportCategories; stays Nothing until the property is first read.
    ''' </summary>
    Private Shared _PassportCategories As List(Of KeyValue)

#End Region

#Region "Свойства (статические)"

    Private Shared ReadOnly Property PassportCategories As List(Of KeyValue)
        Get
            ' The first access builds the list from AccountCategoryCash and keeps it for the life
            ' of the process, so categories added later are not seen by the lookups below.
            If _PassportCategories Is Nothing Then
                _PassportCategories = New AccountCategoryCash().PassportCategories.Cast(Of KeyValue).ToList()
            End If
            Return _PassportCategories
        End Get
    End Property

#End Region

#Region "Методы (общие)"

    Public Shared Function BuildCreditor(ByVal contact As ContactDS.ContactRow) As Object
        ' Only the individual type id produces a КредиторФЛ; every other type id, including one
        ' not in ConvertTypeContact, produces a КредиторЮЛ.
        If contact.type_id = DBCommon.GetGuid(DBCommon.ContactType.Физическое_лицо) Then
            Return CreditorНатуральноеЛицоToJson(contact)
        Else
            Return CreditorЮридическоеЛицоToJson(contact)
        End If
    End Function

    Public Shared Function PassportValueByKey(ByVal id As Guid) As String
        ' Linear search by key; when no category matches, the result is Nothing rather than an
        ' error, so the caller gets a null document-type text.
        Dim accountCategory As KeyValue = PassportCategories.FirstOrDefault(Function(item) item.Key = id)
        Return If(accountCategory Is Nothing, Nothing, accountCategory.Value)
    End Function

    Private Shared Function GetPassportIdByValue(ByVal passportType As String) As Guid
        ' Reverse lookup by exact text; when no category has this value, Guid.Empty is returned,
        ' and SaveDataФизЛицо stores that in passport_id.
        Dim category As KeyValue = PassportCategories.FirstOrDefault(Function(item) item.Value = passportType)
        Return If(category Is Nothing, Guid.Empty, category.Key)
    End Function

    ''' <summary>
    ''' Тип is fixed to "natural", which ConvertTypeAccount maps back to the individual type when
    ''' ApplyCreditor writes the creditor again.
    ''' </summary>
    Private Shared Function CreditorНатуральноеЛицоToJson(ByVal contact As ContactDS.ContactRow) As КредиторФЛ
        ' Unlike BuildContactSearchResult, a null passport_id yields a null document type here,
        ' with no fallback to the default passport category.
        Dim creditor As New КредиторФЛ With {
            .ContactId = contact.contact_id,
            .КонтактныеТелефоны = contact.phone,
            .БанковскиеАтрибуты = GetCreditorБанк(contact, True),
            .Тип = "natural",
            .Адрес = New АдресКредитора With {
                .Фактический = ConvertADdressForm(contact, False),
                .Почтовый = ConvertADdressForm(contact, True)
            },
            .Фамилия = contact.lastname,
            .Имя = contact.firstname,
            .Отчество = contact.middlename,
            .Паспорт = New ПаспортКредитора With {
                .Серия = contact.passport_series,
                .Номер = contact.passport_number,
                .ДатаВыдачи = "",
                .КемВыдан = New КемВыданПаспорт With {
                    .Текст = contact.passport_given
                }
            },
            .ТипДокументаФизЛица = If(contact.Ispassport_idNull, Nothing, PassportValueByKey(contact.passport_id)),
            .ИНН = contact.inn,
            .ОГРН = contact.ogrn
        }
        Return creditor
    End Function

    ''' <summary>
    ''' Reads one of two address column sets: isPostal True selects the "2" columns and
    ''' id_region_postal, False the primary ones. Null columns become empty strings and a null
    ''' region code becomes 0, so the Address never carries database nulls.
    ''' </summary>
    Private Shared Function ConvertADdressForm(ByVal contact As ContactDS.ContactRow, Optional ByVal isPostal As Boolean = False) As Address
        Dim address As New Address
        If isPostal Then
            address.PostIndex = If(contact.Ispost_index2Null, String.Empty, contact.post_index2)
            address.Country = If(contact.Iscountry2Null, String.Empty, contact.country2)
            address.Subject = If(contact.Isregion2Null, String.Empty, contact.region2)
            address.City = If(contact.Iscity2Null, String.Empty, contact.city2)
            address.Street = If(contact.Isa_address2Null, String.Empty, contact.a_address2)
            address.RegionCode = If(contact.Isid_region_postalNull, 0, contact.id_region_postal)
        Else
            address.PostIndex = If(contact.Ispost_indexNull, String.Empty, contact.post_index)
            address.Country = If(contact.IscountryNull, String.Empty, contact.country)
            address.Subject = If(contact.Isregion1Null, String.Empty, contact.region1)
            address.City = If(contact.IscityNull, String.Empty, contact.city)
            address.Street = If(contact.Isa_addressNull, String.Empty, contact.a_address)
            address.RegionCode = If(contact.Isid_regionNull, 0, contact.id_region)
        End If
        Return address
    End Function

    ''' <summary>
    ''' Mirror of ConvertADdressForm that writes an Address back into the same column set, so a read
    ''' followed by ApplyCreditor lands in the columns it came from. Values are stored as given,
    ''' with no null handling.
    ''' </summary>
    Private Shared Sub ConvertAdressForm(ByVal contact As ContactDS.ContactRow, ByVal address As Address, Optional ByVal isPostal As Boolean = False)
        If isPostal Then
            contact.post_index2 = address.PostIndex
            contact.country2 = address.Country
            contact.region2 = address.Subject
            contact.city2 = address.City
            contact.a_address2 = address.Street
            contact.id_region_postal = address.RegionCode
        Else
            contact.post_index = address.PostIndex
            contact.country = address.Country
            contact.region1 = address.Subject
            contact.city = address.City
            contact.a_address = address.Street
            contact.id_region = address.RegionCode
        End If
    End Sub

    Private Shared Function CreditorЮридическоеЛицоToJson(ByVal contact As ContactDS.ContactRow) As КредиторЮЛ
        ' The director string is split on single whitespace characters into at most three pieces,
        ' and the third keeps the rest. For example, "Smith John Paul Jr" gives Smith, John and
        ' "Paul Jr". This reverses SaveDataЮридическоеЛицо, which stores Руководитель.FullName in
        ' one column.
        Dim DIR As String() = New Regex("\s").Split(contact.director, 3)
        Dim Surname As String = String.Empty
        Dim Name As String = String.Empty
        Dim Patronymic As String = String.Empty
        ' Each guard keeps a missing piece empty; "Smith" alone gives an empty name and
        ' patronymic.
        If DIR.Length > 0 Then
            Surname = DIR(0).Trim
        End If
        If DIR.Length > 1 Then
            Name = DIR(1).Trim
        End If
        If DIR.Length > 2 Then
            Patronymic = DIR(2).Trim
        End If
        ' Тип comes from ConvertTypeContact so the organization subtype (court, bank, tax and so
        ' on) survives the round trip; Наименование is taken from ContactFullName.
        Dim creditor As New КредиторЮЛ With {
            .ContactId = contact.contact_id,
            .Наименование = contact.ContactFullName,
            .СокращенноеНаименование = If(contact.IsshortnameNull, String.Empty, contact.shortname),
            .Руководитель = New РуководительКредитора With {
                .Фамилия = Surname,
                .Имя = Name,
                .Отчество = Patronymic
            },
            .КонтактныеТелефоны = contact.phone,
            .БанковскиеАтрибуты = GetCreditorБанк(contact, False),
            .Тип = ConvertTypeContact(contact.type_id),
            .Адрес = New АдресКредитора With {
                .Фактический = ConvertADdressForm(contact, False),
                .Почтовый = ConvertADdressForm(contact, True)
            },
            .ИНН = contact.inn,
            .ОГРН = contact.ogrn
        }
        Return creditor
    End Function

    ''' <summary>
    ''' Inverse of ConvertTypeAccount. Any Guid not listed, the individual type included, falls to
    ''' "natural", which ConvertTypeAccount maps to the individual type; for example, Суд becomes
    ''' "court" and then Суд again.
    ''' </summary>
    Private Shared Function ConvertTypeContact(ByVal typeId As Guid) As String
        Select Case typeId
            Case DBCommon.GetGuid(DBCommon.ContactType.Суд)
                Return "court"
            Case DBCommon.GetGuid(DBCommon.ContactType.Юридическое_лицо)
                Return "company"
            Case DBCommon.GetGuid(DBCommon.ContactType.Печатное_издание)
                Return "press"
            Case DBCommon.GetGuid(DBCommon.ContactType.Иное)
                Return "other"
            Case DBCommon.GetGuid(DBCommon.ContactType.Банк___финансово_кредитное_учреждение)
                Return "bank"
            Case DBCommon.GetGuid(DBCommon.ContactType.Налоговая_инспекция)
                Return "tax"
            Case DBCommon.GetGuid(DBCommon.ContactType.Финансовый_управляющий)
                Return "commissioner"
            Case DBCommon.GetGuid(DBCommon.ContactType.Саморегулируемая_организация)
                Return "selfControl"
            Case Else
                Return "natural"
        End Select
    End Function

    Public Shared Function BuildContactSearchResult(ByVal contact As ContactDS.ContactRow, Optional ByVal flag As Boolean = False) As Object
        ' Text forms of both addresses via StringUtils.Address in the infDMfull form; the first
        ' comes from the primary columns, the second from the "2" columns. The structured Address
        ' objects are added separately below.
        Dim adressf As String = StringUtils.Address(contact.post_index, contact.region1, contact.city,
                                                    contact.a_address, GALRIRIX.GARTARO.Common.StringUtils.AddressForm.infDMfull)
        Dim correspondence_address = StringUtils.Address(contact.post_index2, contact.region2,
                                                         contact.city2, contact.a_address2, GALRIRIX.GARTARO.Common.StringUtils.AddressForm.infDMfull)
        Dim Bank As BankRequisites
        ' bank_is_structured decides the subtype. The structured values come straight from this
        ' row, with none of the linked-bank lookup that GetCreditorБанк does.
        If contact.bank_is_structured Then
            Bank = New BankStructured With {
                .Bank = New GALRIRIX.GARTARO.Domain.Search.Bank With {
                    .Name = contact.bank_name,
                    .BranchName = contact.bank_branch_name,
                    .BIK = contact.bank_bik,
                    .CorrespondentAccount = contact.bank_korrschet
                },
                .Account = contact.bank_schet
            }
        Else
            Bank = New BankNonStructured With {
                .Text = contact.bank_requisites
            }
        End If
        Dim Tshortname As String = String.Empty
        If Not contact.IsshortnameNull Then
            Tshortname = contact.shortname
        End If
        Dim strName As String = String.Empty
        ' Individuals get a display title from FullName(first, middle, last), with null parts as
        ' empty strings. Other types use the lastname column, which is where
        ' SaveDataЮридическоеЛицо puts the organization name.
        If contact.type_id = DBCommon.GetGuid(DBCommon.ContactType.Физическое_лицо) Then
            Dim lastName As String = String.Empty
            Dim firstName As String = String.Empty
            Dim middleName As String = String.Empty
            If Not contact.IslastnameNull Then
                lastName = contact.lastname
            End If
            If Not contact.IsfirstnameNull Then
                firstName = contact.firstname
            End If
            If Not contact.IsmiddlenameNull Then
                middleName = contact.middlename
            End If
            strName = StringUtils.FullName(firstName, middleName, lastName)
        Else
            Dim correspondent As String = String.Empty
            If Not contact.IslastnameNull Then
                correspondent = contact.lastname
            End If
            strName = correspondent
        End If
        Dim PassportType As String = ""
        ' A null passport_id falls back to the category keyed by AccountCategoryBO.PassportID, so
        ' search results show a document type whenever that category exists.
        If contact.Ispassport_idNull Then
            PassportType = PassportValueByKey(AccountCategoryBO.PassportID)
        Else
            PassportType = PassportValueByKey(contact.passport_id)
        End If
        ' ContactType uses the same mapping as the creditor Тип, so search results and creditor
        ' JSON agree on type strings.
        Dim res As New ContactSearchResult() With {
            .ShortTitle = strName,
            .ShortName = Tshortname,
            .FirstName = contact.firstname,
            .LastName = contact.lastname,
            .MiddleName = contact.middlename,
            .Director = contact.director,
            .INN = contact.inn,
            .OGRN = contact.ogrn,
            .City = contact.city,
            .AddressF = adressf,
            .FactAdress = ConvertADdressForm(contact),
            .СorrespondenceAddress = correspondence_address,
            .PostAddress = ConvertADdressForm(contact, True),
            .Bank = Bank,
            .Id = contact.contact_id,
            .Region = contact.region1,
            .Phone = contact.phone,
            .PassportType = PassportType,
            .PassportSeries = contact.passport_series,
            .PassportNumber = contact.passport_number,
            .PassportGiven = contact.passport_given,
            .ContactType = ConvertTypeContact(contact.type_id)
        }
        Return res
    End Function

    ''' <summary>
    ''' Bank contacts hold the BIK in firstname and the correspondent account in middlename, the
    ''' same columns GetCreditorБанк reads from a linked bank row. IsStructured is always True and
    ''' Id is sent as text.
    ''' </summary>
    Public Shared Function BuildBankSearchResult(ByVal contact As ContactDS.ContactRow) As BankSearchResult
        Dim res As New BankSearchResult() With {
            .Id = contact.contact_id.ToString,
            .ShortTitle = contact.ContactFullName,
            .INN = contact.inn,
            .OGRN = contact.ogrn,
            .City = contact.city,
            .Address = StringUtils.Address(contact.post_index, contact.region1, contact.city, contact.a_address, GALRIRIX.GARTARO.Common.StringUtils.AddressForm.infDMfull),
            .IsStructured = True,
            .BIK = contact.firstname,
            .CorrespondentAccount = contact.middlename
        }
        Return res
    End Function

    ''' <summary>
    ''' Returns bank attributes in one of two shapes, chosen by bank_is_structured.
    ''' </summary>
    Private Shared Function GetCreditorБанк(ByVal contact As ContactDS.ContactRow, ByVal flag As Boolean) As БанкКредитора
        If contact.bank_is_structured Then
            Dim tBankName = contact.bank_name
            Dim tBankBIK = contact.bank_bik
            Dim tBankCorrespondent = contact.bank_korrschet
            ' When any of name, BIK or correspondent account is empty and the row links a bank
            ' contact through a non-empty account_contact_id, that bank contact is loaded. Each of
            ' the three values is then replaced wherever the bank row has a non-empty value, even
            ' one that was already filled. For example, bank_name "Local", an empty BIK and a bank
            ' row with shortname "Bank A" and firstname "123456789" give "Bank A" and "123456789".
            If String.IsNullOrEmpty(tBankName) OrElse String.IsNullOrEmpty(tBankBIK) OrElse String.IsNullOrEmpty(tBankCorrespondent) Then
                If Not contact.Isaccount_contact_idNull AndAlso contact.account_contact_id <> Guid.Empty Then
                    Dim ds_contact As ContactDS = BO.ContactBO.GetById(contact.account_contact_id, Nothing)
                    ' If the linked id finds no row, the three values stay as they are on the
                    ' contact row.
                    If ds_contact.Contact.Count > 0 Then
                        Dim row_contact As ContactRow = ds_contact.Contact(0)
                        ' The short name wins; the full name is used only when the short name is
                        ' null or empty. If both are empty, the name from the contact row is kept.
                        If row_contact.IsshortnameNull OrElse String.IsNullOrEmpty(row_contact.shortname) Then
                            If Not row_contact.IsContactFullNameNull AndAlso Not String.IsNullOrEmpty(row_contact.ContactFullName) Then
                                tBankName = row_contact.ContactFullName
                            End If
                        Else
                            tBankName = row_contact.shortname
                        End If
                        If Not row_contact.IsfirstnameNull AndAlso Not String.IsNullOrEmpty(row_contact.firstname) Then
                            tBankBIK = row_contact.firstname
                        End If
                        If Not row_contact.IsmiddlenameNull AndAlso Not String.IsNullOrEmpty(row_contact.middlename) Then
                            tBankCorrespondent = row_contact.middlename
                        End If
                    End If
                End If
            End If
            ' Branch name and settlement account always come from the contact row, never from the
            ' linked bank.
            Dim BankCreditor = New БанкКредитора With {
                .Структурировано = contact.bank_is_structured,
                .Банк = New РеквизитыБанка With {
                    .Наименование = tBankName,
                    .Отделение = contact.bank_branch_name,
                    .БИК = tBankBIK,
                    .КорреспондентскийСчёт = tBankCorrespondent
                },
                .РасчётныйСчёт = contact.bank_schet
            }
            Return BankCreditor
        Else
            ' The unstructured shape carries only the free text; Банк is left unset.
            Return New БанкКредитора With {
                .Структурировано = contact.bank_is_structured,
                .Текст = contact.bank_requisites
            }
        End If
    End Function

    ''' <summary>
    ''' Splits free address text into parts with Parser; null or empty text returns Nothing, not an
    ''' empty Address.
    ''' </summary>
    Public Shared Function ParseAddress(ByVal text As String) As Address
        If String.IsNullOrEmpty(text) Then
            Return Nothing
        End If
        Dim address As New Address()
        address.PostIndex = Parser.GetPostIndex(text)
        address.Country = Parser.GetCountry(text)
        address.Subject = Parser.GetRegion(text)
        ' The region code is looked up from the parsed region name. When a code is found, Subject
        ' is replaced with the region name for that code, so different spellings of a region come
        ' out the same.
        address.RegionCode = RegionAddressHelper.CodeByRegion(address.Subject, True)
        address.City = Parser.GetCity(text)
        With address
            If Not String.IsNullOrEmpty(.RegionCode) Then
                .Subject = RegionAddressHelper.RegionByCode(.RegionCode)
            End If
            ' If the parser found none of the four parts, the whole text is kept as the street so
            ' nothing is lost; otherwise the street comes from GetAddressWithCountry.
            If String.IsNullOrEmpty(.PostIndex) AndAlso String.IsNullOrEmpty(.Country) AndAlso String.IsNullOrEmpty(.Subject) AndAlso String.IsNullOrEmpty(.City) Then
                .Street = text
            Else
                .Street = Parser.GetAddressWithCountry(text)
            End If
        End With
        Return address
    End Function

#End Region

#Region "Методы (public)"

    ''' <summary>
    ''' Builds a ContactFull from the key/value result of an external company lookup. Each missing
    ''' or empty key becomes an empty string, and id and date_reg are always blank.
    ''' </summary>
    Public Shared Function BuildContactFull(ByVal values As Dictionary(Of String, Object)) As ContactFull
        Dim result As New ContactFull()
        result.id = String.Empty
        result.address = GetDictionaryParameter(values, "address")
        result.addressf = GetDictionaryParameter(values, "addressf")
        result.date_reg = String.Empty
        result.fio = GetDictionaryParameter(values, "fio")
        ' The alert fires only when no fio came back and a contactType other than "person" is
        ' present; a missing contactType shows nothing. The build goes on either way.
        If String.IsNullOrEmpty(result.fio) Then
            Dim contactType = GetDictionaryParameter(values, "contactType")
            If Not String.IsNullOrEmpty(contactType) AndAlso contactType <> "person" Then
                Alert.Info(Nothing, "Данные о руководителе (уполномоченном представителе) заполнить не удалось, заполните данные вручную.")
            End If
        End If
        result.inn = GetDictionaryParameter(values, "inn")
        result.ogrn = GetDictionaryParameter(values, "ogrn")
        ' A numeric value such as "77" becomes 77 and then its region name through RegionByCode. A
        ' value that does not convert, such as "abc", raises InvalidCastException, which is
        ' logged, and result.region stays unset.
        If values.ContainsKey("region") AndAlso Not String.IsNullOrEmpty(GetDictionaryParameter(values, "region")) Then
            Dim region_code As Integer = -1
            Try
                region_code = CInt(values("region"))
                result.region = RegionAddressHelper.RegionByCode(region_code)
            Catch ex As InvalidCastException
                _Log.ErrorFormat("Ошибка во время приведения код региона к числу, во время сохранения организации, полученной с сервиса probili.ru. Код региона: {0}", GetDictionaryParameter(values, "region"))
            End Try
        End If
        result.stitle = GetDictionaryParameter(values, "stitle")
        result.title = GetDictionaryParameter(values, "title")
        Return result
    End Function

    ''' <summary>
    ''' A null dictionary, a missing key, or a null or empty value all give an empty string; any
    ''' other value is returned through ToString.
    ''' </summary>
    Private Shared Function GetDictionaryParameter(ByVal values As Dictionary(Of String, Object), ByVal key As String) As String
        Dim retval As String
        Dim defaultValue As String = String.Empty
        If values IsNot Nothing AndAlso values.ContainsKey(key) AndAlso Not String.IsNullOrEmpty(values(key)) Then
            retval = values(key).ToString()
        Else
            retval = defaultValue
        End If
        Return retval
    End Function

    ''' <summary>
    ''' Reverses BuildCreditor: type-specific fields first, then the fields every creditor shares.
    ''' ИНН and ОГРН are written last, so they replace the values the legal-entity step copied from
    ''' contactFull.
    ''' </summary>
    Public Shared Sub ApplyCreditor(ByRef contact As ContactDS.ContactRow, ByVal contactFull As ContactFull, ByVal creditor As Кредитор)
        If creditor.IsPhysical Then
            SaveDataФизЛицо(contact, DirectCast(creditor, КредиторФЛ))
        Else
            SaveDataЮридическоеЛицо(contact, DirectCast(creditor, КредиторЮЛ), contactFull)
        End If
        ' The actual and the postal addresses are written for every creditor.
        ConvertAdressForm(contact, creditor.Адрес.Фактический)
        ConvertAdressForm(contact, creditor.Адрес.Почтовый, True)
        contact.phone = creditor.КонтактныеТелефоны
        contact.bank_is_structured = creditor.БанковскиеАтрибуты.Структурировано
        ' Only the columns of the chosen bank shape are written; the columns of the other shape
        ' keep their old values.
        If contact.bank_is_structured Then
            contact.bank_name = creditor.БанковскиеАтрибуты.Банк.Наименование
            contact.bank_branch_name = creditor.БанковскиеАтрибуты.Банк.Отделение
            contact.bank_bik = creditor.БанковскиеАтрибуты.Банк.БИК
            contact.bank_korrschet = creditor.БанковскиеАтрибуты.Банк.КорреспондентскийСчёт
            contact.bank_schet = creditor.БанковскиеАтрибуты.РасчётныйСчёт
        Else
            contact.bank_requisites = creditor.БанковскиеАтрибуты.Текст
        End If
        contact.inn = creditor.ИНН
        contact.ogrn = creditor.ОГРН
    End Sub

    ''' <summary>
    ''' The type Guid comes from the Тип string. contactFull replaces the names only when both title
    ''' and stitle are non-empty; otherwise the two-argument overload runs. The director is stored
    ''' as one string, which CreditorЮридическоеЛицоToJson splits back into three parts.
    ''' </summary>
    Private Shared Sub SaveDataЮридическоеЛицо(ByRef contact As ContactDS.ContactRow, ByVal creditor As КредиторЮЛ, ByVal contactFull As ContactFull)
        contact.type_id = ConvertTypeAccount(creditor.Тип)
        If Not IsNothing(contactFull) Then
            ' These inn and ogrn values are overwritten by ApplyCreditor once this method returns.
            contact.inn = contactFull.inn
            contact.ogrn = contactFull.ogrn
            If Not String.IsNullOrEmpty(contactFull.title) AndAlso Not String.IsNullOrEmpty(contactFull.stitle) Then
                contact.lastname = contactFull.title
                contact.ContactFullName = contactFull.title
                contact.shortname = contactFull.stitle
            Else
                SaveDataЮридическоеЛицо(contact, creditor)
            End If
        Else
            SaveDataЮридическоеЛицо(contact, creditor)
        End If
        Dim SurnameDirector As String = creditor.Руководитель.Фамилия
        Dim NameDirector As String = creditor.Руководитель.Имя
        Dim PatronymicDirector As String = creditor.Руководитель.Отчество
        contact.director = creditor.Руководитель.FullName
    End Sub

    ''' <summary>
    ''' The name is written only while lastname is empty, so an organization that already has a name
    ''' keeps it. The short name is replaced only by a non-empty value.
    ''' </summary>
    Private Shared Sub SaveDataЮридическоеЛицо(ByRef contact As ContactDS.ContactRow, ByVal creditor As КредиторЮЛ)
        If String.IsNullOrEmpty(contact.lastname) Then
            contact.lastname = creditor.Наименование
            contact.ContactFullName = creditor.Наименование
        End If
        If Not String.IsNullOrEmpty(creditor.СокращенноеНаименование) Then
            contact.shortname = creditor.СокращенноеНаименование
        End If
    End Sub

    ''' <summary>
    ''' Inverse of ConvertTypeContact. Any unrecognized string, "natural" and Nothing included,
    ''' gives the individual type.
    ''' </summary>
    Private Shared Function ConvertTypeAccount(ByVal typeName As String) As Guid
        Dim result As Guid
        Select Case typeName
            Case "court"
                result = DBCommon.GetGuid(DBCommon.ContactType.Суд)
            Case "company"
                result = DBCommon.GetGuid(DBCommon.ContactType.Юридическое_лицо)
            Case "press"
                result = DBCommon.GetGuid(DBCommon.ContactType.Печатное_издание)
            Case "other"
                result = DBCommon.GetGuid(DBCommon.ContactType.Иное)
            Case "bank"
                result = DBCommon.GetGuid(DBCommon.ContactType.Банк___финансово_кредитное_учреждение)
            Case "tax"
                result = DBCommon.GetGuid(DBCommon.ContactType.Налоговая_инспекция)
            Case "commissioner"
                result = DBCommon.GetGuid(DBCommon.ContactType.Финансовый_управляющий)
            Case "selfControl"
                result = DBCommon.GetGuid(DBCommon.ContactType.Саморегулируемая_организация)
            Case Else
                result = DBCommon.GetGuid(DBCommon.ContactType.Физическое_лицо)
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Overwrites every individual column. passport_id is found from the document-type text and is
    ''' Guid.Empty when the text matches no category.
    ''' </summary>
    Private Shared Sub SaveDataФизЛицо(ByRef contact As ContactDS.ContactRow, ByVal creditor As КредиторФЛ)
        contact.type_id = DBCommon.GetGuid(DBCommon.ContactType.Физическое_лицо)
        contact.lastname = creditor.Фамилия
        contact.firstname = creditor.Имя
        contact.middlename = creditor.Отчество
        contact.ContactFullName = creditor.FullName
        contact.passport_id = GetPassportIdByValue(creditor.ТипДокументаФизЛица)
        contact.passport_series = creditor.Паспорт.Серия
        contact.passport_number = creditor.Паспорт.Номер
        ' The issue date and the issuer share one column, joined by a space when a date is given.
        ' On output the whole column goes back into the issuer text and the date is sent empty.
        contact.passport_given = If(String.IsNullOrEmpty(creditor.Паспорт.ДатаВыдачи), creditor.Паспорт.КемВыдан.Текст, creditor.Паспорт.ДатаВыдачи & " " & creditor.Паспорт.КемВыдан.Текст)
    End Sub

    ''' <summary>
    ''' Without a bank INN, banks are searched by text; with one, only branches of that bank
    ''' matching the query are returned. Each row becomes a BankSearchResult in a JSON array, and an
    ''' empty result gives "[]".
    ''' </summary>
    Public Shared Function SearchBanksJson(ByVal query As String, Optional ByVal bankInn As String = Nothing) As String
        Dim contacts_ds As ContactDS = Nothing
        If String.IsNullOrEmpty(bankInn) Then
            contacts_ds = BO.ContactBO.FindBankByString(query, False)
        Else
            contacts_ds = BO.ContactBO.FindBankBranch(query, bankInn, Nothing)
        End If
        Return JsonConvert.SerializeObject(contacts_ds.Contact.Select(Function(bankRow) BuildBankSearchResult(bankRow)))
    End Function

    Public Shared Function SearchContactsJson(ByVal query As String, ByVal flag As Boolean) As String
        Return SerializeContacts(BO.ContactBO.FindContactByString(query, flag))
    End Function

    ''' <summary>
    ''' Each row becomes a ContactSearchResult, in dataset order; an empty table serializes as "[]".
    ''' </summary>
    Public Shared Function SerializeContacts(ByVal contacts As ContactDS) As String
        Dim contacts_list As New List(Of GALRIRIX.GARTARO.Domain.Search.ContactSearchResult)()
        For Each row In contacts.Contact
            contacts_list.Add(BuildContactSearchResult(row))
        Next
        Return JsonConvert.SerializeObject(contacts_list)
    End Function

    ''' <summary>
    ''' Starts from the base settings and replaces only SearchUrl with a suggest query on the same
    ''' server, with an empty region code. The token and version are embedded, and %QUERY is left
    ''' for the client to fill.
    ''' </summary>
    Public Shared Function GetEgripSearchSettingsJson() As String
        Dim contacts_search As SearchSettings = CreateSearchSettings()
        contacts_search.SearchUrl = String.Format("{0}/egrip/suggest?token={1}&regionCode=&search=%QUERY&ver={2}",
                                                  contacts_search.ProbiliServer, contacts_search.Token, contacts_search.Version)
        Return JsonConvert.SerializeObject(contacts_search)
    End Function

    Public Shared Function GetSearchSettingsJson() As String
        Return JsonConvert.SerializeObject(CreateSearchSettings())
    End Function

    ''' <summary>
    ''' Bank lookups switch the server to RbnkLink and carry no license token; the client
    ''' substitutes %QUERY and gets at most 10 results.
    ''' </summary>
    Public Shared Function GetBankSearchSettingsJson() As String
        Dim banks_search As SearchSettings = CreateSearchSettings()
        banks_search.ProbiliServer = Settings.Instance.RbnkLink
        banks_search.SearchUrl = String.Format("{0}/api-gartaro.php?action=select.banks&query=%QUERY&options[limit]=10", banks_search.ProbiliServer)
        Return JsonConvert.SerializeObject(banks_search)
    End Function

    ''' <summary>
    ''' Same query as the base URL from CreateSearchSettings, except the category option is set to
    ''' bank.
    ''' </summary>
    Public Shared Function GetCompanySearchSettingsJson() As String
        Dim banks_search As SearchSettings = CreateSearchSettings()
        banks_search.SearchUrl = String.Format("{0}/rest/company?auth_token={1}&query=%QUERY&limit=20&offset=0&ver={2}&options[category]=bank&options[region]=&options[city]=&options[street]=&options[ogrn]=&options[inn]=&options[okpo]=&options[bik]=&options[kpp]=&options[court]=",
                                               banks_search.ProbiliServer, banks_search.Token, banks_search.Version)
        Return JsonConvert.SerializeObject(banks_search)
    End Function

    Public Shared Function GetFilialSearchSettingsJson() As String
        Dim banks_search As SearchSettings = CreateSearchSettings()

        banks_search.ProbiliServer = Settings.Instance.RbnkLink

        ' Two placeholders, %QUERY and %INN, are left for the client; this pairs with
        ' SearchBanksJson, which searches branches when given a bank INN.
        banks_search.SearchUrl = String.Format("{0}/api-gartaro.php?action=select.filials&query=%QUERY&options[inn]=%INN&options[limit]=10",
                                               banks_search.ProbiliServer)

        Return JsonConvert.SerializeObject(banks_search)
    End Function

    ''' <summary>
    ''' Base settings shared by every Get*SettingsJson method. The license id serves as the token.
    ''' If reading it throws, the token stays empty and SearchAvailable is False, but the URL is
    ''' still built with the empty token.
    ''' </summary>
    Public Shared Function CreateSearchSettings() As SearchSettings
        Dim token As String = String.Empty
        Dim search_available As Boolean = True
        Try
            token = LicenseService.License.license_id
        Catch
            search_available = False
        End Try
        Dim probili_server As String = Settings.Instance.ALinkAnalytics
        Dim version As String = Settings.Instance.PRODUCT_VERSION_FULL
        Dim search_url As String = String.Format("{0}/rest/company?auth_token={1}&query=%QUERY&limit=20&offset=0&ver={2}&options[category]=&options[region]=&options[city]=&options[street]=&options[ogrn]=&options[inn]=&options[okpo]=&options[bik]=&options[kpp]=&options[court]=",
                                                 probili_server, token, version)
        ' Support counts as active while MaxSupportDate has not passed or the configuration is a
        ' trial; for example, an expired date on a trial still gives True.
        Dim support_active As Boolean = ((GartaroState.MaxSupportDate >= Date.Now) OrElse StartupModule.PendingConfig.IsTrial)
        Return New SearchSettings() With {
            .SearchAvailable = search_available,
            .Token = token,
            .SearchUrl = search_url,
            .SupportIsActive = support_active,
            .ProbiliServer = probili_server,
            .Version = version
        }
    End Function

#End Region

End Class
End Namespace
