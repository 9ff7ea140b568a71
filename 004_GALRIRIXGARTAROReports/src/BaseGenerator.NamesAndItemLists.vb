' Builds the text pieces that report templates insert: names, declined names, addresses and phones
' for the debtor's manager, the manager and the court contact, plus HTML table rows for property
' totals and sold items. Every person helper reads only the first row of its shared cache. Contact
' fields come from ContactBO through GetContactParam, which the IFNS, judge and address helpers
' call with different keys. GetItemListTable and GetItemListTableForRI walk AssetsTotals groups
' into nested rows through AppendRow and the two row formatters. TitleTableItemListForRI writes
' the header that matches the RI rows. When the relevant Settings.Instance flag is set, money
' values are divided by 1000 and printed with three decimals.
Imports Microsoft.Office.Interop
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports System.Text
Imports GALRIRIX.Commons
Imports GALRIRIX.GARTARO.Data.BO.Utils

Partial Public MustInherit Class BaseGenerator

#Region "Fields"


#End Region

#Region "Methods"

#Region "Helpers"


    ''' <summary>
    ''' Uses only the first Deptor row and returns an empty string when the cache is empty. A blank
    ''' first or last name is replaced by an underscore line, so the text keeps a gap to fill in.
    ''' When manager_type is 2, the result is "Руководитель" plus the first name only. Otherwise it
    ''' is the full name from StringUtils.FullName, prefixed by "Руководитель", the debtor name and
    ''' a space unless okNameOnly is set.
    ''' </summary>
    Protected Function GetDeptorManagerName(Optional ByVal okNameOnly As Boolean = False) As String
        If DeptorCache.Deptor.Count > 0 = False Then
            Return String.Empty
        End If
        Dim name As String = String.Empty

        Dim frName As String, flName As String

        With DeptorCache.Deptor(0)
            If (.manager_firstname = Nothing Or .manager_firstname = String.Empty) Then
                frName = "________________"
            Else
                frName = .manager_firstname
            End If
            If (.manager_lastname = Nothing Or .manager_lastname = String.Empty) Then
                flName = "________________"
            Else
                flName = .manager_lastname
            End If
            If Not .Ismanager_typeNull AndAlso .manager_type = 2 Then
                name = "Руководитель " + frName
            Else
                If Not okNameOnly Then
                    name += "Руководитель " + _
                        GetDeptorName() + _
                        " "
                End If
                name += GALRIRIX.GARTARO.Common.StringUtils.FullName(frName, .manager_middlename, flName)
            End If

        End With

        Return name
    End Function

    ''' <summary>
    ''' Loads the contact by id on every call and returns one field chosen by the ParamType key. A
    ''' missing contact or an unknown key gives an empty string. Some keys read fields that hold
    ''' other data: BIK returns firstname and KS returns middlename.
    ''' </summary>
    Protected Function GetContactParam(ByVal contactID As Guid, ByVal ParamType As String, Optional ByVal addressWithOutIndex As Boolean = False) As String
        Dim ds As ContactDS = ContactBO.GetById(contactID, Nothing)
        If ds.Contact.Count > 0 = False Then
            Return String.Empty
        End If

        Dim result As String = String.Empty
        With ds.Contact(0)
            Select Case ParamType
                Case "SHORTNAME"
                    result = .lastname
                Case "NAME"
                    result = .lastname
                    ' First and middle names are appended only for contacts of type
                    ' ЮридическоеЛицо. Any other type returns lastname alone, the same as
                    ' SHORTNAME.
                    If .type_id = DBCommon.GetGuid(DBCommon.ContactType.ЮридическоеЛицо) Then
                        result += " " + .firstname
                        If Not .IsmiddlenameNull Then
                            result += " " + .middlename
                        End If
                    End If
                Case "FULLADDRESS"
                    ' IIf evaluates both Address calls before it picks one. With
                    ' addressWithOutIndex, the post index is passed as empty and left out.
                    result = IIf(addressWithOutIndex, _
                                 StringUtils.Address(String.Empty, .region1, .city, .a_address, StringUtils.AddressForm.full), _
                                 StringUtils.Address(.post_index, .region1, .city, .a_address, StringUtils.AddressForm.full))
                Case "BIK"
                    result = .firstname
                Case "KS"
                    result = .middlename
                Case "INDEX"
                    result = .post_index
                Case "REGION"
                    result = .region1
                Case "CITY"
                    result = .city
                Case "ADDRESS"
                    result = .a_address
                Case "PHONE"
                    result = .phone
                Case "CELPHONE"
                    result = .celphone
                Case "FAX"
                    result = .fax
                Case "INN"
                    result = .inn
                Case "KPP"
                    result = .kpp
                Case "OGRN"
                    result = .ogrn
                Case "REGIONJUDGES"
                    ' Removes the phrase and trims, so "Арбитражный суд Московской области" gives
                    ' "Московской области". If the name lacks the phrase, the result stays empty.
                    If (Not .lastname.IndexOf("Арбитражный суд") = -1) Then
                        result = .lastname.Replace("Арбитражный суд", "").Trim()
                    End If

                Case Else

            End Select
        End With

        Return result
    End Function

    ''' <summary>
    ''' Returns the masculine participle when sex is True and the feminine one when it is False.
    ''' Each ends with a space so it can be joined directly to the next word. Returns empty when
    ''' there is no manager row.
    ''' </summary>
    Protected Function GetManagerUtverjdenWord() As String
        If ManagerCache.Manager.Count > 0 = False Then
            Return String.Empty
        End If
        Dim result As String = "утвержден "
        With ManagerCache.Manager(0)
            If Not .sex Then
                result = "утверждена "
            End If
        End With
        Return result
    End Function

    ''' <summary>
    ''' The full form is last, first, then the middle name when it is not null. The short form gives
    ''' uppercased initials of the trimmed first and middle names, then the last name: a first name
    ''' starting with 'a' and a middle name starting with 'b' give "A.B. " plus the last name.
    ''' Chars(0) needs at least one character, so the short form requires a non-empty first name.
    ''' </summary>
    Protected Function GetManagerName(Optional ByVal okShort As Boolean = False) As String
        If ManagerCache.Manager.Count > 0 = False Then
            Return String.Empty
        End If
        Dim name As String = String.Empty
        With ManagerCache.Manager(0)
            If okShort Then
                name = .firstname.Trim.ToUpper.Chars(0) + "."
                If Not .IsmiddlenameNull Then
                    name += .middlename.Trim.ToUpper.Chars(0) + "."
                End If
                name += " " + .lastname
            Else
                name += .lastname + " " + _
                        .firstname
                If Not .IsmiddlenameNull Then
                    name += " " + .middlename
                End If
            End If
        End With
        Return name
    End Function

    ''' <summary>
    ''' Declines the full manager name into the genitive case with the Morpher library when
    ''' AUseMorpher is on. If the setting is off or the analysis returns Nothing, the nominative
    ''' name is returned unchanged. The two methods below differ only in the case they take: dative
    ''' and instrumental.
    ''' </summary>
    Protected Function GetManagerNameRP() As String
        Dim name As String = GetManagerName()
        If Settings.Instance.AUseMorpher = True Then
            Dim cls As New Slepov.Russian.Morpher.Склонятель
            Dim obj As Slepov.Russian.Morpher.IСклоняемое = cls.Проанализировать(name)
            If (obj IsNot Nothing) Then
                name = obj.Родительный
            End If
        End If
        Return name
    End Function

    Protected Function GetManagerNameDP() As String
        Dim name As String = GetManagerName()
        If Settings.Instance.AUseMorpher = True Then
            Dim cls As New Slepov.Russian.Morpher.Склонятель
            Dim obj As Slepov.Russian.Morpher.IСклоняемое = cls.Проанализировать(name)
            If (obj IsNot Nothing) Then
                name = obj.Дательный
            End If
        End If
        Return name
    End Function

    Protected Function GetManagerNameTP() As String
        Dim name As String = GetManagerName()
        If Settings.Instance.AUseMorpher = True Then
            Dim cls As New Slepov.Russian.Morpher.Склонятель
            Dim obj As Slepov.Russian.Morpher.IСклоняемое = cls.Проанализировать(name)
            If (obj IsNot Nothing) Then
                name = obj.Творительный
            End If
        End If
        Return name
    End Function

    ''' <summary>
    ''' default_post_address picks the address. 0 uses the a_ fields and 1 uses the h_ fields, both
    ''' joined by StringUtils.Address; 2 returns the c_address text as stored. withText adds the
    ''' matching label in front. Any other value, or no manager row, gives an empty string.
    ''' </summary>
    Protected Function GetManagerAddress(Optional ByVal withText As Boolean = False) As String
        If ManagerCache.Manager.Count > 0 = False Then
            Return String.Empty
        End If
        Dim texAddress As String = String.Empty
        With ManagerCache.Manager(0)
            Select Case .default_post_address
                Case 0
                    texAddress = IIf(withText, "Юридический адрес: ", String.Empty) + _
                    StringUtils.Address(.a_index, .a_region, .a_city, .a_address, StringUtils.AddressForm.full)
                Case 1
                    texAddress = IIf(withText, "Домашний адрес: ", String.Empty) + _
                        StringUtils.Address(.h_index, .h_region, .h_city, .h_address, StringUtils.AddressForm.full)
                Case 2
                    texAddress = IIf(withText, "Адрес для корреспонденции: ", String.Empty) + _
                        .c_address
            End Select
        End With

        Return texAddress
    End Function

    ''' <summary>
    ''' Unlike the other manager helpers, this returns a dash instead of an empty string, both when
    ''' there is no manager row and when the phone is null.
    ''' </summary>
    Protected Function GetManagerPhone() As String
        If ManagerCache.Manager.Count > 0 = False Then
            Return "—"
        End If
        Dim phone As String = String.Empty
        With ManagerCache.Manager(0)
            If Not .IsphoneNull Then
                phone = .phone
            Else
                phone = "—"
            End If
        End With

        Return phone

    End Function

    ''' <summary>
    ''' Resolves the debtor's ifns_id with the NAME key, so an ЮридическоеЛицо contact also gets its
    ''' first and middle names. Returns empty when there is no debtor row or the id is null.
    ''' </summary>
    Protected Function GetIFNSName() As String
        If DeptorCache.Deptor.Count > 0 AndAlso _
            Not DeptorCache.Deptor.Item(0).Isifns_idNull Then
            Return GetContactParam(DeptorCache.Deptor.Item(0).ifns_id, "NAME")
        End If
        Return String.Empty
    End Function

    ''' <summary>
    ''' The judge is the contact linked to the first ManagerProcedure row, and only its lastname is
    ''' returned. The three methods below pass this text to StringUtils.GetTextToPadezh for the
    ''' genitive, instrumental and prepositional cases.
    ''' </summary>
    Protected Function GetJudgeName() As String
        If ManagerProcedureCache.ManagerProcedure.Count > 0 Then
            With ManagerProcedureCache.ManagerProcedure(0)
                If Not .Iscontact_idNull() Then
                    Return GetContactParam(.contact_id, "SHORTNAME")
                End If
            End With
        End If
        Return String.Empty
    End Function

    Protected Function GetJudgeNameRodPadezh() As String
        Return StringUtils.GetTextToPadezh(GetJudgeName, Common.Padezh.Родительный)
    End Function

    Protected Function GetJudgeNameTvorPadezh() As String
        Return StringUtils.GetTextToPadezh(GetJudgeName, Common.Padezh.Творительный)
    End Function

    Protected Function GetJudgeNamePredlPadezh() As String
        Return StringUtils.GetTextToPadezh(GetJudgeName, Common.Padezh.Предложный)
    End Function

    ''' <summary>
    ''' Uses the same contact as GetJudgeName. The post index is dropped only when documentId equals
    ''' the Guid that Util.ConvertLongToGuid makes from 10005.
    ''' </summary>
    Protected Function GetJudgeAddress(ByVal documentId As Guid) As String

        If ManagerProcedureCache.ManagerProcedure.Count > 0 Then
            With ManagerProcedureCache.ManagerProcedure(0)
                If Not .Iscontact_idNull() Then
                    Return GetContactParam(.contact_id, "FULLADDRESS", (documentId = Util.ConvertLongToGuid(10005)))
                End If
            End With
        End If
        Return String.Empty
    End Function

    Protected Function GetJudgeRegion() As String
        If ManagerProcedureCache.ManagerProcedure.Count > 0 Then
            With ManagerProcedureCache.ManagerProcedure(0)
                If Not .Iscontact_idNull() Then
                    Return GetContactParam(.contact_id, "REGIONJUDGES")
                End If
            End With
        End If
        Return String.Empty
    End Function

#End Region

#Region "GetCreditorName"

    ''' <summary>
    ''' Shared, so it loads the contact by id rather than using instance caches. It joins last,
    ''' first and middle names with single spaces and skips empty parts. With name_only the plain
    ''' name is returned. Otherwise the name is wrapped in &lt;b&gt; and followed by the full
    ''' address. With with_addr_lbl the address goes on a new line inside "(адрес: ...)"; without
    ''' it, the address follows a comma and a line break.
    ''' </summary>
    Public Shared Function GetCreditorName(ByVal contact_id As Guid, Optional with_addr_lbl As Boolean = True, Optional ByVal name_only As Boolean = False) As String

        Dim strBuilder As New StringBuilder
        Dim ds As ContactDS = ContactBO.GetById(contact_id, Nothing)
        If ds.Contact.Count = 0 Then
            Return String.Empty
        End If
        Dim cred As ContactDS.ContactRow = ds.Contact(0)
        With ds.Contact

            Dim fnName, flname, fmname, fname As String
            flname = DBCommon.StringDBValue(cred, "lastname", DBCommon.DBTypeEnum.VarChar)
            fnName = DBCommon.StringDBValue(cred, "firstname", DBCommon.DBTypeEnum.VarChar)
            fmname = DBCommon.StringDBValue(cred, "middlename", DBCommon.DBTypeEnum.VarChar)

            fname = flname
            If Not String.IsNullOrEmpty(fnName) Then
                fname = String.Format("{0} {1}", fname, fnName)
            End If
            If Not String.IsNullOrEmpty(fmname) Then
                fname = String.Format("{0} {1}", fname, fmname)
            End If

            If name_only Then
                Return fname
            Else
                strBuilder.Append("<b>").Append(fname).Append("</b>")
                If with_addr_lbl Then
                    strBuilder.Append("<br/>(адрес: ")
                Else
                    strBuilder.Append(",<br/>")
                End If
                strBuilder.Append(StringUtils.Address(cred.post_index, cred.region1, cred.city, cred.a_address, StringUtils.AddressForm.full))
                If with_addr_lbl Then
                    strBuilder.Append(")")
                End If
            End If
        End With
        Return strBuilder.ToString
    End Function

#End Region

#Region "GetItemListTable"

    ''' <summary>
    ''' используется для корректировки суммы выводимой в ЕФРСБ
    ''' </summary>
    Private Function GetDepositSum(ByVal exp As String, ByVal filter As String) As Double
        ' DataTable.Compute applies the aggregate exp to rows with a non-zero item_deposit that
        ' also match filter. When no row matches, it yields DBNull, which becomes 0 instead of
        ' failing the cast.
        Dim vl As Object = Me.ItemListCache.ItemList.Compute(exp, "item_deposit <> 0 AND " + filter)
        If vl IsNot Convert.DBNull Then
            Return CType(vl, System.Double)
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Writes one row: a left-aligned name cell followed by the preformatted data cells. The loop
    ''' runs from 0 to offset inclusive, so offset 0 gives one leading non-breaking space, 8 gives
    ''' nine and 12 gives thirteen.
    ''' </summary>
    Private Shared Sub AppendRow(ByVal html As StringBuilder, ByVal name As String, ByVal data As String, Optional ByVal isHeader As Boolean = False, Optional ByVal offset As Integer = 0)
        Dim s As String = ""
        For i As Integer = 0 To offset
            s &= "&nbsp;"
        Next
        s &= name
        If isHeader Then
            s = "<b>" & s & "</b>"
        End If
        html.Append("<tr align=""center"">")
        html.Append("<td align=""left"">" + s + "</td>")
        html.Append(data)
        html.Append("</tr>")
    End Sub

    ''' <summary>
    ''' Returns only &lt;tr&gt; rows, with no table tags. The ExtrafloatingAssets and FloatingAssets
    ''' totals, in that order, become children of a root whose bold row comes last as the grand
    ''' total. The tree is printed four levels deep. The first level is bold, the third and fourth
    ''' are indented through offsets 8 and 12, and anything deeper is not printed.
    ''' </summary>
    Protected Friend Function GetItemListTable(ByVal bydate As Date) As String
        Dim grps As IList = AssetsTotals.CalculateGroupKm(ManProcID, ItemListCache)
        Dim extraFloating As AssetsTotals = AssetsTotals.ExtrafloatingAssets(grps)
        Dim floating As AssetsTotals = AssetsTotals.FloatingAssets(grps)

        Dim itog As New AssetsTotals(Guid.Empty, "Всего имущества", DBCommon.AssetsType.Имущество, DBCommon.AssetsTag.Все)
        itog.AddSubGroup(extraFloating)
        itog.AddSubGroup(floating)

        Dim strBuilder As New StringBuilder

        Dim list1, list2, list3, list4 As AssetsTotals

        For Each list1 In itog.SubGroup
            AppendRow(strBuilder, list1.grpName, ToHTMLTableRow(list1), True)
            For Each list2 In list1.SubGroup
                ' The suffix is written into the group object's own grpName, and only groups that
                ' have children get it.
                If list2.SubGroup.Count > 0 Then
                    list2.grpName += ",<br/>в том числе:"
                End If
                AppendRow(strBuilder, list2.grpName, ToHTMLTableRow(list2))
                For Each list3 In list2.SubGroup
                    AppendRow(strBuilder, list3.grpName, ToHTMLTableRow(list3), False, 8)
                    For Each list4 In list3.SubGroup
                        AppendRow(strBuilder, list4.grpName, ToHTMLTableRow(list4), False, 12)
                    Next
                Next
            Next

        Next

        AppendRow(strBuilder, itog.grpName, ToHTMLTableRow(itog), True)

        Return strBuilder.ToString
    End Function

#Region "GetItemListTableForRI"

    ''' <summary>
    ''' Uses the same traversal and indentation as GetItemListTable, but the value cells come from
    ''' ToHTMLTableRowForRI.
    ''' </summary>
    Protected Friend Function GetItemListTableForRI(ByVal bydate As Date) As String
        Dim grps As IList = AssetsTotals.CalculateGroupKm(ManProcID, ItemListCache)
        Dim extraFloating As AssetsTotals = AssetsTotals.ExtrafloatingAssets(grps)
        Dim floating As AssetsTotals = AssetsTotals.FloatingAssets(grps)

        Dim itog As New AssetsTotals(Guid.Empty, "Всего имущества", DBCommon.AssetsType.Имущество, DBCommon.AssetsTag.Все)
        itog.AddSubGroup(extraFloating)
        itog.AddSubGroup(floating)

        Dim strBuilder As New StringBuilder

        Dim list1, list2, list3, list4 As AssetsTotals

        For Each list1 In itog.SubGroup
            AppendRow(strBuilder, list1.grpName, ToHTMLTableRowForRI(list1), True)
            For Each list2 In list1.SubGroup
                If list2.SubGroup.Count > 0 Then
                    list2.grpName += ",<br/>в том числе:"
                End If
                AppendRow(strBuilder, list2.grpName, ToHTMLTableRowForRI(list2))
                For Each list3 In list2.SubGroup
                    AppendRow(strBuilder, list3.grpName, ToHTMLTableRowForRI(list3), False, 8)
                    For Each list4 In list3.SubGroup
                        AppendRow(strBuilder, list4.grpName, ToHTMLTableRowForRI(list4), False, 12)
                    Next
                Next
            Next

        Next

        AppendRow(strBuilder, itog.grpName, ToHTMLTableRowForRI(itog), True)

        Return strBuilder.ToString
    End Function

#End Region

    ''' <summary>
    ''' Appends the table tag and two header rows to the given builder and returns that same
    ''' builder, leaving the table open for rows to follow. The five columns match the name cell and
    ''' the four cells of ToHTMLTableRowForRI. The unit label follows AIsUnitThousandPhysical, the
    ''' same flag that method uses to scale values.
    ''' </summary>
    Public Function TitleTableItemListForRI(ByVal strBuilder As StringBuilder) As StringBuilder

        strBuilder.Append("<table  border=""1"" width=""100%"" cellpadding=""0"" cellspacing=""0"">")
        strBuilder.Append("<tr align=""center""><td rowspan=""2"">Имущество</td><td colspan=""2"">Включается в конкурсную массу</td>")
        strBuilder.Append("<td colspan=""2"">Исключается из конкурсной массы</td></tr>")

        If Settings.Instance.AIsUnitThousandPhysical Then
            strBuilder.Append("<tr align=""center""><td width=""15%"">количество (шт.)</td><td width=""15%"">рыночная стоимость (тыс. руб.)</td>")
            strBuilder.Append("<td width=""15%"">Количество (шт.)</td><td width=""15%"">рыночная стоимость (тыс.руб.)</td></tr>")
        Else
            strBuilder.Append("<tr align=""center""><td width=""15%"">количество (шт.)</td><td width=""15%"">рыночная стоимость (руб.)</td>")
            strBuilder.Append("<td width=""15%"">Количество (шт.)</td><td width=""15%"">рыночная стоимость (руб.)</td></tr>")
        End If

        Return strBuilder
    End Function


    ''' <summary>
    ''' Emits four cells: included balanced, included value, excluded balanced and excluded value.
    ''' The value cells use market place totals when TakeSoldPrice is set and estimated totals
    ''' otherwise. With AIsUnitThousand, 2500 prints as 2.500 using the current culture's separator;
    ''' without it, 2500 prints as 2500.00.
    ''' </summary>
    Public Function ToHTMLTableRow(ByVal Assets As AssetsTotals) As String
        Dim tmpl As String = "<td align=""right"">{0}</td>"
        Dim unit_ As Integer = 1

        Dim format As String = "{0:0.00}"
        Dim result As New StringBuilder

        If Settings.Instance.AIsUnitThousand Then
            unit_ = 1000
            format = "{0:0.000}"
        End If

        result.AppendFormat(tmpl, String.Format(format, Assets.ItogBalancedInc / unit_))
        If Settings.Instance.TakeSoldPrice Then
            result.AppendFormat(tmpl, String.Format(format, Assets.ItogoMarketPlaceInc / unit_))
            result.AppendFormat(tmpl, String.Format(format, Assets.ItogBalancedExc / unit_))
            result.AppendFormat(tmpl, String.Format(format, Assets.ItogoMarketPlaceExc / unit_))
        Else
            result.AppendFormat(tmpl, String.Format(format, Assets.ItogEstimatedInc / unit_))
            result.AppendFormat(tmpl, String.Format(format, Assets.ItogBalancedExc / unit_))
            result.AppendFormat(tmpl, String.Format(format, Assets.ItogEstimatedExc / unit_))
        End If

        Return result.ToString
    End Function

    ''' <summary>
    ''' Emits count and value cells for included property, then for excluded property. Values are
    ''' market place totals under TakeSoldPrice and estimated totals otherwise. Unlike
    ''' ToHTMLTableRow, the thousands switch here is AIsUnitThousandPhysical and no balanced total
    ''' appears.
    ''' </summary>
    Public Function ToHTMLTableRowForRI(ByVal Assets As AssetsTotals) As String

        ' Argument {1} appears twice, so every cell ends with two non-breaking spaces after
        ' its value; passing "&nbsp;" as {0} as well gives three.
        Dim tmpl As String = "<td align=""right"">{0}{1}{1}</td>"

        Dim unit_ As Integer = 1
        Dim format As String = "{0:0.00}"
        Dim result As New StringBuilder

        ' The count is printed only when it is positive; a zero count leaves the cell
        ' blank.
        If Assets.ItogCountInc <= 0 Then
            result.AppendFormat(tmpl, "&nbsp;", "&nbsp;")
        Else
            result.AppendFormat(tmpl, Assets.ItogCountInc, "&nbsp;")
        End If

        ' The unit is chosen after the first count cell, and counts are never divided, so only
        ' money cells change scale.
        If Settings.Instance.AIsUnitThousandPhysical Then
            unit_ = 1000
            format = "{0:0.000}"
        End If

        If Settings.Instance.TakeSoldPrice Then
            result.AppendFormat(tmpl, String.Format(format, Assets.ItogoMarketPlaceInc / unit_), "&nbsp;")

            If Assets.ItogCountExc <= 0 Then
                result.AppendFormat(tmpl, "&nbsp;", "&nbsp;")
            Else
                result.AppendFormat(tmpl, Assets.ItogCountExc, "&nbsp;")
            End If

            result.AppendFormat(tmpl, String.Format(format, Assets.ItogoMarketPlaceExc / unit_), "&nbsp;")
        Else
            result.AppendFormat(tmpl, String.Format(format, Assets.ItogEstimatedInc / unit_), "&nbsp;")

            If Assets.ItogCountExc <= 0 Then
                result.AppendFormat(tmpl, "&nbsp;", "&nbsp;")
            Else
                result.AppendFormat(tmpl, Assets.ItogCountExc, "&nbsp;")
            End If

            result.AppendFormat(tmpl, String.Format(format, Assets.ItogEstimatedExc / unit_), "&nbsp;")

        End If

        Return result.ToString
    End Function

#End Region

#Region "GetItemListSold"

    ''' <summary>
    ''' Lists items, then DeptorsDebt rows, that are marked sold on or before bydate, comparing
    ''' dates without time. Each entry gets a four-column row under a bold group header, and an
    ''' Итого row closes the list. For example, with unit 1000, sales of 1500 and 2250 print 1.500
    ''' and 2.250 and a total of 3.750.
    ''' </summary>
    Protected Friend Function GetItemListSold(ByVal bydate As Date) As String
        Dim strBuilder As StringBuilder
        Dim soldList As String
        Dim itm As ItemListDS.ItemListRow
        Dim debtor As DeptorsDebtDS.DeptorsDebtRow

        Dim sumSold As Double = 0
        Dim TmpGrp As String = String.Empty
        Dim unit As Integer
        Dim format As String
        unit = 1
        format = "{0:0.00}"
        ' AndAlso binds tighter than OrElse. Procedures for which ProcedureForPhysical is True
        ' follow AIsUnitThousandPhysical, and all others follow AIsUnitThousand.
        If DBCommon.ProcedureForPhysical(ProcedureID) AndAlso _
            Settings.Instance.AIsUnitThousandPhysical OrElse _
            Not DBCommon.ProcedureForPhysical(ProcedureID) AndAlso _
            Settings.Instance.AIsUnitThousand Then
            unit = 1000
            format = "{0:0.000}"
        End If

        strBuilder = New StringBuilder

        For Each itm In ItemListCache.ItemList
            If Not itm.Isdate_soldNull AndAlso _
                itm.date_sold.Date <= bydate.Date AndAlso _
                    itm.item_sold Then
                ' A header is written whenever g_name differs from the previous sold item's. Each
                ' group gets a single header only if its items sit together in the cache; an
                ' interleaved order repeats headers.
                If TmpGrp <> itm.g_name Then
                    TmpGrp = itm.g_name
                    strBuilder.Append("<tr><td align=""center"" colspan=""4""><b>" & itm.g_name & "</b></td></tr>")
                End If
                strBuilder.Append("<tr align=""center""><td align=""left"">" + itm.name + "</td>")
                If itm.Isdate_soldNull Then
                    strBuilder.Append("<td>&#xA0;</td>")
                Else
                    strBuilder.Append("<td>" + itm.date_sold + "</td>")
                End If
                If itm.Issold_contract_numberNull Then
                    strBuilder.Append("<td>&#xA0;</td>")
                Else
                    strBuilder.Append("<td>" + itm.sold_contract_number + "</td>")
                End If
                strBuilder.Append("<td align=""right"">" + String.Format(format, itm.price_sold / unit) + "</td></tr>")

                sumSold = sumSold + itm.price_sold

            End If
        Next


        ' DeptorsDebt rows print DebitorName and add to the same running sum as the items.
        For Each debtor In DeptorsDebtCache.DeptorsDebt
            If Not debtor.Isdate_soldNull AndAlso _
                debtor.date_sold.Date <= bydate.Date AndAlso _
                    debtor.item_sold Then
                ' As with items, the receivables group header is written once before the sold
                ' debtor rows.
                If TmpGrp <> GALRIRIX.Common.DataMap.CodeAndDescriptionAttribute.GetDescription(DBCommon.SystemItemGroups.ДебиторскаяЗадолженность) Then
                    TmpGrp = GALRIRIX.Common.DataMap.CodeAndDescriptionAttribute.GetDescription(DBCommon.SystemItemGroups.ДебиторскаяЗадолженность)
                    strBuilder.Append("<tr><td align=""center"" colspan=""4""><b>" & TmpGrp & "</b></td></tr>")
                End If
                strBuilder.Append("<tr align=""center""><td align=""left"">" + debtor.DebitorName + "</td>")
                If debtor.Isdate_soldNull Then
                    strBuilder.Append("<td>&#xA0;</td>")
                Else
                    strBuilder.Append("<td>" + debtor.date_sold + "</td>")
                End If
                If debtor.Issold_contract_numberNull Then
                    strBuilder.Append("<td>&#xA0;</td>")
                Else
                    strBuilder.Append("<td>" + debtor.sold_contract_number + "</td>")
                End If
                strBuilder.Append("<td align=""right"">" + String.Format(format, debtor.price_sold / unit) + "</td></tr>")

                sumSold = sumSold + debtor.price_sold

            End If
        Next

        ' The placeholder row appears whenever the sum is zero, which includes sold rows whose
        ' prices add up to zero. Its zero hardcodes a comma separator and matches the decimals of
        ' the current unit.
        If sumSold = 0 Then
            If unit = 1 Then
                strBuilder.Append("<tr align=""center""><td>-</td><td>-</td><td>-</td>" + _
                                    "<td align=""right"">0,00</td></tr>")
            Else
                strBuilder.Append("<tr align=""center""><td>-</td><td>-</td><td>-</td>" + _
                                    "<td align=""right"">0,000</td></tr>")
            End If
        End If


        ' The total is formatted from the raw ruble sum, so it can differ in the last digit from a
        ' sum of the rounded row values.
        strBuilder.Append("<tr align=""center""><td align=""left"" colspan=""3""><b>Итого:</b></td>")
        strBuilder.Append("<td align=""right"">" + String.Format(format, sumSold / unit) + "</td></tr>")
        soldList = strBuilder.ToString

        Return soldList
    End Function

#End Region

#End Region

End Class
