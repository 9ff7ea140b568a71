' Wraps one financial-data row and turns a parameter name into a number computed from its columns.
' GetParameter either returns a single column, sums and subtracts several b- and r-columns, or
' builds a ratio by calling itself for the numerator and denominator pieces. Each ratio is left at
' 0 when its denominator is zero, and an unknown name shows an error box while the returned value
' stays 0. FinancialAnalyzer calls GetParameter on each state to build its statistics.
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Common

Public Class FinancialState
    Private Const investor_contribution As Double = 0
    Private Const employees_loans As Double = 0
    ''' <summary>
    ''' Nothing is cached: every property and parameter reads this row at call time.
    ''' </summary>
    Private _datarow As FinanalizDataDS.FinanalizDataRow

    Public Sub New(ByVal _datarow As FinanalizDataDS.FinanalizDataRow)
        Me._datarow = _datarow
    End Sub

#Region " Свойства "
    Friend ReadOnly Property AtDate() As DateTime
        Get
            Return _
             Me._datarow.date_pick
        End Get
    End Property
    ''' <summary>
    ''' Reads any column by name and converts it with CDbl, bypassing the named cases of
    ''' GetParameter.
    ''' </summary>
    Friend Function GetColumnValue(ByVal name As String) As Double
        Return _
         CDbl(Me._datarow(name))
    End Function

#End Region

    ''' <summary>
    ''' value starts at 0 and is the result for any branch that does not assign it.
    ''' </summary>
    Friend Function GetParameter(ByVal parameterName As String) As Double
        Dim value As Double
        Dim row As FinanalizDataDS.FinanalizDataRow

        row = Me._datarow

#Region " Расчет заданного коэффициента "
        With row
            Select Case parameterName
                Case "TotalAssets"  ' Суммарные активы б/пер
                    value = .b300

                Case "ExtrafloatingAssets"  ' Суммарные внеоборотные активы б/пер
                    value = .b190

                Case "CorrectedExtrafloatingAssets"  ' Суммарные внеоборотные активы
                    ' Adjusted non-current assets as a sum of separate columns, instead of the
                    ' single b190 used by ExtrafloatingAssets.
                    value = .b110 + .b120 + .b130 + .b135 + .b140 + .b150

                Case "FloatingAssets"  ' Суммарные оборотные активы б/пер
                    value = .b290

                Case "CorrectedFloatingAssets"  ' Суммарные оборотные активы
                    ' Current assets with b215 removed. ShorttermReceivableAccounts includes b215.
                    value = .b290 - .b215

                Case "PermanentAssets"  ' Суммарные внеоборотные активы - Основные средства б/пер (остаточная стоимость)
                    value = .b120

                Case "Resources"  ' Запасы
                    value = .b210

                Case "NDS"  ' Налог на добавленную стоимость по приобретенным ценностям
                    value = .b220

                Case "LongtermReceivableAccounts"  ' Дебиторская задолженность (долгосрочная) б/пер
                    value = .b230

                Case "ShortTermInvestments"  ' Краткосрочные финансовые вложения
                    value = .b250

                Case "Funds"  ' Денежные средства
                    value = .b260

                Case "QuickAssets"  ' Быстрореализуемые активы
                    value = .b260 + .b250 + .b240 + .b270

                Case "QuickFloatingAssets"  ' Быстрореализуемые активы б/пер
                    value = .b260 + .b250 - .b411

                Case "ShorttermReceivableAccounts"  ' Дебиторская задолженность (краткосрочная)
                    value = .b215 + .b240

                Case "ReceivableAccounts"  ' Дебиторская задолженность
                    value = .b230 + .b240

                Case "PotentiallyReturnableFloatingAssets"  ' Потенциально возвратные оборотные активы
                    value = .b940 + .b960

                Case "InternalFunds"  ' Собственные средства
                    ' Internal funds add b640 and b650 to b490, then subtract the lease column and
                    ' b411, rounded to 2 places.
                    value = Math.Round(.b490 + .b640 + .b650 - .lease - .b411, 2)

                Case "LoanCapital"  ' Заемный капитал
                    value = .b590 + .b690

                Case "MiscLiabilities"  ' Прочие обязательства
                    value = .b690 - .b620

                Case "Obligations"  ' Суммарные обязательства
                    value = .b520 + .b510 + .b610 + .b620 + .b630 + .b660

                Case "LongtermObligations"  ' Долгосрочные обязательства
                    value = .b520 + .b510

                Case "CurrentObligations"  ' Текущие обязательства
                    value = .b610 + .b620 + .b630 + .b660

                Case "NetReceipt"  ' Чистая выручка
                    value = .r010

                Case "PrimeCost"  ' Себестоимость проданных товаров, продукции и услуг
                    value = .r020 + .r030 + .r040

                Case "ConstantCost"  ' Постоянные расходы
                    value = .r030 + .r040

                Case "VariableCost"  ' Переменные расходы
                    value = .r020

                Case "GrossReceipt"  ' Валовая выручка
                    ' ForsData (cr90) важнее, т.к. исходя из сообщения с сервера
                    ' r010 == cr90 + r060
                    ' r060 == 0 - ошибка ввода данных
                    If .cr90 > 0 Then
                        value = .cr90
                    Else
                        value = .r010
                    End If
                    value = Math.Round(value, 2)

                Case "MonthlyAveragedReceipt"  ' Выручка в среднем за один месяц просмотра
                    ' The divisor is the number of months before the record date, and a January
                    ' date counts as 12. For example, a 1 April record with gross receipt 900
                    ' gives 900 / 3 = 300.
                    Dim n As Integer = 12
                    If Me.AtDate.Month > 1 Then
                        n = Me.AtDate.Month - 1
                    End If
                    value = Math.Round(GetParameter("GrossReceipt") / n, 2)

                Case "NetProfit"  ' Чистая прибыль
                    value = .r190

                Case "AbsoluteLiquidityCoef"  ' Коэффициент абсолютной ликвидности
                    ' Common ratio pattern: the denominator is fetched first, value is reset to 0,
                    ' and division happens only when the denominator is nonzero. Each nested
                    ' GetParameter call recomputes its part from the row.
                    Dim scoe As Double = GetParameter("CurrentObligations")
                    value = 0
                    If scoe <> 0 Then
                        value = Math.Round(GetParameter("QuickFloatingAssets") / scoe, 2)
                    End If

                Case "CurrentLiquidityCoef"  ' Коэффициент текущей ликвидности
                    Dim scoe As Double = GetParameter("CurrentObligations")
                    value = 0
                    If scoe <> 0 Then
                        value = Math.Round(GetParameter("QuickAssets") / scoe, 2)
                    End If

                Case "ObligationSecurityCoef"  ' Коэффициент обеспеченности обязательств
                    Dim scoe As Double = GetParameter("Obligations")
                    value = 0
                    If scoe <> 0 Then
                        value = Math.Round((GetParameter("CorrectedExtrafloatingAssets") + GetParameter("QuickAssets")) / scoe, 2)
                    End If

                Case "CurrentSolvencyCoef"  ' Коэффициент текущей платежеспособности
                    ' Obligations divided by one month's receipt. For example, current obligations
                    ' 600 with monthly receipt 300 give 2.
                    Dim scoe As Double = GetParameter("MonthlyAveragedReceipt")
                    value = 0
                    If scoe <> 0 Then
                        value = Math.Round(GetParameter("CurrentObligations") / scoe, 2)
                    End If

                Case "AutonomyCoef"  ' Коэффициент автономии
                    Dim scoe As Double = GetParameter("TotalAssets")
                    value = 0
                    If scoe <> 0 Then
                        value = Math.Round(GetParameter("InternalFunds") / scoe, 2)
                    End If

                Case "InternalFundsSecurityCoef"  ' Коэффициент обеспеченности собственными средствами
                    Dim scoe As Double = GetParameter("FloatingAssets")
                    value = 0
                    If scoe <> 0 Then
                        value = Math.Round((GetParameter("InternalFunds") - GetParameter("CorrectedExtrafloatingAssets")) / scoe, 2)
                    End If

                Case "ExpiredDebtsFraction"  ' Доля просроченных долгов в обязательствах
                    ' Fraction of b700, rounded to 4 places rather than the 2 used by most
                    ' coefficients.
                    Dim scoe As Double = .b700
                    value = 0
                    If scoe <> 0 Then
                        value = Math.Round(.b620 / scoe, 4)
                    End If

                Case "ReceivableAccountsFraction"  ' Доля дебиторской задолженности в валюте баланса
                    Dim scoe As Double = GetParameter("TotalAssets")
                    value = 0
                    If scoe <> 0 Then
                        value = Math.Round((GetParameter("LongtermReceivableAccounts") + GetParameter("ShorttermReceivableAccounts") + GetParameter("PotentiallyReturnableFloatingAssets")) / scoe, 2)
                    End If

                Case "ROA"
                    Dim scoe As Double = GetParameter("TotalAssets")
                    value = 0
                    If scoe <> 0 Then
                        ' Rounded to 4 places, like NetProfitNorm below.
                        value = Math.Round(GetParameter("NetProfit") / scoe, 4)
                    End If

                Case "NetProfitNorm"
                    Dim scoe As Double = GetParameter("NetReceipt")
                    value = 0
                    If scoe <> 0 Then
                        value = Math.Round(GetParameter("NetProfit") / scoe, 4)
                    End If

                Case "ObligationsSecurityTotalCoef"  ' Коэффициент обеспеченности обязательств по активам
                    ' Denominator is LoanCapital (b590 + b690) minus b640, b650 and b660. The next
                    ' case uses the same denominator.
                    Dim scoe As Double = .b590 + .b690 - .b640 - .b650 - .b660
                    value = 0
                    If scoe <> 0 Then
                        value = Math.Round(GetParameter("TotalAssets") / scoe, 2)
                    End If

                Case "ObligationsSecurityFloatingCoef"  ' Коэффициент обеспеченности обязательств по оборотным активам
                    Dim scoe As Double = .b590 + .b690 - .b640 - .b650 - .b660
                    value = 0
                    If scoe <> 0 Then
                        ' Numerator is b290 minus b220, unlike CorrectedFloatingAssets, which
                        ' subtracts b215.
                        value = Math.Round((.b290 - .b220) / scoe, 2)
                    End If

                Case "NetAssets"
                    ' Sum of the adjusted non-current and current asset columns minus b411 and the
                    ' obligation columns listed, rounded to 2 places.
                    value = _
                     Math.Round(.b110 + .b120 + .b130 + .b135 + .b140 + .b150 + .b210 + .b220 + .b230 + .b240 + .b250 + .b260 + .b270 - .b411 - .b510 - .b520 - .b610 - .b620 - .b630 - .b650 - .b660, 2) - 0

                Case "DebtsFraction"  ' Доля долгов в валюте баланса
                    Dim scoe As Double = .b700
                    value = 0
                    If scoe <> 0 Then
                        ' Obligations plus b640 and b650 as a share of b700, rounded to 4 places.
                        value = Math.Round((GetParameter("Obligations") + .b640 + .b650) / scoe, 4)
                    End If

                Case "ShorttermDebtsFraction"  ' Доля краткосрочных долгов в валюте баланса
                    Dim scoe As Double = .b700
                    value = 0
                    If scoe <> 0 Then
                        ' Only the b621–b625 columns form the short-term numerator.
                        value = Math.Round((.b621 + .b622 + .b623 + .b624 + .b625) / scoe, 4)
                    End If

                Case "BankruptEstate"
                    ' b300 minus b190, b220 and b230.
                    value = .b300 - .b190 - .b220 - .b230

                Case Else
                    ' This branch assigns no value, so if the call returns, the result is 0.
                    Common.Alert.ShowErrorBox(New Exception("FinancialState.GetParameter: illegal parameter name " & parameterName))
            End Select
        End With
#End Region

        Return value
    End Function


End Class
