' Builds HTML fragments (table rows, bullet lists and plain sentences) for report templates from
' cached item lists, debtor debts, creditor registries and queue data. Most functions fill their
' own StringBuilder and return its text, while GetLineForTableInReportRI appends to a builder the
' caller passes in. Amounts are scaled by a setting: either divided or multiplied by 1000 with
' three or two decimals, or printed as they are. The creditor functions take a cutoff date from
' the procedure's assembly date, and GetCreditorDemandsTable uses GetCreditorDemand for the amount
' it prints.
Imports System.Text
Imports System.Linq
Imports GALRIRIX.GARTARO.Reports.Common
Imports System.Data
Imports System.Math
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Data.DBCommon

Partial Public MustInherit Class BaseGenerator

#Region "RI"
    ''' <summary>
    ''' Appends one row of five cells to the caller's builder and returns that same builder, so
    ''' calls can be chained: a label cell, then two cells for the costs and two dash cells.
    ''' </summary>
    Protected Friend Function GetLineForTableInReportRI(ByVal stringReport As StringBuilder, ByVal report_string As String, ByVal cost_FU As String, ByVal cost_appraiser As String, ByVal object_in_not_km As Boolean, ByVal division As Integer, ByVal format As String) As StringBuilder
        stringReport.Append("<tr><td>")
        stringReport.Append(report_string)
        stringReport.Append("</td>")

        ' False puts the two costs in columns two and three, with dashes in four and five. True
        ' mirrors this, so the label and four cells are always written.
        If object_in_not_km = False Then
            If cost_FU.Equals("") = False Then
                ' A comma becomes a dot and the value is parsed with the invariant culture, so
                ' "1500.5" and "1500,5" both parse as 1500.5.
                ' With divider 1000, "1500.5" is shown as "1,501" under format "{0:0.000}".
                stringReport.Append("<td align=""right"">" & String.Format(format, Double.Parse(cost_FU.Replace(",", "."), Globalization.CultureInfo.InvariantCulture) / division))
            Else
                stringReport.Append("<td align=""center"">-")
            End If
            stringReport.Append("</td>")

            ' cost_appraiser also treats "-" as empty, while cost_FU shows a dash only for "".
            If cost_appraiser.Equals("") = False AndAlso cost_appraiser.Equals("-") = False Then
                stringReport.Append("<td align=""right"">" & String.Format(format, Double.Parse(cost_appraiser.Replace(",", "."), Globalization.CultureInfo.InvariantCulture) / division))
            Else
                stringReport.Append("<td align=""center"">-")
            End If
            stringReport.Append("</td><td align=""center"">-</td><td align=""center"">-</td></tr>")
        Else
            stringReport.Append("<td align=""center"">-</td><td align=""center"">-</td>")

            If cost_FU.Equals("") = False Then
                stringReport.Append("<td align=""right"">" & String.Format(format, Double.Parse(cost_FU.Replace(",", "."), Globalization.CultureInfo.InvariantCulture) / division))
            Else
                stringReport.Append("<td align=""center"">-")
            End If
            stringReport.Append("</td>")

            If cost_appraiser.Equals("-") = False AndAlso cost_appraiser.Equals("") = False Then
                stringReport.Append("<td align=""right"">" & String.Format(format, Double.Parse(cost_appraiser.Replace(",", "."), Globalization.CultureInfo.InvariantCulture) / division))
            Else
                stringReport.Append("<td align=""center"">-")
            End If
            stringReport.Append("</td></tr>")
        End If


        Return stringReport
    End Function
#End Region

#Region "Adv Reports wrappers"

    ''' <summary>
    ''' Lists written-off items, then written-off debtor debts, and ends with a total row. An entry
    ''' counts when its write-off flag is set and its write-off date lies between the procedure
    ''' start and bydate, both ends included. The time of day is dropped from the write-off date and
    ''' bydate, but not from procedure_start.
    ''' </summary>
    Protected Friend Function GetItemListWriteOff(ByVal bydate As Date) As String
        Dim report As New StringBuilder
        ' The first cached procedure row supplies the lower date bound, so the cache must hold at
        ' least one row.
        Dim manProc = ManagerProcedureCache.ManagerProcedure(0)
        Dim row As Integer = 1
        ' With the thousands setting on, amounts are divided by 1000 and shown with three
        ' decimals, so a price of 2500 prints as 2.500. Otherwise the same price prints as
        ' 2500.00.
        Dim divider = 1000
        Dim format = "{0:0.000}"
        If Not Settings.Instance.AIsUnitThousand Then
            divider = 1
            format = "{0:0.00}"
        End If

        ' sum adds up the already divided values, so the total row is in the same unit as the
        ' lines.
        Dim sum As Double = 0
        For Each item In ItemListCache.ItemList
            If Not item.Iswrite_off_dateNull AndAlso item.write_off_date.Date <= bydate.Date _
                AndAlso item.write_off_date.Date >= manProc.procedure_start _
                AndAlso item.is_write_off = True Then
                report.Append("<tr align=""center""><td>" & row & "</td>")
                report.Append("<td align=""left"">" & item.name & "</td>")
                Dim priceOne As Double = item.price_permanent / divider
                report.Append("<td align=""right"">" & String.Format(format, priceOne) & "</td></tr>")
                sum += priceOne
                row += 1
            End If
        Next

        ' row is not reset, so debts continue the item numbering: three items and then two debts
        ' are numbered 1 to 5.
        For Each debtRow In DeptorsDebtCache.DeptorsDebt
            If Not debtRow.IsWriteDateNull AndAlso debtRow.WriteDate.Date <= bydate.Date _
                AndAlso debtRow.WriteDate.Date >= manProc.procedure_start _
                AndAlso debtRow.IsWriteOff = True Then
                report.Append("<tr align=""center""><td>" & row & "</td>")
                report.Append("<td align=""left"">" & debtRow.DebitorName & "</td>")
                Dim priceOne As Double = debtRow.Summ / divider
                report.Append("<td align=""right"">" & String.Format(format, priceOne) & "</td></tr>")
                sum += priceOne
                row += 1
            End If
        Next

        ' The total row is written even when nothing matched, and then shows zero.
        report.Append("<tr align=""center""><td align=""left"" colspan=""2""><b>Итого:</b></td>")
        report.Append("<td align=""right""><b>" & String.Format(format, CDbl(sum)) & "</b></td></tr>")
        Return report.ToString
    End Function

    ''' <summary>
    ''' Builds deposit totals from the cached item list and writes them as a single row under the
    ''' totals' group name. The result depends only on ItemListCache.
    ''' </summary>
    Protected Friend Function GetItemPawnTable(ByVal bydate As Date) As String

        Dim report As New StringBuilder
        Dim totals As AssetsTotals = AssetsTotals.CreateDepositTotals(ItemListCache)
        AppendRow(report, totals.grpName, ToHTMLTableRow(totals), True, 0)
        Return report.ToString
    End Function

    ''' <summary>
    ''' Uses the same totals as GetItemPawnTable, but writes them with the RI row layout.
    ''' </summary>
    Protected Friend Function GetItemPawnTableForRI(ByVal bydate As Date) As String

        Dim report As New StringBuilder

        Dim totals As AssetsTotals = AssetsTotals.CreateDepositTotals(ItemListCache)
        AppendRow(report, totals.grpName, ToHTMLTableRowForRI(totals), True, 0)

        Return report.ToString
    End Function


    ''' <summary>
    ''' Replaces an empty value with len underscores, leaving a blank to fill in by hand. With len
    ''' 4, an empty value becomes "____". A non-empty value is returned unchanged, whatever its
    ''' length.
    ''' </summary>
    Private Function FillBlank(ByVal v As String, Optional ByVal len As Integer = 2) As String
        If v = String.Empty Then
            Return v.PadLeft(len, "_"c)
        Else
            Return v
        End If
    End Function

    ''' <summary>
    ''' Builds pay-sheet rows for the queue-2 creditors registered as of bydate. Each creditor's
    ''' remainder is the queue-2 claim total minus the amount paid, both counted up to bydate. Only
    ''' a creditor with a positive remainder gets a row.
    ''' </summary>
    Protected Function GetCreditorQueue2PaySheetTable(ByVal bydate As DateTime) As String
        Dim report As New StringBuilder
        Dim ds As New CreditorRegistryDS
        Data.BO.CreditorBO.GetListByQueue(ManProcID, 2, 0, bydate, ds, False)
        Dim num As Integer = 1
        For Each row As CreditorRegistryDS.CreditorRegistryRow In ds.CreditorRegistry
            ' Example: claims of 50000 and payments of 20000 give 30000.00. A fully paid creditor
            ' has a remainder of 0 and is left out.
            Dim claimSum As Double = Data.BO.CreditorClaimBO.GetTotalClaimSumByCreditor( _
                ManProcID, row.contact_id, 2, bydate, 0, 1) _
            - Data.BO.CreditorClaimHistoryBO.GetTotalPaidSumByCreditorID( _
                ManProcID, row.contact_id, 2, bydate, 0, 1)
            ' Missing passport parts become underscore blanks of 4, 8 and 16 characters.
            Dim passportRI As String = _
                "Серия " & FillBlank(StringDBValue(row, "_passport_series", DBTypeEnum.Assets), 4) & _
                ", номер " & FillBlank(StringDBValue(row, "_passport_number", DBTypeEnum.Assets), 8) & _
                ", выдан " & FillBlank(StringDBValue(row, "_passport_given", DBTypeEnum.Assets), 16)
            Dim addressStr As String = _
                StringUtils.Address( _
                    StringDBValue(row, "_post_index", DBTypeEnum.Assets), _
                    StringDBValue(row, "_region1", DBTypeEnum.Assets), _
                    StringDBValue(row, "_city", DBTypeEnum.Assets), _
                    StringDBValue(row, "_a_address", DBTypeEnum.Assets), _
                    StringUtils.AddressForm.MultiLine)
            ' num advances only for rows that are written, so the numbering has no gaps when
            ' creditors are skipped.
            If claimSum > 0 Then
                report.Append("<tr>" & vbNewLine)
                report.Append("  <td align=""center""><p class='MsoNormal'>" & num & "</p></td>" & vbNewLine)
                report.Append("  <td align=""left""><p class='MsoNormal'>" & passportRI & "</p></td>" & vbNewLine)
                report.Append("  <td align=""left""><p class='MsoNormal'>" & _
                    StringDBValue(row, "_name", DBTypeEnum.Assets) & "</p></td>" & vbNewLine)
                ' "#,##0.00" groups thousands and keeps two decimals, so 1234567.8 becomes
                ' 1,234,567.80, using the separators of the current culture.
                report.Append("  <td align=""right""><p class='MsoNormal'>" & _
                claimSum.ToString("#,##0.00") & "&#xA0;</p></td>" & vbNewLine)
                report.Append("  <td align=""center"">&#xA0;</td>" & vbNewLine)
                report.Append("  <td align=""left""><p class='MsoNormal'>" & addressStr & "</p></td>" & vbNewLine)
                report.Append("</tr>")
                num += 1
            End If
        Next
        ' When no creditor qualifies, one row of six blank cells keeps the table's shape, matching
        ' the six cells of a data row.
        If report.Length = 0 Then
            report.Append("<tr>" & vbNewLine)
            report.Append("  <td align=""center"">&#xA0;</td>" & vbNewLine)
            report.Append("  <td align=""center"">&#xA0;</td>" & vbNewLine)
            report.Append("  <td align=""center"">&#xA0;</td>" & vbNewLine)
            report.Append("  <td align=""center"">&#xA0;</td>" & vbNewLine)
            report.Append("  <td align=""center"">&#xA0;</td>" & vbNewLine)
            report.Append("  <td align=""center"">&#xA0;</td>" & vbNewLine)
            report.Append("</tr>")
        End If
        Return report.ToString
    End Function

    ''' <summary>
    ''' Lists each creditor's not-included claim total as one bullet item, in order of contact name.
    ''' The contact rows are merged, sorted in a DataView on name, and the id array is rebuilt from
    ''' the sorted rows. An id whose contact row does not end up in the merged set therefore drops
    ''' out of the list.
    ''' </summary>
    Protected Friend Function GetNotIncludedCreditorDemandsTable(ByVal creditor_ids() As Guid) As String
        Dim report As New StringBuilder
        report.Append("<ol type=""disc"">")

        Dim manProc = ManagerProcedureCache

        Dim ds As New ContactDS
        For Each creditor_id In creditor_ids
            ds.Merge(ContactBO.GetById(creditor_id, Nothing))
        Next
        Dim viewContact As New DataView(ds.Contact)
        viewContact.Sort = "name"
        Dim drv As DataRowView
        Dim ids As New ArrayList
        For Each drv In viewContact
            ids.Add(DirectCast(drv.Row, ContactDS.ContactRow).contact_id)
        Next
        creditor_ids = ids.ToArray(GetType(System.Guid))

        For Each creditor_id In creditor_ids
            Dim registryDS As New CreditorRegistryDS
            Data.BO.CreditorClaimBO.GetNotIncludedListByCreditorID(ManProcID, creditor_id, registryDS)
            Dim creditor_name As String = ContactBO.GetContactName(creditor_id, True, False).Replace("<br/>", " ")
            report.Append("<li>Требование " & creditor_name)
            report.Append(" к " & DeptorBO.GetDeptorName(DeptorID, Nothing, Nothing))
            ' The amount is joined in as the call returns it, with no number format.
            report.Append(" в размере " & Data.BO.CreditorClaimBO.GetTotalClaimSumByNotIncludedCreditor(ManProcID, creditor_id))
            report.Append(" руб.</li>")
        Next

        report.Append("</ol>")
        Return report.ToString
    End Function

    ''' <summary>
    ''' Writes one bullet per confirmed first-part claim up to the assembly date, for each creditor
    ''' in the order given.
    ''' </summary>
    Protected Friend Function GetCreditorDemandsTable(ByVal creditor_ids() As Guid) As String
        Dim report As New StringBuilder
        report.Append("<ol type=""disc"">")

        Dim manProc = ManagerProcedureCache

        ' The starting value is always replaced. It becomes the first procedure row's assembly
        ' date when there is one, and Util.MinDate otherwise.
        Dim dateAssembly As DateTime = TimeProvider.Now
        If Not manProc.ManagerProcedure.Count = 0 AndAlso Not manProc.ManagerProcedure(0).Isassembly_dateNull Then
            dateAssembly = manProc.ManagerProcedure(0).assembly_date
        Else
            dateAssembly = Util.MinDate
        End If
        For Each creditor_id In creditor_ids
            Dim registryDS As New CreditorRegistryDS
            Data.BO.CreditorClaimBO.GetListByCreditorID(ManProcID, creditor_id, DBCommon.ClaimPartEnum.FirstPart, dateAssembly, DBCommon.ClaimStatusEnum.Confirmed, 0, registryDS)
            Dim creditor_name As String = ContactBO.GetContactName(creditor_id, True, False).Replace("<br/>", " ")
            For Each row As CreditorRegistryDS.CreditorClaimRow In registryDS.CreditorClaim
                report.Append("<li>Требование " & creditor_name)
                ' A claim without a date shows Util.MinDate in short form instead.
                If row.Isclaim_dateNull Then
                    report.Append(Util.GetDate(Util.MinDate, Util.DateFormat.Short))
                Else
                    report.Append(Util.GetDate(row.claim_date, Util.DateFormat.Short))
                End If
                report.Append("к " & DeptorBO.GetDeptorName(DeptorID, Nothing, Nothing))
                ' The amount is the creditor's whole outstanding total from GetCreditorDemand, not
                ' the claim row's own sum. A creditor with two claims therefore gets two items
                ' showing the same figure.
                report.Append(" в размере " & GetCreditorDemand(creditor_id))
                report.Append(" руб.</li>")
            Next
        Next

        report.Append("</ol>")
        Return report.ToString
    End Function

    ''' <summary>
    ''' Returns one creditor's confirmed first-part claims minus payments, both counted up to the
    ''' assembly date, or up to Util.MinDate when the procedure has none. Example: 100000 claimed
    ''' and 25000 paid gives 75000.
    ''' </summary>
    Public Function GetCreditorDemand(ByVal contact_id As System.Guid) As Double

        Dim manProc As GALRIRIX.GARTARO.Data.ManagerProcedureDS = ManagerProcedureCache
        Dim dateAssembly As DateTime = TimeProvider.Now
        If Not manProc.ManagerProcedure.Count = 0 AndAlso Not manProc.ManagerProcedure(0).Isassembly_dateNull Then
            dateAssembly = manProc.ManagerProcedure(0).assembly_date
        Else
            dateAssembly = Util.MinDate
        End If
        Return GALRIRIX.GARTARO.Data.BO.CreditorClaimBO.GetTotalClaimSumByCreditor( _
                ManProcID, contact_id, DBCommon.ClaimPartEnum.FirstPart, dateAssembly, DBCommon.ClaimStatusEnum.Confirmed, 0) - _
                GALRIRIX.GARTARO.Data.BO.CreditorClaimHistoryBO.GetTotalPaidSumByCreditorID( _
                ManProcID, contact_id, DBCommon.ClaimPartEnum.FirstPart, dateAssembly, DBCommon.ClaimStatusEnum.Confirmed, 0)

    End Function

    ''' <summary>
    ''' The creditor's current confirmed first-part claims in words, one sentence each: when the
    ''' claim came in, to which queue and for what sum ("" when there are none).
    ''' </summary>
    Public Function GetCreditorClaims(ByVal contact_id As System.Guid) As String
        ' Unlike GetCreditorDemand, this uses the current time as the cutoff rather than the
        ' assembly date.
        Dim registryDS As New CreditorRegistryDS
        Data.BO.CreditorClaimBO.GetListByCreditorID(ManProcID, contact_id, DBCommon.ClaimPartEnum.FirstPart, TimeProvider.Now, DBCommon.ClaimStatusEnum.Confirmed, 0, registryDS)
        Dim creditor_name As String = ContactBO.GetContactName(contact_id, True, False).Replace("<br/>", " ")
        Dim text As New StringBuilder
        For Each row As CreditorRegistryDS.CreditorClaimRow In registryDS.CreditorClaim
            ' The date shown is date_in if set, then claim_date, then Util.MinDate.
            Dim claimDate As Date = If(row.Isdate_inNull, If(row.Isclaim_dateNull, Util.MinDate, row.claim_date), row.date_in)
            text.AppendFormat("{0} г. {1} направил в арбитражный суд требование о включении в {2}-ю очередь ", Util.GetDate(claimDate, Util.DateFormat.Short), creditor_name, row._queue)
            text.AppendFormat("реестра требований кредиторов должника задолженности в общей сумме {0} рублей. ", Util.FormatCurrency(row.claim_sum))
        Next
        ' Trim removes the space that follows the last sentence.
        Return text.ToString().Trim()
    End Function

    ''' <summary>
    ''' Очередность удовлетворения в том числе с учетом ограничение по дате записей и текущим включением в реестр
    ''' </summary>
    Protected Friend Function GetQueueTable(ByVal bydate As DateTime) As String
        ' Registry options come from settings: whether the registry is switched off, and which
        ' advanced queues are enabled. The enabled flags later decide whether an empty queue gets
        ' a placeholder row.
        Dim totals As New RegistryTotalsArgs(ManagerID, ProcedureID, DeptorID)
        totals.RegistryOff = Settings.Instance.ARegistryOff 'false - учитывать реестр 0-учитывать реестр
        With Settings.Instance
            totals.InitAdvancedQueue(.AdvancedQueue1, .AdvancedQueue2, .AdvancedQueue3, .AdvancedQueue4)
        End With

        Dim report As New StringBuilder

        Dim queue As List(Of QueueItem) = GALRIRIX.GARTARO.Data.RegistryFacade.GetQueueTable(totals, bydate, True, DeptorID, True)

        ' The multiplier is 1000 with two decimals, unless the thousands setting for this kind of
        ' procedure is on; then it is 1 with three decimals. Physical procedures read
        ' AIsUnitThousandPhysical, and all others read AIsUnitThousand. Example: a sum of 12.3456
        ' prints as 12345.60 with the setting off and as 12.346 with it on.
        Dim number_start_banktruptyEmployeesFired As Integer = 1000
        Dim format = "{0:0.00}" ' форматирование строки
        If (GALRIRIX.GARTARO.Data.DBCommon.ProcedureForPhysical(ProcedureID) = False AndAlso Settings.Instance.AIsUnitThousand = True) OrElse
            (GALRIRIX.GARTARO.Data.DBCommon.ProcedureForPhysical(ProcedureID) = True AndAlso Settings.Instance.AIsUnitThousandPhysical = True) Then
            number_start_banktruptyEmployeesFired = 1
            format = "{0:0.000}" ' форматирование строки
        End If

        Dim IsBold As Boolean = False
        For Each item As QueueItem In queue

            ' Items with Number 0 or Include 0 are shown in bold as headings. Only items where
            ' both are non-zero are shown plain.
            If item.Number <> 0 AndAlso item.Include <> 0 Then
                IsBold = False
            Else
                IsBold = True
            End If

            report.AppendFormat("<tr align=""center""><td>&#xA0;</td><td align=""left"">{1}{0}{2}</td>", item.Name, IIf(IsBold, "<b>", ""), IIf(IsBold, "</b>", ""))
            report.Append("<td align=""right"">" & String.Format(format, item.Sum * number_start_banktruptyEmployeesFired) & "</td>" & _
                "<td align=""right"">" & String.Format(format, item.Cancel * number_start_banktruptyEmployeesFired) & "</td>")
            report.AppendFormat("<td>{0}%</td>", item.Percent)


            ' The procedure row is read again for each queue item. Citizen procedures (Граждане)
            ' get two trailing cells instead of one, and every row type below follows the same
            ' rule, so rows in one table have the same number of cells.
            Dim manProc = GALRIRIX.GARTARO.Data.BO.ManagerProcedureBO.GetByManProcId(ManProcID, Nothing).ManagerProcedure(0)
            If manProc.procedure_id = GALRIRIX.GARTARO.Data.DBCommon.GetGuid(GALRIRIX.GARTARO.Data.DBCommon.ManagerProcedureType.Граждане) Then
                report.Append("<td align=""center"">-</td>")
                report.Append("<td align=""center"">-</td></tr>")
            Else
                report.Append("<td align=""center"">-</td></tr>")
            End If

            Dim ClaimsCount = 0
            ' An item with no claims gets a dash row only if it is an enabled advanced queue 1, 2,
            ' 3 or 10. Queues 3 and 10 with Include 0 never get one, and for any other number
            ' isAdvanced stays False.
            If item.Claims.Count = 0 Then
                If Not (item.Number = 3 AndAlso item.Include = 0) _
                    AndAlso Not (item.Number = 10 AndAlso item.Include = 0) Then
                    ' Вывод 'незаполненных' очередей
                    Dim isAdvanced As Boolean = False ' пустую строку нужно выводить только для непустых пользовательских очередей
                    Select Case item.Number
                        Case 1 : isAdvanced = totals.AdvancedQueue1
                        Case 2 : isAdvanced = totals.AdvancedQueue2
                        Case 3 : isAdvanced = totals.AdvancedQueue3
                        Case 10 : isAdvanced = totals.AdvancedQueue10
                    End Select
                    If isAdvanced Then
                        report.Append("<tr align=""center"">")
                        report.Append("<td align=""center""></td>")
                        report.Append("<td align=""center"">-</td>")
                        report.Append("<td align=""center"">-</td>")
                        report.Append("<td align=""center"">-</td>")
                        report.Append("<td align=""center"">-</td>")

                        If manProc.procedure_id = GALRIRIX.GARTARO.Data.DBCommon.GetGuid(GALRIRIX.GARTARO.Data.DBCommon.ManagerProcedureType.Граждане) Then
                            report.Append("<td align=""center"">-</td>")
                            report.Append("<td align=""center"">-</td></tr>")
                        Else
                            report.Append("<td align=""center"">-</td></tr>")
                        End If

                    End If
                End If
            End If

            ' ClaimsCount restarts at 1 under each queue item.
            For Each claim As ClaimItem In item.Claims
                ' A claim with Status 1 and nothing cancelled is skipped. A claim with Status 1
                ' and a cancelled amount shows that amount in both amount columns.
                If Not (claim.Status = 1 And claim.Cancel = 0) Then
                    ClaimsCount += 1
                    report.Append("<tr align=""center""><td>")
                    report.Append(ClaimsCount.ToString)
                    report.Append("</td><td align=""left"" style=""padding-left:15pt"">")
                    report.Append(XmlUtils.FilterNonXmlChars(claim.Name)).Append("<br/></td>")

                    If claim.Status = 1 Then
                        report.Append("<td align=""right"">" & String.Format(format, claim.Cancel * number_start_banktruptyEmployeesFired) & "</td>")
                        report.Append("<td align=""right"">" & String.Format(format, claim.Cancel * number_start_banktruptyEmployeesFired) & "</td>")
                    Else
                        report.Append("<td align=""right"">" & String.Format(format, claim.Sum * number_start_banktruptyEmployeesFired) & "</td>")
                        report.Append("<td align=""right"">" & String.Format(format, claim.Cancel * number_start_banktruptyEmployeesFired) & "</td>")
                    End If

                    report.AppendFormat("<td>{0}%</td>", claim.Percent)
                    If manProc.procedure_id = GALRIRIX.GARTARO.Data.DBCommon.GetGuid(GALRIRIX.GARTARO.Data.DBCommon.ManagerProcedureType.Граждане) Then
                        report.Append("<td>&#xA0;</td>")
                        report.Append("<td>&#xA0;</td></tr>")
                    Else
                        ' For other procedures, the last cell lists the claim's Date_pawn dates
                        ' one per line in the current culture's short date form, or a dash when
                        ' there are none.
                        If claim.Date_pawn.Count > 0 Then
                            report.Append("<td>")
                            For Each DatePawn_item As Date In claim.Date_pawn
                                report.Append(DatePawn_item.ToShortDateString())
                                report.Append("<br />")
                            Next
                            report.Append("</td></tr>")
                        Else
                            report.Append("<td>-</td></tr>")
                        End If
                    End If
                End If
            Next
        Next
        ' This happens only when the queue list is empty, because every queue item writes at least
        ' its own row.
        If report.Length = 0 Then
            report.Append("<tr align=""center""><td>-</td><td>-</td>").Append("<td>-</td><td>-</td>").Append("<td>-</td><td>-</td>").Append("<td>-</td><td>-</td></tr>")
        End If
        Return report.ToString
    End Function

    ''' <summary>
    ''' Counts cached items that are on the balance but not available. The Integer is returned
    ''' through an implicit conversion to String.
    ''' </summary>
    Protected Function GetRemainsListCount() As String
        Dim count As Integer = 0
        For Each row As ItemListDS.ItemListRow In ItemListCache.ItemList
            If row.at_balance And row.is_available = False Then
                count += 1
            End If
        Next
        Return count
    End Function

    ''' <summary>
    ''' Sums price_balance over the same rows as GetRemainsListCount. The Double becomes an
    ''' unformatted String in the current culture, so 1234.5 gives "1234.5" or "1234,5".
    ''' </summary>
    Protected Function GetRemainsListSum() As String
        Dim sum As Double = 0
        For Each row As ItemListDS.ItemListRow In ItemListCache.ItemList
            If row.at_balance And row.is_available = False Then
                sum += row.price_balance
            End If
        Next
        Return sum
    End Function

#End Region

End Class
