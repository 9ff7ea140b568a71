' Provides the print-publication counterpart action, an EContact that exposes three parameter
' identities and tags its inherited name, address and genitive-name fields with those values.
Imports GALRIRIX.ReportLib

<OfficeAddin.Action("Печатный орган", "Газета")> _
Public Class ENewsPaper
    Inherits EContact

    Protected Friend Shared _ParamIdentities As Long() = New Long() {24, 5, 432}
    Public Overrides ReadOnly Property ParamIdentities() As Long()

        Get
            Return _ParamIdentities
        End Get
    End Property

    ''' <summary>
    ''' Tags must equal _ParamIdentities, in order name, address, genitive name: 24, 5, 432.
    ''' </summary>
    Public Sub New()
        ' The base name matches the attribute's second string, Газета.
        MyBase.New("Газета", ElementKind.Variable, "Контрагент-Печатный орган")
        shortName.Tag = 24
        address.Tag = 5
        shortNameRP.Tag = 432
    End Sub
End Class
