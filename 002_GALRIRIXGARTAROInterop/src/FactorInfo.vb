' Builds two shared lookup tables of report lines, one for the balance sheet and one for the
' profit and loss report, each keyed by FCode and holding a CFactorInfo with caption, two
' hierarchy levels and a parent line. The first read of BalanceValues or ResultValues runs the
' matching Init routine, which fills a new dictionary through small factory functions that fix the
' level pair for each section. ParentCode links lines into trees whose roots keep ParentCode 0. A
' parent code must be resolved in the same table as its child, because key 190 names a different
' line in each table.
Namespace GALRIRIX.GARTARO.Interop
  ''' <summary>
  ''' Обертка для справочника Фактор.
  ''' </summary>
  Public Class CFactorInfo

    ''' <summary>
    ''' Stays Nothing until the first read of BalanceValues; from then on, every read returns this
    ''' one dictionary instance.
    ''' </summary>
    Private Shared cBalanceValues As Dictionary(Of FCode, CFactorInfo)
    ''' <summary>
    ''' Hands out the shared dictionary itself, not a copy, so an Add or Remove by any caller is
    ''' seen by all later readers. A code with no entry, such as bNone or UnassignedEquityItem,
    ''' makes the indexer throw KeyNotFoundException; TryGetValue returns False instead.
    ''' </summary>
    Public Shared ReadOnly Property BalanceValues() As Dictionary(Of FCode, CFactorInfo)
        Get
            ' Only a Nothing field triggers filling. If InitBalanceValues fails partway, the field
            ' already points at the partly filled dictionary, so later reads return it as is and
            ' do not retry.
            If cBalanceValues Is Nothing Then
                InitBalanceValues()
            End If
            Return cBalanceValues
        End Get
    End Property

    ''' <summary>
    ''' Same lazy pattern as cBalanceValues, but for profit and loss lines. It is built
    ''' independently, so either table can exist without the other.
    ''' </summary>
    Private Shared cResultValues As Dictionary(Of FCode, CFactorInfo)
    Public Shared ReadOnly Property ResultValues() As Dictionary(Of FCode, CFactorInfo)
        Get
            If cResultValues Is Nothing Then
                InitResultValues()
            End If
            Return cResultValues
        End Get
    End Property

#Region "Properties"

    ''' <summary>
    ''' Matches the dictionary key the entry is stored under, so code read from an entry can get
    ''' back to its own key.
    ''' </summary>
    Public Property Code As FCode
    ''' <summary>
    ''' Code of the enclosing line in the same table. The four-argument constructor leaves it at the
    ''' enum default 0, which no FCode member has, so a walk up the parents stops when it reaches 0
    ''' or finds no entry.
    ''' </summary>
    Public Property ParentCode As FCode
    Public Property Name As String

    ''' <summary>
    ''' Top level of the line: Asset, Pass or FinResults for every entry built in this file.
    ''' </summary>
    Public Property SecondLevel As FHierarchy
    ''' <summary>
    ''' Section within SecondLevel, such as aSectionI or fSectionU. For simplified balance lines it
    ''' repeats SecondLevel (Asset or Pass), so it names no section there.
    ''' </summary>
    Public Property ThirdLevel As FHierarchy

#End Region

    ''' <summary>
    ''' Used directly only for root lines. It leaves ParentCode unset, so for example
    ''' AssetsBalanceTotal gets ParentCode 0.
    ''' </summary>
    Public Sub New(ByVal code As FCode, ByVal name As String, ByVal secondL As FHierarchy, ByVal thirdL As FHierarchy)
        Me.Code = code
        Me.Name = name
        Me.SecondLevel = secondL
        Me.ThirdLevel = thirdL
    End Sub

    ''' <summary>
    ''' Chains to the four-argument constructor first, then sets the parent. Every factory that
    ''' takes a parent comes through here.
    ''' </summary>
    Public Sub New(ByVal code As FCode, ByVal name As String, _
                   ByVal secondL As FHierarchy, ByVal thirdL As FHierarchy, ByVal parentCode As FCode)
        Me.New(code, name, secondL, thirdL)
        Me.ParentCode = parentCode
    End Sub

#Region "Form 1"

    ''' <summary>
    ''' Pins the levels to Asset and aSectionI. For example, NewAssetItemSectionI(FCode.FixedAssets,
    ''' name) with no parent gives ParentCode 190 (TotalNonCurrentAssets); the section total itself
    ''' must pass AssetsBalanceTotal explicitly.
    ''' </summary>
    Private Shared Function NewAssetItemSectionI(ByVal code As FCode, ByVal name As String, _
                                     Optional ByVal parentCode As FCode = FCode.TotalNonCurrentAssets) As CFactorInfo
        Return New CFactorInfo(code, name, FHierarchy.Asset, FHierarchy.aSectionI, parentCode)
    End Function

    ''' <summary>
    ''' Asset and aSectionII, with a default parent of TotalCurrentAssets (290). The 290 total
    ''' itself overrides it with AssetsBalanceTotal.
    ''' </summary>
    Private Shared Function NewAssetItemSectionII(ByVal code As FCode, ByVal name As String, _
                                     Optional ByVal parentCode As FCode = FCode.TotalCurrentAssets) As CFactorInfo
        Return New CFactorInfo(code, name, FHierarchy.Asset, FHierarchy.aSectionII, parentCode)
    End Function

    ''' <summary>
    ''' Pass and pSectionI (equity), with a default parent of TotalEquity (490). The total line
    ''' passes LiabilitiesBalanceTotal instead.
    ''' </summary>
    Private Shared Function NewPassItemSectionI(ByVal code As FCode, ByVal name As String, _
                                    Optional ByVal parentCode As FCode = FCode.TotalEquity) As CFactorInfo
        Return New CFactorInfo(code, name, FHierarchy.Pass, FHierarchy.pSectionI, parentCode)
    End Function

    ''' <summary>
    ''' Pass and pSectionII (long-term liabilities), with a default parent of
    ''' TotalLongTermLiabilities (590).
    ''' </summary>
    Private Shared Function NewPassItemSectionII(ByVal code As FCode, ByVal name As String, _
                                    Optional ByVal parentCode As FCode = FCode.TotalLongTermLiabilities) As CFactorInfo
        Return New CFactorInfo(code, name, FHierarchy.Pass, FHierarchy.pSectionII, parentCode)
    End Function

    ''' <summary>
    ''' Pass and pSectionIII (short-term liabilities), with a default parent of
    ''' TotalShortTermLiabilities (690).
    ''' </summary>
    Private Shared Function NewPassItemSectionIII(ByVal code As FCode, ByVal name As String, _
                                    Optional ByVal parentCode As FCode = FCode.TotalShortTermLiabilities) As CFactorInfo
        Return New CFactorInfo(code, name, FHierarchy.Pass, FHierarchy.pSectionIII, parentCode)
    End Function

    ''' <summary>
    ''' NewFinResultItemSectionI and NewFinResultItemSectionII take no parent, so lines built with them get ParentCode 0.
    ''' </summary>
    Private Shared Function NewFinResultItemSectionI(ByVal code As FCode, ByVal name As String) As CFactorInfo
        Return New CFactorInfo(code, name, FHierarchy.FinResults, FHierarchy.fSectionI)
    End Function

    ''' <summary>
    ''' FinResults and fSectionI with a parent that the caller must supply, since there is no
    ''' default.
    ''' </summary>
    Private Shared Function NewFinResultItemSectionIWithParent(ByVal code As FCode, ByVal name As String, _
                                    ByVal parentCode As FCode) As CFactorInfo
        Return New CFactorInfo(code, name, FHierarchy.FinResults, FHierarchy.fSectionI, parentCode)
    End Function

    ''' <summary>
    ''' FinResults and fSectionII with no parent, used for root lines such as
    ''' ComprehensiveFinancialResult and the earnings-per-share lines.
    ''' </summary>
    Private Shared Function NewFinResultItemSectionII(ByVal code As FCode, ByVal name As String) As CFactorInfo
        Return New CFactorInfo(code, name, FHierarchy.FinResults, FHierarchy.fSectionII)
    End Function

    ''' <summary>
    ''' FinResults and fSectionII with a caller-supplied parent, used for lines that feed
    ''' ComprehensiveFinancialResult.
    ''' </summary>
    Private Shared Function NewFinResultItemSectionIIWithParent(ByVal code As FCode, ByVal name As String, _
                                    ByVal parentCode As FCode) As CFactorInfo
        Return New CFactorInfo(code, name, FHierarchy.FinResults, FHierarchy.fSectionII, parentCode)
    End Function


    ''' <summary>
    ''' Fills the table in report order, but Dictionary.Add throws ArgumentException on a repeated
    ''' key. Since keys are the integer values of FCode, two enum names sharing one value count as a
    ''' duplicate.
    ''' </summary>
    Private Shared Sub InitBalanceValues()
        ' The field is assigned before any Add, so a failure leaves a partly filled table visible
        ' through BalanceValues.
        cBalanceValues = New Dictionary(Of FCode, CFactorInfo)
        '1 раздел
        'внеоборотные активы
        cBalanceValues.Add(FCode.IntangibleAssets, NewAssetItemSectionI(FCode.IntangibleAssets, "Нематериальные активы", FCode.TotalNonCurrentAssets))
        '('!Нематериальные активы*
        cBalanceValues.Add(FCode.ResearchAndDevelopmentResults, NewAssetItemSectionI(FCode.ResearchAndDevelopmentResults, "Результаты исследований и разработок", FCode.TotalNonCurrentAssets))
        '('!Результаты исследований и разработок
        cBalanceValues.Add(FCode.IntangibleExplorationAssets, NewAssetItemSectionI(FCode.IntangibleExplorationAssets, "Нематериальные поисковые активы", FCode.TotalNonCurrentAssets))
        '('!Нематериальные поисковые активы
        cBalanceValues.Add(FCode.TangibleExplorationAssets, NewAssetItemSectionI(FCode.TangibleExplorationAssets, "Материальные поисковые активы", FCode.TotalNonCurrentAssets))
        '('!Материальные поисковые активы
        cBalanceValues.Add(FCode.FixedAssets, NewAssetItemSectionI(FCode.FixedAssets, "Основные средства", FCode.TotalNonCurrentAssets))
        '('!Основные средства
        cBalanceValues.Add(FCode.IncomeBearingTangibleInvestments, NewAssetItemSectionI(FCode.IncomeBearingTangibleInvestments, "Доходные вложения в материальные ценности", FCode.TotalNonCurrentAssets))
        '('!Доходные вложения в материальные ценности
        cBalanceValues.Add(FCode.NonCurrentFinancialInvestments, NewAssetItemSectionI(FCode.NonCurrentFinancialInvestments, "Финансовые вложения", FCode.TotalNonCurrentAssets))
        '('!Долгосрочные вложения\ в то числе
        cBalanceValues.Add(FCode.DeferredTaxAssets, NewAssetItemSectionI(FCode.DeferredTaxAssets, "Отложенные налоговые активы", FCode.TotalNonCurrentAssets))
        '('!Отложенные налоговые активы
        cBalanceValues.Add(FCode.OtherNonCurrentAssets, NewAssetItemSectionI(FCode.OtherNonCurrentAssets, "Прочие внеоборотные активы", FCode.TotalNonCurrentAssets))
        '('!Прочие внеоборотные активы
        cBalanceValues.Add(FCode.TotalNonCurrentAssets, NewAssetItemSectionI(FCode.TotalNonCurrentAssets, "Итого по разделу I", FCode.AssetsBalanceTotal))
        '('Итого по разделу I
        'оборотные активы
        cBalanceValues.Add(FCode.Inventories, NewAssetItemSectionII(FCode.Inventories, "Запасы", FCode.TotalCurrentAssets))
        '('запасы 12не аморт Итого по разделу II
        cBalanceValues.Add(FCode.ValueAddedTaxOnPurchases, NewAssetItemSectionII(FCode.ValueAddedTaxOnPurchases, "Налог на добавленную стоимость по приобретенным ценностям", FCode.TotalCurrentAssets))
        '('!НДС
        cBalanceValues.Add(FCode.AccountsReceivable, NewAssetItemSectionII(FCode.AccountsReceivable, "Дебиторская задолженность", FCode.TotalCurrentAssets))
        '('!Дебиторская задолженность
        cBalanceValues.Add(FCode.CurrentFinancialInvestments, NewAssetItemSectionII(FCode.CurrentFinancialInvestments, "Финансовые вложения (за исключением денежных эквивалентов)", FCode.TotalCurrentAssets))
        '('финансовые вложения 125 200 из актива
        cBalanceValues.Add(FCode.CashAndCashEquivalents, NewAssetItemSectionII(FCode.CashAndCashEquivalents, "Денежные средства и денежные эквиваленты", FCode.TotalCurrentAssets))
        '('!Денежные средства
        cBalanceValues.Add(FCode.OtherCurrentAssets, NewAssetItemSectionII(FCode.OtherCurrentAssets, "Прочие оборотные активы", FCode.TotalCurrentAssets))
        '('!Прочие оборотные активы
        cBalanceValues.Add(FCode.TotalCurrentAssets, NewAssetItemSectionII(FCode.TotalCurrentAssets, "Итого по разделу II", FCode.AssetsBalanceTotal))
        '('Итого по разделу II
        cBalanceValues.Add(FCode.AssetsBalanceTotal, New CFactorInfo(FCode.AssetsBalanceTotal, "БАЛАНС", FHierarchy.Asset, FHierarchy.balanceAI))
        '('Баланс
        'пассивы
        'капиталы и резервы
        '2 раздел
        cBalanceValues.Add(FCode.AuthorizedCapital, NewPassItemSectionI(FCode.AuthorizedCapital, "Уставный капитал (складочный капитал, уставный фонд, вклады товарищей)", FCode.TotalEquity)) 'Капитал
        '('!Уставный капитал 13104
        cBalanceValues.Add(FCode.TreasuryShares, NewPassItemSectionI(FCode.TreasuryShares, "Собственные акции, выкупленные у акционеров", FCode.TotalEquity))
        '('!Собственные акции, выкупленные у акционеров
        cBalanceValues.Add(FCode.AssetRevaluationReserve, NewPassItemSectionI(FCode.AssetRevaluationReserve, "Переоценка внеоборотных активов", FCode.TotalEquity)) 'Капитал
        '('!Переоценка внеоборотных активов
        cBalanceValues.Add(FCode.AdditionalCapitalExcludingRevaluation, NewPassItemSectionI(FCode.AdditionalCapitalExcludingRevaluation, "Добавочный капитал (без переоценки)", FCode.TotalEquity)) 'Капитал
        cBalanceValues.Add(FCode.ReserveCapital, NewPassItemSectionI(FCode.ReserveCapital, "Резервный капитал", FCode.TotalEquity)) 'Капитал
        cBalanceValues.Add(FCode.RetainedEarnings, NewPassItemSectionI(FCode.RetainedEarnings, "Нераспределенная прибыль (непокрытый убыток)", FCode.TotalEquity)) 'Капитал
        '('!Нераспределенная прибыль (непокрытый убыток)
        cBalanceValues.Add(FCode.TotalEquity, NewPassItemSectionI(FCode.TotalEquity, "Итого по разделу III", FCode.LiabilitiesBalanceTotal)) 'Капитал
        '('Капитал
        '3 раздел
        cBalanceValues.Add(FCode.LongTermBorrowings, NewPassItemSectionII(FCode.LongTermBorrowings, "Заемные средства", FCode.TotalLongTermLiabilities))
        ' Like the other long-term lines, its parent is 590, so its parent chain is 515 → 590 →
        ' 700 → 0.
        cBalanceValues.Add(FCode.DeferredTaxLiabilities, NewPassItemSectionII(FCode.DeferredTaxLiabilities, "Отложенные налоговые обязательства", FCode.TotalLongTermLiabilities))
        '('!Отложенные налоговые обязательства
        cBalanceValues.Add(FCode.OtherLongTermLiabilities, NewPassItemSectionII(FCode.OtherLongTermLiabilities, "Прочие обязательства", FCode.TotalLongTermLiabilities))
        '('!Прочие обязательства
        cBalanceValues.Add(FCode.TotalLongTermLiabilities, NewPassItemSectionII(FCode.TotalLongTermLiabilities, "Итого по разделу IV", FCode.LiabilitiesBalanceTotal))
        '('IV. "Долгосрочные обязательства"
        '4 раздел
        cBalanceValues.Add(FCode.ShortTermBorrowings, NewPassItemSectionIII(FCode.ShortTermBorrowings, "Заемные средства", FCode.TotalShortTermLiabilities))
        '('!Краткосрочные кредиты и займы 151 эл. бюджет
        cBalanceValues.Add(FCode.AccountsPayable, NewPassItemSectionIII(FCode.AccountsPayable, "Кредиторская задолженность", FCode.TotalShortTermLiabilities))
        '('!Кредиторская задолженность
        cBalanceValues.Add(FCode.DeferredIncome, NewPassItemSectionIII(FCode.DeferredIncome, "Доходы будущих периодов", FCode.TotalShortTermLiabilities))
        '('!Доходы будущих периодов
        cBalanceValues.Add(FCode.OtherShortTermLiabilities, NewPassItemSectionIII(FCode.OtherShortTermLiabilities, "Прочие обязательства", FCode.TotalShortTermLiabilities))
        '('!Прочие краткосрочные обязательства
        cBalanceValues.Add(FCode.TotalShortTermLiabilities, NewPassItemSectionIII(FCode.TotalShortTermLiabilities, "Итого по разделу V", FCode.LiabilitiesBalanceTotal))
        '('Итого по разделу V
        cBalanceValues.Add(FCode.ShortTermEstimatedLiabilities, NewPassItemSectionIII(FCode.ShortTermEstimatedLiabilities, "Оценочные обязательства", FCode.TotalShortTermLiabilities)) 'Привязку надо уточнить. Я не стал выдумывать
        ' Built with NewPassItemSectionII, this line lands in section IV, while
        ' ShortTermEstimatedLiabilities above lands in section V; both carry the same caption.
        cBalanceValues.Add(FCode.LongTermEstimatedLiabilities, NewPassItemSectionII(FCode.LongTermEstimatedLiabilities, "Оценочные обязательства", FCode.TotalLongTermLiabilities)) 'Привязку надо уточнить. Я не стал выдумывать
        ' Root of the liabilities side, with ParentCode 0. It mirrors AssetsBalanceTotal but uses
        ' level balanceAII, so the two roots differ by level even though both captions read
        ' "БАЛАНС".
        cBalanceValues.Add(FCode.LiabilitiesBalanceTotal, New CFactorInfo(FCode.LiabilitiesBalanceTotal, "БАЛАНС", FHierarchy.Pass, FHierarchy.balanceAII))
        '('Баланс
        '2015.01.07 Упрощенная форма
        cBalanceValues.Add(FCode.TangibleNonCurrentAssetsSummary, New CFactorInfo(FCode.TangibleNonCurrentAssetsSummary, "Материальные внеоборотные активы", FHierarchy.Asset, FHierarchy.Asset, FCode.AssetsBalanceTotal))
        ' Simplified-form lines skip the section totals: each points straight at its side's
        ' balance total (300 here), with ThirdLevel equal to SecondLevel.
        cBalanceValues.Add(FCode.IntangibleFinancialNonCurrentSummary, New CFactorInfo(FCode.IntangibleFinancialNonCurrentSummary, "Нематериальные, финансовые и другие внеоборотные активы", FHierarchy.Asset, FHierarchy.Asset, FCode.AssetsBalanceTotal))
        cBalanceValues.Add(FCode.InventoriesSummary, New CFactorInfo(FCode.InventoriesSummary, "Запасы", FHierarchy.Asset, FHierarchy.Asset, FCode.AssetsBalanceTotal))
        cBalanceValues.Add(FCode.CashSummary, New CFactorInfo(FCode.CashSummary, "Денежные средства и денежные эквиваленты", FHierarchy.Asset, FHierarchy.Asset, FCode.AssetsBalanceTotal))
        cBalanceValues.Add(FCode.CurrentFinancialAssetsSummary, New CFactorInfo(FCode.CurrentFinancialAssetsSummary, "Финансовые и другие оборотные активы", FHierarchy.Asset, FHierarchy.Asset, FCode.AssetsBalanceTotal))
        ' The liabilities-side simplified lines start here, each with parent
        ' LiabilitiesBalanceTotal (700) and levels Pass/Pass.
        cBalanceValues.Add(FCode.CapitalAndReservesSummary, New CFactorInfo(FCode.CapitalAndReservesSummary, "Капитал и резервы", FHierarchy.Pass, FHierarchy.Pass, FCode.LiabilitiesBalanceTotal))
        cBalanceValues.Add(FCode.LongTermBorrowingsSummary, New CFactorInfo(FCode.LongTermBorrowingsSummary, "Долгосрочные заемные средства", FHierarchy.Pass, FHierarchy.Pass, FCode.LiabilitiesBalanceTotal))
        cBalanceValues.Add(FCode.OtherLongTermLiabilitiesSummary, New CFactorInfo(FCode.OtherLongTermLiabilitiesSummary, "Другие долгосрочные обязательства", FHierarchy.Pass, FHierarchy.Pass, FCode.LiabilitiesBalanceTotal))
        cBalanceValues.Add(FCode.ShortTermBorrowingsSummary, New CFactorInfo(FCode.ShortTermBorrowingsSummary, "Краткосрочные заемные средства", FHierarchy.Pass, FHierarchy.Pass, FCode.LiabilitiesBalanceTotal))
        cBalanceValues.Add(FCode.AccountsPayableSummary, New CFactorInfo(FCode.AccountsPayableSummary, "Кредиторская задолженность", FHierarchy.Pass, FHierarchy.Pass, FCode.LiabilitiesBalanceTotal))
        cBalanceValues.Add(FCode.OtherShortTermLiabilitiesSummary, New CFactorInfo(FCode.OtherShortTermLiabilitiesSummary, "Другие краткосрочные обязательства", FHierarchy.Pass, FHierarchy.Pass, FCode.LiabilitiesBalanceTotal))
    End Sub

    ''' <summary>
    ''' Builds the profit and loss table. Its parent links form one chain, for example Revenue 10 →
    ''' GrossProfit 29 → ProfitFromSales 50 → ProfitBeforeTax 149 → 190 (net profit here) →
    ''' ComprehensiveFinancialResult 2500 → 0.
    ''' </summary>
    Private Shared Sub InitResultValues()
        cResultValues = New Dictionary(Of FCode, CFactorInfo)
        ' Revenue and CostOfSales both roll into GrossProfit (29), which is added next, so the
        ' parent appears after its children in insertion order.
        cResultValues.Add(FCode.Revenue, NewFinResultItemSectionIWithParent(FCode.Revenue, "Выручка", FCode.GrossProfit))
        cResultValues.Add(FCode.CostOfSales, NewFinResultItemSectionIWithParent(FCode.CostOfSales, "Себестоимость продаж", FCode.GrossProfit))
        cResultValues.Add(FCode.GrossProfit, NewFinResultItemSectionIWithParent(FCode.GrossProfit, "Валовая прибыль (убыток)", FCode.ProfitFromSales))
        cResultValues.Add(FCode.CommercialExpenses, NewFinResultItemSectionIWithParent(FCode.CommercialExpenses, "Комерческие расходы", FCode.ProfitFromSales))  'Расходы на продажу(17270)
        cResultValues.Add(FCode.AdministrativeExpenses, NewFinResultItemSectionIWithParent(FCode.AdministrativeExpenses, "Управленческие расходы", FCode.ProfitFromSales))
        cResultValues.Add(FCode.ProfitFromSales, NewFinResultItemSectionIWithParent(FCode.ProfitFromSales, "Прибыль (убыток) от продаж", FCode.ProfitBeforeTax))

        ' Investment, interest and other income and expense lines bypass ProfitFromSales and hang
        ' directly under ProfitBeforeTax (149).
        cResultValues.Add(FCode.IncomeFromInvestments, NewFinResultItemSectionIWithParent(FCode.IncomeFromInvestments, "Доходы от участия в других организациях", FCode.ProfitBeforeTax))
        cResultValues.Add(FCode.InterestReceivable, NewFinResultItemSectionIWithParent(FCode.InterestReceivable, "Проценты к получению", FCode.ProfitBeforeTax))
        cResultValues.Add(FCode.InterestPayable, NewFinResultItemSectionIWithParent(FCode.InterestPayable, "Проценты к уплате", FCode.ProfitBeforeTax))
        cResultValues.Add(FCode.OtherIncome, NewFinResultItemSectionIWithParent(FCode.OtherIncome, "Прочие доходы", FCode.ProfitBeforeTax))
        cResultValues.Add(FCode.OtherExpenses, NewFinResultItemSectionIWithParent(FCode.OtherExpenses, "Прочие расходы", FCode.ProfitBeforeTax))
        cResultValues.Add(FCode.ProfitBeforeTax, NewFinResultItemSectionIWithParent(FCode.ProfitBeforeTax, "Прибыль (убыток) до налогообложения", FCode.TotalNonCurrentAssets))
        ' The tax lines share parent 190 with ProfitBeforeTax, so net profit has six direct
        ' children.
        cResultValues.Add(FCode.CurrentIncomeTax, NewFinResultItemSectionIWithParent(FCode.CurrentIncomeTax, "Текущий налог на прибыль", FCode.TotalNonCurrentAssets))
        ' As a "в т.ч." breakdown line, it is built without a parent, so a parent walk from it
        ' ends at once with ParentCode 0.
        cResultValues.Add(FCode.PermanentTaxItems, NewFinResultItemSectionI(FCode.PermanentTaxItems, "в т.ч. постоянные налоговые обязательства (активы)"))
        cResultValues.Add(FCode.ChangeInDeferredTaxLiabilities, NewFinResultItemSectionIWithParent(FCode.ChangeInDeferredTaxLiabilities, "Изменение отложенных налоговых обязательств", FCode.TotalNonCurrentAssets))
        cResultValues.Add(FCode.ChangeInDeferredTaxAssets, NewFinResultItemSectionIWithParent(FCode.ChangeInDeferredTaxAssets, "Изменение отложенных налоговых активов", FCode.TotalNonCurrentAssets))
        cResultValues.Add(FCode.OtherResultItems, NewFinResultItemSectionIWithParent(FCode.OtherResultItems, "Прочее", FCode.TotalNonCurrentAssets))
        ' Stored under key 190, the same value as TotalNonCurrentAssets and r190. It is built with
        ' the constructor directly, with fSectionI and parent ComprehensiveFinancialResult (2500).
        cResultValues.Add(FCode.TotalNonCurrentAssets, New CFactorInfo(FCode.TotalNonCurrentAssets, "Чистая прибыль (убыток)", FHierarchy.FinResults, FHierarchy.fSectionI, FCode.ComprehensiveFinancialResult))
        cResultValues.Add(FCode.NonCurrentAssetRevaluationOutsideProfit, NewFinResultItemSectionIIWithParent(FCode.NonCurrentAssetRevaluationOutsideProfit, "Результат от переоценки внеоборотных активов, не включаемый в чистую прибыль (убыток) периода", FCode.ComprehensiveFinancialResult))
        cResultValues.Add(FCode.OtherOperationsOutsideProfit, NewFinResultItemSectionIIWithParent(FCode.OtherOperationsOutsideProfit, "Результат от прочих операций, не включаемый в чистую прибыль (убыток) периода", FCode.ComprehensiveFinancialResult))
        ' Root of the fSectionII lines. Its two children point at it, but it has no parent itself.
        cResultValues.Add(FCode.ComprehensiveFinancialResult, NewFinResultItemSectionII(FCode.ComprehensiveFinancialResult, "Совокупный финансовый результат периода"))
        ' The two earnings-per-share lines are standalone roots with ParentCode 0 and no children
        ' in this table.
        cResultValues.Add(FCode.BasicEarningsPerShare, NewFinResultItemSectionII(FCode.BasicEarningsPerShare, "Базовая прибыль (убыток) на акцию"))
        cResultValues.Add(FCode.DilutedEarningsPerShare, NewFinResultItemSectionII(FCode.DilutedEarningsPerShare, "Разводненная прибыль (убыток) на акцию"))
        '2015.01.07 Упрощенная форма
        cResultValues.Add(FCode.RevenueSummary, New CFactorInfo(FCode.RevenueSummary, "Выручка", FHierarchy.FinResults, FHierarchy.fSectionU, FCode.NetProfitSummary)) '2110h	Выручка
        ' Ordinary expenses, interest payable, other income and expenses and income tax all sit
        ' directly under NetProfitSummary, so there are no intermediate subtotals.
        cResultValues.Add(FCode.OrdinaryExpensesSummary, New CFactorInfo(FCode.OrdinaryExpensesSummary, "Расходы по обычной деятельности", FHierarchy.FinResults, FHierarchy.fSectionU, FCode.NetProfitSummary)) '2120	Расходы по обычной деятельности
        cResultValues.Add(FCode.InterestPayableSummary, New CFactorInfo(FCode.InterestPayableSummary, "Проценты к уплате", FHierarchy.FinResults, FHierarchy.fSectionU, FCode.NetProfitSummary)) '2330h	Проценты к уплате
        cResultValues.Add(FCode.OtherIncomeSummary, New CFactorInfo(FCode.OtherIncomeSummary, "Прочие доходы", FHierarchy.FinResults, FHierarchy.fSectionU, FCode.NetProfitSummary)) '2340h	Прочие доходы
        cResultValues.Add(FCode.OtherExpensesSummary, New CFactorInfo(FCode.OtherExpensesSummary, "Прочие расходы", FHierarchy.FinResults, FHierarchy.fSectionU, FCode.NetProfitSummary)) '2350	Прочие расходы
        cResultValues.Add(FCode.IncomeTaxSummary, New CFactorInfo(FCode.IncomeTaxSummary, "Налоги на прибыль (доходы)", FHierarchy.FinResults, FHierarchy.fSectionU, FCode.NetProfitSummary)) '2410b	Налоги на прибыль (доходы)
        ' Root of the simplified tree, with ParentCode 0, added after its children.
        cResultValues.Add(FCode.NetProfitSummary, New CFactorInfo(FCode.NetProfitSummary, "Чистая прибыль (убыток)", FHierarchy.FinResults, FHierarchy.fSectionU)) '2400b	Чистая прибыль (убыток)

    End Sub

#End Region

End Class


''' <summary>
''' The values are report line codes, not sequential indexes. Declaration order does not follow
''' value order, and every simplified-form code ends in 9.
''' </summary>
Public Enum FCode
    ''' <summary>
    ''' Has no entry in either table, so it cannot be looked up through BalanceValues or
    ''' ResultValues.
    ''' </summary>
    bNone = 1000
    'баланс Актив
    'Раздел Внеоборотные активы
    IntangibleAssets = 110
    ''' <summary>
    ''' Its value has four digits, unlike the three-digit codes around it, and it does not collide
    ''' with any other member.
    ''' </summary>
    ResearchAndDevelopmentResults = 1120
    IntangibleExplorationAssets = 1130
    TangibleExplorationAssets = 1140
    FixedAssets = 120
    IncomeBearingTangibleInvestments = 135
    NonCurrentFinancialInvestments = 140
    DeferredTaxAssets = 145
    OtherNonCurrentAssets = 150
    ''' <summary>
    ''' Its value, 190, is shared with r190. Enum.ToString on 190 may yield either name, and the two
    ''' tables use 190 for different lines.
    ''' </summary>
    TotalNonCurrentAssets = 190
    'Раздел Оборотные активы
    Inventories = 210
    ValueAddedTaxOnPurchases = 220
    AccountsReceivable = 230
    CurrentFinancialInvestments = 250
    CashAndCashEquivalents = 260
    OtherCurrentAssets = 270
    TotalCurrentAssets = 290
    'Баланс
    AssetsBalanceTotal = 300
    'Упрощенная форма
    TangibleNonCurrentAssetsSummary = 1159
    IntangibleFinancialNonCurrentSummary = 1119
    InventoriesSummary = 1219
    CashSummary = 1259
    CurrentFinancialAssetsSummary = 1239

    'баланс Пассив
    'Раздел Капитал и резервы
    AuthorizedCapital = 410
    TreasuryShares = 411
    ''' <summary>
    ''' Not added to BalanceValues, so looking it up there fails.
    ''' </summary>
    UnassignedEquityItem = 420
    ReserveCapital = 430
    RetainedEarnings = 470
    TotalEquity = 490
    'Раздел Долгосрочные обязательства
    LongTermBorrowings = 510
    DeferredTaxLiabilities = 515
    OtherLongTermLiabilities = 520
    TotalLongTermLiabilities = 590
    'Раздел Краткосрочные обязательства
    ShortTermBorrowings = 610
    AccountsPayable = 620
    OtherShortTermLiabilities = 660
    DeferredIncome = 640
    ''' <summary>
    ''' Like UnassignedEquityItem, it has no table entry.
    ''' </summary>
    DeferredRevenueOther = 650
    TotalShortTermLiabilities = 690
    'Баланс
    LiabilitiesBalanceTotal = 700
    'Упрощенная форма
    CapitalAndReservesSummary = 1309
    LongTermBorrowingsSummary = 1419
    OtherLongTermLiabilitiesSummary = 1459
    ShortTermBorrowingsSummary = 1519
    AccountsPayableSummary = 1529
    OtherShortTermLiabilitiesSummary = 1559

    'отчет о прибылях и убытках
    'Раздел Финансовые результаты
    rNone = 2000
    Revenue = 10
    CostOfSales = 20
    GrossProfit = 29
    CommercialExpenses = 30
    AdministrativeExpenses = 40
    ProfitFromSales = 50
    IncomeFromInvestments = 80
    InterestReceivable = 60
    InterestPayable = 70
    OtherIncome = 90
    OtherExpenses = 100
    ''' <summary>
    ''' The 149 and 159 values end in 9 like the subtotal codes. Only ProfitBeforeTax is used as a
    ''' parent.
    ''' </summary>
    ProfitBeforeTax = 149
    CurrentIncomeTax = 159
    PermanentTaxItems = 200
    ChangeInDeferredTaxLiabilities = 142
    ChangeInDeferredTaxAssets = 141
    ''' <summary>
    ''' A four-digit code among two- and three-digit result codes. It is a child of key 190 in
    ''' ResultValues.
    ''' </summary>
    OtherResultItems = 2460
    ''' <summary>
    ''' Same value as TotalNonCurrentAssets, so FCode.r190 and FCode.TotalNonCurrentAssets are the
    ''' same dictionary key.
    ''' </summary>
    r190 = 190
    'Раздел Справочно
    NonCurrentAssetRevaluationOutsideProfit = 2510
    OtherOperationsOutsideProfit = 2520
    ComprehensiveFinancialResult = 2500
    'Раздел Справочно
    BasicEarningsPerShare = 2900
    DilutedEarningsPerShare = 2910
    'Упрощенная форма
    RevenueSummary = 2119
    OrdinaryExpensesSummary = 2129
    InterestPayableSummary = 2339
    OtherIncomeSummary = 2349
    OtherExpensesSummary = 2359
    IncomeTaxSummary = 2419
    NetProfitSummary = 2409

    ''' <summary>
    ''' These four are balance liabilities lines whose values sit beside the simplified result codes
    ''' (2409, 2419) without matching any.
    ''' </summary>
    AdditionalCapitalExcludingRevaluation = 2410
    AssetRevaluationReserve = 2411
    LongTermEstimatedLiabilities = 2412
    ShortTermEstimatedLiabilities = 2413

End Enum

''' <summary>
''' The Description attributes carry Russian display captions, readable through reflection. The
''' numeric values are the levels stored in SecondLevel and ThirdLevel.
''' </summary>
Public Enum FHierarchy
    <ComponentModel.Description("Актив")> Asset = 0
    <ComponentModel.Description("Пасив")> Pass = 1
    ''' <summary>
    ''' No entry in either table uses this value. The balance roots use balanceAI and balanceAII
    ''' instead.
    ''' </summary>
    <ComponentModel.Description("Баланс")> Balance = 2
    <ComponentModel.Description("I. Внеоборотные активы")> aSectionI = 3
    <ComponentModel.Description("II. Оборотные активы")> aSectionII = 4
    ''' <summary>
    ''' Shares its caption with Balance and balanceAII, so code that groups by Description merges
    ''' the three, while code that groups by value keeps them apart.
    ''' </summary>
    <ComponentModel.Description("Баланс")> balanceAI = 5
    <ComponentModel.Description("III. Капитал и резервы")> pSectionI = 6
    <ComponentModel.Description("IV. Долгосрочные обязательства")> pSectionII = 7
    <ComponentModel.Description("V. Краткосрочные обязательства")> pSectionIII = 8
    <ComponentModel.Description("Баланс")> balanceAII = 9
    <ComponentModel.Description("Отчет о прибылях и убытках")> FinResults = 10
    <ComponentModel.Description("I. Финансовые результаты")> fSectionI = 11
    <ComponentModel.Description("Справочно")> fSectionII = 12
    ''' <summary>
    ''' The simplified profit and loss form gets its own section value, while the simplified balance
    ''' lines reuse Asset and Pass.
    ''' </summary>
    <ComponentModel.Description("Упрощенная форма")> fSectionU = 13

End Enum

End Namespace
