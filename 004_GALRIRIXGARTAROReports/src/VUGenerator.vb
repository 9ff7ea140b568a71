' Produces the values and HTML tables that fill the named parameters of a report whose settings
' key is VUPLAN, and leaves every other parameter to the inherited generator.
' PreparePreconstructedParameterEx matches each upper-cased parameter name and either forwards it
' to an inherited evaluator or builds the string here. It then stores the string as a props row
' and raises a step event. Debtor, creditor and asset tables have fixed columns. The monthly plan
' and penalty tables go through AddTable, which takes its columns from GetHeader and renders them
' as two consecutive tables through PartTable. The month columns and the first-month penalty
' period both start from the procedure start date held in ManagerProcedureCache.
Imports System.Text
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO

Public Class VUGenerator
    Inherits FABaseGenerator

    ''' <summary>
    ''' Opening tag shared by the fixed-column tables; PartTable writes its own opening tag because
    ''' it also sets a percentage width.
    ''' </summary>
    Dim TDTABLE As String = "<table border=""1"" cellspacing=""0"" cellpadding=""3"">"
    Dim TABLE_END As String = "</table>"
    ''' <summary>
    ''' Used for absent values and for the filler rows that keep an otherwise empty table from
    ''' collapsing to its header and total.
    ''' </summary>
    Dim EMPTY_CELL As String = "<td></td>"

    Public Sub New(ByVal AManProcID As Guid, ByVal AManagerID As Guid, ByVal AProcedureID As Guid, ByVal ADeptorID As Guid, ByVal AFinanalizID As Guid)
        ' Arguments go in the base constructor's order, which puts the debtor id before the
        ' procedure id.
        MyBase.New(Common.Settings.VUPLAN, AManProcID, AManagerID, ADeptorID, AProcedureID, AFinanalizID)
    End Sub

    Protected Overrides Sub PreparePreconstructedParameterEx(ByVal ADocumentID As System.Guid, ByVal PreparedParameters As Data.InternalDS.PropsDataTable, ByVal row As Data.ParamsDS.ParamsRow)
        ' Matching is done on the upper-cased name, so every Case label below must stay in upper
        ' case to be reachable.
        Dim s = row.dataname.ToUpper()
        Dim strData As String = String.Empty

        Select Case s
            Case "FINANALIZ.UNIT", "FINANALIZ.GENONDATE", _
                "FINANALIZ.PERIOD.BEGIN", "FINANALIZ.PERIOD.END", "FINANALIZ.REQUIREDACTIVES", "FINANALIZ.NDS", "FINANALIZ.DEBITORDEBTS", "FINANALIZ.PROPERTYTOSELL", _
                "FINANALIZ.COST", "FINANALIZ.VARIABLE_COST", "FINANALIZ.CONSTANT_COST", "FINANALIZ.RECEIPTS"

                ' These names are handed unchanged to inherited evaluators; only the routing lives
                ' here.
                strData = EvalBaseParams(s)

            Case "FINANALIZ.TF1", "FINANALIZ.TF2", "FINANALIZ.TF3", "FINANALIZ.TF4", "FINANALIZ.TF5", "FINANALIZ.TF6", "FINANALIZ.TF7", "FINANALIZ.TF8", "FINANALIZ.TF9", "FINANALIZ.TF10", "FINANALIZ.TF11", "FINANALIZ.TF12", "FINANALIZ.TF13", "FINANALIZ.TF14", "FINANALIZ.TF15", "FINANALIZ.TF16"
                strData = EvalBaseCoef(s)

            Case "FINANALIZ.TF17", "FINANALIZ.TF18", "FINANALIZ.TF19", "FINANALIZ.TF20"
                strData = EvalSolvencyCoef(s)

            Case "FINANALIZ.TF21", "FINANALIZ.TF22", "FINANALIZ.TF23", "FINANALIZ.TF24"
                strData = EvalStabilityCoef(s)

            Case "FINANALIZ.TF25", "FINANALIZ.TF26"
                strData = EvalActivityCoef(s)

            Case "FINANALIZ.TF27", "FINANALIZ.TF28", "FINANALIZ.TF29", "FINANALIZ.TF33"
                strData = EvalAssets(s)

            Case "FINANALIZ.TF34", "FINANALIZ.TF35", "FINANALIZ.TF36", "FINANALIZ.TF36_1", "FINANALIZ.TF37", "FINANALIZ.TF37_1"
                strData = EvalLiabilities(s)

            Case "VUPLAN.DEBITORS"
                strData = EvalDebitors()

            Case "VUPLAN.CREDITORS"
                strData = EvalCreditors()

            Case "VUPLAN.ASSETS.GROUPS"
                strData = EvalASSETGROUPS()

            Case "VUPLAN.ASSETS.ALL"
                strData = EvalASSETALL()

            Case "VUPLAN.REFINANCING.RATE"
                ' The cached rate is a fraction: 0.0825 gives Math.Round(8.25, 2) and the text
                ' "8.25%", with the decimal separator of the current culture.
                strData = Math.Round(100 * FACache.Finanaliz(0).refinancing_rate, 2).ToString & "%"

            Case "VUPLAN.PENALTIES"
                strData = EvalPenalties()

            ' Each DESC/VALUE/VALUE_PERCENT trio splits one change: the DESC word carries the
            ' direction, so both value parameters are printed as absolute numbers.
            Case "VUPLAN.PERMANENT_ASSETS.CHANGE.DESC"
                strData = EvalChangeDesc("PermanentAssets")
            Case "VUPLAN.PERMANENT_ASSETS.CHANGE.VALUE"
                strData = Math.Abs(FinAnalyzer.GetAbsDeltaValue("PermanentAssets")).ToString
            Case "VUPLAN.PERMANENT_ASSETS.CHANGE.VALUE_PERCENT"
                strData = Math.Abs(FinAnalyzer.GetRelativeDeltaValue("PermanentAssets")).ToString

            Case "VUPLAN.FUNDS.CHANGE.DESC"
                strData = EvalChangeDesc("Funds")
            Case "VUPLAN.FUNDS.CHANGE.VALUE"
                strData = Math.Abs(FinAnalyzer.GetAbsDeltaValue("Funds")).ToString
            Case "VUPLAN.FUNDS.CHANGE.VALUE_PERCENT"
                strData = Math.Abs(FinAnalyzer.GetRelativeDeltaValue("Funds")).ToString

            Case "VUPLAN.SHORT_TERM_INVESTMENTS.CHANGE.DESC"
                strData = EvalChangeDesc("ShortTermInvestments")
            Case "VUPLAN.SHORT_TERM_INVESTMENTS.CHANGE.VALUE"
                strData = Math.Abs(FinAnalyzer.GetAbsDeltaValue("ShortTermInvestments")).ToString
            Case "VUPLAN.SHORT_TERM_INVESTMENTS.CHANGE.VALUE_PERCENT"
                strData = Math.Abs(FinAnalyzer.GetRelativeDeltaValue("ShortTermInvestments")).ToString

            Case "VUPLAN.ACCOUNTS_RECEIVABLE.CHANGE.DESC"
                strData = EvalChangeDesc("ReceivableAccounts")
            Case "VUPLAN.ACCOUNTS_RECEIVABLE.CHANGE.VALUE"
                strData = Math.Abs(FinAnalyzer.GetAbsDeltaValue("ReceivableAccounts")).ToString
            Case "VUPLAN.ACCOUNTS_RECEIVABLE.CHANGE.VALUE_PERCENT"
                strData = Math.Abs(FinAnalyzer.GetRelativeDeltaValue("ReceivableAccounts")).ToString

            Case "VUPLAN.RESOURCES.CHANGE.DESC"
                strData = EvalChangeDesc("Resources")
            Case "VUPLAN.RESOURCES.CHANGE.VALUE"
                strData = Math.Abs(FinAnalyzer.GetAbsDeltaValue("Resources")).ToString
            Case "VUPLAN.RESOURCES.CHANGE.VALUE_PERCENT"
                strData = Math.Abs(FinAnalyzer.GetRelativeDeltaValue("Resources")).ToString

            Case "VUPLAN.SALES.VOLUME.ACTUAL", "VUPLAN.SALES.VOLUME.PLAN"
                ' No data array is passed, so every month cell is empty. flgTotal adds a leading
                ' "whole period" column and flgQuarter adds a column after each quarter-end month.
                strData = AddTable(New String() {"Наименование статей бюджета", "Объем ТП, работ и услуг без НДС, руб. округл"}, True, True)

            Case "VUPLAN.PRODUCTION.PLAN"
                strData = AddTable(New String() {"Наименование статей бюджета", "Объем ТП, работ и услуг с НДС, руб.округл", "Объем ТП, работ и услуг без НДС, руб. округл"}, True, True)

            Case "VUPLAN.RESOURCES.PLAN"
                strData = AddTable(New String() {"Наименование статей бюджета", _
                            "Материальные затраты, всего руб.", _
                            "Материалы строительные, руб.", _
                            "Запчасти, руб.", _
                            "Топливо (ГСМ), руб. коректир", _
                            "Электроэнергия, руб.", _
                            "Вода", _
                            "Отопление", _
                            "Амортизация основных фондов, руб.", _
                            "Услуги банка", _
                            "Услуги связи", _
                            "Содержание дорог", _
                            "Прочая продукция", _
                            "Прочие услуги", _
                            "Итого прочее", _
                            "Транспортный налог, руб.", _
                            "Экология", _
                            "Спецодежда и спецпитание, руб.", _
                            "ЕСН с ФСС НСиПЗ", _
                            "Внешний управляющий оплата, руб.", _
                            "ФОТ", _
                            "ИТОГО:", _
                            "<b>ИТОГО округл</b>"}, True, True)

            Case "VUPLAN.PERSONNEL.PLAN"
                ' Only the total column is requested here, so this table has no quarter columns.
                strData = AddTable(New String() {"Наименование", _
                            "Основные рабочие, чел.", _
                            "Руководители, специалисты и служащ., чел."}, True, False)

            Case Else
                ' Returns before AddPropsRow and RaiseStepEvent, so this method neither stores a
                ' row nor raises a step event for names it does not handle.
                MyBase.PreparePreconstructedParameterEx(ADocumentID, PreparedParameters, row)
                Return
        End Select

        ' Every field is copied from the params row except the value, which is the string built
        ' above.
        PreparedParameters.AddPropsRow(ADocumentID, row.datasource, row.dataname, row.name, row.type, strData, row.param_id, True, row.visible)
        RaiseStepEvent()
        Return
    End Sub

    ''' <summary>
    ''' Builder debtors get a queue 10 table, then a queue 3 table; other debtors get the queue 3
    ''' table only. The "&lt;br/&gt;&lt;br/&gt;" and optional newline separate the two blocks.
    ''' </summary>
    Public Function EvalPenalties(Optional ByVal addnewline As Boolean = False) As String

        Dim IsBuilder = DeptorBO.IsBuilder(DeptorID)
        Dim s As String = String.Empty

        If IsBuilder Then
            s = s & EvalPenalties(10, addnewline) & "<br/><br/>"
        End If

        If addnewline Then
            s = s & Environment.NewLine
        End If

        s = s & EvalPenalties(3, addnewline)
        Return s
    End Function

    ''' <summary>
    ''' Builds one table of monthly interest per creditor claim of the given queue, then a closing
    ''' sentence with the grand total of that interest.
    ''' </summary>
    Public Function EvalPenalties(ByVal QueueNo As Long, Optional ByVal addnewline As Boolean = False) As String

        Dim days As Integer
        Dim currentDay = ManagerProcedureCache.ManagerProcedure(0).procedure_start

        Dim CreditorClaimsDS = New Data.CreditorRegistryDS
        CreditorClaimBO.GetListByDate(ManProcID, QueueNo, Date.MaxValue.AddDays(-1), 4, 0, CreditorClaimsDS)

        ' A VB bound of Count gives Count+1 slots: slot 0 holds the corner caption and slots
        ' 1..Count hold the claim sums used as row labels.
        Dim Row(CreditorClaimsDS.CreditorClaim.Count) As String
        ' Thirteen columns, 0..12, line up with the thirteen month columns GetHeader returns when
        ' both flags are False. With no claims the first bound is -1, which gives an empty array.
        Dim Table(CreditorClaimsDS.CreditorClaim.Count - 1, 12) As String
        Dim currSum As Double
        Dim rateEffect As Double
        Dim TotalSum As Double
        Dim IsBuilder As Boolean

        Dim Rate = FACache.Finanaliz(0).refinancing_rate
        IsBuilder = DeptorBO.IsBuilder(DeptorID)

        ' The printed queue number is 3, except that a builder debtor's queue 3 table is labelled
        ' 4. The same mapping is repeated in strProcLevel below.
        Row(0) = String.Format("Суммы требований по {0} очереди", IIf((IsBuilder AndAlso QueueNo <> 10), 4, 3))
        Dim i = 1

        If CreditorClaimsDS.CreditorClaim.Count > 0 Then
            ' SortClaims fixes the row order. The counter i keeps Row(i) and Table(i - 1) pointing
            ' at the same claim.
            For Each CreditorClaim As Data.CreditorRegistryDS.CreditorClaimRow In CreditorClaimBO.SortClaims(CreditorClaimsDS.CreditorClaim.ToArray)

                currSum = CreditorClaim.claim_sum
                Row(i) = currSum.ToString
                For j = 0 To 12
                    days = 30
                    If j = 0 Then
                        ' The first month counts only the days left after the procedure start day,
                        ' on a 30-day month: a start on day 12 gives 18 days, and a start on day
                        ' 30 or 31 gives 0.
                        days = 30 - Math.Min(currentDay.Day, 30)
                    End If
                    ' Interest on a 360-day year: a claim of 100000 at rate 0.0825 over 30 days
                    ' gives 100000 * 0.0825 * 30 / 360 = 687.50, and over 18 days gives 412.50.
                    rateEffect = Math.Round(currSum * Rate * days / 360, 2)
                    ' The grand total adds the already rounded monthly amounts across all claims
                    ' and months.
                    TotalSum = TotalSum + rateEffect
                    ' The ".00" format prints no leading zero below one, so 0.5 appears as ".50".
                    Table(i - 1, j) = rateEffect.ToString(".00")
                Next
                i += 1
            Next
        End If


        Dim strProcLevel = String.Empty
        If IsBuilder Then strProcLevel = String.Format("по {0} очереди ", IIf(QueueNo = 3, 4, 3))
        ' Assigning to the function name sets the return value. The table passes only the month
        ' columns, so the Table indices stay aligned with the headers.
        EvalPenalties = AddTable(Row, False, False, Table, addnewline) & _
                        IIf(addnewline, Environment.NewLine, "") & _
               "Итого за период внешнего управления предполагаемая общая сумма процентов " & _
               strProcLevel & "составит " & _
               TotalSum.ToString(".00") & " рублей"

    End Function

    ''' <summary>
    ''' Lists every debt returned for the procedure, numbered from 1, and adds an ИТОГО row with the
    ''' summed amounts.
    ''' </summary>
    Private Function EvalDebitors() As String

        Dim sb As New StringBuilder

        sb.Append(TDTABLE)
        sb.Append("<tr bgcolor=#E8E8E8>")
        sb.Append("<td width=10% align=center> № п/п </td>")
        sb.Append("<td width=30% align=left> Наименование дебитора </td>")
        sb.Append("<td width=15% align=center> Сумма задолженности, руб. </td>")
        sb.Append("<td width=15% align=center> Дата возникновения задолженности </td>")
        sb.Append("<td width=30% align=center> Основание </td>")
        sb.Append("<td width=20% align=center> Примечание </td>")
        sb.Append("</tr>")

        Dim itogoSum As Double = 0
        Dim num As Integer = 0

        For Each debtRow As Data.DeptorsDebtDS.DeptorsDebtRow In DeptorDebtsBO.GetDeptors(ManProcID).DeptorsDebt

            Dim deptorDebt = debtRow
            num += 1

            itogoSum = itogoSum + deptorDebt.Summ

            sb.Append("<tr>")
            sb.Append("<td>" & num & "</td>")
            sb.Append("<td>" & deptorDebt.DebitorName & "</td>")
            sb.Append("<td>" & deptorDebt.Summ & "</td>")
            If Not deptorDebt.IsDebtDateNull Then
                sb.Append("<td>" & deptorDebt.DebtDate & "</td>")
            Else
                sb.Append(EMPTY_CELL)
            End If
            ' The "Основание" column is always written empty.
            sb.Append(EMPTY_CELL)
            If Not deptorDebt.IscommentNull Then
                sb.Append("<td>" & deptorDebt.comment & "</td>")
            Else
                sb.Append(EMPTY_CELL)
            End If
            sb.Append("</tr>")
        Next

        ' The filler row depends on the sum and not on the row count, so it also appears when
        ' debts exist but all add up to zero.
        If itogoSum = 0 Then
            sb.Append("<tr>")
            sb.Append(EMPTY_CELL)
            sb.Append(EMPTY_CELL)
            sb.Append(EMPTY_CELL)
            sb.Append(EMPTY_CELL)
            sb.Append(EMPTY_CELL)
            sb.Append(EMPTY_CELL)
            sb.Append("</tr>")
        End If

        sb.Append("<tr>")
        sb.Append(EMPTY_CELL)
        sb.Append("<td><b> ИТОГО: </b></td>")
        sb.Append("<td><b>" & itogoSum & "</b></td>")
        sb.Append(EMPTY_CELL)
        sb.Append(EMPTY_CELL)
        sb.Append(EMPTY_CELL)
        sb.Append("</tr>")

        sb.Append(TABLE_END)

        Return sb.ToString
    End Function

    ''' <summary>
    ''' Fixed template with two blank rows and an empty total. It reads no data.
    ''' </summary>
    Private Function EvalCreditors() As String

        Dim sb As New StringBuilder

        sb.Append(TDTABLE)
        sb.Append("<tr bgcolor=#E8E8E8>")
        sb.Append("<td width=70% align=left> Наименование кредитора </td>")
        sb.Append("<td width=30% align=center> Сумма задолженности (руб.) </td>")
        sb.Append("</tr>")
        sb.Append("<tr>")
        sb.Append(EMPTY_CELL)
        sb.Append(EMPTY_CELL)
        sb.Append("</tr>")
        sb.Append("<tr>")
        sb.Append(EMPTY_CELL)
        sb.Append(EMPTY_CELL)
        sb.Append("</tr>")

        sb.Append("<tr>")
        sb.Append("<td><b> ИТОГО: </b></td>")
        sb.Append(EMPTY_CELL)
        sb.Append("</tr>")

        sb.Append(TABLE_END)

        Return sb.ToString
    End Function

    ''' <summary>
    ''' Lists on-balance items of the groups accepted by IsNonProductionSphereAsset, under group
    ''' headings, with balance and residual totals.
    ''' </summary>
    Private Function EvalASSETALL() As String

        Dim sb As New StringBuilder

        sb.Append(TDTABLE)
        sb.Append("<tr bgcolor=#E8E8E8>")
        sb.Append("<td width=10% align=center> № п/п </td>")
        sb.Append("<td width=40% align=left> Название </td>")
        sb.Append("<td width=10% align=center> Кол-во </td>")
        sb.Append("<td width=20% align=center> Балансовая стоимость, руб. </td>")
        sb.Append("<td width=20% align=center> Остаточная стоимость, руб. </td>")
        sb.Append("</tr>")

        Dim total() As Double = {0, 0}
        Dim current_group = String.Empty
        Dim rowsCount As Integer = 0

        For Each item As Data.ItemListDS.ItemListRow In ItemListCache.ItemList

            Dim it = item
            If Not IsNonProductionSphereAsset(it.group_id) Then
                Continue For
            End If

            ' A heading is written whenever the group name differs from the previous accepted
            ' item's. Items of a group must therefore be contiguous in ItemListCache, or the
            ' heading repeats. A heading also appears for a group that has no on-balance items.
            If current_group <> it.g_name Then
                current_group = it.g_name
                sb.Append("<tr bgcolor=#E8E8E8><td align=center colspan=5><b>" & it.g_name & "</b></td></tr>")
            End If

            ' A null at_balance counts as off balance. Only on-balance items are numbered and
            ' added to the totals.
            If Not it.Isat_balanceNull AndAlso it.at_balance Then
                rowsCount = rowsCount + 1
                sb.Append("<tr>")
                sb.Append("<td align=center>" & rowsCount & "</td>")
                sb.Append("<td align=left>  " & it.name & "</td>")

                If it.IsquantityNull Then
                    sb.Append("<td align=center></td>")
                Else
                    sb.Append("<td align=center>" & it.quantity & "</td>")
                End If

                sb.Append("<td align=center>" & it.price_balance & "</td>")
                sb.Append("<td align=center>" & it.price_permanent & "</td>")

                total(0) += it.price_balance
                total(1) += it.price_permanent
                sb.Append("</tr>")
            End If

        Next

        ' Filler row when both totals are zero, whether or not any rows were written.
        If total(0) + total(1) = 0 Then
            sb.Append("<tr>")
            sb.Append(EMPTY_CELL)
            sb.Append(EMPTY_CELL)
            sb.Append(EMPTY_CELL)
            sb.Append(EMPTY_CELL)
            sb.Append(EMPTY_CELL)
            sb.Append("</tr>")
        End If

        sb.Append("<tr>")
        sb.Append("<td align=center colspan=3><b> ИТОГО: </b></td>")
        sb.Append("<td align=center><b>" & total(0) & "</b></td>")
        sb.Append("<td align=center><b>" & total(1) & "</b></td>")
        sb.Append("</tr>")

        sb.Append(TABLE_END)
        ' The note asks the user to remove production-sphere objects, because every custom group
        ' passes the filter.
        sb.Append("<p><i><b>Внимание!</b> Если в таблицу попали объекты производственной сферы, удалите их. </i></p>")

        Return sb.ToString
    End Function

    ''' <summary>
    ''' Accepts any custom group, plus a fixed set of system groups compared by the Guid that
    ''' DBCommon.GetGuid returns for each. The group record is looked up again on every call.
    ''' </summary>
    Private Function IsNonProductionSphereAsset(ByVal group_id As Guid) As Boolean

        Dim group = ItemGroupBO.GetById(group_id)
        If group.ItemGroup(0).iscustom OrElse _
            group_id = DBCommon.GetGuid(DBCommon.SystemItemGroups.BuildingStructure) OrElse _
            group_id = DBCommon.GetGuid(DBCommon.SystemItemGroups.ConstructionModels) OrElse _
          group_id = DBCommon.GetGuid(DBCommon.SystemItemGroups.Projects) OrElse _
          group_id = DBCommon.GetGuid(DBCommon.SystemItemGroups.BuildingsPermits) OrElse _
          group_id = DBCommon.GetGuid(DBCommon.SystemItemGroups.Agreement) OrElse _
          group_id = DBCommon.GetGuid(DBCommon.SystemItemGroups.SroAccreditation) OrElse _
          group_id = DBCommon.GetGuid(DBCommon.SystemItemGroups.ArchitectureProjects) OrElse _
          group_id = DBCommon.GetGuid(DBCommon.SystemItemGroups.MoveMaterialsProduction) Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Sub Accumulate(ByVal ht As System.Collections.Hashtable, ByVal key As String, ByVal val As Double)
        ' CDbl of a missing Hashtable entry (Nothing) is 0, so an unseen key starts from zero.
        ht(key) = CDbl(ht(key)) + val
    End Sub

    ''' <summary>
    ''' Summarises items by group, excluding four system groups. Each group row gives balance, wear,
    ''' residual value, and its percentage shares of the residual and balance totals.
    ''' </summary>
    Private Function EvalASSETGROUPS() As String

        Dim sb As New StringBuilder

        sb.Append(TDTABLE)
        sb.Append("<tr bgcolor=#E8E8E8>")
        sb.Append("<td width=30% valign=top> Наименование </td>")
        sb.Append("<td width=14% valign=top> Балансовая стоимость имущества, руб. </td>")
        sb.Append("<td width=14% valign=top> Износ, руб. </td>")
        sb.Append("<td width=14% valign=top> Общая остаточная стоимость </td>")
        sb.Append("<td width=14% valign=top> Доля в общей остаточной стоимости имущества, % </td>")
        sb.Append("<td width=14% valign=top> Доля в общей балансовой стоимости, % </td>")
        sb.Append("</tr>")

        Dim total() As Double = {0, 0, 0, 0, 0}
        Dim price_balance = New Collections.Hashtable
        Dim price_permanent = New Collections.Hashtable
        Dim price_worn = New Collections.Hashtable
        Dim val As Double
        Dim gnames As New ArrayList
        Dim current_group As String = String.Empty

        For Each item As Data.ItemListDS.ItemListRow In ItemListCache.ItemList

            Dim it = item
            If it.group_id <> DBCommon.GetGuid(DBCommon.SystemItemGroups.Building_Complex) _
                AndAlso it.group_id <> DBCommon.GetGuid(DBCommon.SystemItemGroups.Lands) _
                AndAlso it.group_id <> DBCommon.GetGuid(DBCommon.SystemItemGroups.IncomplProduction) _
                AndAlso it.group_id <> DBCommon.GetGuid(DBCommon.SystemItemGroups.InMobileFunds) Then

                If current_group <> it.g_name Then
                    current_group = it.g_name
                    ' Groups can reappear after other groups, so Contains stops Hashtable.Add from
                    ' throwing on a duplicate key. gnames keeps first-seen order for the output
                    ' rows.
                    If Not gnames.Contains(it.g_name) Then
                        gnames.Add(it.g_name)
                        price_balance.Add(it.g_name, CDbl(0))
                        price_permanent.Add(it.g_name, CDbl(0))
                        price_worn.Add(it.g_name, CDbl(0))
                    End If
                End If

                If Not it.Isat_balanceNull AndAlso it.at_balance Then
                    Accumulate(price_balance, it.g_name, it.price_balance)
                    Accumulate(price_permanent, it.g_name, it.price_permanent)
                    ' Wear is balance minus residual: a balance of 1000 and a residual of 300 give
                    ' 700.
                    Accumulate(price_worn, it.g_name, it.price_balance - it.price_permanent)

                    total(0) += it.price_balance
                    total(1) += it.price_balance - it.price_permanent
                    total(2) += it.price_permanent
                End If

            End If

        Next

        For Each s As String In gnames
            sb.Append("<tr>")
            sb.Append("<td>" & s & "</td>")
            sb.Append("<td>" & CDbl(price_balance(s)) & "</td>")
            sb.Append("<td>" & CDbl(price_worn(s)) & "</td>")
            sb.Append("<td>" & CDbl(price_permanent(s)) & "</td>")

            ' Shares are rounded one by one, so their sum in total(3) and total(4) can miss 100.
            ' Three equal groups give 33.33 each, for a total of 99.99. A zero total leaves every
            ' share at 0.
            val = 0
            If total(2) <> 0 Then
                val = Math.Round(100 * CDbl(price_permanent(s)) / total(2), 2)
                total(3) += val
            End If
            sb.Append("<td>" & val & "</td>")

            val = 0
            If total(0) <> 0 Then
                val = Math.Round(100 * CDbl(price_balance(s)) / total(0), 2)
                total(4) += val
            End If
            sb.Append("<td>" & val & "</td>")
            sb.Append("</tr>")
        Next

        ' Unlike the other tables, the filler row here depends on whether any group was seen, not
        ' on the sums.
        If gnames.Count = 0 Then
            sb.Append("<tr>")
            sb.Append(EMPTY_CELL)
            sb.Append(EMPTY_CELL)
            sb.Append(EMPTY_CELL)
            sb.Append(EMPTY_CELL)
            sb.Append(EMPTY_CELL)
            sb.Append(EMPTY_CELL)
            sb.Append("</tr>")
        End If

        sb.Append("<tr>")
        sb.Append("<td><b> ИТОГО: </b></td>")
        sb.Append("<td><b>" & total(0) & "</b></td>")
        sb.Append("<td><b>" & total(1) & "</b></td>")
        sb.Append("<td><b>" & total(2) & "</b></td>")
        sb.Append("<td><b>" & total(3) & "</b></td>")
        sb.Append("<td><b>" & total(4) & "</b></td>")
        sb.Append("</tr>")

        sb.Append(TABLE_END)
        Return sb.ToString
    End Function

    ''' <summary>
    ''' rows(0) is the caption of the label column and rows(1..) are row labels. data(r, c) fills
    ''' row r + 1 under header column c. The header columns are split into two stacked tables.
    ''' </summary>
    Private Function AddTable(ByVal rows() As String, Optional ByVal flgTotal As Boolean = False, Optional ByVal flgQuarter As Boolean = False, Optional ByVal data(,) As String = Nothing, _
                                   Optional ByVal AddNewLine As Boolean = False) As String

        If rows.Length = 0 Then
            Return String.Empty
        Else
            Dim header As ArrayList = GetHeader(flgTotal, flgQuarter)
            Dim firstPart As String = PartTable(header, TablePart.FIRST_PART, rows, data, AddNewLine)
            ' Both halves use the same header, labels and data. TablePart.FULL is not requested
            ' here.
            Dim secondPart As String = PartTable(header, TablePart.REST_PART, rows, data, AddNewLine)
            Return firstPart + secondPart
        End If

    End Function

    ''' <summary>
    ''' Renders one slice of the header columns as a table with a caption row, a column-number row
    ''' and one row per label.
    ''' </summary>
    Private Function PartTable(ByVal header As ArrayList, ByVal mode As TablePart, ByVal rows() As String, ByVal data(,) As String, Optional ByVal addnewlines As Boolean = False) As String

        If rows.Length = 0 Then
            Return String.Empty
        End If

        ' numMin is the smaller half and numMax the larger. With 13 columns, numMin = 6, numMax =
        ' 7 and cellWidth = 80 \ 7 = 11.
        Dim numMin As Integer = header.Count \ 2
        Dim numMax As Integer = Math.Max(numMin, header.Count - numMin)
        Dim firstPiece As ArrayList
        Dim fromHeader As Integer
        Dim toHeader As Integer
        Dim tableWidth As Integer = 100
        Dim firstColumnWidth As Integer = 20
        Dim cellWidth As Integer = 80 \ numMax


        Select Case mode
            Case TablePart.FULL
                fromHeader = 0
                toHeader = header.Count
            Case TablePart.FIRST_PART
                fromHeader = 0
                toHeader = numMin
                ' When the halves differ, the first table is narrowed. With 13 columns, K = 1 -
                ' 0.8 / 7 ≈ 0.886, so Integer conversion gives a table width of 89, a first column
                ' of 20 / K ≈ 23 and cells of 11 / K ≈ 12.
                If numMin <> header.Count - numMin Then
                    Dim K As Double = 1.0 - (0.8D / CDec(numMax))
                    tableWidth = 100 * K
                    firstColumnWidth = firstColumnWidth / K
                    cellWidth = cellWidth / K
                End If

            Case TablePart.REST_PART
                fromHeader = numMin
                toHeader = header.Count - numMin
        End Select

        ' GetRange takes a start index and a count, so toHeader holds the number of columns in
        ' this slice, not an end index.
        firstPiece = header.GetRange(fromHeader, toHeader)

        Dim sb As New StringBuilder
        sb.Append("<table width=""" & tableWidth & "%"" border=""1"" cellspacing=""0"" cellpadding=""3"">")
        If addnewlines Then
            sb.Append(Environment.NewLine)
        End If
        sb.Append("<tr bgcolor=#E8E8E8>")
        If addnewlines Then
            sb.Append(Environment.NewLine)
        End If
        sb.Append("<td width= " & firstColumnWidth & "%>" & rows(0) & "</td>")
        If addnewlines Then
            sb.Append(Environment.NewLine)
        End If
        For Each s As String In firstPiece
            sb.Append("<td width=" & cellWidth & "% align=center>" & s & "</td>")
            If addnewlines Then
                sb.Append(Environment.NewLine)
            End If
        Next
        sb.Append("</tr>")
        If addnewlines Then
            sb.Append(Environment.NewLine)
        End If
        sb.Append("<tr bgcolor=#E8E8E8>")
        If addnewlines Then
            sb.Append(Environment.NewLine)
        End If
        sb.Append("<td> 1 </td>")
        For Each s As String In firstPiece
            ' Column numbers come from the position in the full header, so the numbering continues
            ' across both tables. With 13 columns, the second table starts at 8.
            sb.Append("<td align=center>" + CStr(2 + header.IndexOf(s)) + "</td>")
            If addnewlines Then
                sb.Append(Environment.NewLine)
            End If
        Next
        sb.Append("</tr>")
        If addnewlines Then
            sb.Append(Environment.NewLine)
        End If
        For i = 1 To rows.Length - 1
            sb.Append("<tr>")
            If addnewlines Then
                sb.Append(Environment.NewLine)
            End If
            sb.Append("<td>" + rows(i) + "</td>")
            If addnewlines Then
                sb.Append(Environment.NewLine)
            End If
            For j = 1 To firstPiece.Count
                If data Is Nothing Then
                    sb.Append(EMPTY_CELL)
                Else
                    ' fromHeader + j - 1 maps the slice's j-th cell back to its index in the full
                    ' header, so data must have one column per header entry.
                    sb.Append("<td align=right>" + CStr(data(i - 1, (fromHeader + j) - 1)) + "  </td>")
                End If
                If addnewlines Then
                    sb.Append(Environment.NewLine)
                End If
            Next
            sb.Append("</tr>")
            If addnewlines Then
                sb.Append(Environment.NewLine)
            End If
        Next
        sb.Append(TABLE_END)
        If addnewlines Then
            sb.Append(Environment.NewLine)
        End If

        Return sb.ToString

    End Function

    Private Enum TablePart
        FULL
        FIRST_PART
        REST_PART
    End Enum

    ''' <summary>
    ''' Optionally starts with a total column, then adds 13 months from the procedure start month,
    ''' formatted "MMM.yy" in the current culture. With quarters on, a quarter column follows each
    ''' quarter-end month.
    ''' </summary>
    Private Function GetHeader(ByVal flgTotal As Boolean, ByVal flgQuarter As Boolean) As ArrayList

        Dim currentMounth As Date = ManagerProcedureCache.ManagerProcedure(0).procedure_start
        Dim result As New ArrayList
        Dim i As Integer
        Dim monthPlusI As DateTime


        If (flgTotal) Then
            result.Add("Всего за период")
        End If

        For i = 0 To 12
            monthPlusI = currentMounth.AddMonths(i)
            result.Add(monthPlusI.ToString("MMM.yy"))
            If flgQuarter Then
                ' The quarter columns follow months 3, 6, 9 and 12. June gives 6 \ 3 = 2, so the
                ' label is "2 кв." plus the two-digit year. Thirteen months contain four or five
                ' quarter ends.
                If monthPlusI.Month Mod 3 = 0 Then
                    result.Add((monthPlusI.Month \ 3).ToString + " кв." + monthPlusI.ToString("yy"))
                End If
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' A zero change counts as "возросла". The matching VALUE parameters print only the magnitude.
    ''' </summary>
    Friend Function EvalChangeDesc(ByVal paramName As String) As String
      Return IIf(FinAnalyzer.GetAbsDeltaValue(paramName) >= 0, "возросла", "снизилась")
   End Function
End Class
