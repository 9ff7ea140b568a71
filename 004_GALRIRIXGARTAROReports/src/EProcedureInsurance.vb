' Additional liability insurance child of the procedure: the constructor tags the inherited
' insurer and requisities attributes with 284 and 285, the two numbers its shared array gives
' EProcedure.
Imports GALRIRIX.ReportLib
Imports GALRIRIX.ReportLib.OfficeAddin

<Action("Дополнительный договор страхования", "Страховка")> _
Public Class EProcedureInsurance : Inherits EInsurance

    Protected Friend Shared _ParamIdentities As Long() = New Long() _
                { _
                284L, _
                285L _
                }

    Sub New()
        MyBase.New("Страховка", ElementKind.Parent, "Дополнительный договор страхования ответственности")
        insurer.Tag = 284
        requisities.Tag = 285
    End Sub
End Class
