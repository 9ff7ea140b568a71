' Copies a value from the generator's parameter table onto one attribute, using the numeric id in
' that attribute's Tag; GARTAROElement.Eval calls this for each attribute of an element.
Imports GALRIRIX.ReportLib
Imports System.Reflection
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports Morpher
Friend Module CheckHelper
    Public Sub [Eval](ByVal attr As IAttribute, ByVal gen As BaseGenerator)

        ' Array tags mark composed attributes (see GARTAROAddress) that have no parameter row of
        ' their own.
        If TypeOf attr.Tag Is Array Then
            Return
        End If

        Dim drs As DataRow() = DirectCast(gen.Params, System.Data.DataTable).Select(String.Format("param_id='{0}'", Util.ConvertLongToGuid(CLng(attr.Tag)).ToString))
        Dim prw As InternalDS.PropsRow

        If drs.Length > 0 Then
            prw = CType(drs(0), InternalDS.PropsRow)
            ' "-" and "Выбрать…" mean no choice was made, so the attribute stays unevaluated.
            If prw.value <> "-" AndAlso prw.value.Trim <> "Выбрать…" Then
                attr.Eval(prw.value)
            End If
        End If

    End Sub
End Module
