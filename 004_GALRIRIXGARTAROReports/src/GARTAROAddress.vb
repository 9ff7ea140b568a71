' Abstract address element: zip, region, city and street arrive through the per-attribute
' parameter lookup, and two full-address attributes are then composed from them in the old and new
' formats. A subclass sets the part Tags and then calls InitFullAddress, so the composed
' attributes carry array Tags that CheckHelper skips.
Imports GALRIRIX.ReportLib
Imports GALRIRIX.GARTARO.Common
Public MustInherit Class GARTAROAddress
    Inherits GARTAROElement

    <ElementAttribute("Индекс", "________")> <OfficeAddin.Action("Индекс")> _
    Protected zipCode As Attribute
    <OfficeAddin.Action("Регион")> <ElementAttribute("Регион", "________")> _
    Protected province As Attribute
    <ElementAttribute("Город", "г. ______")> <OfficeAddin.Action("Город")> _
    Protected city As Attribute
    <ElementAttribute("Улица", "________________________")> <OfficeAddin.Action("Улица")> _
    Protected line As Attribute

    <OfficeAddin.Action("Полный", True)> <GARTAROAttribute(0, "Полный", "________________________")> _
    Protected address As Attribute
    <OfficeAddin.Action("Полный (новый формат)")> <GARTAROAttribute(0, "Полный_новый", "________________________")> _
    Protected addressNew As Attribute

    Public Sub New(ByVal name As String, ByVal kind As ElementKind, ByVal desc As String)
        MyBase.New(name, kind, desc)
    End Sub
    Protected Sub InitFullAddress()
        ' Copies the part Tags as they are at the time of the call, so call this only after the
        ' subclass has assigned them.
        address.Tag = New Object() {zipCode.Tag, province.Tag, city.Tag, line.Tag}
        addressNew.Tag = New Object() {zipCode.Tag, province.Tag, city.Tag, line.Tag}
    End Sub

    Protected Sub EvalAddressies()
        Dim fulladdr As String = StringUtils.Address(zipCode.Value, province.Value, city.Value, line.Value, StringUtils.AddressForm.VariantOld)
        ' The element's own Value is the old-format address.
        Value = fulladdr
        Me.address.Eval(fulladdr)
        Me.addressNew.Eval(StringUtils.Address(zipCode.Value, province.Value, city.Value, line.Value, StringUtils.AddressForm.VariantNew))
    End Sub
    Protected Overrides Sub _Eval(ByVal context As Object)
        ' Base evaluation must run first so the four parts hold their parameter values before they
        ' are composed.
        MyBase._Eval(context)
        EvalAddressies()
    End Sub

End Class
