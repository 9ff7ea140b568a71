' Imports rows read from an Excel template of building-registry claims into the procedure's
' buildings, contacts, creditor registry entries and claims. ImportRegistryItems walks the items
' in order. For each item it finds or creates the building by name, then finds or creates the
' creditor contact. It then creates one claim, plus a second damage claim when AmountOfDamage is
' positive, through one of the two CreateClaimImport overloads, which find or create the registry
' entry via CreateRegistryImport. Per-run dictionaries carry ids and numbers between items, and
' the procedure id and claim reason sit in shared fields that the helpers read, so
' ImportRegistryItems must set them before any helper runs.
Imports System.Text
Imports System.Text.RegularExpressions

Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Common.Parser
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Domain
Imports GALRIRIX.GARTARO.Domain.RegistryBuilding


Namespace Cases

    Public Class RegistryImporter

        ' Шаблон импорта требований из excel для Управления реестром строительства

        Private Shared _strClaimReason As String
        ''' <summary>
        ''' Classifier ids that IdentifyPassportImport writes to the contact's passport_id. The
        ''' first is used when PassportGiven is empty or the code looks like ddd-ddd, the second for
        ''' the roman-numeral series pattern, and the third otherwise.
        ''' </summary>
        Private Shared ReadOnly ClassifierId_CardPassport As Guid = New Guid("{0000012C-0000-0000-0000-000000000000}")
        Private Shared ReadOnly ClassifierId_RfPassportOld As Guid = New Guid("{0000012E-0000-0000-0000-000000000000}")
        Private Shared ReadOnly ClassifierId_RfPassportNew As Guid = New Guid("{00000136-0000-0000-0000-000000000000}")


        Public Sub New()

        End Sub

        ''' <summary>
        ''' Procedure id from the latest ImportRegistryItems call. Every row the helpers create is
        ''' stamped with it, and the BO numbering calls are scoped by it.
        ''' </summary>
        Private Shared Property _manProcId As Guid

        ''' <summary>
        ''' Returns the ids of every building row in the procedure's building dataset after the run:
        ''' buildings loaded at the start plus any created for unmatched names. Nothing here catches
        ''' exceptions, so the first exception from a helper ends the loop, and items before it have
        ''' already gone through their BO Create calls.
        ''' </summary>
        Public Shared Function ImportRegistryItems(ByVal importItems As List(Of RegistryBuildingImportInfo), _
                               ByVal manProcId As Guid, _
                               ByVal strClaimReason As String, _
                               ByVal isApartmentType As Boolean _
                               ) As List(Of Guid)

            _manProcId = manProcId
            _strClaimReason = strClaimReason

            ' Maps a registry key ("queue-part_buildingNumber_passportId") to the registry entry
            ' id. Later items for the same creditor, building, queue and part then add claims to
            ' one entry instead of creating another.
            Dim dct_BuildId As New Dictionary(Of String, Guid)
            ' Maps "buildingNumber_passportId" to the creditor number, so a creditor keeps one
            ' creditor_no across all queues and parts of the same building within this run.
            Dim dct_RegNumbers As New Dictionary(Of String, Long)
            ' Maps CreditorPassportId to the contact id chosen for it, so each passport id causes
            ' at most one contact lookup or creation per run.
            Dim dct_ContactId As New Dictionary(Of String, Guid)
            ' Claim numbers shared by co-owners, keyed by claim group id. Main claims use this
            ' dictionary and damage claims use dct_ClaimNumbersOther, so the two kinds keep
            ' separate numbering within a group.
            Dim dct_ClaimNumbers As New Dictionary(Of Guid, ClaimNumbers)
            Dim dct_ClaimNumbersOther As New Dictionary(Of Guid, ClaimNumbers)
            ' Loaded once. New buildings are appended to this same dataset, so later items with
            ' the same name find them in the FirstOrDefault search below.
            Dim dsBuilding As BuildingDS = BuildingBO.GetByManProc(_manProcId)
            ' Next free building number, fetched once and then incremented locally for each new
            ' building. Several new buildings in one run therefore get consecutive numbers.
            Dim buildingNumber As Integer = BuildingBO.GetNextBuildingNumber(manProcId)

            ' Each item is processed fully (building, contact, then claims) before the next one,
            ' so an item sees every building, contact and registry entry created for the items
            ' before it.
            For Each elem In importItems
                Dim isClaimMoney As Boolean = IsMoney(elem.ClaimType)
                ' A positive AmountOfDamage adds the separate damage claim below, in addition to
                ' the main claim.
                Dim isClaimWithDamage As Boolean = elem.AmountOfDamage > 0

                ' объект строительства 
                Dim building As BuildingDS.BuildingRow = dsBuilding.Building.FirstOrDefault(Function(row) row.name = elem.BuildingName)

                ' Buildings match by exact name only; a name that differs in case or spacing
                ' produces a new building.
                If building IsNot Nothing Then
                    elem.BuildingId = building.building_id
                    ' The building number is kept as text because it becomes part of the registry
                    ' key and the creditor-number key.
                    elem.BuildingNumberLine = CStr(building.number)
                Else
                    ' A new building gets a fresh id and the current counter value.
                    ' BuildingNumberLine must be set before CreateBuildingImport, because that
                    ' method parses it into the row's number.
                    elem.BuildingId = Guid.NewGuid()
                    elem.BuildingNumberLine = CStr(buildingNumber)
                    buildingNumber += 1
                    CreateBuildingImport(elem, dsBuilding)
                End If

                ' контакт 
                If dct_ContactId.ContainsKey(elem.CreditorPassportId) Then
                    ' Reuses the contact already resolved for this passport id earlier in the run.
                    elem.ContactId = dct_ContactId(elem.CreditorPassportId)
                Else
                    ' An existing contact is searched for only when both series and number are
                    ' present. It must also match by full name, built as "Last First Middle" by
                    ' MakeTableName and compared exactly with CreditorName.
                    If Not String.IsNullOrEmpty(elem.PassportSeries) AndAlso Not String.IsNullOrEmpty(elem.PassportNumber) Then
                        Dim dsContactId As ContactDS = ContactBO.GetContactByPassport(elem.PassportSeries, elem.PassportNumber)
                        If dsContactId.Contact.Count > 0 Then
                            Dim refCreditor As ContactDS.ContactRow = dsContactId.Contact.FirstOrDefault(Function(row) MakeTableName(row.firstname, row.middlename, row.lastname) = elem.CreditorName)
                            If refCreditor IsNot Nothing Then
                                elem.ContactId = refCreditor.contact_id
                                ' The outer ContainsKey check guarantees this passport id is not
                                ' yet in the dictionary.
                                dct_ContactId.Add(elem.CreditorPassportId, elem.ContactId)
                            End If
                        End If
                    End If
                    ' Reached when the lookup was skipped or matched nothing; this relies on
                    ' ContactId being Guid.Empty when the item arrives. The id is assigned and
                    ' recorded before CreateContactImport, which copies it into the new contact
                    ' row.
                    If elem.ContactId = Guid.Empty Then
                        elem.ContactId = Guid.NewGuid()
                        dct_ContactId.Add(elem.CreditorPassportId, elem.ContactId)
                        CreateContactImport(elem)
                    End If
                End If

                ' The type value becomes the registry queue and the claim type passed to the BO
                ' numbering calls. It is 100 with part 0 when IsMoney holds, otherwise 10 with
                ' part 2.
                Dim type As Byte = CByte(IIf(isClaimMoney, 100, 10))
                Dim part As Byte = CByte(IIf(isClaimMoney, 0, 2))

                ' Example: type 10, part 2, building number "3" and passport id "P7" give
                ' "10-2_3_P7".
                Dim keyRegistry As String = String.Format("{0}-{1}_{2}_{3}", type.ToString, part.ToString, elem.BuildingNumberLine, elem.CreditorPassportId)

                ' The overload taking manProcId searches existing registry entries by building and
                ' contact. The other overload searches by contact, queue and part.
                If isClaimMoney Then
                    CreateClaimImport(elem, dct_BuildId, dct_RegNumbers, dct_ClaimNumbers, isApartmentType, keyRegistry, type, part, manProcId)
                Else
                    CreateClaimImport(elem, dct_BuildId, dct_RegNumbers, dct_ClaimNumbers, isApartmentType, keyRegistry, type, part)
                End If

                ' Damage adds a second claim on the same item in queue 10, part 4, with its own
                ' registry key and its own co-owner numbers. elem.CreditorId is overwritten with
                ' the damage entry's id.
                If isClaimWithDamage Then
                    ' если у нас еще и Ущерб заявлен, то отдельно добавляем ущерб. 
                    type = 10
                    part = 4
                    keyRegistry = String.Format("{0}-{1}_{2}_{3}", type.ToString, part.ToString, elem.BuildingNumberLine, elem.CreditorPassportId)
                    CreateClaimImport(elem, dct_BuildId, dct_RegNumbers, dct_ClaimNumbersOther, isApartmentType, keyRegistry, type, part)
                End If

            Next

            Return dsBuilding.Building.Select(Function(row) row.building_id).ToList()

        End Function


        ''' <summary>
        ''' Builds "Last First" from the trimmed parts and appends " Middle" only when the middle
        ''' name is non-empty. Example: ("Иван", "Петрович", "Сидоров") gives "Сидоров Иван
        ''' Петрович", and an empty middle name gives "Сидоров Иван". This order mirrors the name
        ''' split in CreateContactImport.
        ''' </summary>
        Private Shared Function MakeTableName(ByVal firstName As String, ByVal middleName As String, ByVal lastName As String) As String
            Dim strBuild As StringBuilder = New StringBuilder()
            strBuild.AppendFormat("{0} {1}", lastName.Trim, firstName.Trim)
            If (Not middleName Is Nothing) AndAlso middleName <> String.Empty Then
                strBuild.AppendFormat(" {0}", middleName.Trim)
            End If
            Return strBuild.ToString
        End Function

        ''' <summary>
        ''' Adds the row to the shared dsBuilding and saves it through BuildingBO.Create. Any
        ''' failure is rethrown with a fixed message and the original exception as inner exception.
        ''' </summary>
        Private Shared Sub CreateBuildingImport(ByVal importInfo As RegistryBuildingImportInfo, ByVal dsBuilding As BuildingDS)
            Try

                Dim dstRow As BuildingDS.BuildingRow = dsBuilding.Building.NewBuildingRow
                dstRow.building_id = importInfo.BuildingId
                dstRow.manproc_id = _manProcId
                ' The number round-trips from the counter in ImportRegistryItems through the
                ' BuildingNumberLine text.
                dstRow.number = CLng(importInfo.BuildingNumberLine)
                dstRow.name = importInfo.BuildingName
                dstRow.author = CreditorClaims.GartaroState.CurrentUser.Id
                dsBuilding.Building.AddBuildingRow(dstRow)
                BuildingBO.Create(dsBuilding)
                ' Marks the saved row unchanged, so the next BuildingBO.Create call on this same
                ' dataset is not handed it again as an added row.
                dsBuilding.AcceptChanges()

            Catch ex As Exception

                Throw New Exception("Ошибка при создании объекта строительства", ex)

            End Try
        End Sub

        ''' <summary>
        ''' Creates and saves one creditor contact from the item, using the ContactId already chosen
        ''' by ImportRegistryItems, then logs it for the procedure.
        ''' </summary>
        Private Shared Sub CreateContactImport(ByVal importInfo As RegistryBuildingImportInfo)
            Dim cRow As ContactDS.ContactRow
            Dim isGenderDefined As Boolean
            Dim male As Boolean
            Dim female As Boolean
            Try
                Dim tblContact As ContactDS = New ContactDS
                cRow = tblContact.Contact.NewContactRow

                cRow.contact_id = importInfo.ContactId
                ' The contact type is always creditor.
                cRow.type_id = DBCommon.GetGuid(DBCommon.ContactType.Creditor)

                isGenderDefined = False

                Dim indexes As Regex = New Regex("\s")
                ' Splits on whitespace into at most three parts: last name, first name, and
                ' everything after them as the middle name. Example: "Сидоров Иван Петрович" gives
                ' three parts, while a single word fills only lastname. Consecutive spaces produce
                ' empty parts.
                Dim arrResult As String() = indexes.Split(importInfo.CreditorName, 3)

                ' The middle name is checked for gender first; the last name is checked only if
                ' that check did not settle it.
                If arrResult.Length > 2 Then
                    cRow.middlename = arrResult(2)
                    isGenderDefined = StringUtils.CheckGenderByMiddleName(cRow.middlename, male, female)
                End If

                If arrResult.Length > 1 Then
                    cRow.firstname = arrResult(1)
                End If

                If arrResult.Length > 0 Then
                    cRow.lastname = arrResult(0)
                    If Not isGenderDefined Then
                        isGenderDefined = StringUtils.CheckGenderByLastName(cRow.lastname, male, female)
                    End If
                End If

                ' If a check succeeded but left both flags false, sex is not assigned here.
                If isGenderDefined Then
                    If female Then cRow.sex = False
                    If male Then cRow.sex = True
                Else
                    cRow.sex = True ' признак мужской пол, что представляет подавляющее большинство 
                End If

                ' MakeAddressImport splits the address into the post index, region, city and
                ' remainder columns.
                MakeAddressImport(cRow, importInfo.Address)
                cRow.celphone = importInfo.PhoneNumber
                cRow.bank_is_structured = False
                cRow.bank_requisites = importInfo.BankRequisites
                cRow.email = importInfo.Email
                ' IdentifyPassportImport must run before the next two lines. It can rewrite
                ' PassportSeries and PassportNumber on the item, and those rewritten values are
                ' the ones stored.
                cRow.passport_id = IdentifyPassportImport(importInfo)
                cRow.passport_series = importInfo.PassportSeries
                cRow.passport_number = importInfo.PassportNumber

                ' passport_given combines the subdivision code and the issue date: the code only,
                ' the date only, or "code, date" when both are present. It is empty when neither
                ' is present.
                Dim passportDt As String = String.Empty
                If importInfo.PassportDate.HasValue Then
                    passportDt = importInfo.PassportDate.Value.ToShortDateString
                End If

                If String.IsNullOrEmpty(importInfo.PassportCode) Then
                    cRow.passport_given = passportDt
                Else
                    cRow.passport_given = importInfo.PassportCode
                    If Not String.IsNullOrEmpty(passportDt) Then
                        cRow.passport_given += ", " & passportDt
                    End If
                End If

                ' The item's Number goes into the description so the contact can be traced back to
                ' its row in the file.
                cRow.description = "Контрагент создан для импорта требований из excel, номер в файле по порядку {" & importInfo.Number & "}"
                cRow.author = CreditorClaims.GartaroState.CurrentUser.Id
                tblContact.Contact.AddContactRow(cRow)
                ContactBO.Create(tblContact, Nothing)
                ' Logged after Create, using the procedure id from the shared field.
                CreditorClaims.ContactLogger.LogContact(tblContact, "", _manProcId)

            Catch ex As Exception

                Throw New Exception("Ошибка при создании записи о контрагенте", ex)

            End Try
        End Sub

        ''' <summary>
        ''' Each value returned by GetPostIndex, GetRegion and GetCity is trimmed and cut to 255
        ''' characters. The values are then stripped from the front of the address in that order,
        ''' with leading commas and spaces removed after each, and what is left goes to a_address2.
        ''' An empty or null address leaves all four columns untouched.
        ''' </summary>
        Private Shared Sub MakeAddressImport(ByRef contactRow As ContactDS.ContactRow, ByVal address As String)
            CheckNullValues(address)
            If Not String.IsNullOrEmpty(address) Then
                ' Collapses each doubled comma in a single pass, so ",,," becomes ",,".
                address = address.Replace(",,", ",")
                Dim postIndex As String = GetPostIndex(address)
                CheckNullValues(postIndex)
                Dim region As String = GetRegion(address)
                CheckNullValues(region)
                Dim city As String = GetCity(address)
                CheckNullValues(city)

                Dim result As String = address
                ' Removes any run of commas and surrounding spaces at the start, so "  , , street"
                ' becomes "street".
                Dim indexes As Regex = New Regex("^(\s*,\s*)+")
                ' A value is removed only when it sits at the very start of what remains;
                ' otherwise the address keeps it. Example: for "123456, Region, City, street 1",
                ' if the helpers return "123456", "Region" and "City", the remainder is "street
                ' 1".
                Dim regPostIndex As Regex = New Regex("^" & MakeTableName(postIndex))
                result = regPostIndex.Replace(result, "")
                result = indexes.Replace(result, "")

                Dim regRegion As Regex = New Regex("^" & MakeTableName(region))
                result = regRegion.Replace(result, "")
                result = indexes.Replace(result, "")

                Dim regCity As Regex = New Regex("^" & MakeTableName(city))
                result = regCity.Replace(result, "")
                result = indexes.Replace(result, "")

                contactRow.post_index2 = postIndex
                contactRow.city2 = city
                contactRow.region2 = region
                contactRow.a_address2 = result
            End If
        End Sub

        ''' <summary>
        ''' Builds the regex text that MakeAddressImport uses as a literal prefix, putting a
        ''' backslash before characters such as / ( ) ? | : * $ ^ + [ ] . so they are not read as
        ''' regex syntax. A null value yields an empty string, so the pattern becomes just "^" and
        ''' removes nothing.
        ''' </summary>
        Private Shared Function MakeTableName(ByVal value As String) As String
            Dim strBuild As StringBuilder = New StringBuilder()
            strBuild.Append(value)
            strBuild.Replace(Chr(171), "\" + Chr(171))
            strBuild.Replace(Chr(187), "\" + Chr(187))
            strBuild.Replace("\", "\\")
            strBuild.Replace("/", "\/")
            strBuild.Replace("(", "\(")
            strBuild.Replace(")", "\)")
            strBuild.Replace("?", "\?")
            strBuild.Replace("""", "\""")
            strBuild.Replace("|", "\|")
            strBuild.Replace(":", "\:")
            strBuild.Replace("*", "\*")
            strBuild.Replace("$", "\$")
            strBuild.Replace("^", "\^")
            strBuild.Replace("+", "\+")
            strBuild.Replace("[", "\[")
            strBuild.Replace("]", "\]")
            strBuild.Replace(".", "\.")
            Return strBuild.ToString()
        End Function
        ''' <summary>
        ''' Функция возвращает Id, определяющий тип паспорта(РФ, загранпаспорт и т.д.) и заполняет информацию о серии и номере паспорта
        ''' </summary>
        ''' <returns>Guid Id справочника государственных документов</returns>
        Private Shared Function IdentifyPassportImport(ByRef importInfo As RegistryBuildingImportInfo) As Guid
            ' в колонке паспортом может быть указан номер паспорта(пластиковый паспорт) или номер и серия паспорта cсер стар).
            ' передаем номер паспорта в passportNumber, а серию в passportSeries
            Dim passportCode As String = importInfo.PassportCode ' код подразделения(555-455) обычно пустой (for rf passport type)
            Dim prassportGiven As String = importInfo.PassportGiven ' информация о серии и номере паспорта
            ' в любом случае после форматирования номер сохраняем в поле passportNumber
            Dim passportNumberIsCard As Regex = New Regex("^\d{3}-\d{3}$")
            ' Returns the card classifier and leaves PassportSeries and PassportNumber as
            ' imported. This happens when there is no PassportGiven text, or when the code is
            ' three digits, a dash and three digits, as in "770-001".
            If (String.IsNullOrEmpty(prassportGiven) Or passportNumberIsCard.IsMatch(passportCode)) Then

                Return ClassifierId_CardPassport

            Else ' паспорт РФ или загранпаспорт

                ' Matches a series of I/V characters, a dash, two Cyrillic letters, then digits,
                ' as in "IV-АБ 123456". A match selects ClassifierId_RfPassportOld.
                Dim passportRegex As Regex = New Regex("[I|V]{1,2}\s*[I|V]{1,2}\s*-\s*[А-ЯЁа-яё]\s*[А-ЯЁа-яё]\s*\d+")
                Dim passportNumberRegex As Regex
                ' похоже определение паспорта РФ - довольно примительное
                Dim passportId As Guid = ClassifierId_RfPassportNew

                If (passportRegex.IsMatch(prassportGiven)) Then ' серия может быть римскими цифрами однако на самом деле она арабская
                    ' This pattern covers only the series part, so Match yields the series and
                    ' Replace leaves the number.
                    passportNumberRegex = New Regex("[I|V]{1,2}\s*[I|V]{1,2}\s*-\s*[А-ЯЁа-яё]\s*[А-ЯЁа-яё]")
                    passportId = ClassifierId_RfPassportOld
                Else
                    ' Without the roman-numeral series, the id stays ClassifierId_RfPassportNew
                    ' and the series is the first run of up to three letter groups. When the text
                    ' has no letters, the series is empty and the whole text becomes the number.
                    passportNumberRegex = New Regex("[A-Za-zА-ЯЁа-яё]+\s*[A-Za-zА-ЯЁа-яё]*\s*[A-Za-zА-ЯЁа-яё]*") ' иностранный 
                End If

                ' Example: "IV-АБ 123456" gives series "IV-АБ" and, after Replace and trimming,
                ' number "123456". "AB1234567" in the other branch gives "AB" and "1234567".
                importInfo.PassportSeries = passportNumberRegex.Match(prassportGiven).Value
                importInfo.PassportNumber = passportNumberRegex.Replace(prassportGiven, "").ToString
                CheckNullValues(importInfo.PassportNumber)
                Return passportId

            End If
        End Function

        ''' <summary>
        ''' Trims non-empty text and cuts anything longer than 255 characters to its first 255; null
        ''' stays null. The parameter is ByRef, so the caller's variable or property receives the
        ''' result.
        ''' </summary>
        Private Shared Sub CheckNullValues(ByRef value As String)
            If Not String.IsNullOrEmpty(value) Then
                value = value.Trim()
            End If
            If value IsNot Nothing AndAlso value.Length > 255 Then
                value = value.Substring(0, 255)
            End If
        End Sub


        ''' <summary>
        ''' Fills a new registry row for the creditor and adds it to dsRegistry. No BO save is
        ''' called here; the calling CreateClaimImport later passes this same dataset to
        ''' CreditorClaimBO.Create. registry_id and root_id both take the CreditorId the caller just
        ''' generated.
        ''' </summary>
        Private Shared Sub CreateRegistryImport(ByVal dsRegistry As CreditorRegistryDS, _
                                            ByVal importInfo As RegistryBuildingImportInfo, _
                                            ByVal queue As Byte, _
                                            ByVal part As Byte, _
                                            ByRef dct_RegNumbers As Dictionary(Of String, Long))
            Try

                Dim rowRegistry As CreditorRegistryDS.CreditorRegistryRow = dsRegistry.CreditorRegistry.NewCreditorRegistryRow
                rowRegistry.manproc_id = _manProcId
                rowRegistry.registry_id = importInfo.CreditorId
                rowRegistry.root_id = importInfo.CreditorId
                rowRegistry.contact_id = importInfo.ContactId
                rowRegistry.building_id = importInfo.BuildingId

                ' The key omits queue and part, so the same creditor in the same building gets the
                ' same creditor_no in every queue and part. A new number is fetched from the store
                ' only the first time.
                Dim strRegKey As String = String.Format("{0}_{1}", importInfo.BuildingNumberLine, importInfo.CreditorPassportId)

                If dct_RegNumbers.ContainsKey(strRegKey) Then
                    rowRegistry.creditor_no = dct_RegNumbers(strRegKey)
                Else
                    rowRegistry.creditor_no = CreditorRegistryBO.GetNextAvailableCreditorNumberForBuilding(_manProcId, importInfo.BuildingId, Nothing)
                    dct_RegNumbers.Add(strRegKey, rowRegistry.creditor_no)
                End If

                ' Unlike creditor_no, number_line is fetched per queue, part and building for each
                ' new entry.
                rowRegistry.number_line = CreditorRegistryBO.GetNextNumberLine(_manProcId, queue, part, importInfo.BuildingId, Nothing)
                ' date_in is set only when the item has an entry date; otherwise the column keeps
                ' its default.
                If Not importInfo.CreditorDateIn Is Nothing Then
                    rowRegistry.date_in = CDate(importInfo.CreditorDateIn)
                End If

                rowRegistry.queue = queue
                rowRegistry.part = part

                rowRegistry.name = importInfo.CreditorName
                rowRegistry.address = importInfo.Address
                rowRegistry.requisites = importInfo.BankRequisites
                rowRegistry.author = CreditorClaims.GartaroState.CurrentUser.Id

                dsRegistry.CreditorRegistry.AddCreditorRegistryRow(rowRegistry)

            Catch ex As Exception

                Throw New Exception("Ошибка при создании записи о кредиторе", ex)

            End Try
        End Sub

        ''' <summary>
        ''' Overload used when IsMoney holds. It finds or creates the registry entry, creates one
        ''' claim row and saves it with CreditorClaimBO.Create, wrapping any failure in a fixed
        ''' message.
        ''' </summary>
        Private Shared Sub CreateClaimImport(ByRef importInfo As RegistryBuildingImportInfo, ByRef dct_BuildId As Dictionary(Of String, Guid), _
                                            ByRef dct_RegNumbers As Dictionary(Of String, Long), _
                                            ByRef dct_ClaimNumbers As Dictionary(Of Guid, ClaimNumbers), _
                                            ByVal isApartmentType As Boolean, _
                                            ByVal keyRegistry As String, _
                                            ByVal type As Byte, _
                                            ByVal part As Byte, _
                                            ByVal manProcId As Guid)

            Try

                Dim dsRegistry As CreditorRegistryDS = New CreditorRegistryDS
                ' A cached key reloads, by id and into a fresh dataset, the entry created or found
                ' earlier in this run.
                If dct_BuildId.ContainsKey(keyRegistry) Then
                    CreditorRegistryBO.GetById(dct_BuildId(keyRegistry), dsRegistry, Nothing)
                    importInfo.CreditorId = dct_BuildId(keyRegistry)
                Else
                    ' Otherwise the entry is searched by procedure, building, contact, queue and
                    ' part. The returned dataset replaces dsRegistry, and if it is empty the new
                    ' entry is added to it. Either way the id is cached under keyRegistry.
                    dsRegistry = CreditorRegistryBO.GetRegistryByBuildingAndContactId(manProcId, importInfo.BuildingId, importInfo.ContactId, type, part)
                    If dsRegistry.CreditorRegistry.Count > 0 Then
                        importInfo.CreditorId = dsRegistry.CreditorRegistry(0).registry_id
                    Else
                        importInfo.CreditorId = Guid.NewGuid()
                        CreateRegistryImport(dsRegistry, importInfo, type, part, dct_RegNumbers)
                    End If
                    dct_BuildId.Add(keyRegistry, importInfo.CreditorId)
                End If

                ' Both branches leave the creditor's registry row at index 0 of dsRegistry, and
                ' the claim links to that row.
                Dim rowRegistry As CreditorRegistryDS.CreditorRegistryRow = dsRegistry.CreditorRegistry(0)
                Dim rowClaim As CreditorRegistryDS.CreditorClaimRow = CreditorClaimBO.NewCreditorClaimRow(dsRegistry)

                ' The claim is its own root; registry_id links it to the entry at index 0.
                rowClaim.claim_id = Guid.NewGuid()
                rowClaim.root_id = rowClaim.claim_id
                rowClaim.registry_id = rowRegistry.registry_id

                Dim claimNums As ClaimNumbers = New ClaimNumbers
                Dim hasClaimNumbers As Boolean = False

                ' Co-owners sharing a ClaimGroupId share one claim_no and number_line. The first
                ' claim of the group fetches them, and later ones copy them from dct_ClaimNumbers.
                ' Non-co-owners always fetch new numbers.
                If importInfo.IsCoOwner Then
                    rowClaim.claim_group_id = CType(importInfo.ClaimGroupId, Guid)
                    If dct_ClaimNumbers.ContainsKey(rowClaim.claim_group_id) Then
                        claimNums = dct_ClaimNumbers(rowClaim.claim_group_id)
                        hasClaimNumbers = True
                    End If
                End If

                If Not hasClaimNumbers Then
                    ' Both numbers are fetched per procedure, type and building; number_line also
                    ' depends on part.
                    claimNums.Number = CreditorClaimBO.GetNextNumber(_manProcId, importInfo.BuildingId, type, Nothing)
                    claimNums.NumberLine = CreditorClaimBO.GetNextNumberLine(_manProcId, type, part, importInfo.BuildingId, Nothing)
                    If importInfo.IsCoOwner Then
                        dct_ClaimNumbers.Add(rowClaim.claim_group_id, claimNums)
                    End If
                End If

                ' In this overload date_in comes from CreditorDateIn, and include is set only
                ' together with it. The claim date drives the reason suffix and claim_date.
                If Not importInfo.CreditorDateIn Is Nothing Then
                    rowClaim.date_in = CDate(importInfo.CreditorDateIn)
                    rowClaim.include = True
                End If

                If Not importInfo.DateOfClaim Is Nothing Then
                    ' Example: the reason "Заявление" with a claim date gives "Заявление от "
                    ' followed by the short date.
                    rowClaim.reason = _strClaimReason + " от " + CDate(importInfo.DateOfClaim).ToShortDateString()
                Else
                    rowClaim.reason = _strClaimReason
                End If

                If Not importInfo.ClaimReasonDocumentDate Is Nothing Then
                    rowClaim.claim = importInfo.ClaimReasonDocumentNumber + " от " + CDate(importInfo.ClaimReasonDocumentDate).ToShortDateString()
                Else
                    rowClaim.claim = importInfo.ClaimReasonDocumentNumber
                End If

                If Not importInfo.DateOfClaim Is Nothing Then
                    rowClaim.claim_date = CDate(importInfo.DateOfClaim)
                End If
                rowClaim.claim_no = claimNums.Number
                rowClaim.number_line = claimNums.NumberLine
                ' This overload stores the paid and unpaid sums in building_sum and building_rest
                ' and does not set claim_sum.
                rowClaim.building_sum = importInfo.ClaimSumPaid
                rowClaim.building_rest = importInfo.ClaimSumUnpaid


                ' Empty fields print as "_". The non-apartment text starts at placeholder {1}, so
                ' RoomsCount is passed but not shown.
                If isApartmentType Then
                    rowClaim.building_info = String.Format("{0}-комнатная квартира в секции {1} на {2} этаже, общей площадью {3} кв.м. с проектным номером {4}",
                                                            IIf(String.IsNullOrEmpty(importInfo.RoomsCount), "_", importInfo.RoomsCount),
                                                            IIf(String.IsNullOrEmpty(importInfo.BuildingSection), "_", importInfo.BuildingSection),
                                                            IIf(String.IsNullOrEmpty(importInfo.BuildingLevel), "_", importInfo.BuildingLevel),
                                                            IIf(String.IsNullOrEmpty(importInfo.BuildingSquare), "_", importInfo.BuildingSquare),
                                                            IIf(String.IsNullOrEmpty(importInfo.BuildingNumber), "_", importInfo.BuildingNumber)
                                                            )
                Else
                    rowClaim.building_info = String.Format("секция {1} на {2} этаже, общей площадью {3} кв.м. с проектным номером {4}",
                                                            IIf(String.IsNullOrEmpty(importInfo.RoomsCount), "_", importInfo.RoomsCount),
                                                            IIf(String.IsNullOrEmpty(importInfo.BuildingSection), "_", importInfo.BuildingSection),
                                                            IIf(String.IsNullOrEmpty(importInfo.BuildingLevel), "_", importInfo.BuildingLevel),
                                                            IIf(String.IsNullOrEmpty(importInfo.BuildingSquare), "_", importInfo.BuildingSquare),
                                                            IIf(String.IsNullOrEmpty(importInfo.BuildingNumber), "_", importInfo.BuildingNumber)
                                                            )
                End If

                ' Формируем комментарий к требованию
                Dim sbCommentClaim As New StringBuilder
                ' Each optional line is added only when its value is positive or present, with
                ' vbNewLine inserted only between lines. The house-passed and compensation lines
                ' are always appended, so the comment is never empty.
                If importInfo.CostDDU > 0 Then
                    sbCommentClaim.AppendFormat("Цена ДДУ: {0} руб.", Util.FormatCurrency(importInfo.CostDDU))
                End If

                If importInfo.ClaimSum > 0 Then
                    If sbCommentClaim.Length > 0 Then sbCommentClaim.Append(vbNewLine)
                    sbCommentClaim.AppendFormat("Размер требования в рублях: {0} руб.", Util.FormatCurrency(importInfo.ClaimSum))
                End If

                If importInfo.MarketPrice > 0 Then
                    If sbCommentClaim.Length > 0 Then sbCommentClaim.Append(vbNewLine)
                    sbCommentClaim.AppendFormat("Рыночная цена: {0} руб.", Util.FormatCurrency(importInfo.MarketPrice))
                End If

                If Not importInfo.DateOfNotificationCreditor Is Nothing Then
                    If sbCommentClaim.Length > 0 Then sbCommentClaim.Append(vbNewLine)
                    sbCommentClaim.AppendFormat("Дата уведомления дольщика: {0}", CDate(importInfo.DateOfNotificationCreditor).ToShortDateString)
                End If

                If sbCommentClaim.Length > 0 Then sbCommentClaim.Append(vbNewLine)
                ' Example: BuildingWasPassed False gives "Дом не сдан", and True gives "Дом сдан".
                sbCommentClaim.AppendFormat("Дом {0}сдан", IIf(importInfo.BuildingWasPassed, "", "не "))

                ' Компенсация. 
                If sbCommentClaim.Length > 0 Then sbCommentClaim.Append(vbNewLine)
                sbCommentClaim.AppendFormat("Компенсация: {0}", IIf(importInfo.BuildingHasCompensation, "да", "нет"))


                If importInfo.AmountOfDamage > 0 Then
                    If sbCommentClaim.Length > 0 Then sbCommentClaim.Append(vbNewLine)
                    sbCommentClaim.AppendFormat("Размер ущерба: {0} руб.", Util.FormatCurrency(importInfo.AmountOfDamage))
                End If

                rowClaim.comment = sbCommentClaim.ToString()

                rowClaim.author = CreditorClaims.GartaroState.CurrentUser.Id

                dsRegistry.CreditorClaim.AddCreditorClaimRow(rowClaim)

                ' Saves the claim together with dsRegistry. For a new entry, that dataset also
                ' holds the registry row added by CreateRegistryImport.
                CreditorClaimBO.Create(dsRegistry, "", Nothing)

            Catch ex As Exception

                Throw New Exception("Ошибка при создании записи о требовании в РЖП", ex)

            End Try
        End Sub

        ''' <summary>
        ''' Overload used for the non-IsMoney claim (queue 10, part 2) and for the damage claim
        ''' (queue 10, part 4). It differs from the other overload in how it finds the registry
        ''' entry, numbers damage claims, dates the claim, and fills claim_sum and the comment.
        ''' </summary>
        Private Shared Sub CreateClaimImport(ByRef importInfo As RegistryBuildingImportInfo, _
                                            ByRef dct_BuildId As Dictionary(Of String, Guid), _
                                            ByRef dct_RegNumbers As Dictionary(Of String, Long), _
                                            ByRef dct_ClaimNumbers As Dictionary(Of Guid, ClaimNumbers), _
                                            ByVal isApartmentType As Boolean, _
                                            ByVal keyRegistry As String,
                                            ByVal type As Byte, _
                                            ByVal part As Byte)

            Try
                Dim dsRegistry As New CreditorRegistryDS

                If dct_BuildId.ContainsKey(keyRegistry) Then
                    CreditorRegistryBO.GetById(dct_BuildId(keyRegistry), dsRegistry, Nothing)
                    importInfo.CreditorId = dct_BuildId(keyRegistry)
                Else
                    ' The existing entry is searched by procedure, queue, part and contact only,
                    ' without the building. When found, it is cached and reloaded by id into
                    ' dsRegistry; otherwise CreateRegistryImport adds a new entry to dsRegistry.
                    Dim dsRegistryTemp = New CreditorRegistryDS
                    CreditorRegistryBO.GetByCreditor(_manProcId, type, part, importInfo.ContactId, dsRegistryTemp, True, Nothing)
                    If dsRegistryTemp.CreditorRegistry.Count > 0 Then
                        importInfo.CreditorId = dsRegistryTemp.CreditorRegistry(0).registry_id
                        dct_BuildId.Add(keyRegistry, importInfo.CreditorId)
                        CreditorRegistryBO.GetById(importInfo.CreditorId, dsRegistry, Nothing)
                    Else
                        importInfo.CreditorId = Guid.NewGuid()
                        dct_BuildId.Add(keyRegistry, importInfo.CreditorId)
                        CreateRegistryImport(dsRegistry, importInfo, type, part, dct_RegNumbers)
                    End If

                End If

                Dim rowRegistry As CreditorRegistryDS.CreditorRegistryRow = dsRegistry.CreditorRegistry(0)
                Dim rowClaim As CreditorRegistryDS.CreditorClaimRow = CreditorClaimBO.NewCreditorClaimRow(dsRegistry)

                rowClaim.claim_id = Guid.NewGuid()
                rowClaim.root_id = rowClaim.claim_id
                rowClaim.registry_id = rowRegistry.registry_id

                Dim claimNums As ClaimNumbers = New ClaimNumbers
                Dim hasClaimNumbers As Boolean = False
                If importInfo.IsCoOwner Then
                    ' A damage claim uses DamageClaimGroupId when it has one and otherwise falls
                    ' back to ClaimGroupId. The caller passes dct_ClaimNumbersOther for damage
                    ' claims, so the fallback does not reuse the main claim's numbers.
                    If part = 4 AndAlso importInfo.DamageClaimGroupId.HasValue Then
                        rowClaim.claim_group_id = CType(importInfo.DamageClaimGroupId, Guid)
                    Else
                        rowClaim.claim_group_id = CType(importInfo.ClaimGroupId, Guid)
                    End If
                    If dct_ClaimNumbers.ContainsKey(rowClaim.claim_group_id) Then
                        claimNums = dct_ClaimNumbers(rowClaim.claim_group_id)
                        hasClaimNumbers = True
                    End If
                End If

                If Not hasClaimNumbers Then
                    ' For part 4 the numbering calls get Guid.Empty instead of the building id;
                    ' other parts are numbered per building.
                    claimNums.Number = CreditorClaimBO.GetNextNumber(_manProcId, IIf(part = 4, Guid.Empty, importInfo.BuildingId), type, Nothing)
                    claimNums.NumberLine = CreditorClaimBO.GetNextNumberLine(_manProcId, type, part, IIf(part = 4, Guid.Empty, importInfo.BuildingId), Nothing)
                    If importInfo.IsCoOwner Then
                        dct_ClaimNumbers.Add(rowClaim.claim_group_id, claimNums)
                    End If
                End If

                ' Here date_in and claim_date both come from DateOfClaim, and include is set only
                ' when that date exists. The reason is the bare claim reason with no date suffix.
                If Not importInfo.DateOfClaim Is Nothing Then
                    rowClaim.date_in = CDate(importInfo.DateOfClaim)
                    rowClaim.include = True
                End If

                rowClaim.reason = _strClaimReason

                If Not importInfo.ClaimReasonDocumentDate Is Nothing Then
                    rowClaim.claim = importInfo.ClaimReasonDocumentNumber + " от " + CDate(importInfo.ClaimReasonDocumentDate).ToShortDateString()
                Else
                    rowClaim.claim = importInfo.ClaimReasonDocumentNumber
                End If

                If Not importInfo.DateOfClaim Is Nothing Then
                    rowClaim.claim_date = CDate(importInfo.DateOfClaim)
                End If
                rowClaim.claim_no = claimNums.Number
                rowClaim.number_line = claimNums.NumberLine
                ' Part 4 records the damage amount with commitment "Убытки"; any other part
                ' records ClaimSum with "Договор". Every claim from this overload is marked
                ' canvote.
                If part = 4 Then
                    rowClaim.claim_sum = importInfo.AmountOfDamage
                Else
                    rowClaim.claim_sum = importInfo.ClaimSum
                End If
                rowClaim.canvote = True
                ' DateTime.Now gives the local time of the machine running the import.
                rowClaim.datetime_added = DateTime.Now
                If part = 4 Then
                    rowClaim.commitment = "Убытки"
                Else
                    rowClaim.commitment = "Договор"
                End If

                Dim sbCommentClaim As New StringBuilder

                ' isApartmentType chooses the wording of the paid-sum sentence. The premises
                ' description line is always added, with "_" for empty fields.
                If importInfo.ClaimSumPaid > 0 Then
                    If isApartmentType Then
                        sbCommentClaim.AppendFormat("Сумма, уплаченная кредитором застройщику по договору, предусматривающему передачу жилого помещения и (или) стоимость переданного застройщику имущества в рублях: {0} руб.",
                            Util.FormatCurrency(importInfo.ClaimSumPaid))
                    Else
                        sbCommentClaim.AppendFormat("Сумма, уплаченная кредитором застройщику по договору, предусматривающему передачу нежилого помещения и (или) стоимость переданного застройщику имущества в рублях: {0} руб.",
                            Util.FormatCurrency(importInfo.ClaimSumPaid))
                    End If
                End If
                If importInfo.ClaimSumUnpaid > 0 Then
                    If sbCommentClaim.Length > 0 Then sbCommentClaim.Append(vbNewLine)
                    sbCommentClaim.AppendFormat("Размер неисполненных обязательств участника строительства перед застройщиком по договору, предусматривающему передачу жилого помещения, в рублях: {0} руб.",
                        Util.FormatCurrency(importInfo.ClaimSumUnpaid))
                End If


                ' This separator check matters only for skipping the newline when neither sum line
                ' was written.
                If sbCommentClaim.Length > 0 Then sbCommentClaim.Append(vbNewLine)
                If isApartmentType Then
                    Dim premisesText As String
                    premisesText = String.Format("{0}-комнатная квартира в секции {1} на {2} этаже, общей площадью {3} кв.м. с проектным номером {4}",
                                                            IIf(String.IsNullOrEmpty(importInfo.RoomsCount), "_", importInfo.RoomsCount),
                                                            IIf(String.IsNullOrEmpty(importInfo.BuildingSection), "_", importInfo.BuildingSection),
                                                            IIf(String.IsNullOrEmpty(importInfo.BuildingLevel), "_", importInfo.BuildingLevel),
                                                            IIf(String.IsNullOrEmpty(importInfo.BuildingSquare), "_", importInfo.BuildingSquare),
                                                            IIf(String.IsNullOrEmpty(importInfo.BuildingNumber), "_", importInfo.BuildingNumber)
                                                            )
                    sbCommentClaim.AppendFormat("Сведения о жилом помещении: {0}", premisesText)
                Else
                    Dim premisesText As String
                    premisesText = String.Format("секция {1} на {2} этаже, общей площадью {3} кв.м. с проектным номером {4}",
                                                            IIf(String.IsNullOrEmpty(importInfo.RoomsCount), "_", importInfo.RoomsCount),
                                                            IIf(String.IsNullOrEmpty(importInfo.BuildingSection), "_", importInfo.BuildingSection),
                                                            IIf(String.IsNullOrEmpty(importInfo.BuildingLevel), "_", importInfo.BuildingLevel),
                                                            IIf(String.IsNullOrEmpty(importInfo.BuildingSquare), "_", importInfo.BuildingSquare),
                                                            IIf(String.IsNullOrEmpty(importInfo.BuildingNumber), "_", importInfo.BuildingNumber)
                                                            )
                    sbCommentClaim.AppendFormat("Сведения о нежилом помещении: {0}", premisesText)
                End If


                ' The remaining lines come in a different order from the other overload: market
                ' price, DDU price, notification date, then house passed and compensation.
                If importInfo.MarketPrice > 0 Then
                    If sbCommentClaim.Length > 0 Then sbCommentClaim.Append(vbNewLine)
                    sbCommentClaim.AppendFormat("Рыночная цена: {0} руб.", Util.FormatCurrency(importInfo.MarketPrice))
                End If

                If importInfo.CostDDU > 0 Then
                    If sbCommentClaim.Length > 0 Then sbCommentClaim.Append(vbNewLine)
                    sbCommentClaim.AppendFormat("Цена ДДУ: {0} руб.", Util.FormatCurrency(importInfo.CostDDU))
                End If

                If Not importInfo.DateOfNotificationCreditor Is Nothing Then
                    If sbCommentClaim.Length > 0 Then sbCommentClaim.Append(vbNewLine)
                    sbCommentClaim.AppendFormat("Дата уведомления дольщика: {0}", CDate(importInfo.DateOfNotificationCreditor).ToShortDateString)
                End If

                If sbCommentClaim.Length > 0 Then sbCommentClaim.Append(vbNewLine)
                sbCommentClaim.AppendFormat("Дом {0}сдан", IIf(importInfo.BuildingWasPassed, "", "не "))

                ' Компенсация. 
                If sbCommentClaim.Length > 0 Then sbCommentClaim.Append(vbNewLine)
                sbCommentClaim.AppendFormat("Компенсация: {0}", IIf(importInfo.BuildingHasCompensation, "да", "нет"))

                rowClaim.comment = sbCommentClaim.ToString()
                rowClaim.author = CreditorClaims.GartaroState.CurrentUser.Id

                dsRegistry.CreditorClaim.AddCreditorClaimRow(rowClaim)

                ' Saves the claim with dsRegistry. On failure, the wrapped message names the part
                ' and the creditor name so the failing row can be found.
                CreditorClaimBO.Create(dsRegistry, "", Nothing)

            Catch ex As Exception

                Throw New Exception(String.Format("Ошибка при создании записи о денежном требовании, часть очереди: {0}, ФИО: {1}", part.ToString(), importInfo.CreditorName), ex)

            End Try
        End Sub

        Private Shared Function IsMoney(ByVal claimType As String) As Boolean
            Return Not String.IsNullOrEmpty(claimType) AndAlso Not claimType.ToLower.Contains("денежное")
        End Function
    End Class
End Namespace
