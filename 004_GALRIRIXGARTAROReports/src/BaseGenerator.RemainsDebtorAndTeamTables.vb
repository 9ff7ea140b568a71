' Builds HTML table-row fragments for report templates: an item remainder list with per-group and
' overall subtotals, a filtered version of it for six fixed groups, a debtor table with each
' debtor's share of the total, and two team tables. It also looks up a related master procedure.
' Each Get function walks one data source (ItemListCache, DeptorDebtsBO or ManagerProcedureTeamBO)
' and appends <tr> markup to a StringBuilder, HTML-encoding text fields and writing &#xA0; or
' dashes where a value is missing. The returned strings hold only rows, so the caller supplies the
' table and header and must match the column counts written here. Apart from class members such as
' ManProcID, ProcedureID and the caches, each call keeps its state in locals.
Imports System.Text
Imports System.Web
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Data.DBCommon
Imports GALRIRIX.GARTARO.Common
Imports System.Math
Imports log4net


Partial Public MustInherit Class BaseGenerator

#Region "Functions"


    ''' <summary>
    ''' Writes one row per shown item with ten cells: number, name, inventory number, year,
    ''' quantity, balance price, permanent price, quantity again, at-balance price and comment. With
    ''' NotExistFilter False every item is shown. With True, only items that are at balance but not
    ''' available are shown.
    ''' </summary>
    Protected Function GetRemainsList(Optional ByVal NotExistFilter As Boolean = False) As String
        Dim sbItemList As New StringBuilder
        Dim counter As Integer = 1
        Dim temp As String = String.Empty
        ' The three Hashtables are per-group running sums keyed by g_name. GroupResults sums
        ' price_balance of available items, GroupResultsPerm sums price_permanent of available
        ' items, and GroupResultsNotBalanced sums price_balance of items at balance.
        Dim GroupResults As New Hashtable
        Dim GroupResultsPerm As New Hashtable
        Dim GroupResultsNotBalanced As New Hashtable
        ' Grand totals for the same three columns, in the same order: 0 is balance, 1 is permanent
        ' and 2 is at balance.
        Dim total As Double() = New Double(2) {0, 0, 0}

        ' A group is closed only when g_name differs from the previous shown row, so rows are
        ' expected to come ordered by group. A group that reappears later gets a second header,
        ' and its sums continue from the Hashtable.
        For Each item As ItemListDS.ItemListRow In ItemListCache.ItemList

            ' And binds tighter than Or, so this reads as (NotExistFilter And at_balance And Not
            ' is_available) Or Not NotExistFilter. With the filter on, an item with at_balance
            ' True and is_available False is shown, while an available item is skipped.
            If NotExistFilter And item.at_balance And Not item.is_available Or Not NotExistFilter Then
                'Если встретилась другая группа - выводим итоги по предыдущей
                If Not temp = item.g_name Then

                    ' temp is empty only before the first shown row, so no subtotal row precedes
                    ' the first group.
                    If Not temp = "" Then
                        sbItemList.Append("<tr align=""center""><td>&#xA0;</td>")
                        sbItemList.Append("<td align=""right""><b>Итого по группе:</b></td>")
                        sbItemList.Append("<td>&#xA0;</td><td>&#xA0;</td><td>&#xA0;</td>")
                        ' The subtotals land in the 6th, 7th and 9th cells, under the two price
                        ' columns and the at-balance column.
                        sbItemList.Append("<td><b>" & CDbl(GroupResults(temp)).ToString & "</b></td>")
                        sbItemList.Append("<td><b>" & CDbl(GroupResultsPerm(temp)).ToString & "</b></td>")
                        sbItemList.Append("<td>&#xA0;</td>")
                        sbItemList.Append("<td><b>" & CDbl(GroupResultsNotBalanced(temp)).ToString & "</b></td>")
                        sbItemList.Append("<td>&#xA0;</td></tr>")

                    End If

                    temp = item.g_name

                    ' The Contains guards matter when a group reappears, because Hashtable.Add
                    ' throws on a duplicate key.
                    If Not GroupResults.Contains(item.g_name) Then GroupResults.Add(item.g_name, 0.0)
                    If Not GroupResultsPerm.Contains(item.g_name) Then GroupResultsPerm.Add(item.g_name, 0.0)
                    If Not GroupResultsNotBalanced.Contains(item.g_name) Then GroupResultsNotBalanced.Add(item.g_name, 0.0)

                    'Вывод заголовка
                    sbItemList.Append("<tr><td align=""center"" colspan=""11""><b>" & HttpUtility.HtmlEncode(item.g_name) & "</b></td></tr>")
                End If

                ' counter advances only for shown rows, so numbering runs on across groups without
                ' gaps.
                sbItemList.Append("<tr align=""center""><td>" & CStr(counter) & "</td>")
                If Not item.IsnameNull Then
                    sbItemList.Append("<td align=""left"">" & HttpUtility.HtmlEncode(item.name) & "</td>")
                Else
                    sbItemList.Append("<td align=""left"">&#xA0;</td>")
                End If

                If Not item.Isinventory_numberNull Then
                    sbItemList.Append("<td>" & HttpUtility.HtmlEncode(item.inventory_number) & "</td>")
                Else
                    sbItemList.Append("<td>&#xA0;</td>")
                End If

                If Not item.Ismade_yearNull Then
                    sbItemList.Append("<td>" & CStr(item.made_year) & "</td>")
                Else
                    sbItemList.Append("<td>&#xA0;</td>")
                End If

                ' Quantity and currency are written into one cell with no separator between them.
                sbItemList.Append("<td>")
                If Not item.IsquantityNull Then
                    sbItemList.Append(item.quantity)
                    If Not item.IsvalutaNull Then sbItemList.Append(HttpUtility.HtmlEncode(item.valuta))
                Else : sbItemList.Append("&#xA0;")
                End If


                sbItemList.Append("</td>")
                ' Availability gates both price columns. An unavailable item shows dashes there
                ' and adds nothing to GroupResults, GroupResultsPerm, total(0) or total(1).
                If item.is_available Then
                    If Not item.Isprice_balanceNull Then
                        sbItemList.Append("<td>" & CStr(item.price_balance()) & "</td>")
                        ' Example: an item that is available and at balance, with price_balance
                        ' 100 and price_permanent 80, adds 100 to GroupResults, 80 to
                        ' GroupResultsPerm and, further down, 100 to GroupResultsNotBalanced,
                        ' leaving total at {100, 80, 100}.
                        GroupResults(item.g_name) = CDbl(GroupResults(item.g_name)) + item.price_balance
                        total(0) += item.price_balance
                    Else : sbItemList.Append("<td>&#xA0;</td>")
                    End If
                    If Not item.Isprice_permanentNull Then
                        sbItemList.Append("<td>" & CStr(item.price_permanent) & "</td>")
                        GroupResultsPerm(item.g_name) = CDbl(GroupResultsPerm(item.g_name)) + item.price_permanent
                        total(1) += item.price_permanent
                    Else : sbItemList.Append("<td>&#xA0;</td>")
                    End If
                Else
                    sbItemList.Append("<td align=""center"" valign=""center"">—</td>")
                    sbItemList.Append("<td align=""center"" valign=""center"">—</td>")
                End If


                ' The quantity cell is repeated to head the at-balance section of the row.
                sbItemList.Append("<td>")
                If Not item.IsquantityNull Then
                    sbItemList.Append(item.quantity)
                    If Not item.IsvalutaNull Then sbItemList.Append(HttpUtility.HtmlEncode(item.valuta))
                Else : sbItemList.Append("&#xA0;")
                End If
                sbItemList.Append("</td>")

                ' at_balance is checked independently of is_available, so one price_balance can
                ' count in both total(0) and total(2).
                If item.at_balance Then
                    If Not item.Isprice_balanceNull Then
                        sbItemList.Append("<td>" & CStr(item.price_balance) & "</td>")
                        GroupResultsNotBalanced(item.g_name) = CDbl(GroupResultsNotBalanced(item.g_name)) + item.price_balance
                        total(2) += item.price_balance
                    Else : sbItemList.Append("<td>&#xA0;</td>")
                    End If
                Else
                    sbItemList.Append("<td align=""center"" valign=""center"">—</td>")
                End If

                ' A comment made only of whitespace counts as empty and gets the dash.
                If Not item.IscommentNull AndAlso item.comment.Trim.Length > 0 Then
                    sbItemList.Append("<td>" & HttpUtility.HtmlEncode(item.comment) & "</td></tr>")
                Else
                    ' Browsers map the numeric reference &#0151; to an em dash, matching the
                    ' dashes written as literals in the other empty cells.
                    sbItemList.Append("<td>&#0151;</td></tr>")
                End If
                counter += 1
            End If
        Next

        ' The loop closes a group only when the next one starts, so the last group's subtotal
        ' is written here. The check skips it when no row was shown. A
        ' Hashtable lookup of a missing key gives Nothing, which CDbl turns into 0.
        If Not temp = "" Then
            sbItemList.Append("<tr align=""center""><td>&#xA0;</td>")
            sbItemList.Append("<td align=""right""><b>Итого по группе:</b></td>")
            sbItemList.Append("<td>&#xA0;</td><td>&#xA0;</td><td>&#xA0;</td>")
            sbItemList.Append("<td><b>" & CDbl(GroupResults(temp)).ToString & "</b></td>")
            sbItemList.Append("<td><b>" & CDbl(GroupResultsPerm(temp)).ToString & "</b></td>")
            sbItemList.Append("<td>&#xA0;</td>")
            sbItemList.Append("<td><b>" & CDbl(GroupResultsNotBalanced(temp)).ToString & "</b></td>")
            sbItemList.Append("<td>&#xA0;</td></tr>")
        End If

        ' The overall row is written only when the three totals add up to more than zero. If no
        ' row is shown, or every shown price is null, the row is omitted.
        If total(0) + total(1) + total(2) > 0 Then
            sbItemList.Append("<tr align=""center""><td>&#xA0;</td>")
            sbItemList.Append("<td align=""right""><b>Итого:</b></td>")
            sbItemList.Append("<td>&#xA0;</td><td>&#xA0;</td><td>&#xA0;</td>")
            sbItemList.Append("<td><b>" & CStr(total(0)) & "</b></td>")
            sbItemList.Append("<td><b>" & CStr(total(1)) & "</b></td>")
            sbItemList.Append("<td>&#xA0;</td>")
            sbItemList.Append("<td><b>" & CStr(total(2)) & "</b></td>")
            sbItemList.Append("<td>&#xA0;</td></tr>")
        End If

        Return sbItemList.ToString
    End Function

    ''' <summary>
    ''' Same row layout, subtotals and filter as GetRemainsList, limited to items of six named
    ''' groups. The group header spans 10 columns.
    ''' </summary>
    Protected Function GetRemainsListForRI(Optional ByVal NotExistFilter As Boolean = False) As String
        Dim sbItemList As New StringBuilder
        Dim counter As Integer = 1
        Dim temp As String = String.Empty
        Dim GroupResults As New Hashtable
        Dim GroupResultsPerm As New Hashtable
        Dim GroupResultsNotBalanced As New Hashtable
        Dim total As Double() = New Double(2) {0, 0, 0}

        For Each item As ItemListDS.ItemListRow In ItemListCache.ItemList

            ' The group names are compared as exact strings. Rows of any other group are skipped
            ' before the filter, so they add no number, header or totals.
            If item.g_name = "Основные средства" OrElse item.g_name = "Здания" OrElse item.g_name = "Сооружения" _
                OrElse item.g_name = "Транспортные средства" OrElse item.g_name = "Оборудование и инвентарь" OrElse item.g_name = "Прочие" Then

                ' The same precedence applies as in GetRemainsList: (NotExistFilter And at_balance
                ' And Not is_available) Or Not NotExistFilter.
                If NotExistFilter And item.at_balance And Not item.is_available Or Not NotExistFilter Then
                    'Если встретилась другая группа - выводим итоги по предыдущей
                    If Not temp = item.g_name Then

                        If Not temp = "" Then
                            sbItemList.Append("<tr align=""center""><td>&#xA0;</td>")
                            sbItemList.Append("<td align=""right""><b>Итого по группе:</b></td>")
                            sbItemList.Append("<td>&#xA0;</td><td>&#xA0;</td><td>&#xA0;</td>")
                            sbItemList.Append("<td><b>" & CDbl(GroupResults(temp)).ToString & "</b></td>")
                            sbItemList.Append("<td><b>" & CDbl(GroupResultsPerm(temp)).ToString & "</b></td>")
                            sbItemList.Append("<td>&#xA0;</td>")
                            sbItemList.Append("<td><b>" & CDbl(GroupResultsNotBalanced(temp)).ToString & "</b></td>")
                            sbItemList.Append("<td>&#xA0;</td></tr>")

                        End If

                        temp = item.g_name

                        ' The guards keep Add from throwing when a listed group appears again
                        ' later in the cache.
                        If Not GroupResults.Contains(item.g_name) Then GroupResults.Add(item.g_name, 0.0)
                        If Not GroupResultsPerm.Contains(item.g_name) Then GroupResultsPerm.Add(item.g_name, 0.0)
                        If Not GroupResultsNotBalanced.Contains(item.g_name) Then GroupResultsNotBalanced.Add(item.g_name, 0.0)

                        'Вывод заголовка
                        sbItemList.Append("<tr><td align=""center"" colspan=""10""><b>" & HttpUtility.HtmlEncode(item.g_name) & "</b></td></tr>")
                    End If

                    ' counter counts only rows that pass both the group check and the filter.
                    sbItemList.Append("<tr align=""center""><td>" & CStr(counter) & "</td>")
                    If Not item.IsnameNull Then
                        sbItemList.Append("<td align=""left"">" & HttpUtility.HtmlEncode(item.name) & "</td>")
                    Else
                        sbItemList.Append("<td align=""left"">&#xA0;</td>")
                    End If

                    If Not item.Isinventory_numberNull Then
                        sbItemList.Append("<td>" & HttpUtility.HtmlEncode(item.inventory_number) & "</td>")
                    Else
                        sbItemList.Append("<td>&#xA0;</td>")
                    End If

                    If Not item.Ismade_yearNull Then
                        sbItemList.Append("<td>" & CStr(item.made_year) & "</td>")
                    Else
                        sbItemList.Append("<td>&#xA0;</td>")
                    End If

                    sbItemList.Append("<td>")
                    If Not item.IsquantityNull Then
                        sbItemList.Append(item.quantity)
                        If Not item.IsvalutaNull Then sbItemList.Append(HttpUtility.HtmlEncode(item.valuta))
                    Else : sbItemList.Append("&#xA0;")
                    End If


                    sbItemList.Append("</td>")
                    ' Only available items feed GroupResults, GroupResultsPerm, total(0) and
                    ' total(1).
                    If item.is_available Then
                        If Not item.Isprice_balanceNull Then
                            sbItemList.Append("<td>" & CStr(item.price_balance()) & "</td>")
                            GroupResults(item.g_name) = CDbl(GroupResults(item.g_name)) + item.price_balance
                            total(0) += item.price_balance
                        Else : sbItemList.Append("<td>&#xA0;</td>")
                        End If
                        If Not item.Isprice_permanentNull Then
                            sbItemList.Append("<td>" & CStr(item.price_permanent) & "</td>")
                            GroupResultsPerm(item.g_name) = CDbl(GroupResultsPerm(item.g_name)) + item.price_permanent
                            total(1) += item.price_permanent
                        Else : sbItemList.Append("<td>&#xA0;</td>")
                        End If
                    Else
                        sbItemList.Append("<td align=""center"" valign=""center"">—</td>")
                        sbItemList.Append("<td align=""center"" valign=""center"">—</td>")
                    End If


                    sbItemList.Append("<td>")
                    If Not item.IsquantityNull Then
                        sbItemList.Append(item.quantity)
                        If Not item.IsvalutaNull Then sbItemList.Append(HttpUtility.HtmlEncode(item.valuta))
                    Else : sbItemList.Append("&#xA0;")
                    End If
                    sbItemList.Append("</td>")

                    ' At-balance items feed GroupResultsNotBalanced and total(2), whether or not
                    ' they are available.
                    If item.at_balance Then
                        If Not item.Isprice_balanceNull Then
                            sbItemList.Append("<td>" & CStr(item.price_balance) & "</td>")
                            GroupResultsNotBalanced(item.g_name) = CDbl(GroupResultsNotBalanced(item.g_name)) + item.price_balance
                            total(2) += item.price_balance
                        Else : sbItemList.Append("<td>&#xA0;</td>")
                        End If
                    Else
                        sbItemList.Append("<td align=""center"" valign=""center"">—</td>")
                    End If

                    If Not item.IscommentNull AndAlso item.comment.Trim.Length > 0 Then
                        sbItemList.Append("<td>" & HttpUtility.HtmlEncode(item.comment) & "</td></tr>")
                    Else
                        sbItemList.Append("<td>&#0151;</td></tr>")
                    End If
                    counter += 1
                End If

            End If
        Next

        ' As in GetRemainsList, this closes the last group shown. It is skipped when no
        ' row passed the group filter.
        If Not temp = "" Then
            sbItemList.Append("<tr align=""center""><td>&#xA0;</td>")
            sbItemList.Append("<td align=""right""><b>Итого по группе:</b></td>")
            sbItemList.Append("<td>&#xA0;</td><td>&#xA0;</td><td>&#xA0;</td>")
            sbItemList.Append("<td><b>" & CDbl(GroupResults(temp)).ToString & "</b></td>")
            sbItemList.Append("<td><b>" & CDbl(GroupResultsPerm(temp)).ToString & "</b></td>")
            sbItemList.Append("<td>&#xA0;</td>")
            sbItemList.Append("<td><b>" & CDbl(GroupResultsNotBalanced(temp)).ToString & "</b></td>")
            sbItemList.Append("<td>&#xA0;</td></tr>")
        End If

        ' No grand-total row is written unless the three totals add up to more than zero.
        If total(0) + total(1) + total(2) > 0 Then
            sbItemList.Append("<tr align=""center""><td>&#xA0;</td>")
            sbItemList.Append("<td align=""right""><b>Итого:</b></td>")
            sbItemList.Append("<td>&#xA0;</td><td>&#xA0;</td><td>&#xA0;</td>")
            sbItemList.Append("<td><b>" & CStr(total(0)) & "</b></td>")
            sbItemList.Append("<td><b>" & CStr(total(1)) & "</b></td>")
            sbItemList.Append("<td>&#xA0;</td>")
            sbItemList.Append("<td><b>" & CStr(total(2)) & "</b></td>")
            sbItemList.Append("<td>&#xA0;</td></tr>")
        End If

        Return sbItemList.ToString
    End Function


    ''' <summary>
    ''' Writes one row per debtor: number, name with optional INN, sum, share of the total, exact
    ''' sum and, only when IsSRO, a comment cell. It ends with a totals row. With IsFA, all debtors
    ''' are listed in units. Otherwise only debtors with a request are listed, possibly scaled to
    ''' thousands.
    ''' </summary>
    Protected Function GetDebitorTable(ByVal IsSRO As Boolean, Optional ByVal IsFA As Boolean = False) As String
        Dim sb As New StringBuilder
        Dim dsDeptors As DeptorsDebtDS
        Dim iCounter As Long
        Dim totalPlan As Double = 0
        Dim assets As AssetsTotals
        Dim debtDate As Date
        ' Taken once, so every row's debt date is compared against the same moment.
        Dim ProcStartDate As Date = TimeProvider.Now
        Dim IsDateLess As Boolean = False
        Dim Division As Integer
        Dim DecFormat As String

        ' The defaults are whole units shown with two decimals. Only the non-IsFA branch can
        ' change them.
        Division = 1
        DecFormat = "{0:0.00}"

        Dim summPerPerson As Double
        Dim totalExact As Double

        If IsFA Then
            dsDeptors = DeptorDebtsBO.GetDeptors(ManProcID)
            Division = 1
        Else
            ' The filter expression is passed to the BO and keeps only rows whose has_request is
            ' nonzero.
            dsDeptors = DeptorDebtsBO.GetFiltered(ManProcID, "has_request<>0")
            ' Scaling follows the settings flag that matches the procedure kind: physical-person
            ' procedures use the Physical flag and others use the general one. Example: a sum of
            ' 1234567 with Division 1000 prints as 1234.567.
            If ((Not DBCommon.ProcedureForPhysical(ProcedureID)) AndAlso Settings.Instance.AIsUnitThousand) OrElse _
               (DBCommon.ProcedureForPhysical(ProcedureID) AndAlso Settings.Instance.AIsUnitThousandPhysical) Then
                Division = 1000
                DecFormat = "{0:0.000}"
            End If
        End If

        ' The totals are computed from the same dataset the loop renders, so the percentage base
        ' and the rows come from one source.
        assets = New AssetsTotals(DBCommon.GetGuid(SystemItemGroups.Additions), "ДТЗ", AssetsType.Standart, AssetsTag.Normal)
        assets.CalculateAssets(dsDeptors)

        ' The plan total adds the Inc and Exc balanced totals and is divided by the same Division
        ' as each row, so rows and total share one unit.
        totalPlan = (assets.ItogBalancedInc + assets.ItogBalancedExc) / Division
        totalExact = (assets.ItogExactSummInc + assets.ItogExactSummExc) / Division

        iCounter = 0
        For Each row As DeptorsDebtDS.DeptorsDebtRow In dsDeptors.DeptorsDebt
            ' iCounter starts at 0, so the printed numbers start at 1.
            sb.AppendFormat("<tr align=""center""><td align=""left"">{0}</td>", iCounter + 1)
            sb.Append("<td align=""left"">" & HttpUtility.HtmlEncode(row.DebitorName))
            If Not row.IsinnNull Then
                sb.Append(", ИНН: " & HttpUtility.HtmlEncode(row.inn))
            End If

            sb.Append("</td>")

            ' summPerPerson is reused: first for Summ, which drives the percentage, then for
            ' ExactSumm.
            summPerPerson = row.Summ / Division

            sb.AppendFormat("<td align=""right"">{0}</td>", String.Format(DecFormat, summPerPerson))

            ' Adding Double.Epsilon keeps the divisor nonzero when totalPlan is 0, so a zero sum
            ' then gives 0. Example: summPerPerson 250 with totalPlan 1000 gives 250 / 1000 * 100
            ' = 25, printed as 25%.
            sb.AppendFormat("<td>{0}%</td>", Round(summPerPerson / (totalPlan + Double.Epsilon) * 100, 2))

            ' A null exact sum is printed as zero in the current decimal format.
            If Not row.IsExactSummNull Then
                summPerPerson = row.ExactSumm / Division
                sb.AppendFormat("<td align=""right"">{0}</td>", String.Format(DecFormat, summPerPerson))
            Else
                sb.AppendFormat("<td align=""right"">{0}</td>", String.Format(DecFormat, 0.0))
            End If

            If IsSRO Then
                ' The expiry note applies when a valid debt date is more than three years before
                ' ProcStartDate. IsDateLess is set in both branches, so one row's result never
                ' carries over to the next.
                If Not row.IsDebtDateNull AndAlso IsDate(row.DebtDate) Then
                    debtDate = row.DebtDate
                    IsDateLess = DateTime.Compare(debtDate, ProcStartDate.AddYears(-3)) < 0
                Else
                    IsDateLess = False
                End If

                ' The four cases: expired with comment prefixes the note, expired without comment
                ' shows the note alone, a comment alone is shown as is, and neither gives an empty
                ' cell.
                If Not row.IscommentNull Then
                    If IsDateLess Then
                        sb.AppendFormat("<td>Сроки исковой давности просрочены. {0}</td>", HttpUtility.HtmlEncode(row.comment))
                    Else
                        sb.AppendFormat("<td>{0}</td>", HttpUtility.HtmlEncode(row.comment))
                    End If
                Else
                    If IsDateLess Then
                        sb.Append("<td>Сроки исковой давности просрочены.</td>")
                    Else
                        sb.Append("<td>&#xA0;</td>")
                    End If
                End If
            End If

            sb.Append("</tr>")

            iCounter += 1
        Next

        ' The dash row depends on totalPlan, not on the row count, and has 6 cells with IsSRO and
        ' 5 without, matching the data rows.
        If totalPlan = 0 Then
            If IsSRO Then
                sb.Append("<tr align=""center""><td>-</td><td>-</td><td>-</td><td>-</td><td>-</td><td>-</td></tr>")
            Else
                sb.Append("<tr align=""center""><td>-</td><td>-</td><td>-</td><td>-</td><td>-</td></tr>")
            End If
        End If
        ' colspan 2 covers the number and name columns.
        sb.Append("<tr><td colspan=""2""><b>Итого:</b></td>")
        sb.AppendFormat("<td align=""right"">{0}</td>", String.Format(DecFormat, totalPlan))
        ' The total share is a fixed 100% whenever totalPlan is nonzero. It is not the sum of the
        ' rounded row percentages.
        If totalPlan = 0 Then
            sb.Append("<td align=""center"">0%</td>")
        Else
            sb.Append("<td align=""center"">100%</td>")
        End If


        ' With IsSRO, an empty trailing cell fills the comment column.
        If IsSRO Then
            sb.AppendFormat("<td align=""right"">{0}</td><td>&#xA0;</td></tr>", String.Format(DecFormat, totalExact))
        Else
            sb.AppendFormat("<td align=""right"">{0}</td></tr>", String.Format(DecFormat, totalExact))
        End If

        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Writes one row per team member: description, accreditation (only when isSro), full name,
    ''' contract line, contract amount and funding source. The thousand flag is passed on to the
    ''' contract amount formatting.
    ''' </summary>
    Protected Function GetTeamTable(ByVal isSro As Boolean, _
                                    Optional ByVal thousand As Boolean = True) As String

        Dim sb As New StringBuilder()
        Dim ds As ManagerProcedureTeamDS

        ds = ManagerProcedureTeamBO.GetAll(ManProcID)

        ' An empty team gives one row of five dash cells instead of member rows.
        If ds.ManagerProcedureTeam.Count > 0 Then

            For Each row As ManagerProcedureTeamDS.ManagerProcedureTeamRow In ds.ManagerProcedureTeam

                sb.Append("<tr>")
                sb.Append("<td>").Append(HttpUtility.HtmlEncode(row.description)).Append("</td>")
                If isSro Then
                    sb.Append("<td>").Append(HttpUtility.HtmlEncode(row.accreditation)).Append("</td>")
                End If
                ' The name cell is built from the first, middle and last name parts by
                ' StringUtils.FullName and then encoded.
                sb.Append("<td>").Append(HttpUtility.HtmlEncode(StringUtils.FullName(row.firstname, row.middlename, row.lastname))).Append("</td>")
                sb.Append("<td>").Append(HttpUtility.HtmlEncode(ManagerProcedureTeamBO.SafeGetContractLine(row))).Append("</td>")
                ' The contract amount comes from the BO helper, with the thousand flag passed
                ' unchanged.
                sb.Append("<td align=""center"">").Append(HttpUtility.HtmlEncode(ManagerProcedureTeamBO.SafeGetContractAmount(row, thousand))).Append("</td>")
                sb.Append("<td>").Append(HttpUtility.HtmlEncode(row.founding_source)).Append("</td>")
                sb.Append("</tr>")

            Next
        Else
            sb.Append("<tr align=""center"">")
            sb.Append("<td>-</td>")
            sb.Append("<td>-</td>")
            sb.Append("<td>-</td>")
            sb.Append("<td>-</td>")
            sb.Append("<td>-</td>")
            sb.Append("</tr>")
        End If

        Return sb.ToString()
    End Function

    ''' <summary>
    ''' A variant of GetTeamTable with an extra empty cell after the full name. Without isSro that
    ''' makes six columns, which the six-cell dash row matches.
    ''' </summary>
    Protected Function GetTeamTableForPhysical(ByVal isSro As Boolean, _
                                    Optional ByVal thousand As Boolean = True) As String

        Dim sb As New StringBuilder()
        Dim ds As ManagerProcedureTeamDS

        ds = ManagerProcedureTeamBO.GetAll(ManProcID)

        For Each row As ManagerProcedureTeamDS.ManagerProcedureTeamRow In ds.ManagerProcedureTeam

            sb.Append("<tr>")
            sb.Append("<td>").Append(HttpUtility.HtmlEncode(row.description)).Append("</td>")
            If isSro Then
                sb.Append("<td>").Append(HttpUtility.HtmlEncode(row.accreditation)).Append("</td>")
            End If
            sb.Append("<td>").Append(HttpUtility.HtmlEncode(StringUtils.FullName(row.firstname, row.middlename, row.lastname))).Append("</td>")
            ' An empty cell keeps the later columns aligned with the physical-person table layout.
            sb.Append("<td>").Append("</td>")
            sb.Append("<td>").Append(HttpUtility.HtmlEncode(ManagerProcedureTeamBO.SafeGetContractLine(row))).Append("</td>")
            sb.Append("<td align=""center"">").Append(HttpUtility.HtmlEncode(ManagerProcedureTeamBO.SafeGetContractAmount(row, thousand))).Append("</td>")
            sb.Append("<td>").Append(HttpUtility.HtmlEncode(row.founding_source)).Append("</td>")
            sb.Append("</tr>")

        Next

        ' Checked after the loop. An empty table writes no member rows, so only the dash row
        ' appears.
        If ds.ManagerProcedureTeam.Count = 0 Then
            sb.Append("<tr align=""center""><td>-</td><td>-</td><td>-</td><td>-</td><td>-</td><td>-</td></tr>")
        End If

        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Finds manager procedures related to the current one through its procedure type or the
    ''' procedure's parent type. IP and debtor-dep procedures return the debtor's dep procedures.
    ''' Fin procedures set isProcedureN and return Nothing. Any other type returns Nothing.
    ''' </summary>
    Private Function GetRelatedMasterProcedure(Optional ByRef isProcedureN As Boolean = False) As ManagerProcedureDS
        Dim depProcedureID As Guid = DBCommon.GetGuid(ManagerProcedureType.DeptorDep)
        Dim finProcedureID As Guid = DBCommon.GetGuid(ManagerProcedureType.Fin)
        Dim ipProcedureID As Guid = DBCommon.GetGuid(ManagerProcedureType.Ip)
        Dim ds As ManagerProcedureDS = Nothing
        ' Uses the first cached manager procedure row and assumes the cache is not empty. The
        ' procedure lookup below likewise takes row 0 of its result.
        Dim managerRow As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureCache.ManagerProcedure(0)

        Dim procedureRow As ProcedureDS.ProcedureRow = Data.BO.ProcedureBO.GetById(managerRow.procedure_id, Nothing).Procedure(0)
        ' A match on either the procedure itself or its parent_id lets sub-procedures of a type
        ' count as that type. The null check on parent_id comes before reading it.
        If ((managerRow.procedure_id = ipProcedureID) OrElse _
            (Not procedureRow.Isparent_idNull AndAlso procedureRow.parent_id = ipProcedureID)) OrElse _
           ((managerRow.procedure_id = depProcedureID) OrElse _
            (Not procedureRow.Isparent_idNull AndAlso procedureRow.parent_id = depProcedureID)) Then
            ' Both the IP and debtor-dep cases query by the debtor's id with the DeptorDep type
            ' guid.
            ds = Data.BO.ManagerProcedureBO.GetByDepProcParID(managerRow.deptor_id, DBCommon.GetGuid(ManagerProcedureType.DeptorDep))
        ElseIf ((managerRow.procedure_id = finProcedureID) OrElse _
              (Not procedureRow.Isparent_idNull AndAlso procedureRow.parent_id = finProcedureID)) Then
            ' The ByRef flag is only ever set to True, so in the other branches the caller's
            ' variable keeps whatever value it had.
            isProcedureN = True
        End If

        ' ds stays Nothing unless the IP or debtor-dep branch ran.
        Return ds
    End Function

#End Region


End Class
