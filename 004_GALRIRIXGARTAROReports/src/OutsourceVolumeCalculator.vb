' Sums outsourced expense amounts from a manager procedure's team rows up to a date, for a set of
' categories or for a single one. The constructor captures the procedure's start and ending dates
' and loads its team rows. Both totalling methods then walk those rows, adding one-off expenses
' whole and prorating monthly ones through CalcResult. Where a monthly row has no fixed expiration
' date to use, the date is taken from FormAskContractExpirationDate.Show instead.
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.UIBase

Public Class OutsourceVolumeCalculator
    Protected _proc As ManagerProcedureDS.ManagerProcedureRow
    Protected _starting As Date
    Protected _ending As Date
    Protected _ds As ManagerProcedureTeamDS
    Protected Shared _log As log4net.ILog = log4net.LogManager.GetLogger("OutsourceVolumeCalculator")


    ''' <summary>
    ''' The dates and team rows captured here are what every later calculation reads.
    ''' </summary>
    Sub New(ByVal proc As ManagerProcedureDS.ManagerProcedureRow)
        _proc = proc
        _starting = proc.procedure_start
        _ending = GALRIRIX.GARTARO.Data.BO.ManagerProcedureBO.GetEndingDate(_proc)
        _ds = ManagerProcedureTeamBO.GetAll(_proc.manproc_id)

    End Sub

    ''' <summary>
    ''' Exposes the team table from the data set loaded by the constructor, which holds the same
    ''' rows the totals are computed from.
    ''' </summary>
    Public ReadOnly Property GetAll() As ManagerProcedureTeamDS.ManagerProcedureTeamDataTable
        Get
            Dim dt As ManagerProcedureTeamDS.ManagerProcedureTeamDataTable = _ds.ManagerProcedureTeam

            Return dt
        End Get
    End Property

    ''' <summary>
    ''' Categories may repeat; the hashtable keeps each id once, so a row is added at most once per
    ''' call. The default #1/1/1900# acts as a marker that selects the procedure's own ending date
    ''' as the cut-off.
    ''' </summary>
    Function CalcTotalAtDate(ByVal toDate As Date, ByVal Categories As Guid(), _
                             Optional ByVal procEndingPlanned As Date = #1/1/1900#, _
                             Optional ByVal isTest As Boolean = False) As Decimal

        Dim result As Decimal = 0D

        Dim hashtable As Hashtable = New Hashtable
        For Each categoryId As Guid In Categories
            If Not hashtable.ContainsKey(categoryId) Then
                hashtable.Add(categoryId, categoryId)
            End If
        Next

        Dim procEnding As Date = IIf(procEndingPlanned.Equals(#1/1/1900#), _ending, procEndingPlanned)
        For Each row In _ds.ManagerProcedureTeam
            If (Not row.Iscategory_idNull) AndAlso hashtable.ContainsKey(row.category_id) Then

                ' обрезаем доходимость по дате
                Dim dateUpTo As Date = PlannedManagerFeeCalculator.EarlierDate(toDate, procEnding)
                ' A row counts only if it has a start date no later than the earlier of toDate and
                ' the procedure ending; rows without a start date are skipped.
                If Not row.Isstarting_dateNull AndAlso row.starting_date <= dateUpTo Then
                    ' Regularity 0 is a one-off expense, and its full amount is added only if it
                    ' starts on or after the procedure start.
                    If row.regularity = 0 Then
                        ' единовременный расход
                        If row.starting_date >= _starting Then
                            result += row.amount
                        End If
                    Else
                        ' Есть месячная регулярность, Ясно, что сюда попадают расходы только, выпадающие на отчетный период
                        ' определяем дату начала действия
                        ' берем максимум чтобы обрезать начало начисления месячных процедур - они не начисляются до начала следующего месяца
                        Dim startDate = PlannedManagerFeeCalculator.LaterDate(row.starting_date, _starting)
                        ' Monthly rows add something only when the cut-off falls after the
                        ' procedure start.
                        If dateUpTo > _starting Then
                            ' Expiration type 0 with a stored date uses that date. Every other
                            ' case asks the form, passing procedure_finish in test mode and the
                            ' ending date otherwise.
                            If row.expiration_type = 0 AndAlso (Not row.Isexpiration_dateNull) Then
                                ' если они закончились до отчетного месяца расходы не учитываем
                                result += CalcResult(startDate, dateUpTo, row.expiration_date, row.amount)
                            Else
                                ' спрашиваем и смотрим в историю
                                Dim contrayDate As Date = FormAskContractExpirationDate.Show(Nothing, _
                                        IIf(isTest, _proc.procedure_finish, procEnding), row, isTest)

                                ' A returned Date.MinValue adds nothing for this row.
                                If contrayDate > Date.MinValue Then
                                    result += CalcResult(startDate, dateUpTo, contrayDate, row.amount)
                                End If
                            End If
                        End If
                    End If
                End If

            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Performs the same calculation as CalcTotalAtDate but for a single category id; the one-key
    ''' hashtable keeps the row filter identical.
    ''' </summary>
    Function CalcTotalAtDateForCategory(ByVal toDate As Date, ByVal categoryId As Guid, _
                             Optional ByVal procEndingPlanned As Date = #1/1/1900#, _
                             Optional ByVal isTest As Boolean = False) As Decimal

        Dim result As Decimal = 0D

        Dim hashtable As Hashtable = New Hashtable
        If Not hashtable.ContainsKey(categoryId) Then
            hashtable.Add(categoryId, categoryId)
        End If
        Dim procEnding As Date = IIf(procEndingPlanned.Equals(#1/1/1900#), _ending, procEndingPlanned)

        For Each row In _ds.ManagerProcedureTeam
            If (Not row.Iscategory_idNull) AndAlso hashtable.ContainsKey(row.category_id) Then

                ' обрезаем доходимость по дате
                Dim dateUpTo As Date = PlannedManagerFeeCalculator.EarlierDate(toDate, procEnding)
                If Not row.Isstarting_dateNull AndAlso row.starting_date <= dateUpTo Then
                    If row.regularity = 0 Then
                        ' единовременный расход
                        If row.starting_date >= _starting Then
                            result += row.amount
                        End If
                    Else
                        ' Есть месячная регулярность, Ясно, что сюда попадают расходы только, выпадающие на отчетный период
                        ' определяем дату начала действия
                        ' берем максимум чтобы обрезать начало начисления месячных процедур - они не начисляются до начала следующего месяца
                        Dim startDate = PlannedManagerFeeCalculator.LaterDate(row.starting_date, _starting)
                        If dateUpTo > _starting Then
                            If row.expiration_type = 0 AndAlso (Not row.Isexpiration_dateNull) Then
                                ' если они закончились до отчетного месяца расходы не учитываем
                                result += CalcResult(startDate, dateUpTo, row.expiration_date, row.amount)
                            Else
                                ' спрашиваем и смотрим в историю
                                Dim contrayDate As Date = FormAskContractExpirationDate.Show(Nothing, _
                                        IIf(isTest, _proc.procedure_finish, procEnding), row, isTest)

                                If contrayDate > Date.MinValue Then
                                    result += CalcResult(startDate, dateUpTo, contrayDate, row.amount)
                                End If
                            End If
                        End If
                    End If
                End If

            End If
        Next

        Return result
    End Function
    ''' <summary>
    ''' Prorates a monthly amount as the days from _fromDate to the earlier of expiration_date and
    ''' _toDate, times amount / 30, rounded to two decimals. For example, 30 days at 300 gives
    ''' 300.00 and 15 days gives 150.00. An expiration date before the procedure start yields 0.
    ''' </summary>
    Private Function CalcResult(ByVal _fromDate As Date, _
                                ByVal _toDate As Date, _
                                ByVal expiration_date As Date, _
                                ByVal amount As Decimal) As Decimal
        If expiration_date >= _starting Then
            Return CDec(Math.Round((PlannedManagerFeeCalculator.EarlierDate(expiration_date, _toDate) - _fromDate).TotalDays * Convert.ToDouble(amount) / 30, 2))
        End If
        Return 0D
    End Function

End Class
