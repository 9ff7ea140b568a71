' Computes a manager's fee for three procedure types and renders it as XML that shows the formula
' used. CalculateFee goes through calculate, which dispatches on Input._ProcedureId to one of
' three pricing routines. Each routine fills a shared Output with the raw amount A, the formula
' text and the base figures, and CalculateFee then rounds A into Fee. GetManagerFeeFormulaXml runs
' CalculateFee and serializes the Output together with a fixed base sum from BaseSum. When Input
' carries a ManagerProcedureRow, the base-procedure and stop-procedure routines rebuild their base
' from the creditor registry and set Output.DateCalc along the way.
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.DBCommon
Imports System.Xml
Imports GALRIRIX.Common
Imports GALRIRIX.GARTARO.Data.BO
Imports System.Linq
Imports System.Data.OleDb

Public Class ManagerFeeN

    Private Const MANPROC_BASE_SUM_1 As Double = 30000
    Private Const MANPROC_BASE_SUM_2 As Double = 30000
    Private Const MANPROC_BASE_SUM_3 As Double = 45000
    ''' <summary>
    ''' Returns a fixed sum for each procedure type and 0 for any other id. The value feeds only the
    ''' BaseFee element of the XML and never enters A or Fee.
    ''' </summary>
    Private Function BaseSum(ByVal params As Input) As Double
        Dim procedureId As Guid = params._ProcedureId
        If procedureId = GetGuid(ManagerProcedureType.BankruptcyExpertise) Then
            Return MANPROC_BASE_SUM_1
        ElseIf procedureId = GetGuid(ManagerProcedureType.BaseProcedure) Then
            Return MANPROC_BASE_SUM_2
        ElseIf procedureId = GetGuid(ManagerProcedureType.ProcedureStop) Then
            Return MANPROC_BASE_SUM_3
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Marginal rates for the bankruptcy-expertise bands. Each rate applies to the part of the sum
    ''' above its band's lower bound, taken from the MANPROC_CALC_PART constants.
    ''' </summary>
    Private Const MANPROC_BASEPER_PART1 As Double = 0.04
    Private Const MANPROC_BASEPER_PART11 As Double = 0.02
    Private Const MANPROC_BASEPER_PART2 As Double = 0.01
    Private Const MANPROC_BASEPER_PART21 As Double = 0.005
    Private Const MANPROC_BASEPER_PART3 As Double = 0.003
    Private Const MANPROC_BASEPER_PART31 As Double = 0.002
    Private Const MANPROC_BASEPER_PART4 As Double = 0.0001
    Private Const MANPROC_BASEPER_PART5 As Double = 0.00001
    ''' <summary>
    ''' Rates applied to the paid claims sum in the base procedure, chosen by comparing the claim
    ''' percentage against the MANPROC_PERCENTPOS_STOP thresholds.
    ''' </summary>
    Private Const MANPROC_PERCENTDEPT_CLAIMS1 As Double = 0.07
    Private Const MANPROC_PERCENTDEPT_CLAIMS2 As Double = 0.06
    Private Const MANPROC_PERCENTDEPT_CLAIMS3 As Double = 0.045
    Private Const MANPROC_PERCENTDEPT_CLAIMS4 As Double = 0.03
    ''' <summary>
    ''' Stop-procedure rates: 0.08 of paid claims when the result is ProcedureStopping, and 0.03 of
    ''' Input._Summ otherwise.
    ''' </summary>
    Private Const MANPROC_FEE_PERCENT As Double = 0.08
    Private Const MANPROC_FEE_PERCENT_APPLY As Double = 0.03

    Private Const MANPROC_CALC_PART1 As Double = 250000
    Private Const MANPROC_CALC_PART2 As Double = 1000000
    Private Const MANPROC_CALC_PART3 As Double = 3000000
    Private Const MANPROC_CALC_PART4 As Double = 10000000
    Private Const MANPROC_CALC_PART5 As Double = 100000000
    Private Const MANPROC_CALC_PART6 As Double = 300000000
    Private Const MANPROC_CALC_PART7 As Double = 1000000000

    ''' <summary>
    ''' Fee at each band's lower bound. Each equals the previous one plus its rate times the band
    ''' width, e.g. 10000 + 0.02 * (1000000 - 250000) = 25000, so the fee is continuous across the
    ''' bounds.
    ''' </summary>
    Private Const MANPROC_CALCBASE_SUMPART1 As Double = 10000
    Private Const MANPROC_CALCBASE_SUMPART2 As Double = 25000
    Private Const MANPROC_CALCBASE_SUMPART3 As Double = 45000
    Private Const MANPROC_CALCBASE_SUMPART4 As Double = 80000
    Private Const MANPROC_CALCBASE_SUMPART5 As Double = 350000
    Private Const MANPROC_CALCBASE_SUMPART6 As Double = 750000
    Private Const MANPROC_CALCBASE_SUMPART7 As Double = 820000

    ''' <summary>
    ''' Thresholds on a 0–100 scale, because ClaimPercent is 100 times a ratio.
    ''' </summary>
    Private Const MANPROC_PERCENTPOS_STOP1 As Double = 75
    Private Const MANPROC_PERCENTPOS_STOP2 As Double = 50
    Private Const MANPROC_PERCENTPOS_STOP3 As Double = 25

    Public Class Input
        Public _Summ As Double
        Public _ProcedureId As Guid
        Public _ProcedureResult As VUProcedureResult
        Public _ManProcedure As ManagerProcedureDS.ManagerProcedureRow
        Public _Percent As Double

        ''' <summary>
        ''' No constructor sets this field, so it is only set by assigning it directly. It becomes
        ''' Output.DateCalc for the base procedure and for bankruptcy expertise.
        ''' </summary>
        Public _Date As DateTime
        ''' <summary>
        ''' This constructor leaves _Percent at 0, so CalcBaseProcedure without a row always applies the
        ''' lowest claims rate.
        ''' </summary>
        Public Sub New(ByVal summ As Double, ByVal procedureId As Guid)
            _Summ = summ
            _ProcedureId = procedureId
        End Sub

        ''' <summary>
        ''' _Percent stays 0 here, but CalcBaseProcedure recomputes ClaimPercent from the row when
        ''' one is given.
        ''' </summary>
        Public Sub New(ByVal summ As Double, ByVal procedureId As Guid, _
            ByVal procedureresult As VUProcedureResult, ByVal manproc As ManagerProcedureDS.ManagerProcedureRow)
            _Summ = summ
            _ProcedureId = procedureId
            _ProcedureResult = procedureresult
            _ManProcedure = manproc
        End Sub

        ''' <summary>
        ''' The percentage is summ as a share of summIncl. This is the value CalcBaseProcedure uses when no
        ''' ManagerProcedureRow is given.
        ''' </summary>
        Public Sub New(ByVal summ As Double, ByVal procedureId As Guid, ByVal summIncl As Double)
            _Summ = summ
            _ProcedureId = procedureId
            _Percent = 0
            If summ <> 0 Then
                ' Example: a summ of 900000 out of a summIncl of 2000000 gives 45.
                _Percent = Math.Round(100 * summ / summIncl, 2)
            End If
        End Sub
    End Class


    ''' <summary>
    ''' A is the unrounded amount, and Fee is A rounded by CalculateFee; Fee stays 0 if calculate is
    ''' called alone. SumForPercent and ClaimPercent record the base and the percentage used, and
    ''' DateCalc records the date the registry figures were taken for.
    ''' </summary>
    Public Class Output
        Public A As Double = 0
        Public Formula As String
        Public Fee As Double = 0
        Public SumForPercent As Double = 0
        Public ClaimPercent As Double = 0
        Public DateCalc As DateTime = New DateTime()
    End Class


    ''' <summary>
    ''' Created on the first read of Instance. The class has no instance fields, so the shared
    ''' instance and instances made with New compute the same results.
    ''' </summary>
    Private Shared _instance As ManagerFeeN = Nothing
    Public Sub New()
    End Sub
    Public Shared ReadOnly Property Instance As ManagerFeeN
        Get
            If _instance Is Nothing Then
                _instance = New ManagerFeeN()
            End If
            Return _instance
        End Get
    End Property

    ''' <summary>
    ''' An id that matches none of the three types leaves Output at its defaults, so A and Fee are 0
    ''' and Formula is Nothing.
    ''' </summary>
    Private Function calculate(ByVal params As Input) As Output
        Dim output As New Output()

        Select Case params._ProcedureId
            Case GetGuid(ManagerProcedureType.BankruptcyExpertise)
                CalcBankruptcyExpertise(params, output)
            Case GetGuid(ManagerProcedureType.BaseProcedure)
                CalcBaseProcedure(params, output)
            Case GetGuid(ManagerProcedureType.ProcedureStop)
                CalcProcedureStop(params, output)
        End Select
        Calculate = output

    End Function

    Public Function CalculateFee(ByVal params As Input) As Output
        CalculateFee = calculate(params)
        ' Math.Round with no mode rounds midpoints to the nearest even whole number, so an A of
        ' 40500.5 gives a Fee of 40500.
        CalculateFee.Fee = CalculateFee.A
        CalculateFee.Fee = Math.Round(CalculateFee.Fee)
    End Function

    ''' <summary>
    ''' Builds a FeeFormula root with BaseFee, Formula and Result children, then adds children
    ''' specific to the procedure type. Values go in CDATA sections, and number text follows the
    ''' current culture.
    ''' </summary>
    Public Function GetManagerFeeFormulaXml(ByVal params As Input) As String
        Dim FeeOutput = CalculateFee(params)

        Dim xmldoc As New XmlDocument
        Dim FormulaXml = xmldoc.AppendChild(xmldoc.CreateElement("FeeFormula"))
        ' BaseSum is evaluated separately from the fee calculation and does not affect Result.
        FormulaXml.AppendChild(xmldoc.CreateElement("BaseFee")).AppendChild(xmldoc.CreateCDataSection(BaseSum(params).ToString()))
        FormulaXml.AppendChild(xmldoc.CreateElement("Formula")).AppendChild(xmldoc.CreateCDataSection(FeeOutput.Formula))
        FormulaXml.AppendChild(xmldoc.CreateElement("Result")).AppendChild(xmldoc.CreateCDataSection(FeeOutput.Fee.ToString()))

        If params._ProcedureId = GetGuid(ManagerProcedureType.ProcedureStop) Then
            FormulaXml.AppendChild(xmldoc.CreateElement("SumForPercent")).AppendChild(xmldoc.CreateCDataSection(FeeOutput.SumForPercent.ToString()))
            ' Nothing here is the default DateTime. DateCalc stays at that value when
            ' params._Date was never set, or when CalcProcedureStop did not assign a date, and then the
            ' element is omitted.
            If FeeOutput.DateCalc <> Nothing Then
                FormulaXml.AppendChild(xmldoc.CreateElement("DateCalc")).AppendChild(xmldoc.CreateCDataSection(StringUtil.FormatDateLong(FeeOutput.DateCalc)))
            End If
            ' Only DeclarationBankrupt gets "bankrupt". Every other result gets "procstop",
            ' including results that CalcProcedureStop prices at the 0.03 rate.
            If params._ProcedureResult = VUProcedureResult.DeclarationBankrupt Then
                FormulaXml.AppendChild(xmldoc.CreateElement("bankrupt"))
            Else
                FormulaXml.AppendChild(xmldoc.CreateElement("procstop"))
            End If
        ElseIf params._ProcedureId = GetGuid(ManagerProcedureType.BaseProcedure) Then
            FormulaXml.AppendChild(xmldoc.CreateElement("SumForPercent")).AppendChild(xmldoc.CreateCDataSection(FeeOutput.SumForPercent.ToString()))
            FormulaXml.AppendChild(xmldoc.CreateElement("ClaimPercent")).AppendChild(xmldoc.CreateCDataSection(FeeOutput.ClaimPercent.ToString()))
            If FeeOutput.DateCalc <> Nothing Then
                FormulaXml.AppendChild(xmldoc.CreateElement("DateCalc")).AppendChild(xmldoc.CreateCDataSection(StringUtil.FormatDateLong(FeeOutput.DateCalc)))
            End If
        ElseIf params._ProcedureId = GetGuid(ManagerProcedureType.BankruptcyExpertise) Then
            If FeeOutput.DateCalc <> Nothing Then
                FormulaXml.AppendChild(xmldoc.CreateElement("DateCalc")).AppendChild(xmldoc.CreateCDataSection(StringUtil.FormatDateLong(FeeOutput.DateCalc)))
            End If
        End If

        GetManagerFeeFormulaXml = xmldoc.OuterXml()
    End Function

    ''' <summary>
    ''' Applies a piecewise linear scale over seven bounds. Each test uses &lt;, so a sum exactly on
    ''' a bound falls into the next band, which yields the same amount. Example: 500000 is under
    ''' 1000000, so A = 10000 + 0.02 * (500000 - 250000) = 15000.
    ''' </summary>
    Private Sub CalcBankruptcyExpertise(ByVal params As Input, ByVal output As Output)
        output.DateCalc = params._Date

        Dim summ As Double = params._Summ
        ' Below 250000 the fee is a flat 4%, so 200000 gives 8000.
        If summ < MANPROC_CALC_PART1 Then
            output.Formula = String.Format("{0} * {1}", MANPROC_BASEPER_PART1.ToString("F6"), summ.ToString("F2"))
            output.A = MANPROC_BASEPER_PART1 * summ
            Return
        End If
        If summ < MANPROC_CALC_PART2 Then
            output.Formula = String.Format("{0} + {1} * ( {2} - {3} )", MANPROC_CALCBASE_SUMPART1.ToString("F2"), MANPROC_BASEPER_PART11.ToString("F6"), summ.ToString("F2"), MANPROC_CALC_PART1.ToString("F2"))
            output.A = MANPROC_CALCBASE_SUMPART1 + MANPROC_BASEPER_PART11 * (summ - MANPROC_CALC_PART1)
            Return
        End If
        If summ < MANPROC_CALC_PART3 Then
            output.Formula = String.Format("{0} + {1} * ( {2} - {3} )", MANPROC_CALCBASE_SUMPART2.ToString("F2"), MANPROC_BASEPER_PART2.ToString("F6"), summ.ToString("F2"), MANPROC_CALC_PART2.ToString("F2"))
            output.A = MANPROC_CALCBASE_SUMPART2 + MANPROC_BASEPER_PART2 * (summ - MANPROC_CALC_PART2)
            Return
        End If
        If summ < MANPROC_CALC_PART4 Then
            output.Formula = String.Format("{0} + {1} * ( {2} - {3} )", MANPROC_CALCBASE_SUMPART3.ToString("F2"), MANPROC_BASEPER_PART21.ToString("F6"), summ.ToString("F2"), MANPROC_CALC_PART3.ToString("F2"))
            output.A = MANPROC_CALCBASE_SUMPART3 + MANPROC_BASEPER_PART21 * (summ - MANPROC_CALC_PART3)
            Return
        End If
        If summ < MANPROC_CALC_PART5 Then
            output.Formula = String.Format("{0} + {1} * ( {2} - {3} )", MANPROC_CALCBASE_SUMPART4.ToString("F2"), MANPROC_BASEPER_PART3.ToString("F6"), summ.ToString("F2"), MANPROC_CALC_PART4.ToString("F2"))
            output.A = MANPROC_CALCBASE_SUMPART4 + MANPROC_BASEPER_PART3 * (summ - MANPROC_CALC_PART4)
            Return
        End If
        If summ < MANPROC_CALC_PART6 Then
            output.Formula = String.Format("{0} + {1} * ( {2} - {3} )", MANPROC_CALCBASE_SUMPART5.ToString("F2"), MANPROC_BASEPER_PART31.ToString("F6"), summ.ToString("F2"), MANPROC_CALC_PART5.ToString("F2"))
            output.A = MANPROC_CALCBASE_SUMPART5 + MANPROC_BASEPER_PART31 * (summ - MANPROC_CALC_PART5)
            Return
        End If
        If summ < MANPROC_CALC_PART7 Then
            output.Formula = String.Format("{0} + {1} * ( {2} - {3} )", MANPROC_CALCBASE_SUMPART6.ToString("F2"), MANPROC_BASEPER_PART4.ToString("F6"), summ.ToString("F2"), MANPROC_CALC_PART6.ToString("F2"))
            output.A = MANPROC_CALCBASE_SUMPART6 + MANPROC_BASEPER_PART4 * (summ - MANPROC_CALC_PART6)
            Return
        End If
        ' From 1000000000 upward the rate is 0.00001 over 820000, so 2000000000 gives 830000.
        output.Formula = String.Format("{0} + {1} * ( {2} - {3} )", MANPROC_CALCBASE_SUMPART7.ToString("F2"), MANPROC_BASEPER_PART5.ToString("F6"), summ.ToString("F2"), MANPROC_CALC_PART7.ToString("F2"))
        output.A = MANPROC_CALCBASE_SUMPART7 + MANPROC_BASEPER_PART5 * (summ - MANPROC_CALC_PART7)
        Return


    End Sub

    ''' <summary>
    ''' Without a row, CalcBaseProcedure prices from the values passed in Input. With a row, the sums are
    ''' rebuilt from the creditor registry as of params._Date.
    ''' </summary>
    Private Sub CalcBaseProcedure(ByVal params As Input, ByVal output As Output)
        ' This is assigned before the registry branch because CalcByQueuePart reads claims as of
        ' output.DateCalc.
        output.DateCalc = params._Date

        If IsNothing(params._ManProcedure) = True Then
            output.ClaimPercent = params._Percent
            output.SumForPercent = params._Summ
        Else
            ' Decides whether queue 10 is included.
            Dim IsBuilder As Boolean = DeptorBO.IsBuilder(params._ManProcedure.deptor_id, Nothing)
            Dim par1 As Decimal = 0
            Dim par2 As Decimal = 0


            ' par2 collects claim sums through summIncl, and par1 collects paid sums through
            ' summContent. Both start at 0 because CalcByQueuePart only adds to them. Queues 1 and
            ' 2 use part 0, and queue 3 uses part 1.
            Me.CalcByQueuePart(1, 0, params._ManProcedure, output.DateCalc, par2, par1, Nothing)
            Me.CalcByQueuePart(2, 0, params._ManProcedure, output.DateCalc, par2, par1, Nothing)
            Me.CalcByQueuePart(3, 1, params._ManProcedure, output.DateCalc, par2, par1, Nothing)
            If IsBuilder Then
                Me.CalcByQueuePart(10, 0, params._ManProcedure, output.DateCalc, par2, par1, Nothing)
            End If


            output.SumForPercent = par1
            ' With no claims, par2 stays 0 and ClaimPercent keeps its default of 0, which selects
            ' the 0.03 rate.
            If par2 <> 0 Then
                output.ClaimPercent = System.Math.Round(100 * par1 / par2, 2)
            End If
        End If


        ' Example: 900000 paid out of 2000000 claimed gives 45. That is under 50 and at least 25,
        ' so A = 0.045 * 900000 = 40500.
        If output.ClaimPercent >= MANPROC_PERCENTPOS_STOP1 Then
            output.Formula = MANPROC_PERCENTDEPT_CLAIMS1.ToString("F6") + " * " + output.SumForPercent.ToString("F2")
            output.A = MANPROC_PERCENTDEPT_CLAIMS1 * output.SumForPercent
        ElseIf output.ClaimPercent >= MANPROC_PERCENTPOS_STOP2 Then
            output.Formula = MANPROC_PERCENTDEPT_CLAIMS2.ToString("F6") + " * " + output.SumForPercent.ToString("F2")
            output.A = MANPROC_PERCENTDEPT_CLAIMS2 * output.SumForPercent
        ElseIf output.ClaimPercent >= MANPROC_PERCENTPOS_STOP3 Then
            output.Formula = MANPROC_PERCENTDEPT_CLAIMS3.ToString("F6") + " * " + output.SumForPercent.ToString("F2")
            output.A = MANPROC_PERCENTDEPT_CLAIMS3 * output.SumForPercent
        Else
            output.Formula = MANPROC_PERCENTDEPT_CLAIMS4.ToString("F6") + " * " + output.SumForPercent.ToString("F2")
            output.A = MANPROC_PERCENTDEPT_CLAIMS4 * output.SumForPercent
        End If

    End Sub

    ''' <summary>
    ''' Adds to the caller's totals for one queue and part. Each claim's claim_sum goes into
    ''' summIncl, and its summed paid history goes into summContent; countContent counts the claim
    ''' only when that sum is positive. Totals are never reset here, so repeated calls accumulate.
    ''' </summary>
    Public Sub CalcByQueuePart(ByVal queue As Integer, ByVal part As Integer, ByVal manproc As ManagerProcedureDS.ManagerProcedureRow, _
                                   ByVal DateCalc As DateTime, ByRef summIncl As Decimal, ByRef summContent As Decimal, ByRef countContent As Integer)
        Dim ClaimDS As New CreditorRegistryDS
        CreditorClaimBO.GetListByDate(manproc.manproc_id, CByte(queue), DateCalc, CByte(part), 0, ClaimDS)

        Dim claim As CreditorRegistryDS.CreditorClaimRow

        For Each claim In ClaimDS.CreditorClaim
            Dim claimhistory As CreditorRegistryDS.CreditorClaimHistoryRow
            Dim summpaid As Decimal = 0
            ' History rows build up in ClaimDS across claims. The query below therefore filters on
            ' claim_id to take only the current claim's rows, and keeps only rows whose hist_id
            ' equals their root_id.
            CreditorClaimHistoryBO.GetListByClaimID(claim.root_id, DateCalc, ClaimDS, Nothing)
            For Each claimhistory In (From row As CreditorRegistryDS.CreditorClaimHistoryRow In ClaimDS.CreditorClaimHistory Where row.claim_id = claim.root_id AndAlso row.hist_id = row.root_id).ToArray()
                summpaid = summpaid + claimhistory.sum_paid
            Next

            summIncl = summIncl + claim.claim_sum


            If summpaid > 0 Then
                summContent = summContent + summpaid
                countContent = countContent + 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Only ProcedureStopping uses registry data and sets DateCalc, through CalcSumOwnerClaimsPaid.
    ''' Every other result prices 0.03 of Input._Summ, so 1000000 gives 30000, and leaves DateCalc
    ''' at its default.
    ''' </summary>
    Private Sub CalcProcedureStop(ByVal params As Input, ByVal output As Output)
        If params._ProcedureResult = VUProcedureResult.ProcedureStopping Then
            ' Returns 0 when there is no row, which makes A 0. Otherwise, for example, 500000 paid
            ' gives 0.08 * 500000 = 40000.
            Dim sumOwnerClaims = CalcSumOwnerClaimsPaid(params._ManProcedure, output)
            output.Formula = MANPROC_FEE_PERCENT.ToString("F6") + " * " + sumOwnerClaims.ToString("F2")
            output.A = MANPROC_FEE_PERCENT * sumOwnerClaims
            output.SumForPercent = sumOwnerClaims
        Else
            output.Formula = MANPROC_FEE_PERCENT_APPLY.ToString("F6") + " * " + params._Summ.ToString("F2")
            output.A = MANPROC_FEE_PERCENT_APPLY * params._Summ
            output.SumForPercent = params._Summ
        End If
    End Sub

    ''' <summary>
    ''' As a side effect, writes the cut-off date into output: procedure_finish, replaced by
    ''' registryclose_date when that field is set. With no row, the method returns 0 and leaves
    ''' DateCalc unchanged.
    ''' </summary>
    Private Function CalcSumOwnerClaimsPaid(ByVal manproc As ManagerProcedureDS.ManagerProcedureRow, ByVal output As Output) As Double
        Dim claimSum As Double = 0

        If IsNothing(manproc) = False Then
            output.DateCalc = manproc.procedure_finish
            If Not manproc.Isregistryclose_dateNull() Then
                output.DateCalc = manproc.registryclose_date
            End If

            Dim IsBuilder As Boolean = DeptorBO.IsBuilder(manproc.deptor_id, Nothing)

            ' Totals are taken for 1, 2 and 3, plus 10 for a builder debtor. These are the same
            ' numbers that CalcBaseProcedure passes as queues.
            claimSum = CreditorClaimHistoryBO.GetTotalSumPaidByDateAndPartIncluded(manproc.manproc_id, 1, output.DateCalc)
            claimSum += CreditorClaimHistoryBO.GetTotalSumPaidByDateAndPartIncluded(manproc.manproc_id, 2, output.DateCalc)
            claimSum += CreditorClaimHistoryBO.GetTotalSumPaidByDateAndPartIncluded(manproc.manproc_id, 3, output.DateCalc)

            If (IsBuilder) Then
                claimSum += CreditorClaimHistoryBO.GetTotalSumPaidByDateAndPartIncluded(manproc.manproc_id, 10, output.DateCalc)
            End If
        End If
        Return claimSum
    End Function

End Class
