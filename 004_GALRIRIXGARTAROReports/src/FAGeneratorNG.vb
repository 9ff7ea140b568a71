' Computes report parameter values for one financial-analysis variant. The constructor binds the
' generator to FINANALIZ_CODE_2 and the case IDs. The parameter hook sends each recognised
' FINANALIZ name to a base-class evaluator. Each recognised parameter yields one props row and one
' step event, and any other name goes to the base implementation unchanged.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports GALRIRIX.GARTARO.Common.Settings
Imports System.Linq
Imports GALRIRIX.GARTARO.Company
Imports Xceed.Chart.Core
Imports System.Web
Imports GALRIRIX.Commons
Imports System.EventArgs

Public Class FAGeneratorNG
    Inherits FABaseGenerator

    ''' <summary>
    ''' Passes the IDs to the base in the order manproc, manager, debtor, procedure, finanaliz,
    ''' which is not this constructor's own parameter order.
    ''' </summary>
    Public Sub New(ByVal AManProcID As Guid, ByVal AManagerID As Guid, ByVal AProcedureID As Guid, ByVal ADeptorID As Guid, ByVal AFinanalizID As Guid)
        MyBase.New(FINANALIZ_CODE_2, AManProcID, AManagerID, ADeptorID, AProcedureID, AFinanalizID)
    End Sub

    Protected Overrides Sub PreparePreconstructedParameterEx(ByVal ADocumentID As System.Guid, ByVal PreparedParameters As GARTARO.Data.InternalDS.PropsDataTable, ByVal row As GARTARO.Data.ParamsDS.ParamsRow)
        ' The upper-cased name is both the switch key and the argument each evaluator receives, so
        ' name matching ignores case.
        Dim period As String = row.dataname.ToUpper()
        Dim value As String = String.Empty
        Select Case row.dataname.ToUpper
            Case "FINANALIZ.UNIT", "FINANALIZ.GENONDATE", "FINANALIZ.PERIOD.BEGIN", "FINANALIZ.PERIOD.END", "FINANALIZ.REQUIREDACTIVES", "FINANALIZ.NDS", "FINANALIZ.DEBITORDEBTS", "FINANALIZ.PROPERTYTOSELL", "FINANALIZ.COST", "FINANALIZ.VARIABLE_COST", "FINANALIZ.CONSTANT_COST", "FINANALIZ.RECEIPTS"
                value = EvalBaseParams(period)
            Case "FINANALIZ.BALANCE"
                ' Takes b120 of the last cached entry, so the cache must hold at least one entry
                ' when this parameter is requested.
                value = CStr(FADataCache.FinanalizData(FADataCache.FinanalizData.Count - 1).b120)
            Case "FINANALIZ.TF1", "FINANALIZ.TF2", "FINANALIZ.TF3", "FINANALIZ.TF4", "FINANALIZ.TF5", "FINANALIZ.TF6", "FINANALIZ.TF7", "FINANALIZ.TF8", "FINANALIZ.TF9", "FINANALIZ.TF10", "FINANALIZ.TF11", "FINANALIZ.TF12", "FINANALIZ.TF13", "FINANALIZ.TF14", "FINANALIZ.TF15", "FINANALIZ.TF16"
                value = EvalBaseCoef(period)
            Case "FINANALIZ.TF17", "FINANALIZ.TF18", "FINANALIZ.TF19", "FINANALIZ.TF20"
                value = EvalSolvencyCoef(period)
            Case "FINANALIZ.TF21", "FINANALIZ.TF22", "FINANALIZ.TF23", "FINANALIZ.TF24"
                value = EvalStabilityCoef(period)
            Case "FINANALIZ.TF25", "FINANALIZ.TF26"
                value = EvalActivityCoef(period)
            Case "FINANALIZ.TF30", "FINANALIZ.TF31", "FINANALIZ.TF32"
                value = EvalFictbankruptCoef(period)
            Case "FINANALIZ.TF27", "FINANALIZ.TF28", "FINANALIZ.TF29", "FINANALIZ.TF33"
                value = EvalAssets(period)
            Case "FINANALIZ.TF34", "FINANALIZ.TF35", "FINANALIZ.TF36", "FINANALIZ.TF36_1", "FINANALIZ.TF37", "FINANALIZ.TF37_1"
                value = EvalLiabilities(period)
            Case "FINANALIZ.TF38"
                value = EvalOperatedActivity()
            ' Unknown names are left entirely to the base, and the early exit stops this method
            ' from adding a second row or raising a second step event.
            Case Else
                MyBase.PreparePreconstructedParameterEx(ADocumentID, PreparedParameters, row)
                Exit Sub
        End Select
        PreparedParameters.AddPropsRow(ADocumentID, row.datasource, row.dataname, row.name, row.type, value, row.param_id, True, row.visible)
        RaiseStepEvent()
    End Sub

End Class
