' Declares an enumerable report element with three attributes bound to parameter ids 629, 630 and
' 631; like every GARTAROElement, it fills them through GARTAROElement.Eval.
Imports GALRIRIX.ReportLib

<OfficeAddin.Action("Доходы/расходы", "Доходы_расходы")> _
Public Class EAccountTransaction
    Inherits GARTAROElement

    <OfficeAddin.Action("Не погашенные расходы средств АУ")> <GARTAROAttribute(629, "Расходы_средств_АУ", "________________________")> _
    Public ownFundsList As Attribute
    <OfficeAddin.Action("Сумма расходов и вознаграждения АУ")> <GARTAROAttribute(630, "Сумма_расходов_и_вознаграждения_АУ", "____")> _
    Public ownFundsAndFeeSum As Attribute
    <OfficeAddin.Action("Сумма расходов АУ")> <GARTAROAttribute(631, "Сумма_расходов_АУ", "____")> _
    Public ownFundsSum As Attribute

    ''' <summary>
    ''' Lists the same three ids. This class does not override ParamIdentities, so the property
    ''' still returns Nothing for it.
    ''' </summary>
    Protected Shared _ParamIdentities As Long() = New Long() {629, 630, 631}

    Public Sub New()
        MyBase.New("Доходы_расходы", ElementKind.Enumerable, "Доходы/расходы")
    End Sub

End Class
