' Reads balance-sheet and profit-and-loss amounts from XML files and writes them into a working
' copy of a FinanalizDataDS; the caller's dataset is untouched until MergeDataSets merges the copy
' back. TryToLoad sets the period dates and the divisor, then passes each file to LoadValues.
' LoadValues walks the two report sections recursively, maps element names to factor codes through
' NodeFactors, and hands every amount attribute to SetValue for the row of the matching period.
' IsCorrectValue can hold a value back, fold it into another one, or record the row for
' RecalculationValues, which rebuilds totals once both sections of a document are read. Calls must
' come in the order constructor, TryToLoad, MergeDataSets.
Imports System.Xml
Imports GALRIRIX.GARTARO.Data

Namespace GALRIRIX.GARTARO.Interop
Public Class XmlLoader1С
	''' <summary>
	''' Maps element names to factor codes. This is a list, not a dictionary, because four names
	''' appear twice (ФинВлож, ЗаемСредств, ОценОбяз, ПрочОбяз): first for a non-current or
	''' long-term line, then for a current or short-term one. GetValueFromNodeAttribute tells the
	''' two apart by the enclosing element, and when several candidates pass, the later entry wins.
	''' </summary>
	Private Shared ReadOnly NodeFactors As List(Of KeyValuePair(Of String, CFactorInfo)) = New List(Of KeyValuePair(Of String, CFactorInfo))() From {New KeyValuePair(Of String, CFactorInfo)("Актив", CFactorInfo.BalanceValues(FCode.AssetsBalanceTotal)), New KeyValuePair(Of String, CFactorInfo)("ВнеОбА", CFactorInfo.BalanceValues(FCode.TotalNonCurrentAssets)), New KeyValuePair(Of String, CFactorInfo)("НематАкт", CFactorInfo.BalanceValues(FCode.IntangibleAssets)), New KeyValuePair(Of String, CFactorInfo)("РезИсслед", CFactorInfo.BalanceValues(FCode.ResearchAndDevelopmentResults)), New KeyValuePair(Of String, CFactorInfo)("НеМатПоискАкт", CFactorInfo.BalanceValues(FCode.IntangibleExplorationAssets)), New KeyValuePair(Of String, CFactorInfo)("МатПоискАкт", CFactorInfo.BalanceValues(FCode.TangibleExplorationAssets)), New KeyValuePair(Of String, CFactorInfo)("ОснСр", CFactorInfo.BalanceValues(FCode.FixedAssets)), New KeyValuePair(Of String, CFactorInfo)("ВлМатЦен", CFactorInfo.BalanceValues(FCode.IncomeBearingTangibleInvestments)), New KeyValuePair(Of String, CFactorInfo)("ФинВлож", CFactorInfo.BalanceValues(FCode.NonCurrentFinancialInvestments)), New KeyValuePair(Of String, CFactorInfo)("ОтлНалАкт", CFactorInfo.BalanceValues(FCode.DeferredTaxAssets)), New KeyValuePair(Of String, CFactorInfo)("ПрочВнеОбА", CFactorInfo.BalanceValues(FCode.OtherNonCurrentAssets)), New KeyValuePair(Of String, CFactorInfo)("ОбА", CFactorInfo.BalanceValues(FCode.TotalCurrentAssets)), New KeyValuePair(Of String, CFactorInfo)("Запасы", CFactorInfo.BalanceValues(FCode.Inventories)), New KeyValuePair(Of String, CFactorInfo)("НДСПриобрЦен", CFactorInfo.BalanceValues(FCode.ValueAddedTaxOnPurchases)), New KeyValuePair(Of String, CFactorInfo)("ДебЗад", CFactorInfo.BalanceValues(FCode.AccountsReceivable)), New KeyValuePair(Of String, CFactorInfo)("ФинВлож", CFactorInfo.BalanceValues(FCode.CurrentFinancialInvestments)), New KeyValuePair(Of String, CFactorInfo)("ДенежнСр", CFactorInfo.BalanceValues(FCode.CashAndCashEquivalents)), New KeyValuePair(Of String, CFactorInfo)("ПрочОбА", CFactorInfo.BalanceValues(FCode.OtherCurrentAssets)), New KeyValuePair(Of String, CFactorInfo)("Пассив", CFactorInfo.BalanceValues(FCode.LiabilitiesBalanceTotal)), New KeyValuePair(Of String, CFactorInfo)("КапРез", CFactorInfo.BalanceValues(FCode.TotalEquity)), New KeyValuePair(Of String, CFactorInfo)("УставКапитал", CFactorInfo.BalanceValues(FCode.AuthorizedCapital)), New KeyValuePair(Of String, CFactorInfo)("СобствАкции", CFactorInfo.BalanceValues(FCode.TreasuryShares)), New KeyValuePair(Of String, CFactorInfo)("ПереоцВнеОбА", CFactorInfo.BalanceValues(FCode.AssetRevaluationReserve)), New KeyValuePair(Of String, CFactorInfo)("ДобКапитал", CFactorInfo.BalanceValues(FCode.AdditionalCapitalExcludingRevaluation)), New KeyValuePair(Of String, CFactorInfo)("РезКапитал", CFactorInfo.BalanceValues(FCode.ReserveCapital)), New KeyValuePair(Of String, CFactorInfo)("НераспПриб", CFactorInfo.BalanceValues(FCode.RetainedEarnings)), New KeyValuePair(Of String, CFactorInfo)("ДолгосрОбяз", CFactorInfo.BalanceValues(FCode.TotalLongTermLiabilities)), New KeyValuePair(Of String, CFactorInfo)("ЗаемСредств", CFactorInfo.BalanceValues(FCode.LongTermBorrowings)), New KeyValuePair(Of String, CFactorInfo)("ОтложНалОбяз", CFactorInfo.BalanceValues(FCode.DeferredTaxLiabilities)), New KeyValuePair(Of String, CFactorInfo)("ОценОбяз", CFactorInfo.BalanceValues(FCode.LongTermEstimatedLiabilities)), New KeyValuePair(Of String, CFactorInfo)("ПрочОбяз", CFactorInfo.BalanceValues(FCode.OtherLongTermLiabilities)), New KeyValuePair(Of String, CFactorInfo)("КраткосрОбяз", CFactorInfo.BalanceValues(FCode.TotalShortTermLiabilities)), New KeyValuePair(Of String, CFactorInfo)("ЗаемСредств", CFactorInfo.BalanceValues(FCode.ShortTermBorrowings)), New KeyValuePair(Of String, CFactorInfo)("КредитЗадолж", CFactorInfo.BalanceValues(FCode.AccountsPayable)), New KeyValuePair(Of String, CFactorInfo)("ДоходБудущ", CFactorInfo.BalanceValues(FCode.DeferredIncome)), New KeyValuePair(Of String, CFactorInfo)("ОценОбяз", CFactorInfo.BalanceValues(FCode.ShortTermEstimatedLiabilities)), New KeyValuePair(Of String, CFactorInfo)("ПрочОбяз", CFactorInfo.BalanceValues(FCode.OtherShortTermLiabilities)), New KeyValuePair(Of String, CFactorInfo)("Выруч", CFactorInfo.ResultValues(FCode.Revenue)), New KeyValuePair(Of String, CFactorInfo)("СебестПрод", CFactorInfo.ResultValues(FCode.CostOfSales)), New KeyValuePair(Of String, CFactorInfo)("ВаловаяПрибыль", CFactorInfo.ResultValues(FCode.GrossProfit)), New KeyValuePair(Of String, CFactorInfo)("КомРасход", CFactorInfo.ResultValues(FCode.CommercialExpenses)), New KeyValuePair(Of String, CFactorInfo)("УпрРасход", CFactorInfo.ResultValues(FCode.AdministrativeExpenses)), New KeyValuePair(Of String, CFactorInfo)("ПрибПрод", CFactorInfo.ResultValues(FCode.ProfitFromSales)), New KeyValuePair(Of String, CFactorInfo)("ДоходОтУчаст", CFactorInfo.ResultValues(FCode.IncomeFromInvestments)), New KeyValuePair(Of String, CFactorInfo)("ПроцПолуч", CFactorInfo.ResultValues(FCode.InterestReceivable)), New KeyValuePair(Of String, CFactorInfo)("ПроцУпл", CFactorInfo.ResultValues(FCode.InterestPayable)), New KeyValuePair(Of String, CFactorInfo)("ПрочДоход", CFactorInfo.ResultValues(FCode.OtherIncome)), New KeyValuePair(Of String, CFactorInfo)("ПрочРасход", CFactorInfo.ResultValues(FCode.OtherExpenses)), New KeyValuePair(Of String, CFactorInfo)("ПрибУбДоНал", CFactorInfo.ResultValues(FCode.ProfitBeforeTax)), New KeyValuePair(Of String, CFactorInfo)("ТекНалПриб", CFactorInfo.ResultValues(FCode.CurrentIncomeTax)), New KeyValuePair(Of String, CFactorInfo)("ПостНалОбяз", CFactorInfo.ResultValues(FCode.PermanentTaxItems)), New KeyValuePair(Of String, CFactorInfo)("ИзмНалОбяз", CFactorInfo.ResultValues(FCode.ChangeInDeferredTaxLiabilities)), New KeyValuePair(Of String, CFactorInfo)("ИзмНалАктив", CFactorInfo.ResultValues(FCode.ChangeInDeferredTaxAssets)), New KeyValuePair(Of String, CFactorInfo)("Прочее", CFactorInfo.ResultValues(FCode.OtherResultItems)), New KeyValuePair(Of String, CFactorInfo)("ЧистПрибУб", CFactorInfo.ResultValues(FCode.NetProfitSummary)), New KeyValuePair(Of String, CFactorInfo)("РезПрцВОАНеЧист", CFactorInfo.ResultValues(FCode.NonCurrentAssetRevaluationOutsideProfit)), New KeyValuePair(Of String, CFactorInfo)("РезПрОпНеЧист", CFactorInfo.ResultValues(FCode.OtherOperationsOutsideProfit)), New KeyValuePair(Of String, CFactorInfo)("СовФинРез", CFactorInfo.ResultValues(FCode.ComprehensiveFinancialResult))}

    Private Shared Logger As log4net.ILog = log4net.LogManager.GetLogger(GetType(XmlLoader1С))

    ''' <summary>
    ''' Every write goes to this copy, so a failed or partial load leaves the caller's dataset as it
    ''' was until MergeDataSets runs.
    ''' </summary>
    Private _dataCopy As FinanalizDataDS = Nothing
    ''' <summary>
    ''' Only rows whose finanaliz_id equals this value are written.
    ''' </summary>
    Private _finanalizId As Guid
    Private _targetData As FinanalizDataDS
    ''' <summary>
    ''' Holds the candidate period dates set by TryToLoad. GetValueFromNodeAttribute picks from them
    ''' by year.
    ''' </summary>
    Private Property Periods() As IList(Of DateTime)
        Get
            Return _periods
        End Get
        Set(ByVal value As IList(Of DateTime))
            _periods = value
        End Set
    End Property
    Dim _periods As List(Of DateTime) = New List(Of DateTime)
    ''' <summary>
    ''' Every stored amount is divided by this value. It stays 0 until TryToLoad sets it, so no
    ''' value can be stored correctly before that call.
    ''' </summary>
    Private Property MultiplierFa() As Integer
        Get
            Return _MultiplierFa
        End Get
        Set(ByVal value As Integer)
            _MultiplierFa = value
        End Set
    End Property
    Dim _MultiplierFa As Integer = 0

    ''' <summary>
    ''' The dataset is copied here, so rows added to it after construction are not in the copy and
    ''' are never written by this loader.
    ''' </summary>
    Public Sub New(ByRef f As FinanalizDataDS, ByVal FA_ID As Guid, ByVal file As String)
        _targetData = f
        _dataCopy = f.Copy()
        _finanalizId = FA_ID
        _files.Add(file)
    End Sub

    Public Sub New(ByRef f As FinanalizDataDS, ByVal FA_ID As Guid, ByVal files As String())
        _targetData = f
        _dataCopy = f.Copy()
        _finanalizId = FA_ID
        _files = files
    End Sub

    Dim _files As IList(Of String) = New List(Of String)

    Public _xmlDocuments As IList(Of XmlDoc) = Nothing
    ''' <summary>
    ''' The list is built once, on the first read, with one XmlDoc per path in list order. With no
    ''' paths it stays Nothing.
    ''' </summary>
    Public ReadOnly Property XmlDocuments() As IList(Of XmlDoc)
        Get
            If _xmlDocuments Is Nothing AndAlso (_files Is Nothing = False) AndAlso (_files.Count > 0) Then
                _xmlDocuments = New List(Of XmlDoc)
                For Each f As String In _files
                    _xmlDocuments.Add(New XmlDoc(f))
                Next
            End If
            Return _xmlDocuments
        End Get
    End Property

    ''' <summary>
    ''' Every element of periodDates must be a DateTime, or the cast throws. Returns True when at
    ''' least one document passed its structure checks and loaded without an exception.
    ''' </summary>
    Public Function TryToLoad(ByVal divisor As Integer, ByVal periodDates As ArrayList) As Boolean
        Periods = System.Linq.Enumerable.ToList(Of DateTime)(System.Linq.Enumerable.Cast(Of DateTime)(periodDates))
        MultiplierFa = divisor
        Dim isLoad As Boolean = False
        For Each xmlDoc As XmlDoc In XmlDocuments
            ' LoadValues is placed before isLoad so that OrElse never skips it; every document is
            ' loaded even after an earlier one succeeded.
            isLoad = (LoadValues(xmlDoc) OrElse isLoad)
        Next
        Return isLoad
    End Function

    ''' <summary>
    ''' Expects a root element named файл (any case) that holds a документ element with баланс and
    ''' прибуб sections. A wrong root or a missing документ returns False with no data touched. Any
    ''' other exception is logged, stored in doc.Error, and also gives False.
    ''' </summary>
    Private Function LoadValues(ByVal doc As XmlDoc) As Boolean
        Try
            If doc.Document.DocumentElement.Name.ToLower() <> "файл" Then Return False
            Dim tDocument As XmlNode = System.Linq.Enumerable.FirstOrDefault(Of XmlNode)(System.Linq.Enumerable.Cast(Of XmlNode)(doc.Document.DocumentElement.ChildNodes), Function(child As XmlNode) child.Name.ToLower() = "документ")
            If tDocument Is Nothing Then Return False
            Dim xmlBalance As XmlNode = System.Linq.Enumerable.FirstOrDefault(Of XmlNode)(System.Linq.Enumerable.Cast(Of XmlNode)(DirectCast(tDocument.ChildNodes, XmlNodeList)), Function(child As XmlNode) child.Name.ToLower() = "баланс")
            Dim xmlProfitLoss As XmlNode = System.Linq.Enumerable.FirstOrDefault(Of XmlNode)(System.Linq.Enumerable.Cast(Of XmlNode)(DirectCast(tDocument.ChildNodes, XmlNodeList)), Function(child As XmlNode) child.Name.ToLower() = "прибуб")
            ' Queued amounts are paired within one document only.
            _revaluationReserves.Clear()
            _estimatedLiabilities.Clear()
            ' A missing section arrives as Nothing, so FindChildNodes throws and GetValues logs
            ' it. The other section is still read and the document still counts as loaded.
            GetValues(doc, xmlBalance)
            GetValues(doc, xmlProfitLoss)
            ' Totals are rebuilt only after both sections, so every sum sees all the components
            ' this document wrote.
            RecalculationValues()
            Return True
        Catch ex As Exception
            Logger.Error(ex)
            doc.Error = ex
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds totals from their components in the rows IsCorrectValue recorded, replacing any
    ''' total read from XML. b190, b590 and b690 are computed before b300 and b700, which add them
    ''' up. Example: b110=10, b130=5, b140=20, b150=3 and the other components 0 give b190=38; with
    ''' b290=62, b300 becomes 100. The first exception stops the remaining sums and is logged.
    ''' </summary>
    Private Sub RecalculationValues()
        Try
            For Each row As FinanalizDataDS.FinanalizDataRow In _nonCurrentAssetRows
                row.b190 = row.b110 + row.b120 + row.b130 + row.b135 + row.b140 + row.b145 + row.b150
            Next
            ' Rows from earlier documents stay in these lists and are summed again. The sums only
            ' read stored columns, so repeating them gives the same result.
            For Each row As FinanalizDataDS.FinanalizDataRow In _netProfitRows
                ' The net profit read from XML is replaced by r140 + r141 + r142 + r150.
                row.r190 = row.r140 + row.r141 + row.r142 + row.r150
            Next
            For Each row As FinanalizDataDS.FinanalizDataRow In _longTermLiabilityRows
                row.b590 = row.b510 + row.b515 + row.b520
            Next
            For Each row As FinanalizDataDS.FinanalizDataRow In _shortTermLiabilityRows
                row.b690 = row.b610 + row.b620 + row.b640 + row.b650 + row.b660
            Next
            For Each row As FinanalizDataDS.FinanalizDataRow In _shortTermLiabilityRows
                row.b690 = row.b610 + row.b620 + row.b640 + row.b650 + row.b660
            Next
            For Each row As FinanalizDataDS.FinanalizDataRow In _assetTotalRows
                row.b300 = row.b190 + row.b290
            Next
            For Each row As FinanalizDataDS.FinanalizDataRow In _liabilityTotalRows
                row.b700 = row.b490 + row.b590 + row.b690
            Next
        Catch ex As Exception
            Logger.Error("Ошибка при пересчете значений", ex)
        End Try
    End Sub

    ''' <summary>
    ''' A failure here stops only this section's walk; values already written stay in the copy.
    ''' </summary>
    Private Sub GetValues(ByVal doc As XmlDoc, ByVal node As XmlNode)
        Try
            FindChildNodes(doc, node)
        Catch ex As Exception
            Logger.Error("Ошибка при сохранении значений", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Walks every descendant depth-first in document order, so IsCorrectValue's queues fill in
    ''' that order. Names are compared case-sensitively, unlike the root checks in LoadValues. A
    ''' name listed twice in NodeFactors triggers one call per entry, so such an element is
    ''' processed twice. Matched elements are walked into as well, which reaches factor elements
    ''' nested inside totals.
    ''' </summary>
    Private Sub FindChildNodes(ByVal doc As XmlDoc, ByVal node As XmlNode)
        For Each child As XmlNode In node.ChildNodes
            For Each pair In NodeFactors
                If pair.Key = child.Name Then
                    GetValueFromNodeAttribute(doc, child)
                End If
            Next
            FindChildNodes(doc, child)
        Next
    End Sub

    Private Sub GetValueFromNodeAttribute(ByVal doc As XmlDoc, ByVal node As XmlNode)
        ' Non-element nodes, such as text, have no attribute collection and are skipped.
        If node Is Nothing OrElse node.Attributes Is Nothing Then Return

        Dim pairs As Array = System.Linq.Enumerable.ToArray(Of KeyValuePair(Of String, CFactorInfo))(System.Linq.Enumerable.Where(Of KeyValuePair(Of String, CFactorInfo))(NodeFactors, Function(x As KeyValuePair(Of String, CFactorInfo)) x.Key = node.Name))
        ' At least one entry exists, because FindChildNodes calls this only after a name match.
        ' With a single entry, that entry is used as is.
        Dim pair As KeyValuePair(Of String, CFactorInfo) = pairs(0)

        If pairs.Length > 1 AndAlso Not node.ParentNode Is Nothing Then
            ' First throws if the parent's name is not in NodeFactors. The exception ends the
            ' section walk and is logged in GetValues.
            Dim parent = System.Linq.Enumerable.First(Of KeyValuePair(Of String, CFactorInfo))(NodeFactors, Function(x As KeyValuePair(Of String, CFactorInfo)) x.Key = node.ParentNode.Name)
            For Each o In pairs
                Dim candidate As KeyValuePair(Of String, CFactorInfo) = CType(o, KeyValuePair(Of String, CFactorInfo))
                ' Integer division compares the hundreds of the two codes; for example, 512 and
                ' 590 both give 5 and match. If no candidate matches, the first entry stays
                ' selected.
                If candidate.Value.Code \ 100 = parent.Value.Code \ 100 Then
                    pair = candidate
                End If

                ' The estimated-liability entries are chosen by the parent's code directly,
                ' independent of the hundreds test.
                If candidate.Value.Code = FCode.LongTermEstimatedLiabilities AndAlso parent.Value.Code = FCode.TotalLongTermLiabilities Then
                    pair = candidate
                ElseIf candidate.Value.Code = FCode.ShortTermEstimatedLiabilities AndAlso parent.Value.Code = FCode.TotalShortTermLiabilities Then
                    pair = candidate
                End If
            Next
        End If
        ' Each lookup takes the last period date whose year fits the document year, the year
        ' before it, or two years before. With no fit, LastOrDefault gives DateTime.MinValue, and
        ' SetValue writes only to a row carrying that date.
        Dim period = System.Linq.Enumerable.LastOrDefault(Of DateTime)(Periods, Function(x As DateTime) x.Date.Year = GetEndYear(x, doc.Year))
        Dim period1 = System.Linq.Enumerable.LastOrDefault(Of DateTime)(Periods, Function(x As DateTime) x.Date.Year = GetEndYear(x, doc.Year) - 1)
        Dim period2 = System.Linq.Enumerable.LastOrDefault(Of DateTime)(Periods, Function(x As DateTime) x.Date.Year = GetEndYear(x, doc.Year) - 2)
        ' СумПрдщ and СумПред both go to the previous period. If both parse, the later write wins,
        ' and both pass through IsCorrectValue's queues.
        SetValue(doc, node.Attributes("СумОтч"), period, pair.Value.Code)
        SetValue(doc, node.Attributes("СумПрдщ"), period1, pair.Value.Code)
        SetValue(doc, node.Attributes("СумПред"), period1, pair.Value.Code)
        SetValue(doc, node.Attributes("СумПрдшв"), period2, pair.Value.Code)
    End Sub

    ''' <summary>
    ''' A period on 1 January counts toward the year before it. For document year Y, GetEndYear
    ''' returns Y+1 for a 1 January date, so 1 January of Y+1 matches Y, and any other day matches
    ''' only if it falls in Y.
    ''' </summary>
    Private Function GetEndYear(ByVal day As DateTime, ByVal year As Integer) As Integer
        If day.Month = 1 AndAlso day.Day = 1 Then
            Return year + 1
        Else
            Return year
        End If
    End Function

    ''' <summary>
    ''' A missing attribute or a value that Decimal.TryParse rejects under the current culture is
    ''' skipped silently.
    ''' </summary>
    Private Sub SetValue(ByVal doc As XmlDoc, ByVal xmlValue As XmlAttribute, ByVal period As DateTime, ByVal code As FCode)
        Dim value As Decimal
        If xmlValue IsNot Nothing AndAlso Decimal.TryParse(xmlValue.Value, value) Then
            Try
                For Each row As FinanalizDataDS.FinanalizDataRow In _dataCopy.FinanalizData
                    If row.date_pick = period AndAlso row.finanaliz_id = _finanalizId Then
                        ' IsCorrectValue may change code and value through ByRef, so the column
                        ' and amount written below are the ones it leaves.
                        If IsCorrectValue(code, value, row, doc) Then
                            ' Example: value 1500 with Multiplier1C 1000 and a divisor of 1000000
                            ' stores the text form of 1.5.
                            DBCommon.SetDbValue(row, ColumnName(code), CStr((value * doc.Multiplier1C / MultiplierFa)), DBCommon.DBTypeEnum.ncfactorvalue)
                        End If
                        ' Only the first row for this period and id is considered, whether or not
                        ' a value was written to it.
                        Exit For
                    End If
                Next
            Catch ex As Exception
                Logger.Error("Ошибка при изменении значения показателя", ex)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' The FinanalizData column of a code: "b" and the code for a balance line, "r" and the code for a
    ''' line of ResultValues. Pre-tax profit, current tax and net profit carry codes of their own and
    ''' sit in r140, r150 and r190. A code without a column throws in SetValue, which logs it.
    ''' </summary>
    Private Shared Function ColumnName(ByVal code As FCode) As String
        Select Case code
            Case FCode.ProfitBeforeTax : Return "r140"
            Case FCode.CurrentIncomeTax : Return "r150"
            Case FCode.NetProfitSummary : Return "r190"
            Case FCode.TotalNonCurrentAssets : Return "b190"
        End Select
        ' ToString("000") pads to at least three digits, so a balance code whose value is 7 gives
        ' b007.
        Return If(CFactorInfo.ResultValues.ContainsKey(code), "r", "b") & CInt(code).ToString("000")
    End Function

    ''' <summary>
    ''' Returns False only for amounts held in a queue. For every other code, SetValue stores the
    ''' value, after any change made here through ByRef. Some branches also write a column directly
    ''' and record the row for RecalculationValues. A row can be recorded several times, which only
    ''' repeats its sums.
    ''' </summary>
    Private Function IsCorrectValue(ByRef code As FCode, ByRef value As Decimal, ByVal finanalizDataRow As FinanalizDataDS.FinanalizDataRow, ByVal xmlDoc As XmlDoc) As Boolean
        ' The revaluation reserve is never written by itself. It is queued and added to the next
        ' additional-capital value, and the sum is stored as UnassignedEquityItem. This relies on
        ' the reserve being read first for the same period. With an empty queue the
        ' additional-capital value is stored alone.
        If code = FCode.AdditionalCapitalExcludingRevaluation Then
            If _revaluationReserves.Count > 0 Then
                value = value + _revaluationReserves(0)
                _revaluationReserves.Remove(_revaluationReserves(0))
            End If
            code = FCode.UnassignedEquityItem
            Return True
        ElseIf code = FCode.AssetRevaluationReserve Then
            _revaluationReserves.Add(value)
            Return False
        ElseIf code = FCode.LongTermEstimatedLiabilities Then
            ' Long-term estimated liabilities are only queued. The next short-term
            ' estimated-liability value from the same document takes the earliest queued amount,
            ' and the sum is stored as DeferredRevenueOther. Pairing goes by queue position, so it
            ' holds only when the long-term element is walked first.
            _estimatedLiabilities.Add(value)
            Return False
        ElseIf code = FCode.ShortTermEstimatedLiabilities Then
            If _estimatedLiabilities.Count > 0 Then
                value = value + _estimatedLiabilities(0)
                _estimatedLiabilities.Remove(_estimatedLiabilities(0))
            End If
            code = FCode.DeferredRevenueOther
            Return True
        ElseIf code = FCode.OtherNonCurrentAssets Then
            ' b150 is written here in addition to the column that SetValue derives from the code.
            ' Decimal.Divide throws on a zero divisor, and SetValue logs the exception.
            finanalizDataRow.b150 = Decimal.Divide(value * xmlDoc.Multiplier1C, MultiplierFa)
            Return True
        ElseIf code = FCode.NonCurrentFinancialInvestments Then
            finanalizDataRow.b140 = Decimal.Divide(value * xmlDoc.Multiplier1C, MultiplierFa)
            Return True
        ElseIf code = FCode.TotalNonCurrentAssets Then
            ' This b190 is later replaced by the component sum in RecalculationValues.
            finanalizDataRow.b190 = Decimal.Divide(value * xmlDoc.Multiplier1C, MultiplierFa)
            _nonCurrentAssetRows.Add(finanalizDataRow)
            Return True
        ElseIf code = FCode.NetProfitSummary Then
            finanalizDataRow.r190 = Decimal.Divide(value * xmlDoc.Multiplier1C, MultiplierFa)
            _netProfitRows.Add(finanalizDataRow)
            Return True
        ElseIf code = FCode.TotalLongTermLiabilities Then
            ' The row is only registered here; SetValue writes the total, and RecalculationValues
            ' later replaces it with its components' sum.
            _longTermLiabilityRows.Add(finanalizDataRow)
            Return True
        ElseIf code = FCode.TotalShortTermLiabilities Then
            _shortTermLiabilityRows.Add(finanalizDataRow)
            Return True
        ElseIf code = FCode.AssetsBalanceTotal Then
            _assetTotalRows.Add(finanalizDataRow)
            Return True
        ElseIf code = FCode.LiabilitiesBalanceTotal Then
            _liabilityTotalRows.Add(finanalizDataRow)
            Return True
        End If
        ' Every other code is stored unchanged.
        Return True
    End Function

    ''' <summary>
    ''' Without preserveChanges, values in the copy overwrite those in the target for rows matched
    ''' by primary key, and columns missing from the target's schema are ignored. Nothing loaded
    ''' reaches the caller's dataset until this runs.
    ''' </summary>
    Public Sub MergeDataSets()
        _targetData.Merge(_dataCopy, False, MissingSchemaAction.Ignore)
    End Sub

    ''' <summary>
    ''' These lists grow across all documents for the lifetime of the loader and are never
    ''' cleared. The queues below are cleared at the start of each document.
    ''' </summary>
    Private _nonCurrentAssetRows As List(Of FinanalizDataDS.FinanalizDataRow) = New List(Of FinanalizDataDS.FinanalizDataRow)
    Private _netProfitRows As List(Of FinanalizDataDS.FinanalizDataRow) = New List(Of FinanalizDataDS.FinanalizDataRow)
    Private _longTermLiabilityRows As List(Of FinanalizDataDS.FinanalizDataRow) = New List(Of FinanalizDataDS.FinanalizDataRow)
    Private _shortTermLiabilityRows As List(Of FinanalizDataDS.FinanalizDataRow) = New List(Of FinanalizDataDS.FinanalizDataRow)
    Private _assetTotalRows As List(Of FinanalizDataDS.FinanalizDataRow) = New List(Of FinanalizDataDS.FinanalizDataRow)
    Private _liabilityTotalRows As List(Of FinanalizDataDS.FinanalizDataRow) = New List(Of FinanalizDataDS.FinanalizDataRow)

    ''' <summary>
    ''' The two queues hold amounts waiting for their partner value in IsCorrectValue. LoadValues
    ''' clears them for each document.
    ''' </summary>
    Private _revaluationReserves As List(Of Decimal) = New List(Of Decimal)
    Private _estimatedLiabilities As List(Of Decimal) = New List(Of Decimal)
End Class
End Namespace
