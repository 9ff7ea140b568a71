' Resolves the prepared placeholders of a document template into plain text, HTML table fragments
' or XML, one parameter row per call to PreparePreconstructedParameter. Values come from the
' generator's loaded caches (debtor, manager, procedure, header, item list, current assembly) and
' from business-object queries such as DeptorAccountBO, AccountTransactionBO and CreditorClaimBO,
' so those caches must be filled before the first call. Every listed name ends with one row in the
' PreparedParameters table supplied by the caller. Plain text goes through one shared
' add-and-notify tail, while structured results are stored directly and the method returns. Names
' the Select does not list are handed to PreparePreconstructedParameterEx with the same three
' arguments.
Imports System.Web.Script.Serialization
Imports System.Xml
Imports System.Text
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Model
Imports GALRIRIX.GARTARO.Model.Assembly
Imports GALRIRIX.GARTARO.Model.Assembly.Interfaces
Imports GALRIRIX.GARTARO.Model.Auction
Imports GALRIRIX.GARTARO.Model.Deptor
Imports GALRIRIX.GARTARO.Model.Item
Imports GALRIRIX.ReportLib
Imports GALRIRIX.GARTARO.Model.Manager
Imports GALRIRIX.GARTARO.Data.AssemblyDS

Imports GALRIRIX.GARTARO.Model.Procedures
Imports GALRIRIX.Common
Imports Xceed.Chart.Core

''' <summary>
''' Абстрактный класс Базовый генератор документов
''' </summary>
''' <remarks></remarks>
Partial Public MustInherit Class BaseGenerator
    Inherits DefaultGenerator


#Region "Параметры"
#Region "Преаллоцированные"

    ''' <summary>
    ''' Turns one template placeholder, selected by its upper-cased dataname, into text and records
    ''' it in PreparedParameters. Most branches fall through to the shared AddPropsRow with the flag
    ''' True, followed by RaiseStepEvent. Branches that produce XML or structured values add their
    ''' own row with the flag False and Exit Sub, so no step event is raised for them. Many branches
    ''' leave the value empty when a cache has no rows. Others index row 0 directly and need at
    ''' least one row.
    ''' </summary>
    Private Sub PreparePreconstructedParameter(ByVal ADocumentID As Guid, ByVal PreparedParameters As InternalDS.PropsDataTable, ByVal row As ParamsDS.ParamsRow)
        ' ParamValue starts as an empty string and only the matching branch overwrites it. So a
        ' branch that finds no cache row, no contact, no current assembly or an unlisted procedure
        ' type still stores a row, with an empty value, through the shared AddPropsRow at the end
        ' of the method.
        Dim ParamValue As String = String.Empty
        ' Only dataname is upper-cased, so every Case label must be written in upper case or it
        ' will never match.
        Select Case row.dataname.ToUpper
            Case "DEPTORACCOUNT.CLOSEDATE"
                ParamValue = GetDeptorAccountCloseDate()
            Case "DEPTORNAME"
                ParamValue = GetDeptorName()
            Case "DEPTOREMPLOYER"
                ' "0" is the value both when there is no debtor row and when the field is null.
                If (DeptorCache.Deptor.Count > 0) AndAlso Not DeptorCache.Deptor(0).IsemployerNull Then
                    ParamValue = DeptorCache.Deptor(0).employer
                Else : ParamValue = "0"
                End If
            ' Same rule as DEPTOREMPLOYER: "0" stands both for a missing debtor row and for a null
            ' activity field, so a template cannot tell those two cases apart from the value
            ' alone.
            Case "DEPTORACTIVITY"
                If (DeptorCache.Deptor.Count > 0) AndAlso Not DeptorCache.Deptor(0).IsactivityNull Then
                    ParamValue = DeptorCache.Deptor(0).activity
                Else : ParamValue = "0"
                End If
            Case "DEPTORADDRESS"
                ' Without a debtor row the registered address stays empty rather than taking a
                ' placeholder such as "0". The same holds for both POST variants below.
                If DeptorCache.Deptor.Count > 0 Then
                    With DeptorCache.Deptor(0)
                        ' The registered address uses the first address field set in the default
                        ' form. The POST variants use the second set, with FULL_NOCOUNTRY or FULL.
                        ParamValue = StringUtils.Address(.post_index, .region1, .city, .a_address)
                    End With
                End If
            Case "POSTDEPTORADDRESS"
                If DeptorCache.Deptor.Count > 0 Then
                    With DeptorCache.Deptor(0)
                        ParamValue = StringUtils.Address(.post_index2, .region2, .city2, .a_address2, StringUtils.AddressForm.FULL_NOCOUNTRY)
                    End With
                End If
            Case "POSTDEPTORADDRESSNEW"
                If DeptorCache.Deptor.Count > 0 Then
                    With DeptorCache.Deptor(0)
                        ParamValue = StringUtils.Address(.post_index2, .region2, .city2, .a_address2, StringUtils.AddressForm.FULL)
                    End With
                End If
            Case "DEPTORMANAGERNAME"
                ParamValue = GetDeptorManagerName(False)
            Case "DEPTORMANAGERSHORTNAME"
                '«Руководитель Иванов А.А.»
                If DeptorCache.Deptor.Count > 0 Then
                    With DeptorCache.Deptor(0)
                        ' The prefix is written first and every path below appends to it, so
                        ' whenever a debtor row exists the value begins with "Руководитель ".
                        ' Without a debtor row the value is empty, not even the prefix.
                        ParamValue = "Руководитель "
                        ' Both names are assigned on every path that follows, either the stored
                        ' value or the underscore run. So they are never read unassigned, even on
                        ' the manager_type 2 path that uses only the first name.
                        Dim firstname, lastname As String
                        ' Comparing a String with = Nothing in VB is true for an empty string too,
                        ' so both tests check for a missing value. A missing name is replaced by a
                        ' run of underscores.
                        If .manager_firstname = Nothing Or .manager_firstname = String.Empty Then
                            firstname = "________________"
                        Else
                            firstname = .manager_firstname
                        End If
                        If .manager_lastname = Nothing Or .manager_lastname = String.Empty Then
                            lastname = "________________"
                        Else
                            lastname = .manager_lastname
                        End If
                        ' For manager_type 2 only the first-name field follows "Руководитель ".
                        ' Other types print the debtor name, the initials, then the last name,
                        ' e.g. "Руководитель <debtor> А.Б. <last name>".
                        If Not .Ismanager_typeNull AndAlso .manager_type = 2 Then
                            ParamValue &= firstname

                        Else
                            ' With a missing first name, Chars(0) of the underscore placeholder
                            ' produces "_.". A name made only of spaces leaves an empty string
                            ' after Trim, and Chars(0) then throws, so a set name must have a
                            ' visible character.
                            ParamValue &= GetDeptorName() & " " & firstname.Trim.ToUpper.Chars(0) & "."
                            ' A null or blank middle name adds no second initial. Example: first
                            ' name "анна", no middle name, last name "Петрова" and debtor name D
                            ' give "Руководитель D А. Петрова". A middle name "сергеевна" would
                            ' make it "Руководитель D А.С. Петрова".
                            If Not .Ismanager_middlenameNull AndAlso .manager_middlename.Trim.Length > 0 Then ParamValue = ParamValue & .manager_middlename.Trim.ToUpper.Chars(0) & "."
                            ' lastname may be the underscore run set above, so a missing last name
                            ' still fills the slot after the initials with a visible blank line
                            ' instead of leaving the text ending in a dot.
                            ParamValue = ParamValue & " " & lastname
                        End If
                    End With
                End If
            ' The bank name is read from the contact referenced by the debtor's account_contact_id
            ' through GetContactParam with the key NAME. A debtor without that reference, or
            ' without a row, gets an empty value.
            Case "DEPTORBANK"
                If DeptorCache.Deptor.Count > 0 Then
                    With DeptorCache.Deptor(0)
                        If Not .Isaccount_contact_idNull Then
                            ParamValue = GetContactParam(.account_contact_id, "NAME")
                        End If
                    End With
                End If
            ' Everything after the dot becomes the GetContactParam key, e.g. "DEPTORBANK.BIK" →
            ' "BIK". A new name added here needs a matching key there.
            Case "DEPTORBANK.FULLADDRESS", "DEPTORBANK.BIK", "DEPTORBANK.KS", "DEPTORBANK.INDEX", "DEPTORBANK.REGION", "DEPTORBANK.CITY", "DEPTORBANK.ADDRESS", "DEPTORBANK.PHONE", "DEPTORBANK.CELPHONE", "DEPTORBANK.FAX", "DEPTORBANK.INN", "DEPTORBANK.KPP", "DEPTORBANK.OGRN"
                If DeptorCache.Deptor.Count > 0 Then
                    With DeptorCache.Deptor(0)
                        If Not .Isaccount_contact_idNull Then
                            ' Only element 1 of the split is taken. Every name listed in this Case
                            ' has exactly one dot, so each key arrives whole. Example:
                            ' "DEPTORBANK.OGRN" splits into "DEPTORBANK" and "OGRN", and "OGRN" is
                            ' passed.
                            ParamValue = GetContactParam(.account_contact_id, row.dataname.ToUpper.Split(CChar("."))(1))
                        End If
                    End With
                End If
            Case "DEPTORBANK.FULL_ADDRESS"
                If DeptorCache.Deptor.Count > 0 Then
                    With DeptorCache.Deptor(0)
                        If Not .Isaccount_contact_idNull Then

                            ' The address is taken from the contact linked to the DeptorAccount
                            ' row found for this debtor and bank contact. Contact(0) assumes that
                            ' the contact row exists.
                            Dim daDS As DeptorAccountDS = DeptorAccountBO.GetByDeptorIdAndAccountContactId(DeptorCache.Deptor(0).deptor_id, DeptorCache.Deptor(0).account_contact_id)
                            ' The address is only composed when DeptorAccountBO finds an account
                            ' row for this debtor and bank contact. With no match the value stays
                            ' empty, and the contact lookup and its Contact(0) access are not
                            ' reached.
                            If daDS.DeptorAccount.Rows.Count > 0 Then
                                Dim contDS As ContactDS = ContactBO.GetById(daDS.DeptorAccount.Item(0).account_contact_id)
                                Dim address As String
                                address = StringUtils.Address(contDS.Contact(0).post_index, contDS.Contact(0).region1, contDS.Contact(0).city, contDS.Contact(0).a_address)
                                ParamValue = address
                            End If
                        End If
                    End With
                End If
            Case "DEPTORBANK.FULL_ADDRESS_NEW"
                If DeptorCache.Deptor.Count > 0 Then
                    With DeptorCache.Deptor(0)
                        If Not .Isaccount_contact_idNull Then

                            ' The lookup repeats the query of DEPTORBANK.FULL_ADDRESS row for row.
                            ' Both go through DeptorCache.Deptor(0) again inside the With block,
                            ' so they read the same debtor row as the guard above.
                            Dim daDS As DeptorAccountDS = DeptorAccountBO.GetByDeptorIdAndAccountContactId(DeptorCache.Deptor(0).deptor_id, DeptorCache.Deptor(0).account_contact_id)
                            If daDS.DeptorAccount.Rows.Count > 0 Then
                                Dim contDS As ContactDS = ContactBO.GetById(daDS.DeptorAccount.Item(0).account_contact_id)
                                Dim address As String
                                ' Same lookup as DEPTORBANK.FULL_ADDRESS. Only the address form
                                ' differs, FULL instead of the default.
                                address = StringUtils.Address(contDS.Contact(0).post_index, contDS.Contact(0).region1, contDS.Contact(0).city, contDS.Contact(0).a_address, StringUtils.AddressForm.FULL)
                                ParamValue = address
                            End If
                        End If
                    End With
                End If
            ' Without a debtor row the value stays empty. The NoNum default applies only when a
            ' row exists but its security level is null. So an empty value and the NoNum text mean
            ' different things.
            Case "DEPTORSECURITYLEVEL"
                If DeptorCache.Deptor.Count > 0 Then
                    With DeptorCache.Deptor(0)
                        If Not .IssecuritylevelNull Then
                            ParamValue = DBCommon.SecurityLevel(.securitylevel)
                        Else
                            ' A null security level is printed as the NoNum level, not left empty.
                            ParamValue = DBCommon.SecurityLevel(DBCommon.SecurityLevels.NoNum)
                        End If
                    End With
                End If
            ' The stored factor is printed as it is. Without a debtor row the value is empty
            ' rather than the default "1" used for a null factor, so the default applies only to
            ' an existing row.
            Case "DEPTORTERRITORYFACTOR"
                If DeptorCache.Deptor.Count > 0 Then
                    With DeptorCache.Deptor(0)
                        If Not .IsterritoryfactorNull Then
                            ParamValue = .territoryfactor
                        Else
                            ' A null territory factor defaults to "1".
                            ParamValue = (1).ToString
                        End If
                    End With
                End If
            Case "DEPTORBALANCEPRICE"
                'Суммарная балансовая стоимость актива должника-гражданина
                If ManagerProcedureCache.ManagerProcedure.Count > 0 Then
                    ' GetBalancePrice receives the whole procedure row, not an id. Without a
                    ' procedure row this placeholder stays empty rather than showing a zero
                    ' balance.
                    ParamValue = GetBalancePrice(ManagerProcedureCache.ManagerProcedure(0))
                End If

            Case "PROCEDURERESULT"
                'Результат процедуры
                ParamValue = GALRIRIX.Common.DataMap.CodeAndDescriptionAttribute.GetDescription(VUProcedureResult.ProcedureStopping)

            Case "INCREASEASSET"
                ' INCREASEASSET is a constant "0"; an integer's ToString carries no
                ' culture-specific separators, so the text is the same everywhere.
                ParamValue = 0.ToString
            Case "INSPECTION_ADDRESS"
                ' Without a current assembly nothing is parsed and the value stays empty. With
                ' one, the stored JSON text of that assembly is the only source of the address.
                If CurrentAssemblyCache IsNot Nothing Then

                    Dim serializer As JavaScriptSerializer = New JavaScriptSerializer()
                    ' JavaScriptSerializer returns JSON objects as Dictionary(Of String, Object).
                    ' A missing key throws KeyNotFoundException, and a non-object root fails the
                    ' DirectCast.
                    Dim jsonDictionary As Dictionary(Of String, Object) = DirectCast(serializer.DeserializeObject(CurrentAssemblyCache.json), Dictionary(Of String, Object))

                    ' The nested value is an Object. Assigning it to a Dictionary variable relies
                    ' on implicit late-bound conversion and fails at run time when
                    ' "адресОзнакомленияСМатериалами" holds anything other than a JSON object.
                    Dim addressDict As Dictionary(Of String, Object) = jsonDictionary("адресОзнакомленияСМатериалами")
                    ' ToString is called on the nested "полныйАдрес" value directly, so that key
                    ' must exist and hold a non-null value. A number stored there would print in
                    ' its ToString form.
                    ParamValue = addressDict("полныйАдрес").ToString()
                End If
            Case "ASSEMBLY.ADDRESS"
                '«Собрание кредиторов, проводимое в форме очного присутствия кредиторов, состоится по адресу: ...»
                If (ManagerProcedureCache.ManagerProcedure.Count > 0) _
                  AndAlso Not IsDBNull(ManagerProcedureCache.ManagerProcedure(0).Item("assembly_date")) _
                  AndAlso ManagerProcedureCache.ManagerProcedure(0).assembly_date > Util.MinDate Then

                    ' The IsDBNull test on Item("assembly_date") runs before the typed
                    ' assembly_date property is read, because a typed DataSet column getter throws
                    ' on DBNull. A date at or before Util.MinDate is also treated as no assembly
                    ' date.
                    With ManagerProcedureCache.ManagerProcedure(0)
                        ' The printed address comes from the current assembly's adapter, not from
                        ' the procedure row. The procedure's assembly_date only decides whether
                        ' any address is printed at all.
                        If CurrentAssemblyCache IsNot Nothing Then
                            Dim assAdapter = New AssemblyAdapter(CurrentAssemblyCache.assembly_id)
                            ParamValue = assAdapter.АдресСобрания.полныйАдрес

                        Else
                            ParamValue = String.Empty
                        End If

                    End With
                Else
                    ParamValue = String.Empty
                End If

            Case "MANAGERNAME"
                ParamValue = GetManagerName()
            Case "MANAGERNAME.P-ROD"
                ParamValue = GetManagerNameRP()
            Case "MANAGERNAME.P-DAT"
                ParamValue = GetManagerNameDP()
            Case "MANAGERNAME.P-TVOR"
                ParamValue = GetManagerNameTP()
            Case "MANAGERSHORTNAME"
                ParamValue = GetManagerName(True)
            Case "MANAGERADDRESS"
                ParamValue = GetManagerAddress()
            Case "MANAGERTITLE.LOWERCASE"
                ' Only the first character is lowered. ProcedureManagerTitle must be non-empty, or
                ' indexing (0) throws.
                ParamValue = ProcedureManagerTitle(0).ToString.ToLower & ProcedureManagerTitle.Substring(1)
            Case "MANAGERTITLE.PADEZH2"
                ' Row 0 is read without a count check. Procedure types not listed leave the value
                ' empty.
                Dim manProc As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureCache.ManagerProcedure(0)
                ' Each title covers two or four procedure types. Example: both Nabludenie and
                ' Nabl_upr give "временного управляющего", and all four competition types give
                ' "конкурсного управляющего".
                Select Case manProc.procedure_id
                    Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.Nabludenie), DBCommon.GetGuid(DBCommon.ManagerProcedureType.Nabl_upr)
                        ParamValue = "временного управляющего"
                    Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.VU), DBCommon.GetGuid(DBCommon.ManagerProcedureType.VU_upr)
                        ParamValue = "внешнего управляющего"
                    Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.Konkurs), DBCommon.GetGuid(DBCommon.ManagerProcedureType.Konkurs_upr), DBCommon.GetGuid(DBCommon.ManagerProcedureType.KM), DBCommon.GetGuid(DBCommon.ManagerProcedureType.KP_DoSPiRS)
                        ParamValue = "конкурсного управляющего"
                    ' RD and RD_DSPIFK share the financial manager's title. RI, which
                    ' ITEMLIST.TABLE and ITEMPAWN.TABLE test for, is in none of these lists, so an
                    ' RI procedure gets an empty title here.
                    Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.RD), DBCommon.GetGuid(DBCommon.ManagerProcedureType.RD_DSPIFK)
                        ParamValue = "финансового управляющего"
                End Select
            Case "MANAGERTITLE.PADEZH_DAT"
                ' Dative forms of the titles in MANAGERTITLE.PADEZH2, with the same procedure
                ' groups and the same empty result for unlisted types.
                Dim manProc As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureCache.ManagerProcedure(0)
                Select Case manProc.procedure_id
                    Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.Nabludenie), DBCommon.GetGuid(DBCommon.ManagerProcedureType.Nabl_upr)
                        ParamValue = "временному управляющему"
                    Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.VU), DBCommon.GetGuid(DBCommon.ManagerProcedureType.VU_upr)
                        ParamValue = "внешнему управляющему"
                    Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.Konkurs), DBCommon.GetGuid(DBCommon.ManagerProcedureType.Konkurs_upr), DBCommon.GetGuid(DBCommon.ManagerProcedureType.KM), DBCommon.GetGuid(DBCommon.ManagerProcedureType.KP_DoSPiRS)
                        ParamValue = "конкурсному управляющему"
                    Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.RD), DBCommon.GetGuid(DBCommon.ManagerProcedureType.RD_DSPIFK)
                        ParamValue = "финансовому управляющему"
                End Select
            Case "MANAGERPROCEDURE.LODGMENT_DATE"
                ' The lodgment date is never read from data. It is always the same blank form with
                ' underscores for day, month and the last two digits of the year.
                ParamValue = "«___» ______________ 20__г."

            Case "FOUNDATIONS"
                ' FOUNDATIONS, FOUNDATIONS_NG_SMALL and FOUNDATIONS_NG_TINY pass the flag pairs
                ' True/True, True/False and False/False. FOUNDATIONS_FULL passes only the document
                ' id and takes GetFoundationTextList's own defaults for the rest.
                ParamValue = GetFoundationTextList(ADocumentID, True, True)
            Case "FOUNDATIONS_FULL"
                ParamValue = GetFoundationTextList(ADocumentID)
            Case "FOUNDATIONS_NG_SMALL"
                ParamValue = GetFoundationTextList(ADocumentID, True, False)
            Case "FOUNDATIONS_NG_TINY"
                ParamValue = GetFoundationTextList(ADocumentID, False, False)

            Case "FOUNDATIONATTACHMENTS"
                ' The plain and _NG attachment lists differ only in the Boolean passed to
                ' GetFoundationAttachments, with the document id passed unchanged in both.
                ParamValue = GetFoundationAttachments(ADocumentID, False)
            Case "FOUNDATIONATTACHMENTS_NG"
                ParamValue = GetFoundationAttachments(ADocumentID, True)

            Case "FOUNDATIONS_KP_FINISH"
                If ManagerProcedureCache.ManagerProcedure.Count > 0 Then
                    Dim strBuilder As New StringBuilder
                    With ManagerProcedureCache.ManagerProcedure(0)
                        ' The contact found by the procedure's contact_id supplies the lastname
                        ' that opens the phrase and is the subject of "определил".
                        Dim contactsDS As ContactDS = ContactBO.GetById(.contact_id)
                        ' Without a contact row the court phrase is omitted, but the closing
                        ' "завершить процедуру..." text is still produced.
                        If contactsDS.Contact.Count > 0 Then
                            strBuilder.Append(contactsDS.Contact(0).lastname).Append(" ")
                            If ADocumentID <> Util.ConvertLongToGuid(213L) Then 'Util.ConvertLongToGuid(213L) - Процедура МОРиТПИ. Открытие конкурсного производства
                                ' The case number and date are fixed blanks, not procedure data.
                                ' Example for any other document: "<lastname> по делу № ____от
                                ' «___» ______________ 20__г. определил завершить процедуру
                                ' конкурсного производства <debtor>."
                                strBuilder.Append("по делу № ")
                                strBuilder.Append("____")
                                strBuilder.Append("от ")
                            End If
                            strBuilder.Append("«___» ______________ 20__г. ")
                            strBuilder.Append("определил ")
                        End If
                    End With
                    strBuilder.Append("завершить процедуру конкурсного производства ")
                    strBuilder.Append(GetDeptorName).Append(".")
                    ParamValue = strBuilder.ToString
                End If
            Case "ASSEMBLY_FEDRESURS"
                ' assemblyFound records whether at least one dated assembly produced a row. Only
                ' when it stays False is the dash row appended after the loop.
                Dim assemblyFound As Boolean = False
                Dim strBuilder As StringBuilder = New StringBuilder()
                ' One row is written per assembly that has a date. A missing EFRSB number or date
                ' prints "-". With no dated assembly, a single dash row keeps the table from being
                ' empty. Only <tr> fragments are produced.
                For Each e As AssemblyRow In AssemblyBO.GetByID(ManProcID).Assembly
                    ' Rows without an assembly_date are skipped entirely and do not set
                    ' assemblyFound. So a procedure whose assemblies are all undated gets only the
                    ' dash row.
                    If e IsNot Nothing Then
                        If Not e.Isassembly_dateNull Then
                            ' A separate AssemblyAdapter is built for each dated assembly to reach
                            ' its EFRSB notice number and publication date. Neither comes from the
                            ' assembly row itself.
                            Dim adapter = New AssemblyAdapter(e.assembly_id)
                            strBuilder.Append("<tr>")
                            Dim messageNumber As String = "-"
                            If adapter.номерСообщенияЕФРСБ IsNot Nothing Then
                                messageNumber = adapter.номерСообщенияЕФРСБ
                            End If


                            Dim messageDate As String = "-"
                            If adapter.датаПубликацииЕФРСБ IsNot Nothing Then
                                ' The number and the date fall back to "-" independently. Example:
                                ' a notice number "123" with no publication date prints "Сообщение
                                ' № 123 от -".
                                messageDate = Util.GetDate(CDate(adapter.датаПубликацииЕФРСБ), Util.DateFormat.FULL_DIGIT)
                            End If

                            ' The first cell always carries a real date, because undated
                            ' assemblies never reach this point. Only the message number and its
                            ' date can show "-".
                            strBuilder.Append("<td width='50%'>Публикация сведений о проведении собрания кредиторов, назначенного на " & Util.GetDate(e.assembly_date, Util.DateFormat.FULL_DIGIT) & "</td><td width='50%'>""Единый Федеральный реестр сведений о банкротстве""<br/> Сообщение  № " & messageNumber & " от " & messageDate & " </td>")
                            assemblyFound = True
                            strBuilder.Append("</tr>")

                        End If
                    End If
                Next
                If Not assemblyFound Then
                    strBuilder.Append("<tr>")
                    strBuilder.Append("<td width='50%'>Публикация сведений о проведении собрания кредиторов, назначенного на " & "-" & "</td><td width='50%'>""Единый Федеральный реестр сведений о банкротстве""<br/> Сообщение  № " & "-" & " от " & "-" & " </td>")
                    strBuilder.Append("</tr>")
                End If
                ParamValue = strBuilder.ToString()
            Case "ASSEMBLY_FEDRESURS_FOR_RI"
                ' Same source and filtering as ASSEMBLY_FEDRESURS. Each row here has five cells
                ' and carries both the notice message and the results message instead of one.
                Dim assemblyFound As Boolean = False
                Dim strBuilder As StringBuilder = New StringBuilder()
                For Each e As AssemblyRow In AssemblyBO.GetByID(ManProcID).Assembly
                    If e IsNot Nothing Then
                        If Not e.Isassembly_dateNull Then
                            Dim adapter = New AssemblyAdapter(e.assembly_id)
                            strBuilder.Append("<tr>")


                            'Сообщение о проведении собрания
                            Dim messageNumber As String = "-"
                            If adapter.номерСообщенияЕФРСБ IsNot Nothing Then
                                messageNumber = adapter.номерСообщенияЕФРСБ
                            End If

                            Dim messageDate As String = "-"
                            If adapter.датаПубликацииЕФРСБ IsNot Nothing Then
                                messageDate = Util.GetDate(CDate(adapter.датаПубликацииЕФРСБ), Util.DateFormat.FULL_DIGIT)
                            End If

                            'Сообщение о результатах собрания

                            Dim messageNumberResult As String = "-"
                            ' The results message number and its date are read from their own
                            ' adapter properties. They default to "-" separately from the notice
                            ' message, so a row can show a notice without a results message.
                            If adapter.номерСообщенияОРезультатахЕФРСБ IsNot Nothing Then
                                messageNumberResult = adapter.номерСообщенияОРезультатахЕФРСБ
                            End If

                            Dim messageDateResult As String = "-"
                            If adapter.датаПубликацииРезультатовЕФРСБ IsNot Nothing Then
                                messageDateResult = Util.GetDate(CDate(adapter.датаПубликацииРезультатовЕФРСБ), Util.DateFormat.FULL_DIGIT)
                            End If

                            ' The first three cells are blank. The fourth holds the meeting notice
                            ' message and the fifth the results message.
                            strBuilder.Append("<td width=""20""></td><td width=""20""></td><td width=""20""></td>" & String.Format("<td width=""20"">""Единый Федеральный реестр сведений о банкротстве""<br/> Сообщение  № {1} от {2} </td><td width=""20"">""Единый Федеральный реестр сведений о банкротстве""<br/> Сообщение  № {3} от {4} </td>", Util.GetDate(e.assembly_date, Util.DateFormat.FULL_DIGIT), messageNumber, messageDate, messageNumberResult, messageDateResult))

                            assemblyFound = True
                            strBuilder.Append("</tr>")

                        End If
                    End If
                Next
                ' The fallback row uses non-breaking spaces in the blank cells, so empty cells
                ' still render.
                If Not assemblyFound Then
                    strBuilder.Append("<tr>")
                    strBuilder.Append("<td> &#xA0;</td><td> &#xA0;</td><td> &#xA0;</td>")
                    strBuilder.Append("<td width=""50"">""Единый Федеральный реестр сведений о банкротстве""<br/> Сообщение  № - от - </td>")
                    strBuilder.Append("<td width=""50"">""Единый Федеральный реестр сведений о банкротстве""<br/> Сообщение  № - от - </td>")
                    strBuilder.Append("</tr>")
                End If

                ParamValue = strBuilder.ToString()
            Case "MANAGERFOUNDATION"
                If ManagerProcedureCache.ManagerProcedure.Count > 0 Then
                    Dim strBuilder As New StringBuilder

                    With ManagerProcedureCache.ManagerProcedure(0)
                        ' The court contact is looked up by the procedure's contact_id. Without
                        ' that contact row the value stays empty, and not even the "действующий на
                        ' основании " lead-in is written.
                        Dim contactsDS As ContactDS = ContactBO.GetById(.contact_id)
                        If contactsDS.Contact.Count > 0 Then
                            strBuilder.Append("действующий на основании ")
                            ' With appointFoundation the court verdict text is used. Otherwise the
                            ' ruling is described by the genitive form of the contact's lastname,
                            ' assigned_manager_date and verdict_id.
                            If .appointFoundation Then
                                Dim strbuilderFoundations As New StringBuilder
                                ' GetCourtVerdictText writes the procedure-opening verdict (True)
                                ' into a separate builder, whose text is then copied into the
                                ' result after the lead-in.
                                GetCourtVerdictText(strbuilderFoundations, True)
                                strBuilder.Append(strbuilderFoundations.ToString)
                            Else
                                strBuilder.Append("определения ")
                                strBuilder.Append(StringUtils.GetTextToPadezh(contactsDS.Contact(0).lastname, Padezh.Rod))
                                strBuilder.Append(" от ")
                                strBuilder.Append(Util.GetDate(.assigned_manager_date, Util.DateFormat.FULL_DIGIT)).Append(" ")
                                ' The ruling branch ends with a space after the case number. The
                                ' verdict branch ends with whatever GetCourtVerdictText writes, so
                                ' the two results can differ in their trailing characters.
                                strBuilder.Append("по делу № ").Append(.verdict_id).Append(" ")

                            End If
                        End If
                    End With

                    ParamValue = strBuilder.ToString
                End If

            Case "BEGINFOUNDATION"
                If ManagerProcedureCache.ManagerProcedure.Count > 0 Then
                    Dim strBuilder As New StringBuilder
                    ' Only the opening verdict is written. Unlike MANAGERFOUNDATION, there is no
                    ' contact lookup and no lead-in text, so the value is exactly what
                    ' GetCourtVerdictText produces.
                    GetCourtVerdictText(strBuilder, True)
                    ParamValue = strBuilder.ToString
                End If

            Case "JUDGENAME" : ParamValue = GetJudgeName()
            Case "JUDGENAME.P-ROD" : ParamValue = GetJudgeNameRodPadezh()
            Case "JUDGENAME.P-TVOR" : ParamValue = GetJudgeNameTvorPadezh()
            ' JUDGEADDRESS is the only judge placeholder whose helper receives the document id.
            ' The others depend only on the generator's loaded state.
            Case "JUDGEADDRESS" : ParamValue = GetJudgeAddress(ADocumentID)
            Case "JUDGEREGION" : ParamValue = GetJudgeRegion()

            Case "MESSAGE"
                If ManagerProcedureCache.ManagerProcedure.Count > 0 Then
                    ' GetProcedureMessage receives the procedure row and False.
                    ' PROCEDURE_FEDRESURS takes another message from the same business object
                    ' through GetProcedureMessageForEfir.
                    ParamValue = ManagerProcedureBO.GetProcedureMessage(ManagerProcedureCache.ManagerProcedure(0), False)
                End If
            Case "MESSAGE-KP"
                ' All three caches need rows. Without a contact row for contact_id, the value is
                ' an empty string.
                If ManagerProcedureCache.ManagerProcedure.Count > 0 AndAlso _
                     ManagerCache.Manager.Count > 0 AndAlso _
                     DeptorCache.Deptor.Count > 0 Then
                    Dim strBuilder As New StringBuilder
                    ' Example with beginFoundation False and appointFoundation True: "<court> по
                    ' делу № <verdict_def_id> от <procedure_start> решил признать <debtor> (ИНН …,
                    ' ОГРН …) банкротом и открыть процедуру <name> сроком до <finish>, юридический
                    ' адрес: <address>, <title> <debtor> <word><manager>, член «<sro>» (адрес:
                    ' <sro address>). Требования…".
                    With ManagerProcedureCache.ManagerProcedure(0)
                        Dim contactsDS As ContactDS = ContactBO.GetById(.contact_id)
                        If contactsDS.Contact.Count > 0 Then
                            ' beginFoundation chooses "определил ввести в отношении" and leaves
                            ' out "банкротом и открыть". Without it the text reads "решил признать
                            ' ... банкротом и открыть".
                            If (.beginFoundation) Then

                                ' Both branches open with the same court lastname, case number
                                ' verdict_def_id and procedure_start date. Only the verb phrase
                                ' that follows differs between them.
                                strBuilder.Append(contactsDS.Contact(0).lastname).Append(" ")
                                strBuilder.Append("по делу № ").Append(.verdict_def_id).Append(" ")
                                strBuilder.Append("от ").Append(Util.GetDate(.procedure_start, Util.DateFormat.FULL_DIGIT)).Append(" ")
                                strBuilder.Append("определил ")
                                strBuilder.Append("ввести в отношении ")
                            Else
                                strBuilder.Append(contactsDS.Contact(0).lastname).Append(" ")
                                strBuilder.Append("по делу № ").Append(.verdict_def_id).Append(" ")
                                strBuilder.Append("от ").Append(Util.GetDate(.procedure_start, Util.DateFormat.FULL_DIGIT)).Append(" ")
                                strBuilder.Append("решил признать ")
                            End If

                            strBuilder.Append(GetDeptorName()).Append(" ")
                            ' The debtor is reloaded through DeptorBO by the procedure's deptor_id
                            ' instead of read from DeptorCache. The INN/OGRN bracket is written
                            ' only when that lookup returns a row.
                            Dim deptor As DeptorDS = DeptorBO.GetById(.deptor_id)
                            If deptor.Deptor.Count > 0 Then
                                strBuilder.Append("(ИНН " & deptor.Deptor(0).inn & ", ОГРН " & deptor.Deptor(0).ogrn & ") ")
                            End If

                            If (Not .beginFoundation) Then

                                strBuilder.Append("банкротом и открыть ")

                            End If
                            strBuilder.Append("процедуру ").Append(ProcedureNamePadezh)
                            ' The end date is always procedure_finish here. An extended date in
                            ' procedure_continue is not consulted, unlike
                            ' PROCEDURE_FINISH_CONTINUE.
                            strBuilder.Append(" сроком до ").Append(Util.GetDate(.procedure_finish, Util.DateFormat.FULL_DIGIT))
                            strBuilder.Append(", юридический адрес: ").Append(GetDeptorAddress())

                            ' No space is appended between utverjdenWord and the manager name in
                            ' either branch, so any separator between them has to come from the
                            ' word itself.
                            Dim utverjdenWord As String = GetManagerUtverjdenWord()
                            ' With appointFoundation the manager clause continues the sentence
                            ' after a comma. Otherwise it starts a new sentence and adds the
                            ' appointment ruling's date, case number and contact lastname.
                            If .appointFoundation Then

                                strBuilder.Append(", ").Append(ProcedureManagerTitlePadezh).Append(" ")
                                strBuilder.Append(GetDeptorName()).Append(" ")
                                strBuilder.Append(utverjdenWord)
                                strBuilder.Append(GetManagerName)
                                ' memberof and sro_address are read from ManagerCache row 0, which
                                ' the guard at the top of this branch requires to exist.
                                strBuilder.Append(", член «").Append(ManagerCache.Manager(0).memberof).Append("»")
                                strBuilder.Append(" (адрес: ").Append(ManagerCache.Manager(0).sro_address).Append(")")
                            Else
                                ' ProcedureManagerTitlePadezh must be non-empty here, because its
                                ' first character is upper-cased.
                                strBuilder.Append(". ").Append(ProcedureManagerTitlePadezh.Chars(0).ToString.ToUpper() & ProcedureManagerTitlePadezh.Substring(1)).Append(" ")
                                strBuilder.Append(GetDeptorName()).Append(" ")
                                strBuilder.Append(utverjdenWord)
                                strBuilder.Append(GetManagerName)
                                strBuilder.Append(", член «").Append(ManagerCache.Manager(0).memberof).Append("»")
                                strBuilder.Append(" (адрес: ").Append(ManagerCache.Manager(0).sro_address).Append(")")
                                strBuilder.Append(", определение от ").Append(Util.GetDate(.assigned_manager_date, Util.DateFormat.FULL_DIGIT)).Append(" ")
                                strBuilder.Append("по делу № ").Append(.verdict_id).Append(" ")
                                strBuilder.Append(contactsDS.Contact(0).lastname)
                            End If
                            strBuilder.Append(".")
                            ' The address wording names the competition manager for every
                            ' procedure type that reaches this branch.
                            strBuilder.Append(" Требования кредиторов принимаются в течение двух месяцев с даты опубликования настоящего объявления. Адрес для направления корреспонденции конкурсному управляющему: ")
                            ' The message ends with the manager's address and a final dot.
                            ' GetManagerAddress is called with no argument here, unlike
                            ' MANAGERADDRESS_WITH_TEXT, which passes True.
                            strBuilder.Append(GetManagerAddress()).Append(".")
                        End If

                    End With
                    ParamValue = strBuilder.ToString
                End If

            Case "APPOINTFOUNDATION"

                ' Without a procedure row the value stays empty.
                If ManagerProcedureCache.ManagerProcedure.Count > 0 Then
                    Dim strBuilder As New StringBuilder()
                    ' For these two documents the date is printed as the culture's short date plus
                    ' "г." instead of the Util.GetDate form.
                    Dim procedureDocs = {CType(GALRIRIX.GARTARO.Common.Util.ConvertLongToGuid(10517), Guid), CType(Util.ConvertLongToGuid(10518), Guid)}
                    ' Array.IndexOf returns -1 when ADocumentID is not in procedureDocs, so
                    ' isDocProcedureKM is True only for those two document ids.
                    Dim isDocProcedureKM As Boolean = (Array.IndexOf(procedureDocs, ADocumentID) > -1)

                    With ManagerProcedureCache.ManagerProcedure(0)
                        ' With appointFoundation the text uses procedure_start and verdict_def_id,
                        ' otherwise assigned_manager_date and verdict_id. APPOINTDATE follows the
                        ' same flag.
                        If .appointFoundation Then
                            ' IIf always evaluates both branches. Both date formats run whichever
                            ' one is chosen, so both dates must be valid.
                            strBuilder.Append("от ").Append(CStr(IIf(isDocProcedureKM, .procedure_start.ToShortDateString & "г.", Util.GetDate(.procedure_start, Util.DateFormat.FULL_DIGIT)))).Append(" ")
                            strBuilder.Append("по делу № ")
                            strBuilder.Append(.verdict_def_id)
                        Else
                            ' Example for the two listed documents: "от <short date>г. по делу №
                            ' <verdict_id>". assigned_manager_date and verdict_id are the same
                            ' pair AppendDefinition writes for the appointing act.
                            strBuilder.Append("от ").Append(CStr(IIf(isDocProcedureKM, .assigned_manager_date.ToShortDateString & "г.", Util.GetDate(.assigned_manager_date, Util.DateFormat.FULL_DIGIT)))).Append(" ")
                            strBuilder.Append("по делу № ")
                            strBuilder.Append(.verdict_id)

                        End If
                    End With
                    ParamValue = strBuilder.ToString
                End If

            Case "APPOINTTITLE"
                If ManagerProcedureCache.ManagerProcedure.Count > 0 Then
                    With ManagerProcedureCache.ManagerProcedure(0)
                        ' The wording here depends on beginFoundation, not on the
                        ' appointFoundation flag that APPOINTDATE and APPOINTFOUNDATION use.
                        ParamValue = CStr(IIf(.beginFoundation, "определения", "решения"))
                    End With
                End If
            Case "APPOINTDATE"
                If ManagerProcedureCache.ManagerProcedure.Count > 0 Then

                    With ManagerProcedureCache.ManagerProcedure(0)
                        If .appointFoundation Then
                            ParamValue = Util.GetDate(.procedure_start, Util.DateFormat.FULL_DIGIT)
                        Else
                            ParamValue = Util.GetDate(.assigned_manager_date, Util.DateFormat.FULL_DIGIT)
                        End If
                    End With
                End If
            Case "REPORTDATE"
                ' Excel-based templates get the WinCulture short date pattern. Other engines get
                ' Util.GetDate FULL_DIGIT.
                If UserDocument IsNot Nothing AndAlso UserDocument.Engine.ToUpper.Contains("EXCEL") Then
                    ' REPORTDATE and REPORTYEAR read TimeProvider.Now. REGISTRY_INFO_RI and
                    ' LAST_ASSEMBLY_DATE_FOR_CONTINIE_RI read Date.Now directly, so only the first
                    ' two follow whatever TimeProvider supplies.
                    ParamValue = TimeProvider.Now.Date.ToString("d", Settings.Instance.WinCulture)
                Else
                    ParamValue = Util.GetDate(TimeProvider.Now.Date, Util.DateFormat.FULL_DIGIT)
                End If
            Case "REPORTYEAR"
                ParamValue = TimeProvider.Now.Year.ToString

            Case "NEWLOGO"
                ' NEWLOGO sets the empty value explicitly, so both a missing header row and a
                ' header without a logo file give an empty string instead of an image tag.
                ParamValue = String.Empty
                If HeaderCache.Header.Count > 0 Then
                    Dim logoHeight As Long = 0
                    Dim logoWidth As Long = 0
                    With HeaderCache.Header(0)
                        ' A null width or height stays 0. A logo with no stored size never
                        ' triggers the scaling below and reaches CreateImageTag with 0 for the
                        ' missing side.
                        If Not .Islogo_widthNull Then logoWidth = .logo_width
                        If Not .Islogo_heightNull Then logoHeight = .logo_height
                        ' The logo is scaled down, keeping its aspect ratio, to fit a box of 662
                        ' by 935 times ScreenScale. Example with ScreenScale 1: a 1324x500 logo
                        ' gives koef = max(2, 0.53) = 2, so it becomes 662x250.
                        Dim pageWidth As Long = A4WEBWIDTH * ScreenScale
                        Dim pageHeight As Long = A4WEBHEIGHT * ScreenScale
                        ' Or evaluates both comparisons. Either side exceeding its limit triggers
                        ' scaling of both sides, so the aspect ratio holds even when only one
                        ' dimension is too large.
                        If logoWidth > pageWidth Or logoHeight > pageHeight Then
                            Dim koef As Single = 1
                            koef = Math.Max(logoWidth / pageWidth, logoHeight / pageHeight)
                            ' Dividing into a Long rounds the result back to a whole number, using
                            ' banker's rounding.
                            logoWidth /= koef
                            logoHeight /= koef
                        End If
                        If Not .IslogoNull() Then
                            ' SupportFolderName is switched before CreateImageTag is called.
                            ' NUMBERINGLINK uses the same "DocumentTest" name when
                            ' _isForTestNumbering is set.
                            If _isForTestNumbering Then
                                Me.SupportFolderName = System.IO.Path.Combine(Settings.Instance.LogoTempFolder, "DocumentTest")
                            End If
                            ParamValue = Me.CreateImageTag(.logo, logoWidth, logoHeight)
                        End If
                    End With
                End If
            Case "LOGO"
                ' Unlike NEWLOGO, LOGO yields a file path, not a tag, and it honours the
                ' dont_use_logo flag. It does no scaling at all.
                If HeaderCache.Header.Count > 0 Then
                    With HeaderCache.Header(0)
                        ' The logo path stays empty when dont_use_logo is set, even if a logo file
                        ' name exists.
                        If Not .IslogoNull AndAlso Not .dont_use_logo Then
                            ' Path.Combine joins TempFolder and the stored logo name. A rooted
                            ' logo name would be returned by Combine on its own, without
                            ' TempFolder.
                            ParamValue = System.IO.Path.Combine(Settings.Instance.TempFolder, .logo)
                        End If
                    End With
                End If

            Case "LOGO.ZOOM"
                If HeaderCache.Header.Count > 0 Then
                    With HeaderCache.Header(0)
                        If Not .Islogo_zoomNull Then
                            ParamValue = .logo_zoom
                        Else
                            ' When logo_zoom is null the default is "100". Width and height below
                            ' default to "0".
                            ParamValue = "100"
                        End If
                    End With
                End If

            Case "LOGO.WIDTH"
                If HeaderCache.Header.Count > 0 Then
                    With HeaderCache.Header(0)
                        If Not .Islogo_widthNull Then
                            ' The raw stored width is returned, not the scaled width NEWLOGO
                            ' computes. LOGO.HEIGHT below behaves the same way for the height.
                            ParamValue = .logo_width
                        Else
                            ParamValue = "0"
                        End If
                    End With
                End If

            Case "LOGO.HEIGHT"
                If HeaderCache.Header.Count > 0 Then
                    With HeaderCache.Header(0)
                        If Not .Islogo_heightNull Then
                            ParamValue = .logo_height
                        Else
                            ParamValue = "0"
                        End If
                    End With
                End If


            ' All accounts of the debtor are listed, not only closed ones. Active accounts are
            ' inserted at the front, which reverses their load order. Inactive ones are appended
            ' in load order.
            Case "CLOSEDACCOUNTS.TABLE"
                Dim strBuilder As New StringBuilder
                Dim deptAcc As DeptorAccountDS = DeptorAccountBO.GetByDeptorId(DeptorID)
                For Each deptorAccountRow As DeptorAccountDS.DeptorAccountRow In deptAcc.DeptorAccount
                    ' A ContactDS is loaded for each account's bank contact.
                    ' DeportAccountFillTable gets both the account row and that dataset to build
                    ' one table row.
                    Dim contNewDS As ContactDS = ContactBO.GetById(deptorAccountRow.account_contact_id)
                    If deptorAccountRow.is_active Then
                        ' Example: active accounts A then B, followed by inactive C, come out as
                        ' B, A, C, because each active row is inserted before everything written
                        ' so far.
                        strBuilder.Insert(0, DeportAccountFillTable(deptorAccountRow, contNewDS))
                    Else
                        strBuilder.Append(DeportAccountFillTable(deptorAccountRow, contNewDS))
                    End If
                Next
                ' The placeholder row has six cells, matching the column count of the template
                ' table.
                If deptAcc.DeptorAccount.Count = 0 Then
                    strBuilder.Append("<tr align=""center""><td>-</td><td>-</td><td>-</td><td>-</td><td>-</td><td>-</td></tr>")
                End If

                ParamValue = strBuilder.ToString


            Case "REGISTRYHOLDER.NAME", "REGISTRYHOLDER.ADDRESS", "REGISTRYHOLDER.PHONE"
                If ManagerProcedureCache.ManagerProcedure.Count > 0 Then
                    ' The part after the dot picks the field. NAME, ADDRESS and PHONE are the only
                    ' keys the inner Select handles, matching the three names listed in this Case.
                    Dim param As String = row.dataname.ToUpper.Split(CChar("."))(1)
                    Select Case param
                        Case "NAME"
                            ' Without owner_contact_id, the manager's own name, address and phone
                            ' stand in for the registry holder.
                            If ManagerProcedureCache.ManagerProcedure(0).Isowner_contact_idNull Then
                                'Не сохраняем контакта
                                ParamValue = GetManagerName()
                            Else
                                ' owner_contact_id goes to the same GetContactParam used for the
                                ' bank fields, with the key NAME, FULLADDRESS or PHONE depending
                                ' on the placeholder.
                                ParamValue = GetContactParam(ManagerProcedureCache.ManagerProcedure(0).owner_contact_id, "NAME")
                            End If
                        Case "ADDRESS"
                            If ManagerProcedureCache.ManagerProcedure(0).Isowner_contact_idNull Then
                                'Не сохраняем контакта
                                ParamValue = GetManagerAddress()
                            Else
                                ParamValue = GetContactParam(ManagerProcedureCache.ManagerProcedure(0).owner_contact_id, "FULLADDRESS")
                            End If
                        Case "PHONE"
                            If ManagerProcedureCache.ManagerProcedure(0).Isowner_contact_idNull Then
                                'Не сохраняем контакта
                                ParamValue = GetManagerPhone()
                            Else
                                ParamValue = GetContactParam(ManagerProcedureCache.ManagerProcedure(0).owner_contact_id, "PHONE")
                            End If
                    End Select
                End If

            Case "REGISTRYCLOSEDATE"

                ' GetRegistryDateClosed receives row 0 without a count check, so this placeholder
                ' needs a loaded procedure row.
                Dim registryDateClosed As Date = ManagerProcedureBO.GetRegistryDateClosed(ManagerProcedureCache.ManagerProcedure(0))
                ' Date.Equals with Nothing compares against DateTime.MinValue, so an unset closing
                ' date prints a blank underline.
                If Date.Equals(registryDateClosed, Nothing) Then
                    ParamValue = "__________________"
                Else
                    ParamValue = Util.GetDate(registryDateClosed, Util.DateFormat.FULL_DIGIT)
                End If

            Case "CREDITOR.COUNT"
                ParamValue = PrepareCreditorCount(ManagerProcedureCache, ManProcID)
            Case "REPRESENTATIVE_CANVOTE.COUNT"
                Dim docService As IAssemblyDocService = New AssemblyDocService
                ' Each representative count creates its own AssemblyDocService and passes
                ' ManProcID together with the manager, procedure and debtor ids of the generator.
                ParamValue = docService.GetAssemblyRepresentativeCount(ManProcID, ManagerID, ProcedureID, DeptorID)
            Case "REPRESENTATIVE_REGISTRED.COUNT"
                Dim docService As IAssemblyDocService = New AssemblyDocService
                ParamValue = docService.GetAssemblyParticipantListCount(ManProcID, ManagerID, ProcedureID, DeptorID)
            Case "CLAIM.COUNT"
                Dim value As Int32
                ' The claim count uses TimeProvider.Now without truncation to a date, so the time
                ' of day is part of the cut-off passed to CreditorClaimBO.
                Dim currentDate As Date = TimeProvider.Now
                value = CreditorClaimBO.GetTotalIncludeClaimCountByDate(ManProcID, currentDate)
                ParamValue = value.ToString()
            Case "CREDITOR.COUNT_ON_CLOSE"
                Dim value As Int32
                Dim currentDate As Date = TimeProvider.Now.Date
                currentDate = ManagerProcedureBO.GetRegistryDateClosed(ManagerProcedureCache.ManagerProcedure(0))

                currentDate = Date.MaxValue
                value = CreditorClaimBO.GetTotalCountClaimInRegistry(ManProcID, CByte(4), currentDate)
                ParamValue = value.ToString()
            ' The claims date is the procedure's assembly_date when it is later than MinDate,
            ' otherwise now. The paid date is assembly_date when it is not null, otherwise
            ' MinDate. Example: claims in queue 3 of 1000000 and paid 250000 give "750000", with
            ' the decimal separator taken from the current culture.
            Case "CREDITOR.SUM"
                Dim currentDate As Date = TimeProvider.Now
                If ManagerProcedureCache.ManagerProcedure.Count > 0 Then
                    With ManagerProcedureCache.ManagerProcedure(0)
                        If Not .Isassembly_dateNull AndAlso .assembly_date > Util.MinDate Then currentDate = ManagerProcedureCache.ManagerProcedure(0).assembly_date
                    End With
                End If
                Dim lastAssemblyDate As Date = Util.MinDate
                ' Row 0 is read without a count check, so this branch needs at least one procedure
                ' row.
                If Not ManagerProcedureCache.ManagerProcedure(0).Isassembly_dateNull Then lastAssemblyDate = ManagerProcedureCache.ManagerProcedure(0).assembly_date

                ' RegistryTotalsCalculator is built from the manager, procedure and debtor ids,
                ' not from ManProcID. Both totals are read from this one calculator instance.
                Dim CT As New RegistryTotalsCalculator(New RegistryTotalsArgs(ManagerID, ProcedureID, DeptorID))
                ParamValue = CStr(CT.TotalSumClaimQueue(CByte(3), currentDate) - CT.TotalSumPaidQueue(CByte(3), lastAssemblyDate))
            Case "CREDITOR.TOTAL_SUM"
                ParamValue = PrepareCreditorTotalSum(ManagerProcedureCache, ManProcID)
            Case "CREDITOR.TOTAL_SUM_WITH_PENALTY"
                ParamValue = PrepareCreditorTotalSumWithPenalty(ManagerProcedureCache, ManProcID)
            Case "ALLCREDITOR.DEMANDSTABLE"
                ParamValue = String.Empty
            Case "CREDITOR.QUEUE2.PAY_SHEET.TABLE"
                ' The queue 2 pay sheet is built as of today's date with the time removed.
                ParamValue = GetCreditorQueue2PaySheetTable(TimeProvider.Now.Date)
            Case "ITEMLIST.TABLE"
                Dim manProc As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureCache.ManagerProcedure(0)
                ' For an RI procedure with no items the value is empty, with no header either.
                ' Otherwise the header rows are followed by the item rows.
                If manProc.procedure_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.RI) Then
                    ' ItemListBO.GetList(ManProcID) queries the items afresh for the empty test
                    ' instead of reading ItemListCache.
                    If ItemListBO.GetList(ManProcID).ItemList.Count = 0 Then
                        ParamValue = ""
                    Else
                        Dim stringBuilder As New StringBuilder
                        TitleTableItemListForRI(stringBuilder)
                        ParamValue = stringBuilder.ToString + GetItemListTableForRI(TimeProvider.Now.Date)
                    End If

                Else
                    ' For procedures other than RI, GetItemListTable is called with no empty-list
                    ' test here.
                    ParamValue = GetItemListTable(TimeProvider.Now.Date)
                End If

            Case "ITEMLIST.SOLD"
                ParamValue = GetItemListSold(TimeProvider.Now.Date)

            Case "ITEMLIST.SOLD.FOR_RI"
                ' A new empty StringBuilder is passed in, so the helper starts its output from
                ' nothing, and its return value becomes the whole parameter value.
                ParamValue = GetItemListSoldForRi(New StringBuilder(), TimeProvider.Now.Date)

            Case "PERSONALITEM.TABLE"
                ' GetPersonalItemTable(False) concatenates nine inventory tables in a fixed order,
                ' and True returns only the pledged-property table as of today.
                ParamValue = GetPersonalItemTable(False)

            Case "PERSONALITEM_DEPOSITE.TABLE"
                ParamValue = GetPersonalItemTable(True)

            Case "INVENTORY_IMMOVABLE.TABLE"
                ' Each INVENTORY_*.TABLE placeholder returns one of the nine tables
                ' PERSONALITEM.TABLE joins, so a template can place them separately or all
                ' together.
                ParamValue = GetInventoryImmovableTable()

            Case "INVENTORY_MOVABLE.TABLE"
                ParamValue = GetInventoryMovableTable()

            Case "INVENTORY_ACCOUNTS.TABLE"
                ParamValue = GetInventoryAccountsTable()

            Case "INVENTORY_ACCOUNTS_CASH.TABLE"
                ParamValue = GetInventoryAccountsCashTable()
            Case "INVENTORY_SHARES.TABLE"
                ParamValue = GetInventorySharesTable()

            Case "INVENTORY_OTHER_SECURITIES.TABLE"
                ParamValue = GetInventoryOtherSecuritiesTable()

            Case "INVENTORY_CASH.TABLE"
                ParamValue = GetInventoryCashTable()

            Case "INVENTORY_ACCOUNTS_RECEIVABLE.TABLE"
                ParamValue = GetInventoryAccountsReceivableTable()

            Case "INVENTORY_MEANS_OF_INDIVIDUALIZATION.TABLE"
                ParamValue = GetInventoryMeansOfIndividualizationTable()

            Case "QUEUE.TABLE"
                ParamValue = GetQueueTable(TimeProvider.Now.Date)

            Case "MEASURES_FOR_PROVIDING"
                ' The procedure groups are tested one after another. A ProcedureID outside all of
                ' them leaves the value empty. RD_DSPIFK uses the RI table builder.
                If (ProcedureID.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.Konkurs)) OrElse ProcedureID.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.Konkurs_upr))) OrElse (ProcedureID.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.KP_DoSPiRS)) OrElse ProcedureID.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.KM))) Then
                    ' Each later If can overwrite what an earlier one set, so when more than one
                    ' group matched, the last matching group's table would be the one kept.
                    ParamValue = GetMeasuresForProvidingTableKP()
                End If

                If ProcedureID.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.Nabludenie)) OrElse ProcedureID.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.Nabl_upr)) Then
                    ParamValue = GetMeasuresForProvidingTableN()
                End If

                If ProcedureID.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.VU)) OrElse ProcedureID.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.VU_upr)) Then
                    ParamValue = GetMeasuresForProvidingTableVU()
                End If

                If ProcedureID.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.RD)) Then
                    ParamValue = GetMeasuresForProvidingTableRD()
                End If

                If ProcedureID.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.RD_DSPIFK)) Then
                    ParamValue = GetMeasuresForProvidingTableRI()
                End If

            Case "ITEMPAWN.TABLE"
                Dim manProc As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureCache.ManagerProcedure(0)
                ' Same RI split as ITEMLIST.TABLE: an RI procedure with no items gets an empty
                ' value, and the item count comes from a fresh ItemListBO query.
                If manProc.procedure_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.RI) Then
                    If ItemListBO.GetList(ManProcID).ItemList.Count = 0 Then
                        ParamValue = ""
                    Else
                        Dim stringBuilder As New StringBuilder
                        ' A closing </table> tag is appended after the RI pawn fragment.
                        ParamValue = GetItemPawnTableForRI(TimeProvider.Now.Date) + stringBuilder.Append("</table>").ToString

                    End If
                Else
                    ' Procedures other than RI get GetItemPawnTable as it is, without the closing
                    ' tag appended in the RI case.
                    ParamValue = GetItemPawnTable(TimeProvider.Now.Date)
                End If

            Case "ITEMWRITEOFF.TABLE"
                ParamValue = GetItemListWriteOff(TimeProvider.Now.Date)
            Case "REMAINSLIST.TABLE"
                ParamValue = GetRemainsList()

            Case "REMAINSLIST_FOR_RI.TABLE"
                ' The plain RI remains table passes no flag, and REMAINSLIST2_FOR_RI.TABLE passes
                ' True, the same split GetRemainsList uses for REMAINSLIST and REMAINSLIST2.
                ParamValue = GetRemainsListForRI()

            Case "REMAINSLIST_FOR_RI.COUNT"
                Dim ItemsCount As Integer = 0
                For Each itemRow As ItemListDS.ItemListRow In ItemListCache.ItemList
                    Select Case itemRow.g_name
                        ' Only rows whose g_name matches one of these eight group names exactly
                        ' are counted. A renamed group drops out of the count and the sums below.
                        Case "Основные средства", "Здания", "Сооружения", "Транспортные средства", "Оборудование и инвентарь", "Прочие", "Изолированное помещение", "Земельный участок"
                            ' Example: three rows with g_name "Здания", "Прочие" and "Автомобили"
                            ' give "2", since only the first two names appear in the list above.
                            ItemsCount += 1
                        Case Else
                            Continue For
                    End Select
                Next
                ParamValue = CStr(ItemsCount)

            Case "REMAINSLIST_FOR_RI.SUM"
                Dim sum As Double = 0
                For Each itemRow As ItemListDS.ItemListRow In ItemListCache.ItemList
                    Select Case itemRow.g_name
                        Case "Основные средства", "Здания", "Сооружения", "Транспортные средства", "Оборудование и инвентарь", "Прочие", "Изолированное помещение", "Земельный участок"
                            ' Only items with at_balance set add their price_balance.
                            If itemRow.at_balance Then sum += itemRow.price_balance

                        Case Else
                            Continue For
                    End Select
                Next
                If IsDBNull(sum) Then
                    ParamValue = Util.FormatCurrency(0)
                Else
                    ' CStr of the Double uses the current culture. Example: 1500.5 and 200 on
                    ' balance give "1700,5" under a culture with a comma decimal separator.
                    ParamValue = CStr(sum)
                End If

            Case "REMAINSLIST.COUNT"
                ' The count is item rows plus debtor debt rows.
                ParamValue = CStr(ItemListCache.ItemList.Count + DeptorsDebtCache.DeptorsDebt.Count)
            Case "REMAINSLIST.SUM"
                Dim ItemListSum As Object
                Dim deptorsSum As Object

                ' DataTable.Compute returns DBNull when the table has no rows or every
                ' price_balance is null, which is why the result is kept as Object and tested with
                ' IsDBNull.
                ItemListSum = ItemListCache.ItemList.Compute("SUM(price_balance)", "")
                If IsDBNull(ItemListSum) Then
                    ParamValue = Util.FormatCurrency(0)
                Else

                    ParamValue = CStr(ItemListSum)
                End If
                ' The debt sum is computed second. When it exists it replaces the item-only text
                ' with the combined decimal total. When it is DBNull, the item text set above is
                ' kept.
                deptorsSum = DeptorsDebtCache.DeptorsDebt.Compute("SUM(Summ)", "")
                If IsDBNull(deptorsSum) Then
                    ' With neither sum present both tests give FormatCurrency(0). With only the
                    ' item sum present this line does nothing and the CStr item value remains.
                    If IsDBNull(ItemListSum) Then ParamValue = Util.FormatCurrency(0)
                Else

                    ' Example: items 1000 and debts 250.5 give "1250.5" in the current culture's
                    ' format. With no items, DBNull becomes 0 and the debts alone are printed.
                    ParamValue = CStr(If(IsDBNull(ItemListSum), 0D, CDec(ItemListSum)) + CDec(deptorsSum))
                End If

            Case "REMAINSLIST2.TABLE"
                ParamValue = GetRemainsList(True)
            Case "REMAINSLIST2.COUNT"
                ParamValue = GetRemainsListCount()
            Case "REMAINSLIST2.SUM"
                ParamValue = GetRemainsListSum()

            Case "REMAINSLIST2_FOR_RI.TABLE"
                ParamValue = GetRemainsListForRI(True)
            Case "REMAINSLIST2_FOR_RI.COUNT"
                Dim count As Integer = 0
                For Each itemRow As ItemListDS.ItemListRow In ItemListCache.ItemList
                    Select Case itemRow.g_name
                        Case "Основные средства", "Здания", "Сооружения", "Транспортные средства", "Оборудование и инвентарь", "Прочие", "Изолированное помещение", "Земельный участок"
                            ' This count keeps only items that are on balance and not available.
                            If itemRow.at_balance AndAlso Not itemRow.is_available Then count += 1
                        Case Else
                            Continue For
                    End Select
                Next
                ParamValue = CStr(count)
            Case "REMAINSLIST2_FOR_RI.SUM"
                Dim sum As Double = 0.0D
                For Each itemRow As ItemListDS.ItemListRow In ItemListCache.ItemList
                    Select Case itemRow.g_name
                        Case "Основные средства", "Здания", "Сооружения", "Транспортные средства", "Оборудование и инвентарь", "Прочие", "Изолированное помещение", "Земельный участок"
                            ' The sum applies the same group and filter (on balance, not
                            ' available) as the count above, so each counted item adds its
                            ' price_balance exactly once.
                            If itemRow.at_balance And Not itemRow.is_available Then sum += itemRow.price_balance
                        Case Else
                            Continue For
                    End Select
                Next
                ' Example: two qualifying items of 100 and 250.25 give "350.25", printed with the
                ' current culture's decimal separator.
                ParamValue = CStr(sum)
            Case "DEBITOR.TABLE"
                ' The Boolean separates the plain debtor table (True) from the court variant
                ' (False). Both are built entirely by GetDebitorTable.
                ParamValue = GetDebitorTable(True)
            Case "DEBITOR.TABLE.COURT"
                ParamValue = GetDebitorTable(False)
            Case "TEAM.TABLE"
                ' This always uses AIsUnitThousand. The court variant switches to the physical
                ' table and setting for procedures for individuals.
                ParamValue = GetTeamTable(True, Settings.Instance.AIsUnitThousand)
            Case "TEAM.TABLE.COURT"
                If (DBCommon.ProcedureForPhysical(ProcedureID)) Then
                    ParamValue = GetTeamTableForPhysical(False, Settings.Instance.AIsUnitThousandPhysical)
                Else
                    ParamValue = GetTeamTable(False, Settings.Instance.AIsUnitThousand)
                End If
                'Workers

            Case "WORKERS"
                ' manproc_id is read from ManagerProcedure(0) without a count check, so this
                ' placeholder needs a loaded procedure row.
                ParamValue = WorkerBO.GetWorkersXmlDocument(DeptorID, ManagerProcedureCache.ManagerProcedure(0).manproc_id)
                ' The worker XML is stored with the flag False and the method returns here, so no
                ' step event is raised.
                PreparedParameters.AddPropsRow(ADocumentID, row.datasource, row.dataname, row.name, row.type, ParamValue, _
                                               row.param_id, False, row.visible)
                Exit Sub


            Case "AGENDALIST.TABLE"
                ' Agenda placeholders stay empty when no current assembly is set. With one, the
                ' service receives both ManProcID and the current assembly_id.
                If Not CurrentAssemblyCache Is Nothing Then
                    Dim assDoc As IAssemblyDocService = New AssemblyDocService
                    ParamValue = assDoc.GetQuestionList(ManProcID, CurrentAssemblyCache.assembly_id)
                End If

            Case "AGENDA.SIMPLE"
                'повестка собрания  в виде таблицы
                If Not CurrentAssemblyCache Is Nothing Then
                    Dim assDoc As IAssemblyDocService = New AssemblyDocService
                    ParamValue = assDoc.GetAgendaSimple(ManProcID, CurrentAssemblyCache.assembly_id)
                End If

            Case "AGENDA.ADDITIONAL"
                '<tag name="agenda.additional">дополнительная повестка собрания в виде списка LI, LI, LI</tag>
                If Not CurrentAssemblyCache Is Nothing Then
                    Dim sBuilder As New StringBuilder
                    Dim agendas As List(Of AgendaItem)
                    ' ДополнительныеВопросы may be Nothing, which is handled like an empty list:
                    ' the value becomes an empty string rather than staying unset.
                    Dim assAdapter As New AssemblyAdapter(CurrentAssemblyCache.assembly_id)
                    agendas = assAdapter.ДополнительныеВопросы
                    If agendas IsNot Nothing Then
                        For Each item As AgendaItem In agendas
                            ' Only <li> elements are emitted. The enclosing list element is not
                            ' part of the value.
                            sBuilder.Append("<li>" & item.названиеВопроса & "</li>")
                        Next
                    End If
                    ParamValue = sBuilder.ToString
                End If

            Case "AGENDA.COUNT"
                ' This is the number of rows in AssemblyCache.Assembly, not a count of agenda
                ' questions.
                ParamValue = CStr(AssemblyCache.Assembly.Count)
            Case "AGENDA.SUMMARY"
                '<tag name="agenda.summary"> наименования сформированных повесток</tag>
                Dim assemblyDocService = New AssemblyDocService
                ' AGENDA.SUMMARY does not depend on CurrentAssemblyCache. It is built for the
                ' whole procedure from ManProcID alone.
                ParamValue = assemblyDocService.GetAssemblyAgendaSummary(ManProcID)

            Case "AGENDA.POINTS"
                'prikaz в виде строки
                If Not CurrentAssemblyCache Is Nothing Then
                    Dim assDoc As IAssemblyDocService = New AssemblyDocService
                    ParamValue = assDoc.GetAgendaPoints(ManProcID, CurrentAssemblyCache.assembly_id)
                End If

            Case "AGENDA.POINTS_ADDITIONAL"
                If Not CurrentAssemblyCache Is Nothing Then
                    Dim assDoc As IAssemblyDocService = New AssemblyDocService
                    ' The POINTS, POINTS_ADDITIONAL and POINTS.NEW placeholders share the guard
                    ' and arguments and differ only in the service method called.
                    ParamValue = assDoc.GetAgendaPointsAdditional(ManProcID, CurrentAssemblyCache.assembly_id)
                End If


            Case "AGENDA.POINTS.NEW"
                'prikaz в виде строки
                If Not CurrentAssemblyCache Is Nothing Then
                    Dim assDoc As IAssemblyDocService = New AssemblyDocService
                    ParamValue = assDoc.GetAgendaPointsNew(ManProcID, CurrentAssemblyCache.assembly_id)
                End If

            Case "REPRESENTATIVES"
                ' With no current assembly this branch leaves the value empty and ends in the
                ' shared AddPropsRow with the flag True, not in the XML path.
                If Not CurrentAssemblyCache Is Nothing Then
                    Dim docService As IAssemblyDocService = New AssemblyDocService
                    If CurrentAssemblyCache Is Nothing Then
                        ParamValue = "Не задано текущее собрание"
                    ElseIf CurrentAssemblyCache.assembly_id = Guid.Empty Then
                        ParamValue = "Не задано текущее собрание"
                    Else
                        ' The XML is generated for the current assembly with the generator's
                        ' IsAssemblyProtocol value, then stored with the flag False.
                        ParamValue = docService.GenerateRepresentativeXmlDocument(CurrentAssemblyCache.assembly_id, IsAssemblyProtocol)
                        PreparedParameters.AddPropsRow(ADocumentID, row.datasource, row.dataname, row.name, row.type, ParamValue, _
                                   row.param_id, False, row.visible)
                        Exit Sub
                    End If
                End If

            Case "BULLETIN.DATA"
                Dim docService As IAssemblyDocService = New AssemblyDocService
                ' With no current assembly, a formatted MinDate string is stored where XML is
                ' otherwise expected, still with the flag False.
                If CurrentAssemblyCache Is Nothing Then
                    ParamValue = Util.GetDate(Util.MinDate, Util.DateFormat.FULL_DIGIT)
                Else
                    ParamValue = docService.GetXMLAgenda(CurrentAssemblyCache.assembly_id, -1)
                End If
                PreparedParameters.AddPropsRow(ADocumentID, row.datasource, row.dataname, row.name, row.type, ParamValue, _
                                               row.param_id, False, row.visible)
                Exit Sub

            Case "EXPENSES.TABLE"
                ' divider and strFormat start in thousands with three decimals. Only
                ' AIsUnitThousand switches them to rubles with two decimals, for every procedure
                ' kind.
                Dim divider As Integer = 1000
                Dim strFormat As String = "{0:0.000}"

                If Not Settings.Instance.AIsUnitThousand Then
                    divider = 1
                    strFormat = "{0:0.00}"
                End If

                Dim strBuilder As New StringBuilder
                ' AccountTransactionBO.GetOutcome supplies the rows for both layouts. queue
                ' numbers the printed rows or categories from 1 in output order.
                Dim AccountOutcomeDS As InternalDS = AccountTransactionBO.GetOutcome(ManProcID)
                Dim queue As Integer = 1
                Dim sum As Decimal
                If Settings.Instance.AGroupAccountCategory Then
                    ' The Hashtable maps each category to its running total. Its values are held
                    ' as Object, so the additions below work through late binding.
                    Dim ht As New Hashtable
                    ' The sort by transaction_date has no effect on the grouped output. Categories
                    ' come out in Hashtable key order, which is unrelated to dates or insertion
                    ' order.
                    For Each acc As InternalDS.AccountingOutcomeRow In AccountOutcomeDS.AccountingOutcome.OrderBy(Function(d) d.transaction_date).ToArray
                        ' Hashtable keys cannot be Nothing, so every outcome row needs a non-null
                        ' category in grouped mode.
                        Dim existsCategory As Object = ht(acc.category)
                        ' The Hashtable indexer returns Nothing for a missing key, which is how a
                        ' first row of a category is told apart from a later one.
                        If Not IsNothing(existsCategory) Then
                            ht(acc.category) = ht(acc.category) + Math.Abs(acc.amount)
                        Else
                            ht.Add(acc.category, Math.Abs(acc.amount))
                        End If
                    Next

                    For Each cat As String In ht.Keys
                        strBuilder.Append("<tr>")
                        strBuilder.Append("<td align=""center"">" & queue & ".</td>")
                        strBuilder.Append("<td>")
                        strBuilder.Append(cat)
                        strBuilder.Append("</td>")
                        strBuilder.Append("<td>")
                        ' The subcategory cell is written empty, because one grouped row can
                        ' combine rows with different subcategories.
                        strBuilder.Append("")
                        strBuilder.Append("</td>")
                        ' Example: amounts -10000 and -2345.67 in one category sum to 12345.67 as
                        ' absolute values. With divider 1000 this prints "12.346".
                        strBuilder.Append("<td align=""center"">" & String.Format(strFormat, CDbl(ht(cat) / divider)) & "</td>")

                        strBuilder.Append("<td>&#xA0;</td>")
                        strBuilder.Append("</tr>")
                        ' sum adds each category total, so the Итого row equals the sum of all
                        ' absolute amounts in either layout.
                        sum += ht(cat)
                        queue += 1
                    Next
                Else
                    For Each acc As InternalDS.AccountingOutcomeRow In AccountOutcomeDS.AccountingOutcome.OrderBy(Function(d) d.transaction_date).ToArray
                        strBuilder.Append("<tr>")
                        strBuilder.Append("<td align=""center"">" & queue & ".</td>")
                        strBuilder.Append("<td>")
                        ' A null category or subcategory gives an empty cell. The notes column is
                        ' concatenated directly into its cell.
                        If Not acc.IscategoryNull Then strBuilder.Append(acc.category)
                        strBuilder.Append("</td>")
                        strBuilder.Append("<td>")
                        If Not acc.IssubcategoryNull Then strBuilder.Append(acc.subcategory)
                        strBuilder.Append("</td>")
                        ' Amounts are shown as absolute values, so both refunds and expenses
                        ' appear positive and add to the total.
                        strBuilder.Append("<td align=""center"">" & String.Format(strFormat, System.Convert.ToDouble(Math.Abs(acc.amount) / divider)) & "</td>")
                        strBuilder.Append("<td>" & acc.notes & "</td>")
                        strBuilder.Append("</tr>")
                        sum += Math.Abs(acc.amount)
                        queue += 1
                    Next
                End If

                strBuilder.Append("<tr>")
                strBuilder.Append("<td>&#xA0;</td>")
                strBuilder.Append("<td>Итого:</td>")
                strBuilder.Append("<td>&#xA0;</td>")
                ' Example: a total of 500 prints "0.500" with divider 1000 and "500.00" with
                ' divider 1, using the current culture's decimal separator.
                strBuilder.Append("<td align=""center"">" & String.Format(strFormat, System.Convert.ToDouble(sum / divider)) & "</td>")
                strBuilder.Append("<td>&#xA0;</td>")
                strBuilder.Append("</tr>")

                ParamValue = strBuilder.ToString


            Case "INCOME.TABLE"
                Dim divider As Integer = 1000
                Dim strFormat As String = "{0:0.000}"

                ' The unit rule depends on the procedure kind: individuals follow
                ' AIsUnitThousandPhysical, others AIsUnitThousand. EXPENSES.TABLE and
                ' TRANSACTIONS.TABLENEW check only AIsUnitThousand.
                If (Not DBCommon.ProcedureForPhysical(ProcedureID) AndAlso Not Settings.Instance.AIsUnitThousand) OrElse (DBCommon.ProcedureForPhysical(ProcedureID) AndAlso Not Settings.Instance.AIsUnitThousandPhysical) Then
                    divider = 1
                    strFormat = "{0:0.00}"
                End If

                Dim strBuilder As New StringBuilder
                Dim AccountIncomeDS As InternalDS = AccountTransactionBO.GetIncome(ManProcID)
                Dim sum As Decimal
                ' Rows are printed in transaction_date order, but the date cell shows
                ' payment_date.
                For Each acc As InternalDS.AccountingIncomeRow In AccountIncomeDS.AccountingIncome.OrderBy(Function(d) d.transaction_date).ToArray
                    strBuilder.Append("<tr>")
                    strBuilder.Append("<td>")
                    If Not acc.IscategoryNull Then
                        ' payer starts as the trimmed category. Example: category "Продажа " and
                        ' payer "Покупатель" give "Продажа - Покупатель"; with payer "Продажа" the
                        ' cell reads just "Продажа".
                        Dim payer As String = acc.category.Trim
                        ' When the payer differs from the trimmed category, the cell reads
                        ' "<category> - <payer>". When they are equal, the category is shown once.
                        If Not acc.IspayerNull AndAlso acc.payer.Length > 0 Then
                            If payer <> acc.payer.Trim Then
                                payer = String.Format("{0} - {1}", payer, acc.payer.Trim)
                            End If
                        End If
                        strBuilder.Append(payer)
                    End If
                    strBuilder.Append("</td>")
                    ' Util.GetDate is called without a format argument here, unlike the FULL_DIGIT
                    ' form used by most dates in this method.
                    strBuilder.Append("<td align=""center"">" & Util.GetDate(acc.payment_date) & "</td>")
                    strBuilder.Append("<td align=""right"">" & String.Format(strFormat, System.Convert.ToDouble(acc.amount / divider)) & "</td>")
                    strBuilder.Append("</tr>")
                    ' sum keeps the sign of each amount, unlike EXPENSES.TABLE, which adds
                    ' absolute values. So refunds recorded as negative income lower the total.
                    sum += acc.amount
                Next
                ' The dash row depends on the total, not on the row count. Incomes of +100 and
                ' -100 add up to 0, so the dash row is appended after the two real rows.
                If sum = 0 Then
                    strBuilder.Append("<tr align=""center""><td>-</td><td>-</td><td>-</td></tr>")
                End If
                strBuilder.Append("<tr>")
                strBuilder.Append("<td colspan=""2""><b>Итого:</b></td>")
                strBuilder.Append("<td align=""right"">" & String.Format(strFormat, System.Convert.ToDouble(sum / divider)) & "</td>")
                strBuilder.Append("</tr>")

                ParamValue = strBuilder.ToString

            Case "TRANSACTIONS.TABLE"
                ' pData holds the current row for the merge test. AddressOf pData.equal binds the
                ' predicate to pData, so whatever equal reads from pData sees the row set in this
                ' iteration.
                Dim pData As New AccountAllProperty
                Dim strBuilder As New StringBuilder
                Dim divider As Integer = 1000
                Dim strFormat As String = "{0:0.000}"

                ' Same unit rule as INCOME.TABLE: individuals follow AIsUnitThousandPhysical and
                ' other procedures follow AIsUnitThousand.
                If (Not DBCommon.ProcedureForPhysical(ProcedureID) AndAlso Not Settings.Instance.AIsUnitThousand) OrElse (DBCommon.ProcedureForPhysical(ProcedureID) AndAlso Not Settings.Instance.AIsUnitThousandPhysical) Then
                    divider = 1
                    strFormat = "{0:0.00}"
                End If

                ' GetAll is called with Guid.Empty and True. The loop then keeps only rows marked
                ' inreport with transaction_type 1, 2 or 3.
                Dim AccountAllDS As InternalDS = AccountTransactionBO.GetAll(ManProcID, Guid.Empty, True)
                Dim sumIn As Decimal = 0.0
                Dim sumOut As Decimal = 0.0
                For Each acc As InternalDS.AccountingAllRow In AccountAllDS.AccountingAll
                    ' Rows are written in the order GetAll returns them. TRANSACTIONS.TABLENEW
                    ' sorts by transaction_date instead.
                    pData.аccountingAll = acc
                    ' inreport And (...) uses non-short-circuit And on two Booleans, which gives
                    ' the same result as AndAlso here.
                    If pData.аccountingAll.inreport And (pData.аccountingAll.transaction_type = 1 OrElse pData.аccountingAll.transaction_type = 2 OrElse pData.аccountingAll.transaction_type = 3) Then
                        ' A merged row is kept when its account name is null or equals
                        ' "Собственные средства АУ", or when the first filtered row matching it
                        ' through equal has that name. Otherwise the row is skipped.
                        If Not pData.аccountingAll.Ismerge_idNull Then
                            ' And, unlike AndAlso, evaluates both sides, so the First(...) lookup
                            ' runs for every merged row even when the left side is already False.
                            ' First throws InvalidOperationException when no row in the filtered
                            ' set satisfies pData.equal.
                            If (Not pData.аccountingAll.Isaccount_nameNull AndAlso pData.аccountingAll.account_name <> "Собственные средства АУ") And Not AccountAllDS.AccountingAll.Where(Function(data) data.inreport AndAlso (data.transaction_type = 1 OrElse data.transaction_type = 2 OrElse data.transaction_type = 3)).First(AddressOf pData.equal).account_name = "Собственные средства АУ" Then
                                Continue For
                            End If

                        End If
                        strBuilder.Append("<tr>")

                        ' A linked debtor account fills the bank name, bank address and account
                        ' number. A row without one puts account_name in the first cell and leaves
                        ' the other two blank.
                        If Not pData.аccountingAll.Isdeptor_account_idNull Then
                            Dim daDS As DeptorAccountDS = DeptorAccountBO.GetById(pData.аccountingAll.deptor_account_id)
                            ' An id that finds no account row still writes three blank cells, so
                            ' every data row keeps the same eight-cell layout.
                            If daDS.DeptorAccount.Count > 0 Then
                                With daDS.DeptorAccount(0)
                                    strBuilder.Append("<td>" & .bank_fullname & "</td>")
                                    strBuilder.Append("<td>" & StringUtils.Address(.bank_post_index, .bank_region1, .bank_city, .bank_a_address) & "</td>")
                                    strBuilder.Append("<td>" & .account & "</td>")
                                End With
                            Else
                                strBuilder.Append("<td>&#xA0;</td>")
                                strBuilder.Append("<td>&#xA0;</td>")
                                strBuilder.Append("<td>&#xA0;</td>")
                            End If

                        Else
                            strBuilder.Append("<td>" & pData.аccountingAll.account_name & "</td>")
                            strBuilder.Append("<td>&#xA0;</td>")
                            strBuilder.Append("<td>&#xA0;</td>")
                        End If
                        Select Case pData.аccountingAll.transaction_type
                            ' transaction_type is 3 here only when income is non-zero. With late
                            ' binding, True And 3 is 3 and False And 3 is 0, so this second label
                            ' equals 3 in that case and 0 otherwise. Rows are pre-filtered to
                            ' types 1..3, so a label of 0 never matches.
                            Case 1, pData.аccountingAll.income <> 0 And 3
                                strBuilder.Append("<td align=""center"">" & String.Format(strFormat, System.Convert.ToDouble(pData.аccountingAll.income / divider)) & "</td>")
                                ' Income rows show transaction_date here, while
                                ' TRANSACTIONS.TABLENEW shows payment_date for the same kind of
                                ' row.
                                strBuilder.Append("<td align=""center"">" & Util.GetDate(pData.аccountingAll.transaction_date) & "</td>")
                                strBuilder.Append("<td>&#xA0;</td>")
                                strBuilder.Append("<td>&#xA0;</td>")

                                ' Totals grow only from rows that reach a Case, and every filtered
                                ' row reaches one, so sumIn and sumOut match the printed amounts.
                                sumIn += pData.аccountingAll.income
                            ' This label becomes 3 only when income is exactly 0, so a type 3 row
                            ' goes to the outcome columns. Types 1 and 2 are placed by their first
                            ' label whatever the income is.
                            Case 2, pData.аccountingAll.income = 0 And 3
                                strBuilder.Append("<td>&#xA0;</td>")
                                strBuilder.Append("<td>&#xA0;</td>")
                                strBuilder.Append("<td align=""center"">" & String.Format(strFormat, System.Convert.ToDouble(pData.аccountingAll.outcome / divider)) & "</td>")
                                strBuilder.Append("<td align=""center"">" & Util.GetDate(pData.аccountingAll.transaction_date) & "</td>")
                                sumOut += pData.аccountingAll.outcome
                        End Select
                        ' The basis text is appended after the amount and date cells, as the last
                        ' cell of the row.
                        Dim basicInfo As String = AccountTransactionBO.GetBasingInfo(pData.аccountingAll, True)
                        strBuilder.Append("<td>" & basicInfo & "</td>")
                        strBuilder.Append("</tr>")
                    End If
                Next
                strBuilder.Append("<tr>")
                strBuilder.Append("<td>&#xA0;</td>")
                strBuilder.Append("<td>&#xA0;</td>")
                ' The total row has eight cells, so the label sits under the account number and
                ' each total sits under its own amount column.
                strBuilder.Append("<td>Итого:</td>")
                strBuilder.Append("<td align=""center"">" & String.Format(strFormat, System.Convert.ToDouble(sumIn / divider)) & "</td>")
                strBuilder.Append("<td>&#xA0;</td>")
                strBuilder.Append("<td align=""center"">" & String.Format(strFormat, System.Convert.ToDouble(sumOut / divider)) & "</td>")
                strBuilder.Append("<td>&#xA0;</td>")
                strBuilder.Append("<td>&#xA0;</td>")
                strBuilder.Append("</tr>")

                ParamValue = strBuilder.ToString
            Case "TRANSACTIONS.TABLENEW"
                Dim pData As New AccountInReportProperty
                Dim strBuilder As New StringBuilder
                Dim divider As Integer = 1000
                Dim strFormat As String = "{0:0.000}"

                If Not Settings.Instance.AIsUnitThousand Then
                    divider = 1
                    strFormat = "{0:0.00}"
                End If

                Dim AccountAllDS As InternalDS = AccountTransactionBO.GetAll(ManProcID, Guid.Empty, True)
                Dim sumIn As Decimal = 0.0
                Dim sumOut As Decimal = 0.0
                ' count numbers only printed rows, starting at 1. Skipped rows do not advance it,
                ' because the increment sits inside the filter.
                Dim count As Integer = 1
                For Each acc As InternalDS.AccountingAllRow In AccountAllDS.AccountingAll.OrderBy(Function(d) d.transaction_date).ToArray
                    pData.accountingAll = acc
                    If pData.accountingAll.inreport And (pData.accountingAll.transaction_type = 1 OrElse pData.accountingAll.transaction_type = 2 OrElse pData.accountingAll.transaction_type = 3) Then

                        If Not pData.accountingAll.Ismerge_idNull Then
                            ' Same evaluation rule as TRANSACTIONS.TABLE: the First(...) lookup
                            ' runs for every merged row, whatever the left operand gives.
                            If (Not pData.accountingAll.Isaccount_nameNull AndAlso pData.accountingAll.account_name <> "Собственные средства АУ") And Not AccountAllDS.AccountingAll.Where(Function(data) data.inreport AndAlso (data.transaction_type = 1 OrElse data.transaction_type = 2 OrElse data.transaction_type = 3)).First(AddressOf pData.Equal).account_name = "Собственные средства АУ" Then
                                Continue For
                            End If

                        End If
                        strBuilder.Append("<tr>")
                        strBuilder.Append("<td><small>" & count & "</small></td>")
                        If pData.accountingAll.IspayerNull() Then
                            strBuilder.Append("<td>&#xA0;</td>")
                        Else
                            strBuilder.Append("<td><small>" & pData.accountingAll.payer & "</small></td>")
                        End If
                        If pData.accountingAll.IscategoryNull() Then
                            strBuilder.Append("<td>&#xA0;</td>")
                        Else
                            strBuilder.Append("<td><small>" & pData.accountingAll.category & "</small></td>")
                        End If
                        If pData.accountingAll.IsdocnumNull() Then
                            ' transaction_date is concatenated in its default culture string form,
                            ' time included.
                            strBuilder.Append("<td><small>" & pData.accountingAll.transaction_date & "</small></td>")
                        Else
                            ' Example: docnum "15" prints "№15 от " followed by transaction_date
                            ' in its default string form, with no space after the number sign.
                            strBuilder.Append("<td><small>№" & pData.accountingAll.docnum & " от " & pData.accountingAll.transaction_date & "</small></td>")
                        End If
                        Dim basicInfo As String = AccountTransactionBO.GetBasingInfo(pData.accountingAll, True)
                        strBuilder.Append("<td><small>" & basicInfo & "</small></td>")

                        Select Case pData.accountingAll.transaction_type
                            ' Same bitwise trick as in TRANSACTIONS.TABLE: True And 3 = 3, False
                            ' And 3 = 0. A type 3 row lands in the income branch only when income
                            ' <> 0.
                            Case 1, pData.accountingAll.income <> 0 And 3
                                strBuilder.Append("<td align=""center""><small>" & Util.GetDate(pData.accountingAll.payment_date) & "</small></td>")
                                strBuilder.Append("<td align=""center""><small>" & String.Format(strFormat, System.Convert.ToDouble(pData.accountingAll.income / divider)) & "</small></td>")
                                strBuilder.Append("<td>&#xA0;</td>")

                                sumIn += pData.accountingAll.income
                            ' A type 3 row with income = 0 matches here because the expression
                            ' evaluates to 3. Only this branch guards against a null payment_date,
                            ' so income rows must carry one.
                            Case 2, pData.accountingAll.income = 0 And 3
                                If pData.accountingAll.Ispayment_dateNull() Then
                                    strBuilder.Append("<td>&#xA0;</td>")
                                Else
                                    strBuilder.Append("<td align=""center""><small>" & Util.GetDate(pData.accountingAll.payment_date) & "</small></td>")
                                End If
                                strBuilder.Append("<td>&#xA0;</td>")
                                strBuilder.Append("<td align=""center""><small>" & String.Format(strFormat, System.Convert.ToDouble(pData.accountingAll.outcome / divider)) & "</small></td>")
                                sumOut += pData.accountingAll.outcome
                        End Select
                        strBuilder.Append("</tr>")
                        count += 1
                    End If
                Next
                ' Data rows have eight cells: number, payer, category, document, basis, date,
                ' income and outcome. The total row matches, with its totals under the income and
                ' outcome columns.
                strBuilder.Append("<tr>")
                strBuilder.Append("<td>&#xA0;</td>")
                strBuilder.Append("<td><small><b>Итого:</b></small></td>")
                strBuilder.Append("<td>&#xA0;</td>")
                strBuilder.Append("<td>&#xA0;</td>")
                strBuilder.Append("<td>&#xA0;</td>")
                strBuilder.Append("<td>&#xA0;</td>")
                strBuilder.Append("<td align=""center""><small>" & String.Format(strFormat, System.Convert.ToDouble(sumIn / divider)) & "</small></td>")
                strBuilder.Append("<td align=""center""><small>" & String.Format(strFormat, System.Convert.ToDouble(sumOut / divider)) & "</small></td>")
                strBuilder.Append("</tr>")

                ParamValue = strBuilder.ToString
            Case "MAINACCOUNT.BALANCE"
                ' The main and cash balances are both found by account name, with "основной" and
                ' "касса" passed as the lookup text.
                ParamValue = GetbalanceByName("основной")

            Case "CASHACCOUNT.BALANCE"
                ParamValue = GetbalanceByName("касса")

            Case "FOUNDER_REP_NAME"
                If ManagerProcedureCache.ManagerProcedure.Count > 0 Then
                    ' CStr turns a Nothing result into an empty string.
                    Dim represent As Object = AssemblyRepresentativeBO.GetForProcedureByStatusRow(ManagerProcedureCache.ManagerProcedure(0), StatusRepr.Cred_defended, "name")
                    ParamValue = CStr(represent)
                End If

            Case "FOUNDER_REP_ADDRESS"
                If ManagerProcedureCache.ManagerProcedure.Count > 0 Then
                    ' The address variants ask the same lookup for the "address" field.
                    ' Cred_defended rows feed the FOUNDER_* placeholders and Deptor_defended rows
                    ' feed the OWNER_* ones.
                    Dim represent As Object = AssemblyRepresentativeBO.GetForProcedureByStatusRow(ManagerProcedureCache.ManagerProcedure(0), StatusRepr.Cred_defended, "address")
                    ParamValue = CStr(represent)
                End If

            Case "OWNER_REP_NAME"
                If ManagerProcedureCache.ManagerProcedure.Count > 0 Then
                    Dim represent As Object = AssemblyRepresentativeBO.GetForProcedureByStatusRow(ManagerProcedureCache.ManagerProcedure(0), StatusRepr.Deptor_defended, "name")
                    ParamValue = CStr(represent)
                End If


            Case "OWNER_REP_ADDRESS"
                If ManagerProcedureCache.ManagerProcedure.Count > 0 Then
                    Dim represent As Object = AssemblyRepresentativeBO.GetForProcedureByStatusRow(ManagerProcedureCache.ManagerProcedure(0), StatusRepr.Deptor_defended, "address")
                    ParamValue = CStr(represent)
                End If

            Case "REMOVAL_GROUNDS"
                ' Like MAIL_OUT and MANAGERPROCEDURE.LODGMENT_DATE, this value is always a fixed
                ' blank, never read from data.
                ParamValue = "______________"

            Case "START_TIME"
                ' These time and date placeholders test the DocumentID member, not the ADocumentID
                ' argument. For the two listed documents they print "HH.mm" and short dates with
                ' "__.__" style blanks. Other documents use StringUtils.HoursMinutes and
                ' Util.GetDate.
                If {Util.ConvertLongToGuid(10442), Util.ConvertLongToGuid(10054)}.Contains(DocumentID) Then
                    If CurrentAssemblyCache Is Nothing Then
                        ParamValue = "__.__"
                    Else
                        ' "HH.mm" gives a 24-hour time with a dot. Example: 14:05 prints "14.05".
                        ParamValue = CurrentAssemblyCache.assembly_date.ToString("HH.mm")
                    End If
                Else
                    If CurrentAssemblyCache Is Nothing Then
                        ' EmtpyHoursMinutes supplies the blank here and in the END_* time
                        ' branches. START_TIME_REGISTRATION and START_VIEW_DOC use literal blanks
                        ' instead.
                        ParamValue = StringUtils.EmtpyHoursMinutes()
                    Else
                        ParamValue = StringUtils.HoursMinutes(CurrentAssemblyCache.assembly_date)
                    End If
                End If

            Case "DATE_REGISTRATION"
                If {Util.ConvertLongToGuid(10442), Util.ConvertLongToGuid(10054)}.Contains(DocumentID) Then
                    If CurrentAssemblyCache Is Nothing Then
                        ParamValue = "__.__.____г."
                    Else
                        ' The registration date reads assembly_reg_begin, the same field
                        ' START_TIME_REGISTRATION uses for its time.
                        ParamValue = CurrentAssemblyCache.assembly_reg_begin.ToShortDateString() & "г."
                    End If
                Else
                    If CurrentAssemblyCache Is Nothing Then
                        ' Without a current assembly the other documents get Util.MinDate in
                        ' FULL_DIGIT form, not an underscore blank.
                        ParamValue = Util.GetDate(Util.MinDate, Util.DateFormat.FULL_DIGIT)
                    Else
                        ParamValue = Util.GetDate(CurrentAssemblyCache.assembly_reg_begin, Util.DateFormat.FULL_DIGIT)
                    End If
                End If

            Case "END_TIME_REGISTRATION"
                If {Util.ConvertLongToGuid(10442), Util.ConvertLongToGuid(10054)}.Contains(DocumentID) Then
                    If CurrentAssemblyCache Is Nothing Then
                        ParamValue = "__.__"
                    Else
                        ParamValue = CurrentAssemblyCache.assembly_reg_end.ToString("HH.mm")
                    End If
                Else
                    If CurrentAssemblyCache Is Nothing Then
                        ParamValue = StringUtils.EmtpyHoursMinutes()
                    Else
                        ParamValue = StringUtils.HoursMinutes(CurrentAssemblyCache.assembly_reg_end)
                    End If
                End If

            Case "START_TIME_REGISTRATION"
                If {Util.ConvertLongToGuid(10442), Util.ConvertLongToGuid(10054)}.Contains(DocumentID) Then
                    If CurrentAssemblyCache Is Nothing Then
                        ParamValue = "__.__"
                    Else
                        ParamValue = CurrentAssemblyCache.assembly_reg_begin.ToString("HH.mm")
                    End If
                Else
                    If CurrentAssemblyCache Is Nothing Then
                        ParamValue = "___ часов ___ минут"
                    Else
                        ParamValue = StringUtils.HoursMinutes(CurrentAssemblyCache.assembly_reg_begin)
                    End If
                End If

            Case "DATE_VIEW_DOC"
                If {Util.ConvertLongToGuid(10442), Util.ConvertLongToGuid(10054)}.Contains(DocumentID) Then
                    If CurrentAssemblyCache Is Nothing Then
                        ParamValue = "__.__.____г."
                    Else
                        ' The viewing window takes its date and start time from assembly_doc_begin
                        ' and its end time from assembly_doc_end.
                        ParamValue = CurrentAssemblyCache.assembly_doc_begin.ToShortDateString() & "г."
                    End If
                Else
                    If CurrentAssemblyCache Is Nothing Then
                        ParamValue = Util.GetDate(Util.MinDate, Util.DateFormat.FULL_DIGIT)
                    Else
                        ParamValue = Util.GetDate(CurrentAssemblyCache.assembly_doc_begin, Util.DateFormat.FULL_DIGIT)
                    End If
                End If

            Case "START_VIEW_DOC"
                If {Util.ConvertLongToGuid(10442), Util.ConvertLongToGuid(10054)}.Contains(DocumentID) Then
                    If CurrentAssemblyCache Is Nothing Then
                        ParamValue = "__.__"
                    Else
                        ParamValue = CurrentAssemblyCache.assembly_doc_begin.ToString("HH.mm")
                    End If
                Else
                    If CurrentAssemblyCache Is Nothing Then
                        ParamValue = "___ часов ___ минут "
                    Else
                        ParamValue = StringUtils.HoursMinutes(CurrentAssemblyCache.assembly_doc_begin)
                    End If
                End If

            Case "END_VIEW_DOC"
                If {Util.ConvertLongToGuid(10442), Util.ConvertLongToGuid(10054)}.Contains(DocumentID) Then
                    If CurrentAssemblyCache Is Nothing Then
                        ParamValue = "__.__"
                    Else
                        ParamValue = CurrentAssemblyCache.assembly_doc_end.ToString("HH.mm")
                    End If
                Else
                    If CurrentAssemblyCache Is Nothing Then
                        ParamValue = StringUtils.EmtpyHoursMinutes()
                    Else
                        ParamValue = StringUtils.HoursMinutes(CurrentAssemblyCache.assembly_doc_end)
                    End If
                End If

            Case "SETTINGS.PRINT_SECRETARY"
                ' The settings flags are printed through Boolean.ToString, so the value is "True"
                ' or "False".
                ParamValue = Settings.Instance.APrintSecretary.ToString

            Case "SETTINGS.ADVANCEDVU"
                ParamValue = Settings.Instance.AdvancedVU.ToString

            Case "SETTINGS.ISUNITTHOUSAND"
                ParamValue = Settings.Instance.AIsUnitThousand.ToString

            Case "SETTINGS.ISUNITTHOUSANDPHYSICAL"
                ParamValue = Settings.Instance.AIsUnitThousandPhysical.ToString

            Case "CONTACT.IFNS.NAME"
                ParamValue = GetIFNSName()
            Case "FOOTERHEAD"
                ' The href is FooterLinkName followed by ".html". Example: a FooterLinkName of
                ' "footer" gives href="footer.html".
                ParamValue = "<link id=""Main-File"" rel=""Main-File"" href=""" & FooterLinkName & ".html"">"

            Case "DECLARANT"
                If ManagerProcedureCache.ManagerProcedure.Count > 0 Then
                    With ManagerProcedureCache.ManagerProcedure(0)
                        If Not .Isdeclarant_idNull Then
                            ' The fallback order is: the declarant contact's name, then
                            ' declarant_name, then the debtor's full name. The last one needs a
                            ' debtor row.
                            ParamValue = ContactBO.GetContactName(.declarant_id, True, True)
                        ElseIf Not .Isdeclarant_nameNull Then
                            ParamValue = .declarant_name
                        Else
                            ParamValue = DeptorCache.Deptor(0).fullname
                        End If
                    End With
                End If

            Case "PROCEDURENAME"
                ' Word templates get the plain procedure name through the shared path. Other
                ' engines get GetProcedureNameType, stored with the flag False and an early
                ' return.
                If DocExtend.EndsWith("word") Then
                    ' EndsWith is case-sensitive, so only a DocExtend ending in lower-case "word"
                    ' takes this shared path.
                    ParamValue = ProcedureName
                Else
                    ParamValue = GetProcedureNameType()
                    PreparedParameters.AddPropsRow(ADocumentID, row.datasource, row.dataname, row.name, row.type, ParamValue, _
                                                        row.param_id, False, row.visible)
                    Exit Sub
                End If
            Case "PROCEDUREN_START"
                ' All three PROCEDUREN_* names are passed through unchanged as the key for
                ' GetDataProcedureN.
                ParamValue = GetDataProcedureN(row.dataname.ToUpper)
            Case "PROCEDUREN_FINISH"
                ParamValue = GetDataProcedureN(row.dataname.ToUpper)
            Case "PROCEDUREN_CONTINUE"
                ParamValue = GetDataProcedureN(row.dataname.ToUpper)

            Case "DEPTORACCOUNTS"
                ' Only open accounts are included. Empty output is the bare "<accounts />"
                ' element. InnerText escapes markup characters in the account number and bank
                ' name.
                Dim deptAcc As DeptorAccountDS = DeptorAccountBO.GetByDeptorIdOpen(DeptorID)

                Dim xDoc As New XmlDocument()
                Dim accountsNode As XmlNode = xDoc.CreateElement("accounts")
                xDoc.AppendChild(accountsNode)
                For Each deptorAccountRow As DeptorAccountDS.DeptorAccountRow In deptAcc.DeptorAccount
                    Dim accountNode As XmlNode
                    accountNode = xDoc.CreateElement("account")
                    Dim numberNode As XmlNode = xDoc.CreateElement("number")
                    numberNode.InnerText = deptorAccountRow.account

                    accountNode.AppendChild(numberNode)

                    Dim bankNode As XmlNode = xDoc.CreateElement("bank")
                    bankNode.InnerText = deptorAccountRow.bank_fullname
                    accountNode.AppendChild(bankNode)

                    accountsNode.AppendChild(accountNode)

                Next
                ' Example: one account "40702" at bank "Банк" gives
                ' "<accounts><account><number>40702</number><bank>Банк</bank></account></accounts>".
                ParamValue = xDoc.InnerXml

                PreparedParameters.AddPropsRow(ADocumentID, row.datasource, row.dataname, row.name, row.type, ParamValue, _
                                                   row.param_id, False, row.visible)
                Exit Sub

            Case "ACCOUNTS_BALANCE"
                ' ACCOUNTS_BALANCE, COUNT_OBJECT, DEPTORSDEBT, BUDGETITEM, DECLAREDDEMAND and
                ' CREDITORS_OF_DEBTOR all store their helper's result with the flag False and
                ' return before the step event.
                ParamValue = GetAccountsBalance()
                PreparedParameters.AddPropsRow(ADocumentID, row.datasource, row.dataname, row.name, row.type, ParamValue, _
                                                   row.param_id, False, row.visible)
                Exit Sub
            Case "COUNT_OBJECT"
                ParamValue = GetCountObject()
                PreparedParameters.AddPropsRow(ADocumentID, row.datasource, row.dataname, row.name, row.type, ParamValue, _
                                                  row.param_id, False, row.visible)
                Exit Sub
            Case "DEPTORSDEBT"
                ParamValue = GetDeptorsDebt()
                PreparedParameters.AddPropsRow(ADocumentID, row.datasource, row.dataname, row.name, row.type, ParamValue, _
                                                  row.param_id, False, row.visible)
                Exit Sub
            Case "COUNTWORKERS"
                ' Without a procedure row the worker count stays empty rather than "0".
                If ManagerProcedureCache.ManagerProcedure.Count > 0 Then
                    Dim manProc As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureCache.ManagerProcedure(0)
                    ' Workers are counted as of procedure_start, not as of today.
                    ParamValue = WorkerBO.GetWorkerByDateDeptorId(DeptorID, manProc.procedure_start).Worker.Count
                End If
            Case "BUDGETITEM"
                ParamValue = PrepareSudeBisp()
                PreparedParameters.AddPropsRow(ADocumentID, row.datasource, row.dataname, row.name, row.type, ParamValue, _
                                                  row.param_id, False, row.visible)
                Exit Sub


            Case "SUBSECTIONKM"
                Dim allGroups As New List(Of Guid)
                ' Only document 211 gets the two item groups. Every other document passes an empty
                ' list.
                If (DocumentID = Util.ConvertLongToGuid(211L)) Then

                    allGroups.Add(DBCommon.GetGuid(DBCommon.SystemItemGroups.Fixed))
                    allGroups.Add(DBCommon.GetGuid(DBCommon.SystemItemGroups.Inventory))
                End If
                ParamValue = CalcSubSectionKM(allGroups)
                PreparedParameters.AddPropsRow(ADocumentID, row.datasource, row.dataname, row.name, row.type, ParamValue, _
                                                  row.param_id, False, row.visible)
                Exit Sub

            Case "DIRECTORNAME"
                If DeptorCache.Deptor.Count > 0 Then
                    With DeptorCache.Deptor(0)
                        ' Only manager_type 1 produces a name. Other types leave the value empty.
                        If .manager_type = 1 Then
                            ' FullName takes first, middle and last name in that order, the same
                            ' order GetDeptorNamePhysical uses for the debtor.
                            ParamValue = StringUtils.FullName(.manager_firstname, .manager_middlename, .manager_lastname)
                        End If
                    End With
                End If

            Case "DECLAREDDEMAND"
                ParamValue = GetDeclaredDemand()
                PreparedParameters.AddPropsRow(ADocumentID, row.datasource, row.dataname, row.name, row.type, ParamValue, _
                                                  row.param_id, False, row.visible)
                Exit Sub


            Case "CREDITORS_OF_DEBTOR"
                ParamValue = GetCreditors_of_Debtor()
                PreparedParameters.AddPropsRow(ADocumentID, row.datasource, row.dataname, row.name, row.type, ParamValue, _
                                                  row.param_id, False, row.visible)
                Exit Sub
            Case "SUMINCLDEMAND"
                ' SUMINCLDEMAND and SUMCONTENTDEMAND share CalcDataContentDemand and differ only
                ' in its Boolean argument.
                ParamValue = CalcDataContentDemand(True)
            Case "SUMCONTENTDEMAND"
                ParamValue = CalcDataContentDemand(False)
            Case "NUMBERINGLINK"
                ' The folder name must agree with the one NEWLOGO sets for test numbering,
                ' "DocumentTest".
                ParamValue = "<link rel=""File-List"" href=""" & IIf(Not _isForTestNumbering, SupportFolderName, "DocumentTest") & "\filelist.xml"">"

            Case "ASSEMBLY_DATE_NEW"
                ' OrElse stops Isassembly_dateNull from being called on a Nothing cache. Either
                ' case prints "-".
                If CurrentAssemblyCache Is Nothing OrElse CurrentAssemblyCache.Isassembly_dateNull Then
                    ParamValue = "-"
                Else
                    Dim assemblyDate As Date = CurrentAssemblyCache.assembly_date

                    Dim ProcNannyDocument As Guid() = {Util.ConvertLongToGuid(10442), Util.ConvertLongToGuid(10054)}
                    ' These are the same two document ids the START_TIME family tests, matched
                    ' here with Array.IndexOf instead of Contains.
                    Dim isProcNannyDocument As Boolean = (Array.IndexOf(ProcNannyDocument, DocumentID) > -1)

                    If isProcNannyDocument Then
                        ' Any date in the same year as Util.MinDate counts as unset and is printed
                        ' as a blank, not as a date.
                        If assemblyDate.Year = Util.MinDate.Year Then
                            ParamValue = "__.__.____г."
                        Else
                            ParamValue = assemblyDate.ToShortDateString() & "г."
                        End If
                    Else
                        If assemblyDate.Year = Util.MinDate.Year Then
                            ParamValue = "«___» ______________ ______ года"
                        Else
                            ' The day is printed without a leading zero and the month name comes
                            ' from Util.GetMonth.
                            ParamValue = "«" & assemblyDate.Day.ToString & "» " & Util.GetMonth(assemblyDate.Month) & " " & assemblyDate.Year.ToString & " года"
                        End If
                    End If
                End If
            Case "MAIL_OUT"
                ParamValue = "________________"
            Case "HEADER_DOCUMENT"
                ' ParamValue stays empty, but the row is still added through the shared
                ' AddPropsRow and step event.
                Exit Select
            Case "PHYSICAL.FIO"
                ' The PHYSICAL.* and DEPTOR.* branches index Deptor(0) without a count check and
                ' need a debtor row.
                Dim deptorRow = DeptorCache.Deptor(0)
                ' The typed properties are read here, while GetDeptorNamePhysical reads the same
                ' three columns by name.
                ParamValue = StringUtils.FullName(deptorRow.first_name, deptorRow.middle_name, deptorRow.last_name)
            Case "PHYSICAL.FIO.P-ROD"
                ParamValue = GetDeptorNameRodPadezh()
            Case "PHYSICAL.FIO.P-TVOR"
                ParamValue = GetDeptorNameTvorForPhysical()
            Case "PHYSICAL.FIO.P-DAT"
                Dim deptorRow = DeptorCache.Deptor(0)
                Dim fio As String = StringUtils.FullName(deptorRow.first_name, deptorRow.middle_name, deptorRow.last_name)
                ' The dative form is built inline from the same three name fields, with no
                ' empty-name check before GetTextToPadezh.
                ParamValue = StringUtils.GetTextToPadezh(fio, Padezh.Datelniy)
            Case "PHYSICALSHORTNAME"
                '«Иванов И.И.»
                With DeptorCache.Deptor(0)
                    ' When first_name is null, the value starts with a space followed by the last
                    ' name.
                    If Not .Isfirst_nameNull Then ParamValue = .first_name.Trim.ToUpper.Chars(0) & "."
                    ' Example: first "  иван", middle "петрович", last "Сидоров" give "И.П.
                    ' Сидоров". A non-null first or middle name must have a visible character,
                    ' because Chars(0) follows Trim.
                    If Not .Ismiddle_nameNull Then ParamValue = ParamValue & .middle_name.Trim.ToUpper.Chars(0) & "."
                    ParamValue = ParamValue & " " & .last_name
                End With
            Case "PHYSICAL.PASSPORT.SERIES"
                Dim deptorRow = DeptorCache.Deptor(0)
                ' The passport fields are read without null tests, so they need non-null values.
                ' The three fields below are left empty when null.
                ParamValue = deptorRow.passport_series

            Case "PHYSICAL.PASSPORT.NUMBER"
                Dim deptorRow = DeptorCache.Deptor(0)
                ParamValue = deptorRow.passport_number

            Case "PHYSICAL.PASSPORT.GIVEN"
                Dim deptorRow = DeptorCache.Deptor(0)
                ParamValue = deptorRow.passport_given
            Case "DEPTOR.DATE_BIRTH"
                With DeptorCache.Deptor(0)
                    ' CStr of a Date gives the current culture's short date, with the time added
                    ' only when it is not midnight.
                    If Not .Isdate_birthNull Then ParamValue = CStr(.date_birth)
                End With
            Case "DEPTOR.SNILS"
                With DeptorCache.Deptor(0)
                    If Not .IssnilsNull Then ParamValue = .snils
                End With

            Case "PHYSICAL.PLACE_BIRTH"
                With DeptorCache.Deptor(0)
                    If Not .Isplace_birthNull Then ParamValue = .place_birth
                End With
            Case "REGISTRY_CURRENT.TABLE"
                Dim sb As New StringBuilder
                Dim sumOfCur As Decimal = 0
                Dim sumOfCurPayed As Decimal = 0
                ' The table starts in rubles and switches to thousands when AIsUnitThousand is
                ' set. That is the opposite starting point to EXPENSES.TABLE, with the same
                ' setting deciding.
                Dim divider As Integer = 1
                Dim strFormat As String = "{0:0.00}"
                If Settings.Instance.AIsUnitThousand Then
                    divider = 1000

                    strFormat = "{0:0.000}"
                End If
                sb.Append("<tr>")
                ' Every header cell spans 8 columns. The totals row below must also total 8: a
                ' 5-column label plus three value cells.
                sb.Append("<td colspan=""8""><b>Первая очередь:</b> требования по текущим платежам, связанным с судебными расходами по делу о банкротстве, выплатой вознаграждения арбитражному управляющему, с взысканием задолженности по выплате вознаграждения лицам, исполнявшим обязанности арбитражного управляющего в деле о банкротстве, требования по текущим платежам, связанным с оплатой деятельности лиц, привлечение которых арбитражным управляющим для исполнения возложенных на него обязанностей в деле о банкротстве в соответствии с Федеральным законом «О несостоятельности (банкротстве)» является обязательным, в том числе с взысканием задолженности по оплате деятельности указанных лиц</td>")
                sb.Append("</tr>")
                ' The totals row reads sumOfCur and sumOfCurPayed after all queues are filled. Its
                ' figures are exactly what the FillQueueRegistryCurrent calls leave in them.
                FillQueueRegistryCurrent(QueueRegistryCur.FirstCurr, sb, sumOfCur, sumOfCurPayed)

                sb.Append("<tr>")
                sb.Append("<td colspan=""8""><b>Вторая очередь:</b> требования об оплате труда лиц, работающих по трудовым договорам, а также требования об оплате деятельности лиц, привлеченных арбитражным управляющим для обеспечения исполнения возложенных на него обязанностей в деле о банкротстве, в том числе о взыскании задолженности по оплате деятельности данных лиц, за исключением лиц, указанных в абзаце втором пункта 2 статьи 134 Федерального закона «О несостоятельности (банкротстве)»</td>")
                sb.Append("</tr>")
                FillQueueRegistryCurrent(QueueRegistryCur.SecondCurr, sb, sumOfCur, sumOfCurPayed)

                sb.Append("<tr>")
                sb.Append("<td colspan=""8""><b>Третья очередь:</b> требования по коммунальным платежам, эксплуатационным платежам, необходимым для осуществления деятельности должника</td>")
                sb.Append("</tr>")
                FillQueueRegistryCurrent(QueueRegistryCur.ThirdCurr, sb, sumOfCur, sumOfCurPayed)

                sb.Append("<tr>")
                sb.Append("<td colspan=""8""><b>Четвертая очередь:</b> требования по иным текущим платежам</td>")
                sb.Append("</tr>")
                FillQueueRegistryCurrent(QueueRegistryCur.FourthCurr, sb, sumOfCur, sumOfCurPayed)

                sb.Append("<tr>")
                sb.Append("<td colspan=""5"">ИТОГО по всем очередям</td>")
                sb.Append("<td align=""right"">" & String.Format(strFormat, System.Convert.ToDouble(sumOfCur / divider)) & "</td>")
                sb.Append("<td align=""right"">" & String.Format(strFormat, System.Convert.ToDouble(sumOfCurPayed / divider)) & "</td>")
                Dim ostCur As Decimal = sumOfCur - sumOfCurPayed
                ' A negative remainder is shown as zero. Example: 1500 accrued and 2000 paid print
                ' 0.00, not -500.00.
                sb.Append("<td align=""right"">" & String.Format(strFormat, CDbl(IIf(ostCur / divider < 0, 0, ostCur / divider))) & "</td>")
                sb.Append("</tr>")
                ParamValue = sb.ToString

            ' This variant has five queues, including FifthCurr, and different wording for queues
            ' 2 to 4. It uses the same unit setting as REGISTRY_CURRENT.TABLE.
            Case "REGISTRY_CURRENT_OCTOBER.TABLE"
                Dim sb As New StringBuilder
                Dim sumOfCur As Decimal = 0
                Dim sumOfCurPayed As Decimal = 0
                Dim divider As Integer = 1
                Dim strFormat As String = "{0:0.00}"
                If Settings.Instance.AIsUnitThousand Then
                    divider = 1000

                    strFormat = "{0:0.000}"
                End If
                sb.Append("<tr>")
                sb.Append("<td colspan=""8""><b>Первая очередь:</b> требования по текущим платежам, связанным с судебными расходами по делу о банкротстве, выплатой вознаграждения арбитражному управляющему, с взысканием задолженности по выплате вознаграждения лицам, исполнявшим обязанности арбитражного управляющего в деле о банкротстве, требования по текущим платежам, связанным с оплатой деятельности лиц, привлечение которых арбитражным управляющим для исполнения возложенных на него обязанностей в деле о банкротстве в соответствии с Федеральным законом «О несостоятельности (банкротстве)» является обязательным, в том числе с взысканием задолженности по оплате деятельности указанных лиц</td>")
                sb.Append("</tr>")
                FillQueueRegistryCurrent(QueueRegistryCur.FirstCurr, sb, sumOfCur, sumOfCurPayed)

                sb.Append("<tr>")
                sb.Append("<td colspan=""8""><b>Вторая очередь:</b> требования об оплате труда лиц, работающих или работавших (после даты принятия заявления о признании должника банкротом) по трудовому договору, требования о выплате выходных пособий</td>")
                sb.Append("</tr>")
                FillQueueRegistryCurrent(QueueRegistryCur.SecondCurr, sb, sumOfCur, sumOfCurPayed)


                sb.Append("<tr>")
                sb.Append("<td colspan=""8""><b>Третья очередь:</b> требования  об оплате деятельности лиц, привлеченных арбитражным управляющим для обеспечения исполнения возложенных на него обязанностей в деле о банкротстве, в том числе о взыскании задолженности по оплате деятельности этих лиц, за исключением лиц, указанных в абзаце втором пункта 2 статьи 134 Федерального закона «О несостоятельности (банкротстве)»</td>")
                sb.Append("</tr>")
                FillQueueRegistryCurrent(QueueRegistryCur.ThirdCurr, sb, sumOfCur, sumOfCurPayed)

                sb.Append("<tr>")
                sb.Append("<td colspan=""8""><b>Четвертая очередь:</b> требования по коммунальным платежам, эксплуатационным платежам, необходимым для осуществления деятельности должника</td>")
                sb.Append("</tr>")
                FillQueueRegistryCurrent(QueueRegistryCur.FourthCurr, sb, sumOfCur, sumOfCurPayed)


                sb.Append("<tr>")
                sb.Append("<td colspan=""8""><b>Пятая очередь:</b> требования по иным текущим платежам</td>")
                sb.Append("</tr>")
                FillQueueRegistryCurrent(QueueRegistryCur.FifthCurr, sb, sumOfCur, sumOfCurPayed)
                sb.Append("<tr>")
                sb.Append("<td colspan=""5"">ИТОГО по всем очередям</td>")
                sb.Append("<td align=""right"">" & String.Format(strFormat, System.Convert.ToDouble(sumOfCur / divider)) & "</td>")
                sb.Append("<td align=""right"">" & String.Format(strFormat, System.Convert.ToDouble(sumOfCurPayed / divider)) & "</td>")
                Dim ostCur As Decimal = sumOfCur - sumOfCurPayed
                sb.Append("<td align=""right"">" & String.Format(strFormat, CDbl(IIf(ostCur / divider < 0, 0, ostCur / divider))) & "</td>")

                sb.Append("</tr>")
                ParamValue = sb.ToString
            Case "REGISTRY_CURRENT_FOR_PHYSICAL.TABLE"
                Dim sb As New StringBuilder
                Dim sumOfCur As Decimal = 0
                Dim sumOfCurPayed As Decimal = 0
                Dim divider As Integer = 1
                Dim strFormat As String = "{0:0.00}"
                ' The tables for individuals, and the RD table below, follow
                ' AIsUnitThousandPhysical instead of AIsUnitThousand.
                If Settings.Instance.AIsUnitThousandPhysical Then
                    divider = 1000
                    strFormat = "{0:0.000}"
                End If
                sb.Append("<tr>")
                ' Headers in the tables for individuals are plain text, unlike the bold queue
                ' labels of the company tables.
                sb.Append("<td colspan=""8"">Первая очередь: требования по текущим платежам, связанным с уплатой алиментов, судебными расходами по делу о банкротстве гражданина, выплатой вознаграждения финансовому управляющему, взысканием задолженности по выплате вознаграждения лицам, привлеченным финансовым управляющим для обеспечения возложенных на него обязанностей в деле о банкротстве гражданина</td>")
                sb.Append("</tr>")
                FillQueueRegistryCurrent(QueueRegistryCur.FirstCurr, sb, sumOfCur, sumOfCurPayed)

                sb.Append("<tr>")
                sb.Append("<td colspan=""8"">Вторая очередь: требования о выплате выходных пособий и об оплате труда лиц, работающих или работавших по трудовым договорам</td>")
                sb.Append("</tr>")
                FillQueueRegistryCurrent(QueueRegistryCur.SecondCurr, sb, sumOfCur, sumOfCurPayed)


                sb.Append("<tr>")
                sb.Append("<td colspan=""8"">Третья очередь: требования о внесении платы за жилое помещение и коммунальные услуги, в том числе об уплате взноса на капитальный ремонт общего имущества в многоквартирном доме</td>")
                sb.Append("</tr>")
                FillQueueRegistryCurrent(QueueRegistryCur.ThirdCurr, sb, sumOfCur, sumOfCurPayed)

                sb.Append("<tr>")
                sb.Append("<td colspan=""8"">Четвертая очередь: требования по иным текущим платежам</td>")
                sb.Append("</tr>")
                FillQueueRegistryCurrent(QueueRegistryCur.FourthCurr, sb, sumOfCur, sumOfCurPayed)

                sb.Append("<tr>")
                sb.Append("<td colspan=""5"">ИТОГО по всем очередям</td>")
                sb.Append("<td align=""right"">" & String.Format(strFormat, System.Convert.ToDouble(sumOfCur / divider)) & "</td>")
                sb.Append("<td align=""right"">" & String.Format(strFormat, System.Convert.ToDouble(sumOfCurPayed / divider)) & "</td>")
                Dim ostCur As Decimal = sumOfCur - sumOfCurPayed
                sb.Append("<td align=""right"">" & String.Format(strFormat, CDbl(IIf(ostCur / divider < 0, 0, ostCur / divider))) & "</td>")
                sb.Append("</tr>")
                ParamValue = sb.ToString

            Case "REGISTRY_CURRENT_FOR_RD.TABLE"
                Dim sb As New StringBuilder
                Dim sumOfCur As Decimal = 0
                Dim sumOfCurPayed As Decimal = 0
                Dim divider As Integer = 1
                Dim strFormat As String = "{0:0.00}"
                If Settings.Instance.AIsUnitThousandPhysical Then
                    divider = 1000
                    strFormat = "{0:0.000}"
                End If
                sb.Append("<tr>")
                ' The RD table uses the same four queue texts as the table for individuals. Only
                ' the column span changes.
                sb.Append("<td colspan=""7"">Первая очередь: требования по текущим платежам, связанным с уплатой алиментов, судебными расходами по делу о банкротстве гражданина, выплатой вознаграждения финансовому управляющему, взысканием задолженности по выплате вознаграждения лицам, привлеченным финансовым управляющим для обеспечения возложенных на него обязанностей в деле о банкротстве гражданина</td>")
                sb.Append("</tr>")
                FillQueueRegistryCurrent(QueueRegistryCur.FirstCurr, sb, sumOfCur, sumOfCurPayed)

                sb.Append("<tr>")
                sb.Append("<td colspan=""7"">Вторая очередь: требования о выплате выходных пособий и об оплате труда лиц, работающих или работавших по трудовым договорам</td>")
                sb.Append("</tr>")
                FillQueueRegistryCurrent(QueueRegistryCur.SecondCurr, sb, sumOfCur, sumOfCurPayed)


                sb.Append("<tr>")
                sb.Append("<td colspan=""7"">Третья очередь: требования о внесении платы за жилое помещение и коммунальные услуги, в том числе об уплате взноса на капитальный ремонт общего имущества в многоквартирном доме</td>")
                sb.Append("</tr>")
                FillQueueRegistryCurrent(QueueRegistryCur.ThirdCurr, sb, sumOfCur, sumOfCurPayed)

                sb.Append("<tr>")
                sb.Append("<td colspan=""7"">Четвертая очередь: требования по иным текущим платежам</td>")
                sb.Append("</tr>")
                FillQueueRegistryCurrent(QueueRegistryCur.FourthCurr, sb, sumOfCur, sumOfCurPayed)

                sb.Append("<tr>")
                ' This table is one column narrower: headers span 7, and the totals label spans 4
                ' plus three value cells.
                sb.Append("<td colspan=""4"">ИТОГО по всем очередям</td>")
                sb.Append("<td align=""right"">" & String.Format(strFormat, System.Convert.ToDouble(sumOfCur / divider)) & "</td>")
                sb.Append("<td align=""right"">" & String.Format(strFormat, System.Convert.ToDouble(sumOfCurPayed / divider)) & "</td>")
                Dim ostCur As Decimal = sumOfCur - sumOfCurPayed
                sb.Append("<td align=""right"">" & String.Format(strFormat, CDbl(IIf(ostCur / divider < 0, 0, ostCur / divider))) & "</td>")
                sb.Append("</tr>")
                ParamValue = sb.ToString

            Case "ASSEMBLY.AGENDA.LIST"
                If Not CurrentAssemblyCache Is Nothing Then
                    Dim assDoc As IAssemblyDocService = New AssemblyDocService()
                    ParamValue = assDoc.GetAgendaList(ManProcID, CurrentAssemblyCache.assembly_id)
                End If

            Case "APPEAL.TABLE"
                Dim strBuilder As New StringBuilder
                ' The header is written first and the closing tag last, so the value forms a whole
                ' table even when no appeal row is added.
                AddAppealTableHeader(strBuilder)

                ' The procedure is reloaded by ManProcID instead of read from
                ' ManagerProcedureCache. No procedure row gives one empty appeal row.
                Dim manProcDS As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(ManProcID)
                If manProcDS.ManagerProcedure.Count = 0 Then
                    AddEmptyAppealTableRow(strBuilder)
                Else
                    ' For a String, = Nothing is also true for "", so both tests check for empty
                    ' appeals.
                    If (manProcDS.ManagerProcedure.Item(0).appeals = Nothing Or String.IsNullOrEmpty(manProcDS.ManagerProcedure.Item(0).appeals)) Then
                        AddEmptyAppealTableRow(strBuilder)
                    Else
                        Try
                            ' The appeals column holds JSON for a list of AppealItem, read with
                            ' Newtonsoft.Json.
                            Dim appealesList = Newtonsoft.Json.JsonConvert.DeserializeObject(Of List(Of AppealItem))(manProcDS.ManagerProcedure.Item(0).appeals)
                            If appealesList.Count = 0 Then
                                AddEmptyAppealTableRow(strBuilder)
                            Else
                                For Each newsItem In appealesList
                                    AddAppealTableRow(newsItem, strBuilder)
                                Next
                            End If
                        Catch ex As Exception
                            ' A failure is logged and not rethrown. Rows added before it remain,
                            ' and no empty row is added, so the table may hold only its header.
                            m_log.Error("Ошибка при заполнении таблицы жалобы на АУ", ex)
                        Finally
                        End Try
                    End If
                End If

                'Закрываем тэг table
                strBuilder.Append("</table>")

                ParamValue = strBuilder.ToString
            Case "REGISTRY_CLOSEDATE"
                Dim registryDateClosed As Date = ManagerProcedureBO.GetRegistryDateClosed(ManagerProcedureCache.ManagerProcedure(0))
                ' Same unset test as REGISTRYCLOSEDATE, but the date is printed as the culture
                ' short date plus "г.".
                If Not Date.Equals(registryDateClosed, Nothing) Then
                    ParamValue = registryDateClosed.ToShortDateString() + "г."
                Else
                    ParamValue = "__.__.____г."
                End If
            Case "PROCEDURE_FINISH_CONTINUE"

                ' Row 0 is read without a count check. Both dates print as the culture's short
                ' date followed by "г.".
                Dim dataRowManProcCache = ManagerProcedureCache.ManagerProcedure(0)
                ' An extended end date in procedure_continue takes precedence over
                ' procedure_finish.
                If dataRowManProcCache.Isprocedure_continueNull Then
                    ParamValue = dataRowManProcCache.procedure_finish.ToShortDateString() + "г."
                Else
                    ParamValue = dataRowManProcCache.procedure_continue.ToShortDateString() + "г."
                End If

            Case "PHYSICAL.ADDRESS_WITH_TEXT"
                Dim FactAddress As String

                ' The registered address comes from the first address field set of Deptor(0), read
                ' without a count check.
                FactAddress = StringUtils.Address(DeptorCache.Deptor(0).post_index, DeptorCache.Deptor(0).region1, DeptorCache.Deptor(0).city, DeptorCache.Deptor(0).a_address)
                Dim RegistrationDocSet As Guid() = {Util.ConvertLongToGuid(10540), Util.ConvertLongToGuid(10541), Util.ConvertLongToGuid(10542), Util.ConvertLongToGuid(10543), Util.ConvertLongToGuid(10443), Util.ConvertLongToGuid(10444), Util.ConvertLongToGuid(424), Util.ConvertLongToGuid(425), Util.ConvertLongToGuid(435), Util.ConvertLongToGuid(436)}
                ' RegistrationDocN is True only when ADocumentID is one of the ten listed ids. It
                ' only decides the capital letter of the label.
                Dim RegistrationDocN As Boolean = (Array.IndexOf(RegistrationDocSet, ADocumentID) > -1)

                ' When the composed registered address is empty, region2 alone is used, then a
                ' blank line. The label switches from registration to actual residence. Documents
                ' in RegistrationDocSet get a capitalised label.
                If FactAddress = String.Empty Then
                    FactAddress = DeptorCache.Deptor(0).region2
                    If FactAddress = String.Empty Then
                        ' Example: an empty address with an empty region2 gives "фактическое место
                        ' жительства: ______________" for documents outside the set.
                        FactAddress = "______________"
                    End If
                    If RegistrationDocN Then
                        ParamValue = "Фактическое место жительства: " & FactAddress
                    Else
                        ParamValue = "фактическое место жительства: " & FactAddress
                    End If
                Else
                    If RegistrationDocN Then
                        ParamValue = "Регистрация по месту жительства: " & FactAddress
                    Else
                        ParamValue = "регистрация по месту жительства: " & FactAddress
                    End If
                End If

            Case "REGISTRY_INFO_RI"
                ' Filled only when the procedure short name is "ри", compared case-insensitively.
                ' For any other procedure the value stays empty.
                If ManagerProcedureCache.ManagerProcedure(0).p_shortname.ToLower = "ри" Then
                    ' authorisedBody compares category with "застройщик" exactly, case included.
                    Dim authorisedBody As Boolean = (DeptorCache.Deptor(0).category = "застройщик")
                    Dim strBuilder = New StringBuilder()
                    strBuilder.Append("Денежные средства от реализации конкурсной массы направлены на погашение требований по текущим платежам 1-4 очередей в порядке ст. 213.27 Федерального закона от 26.10.2002 № 127-ФЗ «О несостоятельности (банкротстве)»")

                    Dim queueList = New List(Of Byte)
                    queueList.Add(CByte(1))
                    queueList.Add(CByte(2))
                    queueList.Add(CByte(3))
                    ' Queue 10 is queried only for a debtor in the "застройщик" category.
                    ' Otherwise only queues 1 to 3 are summed.
                    If (authorisedBody) Then
                        queueList.Add(CByte(10))
                    End If
                    ' queueSumList and paidSumList are indexed in step with queueList. This is why
                    ' an empty queue still gets a 0.0 paid entry.
                    Dim queueSumList = New List(Of Double)
                    For i As Integer = 0 To queueList.Count - 1 Step 1

                        queueSumList.Add(CreditorClaimBO.GetTotalClaimSumInQueue(Me.ManProcID, queueList(i), Date.Now))
                    Next

                    Dim paidSumList = New List(Of Double)
                    Dim FullPaidQueueList As String = String.Empty
                    Dim PartiallyPaidQueueList As String = String.Empty
                    Dim PaidInfoList = New List(Of String)

                    For i2 As Integer = 0 To queueList.Count - 1 Step 1
                        ' Paid sums are queried only for queues with claims. An empty queue gets
                        ' 0.0 and is listed neither as fully nor as partly paid.
                        If (queueSumList(i2) > 0.0) Then
                            paidSumList.Add(CreditorClaimHistoryBO.GetTotalSumPaidByDateAndPartIncluded(Me.ManProcID, queueList(i2), Date.Now))
                            If (paidSumList(i2) > 0.0) Then
                                'Формируем список очередей, в которых очереди погашены полностью

                                If (queueSumList(i2) - paidSumList(i2) < 0.01) Then

                                    ' A remainder under 0.01 counts as fully paid. Example: 1000
                                    ' claimed and 999.995 paid lands here. Queues 1 and 3 fully
                                    ' paid give "1, 3".
                                    FullPaidQueueList &= IIf(FullPaidQueueList = String.Empty, queueList(i2).ToString, ", " & queueList(i2).ToString)
                                Else

                                    PartiallyPaidQueueList &= IIf(PartiallyPaidQueueList = String.Empty, queueList(i2).ToString, ", " & queueList(i2).ToString)
                                End If
                                Dim queue As String = queueList(i2).ToString
                                ' For a debtor whose category is "застройщик", the printed queue
                                ' numbers are swapped: stored queue 3 is shown as 4 and stored
                                ' queue 10 as 3. FullPaidQueueList and PartiallyPaidQueueList
                                ' still carry the stored numbers.
                                If (authorisedBody) Then
                                    If (queue = "3") Then
                                        queue = "4"
                                    End If
                                    If (queue = "10") Then
                                        queue = "3"
                                    End If
                                End If
                                ' Example: a "застройщик" debtor with paid money in stored queue
                                ' 10 gets "<sum> руб. по 3 очереди удовлетворения", with the sum
                                ' formatted by FormatCurrency.
                                PaidInfoList.Add(String.Format("{0} руб. по {1} очереди удовлетворения", Util.FormatCurrency(paidSumList(i2)), queue))
                            End If

                        Else
                            paidSumList.Add(0.0)
                        End If
                    Next

                    If Not String.IsNullOrEmpty(FullPaidQueueList) Then
                        ' Example: the fully paid list continues the lead sentence directly, as "…
                        ' «О несостоятельности (банкротстве)» требований 1, 2 очереди реестра
                        ' требований кредиторов".
                        strBuilder.AppendFormat(" требований {0} очереди реестра требований кредиторов", FullPaidQueueList)

                    End If
                    If Not String.IsNullOrEmpty(PartiallyPaidQueueList) Then
                        ' This clause is appended whether or not the fully paid clause was
                        ' written, and it always starts with " и ".
                        strBuilder.AppendFormat(" и на частичное погашение требований кредиторов {0} очереди реестра требований кредиторов", PartiallyPaidQueueList)

                    End If


                    ' GetTotalClaimSum is called without a queue, unlike the per-queue sums above,
                    ' so it may differ from their total.
                    Dim claimSum As Double = CreditorClaimBO.GetTotalClaimSum(Me.ManProcID, Date.Now)
                    strBuilder.Append(".")
                    ' Two CRLF pairs put an empty line between paragraphs of the plain text.
                    strBuilder.Append(ChrW(13)).Append(ChrW(10))
                    strBuilder.Append(ChrW(13)).Append(ChrW(10))
                    strBuilder.AppendFormat("Реестр требований кредиторов сформирован в общей сумме {0} руб.", Util.FormatCurrency(claimSum))
                    If PaidInfoList.Count > 0 Then

                        strBuilder.Append(", из них погашено в сумме ")
                        For l As Integer = 0 To PaidInfoList.Count - 1 Step 1
                            strBuilder.Append(PaidInfoList(l))
                            ' Example: two entries give "A, B.": ", " between entries and "."
                            ' after the last one.
                            strBuilder.Append(IIf(l = (PaidInfoList.Count - 1), ".", ", "))
                        Next

                    End If

                    Dim ClaimSumOutRegistry As Double = CreditorClaimBO.GetClaimSumOutRegistry(Me.ManProcID, Date.Now)
                    ' The out-of-registry paragraph appears only when that sum is positive, and
                    ' its paid part only when that is positive too.
                    If (ClaimSumOutRegistry > 0.0) Then
                        strBuilder.Append(ChrW(13)).Append(ChrW(10))
                        strBuilder.Append(ChrW(13)).Append(ChrW(10))
                        strBuilder.AppendFormat("За реестром включены требования в общей сумме {0} руб.", Util.FormatCurrency(ClaimSumOutRegistry))

                        Dim ClaimSumIncludedOutRegistry As Double = CreditorClaimHistoryBO.GetSumPaidIncludedOutRegistry(Me.ManProcID, Date.Now)
                        If (ClaimSumIncludedOutRegistry > 0.0) Then

                            strBuilder.AppendFormat(", из них погашено в сумме {0} руб.", Util.FormatCurrency(ClaimSumIncludedOutRegistry))
                        End If
                    End If

                    ParamValue = strBuilder.ToString
                End If
            Case "LAST_ASSEMBLY_DATE_FOR_CONTINIE_RI"
                Dim resultDate As String = "«__» ________ ____ г."
                ' GetAssembliesByDate receives Date.Now and ManProcID. Which assemblies that
                ' returns, and in what order, is left to it.
                Dim assebmlyDS As AssemblyDS = AssemblyBO.GetAssembliesByDate(Date.Now, ManProcID)

                Dim assDocService As AssemblyDocService = New AssemblyDocService()

                ' Takes the first assembly, in the order GetAssembliesByDate returns them, that
                ' qualifies for continuing RI. If none qualifies, the blank date remains.
                For Each assemblyRow In assebmlyDS.Assembly
                    If assDocService.GetAssemblyForContinueRI(assemblyRow) Then
                        resultDate = Util.GetDate(assemblyRow.assembly_date, Util.DateFormat.FULL_DIGIT)
                        Exit For
                    End If

                Next
                ParamValue = resultDate
            Case "JUDGENAME.P-PREDL"
                ParamValue = GetJudgeNamePredlPadezh()


            Case "MANAGER_FOUNDATION_SHORT"
                If ManagerProcedureCache.ManagerProcedure.Count > 0 Then
                    Dim strBuilder As New StringBuilder
                    With ManagerProcedureCache.ManagerProcedure(0)
                        Dim contactsDS As ContactDS = ContactBO.GetById(.contact_id)
                        If contactsDS.Contact.Count > 0 Then

                            ' Same text as MANAGERFOUNDATION without the "действующий на основании
                            ' " lead-in. A missing contact likewise gives an empty value.
                            If .appointFoundation Then
                                Dim strbuilderFoundations As New StringBuilder
                                GetCourtVerdictText(strbuilderFoundations, True)
                                strBuilder.Append(strbuilderFoundations.ToString)
                            Else
                                strBuilder.Append("определения ")
                                strBuilder.Append(StringUtils.GetTextToPadezh(contactsDS.Contact(0).lastname, Padezh.Rod))
                                strBuilder.Append(" от ")
                                strBuilder.Append(Util.GetDate(.assigned_manager_date, Util.DateFormat.FULL_DIGIT)).Append(" ")
                                strBuilder.Append("по делу № ").Append(.verdict_id).Append(" ")

                            End If
                        End If

                    End With

                    ParamValue = strBuilder.ToString

                End If
            Case "DEBTOR_CONTACT_DETAILS"
                Dim strBuilder As New StringBuilder()
                ' DeptorCache row 0 is read without a count check. Each part is written only when
                ' its field is neither null nor empty.
                Dim deptor As DeptorDS.DeptorRow = DeptorCache.Deptor(0)

                Dim celphone As Boolean = (Not deptor.IscelphoneNull AndAlso Not String.IsNullOrEmpty(deptor.celphone))
                Dim fax As Boolean = (Not deptor.IsfaxNull AndAlso Not String.IsNullOrEmpty(deptor.fax))
                Dim email As Boolean = (Not deptor.IsemailNull AndAlso Not String.IsNullOrEmpty(deptor.email))
                If celphone Then
                    ' Example: a phone alone gives "Тел. X". All three fields give "Тел. X, факс
                    ' Y, e-mail: Z".
                    strBuilder.AppendFormat("Тел. {0}", deptor.celphone)
                End If
                If fax Then
                    ' A separator is added only when an earlier part was written, e.g. fax and
                    ' e-mail alone give "факс X, e-mail: Y".
                    If celphone Then strBuilder.Append(", ")
                    strBuilder.AppendFormat("факс {0}", deptor.fax)
                End If
                If email Then
                    If celphone OrElse fax Then strBuilder.Append(", ")
                    strBuilder.AppendFormat("e-mail: {0}", deptor.email)
                End If

                ParamValue = strBuilder.ToString
            Case "MANAGER_CONTACT_DETAILS"
                Dim strBuilder As New StringBuilder()
                ' Same logic as the debtor version, field for field, reading ManagerCache row 0
                ' without a count check.
                Dim manager As ManagerDS.ManagerRow = ManagerCache.Manager(0)

                Dim celphone As Boolean = (Not manager.IscelphoneNull AndAlso Not String.IsNullOrEmpty(manager.celphone))
                Dim fax As Boolean = (Not manager.IsfaxNull AndAlso Not String.IsNullOrEmpty(manager.fax))
                Dim email As Boolean = (Not manager.IsemailNull AndAlso Not String.IsNullOrEmpty(manager.email))
                If celphone Then
                    strBuilder.AppendFormat("Тел. {0}", manager.celphone)
                End If
                If fax Then
                    If celphone Then strBuilder.Append(", ")
                    strBuilder.AppendFormat("факс {0}", manager.fax)
                End If
                If email Then
                    If celphone OrElse fax Then strBuilder.Append(", ")
                    strBuilder.AppendFormat("e-mail: {0}", manager.email)
                End If

                ParamValue = strBuilder.ToString
            Case "SHORT_SRO_NAME"
                ' ManagerCache row 0 is read without a count check.
                Dim man = ManagerCache.Manager(0)
                ' When the short SRO name is empty, the genitive form of memberof is used instead.
                If Not man.IsshortsroNull AndAlso Not String.IsNullOrEmpty(man.shortsro) Then
                    ParamValue = man.shortsro
                Else
                    ParamValue = StringUtils.GetTextToPadezh(man.memberof, Padezh.Rod)
                End If
            Case "PROCEDURE_FEDRESURS"
                ' GetProcedureMessageForEfir receives row 0 without a count check.
                ParamValue = ManagerProcedureBO.GetProcedureMessageForEfir(ManagerProcedureCache.ManagerProcedure(0))
            Case "DECLARATION_DATE"
                Dim manProc = ManagerProcedureCache.ManagerProcedure(0)
                If Not manProc.Isdeclaration_dateNull Then
                    ' The date is three years before declaration_date. AddYears maps 29 February
                    ' to 28 February when the target year has no leap day.
                    ParamValue = Util.GetDate(manProc.declaration_date.AddYears(-3), Util.DateFormat.FULL_DIGIT)
                End If
            Case "OTHER_INFORMATION"
                ' Trim runs before the line breaks are converted, so leading and trailing line
                ' breaks are dropped rather than turned into <br/>.
                Dim manProc = ManagerProcedureCache.ManagerProcedure(0)
                If Not manProc.IsdescriptionNull Then
                    ' Only CRLF pairs become <br/>. A lone LF or CR is left as is.
                    ParamValue = manProc.description.Trim().Replace(ChrW(13) & ChrW(10), "<br/>")
                End If
            Case "FOUNDATIONS_SHORT"
                ' GetFoundationsShort returns an empty string without a procedure row. When
                ' another act appointed the manager, it joins the opening and appointing acts with
                ' ", ".
                ParamValue = GetFoundationsShort
            Case "OUTCOME.OWN_FUNDS"
                Dim strBuilder As New StringBuilder
                Dim AccountOutcomeDS As InternalDS = AccountTransactionBO.GetOutcomeOwnFunds(ManProcID)
                Dim queue As Integer = 1
                For Each acc As InternalDS.AccountingOutcomeRow In AccountOutcomeDS.AccountingOutcome.OrderBy(Function(d) d.transaction_date).ToArray
                    ' Each line reads "<n>. <category> в размере <amount> рублей." and ends with
                    ' CRLF. Rows come in transaction_date order from GetOutcomeOwnFunds.
                    strBuilder.Append(queue & ". ")
                    If Not acc.IscategoryNull Then
                        strBuilder.Append(acc.category)
                    End If
                    ' Amounts are always shown in rubles with two decimals, whatever the
                    ' thousand-units setting, and as absolute values.
                    strBuilder.Append(" в размере " & String.Format("{0:0.00}", System.Convert.ToDouble(Math.Abs(acc.amount))) & " рублей.")
                    strBuilder.Append(ChrW(13) & ChrW(10))
                    queue += 1
                Next
                ParamValue = strBuilder.ToString
            Case "OUTCOME.OWN_FUNDS_AND_FEE_SUM"
                ' A fixed 25000.0 is added to the own-funds sum, e.g. 1234.5 gives "26234.50".
                ParamValue = String.Format("{0:0.00}", GetOwnFundsSum + 25000.0)
            Case "OUTCOME.OWN_FUNDS_SUM"
                ' The same own-funds sum as above without the fixed addition, formatted with two
                ' decimals.
                ParamValue = String.Format("{0:0.00}", GetOwnFundsSum)

            Case "MESSAGE_IN_KOMMERSANT_ABOUT_AUCTION"
                Dim recepientLots As String = String.Empty
                ' The procedure is reloaded by manager, procedure and debtor ids, and row 0 is
                ' taken without a count check. The manager row is read the same way.
                Dim manProc = ManagerProcedureBO.GetById(ManagerID, ProcedureID, DeptorID).ManagerProcedure(0)
                Dim auctionAdapter = New AuctionAdapter(manProc.manproc_id)
                Dim managerAdapter As ManagerDS.ManagerRow = ManagerBO.GetById(ManagerID).Manager(0)
                Dim activeLot As Object = Nothing
                ' JavaScriptSerializer turns a JSON array into an Object array that the loop
                ' enumerates, and each lot into a Dictionary whose "isActive" value is read
                ' through late binding.
                Dim dso As Object = New JavaScriptSerializer().DeserializeObject(auctionAdapter.Json)
                If dso IsNot Nothing Then
                    For Each lot In DirectCast(dso, IEnumerable)
                        ' The loop does not stop at the first match, so the last active lot wins.
                        ' activeLot stays Nothing when no lot is active.
                        If lot("isActive") Then
                            activeLot = lot
                        End If
                    Next
                End If
                ' GetLotInfo receives the active lot, which may be Nothing, together with the
                ' manager's address. recepientLots starts empty and is replaced by the result.
                recepientLots = GetLotInfo(activeLot, recepientLots, StringUtils.Address(managerAdapter.a_index, managerAdapter.a_region, managerAdapter.a_city, managerAdapter.a_address))
                ParamValue = ManagerProcedureBO.GetTradeMessageForEfir(manProc, recepientLots, True)
            Case "MANAGERADDRESS_WITH_TEXT"
                ' This is the only GetManagerAddress call in this method that passes True.
                ' MANAGERADDRESS, REGISTRYHOLDER.ADDRESS and MESSAGE-KP call it with no argument.
                ParamValue = GetManagerAddress(True)

            ' Unknown names are handed off whole; the Ex method has to add its own row, because
            ' nothing is added here after the Exit Sub.
            Case Else
                PreparePreconstructedParameterEx(ADocumentID, PreparedParameters, row)
                Exit Sub
        End Select
        ' This is the single place where the flag True is used and the step event raised. Branches
        ' that Exit Sub above skip both.
        PreparedParameters.AddPropsRow(ADocumentID, row.datasource, row.dataname, row.name, row.type, ParamValue, _
                      row.param_id, True, row.visible)
        RaiseStepEvent()
    End Sub

#End Region
#End Region


End Class
