' Resolves report template parameters for one generator kind. Each ParamsRow is matched by its
' upper-cased dataname, and its value is computed from FinAnalyzer through EvalBaseParams,
' EvalSolvencyCoef or EvalFictBankruptParam. The resulting text is then added as one row to the
' prepared-parameters table. Names this class does not recognise pass unchanged to the base class,
' which then adds their rows itself. Descriptive words are chosen by comparing FinAnalyzer figures
' against fixed thresholds.
Imports System.Text
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data.ParamsDS
Imports GALRIRIX.GARTARO.Data.InternalDS
Public Class FBGenerator
   Inherits FABaseGenerator

   Public Sub New(ByVal AManProcID As Guid, ByVal AManagerID As Guid, ByVal AProcedureID As Guid, ByVal ADeptorID As Guid, ByVal AFinanalizID As Guid)
      ' The base constructor takes the debtor id before the procedure id, so the ids are passed in
      ' a different order than this constructor receives them.
      MyBase.New(Settings.FICTBANKRUPT, AManProcID, AManagerID, ADeptorID, AProcedureID, AFinanalizID)
   End Sub

   Protected Overrides Sub PreparePreconstructedParameterEx(ByVal ADocumentID As Guid, ByVal PreparedParameters As PropsDataTable, ByVal row As ParamsRow)
      Dim StrValue As String = String.Empty
      ' Matching uses the upper-cased dataname, so template keys are case-insensitive, while the
      ' row added below keeps the dataname as written.
      Select Case row.dataname.ToUpper
         Case "FINANALIZ.PERIOD.BEGIN", "FINANALIZ.PERIOD.END"
            StrValue = EvalBaseParams(row.dataname.ToUpper)
         Case "FINANALIZ.TF17", "FINANALIZ.TF18", "FINANALIZ.TF19", "FINANALIZ.TF20"
            StrValue = EvalSolvencyCoef(row.dataname.ToUpper)
         Case "FICTBANKRUPT.KABL.MAX", "FICTBANKRUPT.KABL.BEGIN", "FICTBANKRUPT.KABL.END", "FICTBANKRUPT.KABL.RATE.DESC", "FICTBANKRUPT.KABL.RATE.VALUE", "FICTBANKRUPT.KABL.END_PERCENT", "FICTBANKRUPT.KCURL.BEGIN", "FICTBANKRUPT.KCURL.END", "FICTBANKRUPT.KCURL.CONCLUSION", "FICTBANKRUPT.KCURL.RATE.DESC", "FICTBANKRUPT.KCURL.RATE.VALUE", "FICTBANKRUPT.KOBLIGATION_SECURITY.BEGIN", "FICTBANKRUPT.KOBLIGATION_SECURITY.END", "FICTBANKRUPT.KOBLIGATION_SECURITY.RATE.DESC", "FICTBANKRUPT.KOBLIGATION_SECURITY.RATE.VALUE", "FICTBANKRUPT.KOBLIGATION_SECURITY.CONCLUSION", "FICTBANKRUPT.KURRENT_SOLVENCY.BEGIN", "FICTBANKRUPT.KURRENT_SOLVENCY.RATE.CHANGED", "FICTBANKRUPT.KURRENT_SOLVENCY.END", "FICTBANKRUPT.KURRENT_SOLVENCY.RATE.DESC", "FICTBANKRUPT.KURRENT_SOLVENCY.RATE.VALUE"
            StrValue = EvalFictBankruptParam(row.dataname.ToUpper)
         Case Else
            ' Unrecognised names are handled entirely by the base implementation; the Return stops
            ' this method from adding a second row for them.
            MyBase.PreparePreconstructedParameterEx(ADocumentID, PreparedParameters, row)
            Return
      End Select

      ' Only reached for the three handled groups; an empty StrValue is still stored when the
      ' evaluator produced nothing.
      PreparedParameters.AddPropsRow(ADocumentID, row.datasource, row.dataname, row.name, row.type, StrValue, row.param_id, True, row.visible)
   End Sub

   ''' <summary>
   ''' Appends the Russian word for growth when GetMdlValue is at least 100, otherwise the word for
   ''' decline; e.g. 104.2 gives growth, 99.9 gives decline, and exactly 100 counts as growth.
   ''' </summary>
   Private Sub EvaluateParameter(ByVal output As StringBuilder, ByVal parameterName As String)
      output.Append(CStr(IIf(FinAnalyzer.GetMdlValue(parameterName) >= 100, "роста", "снижения")))
   End Sub

   ''' <summary>
   ''' Appends "возрос" when the absolute delta is zero or positive and "снизился" otherwise, so an
   ''' unchanged coefficient reads as having risen.
   ''' </summary>
   Friend Sub EvaluateCoeffDirection(ByVal output As StringBuilder, ByVal parameterName As String)
      output.Append(CStr(IIf(FinAnalyzer.GetAbsDeltaValue(parameterName) >= 0, "возрос", "снизился")))
   End Sub

   ''' <summary>
   ''' Every key listed in the FICTBANKRUPT case above needs a matching case here; otherwise the
   ''' document receives the key followed by "-- Not implemented".
   ''' </summary>
   Private Function EvalFictBankruptParam(ByVal ParameterName As String) As String
      Dim result As New StringBuilder
      ' With no data in FinAnalyzer, every key yields an empty string and no other FinAnalyzer
      ' getter is called.
      If FinAnalyzer.GetTotalCount() <= 0 Then
         Return result.ToString
      End If

      Select Case ParameterName
         Case "FICTBANKRUPT.KABL.MAX"
            result.Append(FinAnalyzer.GetMaxValue("AbsoluteLiquidityCoef"))
         ' For all four coefficients, BEGIN keys take the mean value and END keys take the final
         ' value.
         Case "FICTBANKRUPT.KABL.BEGIN"
            result.Append(FinAnalyzer.GetMeanValue("AbsoluteLiquidityCoef"))
         Case "FICTBANKRUPT.KABL.END"
            result.Append(FinAnalyzer.GetFinalValue("AbsoluteLiquidityCoef"))
         Case "FICTBANKRUPT.KABL.END_PERCENT"
            ' Converts the final coefficient to a percentage rounded to two places, e.g. 0.2567
            ' becomes 25.67.
            result.Append(Math.Round(100 * FinAnalyzer.GetFinalValue("AbsoluteLiquidityCoef"), 2))
         Case "FICTBANKRUPT.KABL.RATE.DESC"
            EvaluateParameter(result, "AbsoluteLiquidityCoef")
         Case "FICTBANKRUPT.KABL.RATE.VALUE"
            result.Append(FinAnalyzer.GetMdlValue("AbsoluteLiquidityCoef"))

         Case "FICTBANKRUPT.KCURL.BEGIN"
            result.Append(FinAnalyzer.GetMeanValue("CurrentLiquidityCoef"))
         Case "FICTBANKRUPT.KCURL.END"
            result.Append(FinAnalyzer.GetFinalValue("CurrentLiquidityCoef"))
         Case "FICTBANKRUPT.KCURL.RATE.DESC"
            EvaluateParameter(result, "CurrentLiquidityCoef")
         Case "FICTBANKRUPT.KCURL.RATE.VALUE"
            result.Append(FinAnalyzer.GetMdlValue("CurrentLiquidityCoef"))
         Case "FICTBANKRUPT.KCURL.CONCLUSION"
            ' Threshold of 1: a final value of 1.0 or more selects the sufficiency wording, while
            ' 0.98 selects the shortage wording.
            result.Append(CStr(IIf(FinAnalyzer.GetFinalValue("CurrentLiquidityCoef") >= 1, "достаточности", "нехватке")))

         Case "FICTBANKRUPT.KOBLIGATION_SECURITY.BEGIN"
            result.Append(FinAnalyzer.GetMeanValue("ObligationSecurityCoef"))
         Case "FICTBANKRUPT.KOBLIGATION_SECURITY.END"
            result.Append(FinAnalyzer.GetFinalValue("ObligationSecurityCoef"))
         Case "FICTBANKRUPT.KOBLIGATION_SECURITY.RATE.DESC"
            EvaluateParameter(result, "ObligationSecurityCoef")
         Case "FICTBANKRUPT.KOBLIGATION_SECURITY.RATE.VALUE"
            result.Append(FinAnalyzer.GetMdlValue("ObligationSecurityCoef"))
         Case "FICTBANKRUPT.KOBLIGATION_SECURITY.CONCLUSION"
            ' Same threshold of 1 as current liquidity, choosing between the adequate and
            ' inadequate wording.
            result.Append(CStr(IIf(FinAnalyzer.GetFinalValue("ObligationSecurityCoef") >= 1, "достаточной", "недостаточной")))

         Case "FICTBANKRUPT.KURRENT_SOLVENCY.BEGIN"
            result.Append(FinAnalyzer.GetMeanValue("CurrentSolvencyCoef"))
         Case "FICTBANKRUPT.KURRENT_SOLVENCY.END"
            result.Append(FinAnalyzer.GetFinalValue("CurrentSolvencyCoef"))
         Case "FICTBANKRUPT.KURRENT_SOLVENCY.RATE.CHANGED"
            ' Only current solvency gets this direction word from the absolute delta, alongside
            ' its growth or decline wording from the Mdl value.
            EvaluateCoeffDirection(result, "CurrentSolvencyCoef")
         Case "FICTBANKRUPT.KURRENT_SOLVENCY.RATE.DESC"
            EvaluateParameter(result, "CurrentSolvencyCoef")
         Case "FICTBANKRUPT.KURRENT_SOLVENCY.RATE.VALUE"
            result.Append(FinAnalyzer.GetMdlValue("CurrentSolvencyCoef"))

         Case Else
            result.Append(ParameterName & "-- Not implemented")
      End Select
      Return result.ToString()
   End Function

End Class
