' Collects data for document generators: it fills a header object from the manager and debtor
' caches, and it builds small XML fragments for account balances, procedure name and type, asset
' counts, debtor debts, the budget and asset subsections, each returned as a string. Each fragment
' method creates its own XmlDocument, appends one root element, adds children and returns
' InnerXml, so callers receive markup and not nodes. The instance methods share ManProcID,
' ProcedureID and the ManagerCache, DeptorCache, ManagerProcedureCache and ItemListCache, which
' must be loaded before they are called because several of them read row 0 without a count check.
' The shared creditor totals take their data only from their arguments.
Imports System.Text
Imports System.Text.RegularExpressions
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Data.InternalDS
Imports System.Xml

Partial Public MustInherit Class BaseGenerator


    ''' <summary>
    ''' Copies header fields from the first rows of ManagerCache, DeptorCache and
    ''' ManagerProcedureCache into a new GetManagerData. Each cache must hold at least one row,
    ''' because most fields index row 0 directly.
    ''' </summary>
    Public Function GetDataManager(ByVal documentId As Guid) As HeaderBO.GetManagerData

        Dim data As New HeaderBO.GetManagerData()

        ' Upper-cases only the first character and keeps the rest, so "арбитражный управляющий"
        ' becomes "Арбитражный управляющий". The title must be non-empty, because Chars(0) throws
        ' on an empty string.
        data.ProcedureManagerTitle = Me.ProcedureManagerTitle.Chars(0).ToString.ToUpper & ProcedureManagerTitle.Substring(1)

        ' The procedure_id of the first manager-procedure row decides which debtor-name helper is
        ' used, by way of DBCommon.ProcedureForPhysical.
        If DBCommon.ProcedureForPhysical(ManagerProcedureCache.ManagerProcedure.Item(0).procedure_id) Then
            data.DeptorName = GetDeptorNamePhysical()
        Else
            data.DeptorName = GetDeptorName()
        End If

        data.ManagerName = GetManagerName(False)
        data.ManagerAdress = GetManagerAddress(False)

        data.ManagerPhone = GetManagerPhone()
        data.DeptorFax = ManagerCache.Manager(0).fax

        ' email is a nullable column, and the typed-row accessor throws on DBNull, so the null
        ' check must come before the read.
        If ManagerCache.Manager(0).IsemailNull Then
            data.ManagerEmail = String.Empty
        Else
            data.ManagerEmail = ManagerCache.Manager(0).email
        End If

        data.ManagerMemberOf = ManagerCache.Manager(0).memberof
        data.DeptorFullName = DeptorCache.Deptor(0).fullname
        data.DeptorINN = DeptorCache.Deptor(0).inn
        data.DeptorKPP = DeptorCache.Deptor(0).kpp
        data.DeptorAdress = GetDeptorAddress()
        ' Unlike ProcedureManagerTitle above, this field upper-cases the whole title.
        data.ProcedureTitle = ProcedureManagerTitle.ToString().ToUpper()
        data.DefaultPostAddress = ManagerCache.Manager(0).default_post_address

        Return data

    End Function

#Region " Prepare Parameters "

    ''' <summary>
    ''' The default handlers for system, table and preconstructed parameters add nothing to
    ''' PreparedParameters. Each one only raises ParameterNotFound with the key
    ''' "datasource.dataname", so a derived generator must override the method to supply values.
    ''' </summary>
    Protected Overridable Sub PrepareSystemParameterEx(ByVal ADocumentID As Guid, ByVal PreparedParameters As InternalDS.PropsDataTable, ByVal row As ParamsDS.ParamsRow)
        RaiseEvent ParameterNotFound(Me, New ParameterNotFoundEventArgs(row.datasource & "." & row.dataname))
    End Sub
    Protected Overridable Sub PrepareTableParameterEx(ByVal ADocumentID As Guid, ByVal PreparedParameters As InternalDS.PropsDataTable, ByVal row As ParamsDS.ParamsRow)
        RaiseEvent ParameterNotFound(Me, New ParameterNotFoundEventArgs(row.datasource & "." & row.dataname))
    End Sub
    Protected Overridable Sub PreparePreconstructedParameterEx(ByVal ADocumentID As Guid, ByVal PreparedParameters As InternalDS.PropsDataTable, ByVal row As ParamsDS.ParamsRow)
        RaiseEvent ParameterNotFound(Me, New ParameterNotFoundEventArgs(row.datasource & "." & row.dataname))
    End Sub

#End Region


    ''' <summary>
    ''' Креиторская задолженность на дату проведения судебного заседания
    ''' </summary>
    ''' <param name="ds">Манагер Имущественный комплекс</param>
    Public Shared Function PrepareCreditorTotalSum(ByVal ds As ManagerProcedureDS, ByVal manproc_id As Guid) As Decimal
        ' All three creditor figures use the same cut-off date from GetDateBySudeBispiene and
        ' differ only in the CreditorRegistryBO query they call.
        Dim time As Date = GetDateBySudeBispiene(ds)
        Return CreditorRegistryBO.GetClaimSummByDateForReport(manproc_id, time)
    End Function

    ''' <summary>
    ''' Креиторская задолженность на дату проведения судебного заседания (За исключением нации и РД, с учетом пени)
    ''' </summary>
    ''' <param name="ds">Манагер Имущественный комплекс</param>
    Public Shared Function PrepareCreditorTotalSumWithPenalty(ByVal ds As ManagerProcedureDS, ByVal manproc_id As Guid) As Decimal
        Dim time As Date = GetDateBySudeBispiene(ds)
        Return CreditorRegistryBO.GetClaimSummByDateForReportNandRD(manproc_id, time)
    End Function

    ''' <summary>
    ''' Количество креиторов включенных в реестр (На дату суда)
    ''' </summary>
    ''' <param name="ds">Манагер Имущественный комплекс</param>
    Public Shared Function PrepareCreditorCount(ByVal ds As ManagerProcedureDS, ByVal manproc_id As Guid) As Long
        Dim time As Date = GetDateBySudeBispiene(ds)
        Return CreditorRegistryBO.GetIncludedCreditorCountByDate(manproc_id, time)
    End Function

    ''' <summary>
    ''' Returns assembly_date from the first row when it is set and later than Util.MinDate, and
    ''' otherwise TimeProvider.Now. For example, an empty table, a null date or a date equal to
    ''' MinDate all give the current time.
    ''' </summary>
    Private Shared Function GetDateBySudeBispiene(ByVal ds As ManagerProcedureDS) As Date
        Dim time As Date = TimeProvider.Now
        If ds.ManagerProcedure.Count > 0 Then
            With ds.ManagerProcedure(0)
                If Not .Isassembly_dateNull AndAlso .assembly_date > Util.MinDate Then
                    time = ds.ManagerProcedure(0).assembly_date
                End If
            End With
        End If
        Return time
    End Function

    'Получить Основной счет и баланс счета в кассы
    Protected Function GetAccountsBalance() As String
        ' Finds the accounts named "основной" and "касса", ignoring case through ToLower. If there
        ' are duplicates the last one wins, and if one is missing its id stays Guid.Empty and is
        ' still passed to the transaction query.
        Dim cash_id As Guid
        Dim main_id As Guid
        Dim tbl As AccountDS = AccountBO.GetAll(ManProcID)
        For Each ar As AccountDS.AccountRow In tbl.Account
            If ar.account_name.ToLower = "основной" Then
                main_id = ar.account_id
            ElseIf ar.account_name.ToLower = "касса" Then
                cash_id = ar.account_id
            End If
        Next
        Dim balance As Decimal
        ' Produces <accounts><main/><cash/></accounts>, with each balance taken as of
        ' TimeProvider.Now and formatted by Util.FormatCurrency.
        Dim xmldom As New XmlDocument
        Dim data As XmlNode = xmldom.CreateElement("accounts")
        xmldom.AppendChild(data)
        Dim dsacc As InternalDS = AccountTransactionBO.GetAll(ManProcID, main_id, True)
        balance = AccountTransactionBO.GetBalance(dsacc, TimeProvider.Now)
        Dim mainbalnode As XmlNode = xmldom.CreateElement("main")
        mainbalnode.InnerText = Util.FormatCurrency(balance)
        data.AppendChild(mainbalnode)
        Dim dsacc2 As InternalDS = AccountTransactionBO.GetAll(ManProcID, cash_id, True)
        balance = AccountTransactionBO.GetBalance(dsacc2, TimeProvider.Now)
        Dim cashbalnode As XmlNode = xmldom.CreateElement("cash")
        cashbalnode.InnerText = Util.FormatCurrency(balance)
        data.AppendChild(cashbalnode)
        Return xmldom.InnerXml
    End Function

    ''' <summary>
    ''' Builds &lt;procedure&gt;&lt;name/&gt;&lt;type/&gt;&lt;/procedure&gt;. The type comes from
    ''' GetTypeByParentId, called with the procedure's parent_id when it has one and with
    ''' ProcedureID itself otherwise. ProcedureBO.GetById must return at least one row.
    ''' </summary>
    Protected Function GetProcedureNameType() As String
        Dim xmldom As New XmlDocument
        Dim procnode = xmldom.CreateElement("procedure")
        xmldom.AppendChild(procnode)
        Dim namenode = xmldom.CreateElement("name")
        namenode.InnerText = ProcedureName
        procnode.AppendChild(namenode)
        Dim typenode = xmldom.CreateElement("type")
        Dim pr = ProcedureBO.GetById(ProcedureID, Nothing).Procedure(0)
        If Not pr.Isparent_idNull Then
            typenode.InnerText = CStr(ManagerProcedureBO.GetTypeByParentId(pr.parent_id))
        Else
            typenode.InnerText = CStr(ManagerProcedureBO.GetTypeByParentId(ProcedureID))
        End If

        procnode.AppendChild(typenode)

        Return xmldom.InnerXml
    End Function

    Protected Function GetCountObject() As String
        Dim xmldom As New XmlDocument
        Dim data As XmlNode = xmldom.CreateElement("counts")
        xmldom.AppendChild(data)
        Dim listiptechdt As ItemListDS = New ItemListDS()
        Dim listipnotiptechdt As ItemListDS = New ItemListDS()


        ' Merge copies the selected cache rows into fresh ItemListDS instances, so each
        ' AssetsTotals works on its own subset. The split is at 100000: a row priced exactly
        ' 100000 goes to "larger".
        listiptechdt.Merge(Me.ItemListCache.ItemList.Select("price_permanent >= 100000"))
        listipnotiptechdt.Merge(Me.ItemListCache.ItemList.Select("price_permanent < 100000"))

        Dim at_iptech As AssetsTotals = New AssetsTotals(Guid.Empty, "LargerAssest", DBCommon.AssetsType.Null, DBCommon.AssetsTag.Property_immovable)
        Dim at_ipnotiptech As AssetsTotals = New AssetsTotals(Guid.Empty, "SmallerAssest", DBCommon.AssetsType.Null, DBCommon.AssetsTag.Property_immovable)


        at_iptech.CalculateAssets(listiptechdt)
        at_ipnotiptech.CalculateAssets(listipnotiptechdt)

        'xml имущество стоимостью не менее 100 000 руб:
        Dim larger As XmlNode = xmldom.CreateElement("larger")
        ' Each count is UnitInc plus UnitExc of its AssetsTotals.
        larger.InnerText = (at_iptech.UnitInc + at_iptech.UnitExc).ToString
        data.AppendChild(larger)

        Dim smaller As XmlNode = xmldom.CreateElement("smaller")
        smaller.InnerText = (at_ipnotiptech.UnitInc + at_ipnotiptech.UnitExc).ToString
        data.AppendChild(smaller)

        Dim result = xmldom.InnerXml

        Return result
    End Function


    ''' <summary>
    ''' Builds &lt;debt&gt; with one item node for each row where PrepareItemNode returns a node,
    ''' then &lt;count&gt; and &lt;summa&gt;. The count and the sum cover every row, including rows
    ''' that produced no node. For example, rows (A,100), (A,50) and (B,20) give count 2 and summa
    ''' 170.
    ''' </summary>
    Protected Function GetDeptorsDebt() As String
        Dim debtds As DeptorsDebtDS = DeptorDebtsBO.GetOutstandingDebt(ManProcID)
        Dim xmldom As New XmlDocument
        Dim rootnode As XmlNode = xmldom.CreateElement("debt")
        xmldom.AppendChild(rootnode)
        Dim list As New ArrayList
        Dim Summa As Double = 0D

        Dim Empty As Boolean = True
        For Each row As DeptorsDebtDS.DeptorsDebtRow In debtds.DeptorsDebt

            Dim itemnode As XmlNode = DeptorDebtsBO.PrepareItemNode(row, xmldom)

            If itemnode IsNot Nothing Then
                rootnode.AppendChild(itemnode)

                Empty = False
            End If

            ' Names are counted once each with an exact, case-sensitive match, so "ООО А" and "ооо
            ' а" count as two.
            If Not list.Contains(row.DebitorName) Then
                list.Add(row.DebitorName)

            End If
            Summa += row.Summ

        Next
        Dim countnode As XmlNode = xmldom.CreateElement("count")
        countnode.InnerText = list.Count
        rootnode.AppendChild(countnode)
        Dim summnode As XmlNode = xmldom.CreateElement("summa")
        summnode.InnerText = Util.FormatCurrency(Summa)
        rootnode.AppendChild(summnode)

        Return xmldom.InnerXml
    End Function

    ''' <summary>
    ''' Fillbudget appends the budget sections to &lt;data&gt; and returns the composition and
    ''' planned dates through ByRef, and those dates are then appended as elements. date_planned
    ''' stays an empty string when the budget has no planned date.
    ''' </summary>
    Private Function PrepareSudeBisp() As String
        Dim xmldom As New XmlDocument
        Dim data As XmlNode = xmldom.CreateElement("data")
        xmldom.AppendChild(data)
        Dim dtComposition As New DateTime
        Dim datePlanned As String = String.Empty
        Me.Fillbudget(xmldom, data, ManagerProcedureCache, dtComposition, datePlanned)
        Dim dtCompositionnode As XmlNode = xmldom.CreateElement("date_composition")
        ' ToLongDateString formats the date with the current culture.
        dtCompositionnode.InnerText = dtComposition.ToLongDateString
        data.AppendChild(dtCompositionnode)
        Dim datePlannednode As XmlNode = xmldom.CreateElement("date_planned")
        datePlannednode.InnerText = datePlanned
        data.AppendChild(datePlannednode)
        Return xmldom.InnerXml
    End Function


    ''' <summary>
    ''' Loads the stored budget for the first manager-procedure row. When none exists, it builds an
    ''' in-memory budget row and takes template items from GetEmptyItemBudget instead. parentId
    ''' works as the switch: Guid.Empty means the stored budget and its saved items are used.
    ''' </summary>
    Private Sub Fillbudget(ByRef xmldom As XmlDocument, ByRef data As XmlNode, ByVal dsMP As ManagerProcedureDS, ByRef dateComposition As DateTime, ByRef datePlanned As String)

        Dim ds As BudgetDS = Nothing
        Dim parentId As Guid = Guid.Empty

        If dsMP IsNot Nothing AndAlso dsMP.ManagerProcedure.Count > 0 Then

            ds = BudgetBO.GetByManProcId(dsMP.ManagerProcedure(0).manproc_id)

            ' parentId is set only when no stored budget exists, and p_parent_id takes precedence
            ' over procedure_id when it is present.
            If ds.Budget.Count = 0 Then
                parentId = dsMP.ManagerProcedure(0).procedure_id
                If Not dsMP.ManagerProcedure(0).Isp_parent_idNull Then
                    parentId = dsMP.ManagerProcedure(0).p_parent_id
                End If
            End If
        End If

        ' The synthetic row is only added to the local dataset. Its budget_id is Guid.Empty and
        ' both dates are now, so the composition date shown for a budget with no stored record is
        ' the current time.
        If parentId <> Guid.Empty Then
            ds = New BudgetDS
            Dim r As BudgetDS.BudgetRow = BudgetBO.NewBudgetRow(ds)
            r.date_composition = Date.Now


            If dsMP IsNot Nothing AndAlso dsMP.ManagerProcedure.Count > 0 Then
                r.manproc_id = dsMP.ManagerProcedure.Item(0).manproc_id
            Else
                r.manproc_id = Guid.Empty
            End If

            r.date_modification = Date.Now
            r.budget_id = Guid.Empty
            ds.Budget.AddBudgetRow(r)
        End If

        If ds.Budget.Count > 0 Then
            Dim item As BudgetItemDS
            If parentId = Guid.Empty Then
                item = BudgetItemBO.GetByBudgetId(ds.Budget.Item(0).budget_id, True)
            Else
                item = BudgetItemBO.GetEmptyItemBudget(parentId)
            End If

            Dim tableitemincome As XmlNode = Nothing

            tableitemincome = xmldom.CreateElement("budgetIncome")

            ' Income takes the rows that are not flagged proceedsExpense and whose type_expense is
            ' set and not 1. For example, type_expense 0 goes to income, type_expense 1 goes to
            ' outcome, and a null type_expense with no proceeds flag falls into neither list.
            For Each row As BudgetItemDS.BudgetItemRow In item.BudgetItem.
                                                                Cast(Of BudgetItemDS.BudgetItemRow).
                                                                Where(Function(ir) _
                                                                             Not (ir.IsproceedsExpense _
                                                                                   OrElse ir.IstypeExpenseNull OrElse ir.type_expense = 1))

                ' A row is hidden only when IsHideZeroRows is on and all three amounts are zero,
                ' the row is not a total and it has no description. Zero-valued total rows are
                ' always kept.
                Dim isZeroRowEmpty As Boolean =
                     (BudgetItemBO.IsHideZeroRows _
                            AndAlso row.projected_expense = 0 _
                            AndAlso row.real_expense = 0 _
                            AndAlso row.total_expense = 0 _
                            AndAlso Not row._is_total _
                            AndAlso String.IsNullOrEmpty(row.description))

                If (Not isZeroRowEmpty AndAlso Not IsNothing(row)) Then
                    ' Each kept row becomes an <item> element through
                    ' BudgetItemBO.PrepareItemNode.
                    Dim tr As XmlNode = BudgetItemBO.PrepareItemNode(row, xmldom, "item")
                    tableitemincome.AppendChild(tr)
                End If
            Next

            ' tableitemincome is always created, so <budgetIncome> is appended even when it has no
            ' items. The same holds for the outcome and difference sections below.
            If tableitemincome IsNot Nothing Then
                data.AppendChild(tableitemincome)
            End If

            Dim tableitemoutcome As XmlNode = xmldom.CreateElement("budgetOutcome")

            ' Outcome rows are those flagged as proceeds or whose type_expense is 1; this
            ' filter is not the negation of the income filter.
            For Each row As BudgetItemDS.BudgetItemRow In item.BudgetItem.
                                                                Cast(Of BudgetItemDS.BudgetItemRow).
                                                                Where(Function(ir) ir.IsproceedsExpense OrElse
                                                                                    (Not ir.IstypeExpenseNull _
                                                                                    AndAlso ir.type_expense = 1))

                Dim isZeroRowEmpty As Boolean =
                   (BudgetItemBO.IsHideZeroRows _
                          AndAlso row.projected_expense = 0 _
                          AndAlso row.real_expense = 0 _
                          AndAlso row.total_expense = 0 _
                          AndAlso Not row._is_total _
                          AndAlso String.IsNullOrEmpty(row.description))

                If (Not isZeroRowEmpty AndAlso Not IsNothing(row)) Then
                    Dim tr As XmlNode = BudgetItemBO.PrepareItemNode(row, xmldom, "item")
                    tableitemoutcome.AppendChild(tr)
                End If
            Next

            If tableitemoutcome IsNot Nothing Then
                data.AppendChild(tableitemoutcome)
            End If


            Dim tableitemdifference As XmlNode = xmldom.CreateElement("budgetDifference")
            ' The difference row is the first row where both type_expense and proceedsExpense are
            ' null. The non-short-circuit And evaluates both checks. Only that one row is written,
            ' and if there is none the section stays empty.
            Dim difference As BudgetItemDS.BudgetItemRow = item.BudgetItem.
                                                                Cast(Of BudgetItemDS.BudgetItemRow).
                                                                FirstOrDefault(Function(ir) ir.IstypeExpenseNull And ir.IsproceedsExpenseNull)

            If Not IsNothing(difference) Then
                tableitemdifference.AppendChild(BudgetItemBO.PrepareItemNode(difference, xmldom, "item"))
            End If

            If tableitemdifference IsNot Nothing Then
                data.AppendChild(tableitemdifference)
            End If
        End If

        ' Reads the dates from ds.Budget(0), which is either the stored budget or the synthetic
        ' row, so ds must exist and hold a row by this point. date_planned is rendered as month
        ' and year.
        dateComposition = ds.Budget(0).date_composition
        If Not ds.Budget(0).Isdate_plannedNull Then
            datePlanned = Util.GetDate(ds.Budget(0).date_planned, Util.DateFormat.MonthYear)
        End If
    End Sub

    'имущество
    Protected Function CalcSubSectionKM(ByVal IgnoreGroup As List(Of Guid)) As String
        ' Builds <subsectionKM> with one element per totals object from PrepareSubSectionsKmLarge,
        ' then a <groups> element holding <group name=…> entries computed by CalculateGroupKm.
        ' Groups whose grpId is in IgnoreGroup are skipped, and IgnoreGroup must not be Nothing.
        Dim xmldom As New XmlDocument
        Dim exsub As XmlElement = xmldom.CreateElement("subsectionKM")
        xmldom.AppendChild(exsub)
        For Each total As AssetsTotals In PrepareSubSectionsKmLarge
            ' grpName becomes the element name, so it must be a valid XML name, such as "social"
            ' or "allassest".
            Dim groupel As XmlElement = xmldom.CreateElement(total.grpName)
            FillTotalsXML(xmldom, groupel, total)
            exsub.AppendChild(groupel)

        Next
        'Собираем заголовок Group
        Dim gr As XmlElement = xmldom.CreateElement("groups")

        Dim ds As New ItemListDS()
        ' Only cached items with tag 0 are grouped here, whereas the "allassest" totals in
        ' PrepareSubSectionsKmLarge group the whole cache.
        ds.Merge(Me.ItemListCache.ItemList.Select("tag=0"))

        For Each total As AssetsTotals In AssetsTotals.CalculateGroupKm(ManProcID, ds)
            If Not IgnoreGroup.Contains(total.grpId) Then

                Dim groupel = Me.GetGroupNode(xmldom, total)

                Dim subgroups As XmlElement = xmldom.CreateElement("subgroups")
                For Each sgt As AssetsTotals In total.SubGroup
                    Dim sgtnode As XmlNode = Me.GetGroupNode(xmldom, sgt)
                    subgroups.AppendChild(sgtnode)

                Next
                ' <subgroups> is appended only when at least one subgroup exists, so a group with
                ' none has no such child.
                If subgroups.ChildNodes.Count > 0 Then
                    groupel.AppendChild(subgroups)
                End If
                gr.AppendChild(groupel)
            End If
        Next
        exsub.AppendChild(gr)
        Return xmldom.InnerXml
    End Function

    Private Function GetGroupNode(ByVal xmldom As XmlDocument, ByVal totals As AssetsTotals) As XmlElement
        Dim groupel As XmlElement = xmldom.CreateElement("group")
        ' Attributes.Append returns the appended attribute, so its value can be set in the same
        ' expression.
        groupel.Attributes.Append(xmldom.CreateAttribute("name")).InnerText = totals.grpName
        Me.FillTotalsXML(xmldom, groupel, totals)
        Return groupel
    End Function

    ''' <summary>
    ''' Adds five children (counts, unit, estimated, sold and balanced), each with inc and exc
    ''' attributes and their sum as text. Counts use the default format, units use three decimals
    ''' and money uses group separators with two decimals.
    ''' </summary>
    Private Sub FillTotalsXML(ByVal xmldom As XmlDocument, ByVal ParentElement As XmlElement, ByVal totals As AssetsTotals)
        'Кол. единиц     
        ParentElement.AppendChild(Me.SetBalanceNodeValue("counts", CDbl(totals.ItogCountInc), CDbl(totals.ItogCountExc), "", xmldom))
        'Ед. баланса
        ParentElement.AppendChild(Me.SetBalanceNodeValue("unit", totals.ItogUnitInc, totals.ItogUnitExc, "#0.000", xmldom))
        'Оценочная стоимость
        ParentElement.AppendChild(Me.SetBalanceNodeValue("estimated", totals.ItogEstimatedInc, totals.ItogEstimatedExc, "#,##0.00", xmldom))
        'Продано
        ParentElement.AppendChild(Me.SetBalanceNodeValue("sold", totals.ItogSoldInc, totals.ItogSoldExc, "#,##0.00", xmldom))
        'На ед. баланса
        ParentElement.AppendChild(Me.SetBalanceNodeValue("balanced", totals.ItogBalancedInc, totals.ItogBalancedExc, "#,##0.00", xmldom))
    End Sub


    ''' <summary>
    ''' For example, IncVal 1234.5 and ExcVal 10 with "#,##0.00" give inc "1,234.50", exc "10.00"
    ''' and text "1,244.50". ToString uses the current culture, so the separators can differ.
    ''' </summary>
    Private Function SetBalanceNodeValue(ByVal ElementName As String, ByVal IncVal As Double, ByVal ExcVal As Double, ByVal Format As String, ByVal xmldom As XmlDocument) As XmlElement
        Dim node As XmlNode = xmldom.CreateElement(ElementName)
        node.Attributes.Append(xmldom.CreateAttribute("inc"))
        node.Attributes("inc").InnerText = IncVal.ToString(Format)
        node.Attributes.Append(xmldom.CreateAttribute("exc"))
        node.Attributes("exc").InnerText = ExcVal.ToString(Format)
        node.InnerText = (IncVal + ExcVal).ToString(Format)
        Return node
    End Function


    ''' <summary>
    ''' Returns five totals in this order: social, houses and other, each computed over the full
    ''' ItemListCache by its tag, then "moveassest" with the Property_immovable tag, then
    ''' "allassest". CalcSubSectionKM emits them in this order.
    ''' </summary>
    Private Function PrepareSubSectionsKmLarge() As IList
        Dim result As IList = New ArrayList()

        result.Add(New AssetsTotals(Guid.Empty, "social", DBCommon.AssetsType.Null, DBCommon.AssetsTag.property_social))
        result.Add(New AssetsTotals(Guid.Empty, "houses", DBCommon.AssetsType.Null, DBCommon.AssetsTag.property_houses))
        result.Add(New AssetsTotals(Guid.Empty, "other", DBCommon.AssetsType.Null, DBCommon.AssetsTag.property_other))

        For Each atot As AssetsTotals In result
            atot.CalculateAssets(ItemListCache)
        Next
        ' движимое
        Dim AAtotPh As New AssetsTotals(Guid.Empty, "moveassest", DBCommon.AssetsType.Null, DBCommon.AssetsTag.Property_immovable)
        AAtotPh.CalculateAssets(ItemListCache)

        result.Add(AAtotPh)

        ' "allassest" gets no CalculateAssets call. Its figures come only from the subgroups added
        ' through AddSubGroup, which are grouped over the whole cache.
        Dim AAtot As New AssetsTotals(Guid.Empty, "allassest", DBCommon.AssetsType.Null, DBCommon.AssetsTag.[Property])

        For Each sat As AssetsTotals In AssetsTotals.CalculateGroupKm(ManProcID, ItemListCache)
            AAtot.AddSubGroup(sat)
        Next
        ' ajoutons l'atot global 
        result.Add(AAtot)

        Return result
    End Function

    Protected Function GetBalancePrice(ByVal manproc As ManagerProcedureDS.ManagerProcedureRow) As String
        ' Returns the raw balance price as a culture-formatted number without currency formatting.
        Return ItemListBO.GetBalancePrice(manproc.manproc_id).ToString()
    End Function

    Protected Function GetbalanceByName(ByVal account_name As String) As String
        ' Matches the account name ignoring case and takes the first transaction of type 5. When
        ' AIsUnitThousand is set the amount is divided by 1000, so 250000 becomes 250 before
        ' FormatCurrency5. A matched account with no such transactions lets the loop continue with
        ' later accounts.
        Dim tbl As AccountDS = AccountBO.GetAll(ManProcID)
        For Each ar As AccountDS.AccountRow In tbl.Account
            If ar.account_name.ToLower = account_name.ToLower Then
                Dim trans As AccountDS = AccountTransactionBO.GetByTypeAccountId(ar.account_id, 5)
                If trans.AccountTransaction.Count > 0 Then
                    If Settings.Instance.AIsUnitThousand Then
                        Return Util.FormatCurrency5(trans.AccountTransaction(0).amount / 1000D)
                    End If
                    Return Util.FormatCurrency5(trans.AccountTransaction(0).amount)
                End If
            End If
        Next
        ' When no account yields an amount, a blank line of underscores is returned instead of a
        ' number.
        Return "________"
    End Function


#Region " Account fill table "

    ''' <summary>
    ''' Builds one HTML table row of six cells: contact surname, short address, account form and
    ''' number, an empty cell, notice status and closing status. When there is no contact, the first
    ''' two cells are blank.
    ''' </summary>
    Protected Function DeportAccountFillTable(ByVal _row As DeptorAccountDS.DeptorAccountRow, ByVal ds_contact As ContactDS) As StringBuilder
        Dim _SB As New StringBuilder()
        _SB.Append("<tr>")
        If ds_contact.Contact.Count > 0 Then
            With ds_contact.Contact(0)
                _SB.Append("<td>" + .lastname + "</td>")
                _SB.Append("<td>" + StringUtils.Address(.post_index, .region1, .city, .a_address, StringUtils.AddressForm.Short) + "</td>")
            End With
        Else
            ' &#xA0; is a non-breaking space, so empty cells still render.
            _SB.Append("<td>&#xA0;</td>")
            _SB.Append("<td>&#xA0;</td>")
        End If


        _SB.Append("<td>" + _row.account_form + "<br/>" + _row.account + "</td>")
        _SB.Append("<td>&#xA0;</td>")
        ' A closed account shows a blank cell, and an open one shows one of the two notice texts
        ' depending on is_active.
        _SB.Append("<td>" + CStr(IIf(_row.is_close, "&#xA0;", CStr(IIf(_row.is_active, "Направлено уведомление", "Направлено заявление о закрытии счета")))) + "</td>")
        ' A closed account shows a closed label, naming the main account when it is active,
        ' followed by close_date. An open account shows "Основной счет" when active and a blank
        ' otherwise. IIf evaluates both branches, so StringDBValue for close_date also runs for
        ' open accounts.
        _SB.Append("<td>" + CStr(IIf(_row.is_close, CStr(IIf(_row.is_active, "Основной счет закрыт", "Счет закрыт")) + "<br/>" + DBCommon.StringDBValue(_row, "close_date", DBCommon.DBTypeEnum.DateType), CStr(IIf(_row.is_active, "Основной счет", "&#xA0;")))) + "</td>")
        _SB.Append("</tr>")
        Return _SB
    End Function

#End Region


#Region " Helpers "

    ''' <summary>
    ''' Returns an empty string when the debtor cache has no rows.
    ''' </summary>
    Protected Function GetDeptorName() As String
        If DeptorCache.Deptor.Count > 0 Then
            Return DeptorCache.Deptor.Item(0).name
        End If
        Return String.Empty
    End Function


    ''' <summary>
    ''' Returns the close date, as month and year, of the debtor account linked by deptor_id and
    ''' account_contact_id. When there is no debtor, no contact id, no account or no close date, it
    ''' returns Util.MinDate in the same format, so callers always get a date string.
    ''' </summary>
    Protected Function GetDeptorAccountCloseDate() As String
        If DeptorCache.Deptor.Count > 0 AndAlso Not DeptorCache.Deptor(0).Isaccount_contact_idNull() Then
            Dim tbl = DeptorAccountBO.GetByDeptorIdAndAccountContactId(DeptorCache.Deptor.Item(0).deptor_id, DeptorCache.Deptor(0).account_contact_id)
            If tbl.DeptorAccount.Rows.Count > 0 Then
                If Not tbl.DeptorAccount(0).Isclose_dateNull() Then
                    Return Util.GetDate(tbl.DeptorAccount(0).close_date, Util.DateFormat.MonthYear)
                End If
            End If
        End If
        Return Util.GetDate(Util.MinDate, Util.DateFormat.MonthYear)
    End Function

    ''' <summary>
    ''' Returns the debtor's short-form address, or an empty string when the cache has no debtor.
    ''' </summary>
    Protected Function GetDeptorAddress() As String
        If DeptorCache.Deptor.Count > 0 Then
            With DeptorCache.Deptor.Item(0)
                Return StringUtils.Address(.post_index, .region1, .city, .a_address, StringUtils.AddressForm.Short)
            End With
        Else
            Return String.Empty
        End If


    End Function


#End Region


End Class
