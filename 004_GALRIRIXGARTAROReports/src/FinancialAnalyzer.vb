' Wraps each row of a financial-data dataset in a FinancialState, keeping dataset order, and
' computes statistics over that sequence: first and last values, sums, maxima, growth rates and
' date-value series. Index 0 is read as the start of monitoring and the last index as the end, so
' start, final and growth results depend on the rows arriving in date order. GetTF35 is a separate
' path that builds an HTML table of unpaid creditor claims by queue. RegistryTotalsCalculator
' supplies its denominators, addToReport writes each queue's rows, and GetOnRegistryDate and
' GetAfterRegistryDate add queue-10 balances for builder debtors. Every registry query uses
' _end_date as its cutoff.
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Model

Public Class FinancialAnalyzer
    Private _list As ArrayList
    ''' <summary>
    ''' Cutoff date for all registry and payment queries: one day before the largest representable
    ''' date, so claims and payments of any realistic date fall before it.
    ''' </summary>
    Private _end_date As Date = Date.MaxValue.AddDays(-1)


    ''' <summary>
    ''' One FinancialState per dataset row, in the dataset's iteration order. The list capacity is
    ''' preset to the row count.
    ''' </summary>
    Public Sub New(ByVal _ds As FinanalizDataDS)
        Dim datarow As FinanalizDataDS.FinanalizDataRow
        Dim sample As FinancialState

        _list = New ArrayList(_ds.FinanalizData.Count)

        For Each datarow In _ds.FinanalizData
            sample = New FinancialState(datarow)
            _list.Add(sample)
        Next
    End Sub

    '#########################          Статистика         ##########################

    ' Общее количество записей
    Friend Function GetTotalCount() As Integer
        Dim cnt As Integer

        cnt = _list.Count

        Return cnt
    End Function


    ' Значение целевого показателя на начало мониторинга
    Friend Function GetMeanValue(ByVal parameterName As String) As Double
        Dim cnt As Integer
        Dim sample As FinancialState
        Dim val As Double

        cnt = _list.Count

        If cnt > 0 Then
            ' The first record's value, rounded to 2 places. An empty list yields 0 instead of an
            ' index error.
            sample = CType(_list.Item(0), FinancialState)
            val = Math.Round(sample.GetParameter(parameterName), 2)
        Else
            val = 0
        End If

        Return val
    End Function

    ''' <summary>
    ''' Mirror of GetMeanValue using the last record. An empty list yields 0.
    ''' </summary>
    Friend Function GetFinalValue(ByVal parameterName As String) As Double
        Dim cnt As Integer
        Dim sample As FinancialState
        Dim val As Double

        cnt = _list.Count

        If cnt > 0 Then
            sample = CType(_list.Item(cnt - 1), FinancialState)
            val = Math.Round(sample.GetParameter(parameterName), 2)
        Else
            val = 0
        End If

        Return val
    End Function

    ' Сумма по целевому показателю
    Friend Function GetSumValue(ByVal parameterName As String) As Double
        Dim sum As Double = 0
        Dim sample As FinancialState

        For Each sample In _list
            sum += sample.GetParameter(parameterName)
        Next

        Return Math.Round(sum, 2)
    End Function

    ' Максимум по целевому показателю
    Friend Function GetMaxValue(ByVal parameterName As String) As Double
        ' Max starts at 0, so an empty list or a list of all-negative values returns 0.
        Dim max As Double = 0
        Dim sample As FinancialState

        For Each sample In _list
            max = Math.Max(sample.GetParameter(parameterName), max)
        Next

        Return Math.Round(max, 2)
    End Function

    ' Среднегеометрический по целевому показателю
    Friend Function GetMdlValue(ByVal parameterName As String) As Double
        Dim cnt As Integer
        Dim finalValue As Double
        Dim meanValue As Double

        cnt = _list.Count
        Dim mdl As Double  ' Средняя помесячная доля показателя

        meanValue = GetMeanValue(parameterName)
        finalValue = GetFinalValue(parameterName)

        mdl = 0

        ' Average growth per step as a percentage, computed from the already rounded start and
        ' final values. For example, start 100, final 121 and 3 records give (1.21)^(1/2) = 1.1,
        ' returned as 110. Fewer than two records, or a zero start, returns 0.
        If cnt > 1 AndAlso meanValue <> 0 Then
            mdl = (finalValue / meanValue) ^ (1 / (cnt - 1))
        End If

        Return Math.Round(100 * mdl, 2)
    End Function


    ' Изменение по абс. величине по целевому показателю
    Friend Function GetAbsDeltaValue(ByVal parameterName As String) As Double
        Dim start As Double
        Dim last_sum As Double
        Dim delta As Double

        start = GetMeanValue(parameterName)
        last_sum = GetFinalValue(parameterName)

        delta = last_sum - start

        Return Math.Round(delta, 2)
    End Function

    ' Изменение по отн. величине по целевому показателю
    Friend Function GetRelativeDeltaValue(ByVal parameterName As String) As Double
        Dim start As Double
        Dim last As Double
        Dim delta As Double

        start = GetMeanValue(parameterName)
        last = GetFinalValue(parameterName)

        If start <> 0 Then
            ' Percent change from first to last value. For example, start 200 and last 250 give
            ' 25. A zero start returns 0 rather than dividing by zero.
            delta = 100 * (last - start) / start
        Else
            delta = 0
        End If

        Return Math.Round(delta, 2)
    End Function

    ' Список Дата-Значение по целевому коэффициенту
    Friend Function GetCoefficient(ByVal parameterName As String) As DateValueSeries
        Dim sample As FinancialState
        Dim series As DateValueSeries

        series = New DateValueSeries

        For Each sample In _list
            series.Add(sample.AtDate, sample.GetParameter(parameterName))
        Next

        Return _
         series
    End Function

#Region " Методы, необходимые для вычисления значений коэффициентов "

    ''' <summary>
    ''' Requires at least one record: indexing an empty ArrayList throws.
    ''' </summary>
    Friend ReadOnly Property BeginAnalisysDate() As DateTime
        Get
            Return _
             CType(_list(0), FinancialState).AtDate
        End Get
    End Property
    Friend ReadOnly Property EndAnalisysDate() As DateTime
        Get
            Return _
             CType(_list(_list.Count - 1), FinancialState).AtDate
        End Get
    End Property

    Public Function GetTF35(ManProcID As Guid) As System.Text.StringBuilder
        ' Builder flag for the procedure's debtor, taken from the first ManagerProcedure row. It
        ' decides whether queue-10 claims are counted and how the queues are labelled.
        Dim f As Boolean = DeptorBO.IsBuilder(ManagerProcedureBO.GetByManProcId(ManProcID, Nothing).ManagerProcedure(0).deptor_id, Nothing)
        Const tableStart As String = "<table border=""1"" cellspacing=""0"" cellpadding=""3"">"
        Const tableEnd As String = "</table>"
        Dim result As New System.Text.StringBuilder
        result.Append(tableStart)
        result.Append("<tr align=""center""><td width=""40%"">Наименование</td><td width=""15%"">Сумма задолженности (руб.)</td><td width=""15%"">Доля в общей задолженности (%)</td><td width=""15%"">Доля в общей задолженности с учетом штрафов и пеней (%)</td></tr>")
        Dim total_beznes As Double = 0
        Dim total_applies As Double = 0
        Dim totals_calculator As New RegistryTotalsCalculator(New RegistryTotalsArgs(ManProcID))
        ' total_beznes is the unpaid balance of queues 1 and 2, plus queue 3 with the 4/0 argument
        ' pair. addToReport passes the same pair as ExcludePart/IncludePart for the queue's main
        ' rows, as opposed to its penalty rows.
        total_beznes += _
            CDbl(totals_calculator.TotalSumClaimQueue(1, Me._end_date, False, 0, 0)) _
            - totals_calculator.TotalSumPaidQueue(1, Me._end_date, 0, 0, False)
        total_beznes += _
            CDbl(totals_calculator.TotalSumClaimQueue(2, Me._end_date, False, 0, 0)) _
            - totals_calculator.TotalSumPaidQueue(2, Me._end_date, 0, 0, False)
        total_beznes += _
            CDbl(totals_calculator.TotalSumClaimQueue(3, Me._end_date, False, 4, 0)) _
            - totals_calculator.TotalSumPaidQueue(3, Me._end_date, 4, 0, False)
        If f Then
            total_beznes += Me.GetOnRegistryDate(ManProcID)
        End If

        total_applies = _
            CDbl(totals_calculator.TotalSumClaimQueue(3, Me._end_date, False, 0, 4)) _
            - totals_calculator.TotalSumPaidQueue(3, Me._end_date, 0, 4, False)
        If f Then
            total_applies += Me.GetAfterRegistryDate(ManProcID)
        End If

        total_applies += total_beznes

        ' Both totals are only passed through to FAReportHelper.AppendCreditorRow for each
        ' creditor row.
        Me.addToReport(ManProcID, 1, 0, 0, result, total_beznes, total_applies, "Первая очередь")

        Me.addToReport(ManProcID, 2, 0, 0, result, total_beznes, total_applies, "Вторая очередь")

        If f Then
            Me.addToReport(ManProcID, 10, 4, 0, result, total_beznes, total_applies, "Третья очередь")
            Me.addToReport(ManProcID, 10, 0, 4, result, total_beznes, total_applies, "Третья очередь, штрафные санкции")
        End If

        ' For builder debtors, queue-10 rows take the "third" label and queue 3 becomes "fourth".
        ' Otherwise queue 3 keeps the "third" label.
        Dim queueName As String = IIf(f, "Четвертая очередь", "Третья очередь")
        Me.addToReport(ManProcID, 3, 4, 0, result, total_beznes, total_applies, queueName)
        Me.addToReport(ManProcID, 3, 0, 4, result, total_beznes, total_applies, String.Format("{0}, штрафные санкции", queueName))

        ' The total row is written only when there is a positive amount.
        If (total_beznes + total_applies) > 0 Then
            result.Append("<tr><td><b>ВСЕГО</b></td><td><b>" & total_applies & ", в том числе штрафы и пени " & total_applies - total_beznes & "</b></td><td><b>100%</b></td><td><b>100%</b></td></tr>")
        End If

        result.Append(tableEnd)
        Return result
    End Function

    ''' <summary>
    ''' Writes one queue's section. The header row appears only if the query returns claims. Each
    ''' row's amount is claim_sum minus payments up to _end_date, so rows use the same balance rule
    ''' as the totals.
    ''' </summary>
    Private Sub addToReport(ManProcID As Guid, QueueNo As Byte, ExcludePart As Byte, IncludePart As Byte, output As System.Text.StringBuilder, total_sum As Double, total_fine_sum As Double, header As String)
        Dim ds As CreditorRegistryDS = New CreditorRegistryDS()
        CreditorClaimBO.GetListByDate(ManProcID, QueueNo, Me._end_date, ExcludePart, IncludePart, ds)
        If ds.CreditorClaim.Count > 0 Then
            output.AppendFormat("<tr align=""center""><td colspan=""4""><b>{0}</b></td></tr>", header)
            For Each creditorClaimRow As CreditorRegistryDS.CreditorClaimRow In CreditorClaimBO.SortClaims(ds.CreditorClaim.ToArray)
                Dim total As Double = Convert.ToDouble((creditorClaimRow.claim_sum - CreditorClaimHistoryBO.GetSumPaid(creditorClaimRow.claim_id, Me._end_date, System.Guid.Empty, False)))
                FAReportHelper.AppendCreditorRow(output, BaseGenerator.GetCreditorName(creditorClaimRow._contact_id, True, False), total, total_sum, total_fine_sum)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Sum of unpaid queue-10 balances for the 4/0 argument pair. It uses the same per-claim
    ''' formula as addToReport, so the total agrees with the rows printed for that section.
    ''' </summary>
    Private Function GetOnRegistryDate(ManProcID As Guid) As Double
        Dim ds As CreditorRegistryDS = New CreditorRegistryDS()
        CreditorClaimBO.GetListByDate(ManProcID, 10, Me._end_date, 4, 0, ds)
        Dim num As Double = 0
        For Each creditorClaimRow As CreditorRegistryDS.CreditorClaimRow In CreditorClaimBO.SortClaims(ds.CreditorClaim.ToArray)
            num += Convert.ToDouble((creditorClaimRow.claim_sum - CreditorClaimHistoryBO.GetSumPaid(creditorClaimRow.claim_id, Me._end_date, System.Guid.Empty, False)))
        Next
        Return _
            num
    End Function
    ''' <summary>
    ''' Counterpart of GetOnRegistryDate for the 0/4 pair, which is the queue-10 penalty part.
    ''' </summary>
    Private Function GetAfterRegistryDate(ManProcID As Guid) As Double
        Dim ds As CreditorRegistryDS = New CreditorRegistryDS()
        CreditorClaimBO.GetListByDate(ManProcID, 10, Me._end_date, 0, 4, ds)
        Dim num As Double = 0
        For Each creditorClaimRow As CreditorRegistryDS.CreditorClaimRow In CreditorClaimBO.SortClaims(ds.CreditorClaim.ToArray)
            num += Convert.ToDouble((creditorClaimRow.claim_sum - CreditorClaimHistoryBO.GetSumPaid(creditorClaimRow.claim_id, Me._end_date, System.Guid.Empty, False)))
        Next
        Return _
            num
    End Function

    ''' <summary>
    ''' Adds the value of every record dated 1 January, except the last record, to the last record's
    ''' value, each rounded first. For example, Jan 1 (10), Jul 1 (5), next Jan 1 (20) and Apr 1 (7)
    ''' give 10+20+7 = 37.
    ''' </summary>
    Friend Function GetArsenalValue(ByVal parameterName As String) As Double
        Dim cnt As Integer
        Dim val As Double = 0

        cnt = _list.Count

        If cnt > 1 Then
            ' Stopping at cnt-2 keeps the last record out of the loop, so it is counted once even
            ' if it falls on 1 January.
            For i As Integer = 0 To cnt - 2 Step 1
                Dim s As FinancialState = _list(i)
                If s.AtDate.DayOfYear = 1 Then
                    val += Math.Round(s.GetParameter(parameterName), 2)
                End If
            Next
        End If
        ' With no records the result is 0.
        Return If(cnt > 0, val + Math.Round(CType(_list(cnt - 1), FinancialState).GetParameter(parameterName), 2), val)
    End Function

#End Region

End Class
