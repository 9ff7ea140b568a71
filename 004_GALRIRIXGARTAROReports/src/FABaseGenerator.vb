' Turns the financial analysis of one procedure into HTML fragments for report template cells. The
' fragments are plain values, per-period series tables with optional charts, and multi-period
' balance tables. Most Eval methods map an upper-cased parameter key to one output and read
' through three lazily built caches: the period data rows, the analysis header found through the
' first data row, and a FinancialAnalyzer built over those rows. Each cache is filled on first
' access and kept for the life of the instance, so every output of one generator reflects the data
' as it was first read. GetFormatedRows lays per-period values out in HTML rows of six periods,
' and charts are added only when ImageLevel is All.
Imports GALRIRIX.GARTARO.Common
Imports System.Text
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.Data

''' <summary>
''' Генератор базовых параметров и расчётных коэффициентов для Финансового анализа
''' </summary>
Public Class FABaseGenerator
    Inherits BaseGenerator

#Region " fields "

    ' Идентификатор Финансового анализа процедуры
    Private _FA As Guid = Guid.Empty
    ' Финансовый анализ и его данные
    Private _fa_ds As FinanalizDS

    ''' <summary>
    ''' Holds the period data rows of the analysis. FADataCache fills it on first read and nothing
    ''' resets it. Together with _fa_ds and _fin_analyzer it forms the whole cached state of this
    ''' generator, so later database changes are not seen by the same instance.
    ''' </summary>
    Private _fad_ds As FinanalizDataDS

    ' Финансовый анализатор
    Private _fin_analyzer As FinancialAnalyzer
#End Region

#Region " definitions "
    ''' <summary>
    ''' HTML bold marker text, kept as a protected constant so derived generators can emit it as
    ''' cell content.
    ''' </summary>
    Protected Const NotImplemented As String = "<b>НЕ РЕАЛИЗОВАНО</b>"
#End Region

#Region "constructors and initialization"

    ''' <summary>
    ''' The first five ids go to BaseGenerator unchanged. AFinanalizID selects a specific analysis;
    ''' passing Guid.Empty makes FADataCache fall back to the active analysis for ManProcID.
    ''' </summary>
    Public Sub New(DocId As Guid, AManProcID As Guid, AManagerID As Guid, ADeptorID As Guid, AProcedureID As Guid, AFinanalizID As Guid)
        MyBase.New(DocId, AManProcID, AManagerID, ADeptorID, AProcedureID)
        _FA = AFinanalizID
    End Sub

#End Region

#Region " Protected Properties "

    ''' <summary>
    ''' Loads the period rows once: by analysis id when the constructor was given one, otherwise the
    ''' active analysis for ManProcID. FACache, FinAnalyzer and GetFormatedRows all read through
    ''' this property, so the choice made here decides which analysis the whole report shows.
    ''' </summary>
    Protected ReadOnly Property FADataCache As FinanalizDataDS
        Get
            If _fad_ds Is Nothing Then
                If _FA <> Guid.Empty Then
                    _fad_ds = Data.BO.FinanalizDataBO.GetList(_FA)
                Else
                    _fad_ds = Data.BO.FinanalizDataBO.GetActive(ManProcID)
                End If
            End If
            Return _fad_ds
        End Get
    End Property

    ''' <summary>
    ''' Finds the analysis header through the finanaliz_id of the first data row rather than through
    ''' _FA, so it also works when the rows came from GetActive. Because it reads row 0, it needs
    ''' FADataCache to hold at least one row.
    ''' </summary>
    Protected ReadOnly Property FACache As FinanalizDS
        Get
            If _fa_ds Is Nothing Then
                _fa_ds = Data.BO.FinanalizBO.GetById(FADataCache.FinanalizData(0).finanaliz_id)
            End If
            Return _fa_ds
        End Get
    End Property


    ''' <summary>
    ''' Built once over the same cached rows. The series Eval methods test its GetTotalCount before
    ''' asking it for any vector, and EvalBaseParams and EvalOperatedActivity read single values
    ''' from it.
    ''' </summary>
    Protected ReadOnly Property FinAnalyzer As FinancialAnalyzer
        Get
            If _fin_analyzer Is Nothing Then
                _fin_analyzer = New FinancialAnalyzer(FADataCache)
            End If
            Return _fin_analyzer
        End Get
    End Property

#End Region

#Region "Финансовый аналитический отчет, шаб."

#Region "ЧАСТЬ 1. БАЗОВЫЕ ПАРАМЕТРЫ"

    ''' <summary>
    ''' Формирует содержание ячейки с базовым параметром таблицы Финансового анализа
    ''' </summary>
    ''' <param name="paramName">Полное имя параметра</param>
    Protected Function EvalBaseParams(ByVal paramName As String) As String

        ' Unknown keys fall through the Select and leave this empty, so a cell with an unmatched
        ' key renders blank.
        Dim value As String = String.Empty

        ' Only the upper-cased key is compared, so the match ignores case; for example
        ' "finanaliz.nds" selects the FINANALIZ.NDS case. The key is matched whole here, unlike
        ' the split on dots used by the coefficient methods.
        Select Case paramName.ToUpper
            Case "FINANALIZ.UNIT"
                ' Чиcло
                value = FACache.Finanaliz(0).unit
            ' A null creation date leaves the cell empty instead of formatting a missing value.
            Case "FINANALIZ.GENONDATE"
                ' Составлено на
                If Not FACache.Finanaliz(0).IsNull("date_created") Then
                    value = Util.GetDate(FACache.Finanaliz(0).date_created, Util.DateFormat.fmtNumericDate)
                End If
            ' The "d" format uses the short date pattern of the current culture, unlike the fixed
            ' dd.MM.yy used for period dates in GetFormatedRows.
            Case "FINANALIZ.PERIOD.BEGIN"
                ' Начальная дата анализа
                value = FinAnalyzer.BeginAnalisysDate.ToString("d")
            Case "FINANALIZ.PERIOD.END"
                ' Конечная дата анализа
                value = FinAnalyzer.EndAnalisysDate.ToString("d")
            ' These four values come from GetBaseParam with FinancWellFoundnessIndexes, and the
            ' next four come from GetBaseParamFromAnalisysResults with
            ' FinancProfitAnalisysResultIndexes. All are rendered with plain ToString, so no
            ' rounding or grouping is applied here.
            Case "FINANALIZ.REQUIREDACTIVES"
                ' Сумма требуемых средств (доукомплектование оборотного капитала)
                value = FinAnalyzer.GetBaseParam(FinancWellFoundnessIndexes.ExtrafloatingAssets).ToString
            Case "FINANALIZ.NDS"
                ' НДС
                value = FinAnalyzer.GetBaseParam(FinancWellFoundnessIndexes.NDS).ToString
            Case "FINANALIZ.DEBITORDEBTS"
                ' Сумма долгосрочной дебиторской задолженности
                value = FinAnalyzer.GetBaseParam(FinancWellFoundnessIndexes.LongtermReceivableAccounts).ToString
            Case "FINANALIZ.PROPERTYTOSELL"
                ' Сумма имущества должника на реализацию
                value = FinAnalyzer.GetBaseParam(FinancWellFoundnessIndexes.BankruptEstate).ToString
            Case "FINANALIZ.COST"
                ' Себестоимость реализации
                value = FinAnalyzer.GetBaseParamFromAnalisysResults(FinancProfitAnalisysResultIndexes.PrimeCost).ToString
            Case "FINANALIZ.VARIABLE_COST"
                ' Сумма переменных затрат
                value = FinAnalyzer.GetBaseParamFromAnalisysResults(FinancProfitAnalisysResultIndexes.VariableCost).ToString
            Case "FINANALIZ.CONSTANT_COST"
                ' Сумма постоянных затрат
                value = FinAnalyzer.GetBaseParamFromAnalisysResults(FinancProfitAnalisysResultIndexes.ConstantCost).ToString
            Case "FINANALIZ.RECEIPTS"
                ' выручка
                value = FinAnalyzer.GetBaseParamFromAnalisysResults(FinancProfitAnalisysResultIndexes.NetReceipt).ToString
        End Select

        EvalBaseParams = value

    End Function


#End Region

#Region "ЧАСТЬ 2.РАСЧЕТНЫЕ КОЭФФИЦИЕНТЫ"

    ''' <summary>
    ''' Формирует содержание ячейки с базовым показателем таблицы Финансового анализа
    ''' </summary>
    ''' <param name="paramName">Полное имя параметра</param>
    Protected Function EvalBaseCoef(ByVal paramName As String) As String

        ' No analysis rows means there are no series to show, so the cell stays empty and no chart
        ' is attempted.
        If FinAnalyzer.GetTotalCount = 0 Then Return String.Empty

        Dim sb = New StringBuilder()
        Dim ds As DateValueSeries
        ' Only the second dot-separated segment is matched, so "FINANALIZ.TF3" and "x.tf3.y" both
        ' select TF3. The key must contain at least one dot, because index 1 is read from the
        ' split result.
        Select Case paramName.ToUpper.Split("."c)(1)
            ' Every TF case follows the same steps: fetch one series from the analyzer, append its
            ' table to sb, then offer a chart whose name is the lower-cased key. GenerateImage may
            ' add nothing, which leaves only the table.
            Case "TF1"
                'Совокупные активы
                ds = FinAnalyzer.GetAnalisysVector(FinancWellFoundnessIndexes.TotalAssets)
                ' The False, False table flags with a chart using default formatting are the plain
                ' form used for amounts in this method, except for TF15.
                FAReportHelper.AppendSeriesTable(sb, ds, False, False)
                GenerateImage(sb, "tf1", ds)
            Case "TF2"
                ds = FinAnalyzer.GetAnalisysVector(FinancWellFoundnessIndexes.CorrectedExtrafloatingAssets)
                FAReportHelper.AppendSeriesTable(sb, ds, False, False)
                GenerateImage(sb, "tf2", ds)
            Case "TF3"
                'Оборотные активы
                ds = FinAnalyzer.GetAnalisysVector(FinancWellFoundnessIndexes.FloatingAssets)
                FAReportHelper.AppendSeriesTable(sb, ds, False, False)
                GenerateImage(sb, "tf3", ds)
            Case "TF4"
                ds = FinAnalyzer.GetAnalisysVector(FinancWellFoundnessIndexes.LongtermReceivableAccounts)
                FAReportHelper.AppendSeriesTable(sb, ds, False, False)
                GenerateImage(sb, "tf4", ds)
            Case "TF5"
                ds = FinAnalyzer.GetAnalisysVector(FinancWellFoundnessIndexes.QuickAssets)
                FAReportHelper.AppendSeriesTable(sb, ds, False, False)
                GenerateImage(sb, "tf5", ds)
            Case "TF6"
                ds = FinAnalyzer.GetAnalisysVector(FinancWellFoundnessIndexes.QuickFloatingAssets)
                FAReportHelper.AppendSeriesTable(sb, ds, False, False)
                GenerateImage(sb, "tf6", ds)
            Case "TF7"
                ds = FinAnalyzer.GetAnalisysVector(FinancWellFoundnessIndexes.ShorttermReceivableAccounts)
                FAReportHelper.AppendSeriesTable(sb, ds, False, False)
                GenerateImage(sb, "tf7", ds)
            Case "TF8"
                ds = FinAnalyzer.GetAnalisysVector(FinancWellFoundnessIndexes.PotentiallyReturnableFloatingAssets)
                FAReportHelper.AppendSeriesTable(sb, ds, False, False)
                GenerateImage(sb, "tf8", ds)
            Case "TF9"
                ds = FinAnalyzer.GetAnalisysVector(FinancWellFoundnessIndexes.InternalFunds)
                FAReportHelper.AppendSeriesTable(sb, ds, False, False)
                GenerateImage(sb, "tf9", ds)
            Case "TF10"
                ds = FinAnalyzer.GetAnalisysVector(FinancWellFoundnessIndexes.Obligations)
                FAReportHelper.AppendSeriesTable(sb, ds, False, False)
                GenerateImage(sb, "tf10", ds)
            Case "TF11"
                ds = FinAnalyzer.GetAnalisysVector(FinancWellFoundnessIndexes.LongtermObligations)
                FAReportHelper.AppendSeriesTable(sb, ds, False, False)
                GenerateImage(sb, "tf11", ds)
            Case "TF12"
                ds = FinAnalyzer.GetAnalisysVector(FinancWellFoundnessIndexes.CurrentObligations)
                FAReportHelper.AppendSeriesTable(sb, ds, False, False)
                GenerateImage(sb, "tf12", ds)
            Case "TF13"
                ds = FinAnalyzer.GetAnalisysVector(FinancWellFoundnessIndexes.NetReceipt)
                FAReportHelper.AppendSeriesTable(sb, ds, False, False)
                GenerateImage(sb, "tf13", ds)
            Case "TF14"
                ds = FinAnalyzer.GetAnalisysVector(FinancWellFoundnessIndexes.GrossReceipt)
                FAReportHelper.AppendSeriesTable(sb, ds, False, False)
                GenerateImage(sb, "tf14", ds)
            Case "TF15"
                'Среднемесячная выручка
                ds = FinAnalyzer.GetAnalisysVector(FinancWellFoundnessIndexes.MonthlyAveragedReceipt)
                ' TF15 is the only case in this method that passes True as the last table flag and
                ' FormatWithScale True to the chart.
                FAReportHelper.AppendSeriesTable(sb, ds, False, True)
                GenerateImage(sb, "tf15", ds, True)
            Case "TF16"
                ds = FinAnalyzer.GetAnalisysVector(FinancWellFoundnessIndexes.NetProfit)
                FAReportHelper.AppendSeriesTable(sb, ds, False, False)
                GenerateImage(sb, "tf16", ds)
        End Select

        ' An unmatched key leaves sb empty, so the cell renders blank.
        EvalBaseCoef = sb.ToString
    End Function

#Region "2.1.Коэффициенты ликвидности"

    ''' <summary>
    ''' Формирует содержание ячейки с расчётным коэфициентом таблицы Финансового анализа
    ''' </summary>
    ''' <param name="paramName">Полное имя параметра</param>
    Protected Function EvalSolvencyCoef(ByVal paramName As String) As String

        If FinAnalyzer.GetTotalCount = 0 Then Return String.Empty

        Dim sb = New StringBuilder()
        Dim ds As DateValueSeries
        Select Case paramName.ToUpper.Split("."c)(1)
            ' All four liquidity series keep the plain False, False table flags but are charted
            ' with FormatWithScale True.
            Case "TF17"

                ds = FinAnalyzer.GetAnalisysVector(FinancWellFoundnessIndexes.AbsoluteLiquidityCoef)
                FAReportHelper.AppendSeriesTable(sb, ds, False, False)
                GenerateImage(sb, "tf17", ds, True)


            Case "TF18"

                ds = FinAnalyzer.GetAnalisysVector(FinancWellFoundnessIndexes.CurrentLiquidityCoef)
                FAReportHelper.AppendSeriesTable(sb, ds, False, False)
                GenerateImage(sb, "tf18", ds, True)

            Case "TF19"

                ds = FinAnalyzer.GetAnalisysVector(FinancWellFoundnessIndexes.ObligationSecurityCoef)
                FAReportHelper.AppendSeriesTable(sb, ds, False, False)
                GenerateImage(sb, "tf19", ds, True)

            Case "TF20"

                'Текущая платежеспособность
                ds = FinAnalyzer.GetAnalisysVector(FinancWellFoundnessIndexes.CurrentSolvencyCoef)
                FAReportHelper.AppendSeriesTable(sb, ds, False, False)
                GenerateImage(sb, "tf20", ds, True)


        End Select
        EvalSolvencyCoef = sb.ToString
    End Function

#End Region

#Region "2.2. Коэффициенты финансовой устойчивости"

    ''' <summary>
    ''' Формирует содержание ячейки с расчётным коэфициентом таблицы Финансового анализа
    ''' </summary>
    ''' <param name="paramName">Полное имя параметра</param>
    Protected Function EvalStabilityCoef(ByVal paramName As String) As String

        If FinAnalyzer.GetTotalCount = 0 Then Return String.Empty

        Dim sb = New StringBuilder()
        Dim ds As DateValueSeries
        Select Case paramName.ToUpper.Split("."c)(1)
            Case "TF21"
                ds = FinAnalyzer.GetAnalisysVector(FinancWellFoundnessIndexes.AutonomyCoef)
                FAReportHelper.AppendSeriesTable(sb, ds, False, False)
                GenerateImage(sb, "tf21", ds, True)
            Case "TF22"
                'Обеспеченность соб. оборотн. срдс-ми
                ds = FinAnalyzer.GetAnalisysVector(FinancWellFoundnessIndexes.InternalFundsSecurityCoef)
                FAReportHelper.AppendSeriesTable(sb, ds, False, False)
                GenerateImage(sb, "tf22", ds, True)
            ' TF23 uses the percent pairing: True as the third table argument and FormatAsPercent
            ' True on the chart. TF25, TF26, TF36_1 and TF37_1 use the same pairing.
            Case "TF23"
                'Доля просроч. деб. в обяз.
                ds = FinAnalyzer.GetAnalisysVector(FinancWellFoundnessIndexes.ExpiredDebtsFraction)
                FAReportHelper.AppendSeriesTable(sb, ds, True, False)
                GenerateImage(sb, "tf23", ds, False, True)
            ' TF24 is a fraction as well, but it is shown in the plain table form with a scaled
            ' chart, not the percent pairing.
            Case "TF24"
                'Доля деб.зад. в активах
                ds = FinAnalyzer.GetAnalisysVector(FinancWellFoundnessIndexes.ReceivableAccountsFraction)
                FAReportHelper.AppendSeriesTable(sb, ds, False, False)
                GenerateImage(sb, "tf24", ds, True)
        End Select

        EvalStabilityCoef = sb.ToString
    End Function

#End Region

#Region "2.3.Коэффициенты деловой активности"

    ''' <summary>
    ''' Формирует содержание ячейки с расчётным коэфициентом таблицы Финансового анализа
    ''' </summary>
    ''' <param name="paramName">Полное имя параметра</param>
    Protected Function EvalActivityCoef(ByVal paramName As String) As String

        If FinAnalyzer.GetTotalCount = 0 Then Return String.Empty

        Dim sb = New StringBuilder()
        Dim ds As DateValueSeries
        Select Case paramName.ToUpper.Split("."c)(1)
            ' Both activity coefficients are shown with the percent pairing of table and chart
            ' flags.
            Case "TF25"
                'Рентабельность активов
                ds = FinAnalyzer.GetAnalisysVector(FinancWellFoundnessIndexes.ROA)
                FAReportHelper.AppendSeriesTable(sb, ds, True, False)
                GenerateImage(sb, "tf25", ds, False, True)
            Case "TF26"
                'Уровень рентабельности
                ds = FinAnalyzer.GetAnalisysVector(FinancWellFoundnessIndexes.NetProfitNorm)
                FAReportHelper.AppendSeriesTable(sb, ds, True, False)
                GenerateImage(sb, "tf26", ds, False, True)
        End Select


        EvalActivityCoef = sb.ToString
    End Function

#End Region

#Region "2.4. Коэффициенты, характ. ф-вую несостоятельность"

    ''' <summary>
    ''' Формирует содержание ячейки с расчётным коэфициентом таблицы Финансового анализа
    ''' </summary>
    ''' <param name="paramName">Полное имя параметра</param>
    Protected Function EvalFictbankruptCoef(ByVal paramName As String) As String

        If FinAnalyzer.GetTotalCount = 0 Then Return String.Empty

        Dim sb = New StringBuilder()
        Dim ds As DateValueSeries
        Select Case paramName.ToUpper.Split("."c)(1)
            ' TF30 and TF31 are charted with scaling; TF32 (net assets) uses the default chart
            ' formatting, as the amount series in EvalBaseCoef do.
            Case "TF30"
                ds = FinAnalyzer.GetAnalisysVector(FinancWellFoundnessIndexes.ObligationsSecurityTotalCoef)
                FAReportHelper.AppendSeriesTable(sb, ds, False, False)
                GenerateImage(sb, "tf30", ds, True)
            Case "TF31"
                ds = FinAnalyzer.GetAnalisysVector(FinancWellFoundnessIndexes.ObligationsSecurityFloatingCoef)
                FAReportHelper.AppendSeriesTable(sb, ds, False, False)
                GenerateImage(sb, "tf31", ds, True)
            Case "TF32"
                ds = FinAnalyzer.GetAnalisysVector(FinancWellFoundnessIndexes.NetAssets)
                FAReportHelper.AppendSeriesTable(sb, ds, False, False)
                GenerateImage(sb, "tf32", ds)
        End Select

        EvalFictbankruptCoef = sb.ToString
    End Function

#End Region

#End Region

#Region "ЧАСТЬ 3. Структура финансового состояния"

    ''' <summary>
    ''' Формирует содержание ячейки с расчётным коэфициентом таблицы Финансового анализа
    ''' </summary>
    ''' <param name="paramName">Полное имя параметра</param>
    Protected Function EvalAssets(ByVal paramName As String) As String
        If FinAnalyzer.GetTotalCount = 0 Then Return String.Empty      'Если результаты фин. анализа отсутствуют, то параметры не заполняем
        'Таблица состоит из трёх частей
        Const TABLE_HEADER As String = "<table border=""1"" cellspacing=""0"" cellpadding=""3"">"
        Const TABLE_FOOTER As String = "</table>"
        Dim sb = New StringBuilder()

        ' Unlike the series methods, these cases build whole tables from GetFormatedRows. One list
        ' holds the rows of period dates, and each balance line has its own list of value rows;
        ' AppendPeriodRow receives both lists together with the caption.
        Select Case paramName.ToUpper.Split("."c)(1)
            Case "TF27"
                'Анализ объёмов и структуры активов
                Dim dates = GetFormatedRows("date_pick", "Периоды", False, "vsego")
                ' The inner class matches the class=inner cells that GetFormatedRows writes. Only
                ' TF27 appends this style block.
                Dim innerTableStyle = "<style type=""text/css"">" & _
                                      "TABLE.inner{border:none; border-collapse: collapse;border-top-color:white;}" & _
                                      "TD.inner {border:none; border-top:solid 1.0pt;border-top-color:grey;} " & _
                                      "TD.firstrow{border:none;}" &
                                      "</style>"
                sb.Append(innerTableStyle)
                'Активы
                Dim values As ArrayList
                sb.Append("<br><br><b>Активы</b><br>")
                sb.Append(TABLE_HEADER)

                '1.Внеоборотные активы
                values = Me.GetFormatedRows("b190", "Значение <br>(уд. вес, %)", True, "b300")
                Dim caption = "<b>1. Внеоборотные активы</b>"
                FAReportHelper.AppendPeriodRow(caption, sb, dates, values)
                '- Нематериальные активы
                values = Me.GetFormatedRows("b110", "Значение <br>(уд. вес, %)", True, "b300")
                caption = "Нематериальные активы"
                FAReportHelper.AppendPeriodRow(caption, sb, dates, values)
                '- Основные средства
                values = Me.GetFormatedRows("b120", "Значение <br>(уд. вес, %)", True, "b300")
                caption = "Основные средства"
                FAReportHelper.AppendPeriodRow(caption, sb, dates, values)
                '- Незаверш. строительство
                values = Me.GetFormatedRows("b130", "Значение <br>(уд. вес, %)", True, "b300")
                caption = "Незаверш. строительство"
                FAReportHelper.AppendPeriodRow(caption, sb, dates, values)
                '- Дох. вложения в мат. ценности
                values = Me.GetFormatedRows("b135", "Значение <br>(уд. вес, %)", True, "b300")
                caption = "Дох. вложения в мат. ценности"
                FAReportHelper.AppendPeriodRow(caption, sb, dates, values)
                '- Долгоср. фин. вложения
                values = Me.GetFormatedRows("b140", "Значение <br>(уд. вес, %)", True, "b300")
                caption = "Долгоср. фин. вложения"
                FAReportHelper.AppendPeriodRow(caption, sb, dates, values)
                '- Отложенные налоговые активы
                values = Me.GetFormatedRows("b145", "Значение <br>(уд. вес, %)", True, "b300")
                caption = "Отложенные налоговые активы"
                FAReportHelper.AppendPeriodRow(caption, sb, dates, values)
                '- Прочие внеоборотн. активы
                values = Me.GetFormatedRows("b150", "Значение <br>(уд. вес, %)", True, "b300")
                caption = "Прочие внеоборотн. активы"
                FAReportHelper.AppendPeriodRow(caption, sb, dates, values)

                '2.Оборотные активы
                values = Me.GetFormatedRows("b290", "Значение <br>(уд. вес, %)", True, "b300")
                caption = "<b>2. Оборотные активы</b>"
                FAReportHelper.AppendPeriodRow(caption, sb, dates, values)
                '- Запасы
                values = Me.GetFormatedRows("b210", "Значение <br>(уд. вес, %)", True, "b300")
                caption = "Запасы"
                FAReportHelper.AppendPeriodRow(caption, sb, dates, values)
                '- НДС
                values = Me.GetFormatedRows("b220", "Значение <br>(уд. вес, %)", True, "b300")
                caption = "НДС"
                FAReportHelper.AppendPeriodRow(caption, sb, dates, values)
                '- Дебиторская задолженность (платежи по которой ожидаются более чем через 12 месяцев после отчетной даты)
                values = Me.GetFormatedRows("b230", "Значение <br>(уд. вес, %)", True, "b300")
                caption = "Дебиторская задолженность (платежи по которой ожидаются более чем через 12 месяцев после отчетной даты)"
                FAReportHelper.AppendPeriodRow(caption, sb, dates, values)
                '- Дебиторская задолженность (платежи по которой ожидаются в течение 12 месяцев после отчетной даты)
                values = Me.GetFormatedRows("b240", "Значение <br>(уд. вес, %)", True, "b300")
                caption = "Дебиторская задолженность (платежи по которой ожидаются в течение 12 месяцев после отчетной даты)"
                FAReportHelper.AppendPeriodRow(caption, sb, dates, values)
                '- Краткоср. фин. вложения
                values = Me.GetFormatedRows("b250", "Значение <br>(уд. вес, %)", True, "b300")
                caption = "Краткоср. фин. вложения"
                FAReportHelper.AppendPeriodRow(caption, sb, dates, values)
                '- Денежные средства
                values = Me.GetFormatedRows("b260", "Значение <br>(уд. вес, %)", True, "b300")
                caption = "Денежные средства"
                FAReportHelper.AppendPeriodRow(caption, sb, dates, values)
                '- Прочие оборотные активы
                values = Me.GetFormatedRows("b270", "Значение <br>(уд. вес, %)", True, "b300")
                caption = "Прочие оборотные активы"
                FAReportHelper.AppendPeriodRow(caption, sb, dates, values)

                '3.Совокупные активы
                values = Me.GetFormatedRows("b300", "Значение <br>(уд. вес, %)", True, "b300")
                caption = "<b>Совокупные активы</b>"
                FAReportHelper.AppendPeriodRow(caption, sb, dates, values)
                sb.Append(TABLE_FOOTER)

            Case "TF28"
                'Пассивы
                Dim dates = Me.GetFormatedRows("date_pick", "Отчётный период", False, "vsego")
                sb.Append(TABLE_HEADER)
                'Собственный капитал
                Dim values = Me.GetFormatedRows("b490", "Значение", False, "vsego")
                Dim caption = "Собственный капитал"
                FAReportHelper.AppendPeriodRow(caption, sb, dates, values)
                'Заемный капитал
                values = Me.GetFormatedRows("TF28_loan_capital", "Значение", False, "vsego")
                caption = "Заемный капитал"
                FAReportHelper.AppendPeriodRow(caption, sb, dates, values)
                'ВСЕГО
                values = Me.GetFormatedRows("b700", "Значение", False, "vsego")
                caption = "ВСЕГО"
                FAReportHelper.AppendPeriodRow(caption, sb, dates, values)
                sb.Append(TABLE_FOOTER)

            ' Same layout as TF28 but line by line, with every row shown as a plain value without
            ' shares.
            Case "TF29"
                'Статьи пассива
                Dim dates = GetFormatedRows("date_pick", "Период", False, "vsego")
                sb.Append("<br><br><b>Пассивы</b><br>")
                sb.Append(TABLE_HEADER)
                'Капитал и резервы
                Dim values As ArrayList
                Dim caption = "<b>Капитал и резервы</b>"
                values = GetFormatedRows("b490", "Значение", False, "vsego")
                FAReportHelper.AppendPeriodRow(caption, sb, dates, values)
                '- Уставный капитал
                caption = "Уставный капитал"
                values = GetFormatedRows("b410", "Значение", False, "vsego")
                FAReportHelper.AppendPeriodRow(caption, sb, dates, values)
                '- Собственные акции, выкупленные у акционеров
                caption = "Собственные акции, выкупленные у акционеров"
                values = GetFormatedRows("b411", "Значение", False, "vsego")
                FAReportHelper.AppendPeriodRow(caption, sb, dates, values)
                '- Добавочный капитал
                caption = "Добавочный капитал"
                values = GetFormatedRows("b420", "Значение", False, "vsego")
                FAReportHelper.AppendPeriodRow(caption, sb, dates, values)
                '- Резервный капитал
                caption = "Резервный капитал"
                values = GetFormatedRows("b430", "Значение", False, "vsego")
                FAReportHelper.AppendPeriodRow(caption, sb, dates, values)
                '- Нераспр. прибыль (непокрытый убыток)
                caption = "Нераспр. прибыль (непокрытый убыток)"
                values = GetFormatedRows("b470", "Значение", False, "vsego")
                FAReportHelper.AppendPeriodRow(caption, sb, dates, values)
                'Долгосрочные обязательства
                caption = "<b>Долгосрочные обязательства</b>"
                values = GetFormatedRows("b590", "Значение", False, "vsego")
                FAReportHelper.AppendPeriodRow(caption, sb, dates, values)
                'Краткосрочные обязательства
                caption = "<b>Краткосрочные обязательства</b>"
                values = GetFormatedRows("b690", "Значение", False, "vsego")
                FAReportHelper.AppendPeriodRow(caption, sb, dates, values)
                '- Кредиторская задолженность
                caption = "Кредиторская задолженность"
                values = GetFormatedRows("b620", "Значение", False, "vsego")
                FAReportHelper.AppendPeriodRow(caption, sb, dates, values)
                '- Прочее (займы и кредиты)
                caption = "Прочее (займы и кредиты)"
                values = GetFormatedRows("b610", "Значение", False, "vsego")
                FAReportHelper.AppendPeriodRow(caption, sb, dates, values)
                '- Совокупные пассивы
                caption = "<b>Совокупные пассивы</b>"
                values = GetFormatedRows("b700", "Значение", False, "vsego")
                FAReportHelper.AppendPeriodRow(caption, sb, dates, values)
                sb.Append(TABLE_FOOTER)

            ' Shares here are taken against the vsego base, which GetFormatedRows computes as b120
            ' + b130 + b135. These are exactly the three lines listed, so their percentages add up
            ' to about 100, apart from rounding.
            Case "TF33"
                'Иммобилизованные активы
                Dim dates = GetFormatedRows("date_pick", "Баланс. стоим. на", False, "vsego")
                sb.Append(TABLE_HEADER)
                'Основные средства
                Dim values = GetFormatedRows("b120", "Значение <br>(уд. вес, %)", True, "vsego")
                Dim caption = "<b>Основные средства</b>"
                FAReportHelper.AppendPeriodRow(caption, sb, dates, values)
                'Незавершенное строительство
                values = GetFormatedRows("b130", "Значение <br>(уд. вес, %)", True, "vsego")
                caption = "<b>Незавершенное строительство</b>"
                FAReportHelper.AppendPeriodRow(caption, sb, dates, values)
                'Доходные вложения в материальные ценности
                values = GetFormatedRows("b135", "Значение <br>(уд. вес, %)", True, "vsego")
                caption = "<b>Доходные вложения в материальные ценности</b>"
                FAReportHelper.AppendPeriodRow(caption, sb, dates, values)
                'ВСЕГО
                values = GetFormatedRows("vsego", "Значение <br>(уд. вес, %)", True, "vsego")
                caption = "<b>ВСЕГО</b>"
                FAReportHelper.AppendPeriodRow(caption, sb, dates, values)
                sb.Append(TABLE_FOOTER)
        End Select

        EvalAssets = sb.ToString
    End Function

#End Region

#Region "ЧАСТЬ 4.Анализ долгов и требований должника"

    ''' <summary>
    ''' Формирует содержание ячейки с расчётным коэфициентом таблицы Финансового анализа
    ''' </summary>
    ''' <param name="paramName">Полное имя параметра</param>
    Protected Function EvalLiabilities(ByVal paramName As String) As String

        If FinAnalyzer.GetTotalCount = 0 Then Return String.Empty      'Если результаты фин. анализа отсутствуют, то параметры не заполняем

        Dim sb = New StringBuilder()
        Dim ds As DateValueSeries

        Const TABLE_HEADER As String = "<table border=""1"" cellspacing=""0"" cellpadding=""3"">"
        Const TABLE_FOOTER As String = "</table>"

        ' Keys such as TF36_1 and TF37_1 come through the split unchanged, because only dots
        ' separate segments.
        Select Case paramName.ToUpper.Split("."c)(1)
            Case "TF34"
                'Анализ дебетовой задолженности
                'шапка таблицы
                sb.Append(TABLE_HEADER)
                ' Fixed six-column header; GetDebitorTable supplies the body rows under it.
                sb.Append(
                    "<tr align=""center""><td width=""10%"">№ п/п</td>" & _
                    "<td width=""30%"">Наименование дебитора</td>" & _
                    "<td width=""15%"">Сумма задолженности (тыс. руб.)</td>" & _
                    "<td width=""15%"">Доля в общей задолженности (%)</td>" & _
                    "<td width=""15%"">Средства, полученные от&#xA0;взыскания задолженности (тыс. руб.)</td>" & _
                    "<td width=""15%"">Примечание</td></tr>")
                'форматированные строки в таблице содержания дебиторов
                sb.Append(GetDebitorTable(True, True))
                sb.Append("</table>")

                ' The chart reloads the debitors from DeptorDebtsBO for ManProcID instead of
                ' reading the table HTML built above. It is skipped entirely unless ImageLevel is
                ' All.
                If ImageLevel = ImageGenerationLevel.All Then
                    'Создаём график изменения коэф. внутр. задолженности
                    Dim vs As New NameValueSeries 'Собираем массив на основе полученной таблицы
                    Dim debitors = Data.BO.DeptorDebtsBO.GetDeptors(ManProcID)
                    Dim name As String
                    Dim value As Double
                    ' A null name becomes an empty label and a null sum becomes 0, so each debitor
                    ' record still adds exactly one point.
                    For Each debitor In debitors.DeptorsDebt
                        name = String.Empty
                        value = 0
                        If Not debitor.IsDebitorNameNull Then name = debitor.DebitorName
                        If Not debitor.IsSummNull Then value = debitor.Summ
                        vs.Add(name, value)
                    Next
                    ' Fewer than two debitors gives no chart, the same two-point minimum that
                    ' GenerateImage applies to series. This chart is 640 by 240, half the height
                    ' of the series charts.
                    If vs.Count >= 2 Then sb.Append(CreateImageTag(FAReportHelper.CreateChartFile(" ", vs, SupportFolderName, "tf34", False, False, True, False, False), 640, 240))
                End If

            Case "TF35"
                ' The whole TF35 output comes from the analyzer's GetTF35 for this procedure,
                ' rendered by its ToString.
                sb.Append(FinAnalyzer.GetTF35(ManProcID).ToString)

            Case "TF36"
                'Структура обязательств 1/2
                Dim dates = GetFormatedRows("date_pick", "Период", False, "vsego")
                'Таблица
                Dim values As ArrayList
                Dim caption As String
                sb.Append(TABLE_HEADER)
                'Долгосрочные займы и кредиты
                caption = "Долгосрочные займы и кредиты"
                values = GetFormatedRows("b510", "Значение", False, "vsego")
                FAReportHelper.AppendPeriodRow(caption, sb, dates, values)
                'Прочие долгосрочные обязательства
                caption = "Прочие долгосрочные обязательства"
                values = GetFormatedRows("b520", "Значение", False, "vsego")
                FAReportHelper.AppendPeriodRow(caption, sb, dates, values)
                'Краткосрочные займы и кредиты
                caption = "Краткосрочные займы и кредиты"
                values = GetFormatedRows("b610", "Значение", False, "vsego")
                FAReportHelper.AppendPeriodRow(caption, sb, dates, values)
                'Кредиторская задолженность
                caption = "Кредиторская задолженность"
                values = GetFormatedRows("b620", "Значение", False, "vsego")
                FAReportHelper.AppendPeriodRow(caption, sb, dates, values)
                'Задолженность участникам (учредителям) по выплате доходов
                caption = "Задолженность участникам (учредителям) по выплате доходов"
                values = GetFormatedRows("b630", "Значение", False, "vsego")
                FAReportHelper.AppendPeriodRow(caption, sb, dates, values)
                'Доходы будущих периодов
                caption = "Доходы будущих периодов"
                values = GetFormatedRows("b640", "Значение", False, "vsego")
                FAReportHelper.AppendPeriodRow(caption, sb, dates, values)
                'Резервы предстоящих периодов
                caption = "Резервы предстоящих периодов"
                values = GetFormatedRows("b650", "Значение", False, "vsego")
                FAReportHelper.AppendPeriodRow(caption, sb, dates, values)
                'Прочие краткосрочные обязательства
                caption = "Прочие краткосрочные обязательства"
                values = GetFormatedRows("b660", "Значение", False, "vsego")
                FAReportHelper.AppendPeriodRow(caption, sb, dates, values)
                'ВСЕГО
                caption = "<b>ВСЕГО</b>"
                ' TF36_VSEGO adds the same eight fields listed above (b510, b520, b610, b620,
                ' b630, b640, b650 and b660), so the total row matches this table. The sum is not
                ' rounded to two places the way single fields are.
                values = GetFormatedRows("TF36_VSEGO", "Значение", False, "vsego")
                FAReportHelper.AppendPeriodRow(caption, sb, dates, values)
                sb.Append(TABLE_FOOTER)
            Case "TF36_1"
                ' Debt fraction series, shown with the percent pairing of table and chart flags.
                ds = FinAnalyzer.GetAnalisysVector(FinancWellFoundnessIndexes.DebtsFraction)
                FAReportHelper.AppendSeriesTable(sb, ds, True, False)
                GenerateImage(sb, "tf36_1", ds, False, True)

            Case "TF37"
                'Структура обязательств 2/2
                Dim dates = GetFormatedRows("date_pick", "Период", False, "vsego")
                'Таблица
                Dim values As ArrayList
                Dim caption As String
                sb.Append(TABLE_HEADER)
                'Поставщики и подрядчики
                caption = "Поставщики и подрядчики"
                values = GetFormatedRows("b621", "Значение", False, "vsego")
                FAReportHelper.AppendPeriodRow(caption, sb, dates, values)
                'Задолженность перед персоналом организации
                caption = "Задолженность перед персоналом организации"
                values = GetFormatedRows("b622", "Значение", False, "vsego")
                FAReportHelper.AppendPeriodRow(caption, sb, dates, values)
                'Задолженность перед государственными внебюджетными фондами
                caption = "Задолженность перед государственными внебюджетными фондами"
                values = GetFormatedRows("b623", "Значение", False, "vsego")
                FAReportHelper.AppendPeriodRow(caption, sb, dates, values)
                'Задолженность перед бюджетом
                caption = "Задолженность перед бюджетом"
                values = GetFormatedRows("b624", "Значение", False, "vsego")
                FAReportHelper.AppendPeriodRow(caption, sb, dates, values)
                'Прочие кредиторы
                caption = "Прочие кредиторы"
                values = GetFormatedRows("b625", "Значение", False, "vsego")
                FAReportHelper.AppendPeriodRow(caption, sb, dates, values)
                'ВСЕГО
                caption = "<b>ВСЕГО</b>"
                ' TF37_VSEGO adds b621 through b625, the five creditor lines above. NaN or
                ' infinite sums are shown as 0.
                values = GetFormatedRows("TF37_VSEGO", "Значение", False, "vsego")
                FAReportHelper.AppendPeriodRow(caption, sb, dates, values)
                sb.Append(TABLE_FOOTER)
            Case "TF37_1"
                ds = FinAnalyzer.GetAnalisysVector(FinancWellFoundnessIndexes.ShorttermDebtsFraction)
                FAReportHelper.AppendSeriesTable(sb, ds, True, False)
                GenerateImage(sb, "tf37_1", ds, False, True)
        End Select

        EvalLiabilities = sb.ToString
    End Function

#End Region

#Region "ЧАСТЬ 5.ОПЕРАТИВНЫЙ АНАЛИЗ"

    ''' <summary>
    ''' Формирует содержание ячейки с расчётным коэфициентом таблицы Финансового анализа
    ''' </summary>
    Protected Function EvalOperatedActivity() As String

        ' Unlike the other Eval methods, there is no GetTotalCount check here, and the result is
        ' Nothing rather than an empty string when charts are not fully enabled. Because the
        ' method reads FACache, it needs at least one data row.
        If ImageLevel = ImageGenerationLevel.All Then
            Dim sb As New StringBuilder

            ' The chart input uses the same three profit-analysis results that EvalBaseParams
            ' shows for FINANALIZ.RECEIPTS, VARIABLE_COST and CONSTANT_COST, together with the
            ' analysis unit from the header.
            Dim cv As New CrossValue(FinAnalyzer.GetBaseParamFromAnalisysResults(FinancProfitAnalisysResultIndexes.NetReceipt), _
                                 FinAnalyzer.GetBaseParamFromAnalisysResults(FinancProfitAnalisysResultIndexes.VariableCost), _
                                 FinAnalyzer.GetBaseParamFromAnalisysResults(FinancProfitAnalisysResultIndexes.ConstantCost), _
                                 FACache.Finanaliz(0).unit)
            sb.Append(CreateImageTag(FAReportHelper.CreateChartFile(" ", cv, SupportFolderName, "tf38", False, False, False, True, True), 640, 480))
            EvalOperatedActivity = sb.ToString()
        Else
            EvalOperatedActivity = Nothing
        End If

    End Function

#End Region


#Region "Общие свойства для отчётов с аналитической информацией"


    ''' <summary>
    ''' Вставляет из базы данных в ячейки первой строки шапки таблицы даты отчётных периодов
    ''' </summary>
    ''' <param name="fieldName1">Имя поля таблицы Финансовый анализ для вывода  в строку таблицы</param>
    ''' <param name="caption">Заголовок строки(шапка таблицы)</param>
    ''' <param name="fmtFraction">Форматировать как дробь</param>
    ''' <param name="fracBasename">Основание дроби</param>
    ''' <returns>Форматированные строки таблицы</returns>
    Public Function GetFormatedRows(ByVal fieldName1 As String, Optional ByVal caption As String = "Значение", Optional ByVal fmtFraction As Boolean = False, Optional ByVal fracBasename As String = "vsego") As ArrayList

        'Таблицы Активы,Пассивы ,...,формируются здесь
        Dim resArray As New ArrayList
        'Строка нашей таблицы с исходными значениями,которая в последствии будет помещаться в массив resArray
        Dim str As String = ""
        'Входное значение строки таблицы после расчета по правилам
        Dim InputValue As Double = 0.0
        ' counter numbers the periods from 1. Every sixth period closes the current HTML row, so a
        ' long analysis wraps into several rows, each starting again with the caption cell.
        Dim counter = 0
        str = "<tr><td class=inner width=100 align=center>" & caption & "</td>"

        ' Rows are taken in the order FADataCache holds them. Date rows and value rows line up
        ' column by column only because every call walks the same cached list.
        For Each row As FinanalizDataDS.FinanalizDataRow In FADataCache.FinanalizData
            counter += 1
            Dim needNewRow = counter Mod 6 = 0
            Dim spanFive As String = "</tr>" + vbCrLf

            ' The date_pick key produces the header row with dates in dd.MM.yy. This branch closes
            ' the HTML row itself with spanFive, while value cells pass needNewRow to
            ' FormatValueCell instead.
            If fieldName1 = "date_pick" Then
                'Строка нашей таблицы с датами(6 в строке)
                str += "<td class=inner width=100 align=center>" & row.date_pick.ToString("dd.MM.yy") & "</td>"
                If needNewRow Then str += spanFive
            Else
                ' Computed keys are sums of fixed columns, handled before the generic lookup
                ' because they are not column names. None of these sums gets the two-decimal
                ' rounding applied in the generic branch.
                If fieldName1 = "TF27_deb_zadolzh" Then
                    'Частные случаи расчет суммы полей таблицы Финансовый анализ
                    InputValue = row.b230 + row.b240
                ElseIf fieldName1 = "TF28_loan_capital" Then
                    InputValue = row.b590 + row.b690
                ElseIf fieldName1 = "TF37_VSEGO" Then
                    InputValue = row.b621 + row.b622 + row.b623 + row.b624 + row.b625
                    If Double.IsNaN(InputValue) OrElse Double.IsInfinity(InputValue) Then InputValue = 0.0
                ElseIf fieldName1 = "TF36_VSEGO" Then
                    InputValue = row.b510 + row.b520 + row.b610 + row.b620 + row.b630 + row.b640 + row.b650 + row.b660
                    If Double.IsNaN(InputValue) OrElse Double.IsInfinity(InputValue) Then InputValue = 0.0
                Else
                    ' vsego and b300 start at 0 here. When fmtFraction is set, the total-row
                    ' branch below replaces the value with the period base.
                    If fieldName1 = "vsego" OrElse fieldName1 = "b300" Then
                        InputValue = 0.0
                    Else
                        ' Any other key is read as a column of the data row and converted with
                        ' CDbl. NaN or infinite results become 0, and the value is rounded to two
                        ' places, for example 1234.567 to 1234.57.
                        InputValue = CDbl(row(fieldName1))
                    End If
                    If Double.IsNaN(InputValue) OrElse Double.IsInfinity(InputValue) Then InputValue = 0.0
                    InputValue = Math.Round(InputValue, 2)
                End If
                'вариант для Активов
                'Сумма (ФРАКЦИЯ)
                If fmtFraction Then
                    Dim cellValue As Double = 0
                    Dim period_vsego As Double = 0.0
                    ' The base is taken per period: vsego adds b120, b130 and b135, while b300 is
                    ' total assets. The share is 100 * value / base, rounded to two places; for
                    ' example, 300 over a base of 1200 gives 25. A zero value over a zero base
                    ' gives NaN, which is shown as 0.
                    If fracBasename = "vsego" Then
                        period_vsego = row.b120 + row.b130 + row.b135
                    ElseIf fracBasename = "b300" Then
                        period_vsego = row.b300
                    End If
                    cellValue = 100.0 * InputValue / period_vsego
                    If Double.IsNaN(cellValue) Then cellValue = 0.0
                    cellValue = Math.Round(cellValue, 2)
                    'В строке ВСЕГО должно быть 100%
                    If fieldName1 = "vsego" OrElse fieldName1 = "b300" Then
                        '100% более явное указать
                        cellValue = 100.0
                        ' The total row shows the base itself, so its value is the real period
                        ' total rather than the 0 set earlier.
                        InputValue = period_vsego
                    End If
                    str += FAReportHelper.FormatValueCell(InputValue, needNewRow, cellValue)
                Else
                    'обычная строка
                    str += FAReportHelper.FormatValueCell(InputValue, needNewRow, -1.0)
                End If
            End If


            ' Only full rows of six periods are pushed here; a partial last row is finished after
            ' the loop.
            If needNewRow Then
                resArray.Add(str)
                str = "<tr ><td class=inner width=100 align=center>" & caption & "</td>"
            End If

        Next
        ' Example: 8 periods give one full row, then periods 7 and 8 in a second row padded by an
        ' empty cell spanning 4 columns. With 4 periods nothing was pushed yet, so the single row
        ' gets no padding. With 0 or 12 periods no partial row is added, and 0 periods return an
        ' empty list.
        If counter Mod 6 <> 0 Then
            If resArray.Count > 0 Then
                str += "<td class=inner colspan=" & CStr(6 - counter Mod 6) & ">&nbsp;</td>"
            End If
            str += "</tr>" + vbCrLf
            resArray.Add(str)
        End If
        Return resArray
    End Function

#End Region

#Region "#######"

    ''' <summary>
    ''' Генерация файла для изображения
    ''' </summary>
    ''' <param name="output">Изображение</param>
    ''' <param name="name">Имя файла</param>
    ''' <param name="data">Данные</param>
    Protected Sub GenerateImage(ByVal output As StringBuilder, ByVal name As String, ByVal data As DateValueSeries, Optional ByVal FormatWithScale As Boolean = False, Optional ByVal FormatAsPercent As Boolean = False)
        ' A chart needs ImageLevel All and at least two points; otherwise output is left unchanged
        ' and the cell holds only its table.
        If ImageLevel <> BaseGenerator.ImageGenerationLevel.All OrElse data.Count < 2 Then Return
        ' CreateChartFile's result goes to CreateImageTag, and the tag, sized 640 by 480, is
        ' appended after the table already in output.
        output.Append(CreateImageTag(FAReportHelper.CreateChartFile(" ", data, SupportFolderName, name, FormatWithScale, FormatAsPercent, False, True, False), 640, 480))
    End Sub

#End Region

#End Region

End Class
