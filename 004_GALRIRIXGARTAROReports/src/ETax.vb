' Tax-office contact that inherits name, genitive name and address from EContact, adds a code, and
' points all four at real parameter ids in the constructor.
Imports GALRIRIX.ReportLib

<OfficeAddin.Action("Налоговая инспекция", "ИФНС")> _
Public Class ETax
    Inherits EContact
    <OfficeAddin.Action("Код")> <GARTAROAttribute(0, "Код", "________________")> _
    Protected code As Attribute

    ''' <summary>
    ''' These are the ids the constructor sets: 57 for name, 58 for address, 429 for genitive name
    ''' and 410 for code.
    ''' </summary>
    Protected Friend Shared _ParamIdentities As Long() = New Long() {57, 58, 429, 410}
    Public Overrides ReadOnly Property ParamIdentities() As Long()

        Get
            Return _ParamIdentities
        End Get
    End Property

    Public Sub New()
        MyBase.New("ИФНС", ElementKind.Variable, "Контрагент-ИФНС")
        shortName.Tag = 57
        address.Tag = 58
        shortNameRP.Tag = 429
        code.Tag = 410
    End Sub
End Class
